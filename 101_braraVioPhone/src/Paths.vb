' Builds paths under the user's roaming application data folder, inside a vendor folder and then
' an application folder, and seeds the data files there from the install directory. Every path
' getter goes through GetWorkingDir, which creates the folder, so it exists before any file is
' copied or returned.
Imports System.IO

Module Paths
	Private Function GetRoamingAppData() As String
		Return Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData)
	End Function

	Private Function GetVendorName() As String
		Dim result = My.Application.Info.CompanyName
		' An empty assembly company name falls back to a fixed vendor name, so the folder path
		' stays stable.
		If String.IsNullOrEmpty(result) Then result = "braraVio Lizenz-Verwaltung UG (haftungsbeschränkt)"
		Return result
	End Function

	Friend Function GetWorkingDir() As String
		Dim result = GetRoamingAppData()
		result = Path.Combine(result, GetVendorName(), "braraVio Phone")
		Directory.CreateDirectory(result)
		Return result
	End Function

	Friend Function GetDatLocalDbPath() As String
		Dim targetPath = Path.Combine(GetWorkingDir(), "peldeVex.dat")
		' The file is copied only when it is missing, and overwrite is off, so an existing local
		' database is never replaced by the installed copy.
		If Not File.Exists(targetPath) Then
			File.Copy(Path.Combine(My.Application.Info.DirectoryPath, "peldeVex.dat"), targetPath, False)
		End If

		Return targetPath
	End Function
	Friend Function GetDatLanguageDbPath() As String
		Dim targetPath = Path.Combine(GetWorkingDir(), "peldeVexLang.dat")
		Dim sourcePath = Path.Combine(My.Application.Info.DirectoryPath, "peldeVexLang.dat")
		' The file is copied again whenever the installed copy is newer, so updates reach users;
		' this is why overwrite must be True.
		If Not File.Exists(targetPath) OrElse File.GetLastWriteTime(targetPath) < File.GetLastWriteTime(sourcePath) Then
			File.Copy(sourcePath, targetPath, True)
		End If
		Return targetPath
	End Function
	Friend Function EnsureLogPath() As String
		' This builds the path only; the log file itself is not created here, though its folder
		' is.
		Return Path.Combine(GetWorkingDir(), "peldeVex.log")
	End Function

	Friend Function EnsureTapiLogPath() As String
		Return Path.Combine(GetWorkingDir(), "Tapi.log")
	End Function

	Friend Function EnsureSearchLogPath() As String
		Return Path.Combine(GetWorkingDir(), "Search.log")
	End Function
End Module
