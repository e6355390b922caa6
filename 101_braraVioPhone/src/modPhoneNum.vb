' Converts phone numbers between three forms: raw caller or dialled text, a canonical display form
' such as "+49 (89) 1234567", and a dialable digit string. The conversion uses the user's own
' country and area code. GetNumber_ClipFromString runs text through a chain of GetNumberString*
' filters and ends in FormatFilteredToClip, which brackets area or mobile prefixes found by
' longest match in numberlist.xml. GetNumberToOutgoing goes the other way, removing "00" plus the
' own country code and, depending on the country code, the own area code. Country and area code
' come from the mSymeMex registry keys, the CTI client, the configuration or the Windows telephony
' location, in that order. LoadNumberListXml must run before the XML lookups, otherwise they find
' nothing.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports braraVio.Interop
Imports Microsoft.Win32

''' <summary>
''' Module-level state is only the parsed number list in xDoc and the length limits below; country,
''' area, PBX and prefix values are read from configuration or registry on every use. Option Strict
''' Off lets registry results typed as Object be assigned directly to String and Integer variables.
''' </summary>
Module modPhoneNum

    Private Const gcMod As String = "modPhoneNum"
    ''' <summary>
    ''' Read from HKEY_LOCAL_MACHINE only when mSymeMex is set: CountryCode and AreaCode from the
    ''' call key, PrefixIfMore from the PABX key.
    ''' </summary>
    Private Const SYMEMEX_REG_KEY_CALL As String = "SOFTWARE\Symemex\Client\Call Parameters\"
    Private Const SYMEMEX_REG_KEY_PABX As String = "SOFTWARE\Symemex\Client\PABX\"

    Declare Function lineTranslateDialog Lib "tapi32.dll" (ByVal hLineApp As Integer, ByVal dwDeviceID As Integer, ByVal dwAPIVersion As Integer, ByVal hwndOwner As Integer, ByVal lpszAddressIn As String) As Integer

    ''' <summary>
    ''' Parsed numberlist.xml, filled by LoadNumberListXml and set to Nothing when loading fails.
    ''' GetCountryNodeXml tests for Nothing itself; GetCountryNumXml relies on its Catch to return
    ''' an empty match instead.
    ''' </summary>
    Private xDoc As Xml.XmlDocument

    ' Registry Codes für die Telefonnummernverarbeitung
    Private Const LOCATION_REG_KEY As String = "HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\Telephony\Locations"

    ''' <summary>
    ''' Country prefixes are tried from at most five digits down to one. nDefaultCountry is only
    ''' what GetCountryLen returns before its lookup completes or when it throws.
    ''' </summary>
    Private nMaxCountry As Integer = 5
    Private nMinCountry As Integer = 1
    Private nDefaultCountry As Integer = 2
    ''' <summary>
    ''' City prefixes are tried from five digits down to one; for example "301234567" tries 30123,
    ''' 3012, 301, 30 and 3. nDefaultCity is GetCityLen's initial value, replaced by 0 before the
    ''' lookup.
    ''' </summary>
    Private nMaxCity As Integer = 5
    Private nMinCity As Integer = 1
    Private nDefaultCity As Integer = 4
    ''' <summary>
    ''' Mobile prefixes are tried at three and then two digits only. An input of two characters or
    ''' fewer is not searched, because it must be longer than nMinMobil. nDefaultMobil is replaced
    ''' in GetMobileLen before the lookup.
    ''' </summary>
    Private nMaxMobil As Integer = 3
    Private nMinMobil As Integer = 2
    Private nDefaultMobil As Integer = 3

    ''' <summary>
    ''' Reads the Country value of the current Windows telephony location. CurrentID, or "1" when it
    ''' is absent, selects the subkey Location&lt;CurrentID&gt;. Returns "" when reading fails, so
    ''' braraVio_CountryCode_Get moves on to its "49" fallback.
    ''' </summary>
    Private Function getWinCountryCode() As String
        getWinCountryCode = ""
        Try
            Dim s As String
            s = My.Computer.Registry.GetValue(braraVio.Phone.modPhoneNum.LOCATION_REG_KEY, "CurrentID", "1")
            s = "Location" & s
            s = My.Computer.Registry.GetValue(braraVio.Phone.modPhoneNum.LOCATION_REG_KEY & "\" & s, "Country", "")
            getWinCountryCode = s
        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
        End Try
    End Function

    ''' <summary>
    ''' Same location lookup as getWinCountryCode, reading AreaCode; a leading zero in it is removed
    ''' later by getAreaCode through ClearAreaCode.
    ''' </summary>
    Private Function getWinAreaCode() As String
        getWinAreaCode = ""
        Try
            Dim s As String
            s = My.Computer.Registry.GetValue(braraVio.Phone.modPhoneNum.LOCATION_REG_KEY, "CurrentID", "1")
            s = "Location" & s
            s = My.Computer.Registry.GetValue(braraVio.Phone.modPhoneNum.LOCATION_REG_KEY & "\" & s, "AreaCode", "")
            getWinAreaCode = s
        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
        End Try
    End Function

    ''' <summary>
    ''' Same location lookup, reading OutsideAccess.
    ''' </summary>
    Private Function getWinLocalPrefix() As String
        getWinLocalPrefix = ""
        Try
            Dim s As String
            s = My.Computer.Registry.GetValue(braraVio.Phone.modPhoneNum.LOCATION_REG_KEY, "CurrentID", "1")
            s = "Location" & s
            s = My.Computer.Registry.GetValue(braraVio.Phone.modPhoneNum.LOCATION_REG_KEY & "\" & s, "OutsideAccess", "")
            getWinLocalPrefix = s
        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
        End Try
    End Function

    ''' <summary>
    ''' Same location lookup, reading LongDistanceAccess.
    ''' </summary>
    Private Function getWinLongPrefix() As String
        getWinLongPrefix = ""
        Try
            Dim s As String
            s = My.Computer.Registry.GetValue(braraVio.Phone.modPhoneNum.LOCATION_REG_KEY, "CurrentID", "1")
            s = "Location" & s
            s = My.Computer.Registry.GetValue(braraVio.Phone.modPhoneNum.LOCATION_REG_KEY & "\" & s, "LongDistanceAccess", "")
            getWinLongPrefix = s
        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
        End Try
    End Function

    '*  Name  LoadNumberListXml
    '*-----------------------------------------------------------------
    Friend Sub LoadNumberListXml()
        Try
            ' Reloads numberlist.xml from the application directory on every call, replacing any
            ' earlier document. A missing or malformed file is logged and leaves xDoc Nothing,
            ' after which every XML lookup reports no match.
            xDoc = New Xml.XmlDocument
            xDoc.Load(My.Application.Info.DirectoryPath & "\numberlist.xml")
        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
            xDoc = Nothing
        End Try
    End Sub

    '*  Name  GetCountryNodeXml
    '*-----------------------------------------------------------------
    Private Function GetCountryNodeXml(ByVal sCountryNum As String) As Xml.XmlNode
        ' Walks the root's children in document order and returns the first whose countrynum text
        ' equals sCountryNum exactly, so "49" does not match "049". Returns Nothing when xDoc is
        ' not loaded or no child matches.
        Dim ii As Xml.XmlNode
        GetCountryNodeXml = Nothing
        Try
            If (Not xDoc Is Nothing) Then
                ' xDoc.DocumentElement is taken as the root element, so a leading XML declaration
                ' or comment in numberlist.xml is skipped. Each child of the root is one country
                ' and needs a countrynum element.
                ii = xDoc.DocumentElement.FirstChild
                While Not ii Is Nothing
                    ' A child without a countrynum element makes ii("countrynum") Nothing, so
                    ' reading InnerText throws; the Catch then ends the whole search with Nothing,
                    ' even if a later child would match.
                    If (CStr(ii("countrynum").InnerText) = sCountryNum) Then
                        GetCountryNodeXml = ii
                        Exit While
                    End If
                    ii = ii.NextSibling
                End While
            End If
        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
            GetCountryNodeXml = Nothing
        End Try
    End Function

    '*  Name  GetCountryNumXml
    '*-----------------------------------------------------------------
    Friend Function GetCountryNumXml(ByVal sString As String) As String

        ' Returns the longest leading part of sString, at most nMaxCountry characters, that equals
        ' a countrynum in the list. Returns "" when nothing matches or sString has nMinCountry
        ' characters or fewer. Example: "4989123" is cut to "49891" and tried as 49891, 4989, 498,
        ' 49, returning "49" if the list holds it.
        Dim nn As Xml.XmlNode
        Dim ii As Xml.XmlNode
        Dim sLocString As String
        Dim sCheck As String
        Dim nLenString As Integer
        Dim nActiv As Integer

        sLocString = ""
        sCheck = ""

        Try

            ' Slocstring auf die maximale Größe der Telefonnummer einschränken.
            If Len(sString) > nMinCountry Then
                If Len(sString) > nMaxCountry Then
                    sLocString = Mid(sString, 1, nMaxCountry)
                    ' nLenString keeps the starting length so that each pass can shorten the
                    ' candidate by one more character counted from that length.
                    nLenString = Len(sLocString)
                Else
                    sLocString = sString
                    nLenString = Len(sLocString)
                End If
            End If
            sCheck = ""

            ' Stringmanipulation nur wenn Papramterstring nicht leer ist.
            If sLocString <> "" Then

                ' Getchild nodes of FirstNode.
                nn = xDoc.DocumentElement
                ii = nn.FirstChild

                ' Teste die maximale Telefonnummer
                nActiv = 0
                ' Stops at the first match, or once the candidate falls below nMinCountry
                ' characters; Mid with length 0 yields "", whose length ends the loop.
                Do While (Len(sLocString) >= nMinCountry And sCheck = "")
                    ii = nn.FirstChild
                    While Not ii Is Nothing
                        If CStr(ii("countrynum").InnerText) = sLocString Then
                            sCheck = sLocString
                            Exit While ' Zeigt das myCountryAreaCode vorhanden sind.
                        End If
                        ii = ii.NextSibling
                    End While
                    nActiv = nActiv + 1
                    ' After pass k the candidate is the first nLenString - k characters of the
                    ' truncated input, so longer prefixes always win over shorter ones.
                    sLocString = Mid(sLocString, 1, nLenString - nActiv)
                Loop
            End If

        Catch ex As System.Exception
            ' When LoadNumberListXml failed, xDoc is Nothing and reading its DocumentElement throws.
            ' This catch then returns "", so every foreign code counts as unknown.
            sCheck = ""
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
        End Try

        GetCountryNumXml = sCheck

    End Function

    '*  Name  GetCityNumXml
    '*-----------------------------------------------------------------
    Friend Function GetCityNumXml(ByVal sCountryNum As String, _
                               ByVal sString As String) As String

        ' Same longest-prefix search as GetCountryNumXml, but candidates are compared with the
        ' text of each child of the cityphones element under the country node for sCountryNum.
        ' Returns "" when that country or its cityphones element is missing.
        Dim nn As Xml.XmlNode
        Dim ii As Xml.XmlNode
        Dim jj As Xml.XmlNode
        Dim sLocString As String
        Dim sCheck As String
        Dim nLenString As Integer
        Dim nActiv As Integer

        sLocString = ""
        sCheck = ""

        Try

            ' Slocstring auf die maximale Größe der Telefonnummer einschränken.
            If Len(sString) > nMinCity Then
                If Len(sString) > nMaxCity Then
                    sLocString = Mid(sString, 1, nMaxCity)
                    nLenString = Len(sLocString)
                Else
                    sLocString = sString
                    nLenString = Len(sLocString)
                End If
            End If
            sCheck = ""

            ' Stringmanipulation nur wenn Papramterstring nicht leer ist.
            If sLocString <> "" Then

                ' Hole den Knoten für das bestimmte Land
                nn = GetCountryNodeXml(sCountryNum)

                If Not nn Is Nothing Then
                    ' nn("cityphones") is the first child element with that name; only its direct
                    ' children are compared, whatever their element names.
                    ii = nn("cityphones")
                    If Not ii Is Nothing Then

                        ' Teste die maximale Telefonnummer
                        nActiv = 0
                        Do While (Len(sLocString) >= nMinCity And sCheck = "")

                            jj = ii.FirstChild
                            While Not jj Is Nothing
                                If (CStr(jj.InnerText) = sLocString) Then
                                    sCheck = sLocString
                                    Exit While ' Zeigt das myCountryAreaCode vorhanden sind.
                                End If
                                jj = jj.NextSibling
                            End While

                            nActiv = nActiv + 1
                            sLocString = Mid(sLocString, 1, nLenString - nActiv)

                        Loop

                    End If
                End If
            End If

        Catch ex As System.Exception
            sCheck = ""
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
        End Try

        GetCityNumXml = sCheck

    End Function

    '*  Name  GetMobilNumXml
    '*-----------------------------------------------------------------
    Friend Function GetMobilNumXml(ByVal sCountryNum As String, _
                               ByVal sString As String) As String

        ' Mirror of GetCityNumXml over the mobilephones element, limited to three- and two-digit
        ' candidates. Example: "1511234" under country "49" tries "151" and then "15", and returns
        ' the first one the list contains.
        Dim nn As Xml.XmlNode
        Dim ii As Xml.XmlNode
        Dim jj As Xml.XmlNode
        Dim sLocString As String
        Dim sCheck As String
        Dim nLenString As Integer
        Dim nActiv As Integer

        sLocString = ""
        sCheck = ""

        Try

            ' Slocstring auf die maximale Größe der Telefonnummer einschränken.
            If Len(sString) > nMinMobil Then
                If Len(sString) > nMaxMobil Then
                    sLocString = Mid(sString, 1, nMaxMobil)
                    nLenString = Len(sLocString)
                Else
                    sLocString = sString
                    nLenString = Len(sLocString)
                End If
            End If
            sCheck = ""

            ' Stringmanipulation nur wenn Papramterstring nicht leer ist.
            If sLocString <> "" Then

                ' Hole den Knoten für das bestimmte Land
                nn = GetCountryNodeXml(sCountryNum)

                If Not nn Is Nothing Then

                    ii = nn("mobilephones")
                    If Not ii Is Nothing Then

                        ' Teste die maximale Telefonnummer
                        nActiv = 0
                        Do While (Len(sLocString) >= nMinMobil And sCheck = "")

                            ' Teste jede Telefonnummer in der zugehörigen XML-Liste einzeln durch
                            jj = ii.FirstChild
                            While Not jj Is Nothing
                                If (CStr(jj.InnerText) = sLocString) Then
                                    sCheck = sLocString
                                    Exit While ' Zeigt das myCountryAreaCode vorhanden sind.
                                End If
                                jj = jj.NextSibling
                            End While

                            nActiv = nActiv + 1
                            sLocString = Mid(sLocString, 1, nLenString - nActiv)

                        Loop

                    End If
                End If
            End If

        Catch ex As System.Exception
            sCheck = ""
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
        End Try

        GetMobilNumXml = sCheck

    End Function

    ''' <summary>
    ''' Turns display text into a dial string. Every "+", not only a leading one, becomes "00", and
    ''' spaces, parentheses and hyphens are dropped, e.g. "+49 (89) 123-45" to "00498912345".
    ''' Letters, "/" or "." pass through. On an exception the input is returned as is.
    ''' </summary>
    Private Function GetTapiClipFormat(ByVal sNumber As String) As String
        Dim sLocNumber As String = sNumber
        Dim sFormatNumber As String = sNumber
        GetTapiClipFormat = sLocNumber
        Try
            sFormatNumber = sFormatNumber.Replace("+", "00")
            sFormatNumber = sFormatNumber.Replace(" ", "")
            sFormatNumber = sFormatNumber.Replace("(", "")
            sFormatNumber = sFormatNumber.Replace(")", "")
            sFormatNumber = sFormatNumber.Replace("-", "")
            GetTapiClipFormat = sFormatNumber
        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
            GetTapiClipFormat = sLocNumber
        End Try
    End Function

    ''' <summary>
    ''' Builds the string to dial. After GetTapiClipFormat, the number is classified by its leading
    ''' digits: "00" is international, one "0" is national, anything else is local. The own country
    ''' and area code are then removed where present. getLocalPrefix and getLongPrefix return "", so
    ''' the prefix concatenations below add nothing.
    ''' </summary>
    Friend Function GetNumberToOutgoing(ByVal sNumber As String) As String
        Dim sLocNumber As String = sNumber
        Try

            ' Nothing is returned unchanged instead of being passed to GetTapiClipFormat.
            If sNumber Is Nothing Then
                GetNumberToOutgoing = sNumber
                Exit Function
            End If

            sLocNumber = GetTapiClipFormat(sLocNumber)

            ' Wenn HSO vorhanden ist und die nummer kürzer ist als die Randwertgrenze 
            ' dann gebe die Nummr so wie sie ist zurück.
            If IsSetPbx() AndAlso (Len(sLocNumber) <= LenInternalNum_Get()) Then
                ' Returns the formatted form, not the original text: "2 1" with an internal length
                ' of 3 gives "21".
                GetNumberToOutgoing = sLocNumber
                Exit Function
            End If

            '   5: 0123034343
            ' 7_2: (315) 092 88933
            '7_1: +49 (315) 092 88933

            ' Ist kein Vorwahlkalkel vorhanden.
            If Not IsCountryAreaPrefix(sLocNumber) And Not IsCityAreaPrefix(sLocNumber) Then

                ' Teste das Land
                If IsPl() Then
                    ' Wenn Vorwahl nicht vorhnaden, zur Vorwahl localCountryAreaCode hinzufüge
                    sLocNumber = "0" & getAreaCode() & sLocNumber

                    ' Wenn lokale Vorwahl benötigt dann voranstellen und Endnummer ausgeben
                    sLocNumber = getLocalPrefix() & sLocNumber
                    ' For a local number with country code 48, "0" and the area code are
                    ' prepended, e.g. "1234567" with area "22" gives "0221234567"; any other
                    ' country leaves the local number as it is.
                    GetNumberToOutgoing = sLocNumber
                Else
                    ' Wenn lokale Vorwahl benötigt dann voranstellen und Endnummer ausgeben
                    sLocNumber = getLocalPrefix() & sLocNumber
                    GetNumberToOutgoing = sLocNumber
                End If

                Exit Function

            End If

            ' Falls Vorwahlkalkel vorhanden
            ' Teste Citycode
            If IsCityAreaPrefix(sLocNumber) Then

                ' Steht der eigene CityAreaPrefix nicht vor der Nummer
                If IsMyCityAreaPrefix(sLocNumber) Then
                    ' The number carries the own area code after its "0". Outside country 48, "0"
                    ' and the area code are cut, so "0891234567" with area "89" dials as
                    ' "1234567". With 48 the number keeps its area code.
                    If Not IsPl() Then
                        ' Hole lokale Vorwahl oder Punkt
                        sLocNumber = Mid(sLocNumber, Len(getAreaCode()) + 2)
                        ' Setzte lokale Vorwahl und Endnummer zusammen
                        sLocNumber = getLocalPrefix() & sLocNumber
                        GetNumberToOutgoing = sLocNumber
                    Else
                        sLocNumber = getLocalPrefix() & sLocNumber
                        GetNumberToOutgoing = sLocNumber
                    End If
                Else
                    ' A national number for another area is dialled unchanged, apart from the
                    ' empty local prefix.
                    sLocNumber = getLocalPrefix() & sLocNumber
                    GetNumberToOutgoing = sLocNumber
                End If
                Exit Function
            End If

            ' wenn Vorhwahlkalkel vorhanden, teste
            If IsCountryAreaPrefix(sLocNumber) Then

                ' getCountryCode,
                ' 49 (89) , 48, 49 (315) 01234565
                If IsMyCountryAndCityAreaPrefix(sLocNumber) Then
                    ' Own country and own area. For 48 only "00" and the country code are removed
                    ' and "0" is put back, e.g. "0048221234567" to "0221234567". Otherwise "00",
                    ' country and area are removed, e.g. "0049891234567" with area "89" to
                    ' "1234567".
                    If IsPl() Then
                        ' 00494889 -> 4889 -> 089 + 4889 -> 088934343
                        sLocNumber = Mid(sLocNumber, Len(getCountryCode()) + 3)
                        ' 0100 + 0 + 4889
                        sLocNumber = getLocalPrefix() & "0" & sLocNumber
                    Else
                        ' 00494889 -> 4889 -> 089 + 4889 -> 088934343
                        sLocNumber = Mid(sLocNumber, Len(getCountryCode()) + Len(getAreaCode()) + 3)
                        ' 0100 + 0 + 089 + 88934343
                        sLocNumber = getLocalPrefix() & sLocNumber
                    End If
                ElseIf IsMyCountryAreaPrefix(sLocNumber) Then
                    ' Own country, other area: "00" plus the country code become "0", so
                    ' "00493012345" turns into "03012345". Any other country keeps its "00" form,
                    ' because getLongPrefix adds nothing.
                    sLocNumber = Mid(sLocNumber, Len(getCountryCode()) + 3)
                    sLocNumber = getLocalPrefix() & "0" & sLocNumber
                Else
                    ' % addOutLongDistanceAccess +00898804 -> 00898804
                    sLocNumber = getLongPrefix() & sLocNumber
                End If
                ' ausgabe der TapiNummer
                GetNumberToOutgoing = sLocNumber
                Exit Function
            End If

            GetNumberToOutgoing = sLocNumber

        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
            GetNumberToOutgoing = sNumber
        End Try
    End Function

    '*  Name  SetOutPrefix
    '*-----------------------------------------------------------------
    Friend Sub SetOutPrefix(ByRef sNumber As String, _
                             ByVal sUserNumber As String)

        ' Konstantes Prefix einhängen
        Try
            ' Prepends the configured out prefix to sNumber when sUserNumber is longer than the
            ' PELDEVEX_UseOutPrefixIfNumLenIs length; e.g. a setting of 4 with a five-digit user
            ' number adds the prefix. An empty or non-numeric setting gives -1 and no prefix. The
            ' length test uses sUserNumber, not sNumber.
            Dim sPrefix As String = ""
            Dim nMaxLen As Integer = getNumLenForUseOutPrefixAsInteger()

            If nMaxLen > -1 AndAlso Len(sUserNumber) > nMaxLen Then
                sPrefix = getOutPrefix()
                If sPrefix <> "" Then sNumber = sPrefix & sNumber
            End If

        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
        End Try

    End Sub

    '*  Name  FormatFilteredToClip
    '*-----------------------------------------------------------------
    Friend Function FormatFilteredToClip(ByVal sNumber As String) As String
        ' Produces the canonical "+CC (PREFIX) REST" form from a string already cleaned by the
        ' GetNumberString* filters. Country and bracketed prefix are chosen by leading digits and
        ' the XML lists. The own country comes from getCountryCode; a foreign one is found by
        ' GetCountryLen. Where no prefix is known, the output is "+CC " followed by the remaining
        ' digits without brackets.
        Dim sLocNumber As String = sNumber

        Dim sTestNumber As String
        Dim sFirstPrefix As String
        Dim sSecondPrefix As String
        Dim sCountryCode As String

        Dim nPrefixLen As Integer
        Dim nCountryLen As Integer
        Dim nCityLen As Integer

        Try

            ' Ist kein Vorwahlkalkel vorhanden
            If Not IsCountryAreaPrefix(sLocNumber) And Not IsCityAreaPrefix(sLocNumber) Then

                ' No leading zero means a local number, and Mid(s, 1) copies it whole. A mobile
                ' prefix match goes in brackets; otherwise the own area code is assumed, e.g.
                ' "1234567" with 49 and 89 gives "+49 (89) 1234567".
                sTestNumber = Mid(sLocNumber, 1)
                ' Teste auf Mobilnummer keine Ortskennzahl
                ' Teste auf Mobilnummer mit Ortskennzahl
                ' Teste auf Citycode
                If IsMobile(getCountryCode(), sTestNumber) Then

                    ' A mobile match of length n splits the number after n digits, e.g. prefix
                    ' "151" turns "1511234" into "+49 (151) 1234".
                    nPrefixLen = GetMobileLen(getCountryCode(), sTestNumber)
                    sFirstPrefix = Mid(sTestNumber, 1, nPrefixLen)
                    sSecondPrefix = Mid(sTestNumber, nPrefixLen + 1)
                    sLocNumber = "+" & getCountryCode() & " (" & sFirstPrefix & ") " & sSecondPrefix

                Else
                    ' Nichts gefunden
                    sLocNumber = "+" & getCountryCode() & " (" & getAreaCode() & ") " & sLocNumber
                End If

            ElseIf IsCityAreaPrefix(sLocNumber) Then

                ' Steht der eigene CityAreaPrefix nicht vor der Nummer
                ' KKKK (PPPPP) NNNNNNNN oder KKKK PPPPPPPPPP
                If IsMyCityAreaPrefix(sLocNumber) Then
                    ' Own area: "0" and the area code are cut and the configured area code is
                    ' bracketed, so "0891234567" becomes "+49 (89) 1234567".
                    sLocNumber = Mid(sLocNumber, Len(getAreaCode()) + 2)
                    sLocNumber = "+" & getCountryCode() & " (" & getAreaCode() & ") " & sLocNumber
                Else

                    ' Die Ausgabe erfolgt ohne die AreaCodeen oder Punkte
                    ' Teste auf Mobilnummer keine Ortskennzahl
                    ' Teste auf Mobilnummer mit Ortskennzahl
                    ' Teste auf Citycode

                    sTestNumber = Mid(sLocNumber, 2)
                    ' Teste auf Mobilnummer keine Ortskennzahl
                    ' Teste auf Mobilnummer mit Ortskennzahl
                    ' Teste auf Citycode
                    If IsMobile(getCountryCode(), sTestNumber) Then

                        ' Mobile prefixes are tried before city prefixes in every branch, so a
                        ' prefix listed in both lists is bracketed as mobile.
                        nPrefixLen = GetMobileLen(getCountryCode(), sTestNumber)
                        sFirstPrefix = Mid(sTestNumber, 1, nPrefixLen)
                        sSecondPrefix = Mid(sTestNumber, nPrefixLen + 1)
                        sLocNumber = "+" & getCountryCode() & " (" & sFirstPrefix & ") " & sSecondPrefix

                    ElseIf IsCity(getCountryCode(), sTestNumber) Then

                        ' The city split counts from position 2 of the original, after its "0".
                        ' With "30" in cityphones, "0301234567" becomes "+49 (30) 1234567".
                        nCityLen = GetCityLen(getCountryCode(), sTestNumber)
                        sFirstPrefix = Mid(sLocNumber, 2, nCityLen)
                        sSecondPrefix = Mid(sLocNumber, nCityLen + 2)
                        sLocNumber = "+" & getCountryCode() & " (" & sFirstPrefix & ") " & sSecondPrefix

                    Else
                        ' Nichts gefunden
                        sLocNumber = "+" & getCountryCode() & " " & sTestNumber
                    End If
                End If

            ElseIf IsCountryAreaPrefix(sLocNumber) Then

                ' IsMyCountry und City? Dann 49 (89) abschneiden
                ' KKKK (PPPPP) NNNNNNNN oder KKKK PPPPPPPPPPPP
                If IsMyCountryAndCityAreaPrefix(sLocNumber) Then
                    sLocNumber = Mid(sLocNumber, Len(getCountryCode()) + Len(getAreaCode()) + 3)
                    sLocNumber = "+" & getCountryCode() & " (" & getAreaCode() & ") " & sLocNumber
                ElseIf IsMyCountryAreaPrefix(sLocNumber) Then

                    ' Own country, other area: the digits after "00" and the country code are
                    ' tested, e.g. "00493012345" tests "3012345".
                    sTestNumber = Mid(sLocNumber, Len(getCountryCode()) + 3)
                    ' Teste auf Mobilnummer keine Ortskennzahl
                    ' Teste auf Mobilnummer mit Ortskennzahl
                    ' Teste auf Citycode
                    If IsMobile(getCountryCode(), sTestNumber) Then

                        nPrefixLen = GetMobileLen(getCountryCode(), sTestNumber)
                        sFirstPrefix = Mid(sTestNumber, 1, nPrefixLen)
                        sSecondPrefix = Mid(sTestNumber, nPrefixLen + 1)
                        sLocNumber = "+" & getCountryCode() & " (" & sFirstPrefix & ") " & sSecondPrefix

                    ElseIf IsCity(getCountryCode(), sTestNumber) Then

                        nCityLen = GetCityLen(getCountryCode(), sTestNumber)
                        ' Positions count in the original string; the prefix starts directly after
                        ' "00" and the own country code.
                        sFirstPrefix = Mid(sLocNumber, Len(getCountryCode()) + 3, nCityLen)
                        sSecondPrefix = Mid(sLocNumber, Len(getCountryCode()) + 3 + nCityLen)
                        sLocNumber = "+" & getCountryCode() & " (" & sFirstPrefix & ") " & sSecondPrefix

                    Else
                        ' Nichts gefunden
                        sLocNumber = "+" & getCountryCode() & " " & sTestNumber
                    End If
                Else

                    ' Die Ausgabe erfolgt ohne die AreaCodeen oder Punkte
                    ' Teste auf Mobilnummer keine Ortskennzahl
                    ' Teste auf Mobilnummer mit Ortskennzahl
                    ' Teste auf Citycode

                    sTestNumber = Mid(sLocNumber, 3)
                    ' Foreign country: GetCountryLen finds the longest listed country prefix in
                    ' the digits after "00", and that country's mobile and city lists are used.
                    ' With "43" listed, "0043123456" yields country "43" and test digits "123456".
                    nCountryLen = GetCountryLen(sTestNumber)
                    sTestNumber = Mid(sLocNumber, 3 + nCountryLen)
                    sCountryCode = Mid(sLocNumber, 3, nCountryLen)

                    ' Teste auf Mobilnummer keine Ortskennzahl
                    ' Teste auf Mobilnummer mit Ortskennzahl
                    ' Teste auf Citycode
                    If IsMobile(sCountryCode, sTestNumber) Then

                        nPrefixLen = GetMobileLen(sCountryCode, sTestNumber)
                        sFirstPrefix = Mid(sTestNumber, 1, nPrefixLen)
                        sSecondPrefix = Mid(sTestNumber, nPrefixLen + 1)
                        sLocNumber = "+" & sCountryCode & " (" & sFirstPrefix & ") " & sSecondPrefix

                    ElseIf IsCity(sCountryCode, sTestNumber) Then

                        nCityLen = GetCityLen(sCountryCode, sTestNumber)
                        ' Cut positions count from the original string: "00", then nCountryLen
                        ' digits of country code, then nCityLen digits of city prefix.
                        sFirstPrefix = Mid(sLocNumber, 3 + nCountryLen, nCityLen)
                        sSecondPrefix = Mid(sLocNumber, 3 + nCountryLen + nCityLen)
                        sLocNumber = "+" & sCountryCode & " (" & sFirstPrefix & ") " & sSecondPrefix

                    Else
                        ' Nichts gefunden
                        sLocNumber = "+" & sCountryCode & " " & sTestNumber
                    End If
                End If
            Else
                ' wenn keine ausgabe erfolgt original nummer ausgeben.
            End If

            FormatFilteredToClip = sLocNumber

        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
            FormatFilteredToClip = sNumber
        End Try
    End Function

    '*  Name  GetNumberStringClearCityMark
    '*-----------------------------------------------------------------
    Friend Function GetNumberStringClearCityMark(ByVal sNumber As String) As String
        ' Removes zeros that follow "00" plus a two-digit country code, for 41, 43, 48 and 49
        ' only, e.g. "0049089123" to "004989123". Other numbers pass through unchanged.
        Dim sLocNumber As String = sNumber
        Dim sInternationalPrefix As String
        Dim sCountryPrefix As String
        Dim sLoc As String
        Dim sAreaCode As String

        Try
            sInternationalPrefix = Mid(sLocNumber, 1, 2)
            If sInternationalPrefix = "00" Then
                sCountryPrefix = Mid(sLocNumber, 3, 2)
                If sCountryPrefix = "41" Or _
                   sCountryPrefix = "43" Or _
                   sCountryPrefix = "48" Or _
                   sCountryPrefix = "49" Then
                    Dim nActiv As Long = 1
                    sAreaCode = Mid(sLocNumber, 5)
                    sLoc = Mid(sAreaCode, nActiv, 1)
                    ' Each pass drops one leading character of sAreaCode and rereads its first
                    ' character; nActiv counts the passes.
                    While sLoc = "0" And nActiv <= Len(sAreaCode)
                        nActiv = nActiv + 1
                        sAreaCode = Mid(sAreaCode, 2)
                        sLoc = Mid(sAreaCode, 1, 1)
                    End While
                    sLocNumber = sInternationalPrefix & sCountryPrefix & sAreaCode
                End If
            End If

        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
            sLocNumber = sNumber
        End Try
        GetNumberStringClearCityMark = sLocNumber
    End Function

    '*  Name  GetNumberStringWithoutProvider
    '*-----------------------------------------------------------------
    Friend Function GetNumberStringWithoutProvider(ByVal sNumber As String) As String
        ' GetNumber_ClipFromString calls this only when bFormat1033 is set. For "0048" or "0049"
        ' numbers it removes five characters after the country code when they start with "100", or
        ' four when they start with "10"; e.g. "00491001112345" becomes "004912345". Numbers
        ' without "00" change only when the own country is 48 or 49.
        Dim sLocNumber As String = sNumber
        Dim sInternationalPrefix As String
        Dim sLoc As String

        Try
            sInternationalPrefix = Mid(sLocNumber, 1, 2)
            If sInternationalPrefix = "00" Then

                sInternationalPrefix = Mid(sLocNumber, 1, 4)

                If sInternationalPrefix = "0048" Or sInternationalPrefix = "0049" Then
                    sLoc = Mid(sLocNumber, 5)
                    If Mid(sLoc, 1, 3) = "100" Then
                        sLocNumber = sInternationalPrefix & Mid(sLoc, 6)
                    ElseIf Mid(sLoc, 1, 2) = "10" Then
                        sLocNumber = sInternationalPrefix & Mid(sLoc, 5)
                    End If
                End If

            Else
                sInternationalPrefix = Mid(sLocNumber, 1, 1)
                If sInternationalPrefix = "0" Then

                    sInternationalPrefix = getCountryCode()

                    If sInternationalPrefix = "48" Or sInternationalPrefix = "49" Then

                        ' "0100" numbers lose six characters and "010" numbers five, and "0" is
                        ' put back, e.g. "0100558912345" to "08912345".
                        If Mid(sLocNumber, 1, 4) = "0100" Then
                            sLocNumber = "0" & Mid(sLocNumber, 7)
                        ElseIf Mid(sLocNumber, 1, 3) = "010" Then
                            sLocNumber = "0" & Mid(sLocNumber, 6)
                        End If

                    End If

                End If
            End If

        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
            sLocNumber = sNumber
        End Try
        GetNumberStringWithoutProvider = sLocNumber
    End Function

    '*  Name  GetNumberStringClearInternationalMark
    '*-----------------------------------------------------------------
    Friend Function GetNumberStringClearInternationalMark(ByVal sNumber As String) As String
        ' Strips zeros directly after a leading "00" for any country, e.g. "00049891" to
        ' "0049891", unlike GetNumberStringClearCityMark, which handles only four country codes.
        Dim sLocNumber As String = sNumber
        Dim sInternationalPrefix As String
        Dim sLoc As String
        Dim sAreaCode As String

        Try
            sInternationalPrefix = Mid(sLocNumber, 1, 2)
            If sInternationalPrefix = "00" Then
                sAreaCode = Mid(sLocNumber, 3)
                Dim nActiv As Long = 1
                sLoc = Mid(sAreaCode, nActiv, 1)
                While sLoc = "0" And nActiv <= Len(sAreaCode)
                    nActiv = nActiv + 1
                    sAreaCode = Mid(sAreaCode, 2)
                    sLoc = Mid(sAreaCode, 1, 1)
                End While
                sLocNumber = sInternationalPrefix & sAreaCode
            End If

        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
            sLocNumber = sNumber
        End Try
        GetNumberStringClearInternationalMark = sLocNumber
    End Function

    '*  Name  GetNumberStringWithoutMinus
    '*  COMMENT
    '*          Wenn 6 Ziefer parametriert sind, sucht die Funktion nach dem Minuszeichen innerhalb der Telefonnummer
    '*          welches sich wenigstens in der vorletzten Stelle befindet, und entfernt dieses Zeichen aus dem String.
    '*-----------------------------------------------------------------
    Friend Function GetNumberStringWithoutMinus(ByVal sNumber As String) As String
        Dim sLocNumber As String = sNumber
        Dim sLoc As String
        Dim sLetter As String
        Dim l As Long
        Dim i As Long
        Dim nActiv As Long

        Try
            ' Trailing hyphens are cut first. Then the hyphen nearest the end within the scanned
            ' tail is kept, marked with "%" while every other hyphen is removed. "089-1234-56"
            ' becomes "0891234-56"; "089-123456" has no hyphen near the end and becomes
            ' "089123456".
            sLoc = sLocNumber
            ' Letzen Buchstaben pruefen
            ' Wenn - ausschneiden, weitermachen
            ' Wenn nicht weitergehen
            sLetter = Mid(sLoc, Len(sLoc))
            Do While sLetter = "-"
                sLoc = Left(sLoc, Len(sLoc) - 1)
                sLetter = Mid(sLoc, Len(sLoc))
            Loop

            l = Len(sLoc)

            ' Scan width by length: six or more characters scan the last six positions, three to
            ' five characters scan the whole string, and under three characters every hyphen is
            ' removed.
            If l >= 6 Then
                nActiv = 5
            ElseIf l >= 5 Then
                nActiv = 4
            ElseIf l >= 4 Then
                nActiv = 3
            ElseIf l >= 3 Then
                nActiv = 2
            Else
                nActiv = 0
            End If

            ' SECONDMINUS
            ' nActiv = Schleifenlänge
            If nActiv > 1 Then
                ' Scanning runs backwards, so the hyphen nearest the end is the one kept.
                For i = l To (l - nActiv) Step -1
                    If Mid(sLoc, i, 1) = "-" Then
                        sLoc = Left(sLoc, i - 1) & "%" & Mid(sLoc, i + 1)
                        Exit For
                    End If
                Next i
            End If

            sLoc = Replace(sLoc, "-", "")
            sLoc = Replace(sLoc, "%", "-")

            sLocNumber = sLoc

        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
            sLocNumber = sNumber
        End Try

        GetNumberStringWithoutMinus = sLocNumber

    End Function

    '*  Name  GetNumberStringWithoutPlus
    '*  COMMENT
    '*      Umwandeln der Telefonnumer auf Bi
    '*-----------------------------------------------------------------
    Friend Function GetNumberStringWithoutPlus(ByVal sNumber As String) As String
        ' A leading "+" becomes "00", and then only digits, "*", "#" and "-" are kept, e.g. "+49
        ' (89) 12" to "00498912". Without a leading "+" only plus signs are removed, and brackets
        ' or spaces stay.
        Dim sLocNumber As String = sNumber
        Dim sLoc As String
        Dim sPrefix As String = ""
        Dim sNewNum As String = ""
        Dim i As Long

        Try
            sLoc = Mid(sNumber, 1, 1)
            If sLoc = "+" Then
                sLoc = Mid(sNumber, 2)
                sLoc = "00" & sLoc
                For i = 1 To Len(sLoc) Step 1
                    sPrefix = Mid(sLoc, i, 1)
                    Select Case sPrefix
                        Case "0", "1", "2", "3", "4", "5", "6", "7", "8", "9", "*", "#", "-"
                            sNewNum = sNewNum & sPrefix
                    End Select
                Next
                sLocNumber = sNewNum
            Else
                sLocNumber = Replace(sNumber, "+", "")
            End If

        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
            sLocNumber = sNumber
        End Try

        GetNumberStringWithoutPlus = sLocNumber

    End Function

    '*  Name  GetNumberStringWithoutMulti
    '*  COMMENT
    '*      Entfernen der Multikennzeichnung "(0)"
    '*-----------------------------------------------------------------
    Friend Function GetNumberStringWithoutMulti(ByVal sNumber As String) As String
        Dim sLocNumber As String = sNumber
        Try
            Dim n As Long
            ' Removes only the first "(0)", e.g. "+49 (0)89 123" to "+49 89 123"; a second
            ' occurrence stays.
            n = InStr(1, sLocNumber, "(0)", CompareMethod.Text)
            If n > 0 Then
                sLocNumber = Left(sLocNumber, n - 1) & Mid(sLocNumber, n + 3)
            End If

        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
            sLocNumber = sNumber
        End Try

        GetNumberStringWithoutMulti = sLocNumber
    End Function

    '*  Name  GetNumberStringWihoutBracketAndSpace
    '*-----------------------------------------------------------------
    Friend Function GetNumberStringWihoutBracketAndSpace(ByVal sNumber As String) As String
        ' Keeps digits, "+", "*", "#" and "-" and drops everything else, including letters, so
        ' "(089) 12 34-5" becomes "0891234-5". Returns the input on error.
        Dim sLocNumber As String = sNumber
        Dim sBuffer As String = ""
        Dim sLoc As String = sNumber
        Dim sPrefix As String
        Dim i As Long

        GetNumberStringWihoutBracketAndSpace = sLocNumber
        Try
            For i = 1 To Len(sNumber) Step 1
                sPrefix = Mid(sLoc, i, 1)
                Select Case sPrefix
                    Case "0", "1", "2", "3", "4", "5", "6", "7", "8", "9", "+", "*", "#", "-"
                        sBuffer = sBuffer & sPrefix
                End Select
            Next
            GetNumberStringWihoutBracketAndSpace = sBuffer

        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
            GetNumberStringWihoutBracketAndSpace = sNumber
        End Try

    End Function

    '*  Name  GetNumberStringExt
    '*-----------------------------------------------------------------
    Friend Function GetNumberStringExt(ByVal sNumber As String) As String
        ' Same filter but also keeps parentheses and spaces, so only letters and other symbols
        ' vanish: "Tel. +49 (89) 12" becomes " +49 (89) 12".
        Dim sLocNumber As String = sNumber
        Dim sBuffer As String = ""
        Dim sLoc As String = sNumber
        Dim sPrefix As String
        Dim i As Long

        GetNumberStringExt = sLocNumber
        Try
            For i = 1 To Len(sNumber) Step 1
                sPrefix = Mid(sLoc, i, 1)
                Select Case sPrefix
                    Case "0", "1", "2", "3", "4", "5", "6", "7", "8", "9", "+", "(", ")", " ", "*", "#", "-"
                        sBuffer = sBuffer & sPrefix
                End Select

            Next
            GetNumberStringExt = sBuffer

        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
            GetNumberStringExt = sNumber
        End Try

    End Function

    '*  Name  GetNumberStringWild
    '*-----------------------------------------------------------------
    Friend Function GetNumberStringWild(ByVal sNumber As String) As String
        ' Digits plus "*" and "#". GetNumber_ClipFromString uses it for the PBX length test, where
        ' "*12#" counts as four characters.
        Dim sLocNumber As String = sNumber
        Dim sBuffer As String = ""
        Dim sLoc As String = sNumber
        Dim sPrefix As String
        Dim i As Long

        GetNumberStringWild = sLocNumber
        Try
            For i = 1 To Len(sNumber) Step 1
                sPrefix = Mid(sLoc, i, 1)
                Select Case sPrefix
                    Case "0", "1", "2", "3", "4", "5", "6", "7", "8", "9", "*", "#"
                        sBuffer = sBuffer & sPrefix
                End Select
            Next
            GetNumberStringWild = sBuffer

        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
            GetNumberStringWild = sNumber
        End Try

    End Function

    '*  Name  GetNumberString
    '*-----------------------------------------------------------------
    Friend Function GetNumberString(ByVal sNumber As String, _
                                Optional ByVal bBeep As Boolean = False) As String
        ' Digits only. When bBeep is set, each rejected character beeps once, so "+49 (89)" beeps
        ' four times and gives "4989".
        Dim sLocNumber As String = sNumber
        Dim sBuffer As String = ""
        Dim sLoc As String = sNumber
        Dim sPrefix As String
        Dim i As Long

        GetNumberString = sLocNumber
        Try
            For i = 1 To Len(sNumber) Step 1
                sPrefix = Mid(sLoc, i, 1)
                Select Case sPrefix
                    Case "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"
                        sBuffer = sBuffer & sPrefix
                    Case Else
                        If (bBeep) Then
                            Beep()
                        End If
                End Select
            Next
            GetNumberString = sBuffer

        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
            GetNumberString = sNumber
        End Try

    End Function

    '*  Name  IsSetPbx
    '*-----------------------------------------------------------------
    Private Function IsSetPbx() As Boolean
        Dim sLoc As String
        IsSetPbx = False
        Try
            ' With mSymeMex set, the configured flag is ignored. The PBX then counts as present
            ' only when the registry value PrefixIfMore is above 0.
            sLoc = myApp.oConfiguration.GetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_PBXFlag", "0")
            ' Without mSymeMex, the PBX counts as present only for the exact configured text "1".
            If sLoc = "1" Then
                IsSetPbx = True
            End If
            If (myApp.mSymeMex) Then
                IsSetPbx = IsSetPbxSymeMex()
            End If
        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
            IsSetPbx = False
        End Try


    End Function

    '*  Name  LenInternalNum_Get
    '*-----------------------------------------------------------------
    Friend Function LenInternalNum_Get() As Integer
        ' Inclusive upper bound for numbers treated as internal. GetNumber_ClipFromString,
        ' GetNumberToOutgoing and the DoPrefix* subs compare a number's length with it only when
        ' IsSetPbx is true.
        Dim sLoc As String
        Dim nLoc As Integer
        LenInternalNum_Get = 0
        Try
            ' A missing or non-numeric setting makes CInt throw and gives 0, so with a PBX only an
            ' empty number counts as internal. With mSymeMex set, PrefixIfMore replaces the
            ' configured length.
            sLoc = myApp.oConfiguration.GetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_LenInternalNum", "0")
            nLoc = CInt(sLoc)
            LenInternalNum_Get = nLoc
            If (myApp.mSymeMex) Then
                LenInternalNum_Get = GetSetPbxLenSymeMex()
            End If
        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
            LenInternalNum_Get = 0
        End Try

    End Function

    '*  Name  IsSetPbxSymeMex
    '*-----------------------------------------------------------------
    Private Function IsSetPbxSymeMex() As Boolean
        Try
            ' A PrefixIfMore of 0, a negative value or a missing value all mean no PBX.
            If (GetSetPbxLenSymeMex() > 0) Then
                Return True
            Else
                Return False
            End If
        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
            Return False
        End Try
    End Function

    '*  Name  GetSetPbxLenSymeMex
    '*-----------------------------------------------------------------
    Private Function GetSetPbxLenSymeMex() As Integer
        ' Opens the PABX key under HKEY_LOCAL_MACHINE read-only. Appending "" turns a Nothing
        ' value into "" before Trim. A missing key or value leaves "", CInt then throws, and the
        ' Catch logs and returns 0.
        Dim sLoc As String = ""
        Dim nLoc As Integer = 0
        Try
            Dim key As RegistryKey = Registry.LocalMachine.OpenSubKey(SYMEMEX_REG_KEY_PABX, False)
            If Not (key Is Nothing) Then
                sLoc = key.GetValue("PrefixIfMore")
                key.Close()
                key = Nothing
            End If
            sLoc = Trim(sLoc & "")
            nLoc = CInt(sLoc)
        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
            nLoc = 0
        End Try
        GetSetPbxLenSymeMex = nLoc
    End Function

    '*  Name  IsSetRemoveLocal
    '*-----------------------------------------------------------------
    Private Function IsSetRemoveLocal() As Boolean
        ' Always False, so GetNumber_ModifyString strips the local prefix only when its caller
        ' passes bRemoveLocal.
        IsSetRemoveLocal = False

    End Function

    '*  Name  IsSetRemoveLong
    '*-----------------------------------------------------------------
    Private Function IsSetRemoveLong() As Boolean
        ' Always False, so the long-distance prefix is stripped only when the caller passes
        ' bRemoveLong.
        IsSetRemoveLong = False

    End Function

    '*  Name  IsSetClip
    '*-----------------------------------------------------------------
    Private Function IsSetClip() As Boolean
        Dim sLoc As String
        IsSetClip = False
        Try
            ' DisplayCanonicalFlag defaults to "1", so canonical formatting in
            ' GetNumber_ClipFromString stays on unless the setting holds other text.
            sLoc = myApp.oConfiguration.GetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_DisplayCanonicalFlag", "1")
            If sLoc = "1" Then
                IsSetClip = True
            End If
        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
            IsSetClip = False
        End Try

    End Function

    '*  Name  IsSetRemoveFirst
    '*-----------------------------------------------------------------
    Private Function IsSetRemoveFirst() As Boolean
        ' Always False, so GetNumber_ModifyString never applies the one-argument RemoveFirst on
        ' its own.
        IsSetRemoveFirst = False

    End Function

    '*  Name  IsSetAddPrefix
    '*-----------------------------------------------------------------
    Private Function IsSetAddPrefix() As Boolean
        ' Always False, so SetPrefix is not applied by GetNumber_ModifyString.
        IsSetAddPrefix = False

    End Function

    '*  Name  GetSFirstToRemove
    '*-----------------------------------------------------------------
    Private Function GetSFirstToRemove() As Integer
        Dim sLoc As String
        Dim nLoc As Integer
        GetSFirstToRemove = 0
        Try
            ' Count of leading characters the one-argument RemoveFirst cuts; text that IsNumber
            ' rejects gives 0.
            sLoc = myApp.oConfiguration.GetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_FirstToRemove", "0")
            If IsNumber(sLoc) Then
                nLoc = CInt(sLoc)
                GetSFirstToRemove = nLoc
            End If
        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
            GetSFirstToRemove = 0
        End Try

    End Function

    '*  Name  GetSetPrefix
    '*-----------------------------------------------------------------
    Private Function GetSetPrefix() As String
        GetSetPrefix = ""
        Try
            ' Text SetPrefix puts in front of a number; empty by default.
            GetSetPrefix = myApp.oConfiguration.GetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_PrefixToAdd", "")
        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
            GetSetPrefix = ""
        End Try

    End Function

    '*  Name  RemoveLocal
    '*-----------------------------------------------------------------
    Private Function RemoveLocal(ByVal sNumber As String) As String
        Dim sLocNumber As String = sNumber
        Dim nLen As Integer
        Dim sLoc As String

        RemoveLocal = sLocNumber
        Try
            ' Cuts the local prefix only when the number starts with it. getLocalPrefix returns
            ' "", so the nLen check leaves the number unchanged.
            sLoc = getLocalPrefix()
            nLen = Len(sLoc)
            If nLen > 0 Then
                If Mid(sNumber, 1, nLen) = sLoc Then
                    RemoveLocal = Mid(sNumber, nLen + 1)
                End If
            End If
        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
            RemoveLocal = sLocNumber
        End Try

    End Function

    '*  Name  RemoveLong
    '*-----------------------------------------------------------------
    Private Function RemoveLong(ByVal sNumber As String) As String
        Dim sLocNumber As String = sNumber
        Dim nLen As Integer
        Dim sLoc As String

        RemoveLong = sLocNumber
        Try
            ' Same as RemoveLocal for the long-distance prefix, which getLongPrefix also returns
            ' as "".
            sLoc = getLongPrefix()
            nLen = Len(sLoc)
            If nLen > 0 Then
                If Mid(sNumber, 1, nLen) = sLoc Then
                    RemoveLong = Mid(sNumber, nLen + 1)
                End If
            End If

        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
            RemoveLong = sLocNumber
        End Try

    End Function

    '*  Name  IsClip
    '*-----------------------------------------------------------------
    Private Function IsClip(ByVal sNumber As String) As Boolean
        IsClip = False
        Try
            ' True for numbers already in international form, starting with "+" or "00".
            If Mid(sNumber, 1, 1) = "+" Then
                IsClip = True
                Exit Function
            End If
            If Mid(sNumber, 1, 2) = "00" Then
                IsClip = True
                Exit Function
            End If

        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
            IsClip = False
        End Try

    End Function

    '*  Name  RemoveFirst
    '*-----------------------------------------------------------------
    Private Function RemoveFirst(ByVal sNumber As String) As String
        Dim sLocNumber As String = sNumber
        Dim nFirstToRemove As Integer
        Dim nLen As Integer
        RemoveFirst = sLocNumber
        Try
            ' Drops the first N characters, with N from configuration, only when the number is
            ' longer than N; with N=1, "01234" becomes "1234" but "0" stays.
            nLen = Len(sNumber)
            nFirstToRemove = GetSFirstToRemove()
            If nLen > nFirstToRemove Then
                RemoveFirst = Mid(sNumber, nFirstToRemove + 1)
            End If
        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
            RemoveFirst = sLocNumber
        End Try

    End Function

    '*  Name  SetPrefix
    '*-----------------------------------------------------------------
    Private Function SetPrefix(ByVal sNumber As String) As String
        Dim sLocNumber As String = sNumber
        SetPrefix = sLocNumber
        Try
            SetPrefix = GetSetPrefix() & sNumber
        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
            SetPrefix = sLocNumber
        End Try

    End Function

    '*  Name  GetPhoneNumFromTapiString
    '*  COMMENT
    '*      CLIP-Nr. aus von TAPI übergebener Nr. ermitteln
    '*      Rückgabe: CLIP-Formatierte Nr.
    '*-----------------------------------------------------------------
    Friend Function GetPhoneNumFromTapiString(ByVal sNumber As String) As String
        Try
            ' GetNumber_ModifyString runs first without flags. With the IsSet* switches above
            ' returning False, it hands the string on unchanged, so the result equals
            ' GetNumber_ClipFromString of the input. Any exception gives "".
            Return GetNumber_ClipFromString(GetNumber_ModifyString(sNumber))
        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
            Return ""
        End Try
    End Function

    '*  Name  IsLongDistance
    '*-----------------------------------------------------------------
    Private Function IsLongDistance(ByVal sNumber As String) As Boolean
        Dim sLoc As String = ""
        Dim sPrefix As String
        Dim sTapiNum As String

        Try
            ' False for numbers in the own country and area ("004989…" with 49 and 89), for
            ' own-area numbers ("089…") and for numbers without a leading zero. Every other number
            ' starting with "0" is True, e.g. "0301234".
            sTapiNum = GetTapiClipFormat(sNumber)

            '  0891234566 -> 0891234566 -> 08912345
            '  00498912345 -> 004989    -> 0
            Dim nLen As Integer
            sLoc = Mid(sTapiNum, 1, 2)
            If sLoc = "00" Then

                '  00498912345 -> 0049089 -> "00" & "49" & "089"

                sPrefix = "00" & getCountryCode() & getAreaCode()
                nLen = Len(sPrefix)
                sLoc = Mid(sTapiNum, 1, nLen)
                If sLoc = sPrefix Then
                    IsLongDistance = False
                    Exit Function
                End If

                IsLongDistance = True
                Exit Function

            ElseIf Mid(sLoc, 1, 1) = "0" Then

                '  0891234566 -> 0891234566 -> 08912345

                sPrefix = "0" & getAreaCode()
                nLen = Len(sPrefix)
                sLoc = Mid(sTapiNum, 1, nLen)
                If sLoc = sPrefix Then
                    IsLongDistance = False
                    Exit Function
                End If

                IsLongDistance = True
                Exit Function

            End If

            IsLongDistance = False

        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
            IsLongDistance = False
        End Try

    End Function

    '*  Name  RemoveLocalCountryPrefix
    '*-----------------------------------------------------------------
    Private Function RemoveLocalCountryPrefix(ByVal sNumber As String) As String
        ' Replaces "00" plus the own country code with "0", e.g. "0049891234" to "0891234". Other
        ' numbers come back in GetTapiClipFormat form.
        Dim sTapiNumber As String = GetTapiClipFormat(sNumber)

        Try
            Dim sLoc As String = Mid(sTapiNumber, 1, 2)
            If sLoc = "00" Then
                Dim nLen As Integer
                Dim sPrefix As String
                sPrefix = "00" & getCountryCode()
                nLen = Len(sPrefix)
                sLoc = Mid(sTapiNumber, 1, nLen)
                If sLoc = sPrefix Then
                    RemoveLocalCountryPrefix = "0" & Mid(sTapiNumber, nLen + 1)
                    Exit Function
                End If
                RemoveLocalCountryPrefix = sTapiNumber
                Exit Function

            End If
            RemoveLocalCountryPrefix = sTapiNumber

        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
            RemoveLocalCountryPrefix = sTapiNumber
        End Try

    End Function


    '*  Name  IsCityAreaPrefix
    '*-----------------------------------------------------------------
    Private Function IsCityAreaPrefix(ByVal sNumber As String) As Boolean
        Dim sLocNumber As String = sNumber
        Dim sCheck As String

        IsCityAreaPrefix = False

        Try

            ' True only for a single leading "0"; a "00" number returns False, so this function
            ' and IsCountryAreaPrefix never both hold for one number.
            sCheck = Mid(sLocNumber, 1, 2)
            ' Wenn CountryAreaCode vorhanden, abschneiden bis lokale Vorwahl vorhanden ist
            If sCheck = "00" Then
                Exit Function
            End If

            sCheck = Mid(sLocNumber, 1, 1)
            ' Wenn CityAreaCode vorhanden, abschneiden bis lokale Vorwahl vorhanden ist
            If sCheck = "0" Then
                IsCityAreaPrefix = True
                Exit Function
            End If

        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
        End Try

    End Function

    '*  Name  IsCountryAreaPrefix
    '*-----------------------------------------------------------------
    Private Function IsCountryAreaPrefix(ByVal sNumber As String) As Boolean
        Dim sLocNumber As String = sNumber
        Dim sCheck As String

        IsCountryAreaPrefix = False

        Try

            sCheck = Mid(sLocNumber, 1, 2)
            ' Wenn CountryAreaCode vorhanden, abschneiden bis lokale Vorwahl vorhanden ist
            If sCheck = "00" Then
                IsCountryAreaPrefix = True
                Exit Function
            End If

        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
        End Try

    End Function

    '*  Name  IsMyCountryAreaPrefixExt
    '*-----------------------------------------------------------------
    Private Function IsMyCountryAreaPrefixExt(ByVal sNumber As String) As Boolean
        ' Same test as IsMyCountryAreaPrefix for a number given without "00"; "49891234" with
        ' country 49 is True.
        Dim sLocNumber As String = "00" & sNumber
        Dim sCheck As String

        IsMyCountryAreaPrefixExt = False
        Try

            sCheck = Mid(sLocNumber, 1, 2 + Len(getCountryCode()))
            ' Wenn CountryAreaCode vorhanden, abschneiden bis lokale Vorwahl vorhanden ist
            If sCheck = "00" & getCountryCode() Then
                IsMyCountryAreaPrefixExt = True
                Exit Function
            End If

        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
        End Try

    End Function

    '*  Name  IsMyCountryAreaPrefix
    '*-----------------------------------------------------------------
    Private Function IsMyCountryAreaPrefix(ByVal sNumber As String) As Boolean
        Dim sLocNumber As String = sNumber
        Dim sCheck As String

        IsMyCountryAreaPrefix = False

        Try

            ' Compares the first 2 + length-of-country-code characters with "00" plus the own
            ' country; with 49, "00493012" matches and "00431234" does not.
            sCheck = Mid(sLocNumber, 1, 2 + Len(getCountryCode()))
            ' Wenn CountryAreaCode vorhanden, abschneiden bis lokale Vorwahl vorhanden ist
            If sCheck = "00" & getCountryCode() Then
                IsMyCountryAreaPrefix = True
                Exit Function
            End If

        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
        End Try

    End Function

    '*  Name  IsMyCountryAndCityAreaPrefix
    '*-----------------------------------------------------------------
    Private Function IsMyCountryAndCityAreaPrefix(ByVal sNumber As String) As Boolean
        Dim sLocNumber As String = sNumber
        Dim sCheck As String
        Dim sArea As String

        IsMyCountryAndCityAreaPrefix = False

        Try
            ' Example with country 49 and area 89: "0049891234" matches, "0049301234" does not.
            sArea = getAreaCode()
            sCheck = Mid(sLocNumber, 1, 2 + Len(getCountryCode()) + Len(sArea))
            ' Wenn CountryAreaCode vorhanden, abschneiden bis lokale Vorwahl vorhanden ist
            ' An empty area code matches no number.
            If sArea <> "" AndAlso sCheck = "00" & getCountryCode() & sArea Then
                IsMyCountryAndCityAreaPrefix = True
                Exit Function
            End If

        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
        End Try

    End Function

    '*  Name  IsMyCityAreaPrefix
    '*-----------------------------------------------------------------
    Private Function IsMyCityAreaPrefix(ByVal sNumber As String) As Boolean
        Dim sLocNumber As String = sNumber
        Dim sCheck As String
        Dim nAreaLen As Long

        IsMyCityAreaPrefix = False

        Try

            ' Example: area "89" matches "0891234" but not "0301234".
            sCheck = getAreaCode()
            nAreaLen = Len(sCheck)
            ' The caller has already seen a leading "0", so the comparison starts at position 2.
            ' An empty area code matches no number.
            If nAreaLen > 0 AndAlso Mid(sLocNumber, 2, nAreaLen) = sCheck Then
                IsMyCityAreaPrefix = True
                Exit Function
            End If

        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
        End Try

    End Function

    '*  Name  IsPl
    '*-----------------------------------------------------------------
    Private Function IsPl() As Boolean
        ' Reads the country code on every call and is True only for "48". This switches
        ' GetNumberToOutgoing to keeping area codes, or prepending them to local numbers.
        If getCountryCode() = "48" Then
            IsPl = True
            Exit Function
        End If
        IsPl = False
    End Function

    '*  Name  IsMobile
    '*-----------------------------------------------------------------
    Private Function IsMobile(ByVal sCountryNum As String, _
                               ByVal sNum As String) As Boolean
        IsMobile = False
        Try
            ' Any non-empty match counts. The matched text is discarded, and GetMobileLen repeats
            ' the same XML search to get its length.
            If GetMobilNumXml(sCountryNum, sNum) <> "" Then
                IsMobile = True
            Else
                IsMobile = False
            End If
        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
            IsMobile = False
        End Try


    End Function

    '*  Name  GetMobileLen
    '*-----------------------------------------------------------------
    Private Function GetMobileLen(ByVal sCountryNum As String, _
                               ByVal sNum As String) As Integer
        Dim sLocNum As String
        GetMobileLen = nDefaultMobil
        Try
            ' The default assigned above is always replaced: the result is the length of the
            ' matched prefix or 0. FormatFilteredToClip calls this only after IsMobile returned
            ' True.
            GetMobileLen = 0
            sLocNum = GetMobilNumXml(sCountryNum, sNum)
            If sLocNum <> "" Then
                GetMobileLen = Len(sLocNum)
            Else
                GetMobileLen = 0
            End If
        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
            GetMobileLen = 0
        End Try

    End Function

    '*  Name  GetCountryLen
    '*-----------------------------------------------------------------
    Private Function GetCountryLen(ByVal sNum As String) As Integer
        Dim sLocNum As String
        GetCountryLen = nDefaultCountry
        Try
            ' Returns 0 when no listed country prefix matches the leading digits.
            sLocNum = GetCountryNumXml(sNum)
            If sLocNum <> "" Then
                GetCountryLen = Len(sLocNum)
            Else
                GetCountryLen = 0
            End If
        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
            GetCountryLen = nDefaultCountry
        End Try

    End Function

    '*  Name  IsCity
    '*-----------------------------------------------------------------
    Private Function IsCity(ByVal sCountryNum As String, _
                               ByVal sNum As String) As Boolean
        IsCity = False
        Try
            ' Any non-empty city match counts; GetCityLen repeats the search for the length.
            If GetCityNumXml(sCountryNum, sNum) <> "" Then
                IsCity = True
            Else
                IsCity = False
            End If
        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
            IsCity = False
        End Try

    End Function

    '*  Name  GetCityLen
    '*-----------------------------------------------------------------
    Private Function GetCityLen(ByVal sCountryNum As String, _
                               ByVal sNum As String) As Integer
        Dim sLocNum As String
        GetCityLen = nDefaultCity
        Try
            ' Like GetMobileLen, the default is replaced at once; the result is the matched city
            ' prefix length or 0.
            GetCityLen = 0
            sLocNum = GetCityNumXml(sCountryNum, sNum)
            If sLocNum <> "" Then
                GetCityLen = Len(sLocNum)
            Else
                GetCityLen = 0
            End If

        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
            GetCityLen = 0
        End Try

    End Function

    '*  Name  GetDefaultCityLen
    '*-----------------------------------------------------------------
    Private Function GetDefaultCityLen(ByVal sCountryNum As String) As Integer
        ' Fixed table by country code; any code not listed gives 3.
        Select Case sCountryNum
            Case "49"
                GetDefaultCityLen = 4
            Case "48"
                GetDefaultCityLen = 2
            Case "41"
                GetDefaultCityLen = 2
            Case "43"
                GetDefaultCityLen = 4
            Case Else
                GetDefaultCityLen = 3
        End Select

    End Function

    '*  Name  GetDefaultMobileLen
    '*-----------------------------------------------------------------
    Private Function GetDefaultMobileLen(ByVal sCountryNum As String) As Integer
        ' Fixed table; "41" gives 2, and every other code gives 3.
        Select Case sCountryNum
            Case "49"
                GetDefaultMobileLen = 3
            Case "48"
                GetDefaultMobileLen = 3
            Case "41"
                GetDefaultMobileLen = 2
            Case "43"
                GetDefaultMobileLen = 3
            Case Else
                GetDefaultMobileLen = 3
        End Select

    End Function

    '*  Name  GetNumber_ModifyString
    '*-----------------------------------------------------------------
    Friend Function GetNumber_ModifyString(ByVal sString As String, Optional ByVal bRemoveLocal As Boolean = False, Optional ByVal bRemoveLong As Boolean = False) As String
        Dim sLocString As String
        Try
            ' Local is removed before long, and RemoveFirst runs before SetPrefix, so a prefix
            ' added here is not cut again in the same call.
            sLocString = sString

            If IsSetRemoveLocal() Or bRemoveLocal Then
                sLocString = RemoveLocal(sLocString)
            End If

            If IsSetRemoveLong() Or bRemoveLong Then
                sLocString = RemoveLong(sLocString)
            End If

            ' Either flag skips the configured RemoveFirst and SetPrefix steps entirely.
            If bRemoveLocal = False And bRemoveLong = False Then
                If IsSetRemoveFirst() Then
                    ' Z.B branchspecific 0?
                    sLocString = RemoveFirst(sLocString)
                End If

                If IsSetAddPrefix() Then
                    sLocString = SetPrefix(sLocString)
                End If
            End If

            GetNumber_ModifyString = sLocString

        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
            GetNumber_ModifyString = sString
        End Try

    End Function


    '*  Name  GetNumber_ClipFromString
    '*-----------------------------------------------------------------
    Friend Function GetNumber_ClipFromString(ByVal sString As String, Optional ByVal bFormatClip As Boolean = False, Optional ByVal bFormat1033 As Boolean = False) As String
        ' Main path from raw text to canonical form. Example with country 49, area 89 and no PBX:
        ' "+49 (0)89 1234567" becomes "+49 89 1234567", then "+49891234567", then "0049891234567".
        ' The minus and zero steps leave it unchanged, and the result is "+49 (89) 1234567".
        ' bFormatClip forces formatting when DisplayCanonicalFlag is off.
        Dim sLocNum As String
        Dim sLocString As String

        Try

            ' Eingabestring trimmen
            sLocString = Trim(sString)

            ' Wenn als Eingabestring ist leer übergeben, leeres Ergebnis zurückgeben.
            If sLocString = "" Then
                GetNumber_ClipFromString = sLocString
                Exit Function
            End If

            ' Eine zu lange Telefonnummer enstanden, sString zurückgeben.

            sLocNum = GetNumberString(sLocString)
            ' The 25-character limit counts digits only; a longer input is returned trimmed but
            ' otherwise unformatted.
            If Len(sLocNum) > 25 Then
                GetNumber_ClipFromString = sLocString
                Exit Function
            End If

            ' TurboDial
            sLocNum = GetNumberStringWild(sLocString)

            ' Wenn HSO vorhanden ist und die nummer kürzer ist als die Randwertgrenze 
            ' dann gebe die Nummr so wie sie ist zurück.
            If IsSetPbx() And Len(sLocNum) <= LenInternalNum_Get() Then
                ' PBX internal numbers come back with only digits, "*" and "#"; " 12-3 " with an
                ' internal length of 3 gives "123".
                GetNumber_ClipFromString = sLocNum
                Exit Function
            End If

            ' CTI Variables
            If IsSetClip() Or bFormatClip Then

                '   0891234566
                '00498912345 -> 004989    -> 0
                sLocNum = GetNumberStringWithoutMulti(sLocString)
                '87645 (n (a (867) 3215)))  0726435  5467645 - 789
                sLocNum = GetNumberStringWihoutBracketAndSpace(sLocNum)

                ' Eigentlich nur in USA wenn Telefon nummer als 
                sLocNum = GetNumberStringWithoutPlus(sLocNum)

                ' 1) Erstes Minus auf dem 3. Platz
                ' 2) Erstes Minus auf dem 4. Platz
                sLocNum = GetNumberStringWithoutMinus(sLocNum)

                ' Zero clean-up runs after the "+" conversion, so "+0049…", which becomes
                ' "000049…", is reduced to "0049…".
                sLocNum = GetNumberStringClearInternationalMark(sLocNum)

                If bFormat1033 Then
                    sLocNum = GetNumberStringWithoutProvider(sLocNum)
                End If

                ' City zeros are removed before FormatFilteredToClip, whose own-country tests
                ' expect the area code directly after "00" and the country code, e.g. "0049089…"
                ' becomes "004989…".
                sLocNum = GetNumberStringClearCityMark(sLocNum)

                sLocNum = FormatFilteredToClip(sLocNum)

                GetNumber_ClipFromString = sLocNum
                Exit Function
            End If

            ' With formatting off and no PBX match, the trimmed input comes back unchanged.
            GetNumber_ClipFromString = sLocString

        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
            GetNumber_ClipFromString = sString
        End Try

    End Function


    '*  Name  GetNumber_TapiFromClip
    '*-----------------------------------------------------------------
    Friend Function GetNumber_TapiFromClip(ByVal sClip As String) As String
        ' Canonical "+49 (89) 1234567" dials as "1234567" for own country 49 and area 89.
        GetNumber_TapiFromClip = GetNumberToOutgoing(sClip)
    End Function

    '*  Name  GetNumber_TapiFromString
    '*-----------------------------------------------------------------
    Friend Function GetNumber_TapiFromString(ByVal sString As String) As String
        ' Raw text is first made canonical and then turned into the dial string, so both the PBX
        ' short-number rule and the own-area shortening apply.
        GetNumber_TapiFromString = GetNumberToOutgoing(GetNumber_ClipFromString(sString))
    End Function

    '*  Name  ClearAreaCode
    '*-----------------------------------------------------------------
    Private Function ClearAreaCode(ByVal sAreaCode As String) As String
        ' Removes one leading "0" only: "089" becomes "89", "0089" becomes "089". On error the
        ' input is returned, since the result was set before the Try.
        ClearAreaCode = sAreaCode
        Try
            If sAreaCode <> "" Then
                If Mid(sAreaCode, 1, 1) = "0" Then
                    sAreaCode = Mid(sAreaCode, 2)
                End If
            End If

            ClearAreaCode = sAreaCode
        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
        End Try

    End Function

    '*  Name  getAreaCode
    '*-----------------------------------------------------------------
    Friend Function getAreaCode() As String
        ' All prefix tests use this form without a leading zero and add "0" or "00" plus the
        ' country code themselves; an empty result makes the own-area tests fail.
        getAreaCode = String.Empty
        Try
            getAreaCode = getAreaCodeAllString()
            getAreaCode = ClearAreaCode(getAreaCode)
        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
        End Try

    End Function

    Private Function Use_CTI_Locations_Check() As Boolean
        Use_CTI_Locations_Check = False
        Try
            ' When True, country and area code come only from the CTI sources; configuration and
            ' Windows locations are not consulted.
            If myApp.mSymeMex Or clsCTI_Client_DataExchange.Check_Enabled Then
                Use_CTI_Locations_Check = True
            End If
        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
        End Try
    End Function

    Private Function CTI_AreaCode_Get() As String
        CTI_AreaCode_Get = String.Empty
        Try
            ' mSymeMex takes precedence over the CTI client.
            If (myApp.mSymeMex) Then
                CTI_AreaCode_Get = getSymeMexAreaCode()
            ElseIf (clsCTI_Client_DataExchange.Check_Enabled) Then
                CTI_AreaCode_Get = CTI_Client_AreaCode_Get()
            End If
        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
        End Try
    End Function

    Private Function braraVio_AreaCode_Get() As String
        braraVio_AreaCode_Get = String.Empty
        Try
            braraVio_AreaCode_Get = myApp.oConfiguration.GetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_AreaLocalCode", "")
            ' There is no fixed fallback for the area code. With neither a setting nor a Windows
            ' location value it is empty, and IsMyCityAreaPrefix then matches no number.
            If braraVio_AreaCode_Get = "" Then
                braraVio_AreaCode_Get = getWinAreaCode()
            End If
        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
        End Try

    End Function


    '*  Name  getAreaCodeAllString
    '*-----------------------------------------------------------------
    Friend Function getAreaCodeAllString() As String
        getAreaCodeAllString = ""
        Try
            ' Returns the area code as stored, possibly with a leading zero; getAreaCode strips
            ' it.
            If (Use_CTI_Locations_Check()) Then
                getAreaCodeAllString = CTI_AreaCode_Get()
            Else
                getAreaCodeAllString = braraVio_AreaCode_Get()
            End If
        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)

        End Try

    End Function

    '*  Name  getCountryCode
    '*  COMMENT
    '*      Anforderung an BRARAVIO
    '* 1. Falls eingebunden CTL_CLIENT benutzen ;-)
    '* 2. Falls eigene Lokations benutzen
    '* 3. Ansonsten Defaults: Punkt
    '*-----------------------------------------------------------------
    Friend Function getCountryCode() As String
        getCountryCode = String.Empty
        Try
            ' Nothing is cached: each call reads settings or registry again, and one
            ' FormatFilteredToClip call reads the country code several times. Without a CTI source
            ' the result is never empty: setting, then Windows location, then "49". With mSymeMex
            ' a missing registry key gives "".
            If (Use_CTI_Locations_Check()) Then
                getCountryCode = CTI_CountryCode_Get()
            Else
                getCountryCode = braraVio_CountryCode_Get()
            End If
        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
        End Try

    End Function

    ''*****************************************************************************************************
    'Name       : CTI_CountryCode_Get
    'Comment    : 2021.02.25
    ''*****************************************************************************************************
    Private Function CTI_CountryCode_Get() As String
        CTI_CountryCode_Get = String.Empty
        Try
            ' mSymeMex is checked first, so the CTI client is asked only when it is off.
            If (myApp.mSymeMex) Then
                CTI_CountryCode_Get = getSymeMexCountryCode()
                Exit Function
            End If
            If (clsCTI_Client_DataExchange.Check_Enabled) Then
                CTI_CountryCode_Get = CTI_Client_CountryCode_Get()
                Exit Function
            End If
        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
        End Try
    End Function

    '*  Name  braraVio_CountryCode_Get
    '*  COMMENT
    '* 2. Falls eigene Lokations benutzen
    '* 3. Ansonsten Defaults: Punkt
    '*-----------------------------------------------------------------
    Private Function braraVio_CountryCode_Get() As String
        braraVio_CountryCode_Get = String.Empty
        Try
            braraVio_CountryCode_Get = myApp.oConfiguration.GetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_CountryCode", "")
            If braraVio_CountryCode_Get = "" Then
                braraVio_CountryCode_Get = getWinCountryCode()
            End If
            If braraVio_CountryCode_Get = "" Then
                braraVio_CountryCode_Get = "49"
            End If
        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
        End Try

    End Function

    '*  Name  getSymeMexCountryCode
    '*-----------------------------------------------------------------
    Private Function getSymeMexCountryCode() As String
        Dim sLocalCountryCode As String = ""
        Try
            ' Read-only open of the call key under HKEY_LOCAL_MACHINE; a missing key yields "".
            Dim key As RegistryKey = Registry.LocalMachine.OpenSubKey(SYMEMEX_REG_KEY_CALL, False)
            If Not (key Is Nothing) Then
                sLocalCountryCode = key.GetValue("CountryCode")
                key.Close()
                key = Nothing
            End If
        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
        End Try
        Return sLocalCountryCode
    End Function

    '*  Name  getSymeMexAreaCode
    '*-----------------------------------------------------------------
    Private Function getSymeMexAreaCode() As String
        Dim sLocalAreaCode As String = ""
        Try
            ' Same call key as getSymeMexCountryCode, reading AreaCode; a missing key yields "".
            Dim key As RegistryKey = Registry.LocalMachine.OpenSubKey(SYMEMEX_REG_KEY_CALL, False)
            If Not (key Is Nothing) Then
                sLocalAreaCode = key.GetValue("AreaCode")
                key.Close()
                key = Nothing
            End If

        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
        End Try
        Return sLocalAreaCode
    End Function

    '*  Name  CTI_Client_AreaCode_Get
    '*-----------------------------------------------------------------
    Private Function CTI_Client_AreaCode_Get() As String
        CTI_Client_AreaCode_Get = String.Empty
        Try
            ' Reads AreaCode from the Call Parameters section through modRegistry_TeliBar, with an
            ' empty default.
            CTI_Client_AreaCode_Get = modRegistry_TeliBar.GetRegValueHKCU_TeliBar("Call Parameters", "AreaCode", String.Empty)
        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
        End Try
    End Function

    '*  Name  CTI_Client_CountryCode_Get
    '*-----------------------------------------------------------------
    Private Function CTI_Client_CountryCode_Get() As String
        CTI_Client_CountryCode_Get = String.Empty
        Try
            ' Reads CountryCode from the same section, defaulting to "49" when the value is
            ' absent.
            CTI_Client_CountryCode_Get = modRegistry_TeliBar.GetRegValueHKCU_TeliBar("Call Parameters", "CountryCode", "49")
        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
        End Try
    End Function

    '*  Name  getLocalPrefix
    '*  COMMENT
    '*      (local, prefix for using Public telephone lines and internal)
    '* -------------------------------------------------------------------------------
    Friend Function getLocalPrefix() As String
        ' Returns "" on every call, so GetNumberToOutgoing and RemoveLocal add or cut nothing with
        ' it.
        getLocalPrefix = ""
        Try
            getLocalPrefix = ""
        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
        End Try

    End Function

    '*  Name  getLongPrefix
    '*  COMMENT
    '*      (long, prefix for "long Distance telephone calls" 01088,00897? * )
    '*-------------------------------------------------------------------------------
    Friend Function getLongPrefix() As String
        ' Returns "" on every call, so foreign numbers keep their "00" form in
        ' GetNumberToOutgoing.
        getLongPrefix = ""
        Try
            getLongPrefix = ""
        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
        End Try

    End Function

    '*  Name  getInternationalPrefix
    '*-------------------------------------------------------------------------------
    Friend Function getInternationalPrefix() As String
        getInternationalPrefix = ""
        Try
            ' Configured international access code, "00" when unset.
            getInternationalPrefix = myApp.oConfiguration.GetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_InternationalPrefix", "00")
        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
        End Try
    End Function

    '*  Name  getOutPrefix
    '*-------------------------------------------------------------------------------
    Friend Function getOutPrefix() As String
        getOutPrefix = ""
        Try
            getOutPrefix = myApp.oConfiguration.GetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_OutPrefix", "")
        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
        End Try
    End Function

    '*  Name  getNumLenForUseOutPrefix
    '*-------------------------------------------------------------------------------
    Friend Function getNumLenForUseOutPrefix() As String
        getNumLenForUseOutPrefix = ""
        Try
            ' Raw text of the same setting that getNumLenForUseOutPrefixAsInteger parses.
            getNumLenForUseOutPrefix = myApp.oConfiguration.GetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_UseOutPrefixIfNumLenIs", "")
        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
        End Try

    End Function

    '*  Name  getNumLenForUseOutPrefixAsInteger
    '*-------------------------------------------------------------------------------
    Friend Function getNumLenForUseOutPrefixAsInteger() As Integer
        ' -1 means the out prefix is not applied: either the setting is empty or CInt fails on
        ' non-numeric text.
        getNumLenForUseOutPrefixAsInteger = -1
        Dim sNumLen As String
        Try
            sNumLen = myApp.oConfiguration.GetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_UseOutPrefixIfNumLenIs", "")
            If sNumLen <> "" Then
                getNumLenForUseOutPrefixAsInteger = CInt(sNumLen)
            End If
        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
            getNumLenForUseOutPrefixAsInteger = -1
        End Try
    End Function

    '*  Name  getInFilterCut
    '*-------------------------------------------------------------------------------
    Friend Function getInFilterCut() As String
        getInFilterCut = ""
        Try
            ' Filter text DoPrefixIncoming cuts before adding getInFilterAdd; an empty value makes
            ' that step do nothing.
            getInFilterCut = myApp.oConfiguration.GetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_InFilterCut", "")
        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
        End Try

    End Function

    '*  Name  getInFilterAdd
    '*-------------------------------------------------------------------------------
    Friend Function getInFilterAdd() As String
        getInFilterAdd = ""
        Try
            getInFilterAdd = myApp.oConfiguration.GetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_InFilterAdd", "")
        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
        End Try

    End Function

    '*  Name  getOutFilterCut
    '*-------------------------------------------------------------------------------
    Friend Function getOutFilterCut() As String
        getOutFilterCut = ""
        Try
            ' Filter text DoPrefixOutgoing cuts before adding getOutFilterAdd; empty by default.
            getOutFilterCut = myApp.oConfiguration.GetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_OutFilterCut", "")
        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
        End Try

    End Function

    '*  Name  getOutFilterAdd
    '*-------------------------------------------------------------------------------
    Friend Function getOutFilterAdd() As String
        getOutFilterAdd = ""
        Try
            getOutFilterAdd = myApp.oConfiguration.GetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_OutFilterAdd", "")
        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
        End Try

    End Function

    '*  Name  RemoveFirst
    '*-----------------------------------------------------------------
    Private Function RemoveFirst(ByVal sNumber As String, _
                                 ByVal sFirstToRemove As String) As String
        Dim sLocNumber As String = sNumber
        Dim nLenFirstToRemove As Integer
        Dim nLen As Integer
        RemoveFirst = sLocNumber
        Try
            ' Cuts sFirstToRemove only when the number starts with it and is strictly longer; with
            ' prefix "0", "0" stays "0" and "0891" becomes "891".
            nLen = Len(sNumber)
            nLenFirstToRemove = Len(sFirstToRemove)
            If nLen > nLenFirstToRemove Then
                If Mid(sNumber, 1, nLenFirstToRemove) = sFirstToRemove Then
                    RemoveFirst = Mid(sNumber, nLenFirstToRemove + 1)
                End If
            End If
        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
            RemoveFirst = sLocNumber
        End Try

    End Function

    '*  Name  CutPrefix
    '*-----------------------------------------------------------------
    Private Sub CutPrefix(ByRef sNumber As String, _
                                 ByVal sPrefix As String)
        Dim sLoc As String

        Try
            sLoc = sNumber

            ' Changes sNumber in place through ByRef; an empty prefix leaves it unchanged.
            If Len(sPrefix) > 0 Then
                sLoc = RemoveFirst(sLoc, sPrefix)
            End If

            sNumber = sLoc

        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
        End Try

    End Sub

    '*  Name  AddPrefix
    '*-----------------------------------------------------------------
    Private Sub AddPrefix(ByRef sNumber As String, _
                                 ByVal sPrefix As String)
        Dim sLoc As String

        Try
            sLoc = sNumber

            ' Changes sNumber in place through ByRef; an empty prefix adds nothing.
            If Len(sPrefix) > 0 Then
                sLoc = sPrefix & sLoc
            End If

            sNumber = sLoc

        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
        End Try

    End Sub

    '*  Name  DoPrefixIncoming
    '*-----------------------------------------------------------------
    Friend Sub DoPrefixIncoming(ByRef sNumber As String)

        Try
            ' With a PBX, numbers no longer than LenInternalNum_Get are internal and left alone.
            ' All others, and every number without a PBX, are cut and then added to. Example with
            ' cut "0" and add "0049": "0891234" becomes "891234" and then "0049891234". Cutting
            ' first keeps the added prefix from being cut.
            If IsSetPbx() Then
                If Len(sNumber) > LenInternalNum_Get() Then
                    CutPrefix(sNumber, getInFilterCut())
                    AddPrefix(sNumber, getInFilterAdd())
                End If
            Else
                CutPrefix(sNumber, getInFilterCut())
                AddPrefix(sNumber, getInFilterAdd())
            End If
        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
        End Try

    End Sub

    '*  Name  DoPrefixOutgoing
    '*-----------------------------------------------------------------
    Friend Sub DoPrefixOutgoing(ByRef sNumber As String)

        Try
            ' Same rule with the outgoing filter settings; with a PBX and an internal length of 3,
            ' "123" passes untouched.
            If IsSetPbx() Then
                If Len(sNumber) > LenInternalNum_Get() Then
                    CutPrefix(sNumber, getOutFilterCut())
                    AddPrefix(sNumber, getOutFilterAdd())
                End If
            Else
                CutPrefix(sNumber, getOutFilterCut())
                AddPrefix(sNumber, getOutFilterAdd())
            End If
        Catch ex As System.Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, , False, True)
        End Try

    End Sub

End Module
