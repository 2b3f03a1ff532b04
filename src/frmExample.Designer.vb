Namespace ExampleForUsingLicenseDLL
Partial Class frmExample
#Region "Windows Form Designer generated code "
    Private WithEvents txtInfo As System.Windows.Forms.TextBox
    Friend WithEvents cmdShowRegistrationDialog As System.Windows.Forms.Button
    Friend WithEvents cmdShowFullVersionDialog As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.txtInfo = New System.Windows.Forms.TextBox
        Me.cmdShowRegistrationDialog = New System.Windows.Forms.Button
        Me.cmdShowFullVersionDialog = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'txtInfo
        '
        Me.txtInfo.Location = New System.Drawing.Point(16, 16)
        Me.txtInfo.Multiline = True
        Me.txtInfo.Name = "txtInfo"
        Me.txtInfo.ReadOnly = True
        Me.txtInfo.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtInfo.Size = New System.Drawing.Size(520, 96)
        Me.txtInfo.TabIndex = 20
        Me.txtInfo.Text = ""
        '
        'cmdShowRegistrationDialog
        '
        Me.cmdShowRegistrationDialog.Location = New System.Drawing.Point(400, 120)
        Me.cmdShowRegistrationDialog.Name = "cmdShowRegistrationDialog"
        Me.cmdShowRegistrationDialog.Size = New System.Drawing.Size(136, 23)
        Me.cmdShowRegistrationDialog.TabIndex = 19
        Me.cmdShowRegistrationDialog.Text = "Show registration dialog"
        '
        'cmdShowFullVersionDialog
        '
        Me.cmdShowFullVersionDialog.Location = New System.Drawing.Point(16, 120)
        Me.cmdShowFullVersionDialog.Name = "cmdShowFullVersionDialog"
        Me.cmdShowFullVersionDialog.Size = New System.Drawing.Size(136, 23)
        Me.cmdShowFullVersionDialog.TabIndex = 18
        Me.cmdShowFullVersionDialog.Text = "Show full version dialog"
        '
        'frmExample
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(552, 159)
        Me.Controls.Add(Me.txtInfo)
        Me.Controls.Add(Me.cmdShowRegistrationDialog)
        Me.Controls.Add(Me.cmdShowFullVersionDialog)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.Name = "frmExample"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Example for using License DLL"
        Me.ResumeLayout(False)

    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
#End Region
End Class
End Namespace
