Namespace SmartTools


Partial Public Class FrmProcess

    'La méthode Dispose substitue la méthode dispose de la classe de base pour nettoyer la liste des composants.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form. 
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    Friend WithEvents LvProc As System.Windows.Forms.ListView
    Friend WithEvents IML As System.Windows.Forms.ImageList
    Friend WithEvents rApp As System.Windows.Forms.RadioButton
    Friend WithEvents BtnStop As SmartTools.AdvancedButton
    Friend WithEvents BtnSwitch As SmartTools.AdvancedButton
    Friend WithEvents rPr As System.Windows.Forms.RadioButton
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.LvProc = New System.Windows.Forms.ListView
        Me.IML = New System.Windows.Forms.ImageList
        Me.rApp = New System.Windows.Forms.RadioButton
        Me.rPr = New System.Windows.Forms.RadioButton
        '
        'LvProc
        '
        Me.LvProc.FullRowSelect = True
        Me.LvProc.Size = New System.Drawing.Size(240, 240)
        Me.LvProc.SmallImageList = Me.IML
        Me.LvProc.View = System.Windows.Forms.View.Details
        '
        'IML
        '
        Me.IML.ImageSize = New System.Drawing.Size(16, 16)
        '
        'rApp
        '
        Me.rApp.Checked = True
        Me.rApp.Location = New System.Drawing.Point(24, 250)
        Me.rApp.Size = New System.Drawing.Size(88, 16)
        Me.rApp.Text = "Applications"
        '
        'rPr
        '
        Me.rPr.Location = New System.Drawing.Point(144, 250)
        Me.rPr.Size = New System.Drawing.Size(80, 16)
        Me.rPr.Text = "Processes"
        '
        'FrmProcess
        '
        Me.Controls.Add(Me.rPr)
        Me.Controls.Add(Me.rApp)
        Me.Controls.Add(Me.LvProc)
        Me.Text = "Process manager"

    End Sub

End Class
End Namespace
