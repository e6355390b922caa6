''' <summary>
''' Shared helpers for the application: garbage collection switched by a config flag, logging only
''' in debug mode, increasing key counters, path lookups, locating and opening a help file, reading
''' the selected ListView entry, and cleaning and checking phone numbers. Most members catch their
''' own exceptions and report them through ErrorAction instead of passing them to the caller. Help
''' needs two steps in order: SetHelpFile must run before ShowHelp, because ShowHelp does nothing
''' while the stored help path is empty.
''' </summary>
Module modTools

  Private Const gcMod As String = "modTools"


  ' Modulglobale Variable
  Dim mHelpFile As String

  ' Konstanten für Messagebox
  Private Const ShowWarning As Boolean = True

  ''' <summary>
  ''' Each list has its own counter starting at zero, so keys never repeat within one list but the
  ''' two lists can hand out the same numbers.
  ''' </summary>
  Private nActiveListCounter As Long
  Private nProtocolListCounter As Long

#Region "FreeMemory"
  Friend Sub FreeMemory()
    Try
      ' Speicher
      Dim sFreeMemory As String
      With myApp.oConfiguration
        ' The flag defaults to "1" and the same value is written straight back. Any value other
        ' than "1" skips the collection.
        sFreeMemory = .GetConfigValueD("PELDEVEX_UserSettings.PELDEVEX_FreeMemory", "1")
        .SetConfigValueD("PELDEVEX_UserSettings.PELDEVEX_FreeMemory", sFreeMemory)
      End With
      'unsere Bit-Steuerung:
      '0 = nichts tun
      '1 = Speicher löschen
      If sFreeMemory = "1" Then
        ' Generations 0, 1 and 2 are collected in turn, with a wait for pending finalizers after
        ' each pass, so objects released by finalizers can be reclaimed by the next, wider pass.
        System.GC.Collect(0)
        System.GC.WaitForPendingFinalizers()
        System.GC.Collect(1)
        System.GC.WaitForPendingFinalizers()
        System.GC.Collect(2)
        System.GC.WaitForPendingFinalizers()
      End If
    Catch ex As Exception
      ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
    End Try
  End Sub
#End Region


  Friend Sub WarningMessage(msg As String)
    MsgBox(msg, MsgBoxStyle.Information, Nothing)
  End Sub

  Friend Sub WriteAppLog(ByVal msg As String)
    Try
      ' nur schreiben, wenn global eingestellt
      Dim sDebug As String = myApp.oConfiguration.GetConfigValueD("PELDEVEX_UserSettings.PELDEVEX_DebugMode", "0")
      If sDebug = "1" Then
        WriteLog("PeldeVex: " & msg, "", "", "", "", "_error")
      End If
    Catch ex As Exception
    End Try
  End Sub

  Friend Function GetActiveListKey() As Long
    ' The counter is increased before it is returned, so the first key is 1, then 2, and so on.
    nActiveListCounter += 1
    Return nActiveListCounter
  End Function

  Friend Function GetProtocolListKey() As Long
    nProtocolListCounter += 1
    Return nProtocolListCounter
  End Function

#Region "Pfade"
  ''' <summary>
  ''' gibt den Pfad zur Phoneserver-Datenbank zurück
  ''' </summary>
  ''' <returns></returns>
  Friend Function GetLocalDbPath() As String
    Try
      ' On failure the result is "", so callers must treat an empty string as "no path available".
      Return Paths.GetDatLocalDbPath()
    Catch ex As Exception
      ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
      Return ""
    End Try
  End Function
  ''' <summary>
  ''' gibt den Pfad zur Language-Datenbank zurück
  ''' </summary>
  ''' <returns></returns>
  Friend Function GetLanguageDbPath() As String
    Try
      Return Paths.GetDatLanguageDbPath()
    Catch ex As Exception
      ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
      Return ""
    End Try
  End Function
  Friend Function GetLogPath() As String
    Try
      Return Paths.EnsureLogPath()
    Catch ex As Exception
      ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
      Return ""
    End Try
  End Function
  Friend Function GetTapiLogPath() As String
    Try
      Return Paths.EnsureTapiLogPath()
    Catch ex As Exception
      ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
      Return ""
    End Try
  End Function
  Friend Function GetSearchLogPath() As String
    Try
      Return Paths.EnsureSearchLogPath()
    Catch ex As Exception
      ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
      Return ""
    End Try
  End Function
#End Region


