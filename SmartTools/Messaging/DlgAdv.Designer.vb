Namespace SmartTools.Messaging
Partial Class DlgAdv
    Inherits System.Windows.Forms.Form

    Friend WithEvents BtnOK As System.Windows.Forms.Button
    Friend WithEvents BtnCancel As System.Windows.Forms.Button
    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents LblMessage As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(DlgAdv))
        Me.BtnOK = New System.Windows.Forms.Button
        Me.BtnCancel = New System.Windows.Forms.Button
        Me.LblMessage = New System.Windows.Forms.Label
        '
        'BtnOK
        '
        Me.BtnOK.Location = New System.Drawing.Point(24, 72)
        Me.BtnOK.Size = New System.Drawing.Size(56, 24)
        Me.BtnOK.Text = "OK"
        '
        'BtnCancel
        '
        Me.BtnCancel.Location = New System.Drawing.Point(88, 72)
        Me.BtnCancel.Size = New System.Drawing.Size(56, 24)
        Me.BtnCancel.Text = "Cancel"
        '
        'LblMessage
        '
        Me.LblMessage.Location = New System.Drawing.Point(48, 8)
        Me.LblMessage.Size = New System.Drawing.Size(104, 56)
        Me.LblMessage.Text = "LblMessage"
        '
        'DlgAdv
        '
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.ClientSize = New System.Drawing.Size(168, 136)
        Me.ControlBox = False
        Me.Controls.Add(Me.LblMessage)
        Me.Controls.Add(Me.BtnCancel)
        Me.Controls.Add(Me.BtnOK)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Text = "SMT"

    End Sub

End Class
End Namespace
