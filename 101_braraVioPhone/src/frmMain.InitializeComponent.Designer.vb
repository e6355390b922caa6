Imports System.ComponentModel

Partial Class frmMain
	Inherits System.Windows.Forms.Form

	'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
	'Das Bearbeiten ist mit dem Windows Form-Designer möglich.
	'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.mnuMain = New System.Windows.Forms.MainMenu(Me.components)
        Me.StatusBarMain = New System.Windows.Forms.StatusBar()
        Me.statusBarPanel1 = New System.Windows.Forms.StatusBarPanel()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TestToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShowDataToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveCallDataToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteCallDataToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.TextToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.UndoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PasteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ViewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolbarToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StatusbarToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NoteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripSeparator()
        Me.SplitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ColumnsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.MinimizeToSystemTrayToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StartMinimizedToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CallToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ConnectToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DisconnectToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HoldToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ForwardToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ConsultationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ConferenceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InternalCallToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OptionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContentsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.IndexToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripSeparator()
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BraraVioOnTheWebToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.ToolStripMain = New System.Windows.Forms.ToolStrip()
        Me.tBtnConnect = New System.Windows.Forms.ToolStripButton()
        Me.tBtnDisconnect = New System.Windows.Forms.ToolStripButton()
        Me.tBtnHold = New System.Windows.Forms.ToolStripButton()
        Me.tBtnForward = New System.Windows.Forms.ToolStripButton()
        Me.tBtnConference = New System.Windows.Forms.ToolStripButton()
        Me.tBtnInternalCall = New System.Windows.Forms.ToolStripButton()
        Me.tCbHist = New System.Windows.Forms.ToolStripComboBox()
        Me.tBtnShow = New System.Windows.Forms.ToolStripButton()
        Me.tBtnSave = New System.Windows.Forms.ToolStripButton()
        Me.tBtnDelete = New System.Windows.Forms.ToolStripButton()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.btnTest = New System.Windows.Forms.Button()
        Me.btnSaveTemp = New System.Windows.Forms.Button()
        Me.LVProtocol = New System.Windows.Forms.ListView()
        Me.ContextMenuListView = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ConnectToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.DisconnectToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.HoldToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ForwardToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ConsultationToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ConferenceToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.InternalCallToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem5 = New System.Windows.Forms.ToolStripSeparator()
        Me.ShowDataToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveCallDataToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteCallDataToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.SelectAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ilCallIcon = New System.Windows.Forms.ImageList(Me.components)
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.pNotice = New System.Windows.Forms.Panel()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.tbSubject = New System.Windows.Forms.TextBox()
        Me.lSubject = New System.Windows.Forms.Label()
        Me.lNotice = New System.Windows.Forms.Label()
        Me.tbNote = New System.Windows.Forms.TextBox()
        Me.lSelectAsk = New System.Windows.Forms.Label()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.TimerHotKey = New System.Windows.Forms.Timer(Me.components)
        Me.timReg = New System.Windows.Forms.Timer(Me.components)
        Me.NotifyIcon = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.ContextMenuNotifyIcon = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmiShowApp = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiCenterApp = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiCloseApp = New System.Windows.Forms.ToolStripMenuItem()
        CType(Me.statusBarPanel1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MenuStrip1.SuspendLayout()
        Me.ToolStripMain.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.ContextMenuListView.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.pNotice.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.ContextMenuNotifyIcon.SuspendLayout()
        Me.SuspendLayout()
        '
        'StatusBarMain
        '
        Me.StatusBarMain.Location = New System.Drawing.Point(0, 301)
        Me.StatusBarMain.Name = "StatusBarMain"
        Me.StatusBarMain.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.statusBarPanel1})
        Me.StatusBarMain.Size = New System.Drawing.Size(342, 22)
        Me.StatusBarMain.TabIndex = 0
        '
        'statusBarPanel1
        '
        Me.statusBarPanel1.Name = "statusBarPanel1"
        Me.statusBarPanel1.Text = "waiting"
        '
        'MenuStrip1
        '
        Me.MenuStrip1.BackColor = System.Drawing.SystemColors.Control
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.EditToolStripMenuItem, Me.ViewToolStripMenuItem, Me.CallToolStripMenuItem, Me.ToolsToolStripMenuItem, Me.ToolStripMenuItem2})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.MinimumSize = New System.Drawing.Size(0, 25)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Padding = New System.Windows.Forms.Padding(0)
        Me.MenuStrip1.Size = New System.Drawing.Size(342, 25)
        Me.MenuStrip1.TabIndex = 1
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExitToolStripMenuItem, Me.TestToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Padding = New System.Windows.Forms.Padding(0)
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(29, 25)
        Me.FileToolStripMenuItem.Text = "&File"
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.ShortcutKeyDisplayString = "Alt+F4"
        Me.ExitToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.F4), System.Windows.Forms.Keys)
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(135, 22)
        Me.ExitToolStripMenuItem.Text = "E&xit"
        Me.ExitToolStripMenuItem.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TestToolStripMenuItem
        '
        Me.TestToolStripMenuItem.Name = "TestToolStripMenuItem"
        Me.TestToolStripMenuItem.Size = New System.Drawing.Size(135, 22)
        Me.TestToolStripMenuItem.Text = "Test"
        Me.TestToolStripMenuItem.Visible = False
        '
        'EditToolStripMenuItem
        '
        Me.EditToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ShowDataToolStripMenuItem, Me.SaveCallDataToolStripMenuItem, Me.DeleteCallDataToolStripMenuItem, Me.ToolStripMenuItem1, Me.TextToolStripMenuItem, Me.UndoToolStripMenuItem, Me.CutToolStripMenuItem, Me.CopyToolStripMenuItem, Me.PasteToolStripMenuItem})
        Me.EditToolStripMenuItem.Name = "EditToolStripMenuItem"
        Me.EditToolStripMenuItem.Padding = New System.Windows.Forms.Padding(0)
        Me.EditToolStripMenuItem.Size = New System.Drawing.Size(31, 25)
        Me.EditToolStripMenuItem.Text = "&Edit"
        Me.EditToolStripMenuItem.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'ShowDataToolStripMenuItem
        '
        Me.ShowDataToolStripMenuItem.Image = CType(resources.GetObject("ShowDataToolStripMenuItem.Image"), System.Drawing.Image)
        Me.ShowDataToolStripMenuItem.Name = "ShowDataToolStripMenuItem"
        Me.ShowDataToolStripMenuItem.ShortcutKeyDisplayString = "F5"
        Me.ShowDataToolStripMenuItem.ShortcutKeys = System.Windows.Forms.Keys.F5
        Me.ShowDataToolStripMenuItem.Size = New System.Drawing.Size(188, 22)
        Me.ShowDataToolStripMenuItem.Text = "Sho&w Data"
        Me.ShowDataToolStripMenuItem.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        '
        'SaveCallDataToolStripMenuItem
        '
        Me.SaveCallDataToolStripMenuItem.Image = CType(resources.GetObject("SaveCallDataToolStripMenuItem.Image"), System.Drawing.Image)
        Me.SaveCallDataToolStripMenuItem.Name = "SaveCallDataToolStripMenuItem"
        Me.SaveCallDataToolStripMenuItem.ShortcutKeyDisplayString = "Ctrl+S"
        Me.SaveCallDataToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.SaveCallDataToolStripMenuItem.Size = New System.Drawing.Size(188, 22)
        Me.SaveCallDataToolStripMenuItem.Text = "&Save Call Data"
        '
        'DeleteCallDataToolStripMenuItem
        '
        Me.DeleteCallDataToolStripMenuItem.Image = CType(resources.GetObject("DeleteCallDataToolStripMenuItem.Image"), System.Drawing.Image)
        Me.DeleteCallDataToolStripMenuItem.Name = "DeleteCallDataToolStripMenuItem"
        Me.DeleteCallDataToolStripMenuItem.ShortcutKeyDisplayString = "Del"
        Me.DeleteCallDataToolStripMenuItem.ShortcutKeys = System.Windows.Forms.Keys.Delete
        Me.DeleteCallDataToolStripMenuItem.Size = New System.Drawing.Size(188, 22)
        Me.DeleteCallDataToolStripMenuItem.Text = "&Delete Call Data"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(185, 6)
        Me.ToolStripMenuItem1.Visible = False
        '
        'TextToolStripMenuItem
        '
        Me.TextToolStripMenuItem.Enabled = False
        Me.TextToolStripMenuItem.Name = "TextToolStripMenuItem"
        Me.TextToolStripMenuItem.Size = New System.Drawing.Size(188, 22)
        Me.TextToolStripMenuItem.Text = "Text:"
        Me.TextToolStripMenuItem.Visible = False
        '
        'UndoToolStripMenuItem
        '
        Me.UndoToolStripMenuItem.Name = "UndoToolStripMenuItem"
        Me.UndoToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Z), System.Windows.Forms.Keys)
        Me.UndoToolStripMenuItem.Size = New System.Drawing.Size(188, 22)
        Me.UndoToolStripMenuItem.Text = "&Undo"
        Me.UndoToolStripMenuItem.Visible = False
        '
        'CutToolStripMenuItem
        '
        Me.CutToolStripMenuItem.Name = "CutToolStripMenuItem"
        Me.CutToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.X), System.Windows.Forms.Keys)
        Me.CutToolStripMenuItem.Size = New System.Drawing.Size(188, 22)
        Me.CutToolStripMenuItem.Text = "Cu&t"
        Me.CutToolStripMenuItem.Visible = False
        '
        'CopyToolStripMenuItem
        '
        Me.CopyToolStripMenuItem.Name = "CopyToolStripMenuItem"
        Me.CopyToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
        Me.CopyToolStripMenuItem.Size = New System.Drawing.Size(188, 22)
        Me.CopyToolStripMenuItem.Text = "&Copy"
        Me.CopyToolStripMenuItem.Visible = False
        '
        'PasteToolStripMenuItem
        '
        Me.PasteToolStripMenuItem.Name = "PasteToolStripMenuItem"
        Me.PasteToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.V), System.Windows.Forms.Keys)
        Me.PasteToolStripMenuItem.Size = New System.Drawing.Size(188, 22)
        Me.PasteToolStripMenuItem.Text = "&Paste"
        Me.PasteToolStripMenuItem.Visible = False
        '
        'ViewToolStripMenuItem
        '
        Me.ViewToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolbarToolStripMenuItem, Me.StatusbarToolStripMenuItem, Me.NoteToolStripMenuItem, Me.ToolStripMenuItem3, Me.SplitToolStripMenuItem, Me.ColumnsToolStripMenuItem, Me.ToolStripSeparator1, Me.MinimizeToSystemTrayToolStripMenuItem, Me.StartMinimizedToolStripMenuItem})
        Me.ViewToolStripMenuItem.Name = "ViewToolStripMenuItem"
        Me.ViewToolStripMenuItem.Size = New System.Drawing.Size(44, 25)
        Me.ViewToolStripMenuItem.Text = "&View"
        '
        'ToolbarToolStripMenuItem
        '
        Me.ToolbarToolStripMenuItem.Name = "ToolbarToolStripMenuItem"
        Me.ToolbarToolStripMenuItem.Size = New System.Drawing.Size(220, 22)
        Me.ToolbarToolStripMenuItem.Text = "&Toolbar"
        '
        'StatusbarToolStripMenuItem
        '
        Me.StatusbarToolStripMenuItem.Name = "StatusbarToolStripMenuItem"
        Me.StatusbarToolStripMenuItem.Size = New System.Drawing.Size(220, 22)
        Me.StatusbarToolStripMenuItem.Text = "&Statusbar"
        '
        'NoteToolStripMenuItem
        '
        Me.NoteToolStripMenuItem.Name = "NoteToolStripMenuItem"
        Me.NoteToolStripMenuItem.Size = New System.Drawing.Size(220, 22)
        Me.NoteToolStripMenuItem.Text = "&Note"
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        Me.ToolStripMenuItem3.Size = New System.Drawing.Size(217, 6)
        Me.ToolStripMenuItem3.Visible = False
        '
        'SplitToolStripMenuItem
        '
        Me.SplitToolStripMenuItem.Name = "SplitToolStripMenuItem"
        Me.SplitToolStripMenuItem.Size = New System.Drawing.Size(220, 22)
        Me.SplitToolStripMenuItem.Text = "S&plit"
        Me.SplitToolStripMenuItem.Visible = False
        '
        'ColumnsToolStripMenuItem
        '
        Me.ColumnsToolStripMenuItem.Name = "ColumnsToolStripMenuItem"
        Me.ColumnsToolStripMenuItem.Size = New System.Drawing.Size(220, 22)
        Me.ColumnsToolStripMenuItem.Text = "&Columns..."
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(217, 6)
        '
        'MinimizeToSystemTrayToolStripMenuItem
        '
        Me.MinimizeToSystemTrayToolStripMenuItem.CheckOnClick = True
        Me.MinimizeToSystemTrayToolStripMenuItem.Name = "MinimizeToSystemTrayToolStripMenuItem"
        Me.MinimizeToSystemTrayToolStripMenuItem.Size = New System.Drawing.Size(220, 22)
        Me.MinimizeToSystemTrayToolStripMenuItem.Text = "Minimieren ins System-Tray"
        '
        'StartMinimizedToolStripMenuItem
        '
        Me.StartMinimizedToolStripMenuItem.CheckOnClick = True
        Me.StartMinimizedToolStripMenuItem.Name = "StartMinimizedToolStripMenuItem"
        Me.StartMinimizedToolStripMenuItem.Size = New System.Drawing.Size(220, 22)
        Me.StartMinimizedToolStripMenuItem.Text = "Minimiert starten"
        '
        'CallToolStripMenuItem
        '
        Me.CallToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ConnectToolStripMenuItem, Me.DisconnectToolStripMenuItem, Me.HoldToolStripMenuItem, Me.ForwardToolStripMenuItem, Me.ConsultationToolStripMenuItem, Me.ConferenceToolStripMenuItem, Me.InternalCallToolStripMenuItem})
        Me.CallToolStripMenuItem.Name = "CallToolStripMenuItem"
        Me.CallToolStripMenuItem.Size = New System.Drawing.Size(39, 25)
        Me.CallToolStripMenuItem.Text = "Call"
        '
        'ConnectToolStripMenuItem
        '
        Me.ConnectToolStripMenuItem.Image = CType(resources.GetObject("ConnectToolStripMenuItem.Image"), System.Drawing.Image)
        Me.ConnectToolStripMenuItem.Name = "ConnectToolStripMenuItem"
        Me.ConnectToolStripMenuItem.ShortcutKeyDisplayString = "Ctrl+T"
        Me.ConnectToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.T), System.Windows.Forms.Keys)
        Me.ConnectToolStripMenuItem.Size = New System.Drawing.Size(183, 22)
        Me.ConnectToolStripMenuItem.Text = "&Connect"
        '
        'DisconnectToolStripMenuItem
        '
        Me.DisconnectToolStripMenuItem.Image = CType(resources.GetObject("DisconnectToolStripMenuItem.Image"), System.Drawing.Image)
        Me.DisconnectToolStripMenuItem.Name = "DisconnectToolStripMenuItem"
        Me.DisconnectToolStripMenuItem.ShortcutKeyDisplayString = "Ctrl+D"
        Me.DisconnectToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.D), System.Windows.Forms.Keys)
        Me.DisconnectToolStripMenuItem.Size = New System.Drawing.Size(183, 22)
        Me.DisconnectToolStripMenuItem.Text = "&Disconnect"
        '
        'HoldToolStripMenuItem
        '
        Me.HoldToolStripMenuItem.Name = "HoldToolStripMenuItem"
        Me.HoldToolStripMenuItem.ShortcutKeyDisplayString = "Ctrl+H"
        Me.HoldToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.H), System.Windows.Forms.Keys)
        Me.HoldToolStripMenuItem.Size = New System.Drawing.Size(183, 22)
        Me.HoldToolStripMenuItem.Text = "&Hold"
        '
        'ForwardToolStripMenuItem
        '
        Me.ForwardToolStripMenuItem.Name = "ForwardToolStripMenuItem"
        Me.ForwardToolStripMenuItem.ShortcutKeyDisplayString = "Ctrl+W"
        Me.ForwardToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.W), System.Windows.Forms.Keys)
        Me.ForwardToolStripMenuItem.Size = New System.Drawing.Size(183, 22)
        Me.ForwardToolStripMenuItem.Text = "&Forward..."
        '
        'ConsultationToolStripMenuItem
        '
        Me.ConsultationToolStripMenuItem.Name = "ConsultationToolStripMenuItem"
        Me.ConsultationToolStripMenuItem.ShortcutKeyDisplayString = "Ctrl+R"
        Me.ConsultationToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.R), System.Windows.Forms.Keys)
        Me.ConsultationToolStripMenuItem.Size = New System.Drawing.Size(183, 22)
        Me.ConsultationToolStripMenuItem.Text = "C&onsultation"
        Me.ConsultationToolStripMenuItem.Visible = False
        '
        'ConferenceToolStripMenuItem
        '
        Me.ConferenceToolStripMenuItem.Name = "ConferenceToolStripMenuItem"
        Me.ConferenceToolStripMenuItem.ShortcutKeyDisplayString = "Ctrl+K"
        Me.ConferenceToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.K), System.Windows.Forms.Keys)
        Me.ConferenceToolStripMenuItem.Size = New System.Drawing.Size(183, 22)
        Me.ConferenceToolStripMenuItem.Text = "Co&nference"
        '
        'InternalCallToolStripMenuItem
        '
        Me.InternalCallToolStripMenuItem.Name = "InternalCallToolStripMenuItem"
        Me.InternalCallToolStripMenuItem.ShortcutKeyDisplayString = "Ctrl+I"
        Me.InternalCallToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.I), System.Windows.Forms.Keys)
        Me.InternalCallToolStripMenuItem.Size = New System.Drawing.Size(183, 22)
        Me.InternalCallToolStripMenuItem.Text = "&Internal Call..."
        '
        'ToolsToolStripMenuItem
        '
        Me.ToolsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OptionsToolStripMenuItem})
        Me.ToolsToolStripMenuItem.Name = "ToolsToolStripMenuItem"
        Me.ToolsToolStripMenuItem.Size = New System.Drawing.Size(46, 25)
        Me.ToolsToolStripMenuItem.Text = "&Tools"
        '
        'OptionsToolStripMenuItem
        '
        Me.OptionsToolStripMenuItem.Name = "OptionsToolStripMenuItem"
        Me.OptionsToolStripMenuItem.Size = New System.Drawing.Size(125, 22)
        Me.OptionsToolStripMenuItem.Text = "&Options..."
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ContentsToolStripMenuItem, Me.IndexToolStripMenuItem, Me.ToolStripMenuItem4, Me.AboutToolStripMenuItem, Me.BraraVioOnTheWebToolStripMenuItem})
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.ShortcutKeys = System.Windows.Forms.Keys.F1
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(24, 25)
        Me.ToolStripMenuItem2.Text = "&?"
        '
        'ContentsToolStripMenuItem
        '
        Me.ContentsToolStripMenuItem.Name = "ContentsToolStripMenuItem"
        Me.ContentsToolStripMenuItem.Size = New System.Drawing.Size(186, 22)
        Me.ContentsToolStripMenuItem.Text = "&Contents"
        Me.ContentsToolStripMenuItem.Visible = False
        '
        'IndexToolStripMenuItem
        '
        Me.IndexToolStripMenuItem.Name = "IndexToolStripMenuItem"
        Me.IndexToolStripMenuItem.Size = New System.Drawing.Size(186, 22)
        Me.IndexToolStripMenuItem.Text = "Inde&x..."
        '
        'ToolStripMenuItem4
        '
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        Me.ToolStripMenuItem4.Size = New System.Drawing.Size(183, 6)
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(186, 22)
        Me.AboutToolStripMenuItem.Text = "&About..."
        '
        'BraraVioOnTheWebToolStripMenuItem
        '
        Me.BraraVioOnTheWebToolStripMenuItem.Name = "BraraVioOnTheWebToolStripMenuItem"
        Me.BraraVioOnTheWebToolStripMenuItem.Size = New System.Drawing.Size(186, 22)
        Me.BraraVioOnTheWebToolStripMenuItem.Text = "braraVio on the &Web"
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Location = New System.Drawing.Point(0, 8)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(438, 100)
        Me.Panel1.TabIndex = 1
        Me.Panel1.TabStop = True
        '
        'ToolStripMain
        '
        Me.ToolStripMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tBtnConnect, Me.tBtnDisconnect, Me.tBtnHold, Me.tBtnForward, Me.tBtnConference, Me.tBtnInternalCall, Me.tCbHist, Me.tBtnShow, Me.tBtnSave, Me.tBtnDelete})
        Me.ToolStripMain.Location = New System.Drawing.Point(0, 25)
        Me.ToolStripMain.Name = "ToolStripMain"
        Me.ToolStripMain.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.ToolStripMain.Size = New System.Drawing.Size(342, 25)
        Me.ToolStripMain.TabIndex = 2
        Me.ToolStripMain.TabStop = True
        Me.ToolStripMain.Text = "ToolStrip1"
        '
        'tBtnConnect
        '
        Me.tBtnConnect.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tBtnConnect.Image = CType(resources.GetObject("tBtnConnect.Image"), System.Drawing.Image)
        Me.tBtnConnect.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tBtnConnect.Name = "tBtnConnect"
        Me.tBtnConnect.Size = New System.Drawing.Size(23, 22)
        Me.tBtnConnect.Text = "ToolStripButton1"
        '
        'tBtnDisconnect
        '
        Me.tBtnDisconnect.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tBtnDisconnect.Image = CType(resources.GetObject("tBtnDisconnect.Image"), System.Drawing.Image)
        Me.tBtnDisconnect.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tBtnDisconnect.Name = "tBtnDisconnect"
        Me.tBtnDisconnect.Size = New System.Drawing.Size(23, 22)
        Me.tBtnDisconnect.Text = "ToolStripButton1"
        '
        'tBtnHold
        '
        Me.tBtnHold.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tBtnHold.Image = CType(resources.GetObject("tBtnHold.Image"), System.Drawing.Image)
        Me.tBtnHold.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tBtnHold.Name = "tBtnHold"
        Me.tBtnHold.Size = New System.Drawing.Size(23, 22)
        Me.tBtnHold.Text = "ToolStripButton1"
        '
        'tBtnForward
        '
        Me.tBtnForward.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tBtnForward.Image = CType(resources.GetObject("tBtnForward.Image"), System.Drawing.Image)
        Me.tBtnForward.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tBtnForward.Name = "tBtnForward"
        Me.tBtnForward.Size = New System.Drawing.Size(23, 22)
        Me.tBtnForward.Text = "ToolStripButton1"
        '
        'tBtnConference
        '
        Me.tBtnConference.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tBtnConference.Image = CType(resources.GetObject("tBtnConference.Image"), System.Drawing.Image)
        Me.tBtnConference.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tBtnConference.Name = "tBtnConference"
        Me.tBtnConference.Size = New System.Drawing.Size(23, 22)
        Me.tBtnConference.Text = "ToolStripButton1"
        '
        'tBtnInternalCall
        '
        Me.tBtnInternalCall.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tBtnInternalCall.Image = CType(resources.GetObject("tBtnInternalCall.Image"), System.Drawing.Image)
        Me.tBtnInternalCall.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tBtnInternalCall.Name = "tBtnInternalCall"
        Me.tBtnInternalCall.Size = New System.Drawing.Size(23, 22)
        Me.tBtnInternalCall.Text = "ToolStripButton1"
        '
        'tCbHist
        '
        Me.tCbHist.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.tCbHist.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.tCbHist.Name = "tCbHist"
        Me.tCbHist.Size = New System.Drawing.Size(121, 25)
        '
        'tBtnShow
        '
        Me.tBtnShow.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tBtnShow.Image = CType(resources.GetObject("tBtnShow.Image"), System.Drawing.Image)
        Me.tBtnShow.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tBtnShow.Name = "tBtnShow"
        Me.tBtnShow.Size = New System.Drawing.Size(23, 22)
        Me.tBtnShow.Text = "ToolStripButton1"
        '
        'tBtnSave
        '
        Me.tBtnSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tBtnSave.Image = CType(resources.GetObject("tBtnSave.Image"), System.Drawing.Image)
        Me.tBtnSave.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tBtnSave.Name = "tBtnSave"
        Me.tBtnSave.Size = New System.Drawing.Size(23, 22)
        Me.tBtnSave.Text = "ToolStripButton1"
        '
        'tBtnDelete
        '
        Me.tBtnDelete.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tBtnDelete.Image = CType(resources.GetObject("tBtnDelete.Image"), System.Drawing.Image)
        Me.tBtnDelete.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tBtnDelete.Name = "tBtnDelete"
        Me.tBtnDelete.Size = New System.Drawing.Size(23, 22)
        Me.tBtnDelete.Text = "ToolStripButton1"
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 50)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.btnTest)
        Me.SplitContainer1.Panel1.Controls.Add(Me.btnSaveTemp)
        Me.SplitContainer1.Panel1.Controls.Add(Me.LVProtocol)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.Panel2)
        Me.SplitContainer1.Size = New System.Drawing.Size(342, 251)
        Me.SplitContainer1.SplitterDistance = 135
        Me.SplitContainer1.TabIndex = 3
        Me.SplitContainer1.TabStop = False
        '
        'btnTest
        '
        Me.btnTest.Location = New System.Drawing.Point(30, 30)
        Me.btnTest.Name = "btnTest"
        Me.btnTest.Size = New System.Drawing.Size(75, 24)
        Me.btnTest.TabIndex = 2
        Me.btnTest.Text = "Test form"
        Me.btnTest.UseVisualStyleBackColor = True
        Me.btnTest.Visible = False
        '
        'btnSaveTemp
        '
        Me.btnSaveTemp.Location = New System.Drawing.Point(30, 60)
        Me.btnSaveTemp.Name = "btnSaveTemp"
        Me.btnSaveTemp.Size = New System.Drawing.Size(75, 23)
        Me.btnSaveTemp.TabIndex = 3
        Me.btnSaveTemp.Text = "SaveData temporary"
        Me.btnSaveTemp.UseVisualStyleBackColor = True
        Me.btnSaveTemp.Visible = False
        '
        'LVProtocol
        '
        Me.LVProtocol.ContextMenuStrip = Me.ContextMenuListView
        Me.LVProtocol.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LVProtocol.FullRowSelect = True
        Me.LVProtocol.HideSelection = False
        Me.LVProtocol.LargeImageList = Me.ilCallIcon
        Me.LVProtocol.Location = New System.Drawing.Point(0, 0)
        Me.LVProtocol.Name = "LVProtocol"
        Me.LVProtocol.Size = New System.Drawing.Size(342, 135)
        Me.LVProtocol.SmallImageList = Me.ilCallIcon
        Me.LVProtocol.TabIndex = 1
        Me.LVProtocol.UseCompatibleStateImageBehavior = False
        Me.LVProtocol.View = System.Windows.Forms.View.Details
        '
        'ContextMenuListView
        '
        Me.ContextMenuListView.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ConnectToolStripMenuItem1, Me.DisconnectToolStripMenuItem1, Me.HoldToolStripMenuItem1, Me.ForwardToolStripMenuItem1, Me.ConsultationToolStripMenuItem1, Me.ConferenceToolStripMenuItem1, Me.InternalCallToolStripMenuItem1, Me.ToolStripMenuItem5, Me.ShowDataToolStripMenuItem1, Me.SaveCallDataToolStripMenuItem1, Me.DeleteCallDataToolStripMenuItem1, Me.SelectAllToolStripMenuItem})
        Me.ContextMenuListView.Name = "ContextMenuListView"
        Me.ContextMenuListView.ShowImageMargin = False
        Me.ContextMenuListView.Size = New System.Drawing.Size(164, 252)
        '
        'ConnectToolStripMenuItem1
        '
        Me.ConnectToolStripMenuItem1.Name = "ConnectToolStripMenuItem1"
        Me.ConnectToolStripMenuItem1.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.T), System.Windows.Forms.Keys)
        Me.ConnectToolStripMenuItem1.Size = New System.Drawing.Size(163, 22)
        Me.ConnectToolStripMenuItem1.Text = "&Connect"
        '
        'DisconnectToolStripMenuItem1
        '
        Me.DisconnectToolStripMenuItem1.Name = "DisconnectToolStripMenuItem1"
        Me.DisconnectToolStripMenuItem1.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.D), System.Windows.Forms.Keys)
        Me.DisconnectToolStripMenuItem1.Size = New System.Drawing.Size(163, 22)
        Me.DisconnectToolStripMenuItem1.Text = "&Disconnect"
        '
        'HoldToolStripMenuItem1
        '
        Me.HoldToolStripMenuItem1.Name = "HoldToolStripMenuItem1"
        Me.HoldToolStripMenuItem1.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.H), System.Windows.Forms.Keys)
        Me.HoldToolStripMenuItem1.Size = New System.Drawing.Size(163, 22)
        Me.HoldToolStripMenuItem1.Text = "&Hold"
        '
        'ForwardToolStripMenuItem1
        '
        Me.ForwardToolStripMenuItem1.Name = "ForwardToolStripMenuItem1"
        Me.ForwardToolStripMenuItem1.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.W), System.Windows.Forms.Keys)
        Me.ForwardToolStripMenuItem1.Size = New System.Drawing.Size(163, 22)
        Me.ForwardToolStripMenuItem1.Text = "&Forward..."
        '
        'ConsultationToolStripMenuItem1
        '
        Me.ConsultationToolStripMenuItem1.Name = "ConsultationToolStripMenuItem1"
        Me.ConsultationToolStripMenuItem1.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.R), System.Windows.Forms.Keys)
        Me.ConsultationToolStripMenuItem1.Size = New System.Drawing.Size(163, 22)
        Me.ConsultationToolStripMenuItem1.Text = "C&onsultation"
        '
        'ConferenceToolStripMenuItem1
        '
        Me.ConferenceToolStripMenuItem1.Name = "ConferenceToolStripMenuItem1"
        Me.ConferenceToolStripMenuItem1.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.K), System.Windows.Forms.Keys)
        Me.ConferenceToolStripMenuItem1.Size = New System.Drawing.Size(163, 22)
        Me.ConferenceToolStripMenuItem1.Text = "Co&nference"
        '
        'InternalCallToolStripMenuItem1
        '
        Me.InternalCallToolStripMenuItem1.Name = "InternalCallToolStripMenuItem1"
        Me.InternalCallToolStripMenuItem1.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.I), System.Windows.Forms.Keys)
        Me.InternalCallToolStripMenuItem1.Size = New System.Drawing.Size(163, 22)
        Me.InternalCallToolStripMenuItem1.Text = "&Internal Call..."
        '
        'ToolStripMenuItem5
        '
        Me.ToolStripMenuItem5.Name = "ToolStripMenuItem5"
        Me.ToolStripMenuItem5.Size = New System.Drawing.Size(160, 6)
        '
        'ShowDataToolStripMenuItem1
        '
        Me.ShowDataToolStripMenuItem1.Name = "ShowDataToolStripMenuItem1"
        Me.ShowDataToolStripMenuItem1.ShortcutKeys = System.Windows.Forms.Keys.F5
        Me.ShowDataToolStripMenuItem1.Size = New System.Drawing.Size(163, 22)
        Me.ShowDataToolStripMenuItem1.Text = "Sho&w Data"
        '
        'SaveCallDataToolStripMenuItem1
        '
        Me.SaveCallDataToolStripMenuItem1.Name = "SaveCallDataToolStripMenuItem1"
        Me.SaveCallDataToolStripMenuItem1.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.SaveCallDataToolStripMenuItem1.Size = New System.Drawing.Size(163, 22)
        Me.SaveCallDataToolStripMenuItem1.Text = "&Save Call Data"
        '
        'DeleteCallDataToolStripMenuItem1
        '
        Me.DeleteCallDataToolStripMenuItem1.Name = "DeleteCallDataToolStripMenuItem1"
        Me.DeleteCallDataToolStripMenuItem1.ShortcutKeys = System.Windows.Forms.Keys.Delete
        Me.DeleteCallDataToolStripMenuItem1.Size = New System.Drawing.Size(163, 22)
        Me.DeleteCallDataToolStripMenuItem1.Text = "&Delete Call Data"
        '
        'SelectAllToolStripMenuItem
        '
        Me.SelectAllToolStripMenuItem.Name = "SelectAllToolStripMenuItem"
        Me.SelectAllToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.A), System.Windows.Forms.Keys)
        Me.SelectAllToolStripMenuItem.Size = New System.Drawing.Size(163, 22)
        Me.SelectAllToolStripMenuItem.Text = "S&elect all"
        Me.SelectAllToolStripMenuItem.Visible = False
        '
        'ilCallIcon
        '
        Me.ilCallIcon.ImageStream = CType(resources.GetObject("ilCallIcon.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilCallIcon.TransparentColor = System.Drawing.Color.White
        Me.ilCallIcon.Images.SetKeyName(0, "0")
        Me.ilCallIcon.Images.SetKeyName(1, "1")
        Me.ilCallIcon.Images.SetKeyName(2, "2")
        Me.ilCallIcon.Images.SetKeyName(3, "3")
        Me.ilCallIcon.Images.SetKeyName(4, "4")
        Me.ilCallIcon.Images.SetKeyName(5, "5")
        Me.ilCallIcon.Images.SetKeyName(6, "6")
        Me.ilCallIcon.Images.SetKeyName(7, "7")
        Me.ilCallIcon.Images.SetKeyName(8, "8")
        Me.ilCallIcon.Images.SetKeyName(9, "9")
        Me.ilCallIcon.Images.SetKeyName(10, "10")
        Me.ilCallIcon.Images.SetKeyName(11, "11")
        Me.ilCallIcon.Images.SetKeyName(12, "12")
        Me.ilCallIcon.Images.SetKeyName(13, "13")
        Me.ilCallIcon.Images.SetKeyName(14, "14")
        Me.ilCallIcon.Images.SetKeyName(15, "15")
        Me.ilCallIcon.Images.SetKeyName(16, "16")
        Me.ilCallIcon.Images.SetKeyName(17, "17")
        Me.ilCallIcon.Images.SetKeyName(18, "18")
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel2.Controls.Add(Me.pNotice)
        Me.Panel2.Controls.Add(Me.lSelectAsk)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(342, 112)
        Me.Panel2.TabIndex = 2
        Me.Panel2.TabStop = True
        '
        'pNotice
        '
        Me.pNotice.Controls.Add(Me.TableLayoutPanel1)
        Me.pNotice.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pNotice.Location = New System.Drawing.Point(0, 0)
        Me.pNotice.Name = "pNotice"
        Me.pNotice.Size = New System.Drawing.Size(338, 108)
        Me.pNotice.TabIndex = 1
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.tbSubject, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lSubject, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lNotice, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.tbNote, 1, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.Padding = New System.Windows.Forms.Padding(2)
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(338, 108)
        Me.TableLayoutPanel1.TabIndex = 1
        Me.TableLayoutPanel1.TabStop = True
        '
        'tbSubject
        '
        Me.tbSubject.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbSubject.CausesValidation = False
        Me.tbSubject.Location = New System.Drawing.Point(82, 5)
        Me.tbSubject.MaxLength = 255
        Me.tbSubject.MinimumSize = New System.Drawing.Size(0, 24)
        Me.tbSubject.Name = "tbSubject"
        Me.tbSubject.Size = New System.Drawing.Size(251, 24)
        Me.tbSubject.TabIndex = 4
        '
        'lSubject
        '
        Me.lSubject.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lSubject.Location = New System.Drawing.Point(5, 5)
        Me.lSubject.Margin = New System.Windows.Forms.Padding(3)
        Me.lSubject.MaximumSize = New System.Drawing.Size(71, 24)
        Me.lSubject.MinimumSize = New System.Drawing.Size(71, 24)
        Me.lSubject.Name = "lSubject"
        Me.lSubject.Size = New System.Drawing.Size(71, 24)
        Me.lSubject.TabIndex = 2
        Me.lSubject.Text = "&Subject:"
        '
        'lNotice
        '
        Me.lNotice.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lNotice.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.lNotice.Location = New System.Drawing.Point(5, 35)
        Me.lNotice.Margin = New System.Windows.Forms.Padding(3)
        Me.lNotice.MaximumSize = New System.Drawing.Size(0, 24)
        Me.lNotice.MinimumSize = New System.Drawing.Size(71, 0)
        Me.lNotice.Name = "lNotice"
        Me.lNotice.Size = New System.Drawing.Size(71, 24)
        Me.lNotice.TabIndex = 3
        Me.lNotice.Text = "&Note:"
        '
        'tbNote
        '
        Me.tbNote.AcceptsReturn = True
        Me.tbNote.CausesValidation = False
        Me.tbNote.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbNote.Location = New System.Drawing.Point(82, 35)
        Me.tbNote.Multiline = True
        Me.tbNote.Name = "tbNote"
        Me.tbNote.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.tbNote.Size = New System.Drawing.Size(251, 71)
        Me.tbNote.TabIndex = 5
        '
        'lSelectAsk
        '
        Me.lSelectAsk.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lSelectAsk.AutoEllipsis = True
        Me.lSelectAsk.BackColor = System.Drawing.SystemColors.Control
        Me.lSelectAsk.Location = New System.Drawing.Point(0, 13)
        Me.lSelectAsk.Margin = New System.Windows.Forms.Padding(3)
        Me.lSelectAsk.Name = "lSelectAsk"
        Me.lSelectAsk.Size = New System.Drawing.Size(0, 15)
        Me.lSelectAsk.TabIndex = 0
        Me.lSelectAsk.Text = "Select a call  to view its note"
        Me.lSelectAsk.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'TimerHotKey
        '
        Me.TimerHotKey.Interval = 10
        '
        'timReg
        '
        Me.timReg.Interval = 300
        '
        'NotifyIcon
        '
        Me.NotifyIcon.ContextMenuStrip = Me.ContextMenuNotifyIcon
        Me.NotifyIcon.Icon = CType(resources.GetObject("NotifyIcon.Icon"), System.Drawing.Icon)
        Me.NotifyIcon.Text = Me.ProductName
        Me.NotifyIcon.Visible = True
        '
        'ContextMenuNotifyIcon
        '
        Me.ContextMenuNotifyIcon.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.ContextMenuNotifyIcon.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiShowApp, Me.tsmiCenterApp})
        Me.ContextMenuNotifyIcon.Name = "ContextMenuNotifyIcon"
        Me.ContextMenuNotifyIcon.Size = New System.Drawing.Size(189, 48)
        '
        'tsmiShowApp
        '
        Me.tsmiShowApp.Name = "tsmiShowApp"
        Me.tsmiShowApp.Size = New System.Drawing.Size(188, 22)
        '
        'tsmiCenterApp
        '
        Me.tsmiCenterApp.Name = "tsmiCenterApp"
        Me.tsmiCenterApp.Size = New System.Drawing.Size(188, 22)
        Me.tsmiCenterApp.Text = "Position zurücksetzen"
        '
        'tsmiCloseApp
        '
        Me.tsmiCloseApp.Name = "tsmiCloseApp"
        Me.tsmiCloseApp.Size = New System.Drawing.Size(163, 32)
        Me.tsmiCloseApp.Text = "Beenden"
        '
        'frmMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(342, 323)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.ToolStripMain)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Controls.Add(Me.StatusBarMain)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = gcMod
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "braraVio Phone"
        CType(Me.statusBarPanel1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ToolStripMain.ResumeLayout(False)
        Me.ToolStripMain.PerformLayout()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.ContextMenuListView.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.pNotice.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ContextMenuNotifyIcon.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
