' Stand-in for the CRM desktop client as the host of the COM add-ons. It does the client's part for
' an add-on and no more: it opens a stand-in database file as a user, creates the add-on by its
' ProgId with CreateObject and calls one of its methods by name (several calls are separated by +). The tokens @db and @app stand for
' the open Database and the client Application; it prints what the call returns and the values of
' its ByRef arguments.
Imports System.Reflection

    Public Module Program

        Public Function Main(args As String()) As Integer
            If args.Length < 5 Then
                Console.Error.WriteLine("Usage: CrmHost <database file> <user> <password> <ProgId> <method> [arguments] [+ <method> [arguments]]... (@db = the open Database, @app = the client Application, @user = the current user, @field:Table.Field = a field; + @press <name> presses a button of the add-on's window; + @idle <seconds> runs the message loop on after the windows closed; + @show <table> <oid> puts the client on a table and record)")
                Return 1
            End If
            ' The add-on assemblies beside the host are loaded first, so CreateObject finds their classes.
            For Each file As String In IO.Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*.dll")
                Try
                    Assembly.LoadFrom(file)
                Catch ex As BadImageFormatException
                End Try
            Next

            Dim app As New braraVio.Interop.Data.ApplicationClass()
            app.OpenDatabase(args(0), args(1), args(2))

            Dim addOn As Object
            Try
                addOn = CreateObject(args(3))
            Catch ex As Exception
                Console.Error.WriteLine("Unknown ProgId '{0}': no add-on of that name is installed.", args(3))
                Return 2
            End Try

            ' Several calls on the same add-on are separated by "+", e.g. Initialize @db + GetLogFileFormat.
            Dim calls As New List(Of List(Of String)) From {New List(Of String)}
            For Each token As String In args.Skip(4)
                If token = "+" Then calls.Add(New List(Of String)) Else calls.Last().Add(token)
            Next
            For Each [call] As List(Of String) In calls
                ' "@press <name>": a user's click on the named button of the add-on's window, once it is there and enabled.
                If [call](0) = "@press" Then
                    UserPresses([call].Skip(1))
                    Continue For
                End If
                ' "@idle <seconds>": after the windows have closed, the client goes on running its message loop that long.
                If [call](0) = "@idle" Then
                    _idle = TimeSpan.FromSeconds(CDbl([call](1)))
                    Continue For
                End If
                ' "@show <table> <oid>": the user opens the table in the client and stands on that record.
                If [call](0) = "@show" Then
                    app.ShowTable(app.Database.Tables([call](1)))
                    If Not app.ActiveTable.FindOid([call](2)) Then Console.Error.WriteLine("No record '{0}' in table '{1}'.", [call](2), [call](1)) : Return 4
                    Continue For
                End If
                Dim exitCode As Integer = Invoke(addOn, args(3), [call](0), [call].Skip(1).ToArray(), app)
                If exitCode <> 0 Then Return exitCode
            Next
            ' As in the client, the add-on's windows live on while the user works in them.
            If _presses IsNot Nothing Then WaitForWindows()
            RunMessageLoop(DateTime.Now + _idle, Function() True)
            app.Quit()
            Return 0
        End Function

        Private Function Invoke(addOn As Object, progId As String, name As String, callArgs As String(), app As braraVio.Interop.Data.Application) As Integer
            Dim method As MethodInfo = addOn.GetType().GetMethods().FirstOrDefault(Function(m) String.Equals(m.Name, name, StringComparison.OrdinalIgnoreCase) AndAlso m.GetParameters().Length >= callArgs.Length)
            If method Is Nothing Then
                Console.Error.WriteLine("The add-on '{0}' has no method '{1}' that takes {2} argument(s).", progId, name, callArgs.Length)
                Return 3
            End If

            Dim parameters As ParameterInfo() = method.GetParameters()
            Dim values(parameters.Length - 1) As Object
            For i As Integer = 0 To parameters.Length - 1
                If i < callArgs.Length Then
                    values(i) = ToArgument(callArgs(i), parameters(i).ParameterType, app)
                End If
            Next

            Dim result As Object = method.Invoke(addOn, values)
            If method.ReturnType IsNot GetType(Void) Then Console.WriteLine("Result: {0}", result)
            For i As Integer = 0 To parameters.Length - 1
                If parameters(i).ParameterType.IsByRef Then Console.WriteLine("{0}: {1}", parameters(i).Name, values(i))
            Next
            Return 0
        End Function

        Private Function ToArgument(token As String, type As Type, app As braraVio.Interop.Data.Application) As Object
            If token = "@db" Then Return app.Database
            If token = "@app" Then Return app
            If token = "@user" Then Return app.Database.Users.CurrentUser
            ' @field:Table.Field is a field of the table, standing on the table's first record.
            If token.StartsWith("@field:") Then
                Dim names As String() = token.Substring(7).Split("."c)
                Return app.Database.Tables(names(0)).Fields(names(1))
            End If
            If type.IsByRef Then type = type.GetElementType()
            If type Is GetType(Object) OrElse type Is GetType(String) Then Return token
            If type.IsEnum Then Return [Enum].Parse(type, token, True)
            Return Convert.ChangeType(token, type, Globalization.CultureInfo.InvariantCulture)
        End Function

        Private _presses As Queue(Of String)
        Private _idle As TimeSpan

        Private Sub UserPresses(names As IEnumerable(Of String))
            If _presses Is Nothing Then
                _presses = New Queue(Of String)
                Dim timer As New Windows.Forms.Timer With {.Interval = 300}
                AddHandler timer.Tick, Sub() PressNext()
                timer.Start()
            End If
            For Each name As String In names
                _presses.Enqueue(name)
            Next
        End Sub

        ' Runs in the message loop of whatever window is open, a modal dialog's too.
        Private Sub PressNext()
            If _presses.Count = 0 Then Return
            For Each form As Windows.Forms.Form In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form).ToList()
                Dim target As Object = FindItem(form, _presses.Peek())
                If target Is Nothing Then Continue For
                Console.WriteLine("Pressed: {0}", _presses.Dequeue())
                If TypeOf target Is Windows.Forms.ToolStripSplitButton Then
                    DirectCast(target, Windows.Forms.ToolStripSplitButton).PerformButtonClick()
                ElseIf TypeOf target Is Windows.Forms.ToolStripItem Then
                    DirectCast(target, Windows.Forms.ToolStripItem).PerformClick()
                Else
                    DirectCast(target, Windows.Forms.Button).PerformClick()
                End If
                Return
            Next
        End Sub

        ' An enabled button or tool strip item of that name in the window.
        Private Function FindItem(parent As Windows.Forms.Control, name As String) As Object
            For Each control As Windows.Forms.Control In parent.Controls
                If control.Name = name AndAlso TypeOf control Is Windows.Forms.Button AndAlso control.Enabled Then Return control
                If TypeOf control Is Windows.Forms.ToolStrip Then
                    Dim item As Object = FindToolStripItem(DirectCast(control, Windows.Forms.ToolStrip).Items, name)
                    If item IsNot Nothing Then Return item
                End If
                Dim inner As Object = FindItem(control, name)
                If inner IsNot Nothing Then Return inner
            Next
            Return Nothing
        End Function

        Private Function FindToolStripItem(items As Windows.Forms.ToolStripItemCollection, name As String) As Object
            For Each item As Windows.Forms.ToolStripItem In items
                If item.Name = name AndAlso item.Enabled Then Return item
                If TypeOf item Is Windows.Forms.ToolStripDropDownItem Then
                    Dim inner As Object = FindToolStripItem(DirectCast(item, Windows.Forms.ToolStripDropDownItem).DropDownItems, name)
                    If inner IsNot Nothing Then Return inner
                End If
            Next
            Return Nothing
        End Function

        Private Sub WaitForWindows()
            RunMessageLoop(DateTime.Now.AddMinutes(5), Function() _presses.Count > 0 OrElse Windows.Forms.Application.OpenForms.Count > 0)
        End Sub

        ' The message loop of the client's windows, while the condition holds and until the time.
        Private Sub RunMessageLoop(until As DateTime, condition As Func(Of Boolean))
            Do While condition() AndAlso DateTime.Now < until
                Windows.Forms.Application.DoEvents()
                Threading.Thread.Sleep(20)
            Loop
        End Sub
    End Module
