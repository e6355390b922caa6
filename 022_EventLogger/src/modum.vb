' Reads public static fields and version and build details from loaded assemblies through
' reflection, and looks up two standard folder paths. Lookups by class name go through
' Type_FromAssembly_Get, which joins Assembly_Name_Get (the assembly's simple name with listed
' prefixes removed) and the class name into a full type name; the field helpers then read a static
' field whose type matches exactly. Every member catches its own exceptions, passes the exception
' text to modError.OutputDebugString and returns a default (False, Nothing or an empty string), so
' callers must check results rather than expect exceptions. The string helpers build on one
' another to produce a "Name (version date)" line for the running process.
Imports System.Reflection

Friend Module modReflection
	''' <summary>
	''' Prefixes are removed from the front of the assembly name before it is used as a namespace:
	''' for an assembly named "1A-Logger", the type search uses "Logger.ClassName". Prefixes are
	''' checked in order, so a later prefix is tested against the already shortened name.
	''' </summary>
	Private sAssembly_IgnoredPrefixes As String() = New String() {"1A-"}
	''' <summary>
	''' Looks in the type that declares oMethod. _sResult keeps its old value unless the function
	''' returns True.
	''' </summary>
	Friend Function ValueByName_FromClass_TryGet(Of T)(ByVal oMethod As MethodBase, ByVal _sFieldName As String, ByRef _sResult As T) As Boolean
		Dim bRes As Boolean = False
		Try
			If oMethod Is Nothing Then
				Return bRes
			End If
			bRes = ValueByName_FromType_TryGet(Of T)(oMethod.DeclaringType, _sFieldName, _sResult)
		Catch oEx As Exception
			modError.OutputDebugString(Assembly.GetExecutingAssembly().GetName().Name & ": " & oEx.ToString())
		End Try
		Return bRes
	End Function
	''' <summary>
	''' Looks up _sClassName in the assembly that contains oMethod's declaring type, instead of in
	''' the declaring type itself.
	''' </summary>
	Friend Function ValueByName_FromClass_TryGet(Of T)(ByVal oMethod As MethodBase, ByVal _sClassName As String, ByVal _sFieldName As String, ByRef _sResult As T) As Boolean
		Dim bRes As Boolean = False
		Try
			If oMethod Is Nothing OrElse oMethod.DeclaringType Is Nothing Then
				Return bRes
			End If
			Dim oClassModuleType As Type = modReflection.Type_FromAssembly_Get(oMethod.DeclaringType.Assembly(), _sClassName)
			bRes = ValueByName_FromType_TryGet(Of T)(oClassModuleType, _sFieldName, _sResult)
		Catch oEx As Exception
			modError.OutputDebugString(Assembly.GetExecutingAssembly().GetName().Name & ": " & oEx.ToString())
		End Try
		Return bRes
	End Function
	''' <summary>
	''' Same as the generic lookup but limited to String fields, and it takes the assembly directly
	''' instead of a method.
	''' </summary>
	Friend Function StringByName_FromClass_TryGet(ByVal _oAssembly As Assembly, ByVal _sClassName As String, ByVal _sFieldName As String, ByRef _sResult As String) As Boolean
		Dim bRes As Boolean = False
		Try
			If _oAssembly Is Nothing Then
				Return bRes
			End If
			Dim oClassModuleType As Type = modReflection.Type_FromAssembly_Get(_oAssembly, _sClassName)
			bRes = modReflection.StringByName_FromType_TryGet(oClassModuleType, _sFieldName, _sResult)
		Catch oEx As Exception
			modError.OutputDebugString(Assembly.GetExecutingAssembly().GetName().Name & ": " & oEx.ToString())
		End Try
		Return bRes
	End Function
	Private Function StringByName_FromType_TryGet(ByVal oClassModule As Type, ByVal _sFieldName As String, ByRef _sResult As String) As Boolean
		Dim bRes As Boolean = False
		Dim oField As FieldInfo
		Try
			If oClassModule Is Nothing Then
				Return bRes
			End If
			' GetField without binding flags finds only public fields. The IsStatic test rejects
			' instance fields, which is what makes GetValue(Nothing) valid.
			oField = oClassModule.GetField(_sFieldName)
			If oField IsNot Nothing AndAlso oField.IsStatic AndAlso oField.FieldType.Equals(GetType(String)) Then
				_sResult = CStr(oField.GetValue(Nothing))
				bRes = True
			End If
		Catch oEx As Exception
			modError.OutputDebugString(Assembly.GetExecutingAssembly().GetName().Name & ": " & oEx.ToString())
		End Try
		Return bRes
	End Function
	Private Function ValueByName_FromType_TryGet(Of T)(ByVal oClassModule As Type, ByVal _sFieldName As String, ByRef _sResult As T) As Boolean
		Dim bRes As Boolean = False
		Dim oField As FieldInfo
		Try
			If oClassModule Is Nothing Then
				Return bRes
			End If
			oField = oClassModule.GetField(_sFieldName)
			' FieldType must equal T exactly, with no conversion: an Integer field requested as
			' Long, or a derived type requested as its base type, returns False.
			If oField IsNot Nothing AndAlso oField.IsStatic AndAlso oField.FieldType.Equals(GetType(T)) Then
				_sResult = CType(oField.GetValue(Nothing), T)
				bRes = True
			End If
		Catch oEx As Exception
			modError.OutputDebugString(Assembly.GetExecutingAssembly().GetName().Name & ": " & oEx.ToString())
		End Try
		Return bRes
	End Function
	Friend Function Type_FromAssembly_Get(ByVal _oAssembly As Assembly, ByVal _sClassName As String) As Type
		Dim oRes As Type = Nothing
		Try
			If _oAssembly Is Nothing Then
				Return oRes
			End If

			' The third argument makes the name match ignore case. The second argument, False,
			' makes GetType return Nothing instead of throwing when no such type exists. Only
			' types whose namespace equals the trimmed assembly name are found.
			oRes = _oAssembly.GetType(modReflection.Assembly_Name_Get(_oAssembly) & "." & _sClassName, False, True)
		Catch oEx As Exception
			modError.OutputDebugString(Assembly.GetExecutingAssembly().GetName().Name & ": " & oEx.ToString())
		End Try
		Return oRes
	End Function
	Friend Function Assembly_Process_Get() As System.Reflection.Assembly
		Dim oRes As System.Reflection.Assembly = Nothing
		Try
			' GetEntryAssembly can return Nothing, for example when the process was started by
			' unmanaged code. The callers below then receive empty strings, so the combined line
			' becomes " ()".
			oRes = System.Reflection.Assembly.GetEntryAssembly()
		Catch oEx As Exception
			modError.OutputDebugString(Assembly.GetExecutingAssembly().GetName().Name & ": " & oEx.ToString())
		End Try
		Return oRes
	End Function
	Friend Function Assembly_Name_Get(ByVal _oAssembly As Assembly) As String
		Dim sRes As String = String.Empty
		Try
			If _oAssembly Is Nothing Then
				Return sRes
			End If
			sRes = _oAssembly.GetName().Name
			For Each sPrefix As String In modReflection.sAssembly_IgnoredPrefixes
				If sRes.StartsWith(sPrefix) Then
					sRes = sRes.Substring(sPrefix.Length())
				End If
			Next
		Catch oEx As Exception
			modError.OutputDebugString(Assembly.GetExecutingAssembly().GetName().Name & ": " & oEx.ToString())
		End Try
		Return sRes
	End Function
	Friend Function Assembly_FromMethod_Get(ByVal _oMethod As MethodBase) As System.Reflection.Assembly
		Dim oRes As System.Reflection.Assembly = Nothing
		Try
			If _oMethod Is Nothing Then
				Return oRes
			End If
			oRes = _oMethod.DeclaringType.Assembly()
		Catch oEx As Exception
			modError.OutputDebugString(Assembly.GetExecutingAssembly().GetName().Name & ": " & oEx.ToString())
		End Try
		Return oRes
	End Function
	Friend Function Assembly_CompilationDate_GetAsString(ByVal _oAssembly As Assembly) As String
		Dim sRes As String = String.Empty
		Dim sPath As String = String.Empty
		Dim oModificationTime As DateTime
		Try
			If _oAssembly Is Nothing Then
				Return sRes
			End If
			' CodeBase is a file URI. Its Path is escaped, so UnescapeDataString turns sequences
			' such as %20 back into spaces before FileDateTime reads the file's last-modified
			' time.
			Dim oUri As New UriBuilder(_oAssembly.GetName().CodeBase)
			sPath = Uri.UnescapeDataString(oUri.Path)
			' The "compilation date" is the assembly file's last-modified time on disk, not a
			' value stored inside the assembly.
			oModificationTime = FileDateTime(sPath)
			sRes = oModificationTime.ToString("yyyy.MM.dd HH:mm:ss")
		Catch oEx As Exception
			modError.OutputDebugString(Assembly.GetExecutingAssembly().GetName().Name & ": " & oEx.ToString())
		End Try
		Return sRes
	End Function
	Friend Function Assembly_Version_GetAsString(ByVal _oAssembly As Assembly) As String
		Dim sRes As String = String.Empty
		Try
			If _oAssembly Is Nothing Then
				Return sRes
			End If
			Dim oVersion As System.Version = _oAssembly.GetName().Version()
			' If the assembly reports no version, the result stays an empty string.
			If oVersion IsNot Nothing Then
				sRes &= oVersion.ToString()
			End If
		Catch oEx As Exception
			modError.OutputDebugString(Assembly.GetExecutingAssembly().GetName().Name & ": " & oEx.ToString())
		End Try
		Return sRes
	End Function
	Friend Function Assembly_Process_VersionAndCompilationDate_GetAsString(ByVal _oAssembly As Assembly) As String
		Dim sRes As String = String.Empty
		Static sFormat As String = "{0} {1}"
		Try
			If _oAssembly Is Nothing Then
				Return sRes
			End If
			' While a debugger is attached, this fixed text replaces the version and date
			' entirely.
			If Debugger.IsAttached Then
				Return "Developer version - run from VB.NET"
			End If
			sRes = String.Format(sFormat, Assembly_Version_GetAsString(_oAssembly), Assembly_CompilationDate_GetAsString(_oAssembly))
		Catch oEx As Exception
			modError.OutputDebugString(Assembly.GetExecutingAssembly().GetName().Name & ": " & oEx.ToString())
		End Try
		Return sRes
	End Function
	Friend Function Assembly_Process_NameAndVersionAndCompilationDate_GetAsString() As String
		Dim sRes As String = String.Empty
		Static sFormat As String = "{0} ({1})"
		Try
			Dim oAssembly As System.Reflection.Assembly = Assembly_Process_Get()
			sRes = String.Format(sFormat, Assembly_Name_Get(oAssembly), Assembly_Process_VersionAndCompilationDate_GetAsString(oAssembly))
		Catch oEx As Exception
			modError.OutputDebugString(Assembly.GetExecutingAssembly().GetName().Name & ": " & oEx.ToString())
		End Try
		Return sRes
	End Function
	Friend Function Process_StartTime_GetAsString() As String
		Dim sRes As String = String.Empty
		Dim oProcess As Process
		Try
			oProcess = Process.GetCurrentProcess()
			If oProcess IsNot Nothing Then
				Dim oStartTime As DateTime = oProcess.StartTime()
				' Formatted the same way as the compilation date, so the two times can be compared
				' directly in a log.
				sRes = oStartTime.ToString("yyyy.MM.dd HH:mm:ss")
			End If
		Catch oEx As Exception
			modError.OutputDebugString(Assembly.GetExecutingAssembly().GetName().Name & ": " & oEx.ToString())
		End Try
		Return sRes
	End Function
End Module

Friend Module modSystemFolders
	Friend ReadOnly Property AppData() As String
		Get
			Dim sRes As String = String.Empty
			Try
				' Returns the per-user application data folder. Unlike modReflection, a failure
				' reports only a generic message without the exception text, and the property
				' returns an empty string.
				sRes = Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData)
			Catch oEx As Exception
				modError.OutputDebugString(Assembly.GetExecutingAssembly().GetName().Name & " - error!")
			End Try
			Return sRes
		End Get
	End Property
	Friend ReadOnly Property ProgramData() As String
		Get
			Dim sRes As String = String.Empty
			Try
				' Returns the machine-wide application data folder shared by all users, with the
				' same empty-string result on failure.
				sRes = Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData)
			Catch oEx As Exception
				modError.OutputDebugString(Assembly.GetExecutingAssembly().GetName().Name & " - error!")
			End Try
			Return sRes
		End Get
	End Property
End Module
