' Empties or appends to the general, TAPI and search text logs, each at a path from its own
' getter; an empty path skips the write, and any file error is swallowed so logging never breaks
' the caller.
Imports System.Drawing
Imports System.IO
Imports System.Security.Permissions


Module modFile

#Region " Logging Functions "

  Private Const LogFlag As Boolean = True

  Friend Sub ClearLog()

    Try
      Dim sLogPath As String = GetLogPath()
      If sLogPath <> "" Then
        ' Writing an empty string truncates the file, or creates it if it is missing.
        IO.File.WriteAllText(sLogPath, "")
      End If
    Catch ex As Exception
    End Try

  End Sub

#End Region


#Region " Tapi-Logging "

  Friend Sub WriteTapiLog(sMessage As String)

    Try
      Dim sLogPath As String = GetTapiLogPath()
      If sLogPath <> "" Then
        ' Each entry is the current local date-time, " - ", the message and a newline, appended
        ' after the earlier entries.
        File.AppendAllText(sLogPath, Now & " - " & sMessage & vbNewLine)
      End If
    Catch ex As Exception
      'Niet foutmelden, ze kunnen het oplossen
    End Try

  End Sub


  Friend Sub ClearTapiLog()

    Try
      Dim sLogPath As String
      sLogPath = GetTapiLogPath()

      If sLogPath <> "" Then
        IO.File.WriteAllText(sLogPath, "")

      End If

    Catch ex As Exception
      'Niet foutmelden, ze kunnen het oplossen
    End Try

  End Sub

#End Region

#Region " Search-Logging "

    Friend Sub WriteSearchLog(sMessage As String)
        Try
            Dim sLogPath As String = GetSearchLogPath()
            If sLogPath <> "" Then
                ' Same line format as the TAPI log.
                File.AppendAllText(sLogPath, Now & " - " & sMessage & vbNewLine)
            End If
        Catch ex As Exception
            ' fout stilzwijgend negeren
        End Try
    End Sub

    Friend Sub ClearSearchLog()
        Try
            Dim sLogPath As String = GetSearchLogPath()
            If sLogPath <> "" Then
                IO.File.WriteAllText(sLogPath, "")
            End If
        Catch ex As Exception
            ' idem
        End Try
    End Sub

#End Region


End Module
