Imports System.Text
Imports System.Reflection

''' <summary>
''' Shared string helpers. Every member catches its own exceptions, passes them to ErrorAction and
''' returns a default ("", False, 0 or Nothing) instead of throwing, so to the caller a failure
''' looks like an empty result.
''' </summary>
Public Module modStringsTools
    'La recherche d'un élément dans l'autre est "case sensitive"
    'Exemple : 
    '   _asArrayString1 = "A;B34;B56;C33"
    '   _asArrayString2 = "B56;A;C33;ZV4"
    '   retourne True car "B56;C33" existe dans les deux.
    Public Function StringsArray_Exist_In_Array(ByVal _asArrayString1 As String, ByVal _asArrayString2 As String, Optional ByVal _sSeparator As String = ";") As Boolean
        'TESTE SI L'UN DES ELEMENTS D'UN TABLEAU DE STRING "_asArrayString1" EXISTENT DANS 
        'UN AUTRE TABLEAU DE STRING "_asArrayString2" 
        'Exemple : 
        '   _asArrayString1 = "A;B34;B56;C33"
        '   _asArrayString2 = "B56;A;C33;ZV4"
        '   retourne True car "B56;C33" existe dans les deux.
        'Les sous éléments doivent etre séparé par ";"

        Dim sTmpVal As String
        Dim betrouve As Boolean = False
        Dim AsSplitResult1() As String, _asSplitResult2() As String
        Try
            AsSplitResult1 = Split(_asArrayString1, _sSeparator)
            _asSplitResult2 = Split(_asArrayString2, _sSeparator)

            For Each sTmpVal In AsSplitResult1
                ' Blank items of the first list are skipped. The search stops at the first item
                ' found in the second list.
                If Trim(sTmpVal) = String.Empty Then Continue For
                betrouve = String_Exist_In_Array(sTmpVal, _asSplitResult2)
                If betrouve Then Exit For
            Next
        Catch ex As Exception : Call ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
        Return betrouve
    End Function

    Public Function String_Exist_In_Array(ByVal _String1 As String, ByVal _StringArray() As String) As Boolean
        'TEST is _sstring existe dans _savalues()
        Dim betrouve As Boolean = False
        Try
            For Each sVal In _StringArray
                ' Blank entries are never matched, so searching for a blank or whitespace-only
                ' value always returns False.
                If Trim(sVal) = String.Empty Then Continue For
                ' Exact comparison without trimming, so " B" does not match "B".
                If sVal = _String1 Then
                    betrouve = True
                    Exit For
                End If
            Next
        Catch ex As Exception : Call ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
        Return betrouve
    End Function

    ''' <summary>
    ''' ''Sépare la liste de données passée en paramètre par ";" et renvoi l'élément trouvé au paramètre _iPosition
    ''' </summary>
    ''' <param name="_asArrayString1">Données séparées par ";" à traiter</param>
    ''' <param name="_iPosition">Index de l'élément à retourner</param>
    ''' <param name="_sSeparator">Caractère de séparation des données</param>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    Public Function StringsFromArrayGet(ByVal _asArrayString1 As String, ByVal _iPosition As Integer, Optional ByVal _sSeparator As String = ";") As String
        'Sépare la liste de données passée en paramètre par ";" et renvoi l'élément trouvé au paramètre _iPosition

        Dim AsSplitResult1() As String
        StringsFromArrayGet = String.Empty
        Try
            AsSplitResult1 = Split(_asArrayString1, _sSeparator)
            ' _iPosition is one-based: "A;B;C" with 2 gives "B". Zero, negative or past-the-end
            ' positions give "".
            If (_iPosition <= AsSplitResult1.Length) AndAlso (_iPosition > 0) Then
                StringsFromArrayGet = AsSplitResult1(_iPosition - 1)
            End If
        Catch ex As Exception : Call ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Function

    Public Function ByteArrayToHexString(ByVal oByteArray() As Byte) As String
        'Conerti une Array Byte En tableau de string hexa
        ByteArrayToHexString = String.Empty
        Try
            ' BitConverter gives "0A-FF" for {&H0A, &HFF}. Removing the dashes gives uppercase
            ' "0AFF", two characters per byte. A null array is logged and "" is returned.
            ByteArrayToHexString = BitConverter.ToString(oByteArray)
            ByteArrayToHexString = ByteArrayToHexString.Replace("-", "")
        Catch ex As Exception : Call ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Function

    Public Function SliceStringArray(ByVal _sArray() As String, ByVal _iSliceLength As Integer) As System.Collections.Generic.List(Of String())
        Dim parts As System.Collections.Generic.List(Of String()) = Nothing
        Dim sSlicedArray() As String
        Dim i As Integer = 0

        Try
            ' The list is created before the loop, so the slices built before an exception are
            ' still returned. A null array gives an empty list.
            parts = New System.Collections.Generic.List(Of String())()
            ' Only full slices are produced, and trailing items that do not fill a slice are not
            ' returned. With 7 items and a slice length of 3, the result holds items 0-2 and 3-5,
            ' and item 6 is left out.
            While i <= (_sArray.Length - _iSliceLength)
                ReDim sSlicedArray(_iSliceLength - 1)
                Array.Copy(_sArray, i, sSlicedArray, 0, sSlicedArray.Length)
                parts.Add(sSlicedArray)
                i += sSlicedArray.Length
            End While
        Catch ex As Exception : Call ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
        SliceStringArray = parts
    End Function

    Public Function CharArray_GetString(ByRef _sBuffer() As Char, _nStart As Integer, _nLength As Integer) As String
        'Retourne la chaine de caractère contenu entre _nStart jusqu'à _nstart+_nLength
        Dim sString As String = String.Empty
        Try
            ' _nStart is zero-based while Mid is one-based, hence the +1. The whole range must lie
            ' inside the buffer, otherwise "" is returned. With buffer "ABCDEF", start 2 and
            ' length 3 give "CDE", while start 4 and length 3 give "".
            If _nStart >= 0 And _nLength > 0 And Len(New String(_sBuffer)) >= _nStart + _nLength Then
                sString = Mid(New String(_sBuffer), _nStart + 1, _nLength)
            End If

            ' The buffer may hold a NUL-terminated string, so everything from the first Chr(0) on
            ' is dropped: "AB" & Chr(0) & "D" gives "AB".
            If InStr(sString, Chr(0)) > 0 Then
                'Avons-nous un ZéroString ?
                sString = Left(sString, InStr(sString, Chr(0)) - 1)
            End If
            CharArray_GetString = sString
        Catch ex As Exception : CharArray_GetString = String.Empty
            Call ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Function

    Public Sub CharArray_SetString(ByRef _sBuffer() As Char, _nStart As Integer, _sValue As String)
        Dim oByteString As Byte()

        Try
            ' ASCII encoding gives one byte per character and turns every non-ASCII character into
            ' "?".
            oByteString = System.Text.Encoding.ASCII.GetBytes(_sValue)
            ' Each byte widens into one Char. No terminator is written. The value must fit in the
            ' buffer from _nStart on, otherwise the copy fails and the error is logged.
            Array.Copy(oByteString, 0, _sBuffer, _nStart, oByteString.Length)
        Catch ex As Exception : Call ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Tokens are split on spaces only. On error the function result is never assigned, so it
    ''' returns Nothing and callers must test for it.
    ''' </summary>
    Private Function GetAllNumericValuesFromString(ByVal sText As String) As String()
        'Retourne un tableau contenant les valeurs numériques de la chaine spécifiée
        'Retourne Nothing en cas d'erreur
        Dim asText As String() = Nothing
        Dim sTxtTmp As String = String.Empty
        Dim achSeparator As Char() = {" "c}
        Dim sRegEx As String = "[\*#\+0123456789]+"

        Try
            'Recherche et sépare toute les valeurs numériques
            asText = sText.Split(achSeparator, StringSplitOptions.RemoveEmptyEntries)
            For iIndex As Integer = 0 To asText.Length - 1
                ' A token is kept only when it equals its own first match, that is when it
                ' consists only of digits, "*", "#" and "+". "Call *31#0612 now" gives
                ' {"*31#0612"}, and "A12" is not kept.
                If asText(iIndex).Equals(RegEx_GetFirstMatch(sRegEx, asText(iIndex), System.Text.RegularExpressions.RegexOptions.IgnoreCase)) Then
                    sTxtTmp &= asText(iIndex) & " "
                End If
            Next

            'Place les valeurs trouvées dans la variablde de retour
            GetAllNumericValuesFromString = sTxtTmp.Split(achSeparator, StringSplitOptions.RemoveEmptyEntries)
        Catch ex As Exception : Call ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Function

    Public Function GetFirstNumericValueFromString(ByVal sText As String) As String
        'Retourne la première valeur numériques trouvée dans la chaine spécifiée 
        '   <String.Empty> = Aucune valeur numériques trouvée
        Dim asNumeric As String() = Nothing

        GetFirstNumericValueFromString = String.Empty
        Try
            asNumeric = GetAllNumericValuesFromString(sText)
            ' A Nothing result from the lookup, on error, is treated like no value found.
            If asNumeric IsNot Nothing AndAlso asNumeric.Length > 0 Then GetFirstNumericValueFromString = asNumeric(0)
        Catch ex As Exception : Call ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Function

    Public Function GetNonNumericValuesFromString(ByVal sText As String) As String()
        'Retourne un tableau contenant les valeurs non numérique de la chaine spécifiée
        'Retourne Nothing en cas d'erreur
        Dim asNumeric As String() = Nothing
        Dim achSeparator As Char() = {" "c}

        Try
            asNumeric = GetAllNumericValuesFromString(sText)
            For iIndex As Integer = 0 To asNumeric.Length - 1
                ' Replace removes each numeric value wherever it occurs, also inside other tokens.
                ' In "A12 12" the value "12" is removed from both tokens, leaving {"A"}. If the
                ' numeric lookup returned Nothing, this line throws and Nothing is returned.
                sText = sText.Replace(asNumeric(iIndex), "")
            Next

            'Place les valeurs trouvées dans la variablde de retour
            GetNonNumericValuesFromString = sText.Split(achSeparator, StringSplitOptions.RemoveEmptyEntries)
        Catch ex As Exception : Call ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Function

    Public Function RemoveValue_FromSeparatedString(ByVal sText As String, ByVal sValueToRemove As String, ByVal chSeparator As Char) As String
        'Supprime (au sein de la chaine donnée) tous les occurences de la valeur sValueToRemove
        'séparées par le caractère chSeparator
        'Ex : RemoveValue_FromSeparatedString("1234#7890#2865#9999#7654#303#", "2865", "#") donnera en retour "1234#7890#9999#7654#303"
        Dim sRetour As String = String.Empty
        Try
            Dim sbRetour As StringBuilder = New StringBuilder()
            For Each sTxt In sText.Split(chSeparator)
                ' Items are compared trimmed and case-sensitively but kept untrimmed. Every
                ' matching item is removed, not only the first.
                If Not sTxt.Trim().Equals(sValueToRemove) Then
                    ' The separator goes only between kept items, so removing the first item
                    ' leaves no leading separator.
                    If sbRetour.Length > 0 Then sbRetour.Append(chSeparator)
                    sbRetour.Append(sTxt)
                End If
            Next

            ' Trim acts on the whole result only, not on each item.
            sRetour = sbRetour.ToString().Trim()
        Catch ex As Exception : Call ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
        RemoveValue_FromSeparatedString = sRetour
    End Function

    Public Function StringCut(ByVal _strToCut As String, ByVal _enLimit As Integer) As String
        StringCut = ""
        Try
            ' on ne traite pas le message client autre que le texte comme : <)]~[<* 45abc:- +_)(*&°£$%§ 
            If _strToCut <> "" Then
                If _strToCut.Length > _enLimit Then
                    StringCut = _strToCut.Remove(_enLimit)
                Else
                    StringCut = _strToCut
                End If
            End If
        Catch ex As Exception : Call ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Function

    Public Function StringRemoveEnd(ByVal _sString As String, ByVal _iCharCount As Integer) As String
        'Retourne une chaine de caractère sans les _iCharCount caractère de fin spécifiés
        Dim sTmp As String = String.Empty
        Try
            If String.IsNullOrEmpty(_sString) Then Return String.Empty
            ' The count is clamped so that removing more characters than exist gives "" rather
            ' than an exception: "ABCDE" with 2 gives "ABC", and with 9 gives "".
            If _iCharCount > _sString.Length Then _iCharCount = _sString.Length
            sTmp = _sString.Remove(_sString.Length - _iCharCount)
        Catch ex As Exception : Call ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
        Return sTmp
    End Function

    Public Function String_GetFirstNonBlank(ByVal ParamArray _sStrings() As String) As String
        'Retourne la première chaine (avec du contenu) trouvée
        '   Ex :  
        '       Dim asText(0 To 3) As String
        '       asText(0) = " " : asText(1) = "" : asText(2) = "Texte" : asText(3) = "Bla"
        '       sTextFinal = String_GetFirstNonBlank(asText)
        '       => sTextFinal = "Texte"
        String_GetFirstNonBlank = String.Empty
        Try
            For Each sStr As String In _sStrings
                ' VB Trim turns Nothing into "", so null entries are skipped. The entry itself is
                ' returned untrimmed.
                If Not String.IsNullOrEmpty(Trim(sStr)) Then
                    Return sStr
                End If
            Next
        Catch ex As Exception : Call ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Function

    Public Function String_GetNonBlankCount(ByVal ParamArray _sStrings() As String) As Integer
        'Retourne le nombre de chaines (avec du contenu) trouvées
        '   Ex :  
        '       Dim asText(0 To 3) As String
        '       asText(0) = " " : asText(1) = "" : asText(2) = "Texte" : asText(3) = "Bla"
        '       iCount = String_GetNonBlankCount(asText)
        '       => iCount = 2
        String_GetNonBlankCount = 0
        Try
            For Each sStr As String In _sStrings
                If Not String.IsNullOrEmpty(Trim(sStr)) Then
                    String_GetNonBlankCount += 1
                End If
            Next
        Catch ex As Exception : Call ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Function

    Public Function String_JoinNonBlank(ByVal _sSeparator As String, ByVal ParamArray _sStrings() As String) As String
        'Concatène les différentes chaines avec _sSeparator (chaines sans contenu ignorées)
        '   Ex : sTextFinal = String_JoinNonBlank("_", "1", "", " ", "3")  =>  "1_3"
        String_JoinNonBlank = String.Empty
        Try
            Dim sb As StringBuilder = New StringBuilder()
            For Each sStr As String In _sStrings
                If Not String.IsNullOrEmpty(Trim(sStr)) Then
                    If sb.Length > 0 Then sb.Append(_sSeparator)
                    ' Kept entries are appended untrimmed, so " 1 " stays " 1 ".
                    sb.Append(sStr)
                End If
            Next
            String_JoinNonBlank = sb.ToString()
        Catch ex As Exception : Call ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Function

    Public Sub StringArray_SetLength(ByRef _sStringsArray() As String, _sNewLength As Integer)
        Try
            ' ReDim Preserve on a Nothing array creates a new one. A new length of 0 gives an
            ' empty array, and a shorter length drops the tail items.
            ReDim Preserve _sStringsArray(_sNewLength - 1)
        Catch ex As Exception : Call ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    Public Sub StringArray_Prolong(ByRef _sStringsArray() As String, Optional _iProlongBy As Integer = 1)
        'Allonge le tableau passé en référence de _iProlongBy
        Dim iOldCount As Integer = 0
        Try
            'Récupère la dimension acutelle
            If _sStringsArray IsNot Nothing Then iOldCount = _sStringsArray.GetLength(0)

            StringArray_SetLength(_sStringsArray, iOldCount + _iProlongBy)
        Catch ex As Exception : Call ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    Public Sub StringArray_Add(ByRef _sStringsArray() As String, _sItem As String)
        'Ajoute en ultime position le _sItem dans le tableau passé en référence
        Try
            StringArray_Prolong(_sStringsArray)
            'Définit la valeur de la dernière entrée
            _sStringsArray(_sStringsArray.GetUpperBound(0)) = _sItem
        Catch ex As Exception : Call ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    Public Function String_IIfEmpty(ByVal _sString As String, ByVal _sResultIfEmpty As String, Optional ByVal _sResultIfNotEmpty As String = "") As String
        '   Ex :  
        '       String_IIfEmpty("", "La chaine est Vide", "La chaine a une valeur")  =>  "La chaine est Vide"
        '       String_IIfEmpty("XXX", "La chaine est Vide", "La chaine a une valeur")  =>  "La chaine a une valeur"
        String_IIfEmpty = String.Empty
        Try
            If String.IsNullOrEmpty(_sString) Then
                String_IIfEmpty = _sResultIfEmpty
            Else
                String_IIfEmpty = _sResultIfNotEmpty
            End If
        Catch ex As Exception : Call ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Function

    Public Function String_IIfNotEmpty(ByVal _sString As String, ByVal _sResultIfNotEmpty As String) As String
        '   Ex :  
        '       String_IIfNotEmpty("Texte", "La chaine a une valeur")  =>  "La chaine a une valeur"
        '       String_IIfNotEmpty("", "La chaine a une valeur")  =>  ""
        String_IIfNotEmpty = String.Empty
        Try
            ' The "empty" result passed here is "", so any empty or null input gives "".
            String_IIfNotEmpty = String_IIfEmpty(_sString, "", _sResultIfNotEmpty)
        Catch ex As Exception : Call ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Function

    Public Sub Strings_List_Add_No_Duplicate(ByRef _lstDestinationText As System.Collections.Generic.SortedList(Of String, String), _lstSourceText As System.Collections.Generic.List(Of String))
        'Ajoute un à un les données de _lstSourceText dans _lstDestinationText, évite les doublons
        Try
            If _lstDestinationText Is Nothing OrElse _lstSourceText Is Nothing Then Exit Sub
            For Each sText As String In _lstSourceText
                ' Keys and values are the same string, so testing the value also keeps Add from
                ' throwing on a duplicate key, including duplicates inside _lstSourceText. A
                ' Nothing item makes Add throw: the items added before it stay and the rest are
                ' skipped.
                If (Not _lstDestinationText.ContainsValue(sText)) Then
                    _lstDestinationText.Add(sText, sText)
                End If
            Next
        Catch ex As Exception : Call ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    Public Function SortedList_String_to_Array(ByVal _lstText As System.Collections.Generic.SortedList(Of String, String)) As String()
        Dim aStr() As String = Nothing
        Try
            If _lstText IsNot Nothing Then
                If _lstText.Count > 0 Then
                    ReDim aStr(0 To _lstText.Count - 1)
                    ' Values come out in key order, which is the list's sort order, not the
                    ' insertion order. A null or empty list returns Nothing rather than an empty
                    ' array.
                    _lstText.Values.CopyTo(aStr, 0)
                End If
            End If
        Catch ex As Exception : Call ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
        Return aStr
    End Function

    Public Function GetElement_FromSeparatedString(ByVal sSeparatedString As String, ByVal nElementNumber As Integer, ByVal sSeparator As Char) As String
        'parcours la string listes en paramètre et retourne l'élement dont le numéro d'ordre est précisé dans nElementNumber
        'nElementNumber est base zéro
        'le paramètres sSeparator précise le caractère de séparation utilisé pour séparer les éléments dans la liste

        Dim sElement As String = String.Empty
        Dim asStrings() As String = Nothing
        Try

            asStrings = sSeparatedString.Split(sSeparator)
            If asStrings IsNot Nothing Then
                ' nElementNumber is zero-based. An index outside the list throws, the error is
                ' logged and "" is returned.
                sElement = asStrings(nElementNumber).ToString
            End If

        Catch ex As Exception : Call ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
        Return sElement
    End Function

    Public Function RemoveFirstElements_FromSeparatedString(ByVal sSeparatedString As String, ByVal nCountElements_ToRemove As Integer, ByVal sSeparator As Char) As String
        'parcours la string listes en paramètre et retourne la liste sans le nombre d'éléments définis par le paramètre nCountElements_ToRemove
        'nCountElements_ToRemove est le nombre d'éléments à supprimer
        'le paramètres sSeparator précise le caractère de séparation utilisé pour séparer les éléments dans la liste

        Dim sNewSeparatedString As String = String.Empty
        Dim asStrings() As String = Nothing
        Dim listOfStrings As System.Collections.Generic.List(Of String) = Nothing
        Dim sElement As String = String.Empty
        Try

            asStrings = sSeparatedString.Split(sSeparator)
            listOfStrings = New System.Collections.Generic.List(Of String)
            ' Copying starts at the count to skip: "a;b;c;d" with 2 gives "c;d". A count at or
            ' above the item count gives "", and a negative count throws and "" is returned.
            For i As Integer = nCountElements_ToRemove To asStrings.Length - 1
                sElement = asStrings(i)
                listOfStrings.Add(sElement)
            Next

            sNewSeparatedString = String.Join(sSeparator, listOfStrings.ToArray)
        Catch ex As Exception : Call ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
        Return sNewSeparatedString
    End Function

    Public Function Letter_In_String_Exist(ByVal _sString As String, _sLetter As String) As Boolean
        Letter_In_String_Exist = False
        Try
            ' The value is searched only in its all-upper and all-lower forms, so searching for
            ' "ab" does not find a mixed-case "aB". A null string or letter throws, and False is
            ' returned.
            If _sString.IndexOf(_sLetter.ToUpper) > -1 Or _sString.IndexOf(_sLetter.ToLower) > -1 Then
                Letter_In_String_Exist = True
            End If
        Catch ex As Exception : Call ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Function

    Public Function StringsList_JoinTo_SeparatedString(ByVal _oList As List(Of String), Optional _sSeparator As String = ",", Optional _bQuotes_Strings As Boolean = False, Optional _iLimitCount As Integer = 0, Optional _bAdd3DotsWhenLimit As Boolean = False) As String
        'Parcours la liste et place la valeur de chaque item entre "'" et la place dans une liste séparée par _sSeparator
        '_iLimitCount : Si supérieur à 0, limite le nombre de valeurs traité 
        '_bAdd3DotsWhenLimit : Ajoute une valeur "..." après le dernier élément que si 
        '   _iLimitCount > 0
        '   _bAdd3DotsWhenLimit = true 
        '   _iLimitCount < liste.Count
        'retourne la chaine crée
        Dim sRetour As String = String.Empty    'Code à retourner
        Dim sValeur As String = String.Empty    'Valeur à manipuler

        Try
            Dim sb As StringBuilder = New StringBuilder()
            'Parcours la liste et lie tous les items
            For iIndex As Integer = 1 To _oList.Count
                sValeur = _oList(iIndex - 1)
                If _bQuotes_Strings Then sValeur = String.Format("'{0}'", sValeur) 'Place le caractère "'" autour de la chaine
                sb.Append(sValeur)
                'Stop au chargement si le nombre max est atteint
                If _iLimitCount > 0 AndAlso iIndex >= _iLimitCount Then
                    If _bAdd3DotsWhenLimit AndAlso iIndex < _oList.Count Then sb.Append(_sSeparator & "...")
                    Exit For
                End If

                ' No separator is added after the last item.
                If iIndex <> _oList.Count Then sb.Append(_sSeparator)
            Next
            sRetour = sb.ToString()
            sb = Nothing
        Catch ex As Exception : Call ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
        Return sRetour
    End Function

    Public Function IfEmpty(ByVal sValue As String, ByVal sDefaultValue As String) As String
        'Test si la string spécifiée est vide.
        '  Si vide -> Retourne sDefaultValue
        '  Sinon Retourne sValue
        Dim sRetour As String = String.Empty
        Try
            If String.IsNullOrEmpty(sValue) Then
                sRetour = sDefaultValue
            Else
                sRetour = sValue
            End If
        Catch ex As Exception : Call ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
        Return sRetour
    End Function

    Public Function Contains(ByVal _sString As String, ByVal _sValue As String, ByVal _eStringComparison As StringComparison) As Boolean
        Contains = False
        Try
            ' A null string or value throws; the error is logged and False is returned.
            If _sString.IndexOf(_sValue, _eStringComparison) >= 0 Then Contains = True
        Catch ex As Exception : Call ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Function

    Public Function ReplaceFirst(ByVal _sString As String, ByVal _sPattern As String, ByVal _sReplacement As String, ByVal _eStringComparison As StringComparison) As String
        'Remplace la première occurence de _sPattern par _sReplacement
        'trouvée dans la chaine _sString
        Dim sRetourne As String = String.Empty
        Try
            ' An empty pattern returns the input unchanged here, as IndexOf finds "" at position 0.
            If String.IsNullOrEmpty(_sString) OrElse String.IsNullOrEmpty(_sPattern) Then Return _sString
            sRetourne = _sString
            If Contains(sRetourne, _sPattern, _eStringComparison) Then
                Dim i As Integer = sRetourne.IndexOf(_sPattern, _eStringComparison)
                Dim j As Integer = _sPattern.Length
                sRetourne = sRetourne.Remove(i, j)
                sRetourne = sRetourne.Insert(i, _sReplacement)
            End If
        Catch ex As Exception : Call ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
        Return sRetourne
    End Function

    Public Function ReplaceAll(ByVal _sString As String, ByVal _sPattern As String, ByVal _sReplacement As String, ByVal _eStringComparison As StringComparison) As String
        'Remplace toutes les occurence de _sPattern par _sReplacement
        'trouvées dans la chaine _sString
        Dim sRetourne As String = String.Empty
        Try
            If String.IsNullOrEmpty(_sString) OrElse String.IsNullOrEmpty(_sPattern) Then Return _sString
            sRetourne = _sString
            ' The search moves forward past each replacement, so text produced by a replacement is
            ' never matched again: "aab" with "ab" replaced by "b" gives "ab".
            Dim sb As StringBuilder = New StringBuilder()
            Dim iStart As Integer = 0
            Dim i As Integer = sRetourne.IndexOf(_sPattern, iStart, _eStringComparison)
            Do While i >= 0
                sb.Append(sRetourne, iStart, i - iStart).Append(_sReplacement)
                iStart = i + _sPattern.Length
                i = sRetourne.IndexOf(_sPattern, iStart, _eStringComparison)
            Loop
            sRetourne = sb.Append(sRetourne, iStart, sRetourne.Length - iStart).ToString()
        Catch ex As Exception : Call ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
        Return sRetourne
    End Function

    Public Function FormatWith(ByVal _sFormat As String, ByVal ParamArray _oArgs() As Object) As String
        'Applique la mise en forme aux arguments _oArgs
        'Exemple :
        ' sRetour = FormatWith("Mon {0} test", "String")
        ' sRetour doit contenir "Mon String test"
        Dim sFormated As String = String.Empty
        Try
            ' A format whose placeholders exceed the argument count throws, and "" is returned.
            sFormated = String.Format(_sFormat, _oArgs)
        Catch ex As Exception : Call ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
        Return sFormated
    End Function

    Public Function IsNullOrEmpty(ByVal _sValue As String) As Boolean
        'Indique Si La chaine est Nulle ou vide
        IsNullOrEmpty = False
        Try
            IsNullOrEmpty = String.IsNullOrEmpty(_sValue)
        Catch ex As Exception : Call ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Function

    Public Function IsBlank(ByVal _sValue As String) As Boolean
        'Indique si la chaine est nulle ou ne contient que des espaces
        IsBlank = False
        Dim i As Integer = 0
        Try
            If _sValue Is Nothing Then Return True
            Do While (i < _sValue.Length)
                If (Char.IsWhiteSpace(_sValue.Chars(i)) = False) Then Exit Do
                i += 1
            Loop
            ' "" gives True, and so does a string made only of Char.IsWhiteSpace characters, tabs
            ' and line breaks included.
            Return i = _sValue.Length
        Catch ex As Exception : Call ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Function

    Public Function EqualsNonNullOrEmpty(ByVal _sValue1 As String, ByVal _sValue2 As String) As Boolean
        'Compare deux chaine, _sValue1 non vides
        EqualsNonNullOrEmpty = False
        Try
            ' An empty first value always gives False, even when the second is empty too, so null
            ' and "" never compare equal here.
            If IsNullOrEmpty(_sValue1) Then Return False
            Return String.Equals(_sValue1, _sValue2)
        Catch ex As Exception : Call ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Function

    Public Function EqualsNonNullOrEmpty(ByVal _sValue1 As String, ByVal _sValue2 As String, _eComparisonType As StringComparison) As Boolean
        'Compare deux chaine, _sValue1 non vides, case sens si _eComparisonType = StringComparison.Ordinal
        EqualsNonNullOrEmpty = False
        Try
            If IsNullOrEmpty(_sValue1) Then Return False
            Return String.Equals(_sValue1, _sValue2, _eComparisonType)
        Catch ex As Exception : Call ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Function

    Public Function SetIfNonBlank(ByRef _sValue1 As String, ByVal _sValue2 As String) As Boolean
        'Remplace _sValue1 par _sValue2 si _sValue2 existe
        SetIfNonBlank = False
        Try
            ' Returns True only when _sValue1 was actually changed. A blank or identical _sValue2
            ' leaves it as it is.
            If IsNullOrEmpty(Trim(_sValue2)) Then Return False
            If _sValue1 = _sValue2 Then Return False
            _sValue1 = _sValue2
            Return True
        Catch ex As Exception : Call ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Function

    Public Function LimitWithSuffix(sInput As String, iLength As Integer, sSuffix As String) As String
        'Retourne la sInput tronquée à concurence de iLength caractères utiles, ajoute ensuite sSuffix
        'Le suffix est inclus dans la longueur premièrement spécifiée.

        '   Ex : LimitWithSuffix("Une longue chaine de caractère", 20, "...") => retourne "Une longue chaine..."

        Dim sReject As String = String.Empty
        Try
            If (sInput.Length <= iLength) Then Return sInput
            ' The suffix counts in the length, so 20 with "..." keeps 17 characters. Math.Max
            ' prevents a negative index when the suffix is longer than iLength; the result is then
            ' the suffix alone and can exceed iLength. A null sInput returns "".
            sReject = sInput.Remove(Math.Max(iLength - sSuffix.Length, 0))
            sReject = sReject & sSuffix
        Catch ex As Exception : Call ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
        Return sReject
    End Function

    Public Iterator Function NonNullOrEmpty(ByVal _sValues As IEnumerable(Of String)) As IEnumerable(Of String)
        'retourne la liste de toutes les chaines non vides de _sValues
        Try
            For Each sVal As String In _sValues
                If String.IsNullOrEmpty(sVal) Then Continue For
                Yield sVal
            Next
        Catch ex As Exception : Call ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Function

    Public Iterator Function NonBlank(ByVal _sValues As IEnumerable(Of String)) As IEnumerable(Of String)
        'retourne la liste de toutes les chaines non blanches de _sValues
        Try
            For Each sVal As String In _sValues
                If IsBlank(sVal) Then Continue For
                Yield sVal
            Next
        Catch ex As Exception : Call ErrorAction(MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Function

End Module
