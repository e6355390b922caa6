' Resolves the installation folders of the client components and the dialing parameters from the
' registry once, at construction, and formats phone numbers for dialing. Machine paths are read
' from HKLM with defaults derived from one another; the resource path is read per user.
' CompleteNumber turns a raw number into a canonical form. It keeps only '+' and digits and leaves
' short internal numbers unchanged. Otherwise it folds German international forms back to a
' national form, strips a leading 010-style prefix and then prepends the country code. A single
' instance is created as gTMFunctions in TMmodMain.
Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Imports System.Text.StringBuilder
Imports Microsoft.Win32
<ComVisible(False)> Friend Class TMclsSymeMexFunctions


    ''' <summary>
    ''' Registry key, relative to the hive, used under both HKLM and HKCU for the stored paths.
    ''' </summary>
    Private Const mcSymeMexRegKey As String = "SOFTWARE\Symemex\Client\"
    ' Pfad der anderen Komponenten
    Private mCommonPath As String
    Private mTRIUSPath As String
    Private mSymeMexPath As String
    Private mTeliBookPath As String
    Private mTeliMemoPath As String
    Private mLCRPath As String
    Private mPicResPath As String
    Private mEigeneVorwahl As String
    Private mEigenesLand As String
    Private mMaxLenInternal As Short
    Private mstrMaxLenInternal As String
    Private mDefaultIconPhone As String
    Private mDefaultIconProtocol As String
    Private mDefaultIconPhBook As String
    Private mDefaultIconSD As String
    Private mDefaultIconDial As String
    Private mDefaultIconNoDrop As String

    ''' <summary>
    ''' Returns the same key constant as SymeMexRegKey.
    ''' </summary>
    Friend Function GetSymeMexReg() As String
        Dim TMRegistry As String

        TMRegistry = mcSymeMexRegKey

        Return TMRegistry

    End Function

    Friend ReadOnly Property PathCommon() As String
        Get
            Return mCommonPath

        End Get
    End Property

    Friend ReadOnly Property PathTrius() As String
        Get
            Return mTRIUSPath

        End Get
    End Property


    ''' <summary>
    ''' Relies on mPicResPath ending in a backslash, which FinishPath ensures when the path is read
    ''' at construction.
    ''' </summary>
    Friend ReadOnly Property PathPicResToolbar() As String
        Get
            Return mPicResPath & "ToolBar\"

        End Get
    End Property

    Friend Property PathPicRes() As String
        Get
            Return mPicResPath

        End Get
        Set(ByVal value As String)
            ' The setter writes the new path to the current user's key before updating the field.
            ' It stores the value as given, without adding a trailing backslash.
            WriteRegValue(Registry.CurrentUser, mcSymeMexRegKey, "TMRessourcePath", value)
            mPicResPath = value
        End Set
    End Property

    Friend ReadOnly Property PathSymeMex() As String
        Get
            Return mSymeMexPath

        End Get
    End Property

    Friend ReadOnly Property PathTeliBook() As String
        Get
            Return mTeliBookPath

        End Get
    End Property

    Friend ReadOnly Property PathTeliMemo() As String
        Get
            Return mTeliMemoPath

        End Get
    End Property

    Friend ReadOnly Property PathLCR() As String
        Get
            Return mLCRPath

        End Get
    End Property

    Friend ReadOnly Property DefaultIconName_Phone() As String
        Get
            Return mDefaultIconPhone

        End Get
    End Property

    Friend ReadOnly Property DefaultIconName_Book() As String
        Get
            Return mDefaultIconPhBook

        End Get
    End Property


    Friend ReadOnly Property SymeMexRegKey() As String
        Get
            Return mcSymeMexRegKey

        End Get
    End Property

    Friend Property EigeneVorwahl() As String
        Get
            Return mEigeneVorwahl

        End Get
        Set(ByVal value As String)
            ' A value set here lasts only until the next CompleteNumber call, which rereads
            ' AreaCode from the registry.
            mEigeneVorwahl = value

        End Set
    End Property

    Friend ReadOnly Property EigenesLand() As String
        Get
            Return mEigenesLand

        End Get
    End Property

    ' get the maximum length of internal numbers
    Friend ReadOnly Property MaxLenInternal() As Short
        Get
            ' CompleteNumber treats numbers up to this many characters as internal and returns
            ' them unchanged.
            Return mMaxLenInternal

        End Get

    End Property

    ''' <summary>
    ''' Order matters: the TriusPath default is derived from CommonPath, the TeliBook, TeliMemo and
    ''' LCR defaults from TriusPath, and the resource default from SymeMexPath. Each resolved
    ''' machine path is written back to HKLM, so defaults become stored values. The resource path is
    ''' per user and only read.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()

        ' nicht triusadmin, dann common-path aus Registry lesen
        ' (bei Netzwerkinstallation wird  der lokale Pfad auf
        ' dem Server eingetragen und dann mit Anwendername angemeldet)
        mCommonPath = FinishPath(GetRegValue(Registry.LocalMachine, mcSymeMexRegKey, "CommonPath", My.Application.Info.DirectoryPath))
        WriteRegValue(Registry.LocalMachine, mcSymeMexRegKey, "CommonPath", mCommonPath)

        ' The default TriusPath is the parent of CommonPath. The backslash search starts before
        ' the trailing backslash, so 'C:\Apps\Client\Common\' gives 'C:\Apps\Client\'.
        mTRIUSPath = Left(mCommonPath, InStrRev(mCommonPath, "\", VB.Len(mCommonPath) - 1))
        mTRIUSPath = FinishPath(GetRegValue(Registry.LocalMachine, mcSymeMexRegKey, "TriusPath", mTRIUSPath))
        WriteRegValue(Registry.LocalMachine, mcSymeMexRegKey, "TriusPath", mTRIUSPath)

        mSymeMexPath = FinishPath(GetRegValue(Registry.LocalMachine, mcSymeMexRegKey, "SymeMexPath", mTRIUSPath & "SymeMex\"))
        WriteRegValue(Registry.LocalMachine, mcSymeMexRegKey, "SymeMexPath", mSymeMexPath)

        mPicResPath = FinishPath(GetRegValue(Registry.CurrentUser, mcSymeMexRegKey, "TMRessourcePath", mSymeMexPath & "Res\TeliMet\"))

        mTeliBookPath = FinishPath(GetRegValue(Registry.LocalMachine, mcSymeMexRegKey, "TeliBookPath", mTRIUSPath & "TeliBook\"))
        WriteRegValue(Registry.LocalMachine, mcSymeMexRegKey, "TeliBookPath", mTeliBookPath)

        mTeliMemoPath = FinishPath(GetRegValue(Registry.LocalMachine, mcSymeMexRegKey, "TeliMemoPath", mTRIUSPath & "TeliMemo\"))
        WriteRegValue(Registry.LocalMachine, mcSymeMexRegKey, "TeliMemoPath", mTeliMemoPath)

        mLCRPath = FinishPath(GetRegValue(Registry.LocalMachine, mcSymeMexRegKey, "LCRPath", mTRIUSPath & "LCR\"))
        WriteRegValue(Registry.LocalMachine, mcSymeMexRegKey, "LCRPath", mLCRPath)

        mEigeneVorwahl = GetRegValue(Registry.LocalMachine, "SOFTWARE\Symemex\Client\Call Parameters", "AreaCode", "")
        mEigenesLand = GetRegValue(Registry.LocalMachine, "SOFTWARE\Symemex\Client\Call Parameters", "Countrycode", "")

        ' get the maximum length of internal numbers
        ' (The entry "PrefixIfMore" should be > than this)
        mstrMaxLenInternal = GetRegValue(Registry.LocalMachine, "SOFTWARE\Symemex\Client\PABX", "PrefixIfMore", "3")
        ' The default is 3. A non-numeric stored value yields 0, and then every non-empty number
        ' goes through full formatting.
        If IsNumeric(mstrMaxLenInternal) Then
            mMaxLenInternal = VB.Val(mstrMaxLenInternal)
        Else
            mMaxLenInternal = 0
        End If

        ' Default icon files are looked up in the SymeMex folder.
        mDefaultIconPhone = mSymeMexPath & "Phone.def"
        mDefaultIconPhBook = mSymeMexPath & "PhBook.def"

    End Sub

    Friend Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    ''' <summary>
    ''' Produces the dialing form of a number. It filters to '+' and digits, folds German
    ''' international forms back to a national 0 form, removes a leading 010-style prefix, and then
    ''' prepends the country code followed by a space. The country and area codes are reread from
    ''' HKLM on every call.
    ''' </summary>
    Friend Function CompleteNumber(ByRef Number As String) As String

        Dim vorwahlLand As String
        Dim Ixcounter As Short
        Dim tempstr As String
        Dim teststr As String
        Dim temp2str As String
        Dim international As Boolean
        Dim teststr2 As String

        ' einlesen der eigenen Ländervorwahl, um Fehler durch DEways zu vermeiden...
        vorwahlLand = GetRegValue(Registry.LocalMachine, "SOFTWARE\Symemex\Client\Call Parameters", "CountryCode", "")
        mEigeneVorwahl = GetRegValue(Registry.LocalMachine, "SOFTWARE\Symemex\Client\Call Parameters", "AreaCode", "")

        'Alphazeichen und div Sonderzeichen filtern - nicht verwendete anderer Anwendungen, z.B. Outlook..
        tempstr = ""
        ' Spaces, brackets, dashes and letters are dropped, so '(030) 12-34' becomes '0301234'.
        For Ixcounter = 1 To Len(Number)
            teststr = Mid(Number, Ixcounter, 1)
            If InStr(1, "+0123456789", teststr, CompareMethod.Text) > 0 Then
                tempstr = tempstr & teststr
            End If
        Next

        ' With the default limit of 3, '123' is returned as is, while '1234' goes on to
        ' formatting.
        If VB.Len(tempstr) <= mMaxLenInternal Then
            CompleteNumber = tempstr
            ' keine Vorwahl, also nichts veraendern...
        Else

            'DEways vorwahlZiffern eliminieren
            If VB.Left(tempstr, 4) = "+490" Then tempstr = "+49" & VB.Right(tempstr, VB.Len(tempstr) - 4)
            ' Order matters: '0049301234' first becomes '+49301234' and then '0301234', the
            ' national form.
            If VB.Left(tempstr, 2) = "00" Then tempstr = "+" & VB.Right(tempstr, VB.Len(tempstr) - 2)
            If VB.Left(tempstr, 3) = "+49" Then tempstr = "0" & VB.Right(tempstr, VB.Len(tempstr) - 3)

            'vorwahlZiffer nach Tschechien
            If vorwahlLand = "420" Then
                If VB.Left(tempstr, 3) = "100" Then
                    tempstr = VB.Mid(tempstr, 6)
                Else
                    If VB.Left(tempstr, 2) = "10" Then tempstr = VB.Mid(tempstr, 5)
                End If

            Else
                If VB.Left(tempstr, 4) = "0100" Then
                    tempstr = VB.Mid(tempstr, 7)
                Else
                    If VB.Left(tempstr, 3) = "010" Then tempstr = VB.Mid(tempstr, 6)
                End If
            End If

            'ggf international aufbereiten
            '- wenn Numm nicht mit + beginnt:Landesvorwahl überprüfen (in Deutscher Größe), international not
            '    Sonderbehandlung Mobilfunk
            '- Mfunk & not international: eigenes Land raus, + Landesvorwahl davor (31.07.2000 FB)
            '- Vorwahl non-D ohne "0": eigenes Land raus, + Landesvorwahl davor
            '- International? +

            If Microsoft.VisualBasic.Left(tempstr, 1) <> "+" Then
                ' A national number has its leading 0 replaced by '+49 ', so '0301234' becomes
                ' '+49 301234'.
                If VB.Left(tempstr, 1) = "0" Then
                    ' gleich Deutsche Größe....
                    international = True
                    teststr2 = VB.Left(tempstr, 4)
                    If international Or teststr2 = "0160" _
                            Or teststr2 = "0161" Or teststr2 = "0162" Or teststr2 = "0163" Or VB.Left(tempstr, 3) = "017" _
                            Or VB.Left(tempstr, 3) = "015" Then
                        If international Then
                            tempstr = "+49 " & VB.Right(tempstr, VB.Len(tempstr) - 1)
                        Else
                            tempstr = "+49 " & VB.Mid(tempstr, 2, 3) & " " & VB.Right(tempstr, VB.Len(tempstr) - 4)

                        End If
                    Else
                        teststr = tempstr
                        teststr = ""
                        temp2str = tempstr
                        tempstr = "+49 " & Mid(teststr, 2) & " " & temp2str

                    End If

                Else

                    ' international Vorwahl ungleich 49
                    If vorwahlLand = "420" Then
                        ' A number without a leading 0 or '+' is treated as local. For country 420
                        ' only the country code is added. Otherwise the area code without its
                        ' first digit is added too, so country '49', area '030' and '1234567' give
                        ' '+49 301234567'.
                        tempstr = "+" & vorwahlLand & " " & tempstr

                    Else
                        tempstr = "+" & vorwahlLand & " " & Mid(mEigeneVorwahl, 2) & tempstr

                    End If
                End If

            Else

                ' Vorwahl ist schon international
                If VB.Left(tempstr, 3) = "+49" Then
                    If VB.Mid(tempstr, 4, 1) = "0" Then
                        tempstr = VB.Mid(tempstr, 4)
                    Else
                        tempstr = "0" & VB.Mid(tempstr, 4)
                    End If

                    teststr = tempstr
                    teststr = ""
                    temp2str = tempstr
                    tempstr = "+" & vorwahlLand & " " & Mid(teststr, 2) & temp2str

                End If
            End If
            ' Numbers already starting with '+' and another country code come back only filtered,
            ' for example '+41 44 123 45 67' as '+41441234567'.
            CompleteNumber = tempstr
        End If
    End Function

End Class
