' Holds the fixed settings of an error-report form: the window caption, the number of the error
' log file, contact texts, and a German support notice shown to the user. It also sets flags that
' choose which control buttons and frames the form shows, plus an empty shutdown routine.
Option Strict Off
Option Explicit On

Module modERRORLocal

    '+ Fehlerform:
    '==============
    '+++ Vorbelegung für Fehlerformular-Texte
    'Fenstertitel
    Friend Const cErrFormCaption As String = "SymeMex - Telephony"
    'Name,Nr. der Fehlerdatei
    Friend Const cErrLogFile As Short = 1
    Friend Const cErrEMail As String = "info@vendor.example"
    Friend Const cErrWWW As String = "www.vendor.example"
    Friend Const cErrComment As String = "Es liegt ein Problem vor, mit dem Sie sich an den technischen Support der Firma Beispiel AG wenden sollten. Bitte drucken Sie den Fehlerreport aus und faxen Sie ihn an 01234/567890, oder benutzen Sie die eMail-Funktion."

    '+++ Vorbelegung für Frame-Sichtbarkeit
    'Steuerbuttons
    Friend Const cErrCmd_End As Short = 0
    Friend Const cErrCmd_Exit As Short = 1
    Friend Const cErrCmd_Next As Short = 1
    Friend Const cErrCmd_Resume As Short = 1
    Friend Const cErrFram_CallStack As Short = 1
    Friend Const cErrCmd_WWW As Short = 1
    Friend Const cErrCmd_FileSave As Short = 1
    Friend Const cErrCmd_EMail As Short = 1
    Friend Const cErrCmd_Print As Short = 1
    'Frames
    Friend Const cErrFram_Protocol As Short = 1
    Friend Const cErrFram_ErrInfo As Short = 1
    Friend Const cErrFram_Comment As Short = 1



    '+++ Programm beenden
    '====================
    '+ Vorsichtiges BEENDEN

    Friend Sub ProgramEnd()
    End Sub
End Module
