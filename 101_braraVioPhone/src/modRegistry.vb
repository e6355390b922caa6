' Wraps Microsoft.Win32 registry access in helpers that open a subkey under a caller-supplied
' root, read, write, enumerate, delete, copy or rename something, then close the handle. Readers
' fall back to a default or an empty array instead of throwing. Writers, copiers and existence
' checks catch exceptions and pass them to ErrorAction with the method and some context text.
' CopyKey is the recursive engine behind RenameRegistryKey and CopyKey_HKCU_HKLM, and
' RegistryValue_Move builds on RegValue_Exist and DelRegValue. No state is kept between calls;
' each helper opens and closes its own keys.
Imports Microsoft.Win32
Imports RegistryUtils

Public Module modRegistry

    ''' <summary>
    ''' Returns the named value as text, or sDefault when the subkey is missing, the value is absent
    ''' or anything throws. The assignment converts the raw object to String, so a DWORD 7 comes
    ''' back as "7". A value that cannot convert, such as a byte array, throws during conversion and
    ''' lands in the catch, which yields sDefault.
    ''' </summary>
    Public Function GetRegValue(ByVal key As RegistryKey, ByVal sKey As String, ByVal sName As String, Optional ByVal sDefault As String = "") As String
        Try
            Dim regkey As RegistryKey
            regkey = key.OpenSubKey(sKey)
            If regkey IsNot Nothing Then
                ' GetValue hands back sDefault itself when sName is not present in the opened key.
                Dim oRaw As Object = regkey.GetValue(sName, sDefault)
                regkey.Close()
                GetRegValue = oRaw
            Else
                GetRegValue = sDefault
            End If
        Catch ex As Exception
            GetRegValue = sDefault
        End Try
    End Function

    ''' <summary>
    ''' CreateSubKey creates the path if needed or opens it if it already exists. The value is
    ''' stored as a string, so it is written as REG_SZ, and failures are reported through
    ''' ErrorAction rather than thrown.
    ''' </summary>
    Public Sub WriteRegValue(ByVal key As RegistryKey, ByVal sKey As String, ByVal sName As String, ByVal value As String)
        Dim newvalue As String = String.Empty
        Try
            Dim regkey As RegistryKey
            regkey = key.CreateSubKey(sKey)
            ' A Nothing value is stored as an empty string rather than being passed to SetValue.
            If value IsNot Nothing Then newvalue = value
            regkey.SetValue(sName, newvalue)
            regkey.Close()
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Lists the value names of the subkey, never its child keys. A missing subkey or any exception
    ''' gives a zero-length String array, so callers can loop without a Nothing check.
    ''' </summary>
    Public Function RegEnumerate(ByVal key As RegistryKey, ByVal shKey As String) As String()
        Dim regkey As RegistryKey
        Try
            regkey = key.OpenSubKey(shKey)
            If regkey IsNot Nothing Then
                RegEnumerate = regkey.GetValueNames()
                regkey.Close()
            Else
                RegEnumerate = (New ArrayList).ToArray(GetType(String))
            End If
        Catch ex As Exception
            RegEnumerate = (New ArrayList).ToArray(GetType(String))
        Finally
            regkey = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same contract as RegEnumerate, but for the names of the immediate child keys only; nested
    ''' levels are not included.
    ''' </summary>
    Public Function RegEnumerateSubKeyNames(ByVal key As RegistryKey, ByVal shKey As String) As String()
        Dim regkey As RegistryKey
        Try
            regkey = key.OpenSubKey(shKey)
            If regkey IsNot Nothing Then
                RegEnumerateSubKeyNames = regkey.GetSubKeyNames
                regkey.Close()
            Else
                RegEnumerateSubKeyNames = (New ArrayList).ToArray(GetType(String))
            End If
        Catch ex As Exception
            RegEnumerateSubKeyNames = (New ArrayList).ToArray(GetType(String))
        Finally
            regkey = Nothing
        End Try
    End Function

    ' delete REGISTRY VALUES SUBKEY
    Public Function DelRegValue(ByVal key As RegistryKey, ByVal shKey As String, ByVal shValue As String) As Boolean
        Dim bResult As Boolean = False
        Try
            ' Opened writable because DeleteValue needs write access.
            Dim regkey As RegistryKey = key.OpenSubKey(shKey, True)
            If regkey IsNot Nothing Then
                ' The False argument makes a missing value a no-op. The result is therefore True
                ' both when the value was removed and when it or its subkey never existed; False
                ' means an exception occurred, such as denied access.
                regkey.DeleteValue(shValue, False)
                regkey.Close()
            End If
            bResult = True
        Catch ex As Exception
            bResult = False
        End Try

        Return bResult
    End Function

    ''' <summary>
    ''' Integer counterpart of GetRegValue. The raw object is converted to Integer, so a DWORD
    ''' passes through and a string "12" becomes 12. A non-numeric string throws during conversion
    ''' and yields nDefault.
    ''' </summary>
    Public Function GetRegValueLng(ByVal key As RegistryKey, ByVal sKey As String, ByVal sName As String, Optional ByVal nDefault As Integer = 0) As Integer
        Try
            Dim regkey As RegistryKey = key.OpenSubKey(sKey)
            If regkey IsNot Nothing Then
                Dim oRaw As Object = regkey.GetValue(sName, nDefault)
                regkey.Close()
                GetRegValueLng = oRaw
            Else
                GetRegValueLng = nDefault
            End If
        Catch ex As Exception
            GetRegValueLng = nDefault
        End Try
    End Function

    Public Sub WriteRegValueLng(ByVal key As RegistryKey, ByVal sKey As String, ByVal sName As String, ByVal value As Integer)
        Try
            Dim regkey As RegistryKey
            regkey = key.CreateSubKey(sKey)
            If regkey IsNot Nothing Then
                ' The kind is forced to DWord so the value is stored as a 32-bit number, which
                ' GetRegValueLng reads back unchanged.
                regkey.SetValue(sName, value, Microsoft.Win32.RegistryValueKind.DWord)
                regkey.Close()
            End If
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message)
        End Try
    End Sub

    ' delete
    Public Function DeleteRegKeyValues(ByVal key As RegistryKey, ByVal shKey As String) As Boolean
        Dim bResult As Boolean = False
        Try
            ' Clears every value in the subkey but leaves the key itself and its child keys in
            ' place. A missing subkey still counts as success.
            Dim regkey As RegistryKey = key.OpenSubKey(shKey, True)
            If regkey IsNot Nothing Then
                For Each dkey As String In regkey.GetValueNames()
                    ' False keeps a value that vanished after GetValueNames from throwing.
                    regkey.DeleteValue(dkey, False)
                Next
                regkey.Close()
            End If
            bResult = True
        Catch ex As Exception
            bResult = False
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message)
        End Try

        Return bResult
    End Function

    ''' <summary>
    ''' Returns the value names, not child key names, under an HKEY_CURRENT_USER path. Unlike
    ''' RegEnumerate, it returns Nothing when the path is missing or an exception occurs, so callers
    ''' must check for Nothing.
    ''' </summary>
    Friend Function HKCU_GetAllKeys(ByVal sPath As String) As String()
        Dim sBuffer() As String = Nothing
        Try
            Dim rKey As RegistryKey = Registry.CurrentUser
            Dim rKey2 As RegistryKey = Nothing

            If rKey IsNot Nothing Then
                rKey2 = rKey.OpenSubKey(sPath)
                rKey.Close()
            End If

            If rKey2 IsNot Nothing Then
                sBuffer = rKey2.GetValueNames()
                rKey2.Close()
            End If
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message)
        End Try

        Return sBuffer
    End Function

    ''' <summary>
    ''' Moves a subtree within one root. The destination is created first, the source is copied into
    ''' it recursively, and the source tree is deleted only when every copy step succeeded. A failed
    ''' copy therefore leaves the source intact alongside a partial destination.
    ''' </summary>
    Friend Function RenameRegistryKey(ByVal _oKey As RegistryKey, ByVal _sKeySource As String, ByVal _sKeyDest As String) As Boolean
        Dim bResult As Boolean = True
        Try
            Dim rKeyOrg As RegistryKey
            Dim rKeyDest As RegistryKey = _oKey.CreateSubKey(_sKeyDest)
            ' Opened read-only, since CopyKey only reads and the later deletion goes through the
            ' parent _oKey. If the source is missing this is Nothing, CopyKey fails on it and
            ' returns False, and nothing is deleted.
            rKeyOrg = _oKey.OpenSubKey(_sKeySource)

            If CopyKey(rKeyOrg, rKeyDest) Then
                _oKey.DeleteSubKeyTree(_sKeySource)
            Else
                bResult = False
            End If

            If rKeyDest IsNot Nothing Then
                rKeyDest.Close()
            End If
            If rKeyOrg IsNot Nothing Then
                rKeyOrg.Close()
            End If

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "Dest:" + _sKeyDest + ", Src: " + _sKeySource)
            bResult = False
        End Try

        Return bResult
    End Function

    ''' <summary>
    ''' Copies a whole HKEY_CURRENT_USER subtree into HKEY_LOCAL_MACHINE, creating the destination
    ''' path and leaving the source untouched. Writing under the machine root usually needs elevated
    ''' rights, and a refusal surfaces as a logged exception and a False result.
    ''' </summary>
    Friend Function CopyKey_HKCU_HKLM(ByVal _sHKCUSrc As String, ByVal _sHKLMDest As String) As Boolean
        Dim bResult As Boolean = True
        Dim rKeyOrg As RegistryKey = Nothing
        Dim rKeyDest As RegistryKey = Nothing
        Try
            rKeyOrg = Registry.CurrentUser.OpenSubKey(_sHKCUSrc)
            rKeyDest = Registry.LocalMachine.CreateSubKey(_sHKLMDest)

            If rKeyOrg IsNot Nothing AndAlso rKeyDest IsNot Nothing Then
                bResult = CopyKey(rKeyOrg, rKeyDest)
            Else
                bResult = False
            End If

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message)
            bResult = False
        Finally
            ' Closing in Finally releases both handles whether the copy succeeded, failed or
            ' threw.
            If rKeyOrg IsNot Nothing Then rKeyOrg.Close()
            If rKeyDest IsNot Nothing Then rKeyDest.Close()
        End Try

        Return bResult
    End Function

    ''' <summary>
    ''' Depth-first copy: first all values of the current key, then, for each child key, a matching
    ''' destination child is created and filled by a nested call. Destination values with the same
    ''' names are overwritten, and values present only in the destination remain.
    ''' </summary>
    Private Function CopyKey(ByVal _oKeySource As RegistryKey, ByVal _oKeyDest As RegistryKey) As Boolean
        Dim bResult As Boolean = True
        Dim oValue As Object
        Dim oValueKind As RegistryValueKind
        Dim rKey As RegistryKey = Nothing
        Dim rKeyOrg As RegistryKey = Nothing
        Dim sName As String = String.Empty

        Try
            For Each sValueName As String In _oKeySource.GetValueNames()
                sName = sValueName
                ' GetValue is told not to expand environment variables, so an expandable string
                ' keeps its unexpanded text along with its ExpandString kind.
                oValue = _oKeySource.GetValue(sValueName, Nothing, RegistryValueOptions.DoNotExpandEnvironmentNames)
                ' Passing the source kind keeps binary, DWORD, QWORD and multi-string values in
                ' their original types instead of letting SetValue infer one.
                oValueKind = _oKeySource.GetValueKind(sValueName)
                _oKeyDest.SetValue(sValueName, oValue, oValueKind)
            Next

            For Each sKeyName As String In _oKeySource.GetSubKeyNames()
                sName = sKeyName
                rKey = _oKeyDest.CreateSubKey(sKeyName)
                rKeyOrg = _oKeySource.OpenSubKey(sKeyName)
                ' VB's And does not short-circuit, so the recursive call always runs. A failing
                ' child makes the whole result False, yet the remaining siblings are still copied.
                bResult = bResult And CopyKey(rKeyOrg, rKey)

                If rKey IsNot Nothing Then
                    rKey.Close()
                End If
                If rKeyOrg IsNot Nothing Then
                    rKeyOrg.Close()
                End If
            Next

        Catch ex As Exception
            ' An exception at this level abandons the rest of this key's loops; sName identifies
            ' the value or child being handled when it happened.
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "CurrentValue:" + sName)
            bResult = False
        End Try

        Return bResult
    End Function

    ''' <summary>
    ''' Renames a value inside one key by writing it under the new name and then deleting the old
    ''' one. It returns True only when the old name exists and the new name is free; an existing
    ''' target is never overwritten, and in that case False is returned with no changes.
    ''' </summary>
    Public Function RenameRegistryValue(ByVal _oRootKey As RegistryKey, ByVal _sKey As String, ByVal _sValueName As String, ByVal _sNewValueName As String) As Boolean
        Dim bResult As Boolean = False
        Dim rKey As RegistryKey = Nothing
        Dim oValue As Object = Nothing
        Dim oNewValue As Object = Nothing
        Dim sErrInfo As String = String.Empty

        Try
            sErrInfo = String.Format("Root: {0}, key: {1}, value name: {2}, new value name: {3}.", _oRootKey.ToString, _sKey, _sValueName, _sNewValueName)
            ' Opened writable because both SetValue and DeleteValue go through this handle.
            rKey = _oRootKey.OpenSubKey(_sKey, True)

            If rKey IsNot Nothing Then
                oValue = rKey.GetValue(_sValueName, Nothing, RegistryValueOptions.DoNotExpandEnvironmentNames)
                oNewValue = rKey.GetValue(_sNewValueName)

                If oValue IsNot Nothing AndAlso oNewValue Is Nothing Then
                    ' The kind is taken from the old value, so an expandable string stays
                    ' expandable with its unexpanded text.
                    rKey.SetValue(_sNewValueName, oValue, rKey.GetValueKind(_sValueName))
                    ' The delete comes after the write, so a failure in between leaves both names
                    ' present instead of losing the data.
                    rKey.DeleteValue(_sValueName)
                    bResult = True
                End If
            End If

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, sErrInfo)
        Finally
            Try
                ' Close sits in its own Try so that a failure while closing is logged without
                ' changing the result already computed.
                If rKey IsNot Nothing Then rKey.Close()
            Catch ex As Exception
                ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, sErrInfo)
            End Try
        End Try


        Return bResult
    End Function

    ''' <summary>
    ''' Reports whether a subkey path exists under HKEY_LOCAL_MACHINE by opening it read-only. An
    ''' exception, such as denied access, also gives False, so False does not prove that the key is
    ''' absent.
    ''' </summary>
    Public Function RegKey_ExistHKLM(ByRef _sKey As String) As Boolean
        Dim rKey As RegistryKey = Nothing
        Dim bResult As Boolean = False
        Dim sErrInfo As String = String.Empty

        Try
            sErrInfo = "key: " + _sKey

            rKey = Registry.LocalMachine.OpenSubKey(_sKey, False)

            If rKey IsNot Nothing Then
                bResult = True
            Else
                bResult = False
            End If

        Catch ex As Exception
            bResult = False
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, sErrInfo)
        Finally
            Try
                If rKey IsNot Nothing Then
                    rKey.Close()
                End If
            Catch ex As Exception
                ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "EX2, " + sErrInfo)
            End Try
        End Try

        Return bResult

    End Function

    ''' <summary>
    ''' True when the key opens and the named value returns non-Nothing data of any kind; an
    ''' empty-string value still counts as present. A missing key, a missing value or an exception
    ''' all give False.
    ''' </summary>
    Friend Function RegValue_Exist(ByVal _oRootKey As RegistryKey, ByVal _sKey As String, ByVal _sValueName As String) As Boolean
        Dim bResult As Boolean = False
        Dim rKey As RegistryKey = Nothing
        Dim sErrInfo As String = String.Empty

        Try
            sErrInfo = String.Format("Root: {0}, key: {1}, value name: {2}.", _oRootKey.ToString, _sKey, _sValueName)
            rKey = _oRootKey.OpenSubKey(_sKey, False)

            If rKey IsNot Nothing Then
                If rKey.GetValue(_sValueName) IsNot Nothing Then
                    bResult = True
                End If
                rKey.Close()
            End If

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, sErrInfo)
            bResult = False
        Finally
            Try
                If rKey IsNot Nothing Then
                    rKey.Close()
                End If
            Catch ex As Exception
                ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, sErrInfo)
            End Try
        End Try

        Return bResult
    End Function

    ''' <summary>
    ''' Moves one value between keys that may sit under different roots. The steps are an existence
    ''' check, a read, a write to the destination (created if missing), and finally a delete from
    ''' the source.
    ''' </summary>
    Public Function RegistryValue_Move(ByVal _oRootKeyFrom As RegistryKey, ByVal _oRootKeyTo As RegistryKey, ByVal _sKeyFrom As String, ByVal _sKeyTo As String, ByVal _sValueName As String) As Boolean
        Dim bResult As Boolean = False
        Dim oValue As String = String.Empty
        Dim sErrInfo As String = String.Empty

        Try
            sErrInfo = String.Format("Root from: {0}, root to: {1}, key from: {2},  key to: {3}, value name: {4}.", _oRootKeyFrom.ToString, _oRootKeyTo.ToString, _sKeyFrom, _sKeyTo, _sValueName)

            ' Checking first means a missing source value returns False without creating the
            ' destination key.
            If RegValue_Exist(_oRootKeyFrom, _sKeyFrom, _sValueName) Then
                ' The value is converted to text, so the destination always holds
                ' REG_SZ; a DWORD 5 arrives as "5".
                Dim rKeyFrom As RegistryKey = _oRootKeyFrom.OpenSubKey(_sKeyFrom)
                Try
                    oValue = CStr(rKeyFrom.GetValue(_sValueName, ""))
                Finally
                    rKeyFrom.Close()
                End Try
                Dim rKeyTo As RegistryKey = _oRootKeyTo.CreateSubKey(_sKeyTo)
                Try
                    ' An existing value of the same name at the destination is replaced.
                    rKeyTo.SetValue(_sValueName, oValue)
                Finally
                    rKeyTo.Close()
                End Try
                DelRegValue(_oRootKeyFrom, _sKeyFrom, _sValueName)
                ' True means the value was read and written; the delete helper swallows its own
                ' failures.
                bResult = True
            End If

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, sErrInfo)

        End Try

        Return bResult
    End Function

    ''' <summary>
    ''' Ensures a subkey path exists, creating any missing levels. An existing key is left
    ''' untouched, and a Nothing root is silently ignored.
    ''' </summary>
    Friend Sub CreateRegKey(ByVal key As RegistryKey, ByVal sKeyName As String)
        Dim sErrInfo As String = String.Empty
        Try
            ' The context text is set before any registry call so that a failure can be logged
            ' with the key name.
            sErrInfo = "CreateRegKey:" + sKeyName

            If key IsNot Nothing Then
                Dim regkey As RegistryKey = key.CreateSubKey(sKeyName)
                If regkey IsNot Nothing Then
                    regkey.Close()
                End If
            End If

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, sErrInfo)

        End Try
    End Sub

End Module
