Imports System.Collections.Concurrent
Imports System.IO
Imports AppConnector
Imports Microsoft.Win32
Imports Xunit

''' <summary>
''' Two clsMain objects talk through values under a registry key of their own in HKCU.
''' </summary>
Public Class ClsMainTests
    Implements IDisposable

    ''' <summary>
    ''' Each test object gets a registry key name of its own, so runs never see each other's values;
    ''' Dispose deletes the whole key tree again.
    ''' </summary>
    Private ReadOnly sRegPath As String = "SOFTWARE\SymeMex\Client\AppConnectorTests_" & Guid.NewGuid.ToString("N")
    Private ReadOnly sLogDir As String = Path.Combine(Path.GetTempPath(), "AppConnectorTests_" & Guid.NewGuid.ToString("N"))

    ''' <summary>The callback object that clsMain calls late-bound.</summary>
    Public Class Receiver
        ''' <summary>
        ''' clsMain delivers from a thread of its own, so the messages go into a BlockingCollection
        ''' that the test thread can wait on.
        ''' </summary>
        Public ReadOnly Messages As New BlockingCollection(Of String)
        Public Sub OnCallback(ByVal sMsg As String)
            Messages.Add(sMsg)
        End Sub
    End Class

    Private Shared Function NextMessage(ByVal oMessages As BlockingCollection(Of String)) As String
        Dim sMsg As String = Nothing
        ' TryTake waits at most 10000 ms; on a timeout sMsg stays Nothing, so a missing message
        ' fails the next Assert.Equal and does not hang the test.
        oMessages.TryTake(sMsg, 10000)
        Return sMsg
    End Function

    <Fact>
    Public Sub Friends_PassMessagesBothWays()
        Dim oTmc As New Receiver, oTb As New Receiver, oTbEvents As New BlockingCollection(Of String)
        Dim a As New clsMain, b As New clsMain
        ' Messages reaching b go both to the OnCallback event and to the late-bound Receiver; the
        ' asserts expect the first one on both paths.
        AddHandler b.OnCallback, Sub(s) oTbEvents.Add(s)
        ' A message for an object is kept in the registry value named after it: the stale value
        ' "TB" in the next test is what b receives.
        a.Init("TMC", "TB", oTmc, sRegPath)
        b.Init("TB", "TMC", oTb, sRegPath)

        a.Send("call 0221")
        a.Send("hang up") ' waits until the friend has taken the first
        b.Send("answer")

        Assert.Equal("call 0221", NextMessage(oTb.Messages))
        Assert.Equal("hang up", NextMessage(oTb.Messages))
        Assert.Equal("call 0221", NextMessage(oTbEvents))
        Assert.Equal("answer", NextMessage(oTmc.Messages))
    End Sub

    <Fact>
    Public Sub MessageOlderThanItsLifetime_IsDropped()
        ' The value is an OLE Automation date, then "[TTL]", then the text; 11 seconds old is past
        ' the message's lifetime, so b must not pass "stale" on.
        Registry.CurrentUser.CreateSubKey(sRegPath).SetValue("TB", CStr(Now.AddSeconds(-11).ToOADate) & "[TTL]stale")
        Dim oTb As New Receiver
        Dim a As New clsMain, b As New clsMain
        b.Init("TB", "TMC", oTb, sRegPath)
        ' a has no receiver of its own; it only sends.
        a.Init("TMC", "TB", Nothing, sRegPath)

        ' The friend writes only after the stale value was taken, so "fresh" comes second.
        a.Send("fresh")

        Assert.Equal("fresh", NextMessage(oTb.Messages))
    End Sub

    <Fact>
    Public Sub DebugLog_RotatesAtItsSize()
        Directory.CreateDirectory(sLogDir)
        modLogFile.csFilePath = sLogDir
        ' The "Debug" value "1" under the key turns on the debug log that Send writes into
        ' csFilePath.
        Registry.CurrentUser.CreateSubKey(sRegPath).SetValue("Debug", "1")
        Dim a As New clsMain
        ' Without a friend no thread starts; Send still writes the debug log.
        a.Init("TMC", "", Nothing, sRegPath)

        ' 1024000 characters push the log past its rotation size: the file moves to csFileNameOld
        ' and no current file is left until the next write.
        a.Send(New String("x"c, 1024000))
        Dim sOld As String = Path.Combine(sLogDir, modLogFile.csFileNameOld)
        Assert.Contains("clsMain.Send: xxx", File.ReadAllText(sOld))
        Assert.False(File.Exists(Path.Combine(sLogDir, modLogFile.csFileName)))

        ' The next Send starts a new current file, which holds only the lines written since.
        a.Send("after")
        Assert.Contains("clsMain.Send: after", File.ReadAllText(Path.Combine(sLogDir, modLogFile.csFileName)))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Registry.CurrentUser.DeleteSubKeyTree(sRegPath, False)
        If Directory.Exists(sLogDir) Then Directory.Delete(sLogDir, True)
    End Sub

End Class
