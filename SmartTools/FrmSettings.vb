' Four icon check boxes write straight through to the matching Settings flags. A startup check box
' adds or removes SmartTools.lnk in the Startup folder. FrmSettings_Load first copies the flags
' and the shortcut's presence into the boxes. Each of those assignments raises CheckStateChanged,
' which writes the same value back.
Namespace SmartTools


Public Class FrmSettings
    Inherits System.Windows.Forms.Form

    Public Sub New()

        MyBase.New()

        'Cet appel est requis par le Concepteur Windows Form.
        InitializeComponent()

    End Sub

    Private Sub CheckOffIcon_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckOffIcon.CheckStateChanged
        ' Only Checked counts as on; an Indeterminate box also sets False.
        If CheckOffIcon.CheckState = CheckState.Checked Then
            Settings.ShowOffIcon = True
        Else
            Settings.ShowOffIcon = False
        End If
    End Sub


    Private Sub CheckResetIcon_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckResetIcon.CheckStateChanged
        If CheckResetIcon.CheckState = CheckState.Checked Then
            Settings.ShowResetIcon = True
        Else
            Settings.ShowResetIcon = False
        End If
    End Sub

    Private Sub CheckStorageIcon_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckStorageIcon.CheckStateChanged
        If CheckStorageIcon.CheckState = CheckState.Checked Then
            Settings.ShowStorageIcon = True
        Else
            Settings.ShowStorageIcon = False
        End If
    End Sub

    Private Sub CheckMemoryIcon_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckMemoryIcon.CheckStateChanged
        If CheckMemoryIcon.CheckState = CheckState.Checked Then
            Settings.ShowMemoryIcon = True
        Else
            Settings.ShowMemoryIcon = False
        End If
    End Sub

    ''' <summary>
    ''' Checking the box copies \Windows\SmartTools.lnk into the Startup folder, and unchecking
    ''' deletes it there. Any exception from either call is swallowed, so the box state is not
    ''' rolled back.
    ''' </summary>
    Private Sub CheckStartup_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckStartup.CheckStateChanged
        Dim _path As String
        Dim _filename As String
        _path = OpenNETCF.Environment.GetFolderPath(OpenNETCF.Environment.SpecialFolder.Startup)
        _filename = "\SmartTools.lnk"
        If CheckStartup.CheckState = CheckState.Checked Then
            Try
                System.IO.File.Copy("\Windows" & _filename, _path & _filename)
            Catch ex As Exception
            End Try
        Else
            Try
                System.IO.File.Delete(_path & _filename)
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' This only ever checks boxes: a flag that is False leaves its box in whatever state it
    ''' already has.
    ''' </summary>
    Private Sub FrmSettings_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Settings.ShowOffIcon = True Then
            CheckOffIcon.CheckState = CheckState.Checked
        End If
        If Settings.ShowResetIcon = True Then
            CheckResetIcon.CheckState = CheckState.Checked
        End If
        If Settings.ShowStorageIcon = True Then
            CheckStorageIcon.CheckState = CheckState.Checked
        End If
        If Settings.ShowMemoryIcon = True Then
            CheckMemoryIcon.CheckState = CheckState.Checked
        End If
        Dim _path As String
        Dim _filename As String
        _path = OpenNETCF.Environment.GetFolderPath(OpenNETCF.Environment.SpecialFolder.Startup)
        _filename = "\SmartTools.lnk"
        ' Checking the box here raises CheckStartup_CheckStateChanged, whose File.Copy does not
        ' overwrite. Because the shortcut already exists, the copy throws and the exception is
        ' swallowed, leaving the file unchanged.
        If System.IO.File.Exists(_path & _filename) Then
            CheckStartup.CheckState = CheckState.Checked
        End If
    End Sub

    Dim asm As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()

    ''' <summary>
    ''' Draws the bar image across the top at x 0 and x 120; the bitmap is loaded from resources on
    ''' each paint and disposed afterwards.
    ''' </summary>
    Private Sub FrmSettings_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        Dim g As System.Drawing.Graphics = e.Graphics
        Dim bmpBar As New Bitmap(asm.GetManifestResourceStream("SmartTools.bar.gif"))
        g.DrawImage(bmpBar, 0, 0)
        g.DrawImage(bmpBar, 120, 0)
        bmpBar.Dispose()
    End Sub
End Class
End Namespace
