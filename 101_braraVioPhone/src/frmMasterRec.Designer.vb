<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated(), _
 Global.System.Runtime.InteropServices.ComVisible(False)> _
Partial Class frmMasterRec
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMasterRec))
        Me.pRows = New System.Windows.Forms.Panel
        Me.tblRows = New System.Windows.Forms.TableLayoutPanel
        Me.lblInfo = New System.Windows.Forms.Label
        Me.gbxLine = New System.Windows.Forms.GroupBox
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.pRows.SuspendLayout()
        Me.SuspendLayout()
        '
        'pRows
        '
        Me.pRows.AutoScroll = True
        Me.pRows.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pRows.Controls.Add(Me.tblRows)
        Me.pRows.Location = New System.Drawing.Point(13, 25)
        Me.pRows.Name = "pRows"
        Me.pRows.Size = New System.Drawing.Size(390, 203)
        Me.pRows.TabIndex = 0
        '
        'tblRows
        '
        Me.tblRows.AutoSize = True
        Me.tblRows.ColumnCount = 1
        Me.tblRows.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tblRows.Dock = System.Windows.Forms.DockStyle.Top
        Me.tblRows.Location = New System.Drawing.Point(0, 0)
        Me.tblRows.Name = "tblRows"
        Me.tblRows.RowCount = 1
        Me.tblRows.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tblRows.Size = New System.Drawing.Size(386, 0)
        Me.tblRows.TabIndex = 0
        '
        'lblInfo
        '
        Me.lblInfo.AutoSize = True
        Me.lblInfo.Location = New System.Drawing.Point(10, 8)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(140, 13)
        Me.lblInfo.TabIndex = 1
        Me.lblInfo.Text = "Needed fields of new record"
        '
        'gbxLine
        '
        Me.gbxLine.Location = New System.Drawing.Point(13, 235)
        Me.gbxLine.Name = "gbxLine"
        Me.gbxLine.Size = New System.Drawing.Size(390, 2)
        Me.gbxLine.TabIndex = 2
        Me.gbxLine.TabStop = False
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(247, 243)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 3
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(328, 243)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 4
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'frmMasterRec
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(415, 276)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.gbxLine)
        Me.Controls.Add(Me.lblInfo)
        Me.Controls.Add(Me.pRows)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMasterRec"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "New record form"
        Me.pRows.ResumeLayout(False)
        Me.pRows.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents pRows As System.Windows.Forms.Panel
    Friend WithEvents tblRows As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents gbxLine As System.Windows.Forms.GroupBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
