' Wraps the ANSI advapi32 registry functions to write string, DWORD and binary values, delete keys
' and values, and flush root keys. Callers pass one of the four predefined root handles plus a
' subkey path. Each public routine strips one trailing backslash from the path, calls the API and
' returns its numeric result cast to eRegistryErrorCodes, which RegistryErrorText turns into text.
' Successful writes and all key deletions set a per-root flag. DeleteRegValue1 flushes a root
' whose flag is set before it opens the key, and FlushRegistry clears that flag again.
Option Strict Off
Option Explicit On

Imports Microsoft.Win32
Imports System.Runtime.InteropServices

Module TMmodRegistry

#Region " Die Konstanten "

    'Defining The Root Keys
    Friend Enum eRegistryRootKey As Integer
        ''' <summary>
        ''' Predefined root handles in the form the registry API expects; CInt or implicit
        ''' conversion of a member gives the value passed straight to the Declare functions as hKey.
        ''' </summary>
        HKEY_CLASSES_ROOT = &H80000000
        HKEY_CURRENT_USER = &H80000001
        HKEY_LOCAL_MACHINE = &H80000002
        HKEY_USERS = &H80000003
    End Enum

    'Defining The Return Codes
    ''' <summary>
    ''' The Return Codes
    ''' </summary>
    Friend Enum eRegistryErrorCodes As Integer
        ''' <summary>
        ''' Every API result in this module is cast to this enum with CType, so a result with no
        ''' member here keeps its raw number.
        ''' </summary>
        ERROR_NONE = 0
        ERROR_BADDB = 1
        ERROR_BADKEY = 2
        ERROR_CANTOPEN = 3
        ERROR_CANTREAD = 4
        ERROR_CANTWRITE = 5
        ERROR_OUTOFMEMORY = 6
        ERROR_INVALID_PARAMETER = 7
        ERROR_ACCESS_DENIED = 8
        ERROR_INVALID_PARAMETERS = 87
        ERROR_NO_MORE_ITEMS = 259
    End Enum

    'Defines the valid variable types
    Friend Enum eRegistryVariableType As Integer
        ''' <summary>
        ''' Value type codes passed as dwType; RegistrySave handles exactly these three.
        ''' </summary>
        REG_SZ = 1
        REG_BINARY = 3
        REG_DWORD = 4
    End Enum

    Private Enum eStandardRights As Integer
        ''' <summary>
        ''' EXECUTE, READ and WRITE share the value &amp;H20000, which is also the value of
        ''' READ_CONTROL.
        ''' </summary>
        STANDARD_RIGHTS_ALL = &H1F0000
        STANDARD_RIGHTS_EXECUTE = &H20000
        STANDARD_RIGHTS_READ = &H20000
        STANDARD_RIGHTS_REQUIRED = &HF0000
        STANDARD_RIGHTS_WRITE = &H20000
    End Enum

    Private Enum eKeyRights As Integer
        KEY_CREATE_LINK = &H20
        KEY_CREATE_SUB_KEY = &H4
        KEY_ENUMERATE_SUB_KEYS = &H8
        ''' <summary>
        ''' Same value as KEY_QUERY_VALUE, so the two names set the same bit in a mask.
        ''' </summary>
        KEY_EVENT = &H1 'Event contains Event Object Type Info
        KEY_NOTIFY = &H10
        KEY_QUERY_VALUE = &H1
        KEY_SET_VALUE = &H2

        ''' <summary>
        ''' Worked values: KEY_READ = &amp;H20000 Or &amp;H1 Or &amp;H8 Or &amp;H10 = &amp;H20019
        ''' and KEY_WRITE = &amp;H20000 Or &amp;H2 Or &amp;H4 = &amp;H20006; neither contains the
        ''' SYNCHRONIZE bit &amp;H100000, so the And Not leaves both unchanged.
        ''' </summary>
        KEY_READ = (eStandardRights.STANDARD_RIGHTS_READ Or KEY_QUERY_VALUE Or KEY_ENUMERATE_SUB_KEYS Or KEY_NOTIFY) And (Not SYNCHRONIZE)
        KEY_EXECUTE = KEY_READ
        KEY_WRITE = (eStandardRights.STANDARD_RIGHTS_WRITE Or KEY_SET_VALUE Or KEY_CREATE_SUB_KEY) And (Not SYNCHRONIZE)
        ''' <summary>
        ''' &amp;H1F0000 Or &amp;H3F gives &amp;H1F003F; masking off SYNCHRONIZE (&amp;H100000)
        ''' leaves &amp;H0F003F.
        ''' </summary>
        KEY_ALL_ACCESS = (eStandardRights.STANDARD_RIGHTS_ALL Or KEY_QUERY_VALUE Or KEY_SET_VALUE Or KEY_CREATE_SUB_KEY Or KEY_ENUMERATE_SUB_KEYS Or KEY_NOTIFY Or KEY_CREATE_LINK) And (Not SYNCHRONIZE)
    End Enum

    'Used with RegCreateKeyEx()
    Private Const REG_CREATED_NEW_KEY As Integer = &H1 'New Registry Key created.
    ''' <summary>
    ''' Disposition values that RegCreateKeyEx writes to its last argument, telling a newly created
    ''' key from an existing one.
    ''' </summary>
    Private Const REG_OPENED_EXISTING_KEY As Integer = &H2 'Existing Key opened.

    'Used with RegCreateKeyEx() for the Options parameter
    Private Const REG_OPTION_NON_VOLATILE As Short = 0

    'DESIRED ACCESS
    Private Const SYNCHRONIZE As Integer = &H100000
    Private Const READ_CONTROL As Integer = &H20000

