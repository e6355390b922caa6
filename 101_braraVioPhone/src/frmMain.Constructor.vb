Partial Class frmMain
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'Konstruktor
    Friend Sub New()
        ' The base Form constructor runs first. The field initializers, such as _showNotifyIcon,
        ' run after it and before InitializeComponent.
        MyBase.New()

        'Wichtig für Windows Form-Designer.
        InitializeComponent()

        'Initialisierungen in lngCurrentLanguage
        InitializeLanguage()
    End Sub

    'Für MDI-Fenster automatisch generiert
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' disposing is True only on an explicit Dispose call. From the finalizer, the managed
        ' components must not be touched, so they are skipped.
        If disposing Then
            ' components stays Nothing when the designer created nothing that needs the container.
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' The base Form is disposed on both paths, whatever the value of disposing.
        MyBase.Dispose(disposing)
    End Sub

    'Erforderlich für Windows Form-Designer

    ' HINWEIS: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    ' Sie kann mit dem Windows Form-Designer modifiziert werden.
    ' Die Prozedur nicht mit dem Code-Editor verändern.
#End Region

    ''' <summary>
    ''' VB gives the upper bound here, so the array holds 11 entries, indices 0 to 10.
    ''' </summary>
    Friend lvProtocolClomuns(10) As rColumn

    '---------------------------------------------------------------------------------
#Region " SetupDiaolog - Details (EMail/Fax-Template ...) "

#End Region
    '---------------------------------------------------------------------------------

    Public WithEvents timReg As System.Windows.Forms.Timer

#Region " NotifyIcon "

    ''' <summary>
    ''' Starts as True before the constructor body runs.
    ''' </summary>
    Private _showNotifyIcon As Boolean = True

#End Region


End Class
