Imports Microsoft.Win32

Namespace Global.RegistryUtils

    ''' <summary>
    ''' Watches one registry key, given by its full path ("HKEY_CURRENT_USER\Software\..."), and
    ''' raises RegChanged on a thread of its own whenever a value of the key is added, changed or
    ''' removed between Start and Stop. The key is read every half second.
    ''' </summary>
    Public Class RegistryMonitor

        Public Event RegChanged(ByVal sender As Object, ByVal e As EventArgs)

        ''' <summary>
        ''' The poll period in milliseconds. It is used both as the timer's first delay and as its
        ''' repeat interval.
        ''' </summary>
        Private Const mcInterval As Integer = 500
        Private ReadOnly mRoot As RegistryKey
        Private ReadOnly mSubKey As String
        Private mTimer As System.Threading.Timer
        ''' <summary>
        ''' The text snapshot of the key's values from the last read. A change means any difference
        ''' from this text.
        ''' </summary>
        Private mLastValues As String

        ''' <summary>
        ''' Splits the name at the first backslash, so "HKCU\Software\X" gives the root "HKCU" and
        ''' the subkey "Software\X". A name with no backslash leaves mSubKey empty. Roots match
        ''' without regard to case, and an unknown root throws ArgumentException.
        ''' </summary>
        Public Sub New(ByVal name As String)
            Dim nSep As Integer = name.IndexOf("\"c)
            Dim sRoot As String = If(nSep < 0, name, name.Substring(0, nSep))
            mSubKey = If(nSep < 0, "", name.Substring(nSep + 1))
            Select Case sRoot.ToUpperInvariant()
                Case "HKEY_CURRENT_USER", "HKCU"
                    mRoot = Registry.CurrentUser
                Case "HKEY_LOCAL_MACHINE", "HKLM"
                    mRoot = Registry.LocalMachine
                Case "HKEY_CLASSES_ROOT", "HKCR"
                    mRoot = Registry.ClassesRoot
                Case "HKEY_USERS", "HKU"
                    mRoot = Registry.Users
                Case Else
                    Throw New ArgumentException("Unknown registry root: " & sRoot, "name")
            End Select
        End Sub

        Public Sub Start()
            SyncLock Me
                If mTimer Is Nothing Then
                    ' The snapshot is taken before the timer starts, so the first poll compares
                    ' against the state at Start. A second Start while running does nothing.
                    mLastValues = ReadValues()
                    mTimer = New System.Threading.Timer(AddressOf Poll, Nothing, mcInterval, mcInterval)
                End If
            End SyncLock
        End Sub

        Public Sub [Stop]()
            SyncLock Me
                If mTimer IsNot Nothing Then
                    mTimer.Dispose()
                    mTimer = Nothing
                End If
            End SyncLock
        End Sub

        Private Sub Poll(ByVal state As Object)
            Dim sValues As String
            SyncLock Me
                ' A callback already queued when Stop ran can still arrive. It finds mTimer set to
                ' Nothing and returns without reading.
                If mTimer Is Nothing Then Exit Sub
                sValues = ReadValues()
                If sValues = mLastValues Then Exit Sub
                mLastValues = sValues
            End SyncLock
            ' Raised outside the lock, on a thread-pool thread, so handlers that touch forms must
            ' marshal to the UI thread themselves.
            RaiseEvent RegChanged(Me, EventArgs.Empty)
        End Sub

        Private Function ReadValues() As String
            Using oKey As RegistryKey = mRoot.OpenSubKey(mSubKey)
                ' A missing key reads as "", the same as an existing key with no values. Deleting
                ' an empty key therefore raises no event.
                If oKey Is Nothing Then Return ""
                Dim oText As New System.Text.StringBuilder
                For Each sName As String In oKey.GetValueNames()
                    ' Each value becomes "name=text" plus a line feed, in GetValueNames order. For
                    ' example, a value Port set to 5 gives "Port=5". Subkeys are not read.
                    oText.Append(sName).Append("="c).Append(Convert.ToString(oKey.GetValue(sName))).Append(ControlChars.Lf)
                Next
                Return oText.ToString()
            End Using
        End Function

    End Class

End Namespace