#End Region

#Region " Windows API Funktionen für Registry "

    Private Declare Function RegCloseKey Lib "advapi32.dll" (ByVal hKey As Integer) As Integer
    Private Declare Function RegCreateKeyEx Lib "advapi32.dll" Alias "RegCreateKeyExA" (ByVal hKey As Integer, ByVal lpSubKey As String, ByVal Reserved As Integer, ByVal lpClass As String, ByVal dwOptions As Integer, ByVal samDesired As eKeyRights, ByVal lpSecurityAttributes As Integer, ByRef phkResult As Integer, ByRef lpdwDisposition As Integer) As Integer
    Private Declare Function RegOpenKeyEx Lib "advapi32.dll" Alias "RegOpenKeyExA" (ByVal hKey As Integer, ByVal lpSubKey As String, ByVal ulOptions As Integer, ByVal samDesired As eKeyRights, ByRef phkResult As Integer) As Integer
    ''' <summary>
    ''' Three aliases of RegQueryValueExA that differ only in how lpData is marshalled: a
    ''' preallocated String buffer, a ByRef Integer for a DWORD, or a ByVal Integer so that 0 passes
    ''' a null pointer and the call only reports type and size.
    ''' </summary>
    Private Declare Function RegQueryValueExString Lib "advapi32.dll" Alias "RegQueryValueExA" (ByVal hKey As Integer, ByVal lpValueName As String, ByVal lpReserved As Integer, ByRef lpType As eRegistryVariableType, ByVal lpData As String, ByRef lpcbData As Integer) As Integer
    Private Declare Function RegQueryValueExLong Lib "advapi32.dll" Alias "RegQueryValueExA" (ByVal hKey As Integer, ByVal lpValueName As String, ByVal lpReserved As Integer, ByRef lpType As eRegistryVariableType, ByRef lpData As Integer, ByRef lpcbData As Integer) As Integer
    Private Declare Function RegQueryValueExNULL Lib "advapi32.dll" Alias "RegQueryValueExA" (ByVal hKey As Integer, ByVal lpValueName As String, ByVal lpReserved As Integer, ByRef lpType As eRegistryVariableType, ByVal lpData As Integer, ByRef lpcbData As Integer) As Integer
    ''' <summary>
    ''' Both aliases of RegSetValueExA; cbData is the byte count the API copies from lpValue, so the
    ''' String variant needs a length that includes any terminator to be stored.
    ''' </summary>
    Private Declare Function RegSetValueExString Lib "advapi32.dll" Alias "RegSetValueExA" (ByVal hKey As Integer, ByVal lpValueName As String, ByVal Reserved As Integer, ByVal dwType As eRegistryVariableType, ByVal lpValue As String, ByVal cbData As Integer) As Integer
    Private Declare Function RegSetValueExLong Lib "advapi32.dll" Alias "RegSetValueExA" (ByVal hKey As Integer, ByVal lpValueName As String, ByVal Reserved As Integer, ByVal dwType As eRegistryVariableType, ByRef lpValue As Integer, ByVal cbData As Integer) As Integer
    Private Declare Function RegDeleteKey Lib "advapi32.dll" Alias "RegDeleteKeyA" (ByVal hKey As Integer, ByVal lpSubKey As String) As Integer
    Private Declare Function RegFlushKey Lib "advapi32.dll" (ByVal hKey As Integer) As Integer
    Friend Declare Function RegDeleteValue Lib "advapi32.dll" Alias "RegDeleteValueA" (ByVal hKey As Integer, ByVal lpValueName As String) As Integer
#End Region

#Region " Enterprise Register Handling "


    ''' <summary>
    ''' Pending-flush flags, one per root. They are set after a successful save or any key delete on
    ''' that root, cleared by FlushRegistry and checked by DeleteRegValue1.
    ''' </summary>
    Private bolmustflushLocalMachine As Boolean
    Private bolmustflushCurrentUser As Boolean
    Private bolmustflushUsers As Boolean
    Private bolmustflushClassesRoot As Boolean

    ''' <summary>
    ''' Removes the subkey sKey under the root via RegDeleteKey and returns the API result; the
    ''' root's flush flag is set whatever that result is.
    ''' </summary>
    Friend Function DeleteRegValue(ByVal hKey As eRegistryRootKey, ByVal sKey As String) As eRegistryErrorCodes
        Dim ReturnCode As eRegistryErrorCodes

        ' Only one trailing backslash is removed, e.g. "Software\App\" becomes "Software\App"; an
        ' empty sKey stays empty.
        If Microsoft.VisualBasic.Right(sKey, 1) = "\" Then
            sKey = Microsoft.VisualBasic.Left(sKey, Len(sKey) - 1)
        End If

        ReturnCode = CType(RegDeleteKey(CInt(hKey), sKey), eRegistryErrorCodes)

        If hKey = eRegistryRootKey.HKEY_LOCAL_MACHINE Then
            bolmustflushLocalMachine = True
        ElseIf hKey = eRegistryRootKey.HKEY_CLASSES_ROOT Then
            bolmustflushClassesRoot = True
        ElseIf hKey = eRegistryRootKey.HKEY_CURRENT_USER Then
            bolmustflushCurrentUser = True
        ElseIf hKey = eRegistryRootKey.HKEY_USERS Then
            bolmustflushUsers = True
        End If

        Return ReturnCode

    End Function

    ''' <summary>
    ''' Returns the Registry Error Codes as a String
    ''' </summary>
    ''' <param name="Result">The ErrorCode</param>
    ''' <returns>The Error Code as a String</returns>
    Friend Function RegistryErrorText(ByVal Result As eRegistryErrorCodes) As String

        ' Matches each of the eleven members; any other value falls out of the Select and the
        ' function returns Nothing.
        Select Case Result
            Case eRegistryErrorCodes.ERROR_ACCESS_DENIED : Return "Acces Denied"
            Case eRegistryErrorCodes.ERROR_BADDB : Return "Bad Database"
            Case eRegistryErrorCodes.ERROR_BADKEY : Return "Bad Key"
            Case eRegistryErrorCodes.ERROR_CANTOPEN : Return "Can't Open"
            Case eRegistryErrorCodes.ERROR_CANTREAD : Return "Can't Read"
            Case eRegistryErrorCodes.ERROR_CANTWRITE : Return "Can't Write"
            Case eRegistryErrorCodes.ERROR_INVALID_PARAMETER : Return "Invalid Parameter"
            Case eRegistryErrorCodes.ERROR_INVALID_PARAMETERS : Return "Invalid Parameters"
            Case eRegistryErrorCodes.ERROR_NO_MORE_ITEMS : Return "No more items"
            Case eRegistryErrorCodes.ERROR_NONE : Return "No Error"
            Case eRegistryErrorCodes.ERROR_OUTOFMEMORY : Return "Out of Memory"
        End Select

    End Function

    ''' <summary>
    ''' Saves a Value into the registry
    ''' </summary>
    ''' <param name="hKey">The rootkey</param>
    ''' <param name="sKey">The subkey</param>
    ''' <param name="sName">The valuename</param>
    ''' <param name="Value">The value</param>
    ''' <param name="VariableType">The type of value</param>
    ''' <returns>Error if required</returns>
    Friend Function RegistrySave(ByVal hKey As eRegistryRootKey, ByVal sKey As String, ByVal sName As String, ByVal Value As Object, ByRef VariableType As eRegistryVariableType) As eRegistryErrorCodes
        Dim ReturnCode As eRegistryErrorCodes
        Dim Varhandle As Integer
        Dim lngValue As Integer
        Dim strvalue As String
        Dim lngLength As Integer

        'subkey must not end with -> \

        If Microsoft.VisualBasic.Right(sKey, 1) = "\" Then
            sKey = Microsoft.VisualBasic.Left(sKey, Len(sKey) - 1)
        End If

        'Open the key and create handle
        Dim Disposition As Integer
        ' Opens sKey with write access, creating it if absent; REG_OPTION_NON_VOLATILE keeps the
        ' key after a restart. Varhandle receives the handle used by the writes below and closed
        ' afterwards.
        ReturnCode = RegCreateKeyEx(hKey, sKey, 0, vbNullString, CType(REG_OPTION_NON_VOLATILE, Integer), eKeyRights.KEY_WRITE, 0, Varhandle, Disposition)

        'Save
        If ReturnCode = 0 Then

            ' A VariableType outside the three cases skips the write, so ReturnCode stays 0 from
            ' RegCreateKeyEx and the function reports ERROR_NONE.
            Select Case VariableType
                Case eRegistryVariableType.REG_DWORD
                    ' Value is converted to a 32-bit Integer and passed by reference, so the API
                    ' reads exactly the 4 bytes given as cbData.
                    lngValue = CType(Value, Integer)
                    ReturnCode = RegSetValueExLong(Varhandle, sName, 0, eRegistryVariableType.REG_DWORD, lngValue, 4)
                Case eRegistryVariableType.REG_BINARY
                    ' Binary data arrives as a String; Len counts its characters and no terminator
                    ' is added.
                    strvalue = CType(Value, String)
                    lngLength = Len(strvalue)
                    ReturnCode = RegSetValueExString(Varhandle, sName, 0, VariableType, strvalue, lngLength)
                Case eRegistryVariableType.REG_SZ
                    ' A NUL is appended and counted, so the stored string is terminated: "abc"
                    ' becomes four characters with cbData 4.
                    strvalue = Value & Chr(0)
                    lngLength = Len(strvalue)
                    ReturnCode = RegSetValueExString(Varhandle, sName, 0, VariableType, strvalue, lngLength)
            End Select

            ' Only a successful write marks the root for flushing; a failed write returns the API
            ' code instead.
            If ReturnCode = 0 Then
                RegistrySave = eRegistryErrorCodes.ERROR_NONE
                If hKey = eRegistryRootKey.HKEY_LOCAL_MACHINE Then
                    bolmustflushLocalMachine = True
                ElseIf hKey = eRegistryRootKey.HKEY_CLASSES_ROOT Then
                    bolmustflushClassesRoot = True
                ElseIf hKey = eRegistryRootKey.HKEY_CURRENT_USER Then
                    bolmustflushCurrentUser = True
                ElseIf hKey = eRegistryRootKey.HKEY_USERS Then
                    bolmustflushUsers = True
                End If
            Else
                RegistrySave = ReturnCode
            End If

            'close key
            ReturnCode = CType(RegCloseKey(Varhandle), eRegistryErrorCodes)
        Else
            'Return the Error codes
            Return ReturnCode
        End If

    End Function

    ''' <summary>
    ''' Asks the API to write the root's pending changes to disk, then clears that root's flag
    ''' whatever RegFlushKey returns.
    ''' </summary>
    Friend Function FlushRegistry(ByVal hKey As eRegistryRootKey)

        RegFlushKey(hKey)
        If hKey = eRegistryRootKey.HKEY_CLASSES_ROOT Then
            bolmustflushClassesRoot = False
        ElseIf hKey = eRegistryRootKey.HKEY_CURRENT_USER Then
            bolmustflushCurrentUser = False
        ElseIf hKey = eRegistryRootKey.HKEY_LOCAL_MACHINE Then
            bolmustflushLocalMachine = False
        ElseIf hKey = eRegistryRootKey.HKEY_USERS Then
            bolmustflushUsers = False
        End If
    End Function

    ''' <summary>
    ''' Deletes the value sValue under sKey. Returns the result of opening the key or of deleting
    ''' the value.
    ''' </summary>
    Friend Function DeleteRegValue1(ByVal hKey As eRegistryRootKey, ByVal sKey As String, ByVal sValue As String) As eRegistryErrorCodes
        Dim Varhandle As Integer
        Dim ReturnCode As eRegistryErrorCodes

        If Microsoft.VisualBasic.Right(sKey, 1) = "\" Then
            sKey = Microsoft.VisualBasic.Left(sKey, Len(sKey) - 1)
        End If

        ' A root with pending writes is flushed before its key is opened; a root outside the four
        ' known handles only shows a message box, and processing continues.
        If hKey = eRegistryRootKey.HKEY_LOCAL_MACHINE Then
            If bolmustflushLocalMachine = True Then FlushRegistry(eRegistryRootKey.HKEY_LOCAL_MACHINE)
        ElseIf hKey = eRegistryRootKey.HKEY_CLASSES_ROOT Then
            If bolmustflushClassesRoot = True Then FlushRegistry(eRegistryRootKey.HKEY_CLASSES_ROOT)
        ElseIf hKey = eRegistryRootKey.HKEY_CURRENT_USER Then
            If bolmustflushCurrentUser = True Then FlushRegistry(eRegistryRootKey.HKEY_CURRENT_USER)
        ElseIf hKey = eRegistryRootKey.HKEY_USERS Then
            If bolmustflushUsers = True Then FlushRegistry(eRegistryRootKey.HKEY_USERS)
        Else
            MsgBox("Sourcecode-Error: modRegistry.GetRegValue")
        End If

        ' If the key cannot be opened, nothing is deleted and the open error is returned.
        ' Otherwise the RegDeleteValue result is returned.
        ReturnCode = CType(RegOpenKeyEx(hKey, sKey, 0, eKeyRights.KEY_WRITE, Varhandle), eRegistryErrorCodes)
        If ReturnCode = 0 Then
            ReturnCode = CType(RegDeleteValue(Varhandle, sValue), eRegistryErrorCodes)
            ' The handle is closed only inside this branch, because Varhandle holds a valid key
            ' only after a successful open.
            RegCloseKey(Varhandle)
        End If
        Return ReturnCode

    End Function

#End Region

End Module
