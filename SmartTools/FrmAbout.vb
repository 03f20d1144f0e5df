' Shows the registration state held in General.regInfoStr and, while unregistered, accepts a code
' that VvodParol checks. A successful check sets General.PermitWork and stores the exact string
' the Load handler tests, so later openings hide the entry controls.
Namespace SmartTools
Public Class FrmAbout

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    Private Sub FrmAbout_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.LblRegInfo.Text = General.regInfoStr
        ' Exact string match with the text assigned on success below; any other text keeps the
        ' code field, button and labels visible.
        If General.regInfoStr = "Registered software" Then
            Me.BtnSavePass.Visible = False
            Me.FldPass.Visible = False
            Me.LblReg.Visible = False
            Me.MyBar.Visible = False
        Else
            Me.MyBar.Text = "To register, go to www.pocketgear.com"
        End If
    End Sub

    Private Sub BtnSavePass_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSavePass.Click
        Dim FE As SmartTools.Registry.Zapischik.VvodParol
        FE = New SmartTools.Registry.Zapischik.VvodParol("NjSvnaR7_5A", "SOFTWARE\wUtils\Set", "klm", "24987acz18", Me.FldPass.Text)
        If FE.AcceptPass Then
            MessageBox.Show("The software has been successfully registered. Thank you!", "SMT", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            General.PermitWork = True
            General.regInfoStr = "Registered software"
            Me.Close()
        Else
            MessageBox.Show("Sorry, your registration code has not been accepted.", "SMT", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
            ' A rejected code clears PermitWork even if it was set before, and the form stays open
            ' for another try.
            General.PermitWork = False
        End If
    End Sub
End Class
End Namespace
