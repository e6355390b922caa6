Imports Microsoft.Win32

''' <summary>
''' Application connector Class
''' For external applications which uses only one registry path
''' </summary>
''' <remarks>
''' Send message to opponent with Send (msg as string)  and receive it via OnCallback (msg)
''' </remarks>
<ComClass(clsMain.ClassId, clsMain.InterfaceId, clsMain.EventsId)> Public Class clsMain
#Region "Declarations"

  ''' <summary>
  ''' These COM identifiers are what existing COM clients register against; changing any of them
  ''' makes this a different COM class to those clients.
  ''' </summary>
  Public Const ClassId As String = "5D7C03DC-A5A4-4ab0-96C4-F32BC00818D0"
  Public Const InterfaceId As String = "641A5B20-3136-4a64-93C9-EFE3837B3560"
  Public Const EventsId As String = "62B7BA82-C528-471e-97C4-FA1E39C6E30C"

  ' callback object and event
  Private oCallback As Object
  Public Event OnCallback(ByVal sMsg As String)

  Private oQueueOut As Queue(Of String)
  Private oQueueIn As Queue(Of String)

  Private nMaxQueue As Integer = 10 ' > 0

  Private oRegistryToWrite As Microsoft.Win32.RegistryKey
  Private oRegistryToRead As Microsoft.Win32.RegistryKey
  Private bStopThread As Boolean = False

  Private sRegistryPath As String
  Private sMyName As String
  Private sFriendName As String
#End Region

#Region "Class"
  ''' <summary>
  ''' Class constructor
  ''' </summary>
  ''' <remarks>Prepare queues in and out. Set up debug mode if any.</remarks>
  Public Sub New()
    ' Errors go to ErrorAction instead of being thrown, so a COM caller never sees an exception
    ' from here.
    Try ' Class constructor
      oQueueOut = New Queue(Of String)
      oQueueIn = New Queue(Of String)
    
      WriteLogIfDebug("Ready: clsMain.New", "", "", "", "")
    Catch ex As System.Exception ' Class constructor
      Call ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
    End Try
  End Sub

  ''' <summary>
  ''' Initialization: own name, friend's name, callback object and registry path.
  ''' Starts the work threads (see StartWork).
  ''' </summary>
  ''' <param name="_sMyName">Name of this application</param>
  ''' <param name="_sFriendName">Name of the connected application</param>
  ''' <param name="_oCallbackObject">Object whose OnCallback method gets the messages</param>
  ''' <param name="_sRegistryPath">Registry path in HKEY_CURRENT_USER (empty - debug registry path)</param>
  ''' <remarks></remarks>
  Public Sub Init(ByVal _sMyName As String, ByVal _sFriendName As String, ByVal _oCallbackObject As Object, Optional ByVal _sRegistryPath As String = "")
    Try
      sMyName = _sMyName
      WriteLogIfDebug("g_sMyName " & sMyName, "", "", "", "")

      sFriendName = _sFriendName
      WriteLogIfDebug("g_sFriendName " & sFriendName, "", "", "", "")

      ' An empty path falls back to the debug registry path; a given path is also stored as the
      ' debug path.
      If _sRegistryPath = "" Then
        sRegistryPath = GetDebugRegistryPath()
      Else
        sDebugRegistryPath = _sRegistryPath
        sRegistryPath = _sRegistryPath
      End If
      WriteLogIfDebug("g_sRegistryPath " & sRegistryPath, "", "", "", "")

      oCallback = _oCallbackObject

      ' Worker threads start only when the own name, friend name and path are all non-empty.
      ' Otherwise Send still queues messages but nothing is ever written to the registry.
      If sMyName <> "" Then
        If sFriendName <> "" Then
          If sRegistryPath <> "" Then
            StartWork()

            ' StartWork sets bStopThread when any work item failed to queue, so it doubles as the
            ' start result.
            If bStopThread Then
              WriteLogIfDebug("Problem - No threads!", "", "", "", "")
            Else
              WriteLogIfDebug("Threads started", "", "", "", "")
            End If
          Else
            WriteLogIfDebug("Problem - No main registry path!", "", "", "", "")
          End If
        Else
          WriteLogIfDebug("Problem - No friend application name!", "", "", "", "")
        End If
      Else
        WriteLogIfDebug("Problem - No application name!", "", "", "", "")
      End If
    Catch ex As System.Exception
      Call ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
    End Try
  End Sub

  ''' <summary> 'OnCallback' event will be created automatically inside any class
  ''' 'Send' allows to put a string to registry (where any external application may get it)
  ''' </summary>
  ''' <param name="sMsg">String to send</param>
  ''' <remarks>
  ''' Message goes to queue out. Then thread (created at 'Init', see) will send it to a communication subkey in HKEY_CURRENT_USER.
  ''' See also 'Private Sub WriteRegistryLoop(ByVal Params As Object)'
  ''' </remarks>
  Public Sub Send(ByVal sMsg As String)
    Try
      ' The message is converted before queueing, and Send returns without waiting for the
      ' registry write.
      QueueOutProcedure(True, PrepareMsgToRegistry(sMsg))

      WriteLogIfDebug("clsMain.Send: " & sMsg, "", "", "", "")
    Catch ex As System.Exception
      Call ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
    End Try
  End Sub

  ''' <summary>
  ''' OnCallback - a callback sub. The method to call in the class
  ''' </summary>
  ''' <param name="sMsg"></param>
  ''' <remarks>
  ''' CallbackLoop takes the message from Queue In and runs DoCallback sub
  ''' In, this sub, message is passed to connected application using callback object from Init definition
  ''' </remarks>
  Private Sub DoCallback(ByVal sMsg As String)
    Try 'Procedure to call callback function in connected application over Registry
      Dim sTextToCallback As String = ""

      sTextToCallback = PrepareMsgFromRegistry(sMsg)
      If sTextToCallback = "" Then Exit Sub

      ' Late-bound call, so the callback object only needs a public OnCallback(String) method.
      ' This runs on a thread pool thread, and the callback object gets the text before event
      ' handlers do.
      If Not oCallback Is Nothing Then
        oCallback.OnCallback(sTextToCallback)
        WriteLogIfDebug("oCallback.OnCallback: " & sTextToCallback, "", "", "", "")
      End If

      ' 'OnCallback' event will be created automatically inside any class
      ' use it here (RaiseEvent) as alternative to callback object
      RaiseEvent OnCallback(sTextToCallback)

      WriteLogIfDebug("OnCallback: " & sTextToCallback, "", "", "", "")
    Catch ex As System.Exception
      Call ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
    End Try
  End Sub

  ''' <summary>QueueOut processing</summary>
  ''' <param name="bAdd">True - add, False - retrieve.</param>
  ''' <param name="sMsg">Message to add (in) or to retrieve (out).</param>
  ''' <remarks></remarks>
  Private Sub QueueOutProcedure(ByVal bAdd As Boolean, ByRef sMsg As String)
    Try
      SyncLock oQueueOut
      If bAdd Then
        oQueueOut.Enqueue(sMsg)
      Else
        ' With an empty queue, sMsg keeps the value it had.
        If oQueueOut.Count > 0 Then sMsg = oQueueOut.Dequeue()
      End If
      End SyncLock
    Catch ex As System.Exception
      Call ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
    End Try
  End Sub
  ''' <summary>QueueIn processing</summary>
  ''' <param name="bAdd">True - add, False - retrieve.</param>
  ''' <param name="sMsg">Message to add (in) or to retrieve (out).</param>
  ''' <remarks></remarks>
  Private Sub QueueInProcedure(ByVal bAdd As Boolean, ByRef sMsg As String)
    Try
      SyncLock oQueueIn
      If bAdd Then
        oQueueIn.Enqueue(sMsg)
      Else
        If oQueueIn.Count > 0 Then sMsg = oQueueIn.Dequeue()
      End If
      End SyncLock
    Catch ex As System.Exception
      Call ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
    End Try
  End Sub

  ''' <summary>
  ''' Loop for write data to registry. Creates subkey in HKEY_CURRENT_USER\OpenSubKey(sRegistryPath)
  ''' </summary>
  ''' <param name="Params">Don't need to use it</param>
  ''' <remarks>Run it only once from StartWork</remarks>
  Private Sub WriteRegistryLoop(ByVal Params As Object)
    Dim sMsg As String = ""
    Try
      'Customizable procedure to write into registry key
      oRegistryToWrite = Nothing

      oRegistryToWrite = Registry.CurrentUser.OpenSubKey(sRegistryPath, True)

      ' If the key still cannot be opened for writing, oRegistryToWrite stays Nothing and the loop
      ' only sleeps until stopped.
      If oRegistryToWrite Is Nothing Then
        Registry.CurrentUser.CreateSubKey(sRegistryPath)
        oRegistryToWrite = Registry.CurrentUser.OpenSubKey(sRegistryPath, True)
      End If

      Do While Not bStopThread
        ' Wait for every value is NULL. Even if Qout contains messages.
        If oQueueOut.Count > 0 AndAlso Not oRegistryToWrite Is Nothing Then
          ' The value named after the friend is this side's outbox. The friend's read loop takes
          ' it and clears it, so both sides must be given mirrored names.
          sMsg = oRegistryToWrite.GetValue(sFriendName, "").ToString

          ' A non-empty value means the friend has not taken the last message yet. Each value
          ' holds one message at a time, so with both sides polling every 250 ms this sends about
          ' four messages per second at most.
          If sMsg = "" Then
            'queue out
            QueueOutProcedure(False, sMsg)

            oRegistryToWrite.SetValue(sFriendName, sMsg)
          End If

        End If
        ' The polling interval is also the shortest delay between two outgoing messages.
        Threading.Thread.Sleep(250)
      Loop
      ' The key is closed only after bStopThread becomes true.
      If Not oRegistryToWrite Is Nothing Then
        oRegistryToWrite.Close()

        oRegistryToWrite = Nothing
      End If
    Catch ex As System.Exception
      Call ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
    End Try
  End Sub


  ''' <summary>
  ''' Loop for read data from registry.
  ''' </summary>
  ''' <param name="Params">Don't need to use it</param>
  ''' <remarks>
  ''' Run it only once from StartWork. 
  ''' Share file in HKEY_CURRENT_USER\OpenSubKey(sRegistryPath).
  ''' Call it every 0.25 sec.
  ''' </remarks>
  Private Sub ReadRegistryLoop(ByVal Params As Object)
    Dim sMsg As String = ""

    Try
      oRegistryToRead = Nothing

      oRegistryToRead = Registry.CurrentUser.OpenSubKey(sRegistryPath, True)

      If oRegistryToRead Is Nothing Then
        Registry.CurrentUser.CreateSubKey(sRegistryPath)
        oRegistryToRead = Registry.CurrentUser.OpenSubKey(sRegistryPath, True)
      End If

      Do While Not bStopThread
        If Not oRegistryToRead Is Nothing Then
          'get sMsg
          sMsg = oRegistryToRead.GetValue(sMyName, "").ToString

          ' An empty value means there is no message, so an empty string can never be delivered as
          ' a message.
          If Not sMsg = "" Then
            ' queue in
            QueueInProcedure(True, sMsg)

            ' Clearing the value tells the friend's write loop that it may write the next message.
            oRegistryToRead.SetValue(sMyName, "")
          End If
        End If
        Threading.Thread.Sleep(250)
      Loop
      If Not oRegistryToRead Is Nothing Then
        oRegistryToRead.Close()

        oRegistryToRead = Nothing
      End If
    Catch ex As System.Exception
      Call ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
    End Try
  End Sub
  ''' <summary>
  ''' Loop for reading queue IN and callback processing
  ''' </summary>
  ''' <param name="Params">Don't need to use it</param>
  ''' <remarks>Run it only once from StartWork</remarks>
  Private Sub CallbackLoop(ByVal Params As Object)
    Dim sMsg As String = ""

    Try
      Do While Not bStopThread

        If oQueueIn.Count > 0 Then
          'queue in
          QueueInProcedure(False, sMsg)

          ' DoCallback catches its own errors, so a failing callback does not stop this loop.
          If Not sMsg = "" Then DoCallback(sMsg)
        End If

        Threading.Thread.Sleep(250)
      Loop
    Catch ex As System.Exception
      Call ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
    End Try
  End Sub

  ''' <summary>
  ''' Start async jobs:
  ''' «     Read from queue out and write to HKEY_CURRENT_USER\OpenSubKey(sRegistryPath)
  ''' «     Read from HKEY_CURRENT_USER\OpenSubKey(sRegistryPath) and write to queue IN
  ''' «     Read from queue IN and call callback (see DoCallback sub)
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub StartWork()
    Dim bWork As Boolean = False ' loop is running state
    Try 'Start work
      ' The three loops share this flag; setting it to True ends all of them on their next pass.
      bStopThread = False ' if false - stop all threads

      bWork = Threading.ThreadPool.QueueUserWorkItem(AddressOf ReadRegistryLoop, Nothing)

      If bWork Then
        bWork = Threading.ThreadPool.QueueUserWorkItem(AddressOf CallbackLoop, Nothing)
        If bWork Then
          bWork = Threading.ThreadPool.QueueUserWorkItem(AddressOf WriteRegistryLoop, Nothing)
        End If
      End If

      ' If any work item could not be queued, this stops the loops that did start.
      bStopThread = Not bWork
    Catch ex As System.Exception ' Start work
      Call ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)

      bStopThread = True
    End Try
  End Sub
#End Region
End Class
