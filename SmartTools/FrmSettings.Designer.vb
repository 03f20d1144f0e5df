Namespace SmartTools


Partial Public Class FrmSettings

    'La méthode Dispose substitue la méthode dispose de la classe de base pour nettoyer la liste des composants.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form. 
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    Friend WithEvents CheckOffIcon As System.Windows.Forms.CheckBox
    Friend WithEvents CheckStartup As System.Windows.Forms.CheckBox
    Friend WithEvents CheckMemoryIcon As System.Windows.Forms.CheckBox
    Friend WithEvents CheckStorageIcon As System.Windows.Forms.CheckBox
    Friend WithEvents CheckResetIcon As System.Windows.Forms.CheckBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.CheckOffIcon = New System.Windows.Forms.CheckBox
        Me.CheckResetIcon = New System.Windows.Forms.CheckBox
        Me.CheckStorageIcon = New System.Windows.Forms.CheckBox
        Me.CheckMemoryIcon = New System.Windows.Forms.CheckBox
        Me.CheckStartup = New System.Windows.Forms.CheckBox
        '
        'CheckOffIcon
        '
        Me.CheckOffIcon.Location = New System.Drawing.Point(24, 48)
        Me.CheckOffIcon.Size = New System.Drawing.Size(200, 20)
        Me.CheckOffIcon.Text = "Show Power OFF icon in tray"
        '
        'CheckResetIcon
        '
        Me.CheckResetIcon.Location = New System.Drawing.Point(24, 80)
        Me.CheckResetIcon.Size = New System.Drawing.Size(200, 20)
        Me.CheckResetIcon.Text = "Show Soft Reset icon in tray"
        '
        'CheckStorageIcon
        '
        Me.CheckStorageIcon.Location = New System.Drawing.Point(24, 112)
        Me.CheckStorageIcon.Size = New System.Drawing.Size(200, 20)
        Me.CheckStorageIcon.Text = "Show Storage icon in tray"
        '
        'CheckMemoryIcon
        '
        Me.CheckMemoryIcon.Location = New System.Drawing.Point(24, 144)
        Me.CheckMemoryIcon.Size = New System.Drawing.Size(200, 20)
        Me.CheckMemoryIcon.Text = "Show Memory icon in tray"
        '
        'CheckStartup
        '
        Me.CheckStartup.Location = New System.Drawing.Point(24, 176)
        Me.CheckStartup.Size = New System.Drawing.Size(200, 20)
        Me.CheckStartup.Text = "Run Smart Tools at startup"
        '
        'FrmSettings
        '
        Me.Controls.Add(Me.CheckStartup)
        Me.Controls.Add(Me.CheckMemoryIcon)
        Me.Controls.Add(Me.CheckStorageIcon)
        Me.Controls.Add(Me.CheckResetIcon)
        Me.Controls.Add(Me.CheckOffIcon)
        Me.Text = "Settings"

    End Sub

End Class
End Namespace