#Region "Inc"
  ''' <summary>
  ''' ByRef lets each overload increase the caller's own variable and also return the new value,
  ''' like a prefix increment. For Byte, 255 + 1 is outside the type's range and raises an
  ''' OverflowException under VB's default overflow checking.
  ''' </summary>
  Friend Function Inc(ByRef i As Integer) As Integer
    i += 1
    Return i
  End Function
  Friend Function Inc(ByRef i As Double) As Double
    i += 1
    Return i
  End Function
  Friend Function Inc(ByRef i As Long) As Long
    i += 1
    Return i
  End Function
  Friend Function Inc(ByRef i As Byte) As Byte
    i += 1
    Return i
  End Function
#End Region

#Region "help"
  Friend Sub SetHelpFile()
    ' Variable setzen
    mHelpFile = ""

    ' Help-Datei suchen
    Try
      ' im Programmpfad suchen
      Dim sFile As String
      sFile = getAppPath & "\peldeVex.chm"
      ' Dir returns "" when the file does not exist. mHelpFile then stays "", and ShowHelp
      ' silently does nothing.
      If Dir(sFile) <> "" Then
        mHelpFile = sFile
      End If
    Catch ex As Exception
      ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
    End Try
  End Sub

  Friend Sub ShowHelp()
    ' Help starten
    If mHelpFile <> "" Then
      Try
        Dim oHelp As Object
        Dim nResult As Long

        ' Shell.Application is bound late. ShellExecute with the verb "open" and show mode 1 opens
        ' the file with the program registered for it.
        oHelp = CreateObject("Shell.Application")
        nResult = oHelp.ShellExecute(mHelpFile, "", "", "open", 1)
      Catch ex As Exception
        ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
      End Try
    End If
  End Sub
#End Region

#Region "ListView"

  ' gibt den Index des ausgewählten Items zurück
  Friend Function getSelectedListViewIndex(lv As ListView) As Integer
    Dim nIndex As Integer = -1
    Try
      Dim lvitem As ListViewItem
      ' The result stays -1 when lv is Nothing, when nothing is selected, or when an error occurs.
      lvitem = getSelectedListViewItem(lv)

      If lvitem IsNot Nothing Then
        nIndex = lvitem.Index
      End If

    Catch ex As Exception
      ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
    End Try

    Return nIndex
  End Function

  ' gibt das ausgewählte Item zurück
  Friend Function getSelectedListViewItem(lv As ListView) As ListViewItem
    Dim lvitem As ListViewItem = Nothing
    Try
      If Not lv Is Nothing Then
        ' With no selection, or when lv is Nothing, the function returns Nothing.
        If lv.SelectedItems.Count > 0 Then
          ' das erste – es kann in dieser ListView nur ein Eintrag markiert sein!
          lvitem = lv.SelectedItems.Item(0)
        End If
      End If
    Catch ex As Exception
      ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
    End Try

    Return lvitem
  End Function

#End Region

#Region "Functions"
  Friend Function ClearNumber(sNumber As String) As String
    ' gibt eine "gesäuberte" Telefonnummer zurück. D. h., die häufig vorkommenden
    ' Sonderzeichen (Trennzeichen) werden entfernt
    ' vorsichtshalber die Ausgangszeichenkette in einer
    ' Ersatzvariablen kopieren
    Dim sErsatz As String = sNumber
    Dim sNr As String = sNumber
    ClearNumber = sErsatz
    Try
      ' Only spaces, parentheses and hyphens are removed, so "(030) 123-45 67" becomes
      ' "0301234567", while dots or slashes stay. If sNumber is Nothing, Replace throws, and the
      ' Catch returns the original value unchanged.
      sNr = sNr.Replace(" ", "") ' Leerzeichen
      sNr = sNr.Replace("(", "") ' linke Klammer
      sNr = sNr.Replace(")", "") ' rechte Klammer
      sNr = sNr.Replace("-", "") ' Bindestrich

      ClearNumber = sNr
    Catch ex As Exception
      ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
      ClearNumber = sErsatz
    End Try
  End Function

  Friend Function IsNumber(val As String) As Boolean
    Try
      IsNumber = False
      ' An empty string gives False. Otherwise every character must be a digit or one of + - * #,
      ' and the first other character ends the loop with False. For example, "+49*12#" gives True
      ' and "12a" gives False. Mid returns "" past the end of the string, which ends the loop.
      If val <> "" Then
        Dim n As Integer = 1
        Dim c As String = Mid(val, n, 1)
        While c <> ""
          Select Case c
            Case "0", "1", "2", "3", "4", "5", "6", "7", "8", "9", "+", "-", "*", "#"
              IsNumber = True
            Case Else
              IsNumber = False
              Exit While
          End Select
          n += 1
          c = Mid(val, n, 1)
        End While
      End If
    Catch ex As Exception
      IsNumber = False
    End Try
  End Function
#End Region

#Region "Getter/Setter"
  Private mAppPath As String
  Friend ReadOnly Property getAppPath As String
    Get
      ' mAppPath starts as Nothing, and Nothing = "" is True in VB comparisons. The executable's
      ' directory is therefore looked up on first access and cached afterwards.
      If mAppPath = "" Then
        ' Pfad der EXE ermitteln
        mAppPath = My.Application.Info.DirectoryPath
      End If
      Return mAppPath
    End Get
  End Property
#End Region

End Module
