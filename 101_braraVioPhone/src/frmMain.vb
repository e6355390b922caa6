' Declares the fields of the main window form as one part of a partial class, so its layout and
' event-handling code sit in other parts of the same class. Each control is held in a Friend
' WithEvents field. This lets methods of the class attach handlers with Handles clauses, and lets
' other code in the assembly reach the control directly. The call-data commands (show, save,
' delete) appear twice: once under the menu strip and once in the list view's context menu, so a
' change to their handling may need to cover both sets of fields. The ComVisible(False) attribute
' keeps the form out of COM type exposure.
<System.Runtime.InteropServices.ComVisible(False)> _
Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form

    Private Const gcMod As String = "frmMain"

    ''' <summary>
    ''' The classic StatusBar shows text through StatusBarPanel objects such as statusBarPanel1 only
    ''' when its ShowPanels property is True.
    ''' </summary>
    Friend WithEvents StatusBarMain As System.Windows.Forms.StatusBar
    Friend WithEvents statusBarPanel1 As System.Windows.Forms.StatusBarPanel
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EditToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ViewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CallToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ShowDataToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveCallDataToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteCallDataToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Despite its name, this field holds a separator rather than a menu item, so it raises no
    ''' Click event to handle.
    ''' </summary>
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TextToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UndoToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BraraVioOnTheWebToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents ilCallIcon As System.Windows.Forms.ImageList
    Friend WithEvents pNotice As System.Windows.Forms.Panel
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lSubject As System.Windows.Forms.Label
    Friend WithEvents lNotice As System.Windows.Forms.Label
    Friend WithEvents tbSubject As System.Windows.Forms.TextBox
    Friend WithEvents tbNote As System.Windows.Forms.TextBox
    Friend WithEvents btnTest As System.Windows.Forms.Button
    Friend WithEvents TestToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuListView As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ConnectToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DisconnectToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HoldToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ForwardToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ConsultationToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ConferenceToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InternalCallToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' This is also a separator, here in the list view's context menu, and it has no click
    ''' behaviour.
    ''' </summary>
    Friend WithEvents ToolStripMenuItem5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ShowDataToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveCallDataToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteCallDataToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SelectAllToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' A Windows Forms Timer raises Tick on the UI thread, so a Tick handler may update controls
    ''' without marshalling, but a long handler blocks the window.
    ''' </summary>
    Friend WithEvents TimerHotKey As System.Windows.Forms.Timer
    Friend WithEvents NotifyIcon As System.Windows.Forms.NotifyIcon
    Friend WithEvents ContextMenuNotifyIcon As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents tsmiShowApp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiCenterApp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiCloseApp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MinimizeToSystemTrayToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StartMinimizedToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnSaveTemp As System.Windows.Forms.Button

    'Dazu erforderlich
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' MainMenu is the older menu type, distinct from the MenuStrip in MenuStrip1; it appears only
    ''' when assigned to the form's Menu property.
    ''' </summary>
    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu

    'const
    Private Const clNoOfColumns As Integer = 10
    ''' <summary>
    ''' Positions of the date column and the combined date-and-time column; keep them in step with
    ''' clNoOfColumns whenever columns are added, removed or reordered.
    ''' </summary>
    Private Const clIndexColumnDate As Integer = 5
    Private Const clIndexColumnDateAndTime As Integer = 10

    ''' <summary>
    ''' Like every Boolean field, it starts as False, and it is shared by all methods of this form
    ''' instance.
    ''' </summary>
    Private _closeFromNotifyIcon As Boolean

    Friend recHotKeyParams As rHotKeyParams

End Class
