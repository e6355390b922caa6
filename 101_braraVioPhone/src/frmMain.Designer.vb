Partial Class frmMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents CutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CopyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PasteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolbarToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StatusbarToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NoteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SplitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ColumnsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ConnectToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DisconnectToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HoldToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ForwardToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ConsultationToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ConferenceToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InternalCallToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OptionsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents ToolStripMain As System.Windows.Forms.ToolStrip
    Friend WithEvents tBtnDelete As System.Windows.Forms.ToolStripButton
    Friend WithEvents tBtnConnect As System.Windows.Forms.ToolStripButton
    Friend WithEvents tBtnDisconnect As System.Windows.Forms.ToolStripButton
    Friend WithEvents tBtnHold As System.Windows.Forms.ToolStripButton
    Friend WithEvents tBtnForward As System.Windows.Forms.ToolStripButton
    Friend WithEvents tBtnConference As System.Windows.Forms.ToolStripButton
    Friend WithEvents tBtnInternalCall As System.Windows.Forms.ToolStripButton
    Friend WithEvents tCbHist As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents tBtnShow As System.Windows.Forms.ToolStripButton
    Friend WithEvents tBtnSave As System.Windows.Forms.ToolStripButton
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents LVProtocol As System.Windows.Forms.ListView
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents lSelectAsk As System.Windows.Forms.Label
    Friend WithEvents ContentsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents IndexToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem4 As System.Windows.Forms.ToolStripSeparator

End Class
