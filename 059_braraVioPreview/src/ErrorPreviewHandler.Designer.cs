namespace braraVio.Preview
{
    partial class ErrorPreviewHandler
    {
        ///<summary>
        /// Erforderliche Designervariable.
        ///</summary>
        private System.ComponentModel.IContainer components = null;

        ///<summary>
        /// Verwendete Ressourcen bereinigen.
        ///</summary>
        ///<param name="disposing">True, wenn verwaltete Ressourcen gelöscht werden sollen; andernfalls False.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Vom Komponenten-Designer generierter Code

        /// <summary>
        /// Erforderliche Methode für die Designerunterstützung.
        /// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
        /// </summary>
        private void InitializeComponent()
        {
            this._host = new System.Windows.Forms.Panel();
            this.ErrorTextBox = new System.Windows.Forms.TextBox();
            this.HeaderLabel = new System.Windows.Forms.Label();
            this._host.SuspendLayout();
            this.SuspendLayout();
            // 
            // _host
            // 
            this._host.Controls.Add(this.ErrorTextBox);
            this._host.Controls.Add(this.HeaderLabel);
            this._host.Dock = System.Windows.Forms.DockStyle.Fill;
            this._host.Location = new System.Drawing.Point(0, 0);
            this._host.Name = "_host";
            this._host.Size = new System.Drawing.Size(286, 441);
            this._host.TabIndex = 1;
            // 
            // ErrorTextBox
            // 
            this.ErrorTextBox.BackColor = System.Drawing.Color.White;
            this.ErrorTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.ErrorTextBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ErrorTextBox.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.ErrorTextBox.ForeColor = System.Drawing.SystemColors.ControlDarkDark;
            this.ErrorTextBox.Location = new System.Drawing.Point(0, 25);
            this.ErrorTextBox.Margin = new System.Windows.Forms.Padding(0);
            this.ErrorTextBox.Multiline = true;
            this.ErrorTextBox.Name = "ErrorTextBox";
            this.ErrorTextBox.ReadOnly = true;
            this.ErrorTextBox.Size = new System.Drawing.Size(286, 416);
            this.ErrorTextBox.TabIndex = 2;
            // 
            // HeaderLabel
            // 
            this.HeaderLabel.AutoSize = true;
            this.HeaderLabel.Dock = System.Windows.Forms.DockStyle.Top;
            this.HeaderLabel.Font = new System.Drawing.Font("Segoe UI Semibold", 14.25F, System.Drawing.FontStyle.Bold);
            this.HeaderLabel.ForeColor = System.Drawing.Color.Red;
            this.HeaderLabel.Location = new System.Drawing.Point(0, 0);
            this.HeaderLabel.Name = "HeaderLabel";
            this.HeaderLabel.Size = new System.Drawing.Size(275, 25);
            this.HeaderLabel.TabIndex = 3;
            this.HeaderLabel.Text = "Eine Ausnahme ist aufgetreten";
            // 
            // ErrorPreviewHandler
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.White;
            this.Controls.Add(this._host);
            this.Name = "ErrorPreviewHandler";
            this.Size = new System.Drawing.Size(286, 441);
            this._host.ResumeLayout(false);
            this._host.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.Panel _host;
        private System.Windows.Forms.TextBox ErrorTextBox;
        private System.Windows.Forms.Label HeaderLabel;
    }
}
