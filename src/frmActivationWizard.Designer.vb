<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmActivationWizard
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents lblProductKey As System.Windows.Forms.Label
    Friend WithEvents txtProductKey As System.Windows.Forms.TextBox
    Friend WithEvents lblEmail As System.Windows.Forms.Label
    Friend WithEvents txtEmail As System.Windows.Forms.TextBox
    Friend WithEvents lblFName As System.Windows.Forms.Label
    Friend WithEvents txtFName As System.Windows.Forms.TextBox
    Friend WithEvents lblSName As System.Windows.Forms.Label
    Friend WithEvents txtSName As System.Windows.Forms.TextBox
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents btnActivate As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button

    Private Sub InitializeComponent()
        Me.lblTitle = New System.Windows.Forms.Label
        Me.lblProductKey = New System.Windows.Forms.Label
        Me.txtProductKey = New System.Windows.Forms.TextBox
        Me.lblEmail = New System.Windows.Forms.Label
        Me.txtEmail = New System.Windows.Forms.TextBox
        Me.lblFName = New System.Windows.Forms.Label
        Me.txtFName = New System.Windows.Forms.TextBox
        Me.lblSName = New System.Windows.Forms.Label
        Me.txtSName = New System.Windows.Forms.TextBox
        Me.lblStatus = New System.Windows.Forms.Label
        Me.btnActivate = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lblTitle
        '
        Me.lblTitle.Location = New System.Drawing.Point(12, 12)
        Me.lblTitle.Size = New System.Drawing.Size(400, 20)
        '
        'lblProductKey, txtProductKey
        '
        Me.lblProductKey.Location = New System.Drawing.Point(12, 45)
        Me.lblProductKey.Size = New System.Drawing.Size(100, 20)
        Me.lblProductKey.Text = "Product key:"
        Me.txtProductKey.Location = New System.Drawing.Point(120, 42)
        Me.txtProductKey.Size = New System.Drawing.Size(292, 20)
        '
        'lblEmail, txtEmail
        '
        Me.lblEmail.Location = New System.Drawing.Point(12, 75)
        Me.lblEmail.Size = New System.Drawing.Size(100, 20)
        Me.lblEmail.Text = "E-mail:"
        Me.txtEmail.Location = New System.Drawing.Point(120, 72)
        Me.txtEmail.Size = New System.Drawing.Size(292, 20)
        '
        'lblFName, txtFName
        '
        Me.lblFName.Location = New System.Drawing.Point(12, 105)
        Me.lblFName.Size = New System.Drawing.Size(100, 20)
        Me.lblFName.Text = "First name:"
        Me.txtFName.Location = New System.Drawing.Point(120, 102)
        Me.txtFName.Size = New System.Drawing.Size(292, 20)
        '
        'lblSName, txtSName
        '
        Me.lblSName.Location = New System.Drawing.Point(12, 135)
        Me.lblSName.Size = New System.Drawing.Size(100, 20)
        Me.lblSName.Text = "Surname:"
        Me.txtSName.Location = New System.Drawing.Point(120, 132)
        Me.txtSName.Size = New System.Drawing.Size(292, 20)
        '
        'lblStatus
        '
        Me.lblStatus.Location = New System.Drawing.Point(12, 165)
        Me.lblStatus.Size = New System.Drawing.Size(400, 45)
        '
        'btnActivate
        '
        Me.btnActivate.Location = New System.Drawing.Point(256, 218)
        Me.btnActivate.Size = New System.Drawing.Size(75, 23)
        Me.btnActivate.Text = "Activate"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(337, 218)
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.Text = "Cancel"
        '
        'frmActivationWizard
        '
        Me.AcceptButton = Me.btnActivate
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(424, 253)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblTitle, Me.lblProductKey, Me.txtProductKey, Me.lblEmail, Me.txtEmail, _
            Me.lblFName, Me.txtFName, Me.lblSName, Me.txtSName, Me.lblStatus, Me.btnActivate, Me.btnCancel})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Product Activation"
        Me.ResumeLayout(False)
    End Sub
End Class
