Namespace SmartTools
    Partial Class FrmMain
        Inherits System.Windows.Forms.Form

        'Form overrides dispose to clean up the component list.
        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            MyBase.Dispose(disposing)
        End Sub

        Friend WithEvents MT As System.Windows.Forms.Timer
        Friend WithEvents LblMainPerc As System.Windows.Forms.Label
        Friend WithEvents LblBackupPerc As System.Windows.Forms.Label
        Friend WithEvents LblStorPerc As System.Windows.Forms.Label
        Friend WithEvents LblMemPerc As System.Windows.Forms.Label
        Friend WithEvents LblCFPerc As System.Windows.Forms.Label

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        Private Sub InitializeComponent()
            Me.MT = New System.Windows.Forms.Timer
            Me.LblMainPerc = New System.Windows.Forms.Label
            Me.LblBackupPerc = New System.Windows.Forms.Label
            Me.LblStorPerc = New System.Windows.Forms.Label
            Me.LblMemPerc = New System.Windows.Forms.Label
            Me.LblCFPerc = New System.Windows.Forms.Label
            '
            'LblMainPerc
            '
            Me.LblMainPerc.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular)
            Me.LblMainPerc.Location = New System.Drawing.Point(35, 25)
            Me.LblMainPerc.Size = New System.Drawing.Size(83, 15)
            Me.LblMainPerc.Text = "%"
            Me.LblMainPerc.TextAlign = System.Drawing.ContentAlignment.TopCenter
            '
            'LblBackupPerc
            '
            Me.LblBackupPerc.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular)
            Me.LblBackupPerc.Location = New System.Drawing.Point(125, 25)
            Me.LblBackupPerc.Size = New System.Drawing.Size(83, 15)
            Me.LblBackupPerc.Text = "%"
            Me.LblBackupPerc.TextAlign = System.Drawing.ContentAlignment.TopCenter
            '
            'LblStorPerc
            '
            Me.LblStorPerc.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular)
            Me.LblStorPerc.Location = New System.Drawing.Point(18, 270)
            Me.LblStorPerc.Size = New System.Drawing.Size(64, 15)
            Me.LblStorPerc.Text = "%"
            Me.LblStorPerc.TextAlign = System.Drawing.ContentAlignment.TopCenter
            '
            'LblMemPerc
            '
            Me.LblMemPerc.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular)
            Me.LblMemPerc.Location = New System.Drawing.Point(88, 270)
            Me.LblMemPerc.Size = New System.Drawing.Size(64, 15)
            Me.LblMemPerc.Text = "%"
            Me.LblMemPerc.TextAlign = System.Drawing.ContentAlignment.TopCenter
            '
            'LblCFPerc
            '
            Me.LblCFPerc.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular)
            Me.LblCFPerc.Location = New System.Drawing.Point(158, 270)
            Me.LblCFPerc.Size = New System.Drawing.Size(64, 15)
            Me.LblCFPerc.Text = "%"
            Me.LblCFPerc.TextAlign = System.Drawing.ContentAlignment.TopCenter
            '
            'FrmMain
            '
            Me.ClientSize = New System.Drawing.Size(240, 295)
            Me.Controls.Add(Me.LblCFPerc)
            Me.Controls.Add(Me.LblMemPerc)
            Me.Controls.Add(Me.LblStorPerc)
            Me.Controls.Add(Me.LblBackupPerc)
            Me.Controls.Add(Me.LblMainPerc)
            Me.Text = "Battery & Memory"

        End Sub

    End Class
End Namespace
