Namespace SmartTools
Partial Class FrmAbout
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents LblRegInfo As System.Windows.Forms.Label
    Friend WithEvents LblReg As System.Windows.Forms.Label
    Friend WithEvents BtnSavePass As System.Windows.Forms.Button
    Friend WithEvents FldPass As System.Windows.Forms.TextBox
    Friend WithEvents MyBar As System.Windows.Forms.StatusBar

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FrmAbout))
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.LblRegInfo = New System.Windows.Forms.Label
        Me.LblReg = New System.Windows.Forms.Label
        Me.FldPass = New System.Windows.Forms.TextBox
        Me.BtnSavePass = New System.Windows.Forms.Button
        Me.MyBar = New System.Windows.Forms.StatusBar
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(24, 16)
        Me.PictureBox1.Size = New System.Drawing.Size(32, 32)
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label1.ForeColor = System.Drawing.Color.Red
        Me.Label1.Location = New System.Drawing.Point(80, 8)
        Me.Label1.Size = New System.Drawing.Size(104, 24)
        Me.Label1.Text = "Smart Tools"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular)
        Me.Label2.ForeColor = System.Drawing.Color.MidnightBlue
        Me.Label2.Location = New System.Drawing.Point(80, 56)
        Me.Label2.Size = New System.Drawing.Size(104, 24)
        Me.Label2.Text = "by EVRAFEN"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular)
        Me.Label3.ForeColor = System.Drawing.Color.BlueViolet
        Me.Label3.Location = New System.Drawing.Point(80, 32)
        Me.Label3.Size = New System.Drawing.Size(104, 24)
        Me.Label3.Text = "Version 1.0"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular)
        Me.Label4.ForeColor = System.Drawing.Color.Black
        Me.Label4.Location = New System.Drawing.Point(0, 80)
        Me.Label4.Size = New System.Drawing.Size(240, 24)
        Me.Label4.Text = "Support e-mail: support@mail.example"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'LblRegInfo
        '
        Me.LblRegInfo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular)
        Me.LblRegInfo.ForeColor = System.Drawing.Color.Green
        Me.LblRegInfo.Location = New System.Drawing.Point(24, 112)
        Me.LblRegInfo.Size = New System.Drawing.Size(192, 24)
        Me.LblRegInfo.Text = "Registration data"
        Me.LblRegInfo.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'LblReg
        '
        Me.LblReg.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular)
        Me.LblReg.Location = New System.Drawing.Point(24, 144)
        Me.LblReg.Size = New System.Drawing.Size(112, 24)
        Me.LblReg.Text = "Registration code"
        Me.LblReg.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'FldPass
        '
        Me.FldPass.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular)
        Me.FldPass.Location = New System.Drawing.Point(24, 168)
        Me.FldPass.PasswordChar = Global.Microsoft.VisualBasic.ChrW(120)
        Me.FldPass.Size = New System.Drawing.Size(112, 21)
        Me.FldPass.Text = ""
        '
        'BtnSavePass
        '
        Me.BtnSavePass.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular)
        Me.BtnSavePass.Location = New System.Drawing.Point(152, 168)
        Me.BtnSavePass.Size = New System.Drawing.Size(64, 20)
        Me.BtnSavePass.Text = "Submit"
        '
        'MyBar
        '
        Me.MyBar.Location = New System.Drawing.Point(0, 248)
        Me.MyBar.Size = New System.Drawing.Size(240, 22)
        '
        'FrmAbout
        '
        Me.Controls.Add(Me.MyBar)
        Me.Controls.Add(Me.BtnSavePass)
        Me.Controls.Add(Me.FldPass)
        Me.Controls.Add(Me.LblReg)
        Me.Controls.Add(Me.LblRegInfo)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.PictureBox1)
        Me.Menu = Me.MainMenu1
        Me.Text = "About"

    End Sub

End Class
End Namespace
