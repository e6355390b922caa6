' Stand-in for the CRM desktop client as the host of the COM add-ons. It does the client's part for
' an add-on and no more: it opens a stand-in database file as a user, creates the add-on by its
' ProgId with CreateObject and calls one of its methods by name (several calls are separated by +). The tokens @db and @app stand for
' the open Database and the client Application; it prints what the call returns and the values of
' its ByRef arguments.
Imports System.Reflection

    Public Module Program

        Public Function Main(args As String()) As Integer
            If args.Length < 5 Then
                Console.Error.WriteLine("Usage: CrmHost <database file> <user> <password> <ProgId> <method> [arguments] [+ <method> [arguments]]... (@db = the open Database, @app = the client Application, @user = the current user)")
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
                Dim exitCode As Integer = Invoke(addOn, args(3), [call](0), [call].Skip(1).ToArray(), app)
                If exitCode <> 0 Then Return exitCode
            Next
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
            If type.IsByRef Then type = type.GetElementType()
            If type Is GetType(Object) OrElse type Is GetType(String) Then Return token
            If type.IsEnum Then Return [Enum].Parse(type, token, True)
            Return Convert.ChangeType(token, type, Globalization.CultureInfo.InvariantCulture)
        End Function
    End Module
