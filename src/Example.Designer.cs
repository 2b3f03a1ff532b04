namespace ExampleForUsingLicenseDLL
{
    partial class Example
    {
        /// <summary>
        /// Erforderliche Designervariable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Verwendete Ressourcen bereinigen.
        /// </summary>
        /// <param name="disposing">True, wenn verwaltete Ressourcen gelöscht werden sollen; andernfalls False.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Vom Windows Form-Designer generierter Code

        /// <summary>
        /// Erforderliche Methode für die Designerunterstützung.
        /// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
        /// </summary>
        private void InitializeComponent()
        {
            this.cmdShowRegistrationDialog = new System.Windows.Forms.Button();
            this.cmdShowFullVersionDialog = new System.Windows.Forms.Button();
            this.txtInfo = new System.Windows.Forms.TextBox();
            this.SuspendLayout();
            // 
            // cmdShowRegistrationDialog
            // 
            this.cmdShowRegistrationDialog.Location = new System.Drawing.Point(400, 120);
            this.cmdShowRegistrationDialog.Name = "cmdShowRegistrationDialog";
            this.cmdShowRegistrationDialog.Size = new System.Drawing.Size(136, 23);
            this.cmdShowRegistrationDialog.TabIndex = 16;
            this.cmdShowRegistrationDialog.Text = "Show registration dialog";
            this.cmdShowRegistrationDialog.UseVisualStyleBackColor = true;
            this.cmdShowRegistrationDialog.Click += new System.EventHandler(this.cmdShowRegistrationDialog_Click);
            // 
            // cmdShowFullVersionDialog
            // 
            this.cmdShowFullVersionDialog.Location = new System.Drawing.Point(16, 120);
            this.cmdShowFullVersionDialog.Name = "cmdShowFullVersionDialog";
            this.cmdShowFullVersionDialog.Size = new System.Drawing.Size(136, 23);
            this.cmdShowFullVersionDialog.TabIndex = 15;
            this.cmdShowFullVersionDialog.Text = "Show full version dialog";
            this.cmdShowFullVersionDialog.UseVisualStyleBackColor = true;
            this.cmdShowFullVersionDialog.Click += new System.EventHandler(this.cmdShowFullVersionDialog_Click);
            // 
            // txtInfo
            // 
            this.txtInfo.Location = new System.Drawing.Point(16, 16);
            this.txtInfo.Multiline = true;
            this.txtInfo.Name = "txtInfo";
            this.txtInfo.ReadOnly = true;
            this.txtInfo.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.txtInfo.Size = new System.Drawing.Size(520, 96);
            this.txtInfo.TabIndex = 17;
            // 
            // Example
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.ClientSize = new System.Drawing.Size(552, 159);
            this.Controls.Add(this.txtInfo);
            this.Controls.Add(this.cmdShowRegistrationDialog);
            this.Controls.Add(this.cmdShowFullVersionDialog);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.Name = "Example";
            this.Text = "Example for using License DLL";
            this.Load += new System.EventHandler(this.frmExample_Load);
            this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.frmExample_FormClosed);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        internal System.Windows.Forms.Button cmdShowRegistrationDialog;
        internal System.Windows.Forms.Button cmdShowFullVersionDialog;
        private System.Windows.Forms.TextBox txtInfo;
        private string strPathToPersistenceFile;
        private bool blnFirstStart;
    }
}
