' Lists either the visible top-level application windows or the running processes, depending on
' which radio button is checked. It lets the user close or kill the selected entry, or bring its
' window to the front. PrManager_Load rebuilds the list whenever the form is activated or the mode
' changes. It stores a window handle or a process handle as text in a hidden second column.
' BtnStop_Click and BtnSwitch_Click read that text back, so they depend on the format
' PrManager_Load writes.
Imports OpenNETCF.Win32
Imports HIconToIcon
Imports System.Text
Imports OpenNETCF
Imports Microsoft.Win32

Namespace SmartTools


Public Class FrmProcess
    Inherits System.Windows.Forms.Form

    Public Sub New()

        MyBase.New()

        'Cet appel est requis par le Concepteur Windows Form.
        InitializeComponent()
        ' VB runs field initializers right after MyBase.New, so asm is already set when this
        ' builds the buttons.
        InitializeCustomControls()

    End Sub

    ''' <summary>
    ''' Both buttons sit at y 275 with height 20, in the strip FrmProcess_Paint draws: BtnStop spans
    ''' x 40–89 and BtnSwitch spans x 150–199.
    ''' </summary>
    Private Sub InitializeCustomControls()
        Me.BtnStop = New AdvancedButton()
        BtnStop.Icon = New Bitmap(asm.GetManifestResourceStream("SmartTools.stop.gif"))
        BtnStop.IconOn = New Bitmap(asm.GetManifestResourceStream("SmartTools.stopon.gif"))
        BtnStop.Bounds = New Rectangle(40, 275, 50, 20)
        BtnStop.Parent = Me
        Me.BtnSwitch = New AdvancedButton()
        BtnSwitch.Icon = New Bitmap(asm.GetManifestResourceStream("SmartTools.switch.gif"))
        BtnSwitch.IconOn = New Bitmap(asm.GetManifestResourceStream("SmartTools.switchon.gif"))
        BtnSwitch.Bounds = New Rectangle(150, 275, 50, 20)
        BtnSwitch.Parent = Me
    End Sub

    Dim vw As HIconToIcon.IconView
    Dim vwL As HIconToIcon.IconView

    ''' <summary>
    ''' Rebuilds columns, rows and icons from scratch; the Do…Exit Do body runs exactly once. In
    ''' application mode u counts added rows and serves as each row's ImageIndex, which keeps every
    ''' row aligned with the icon added to IML just before it.
    ''' </summary>
    Private Sub PrManager_Load()
        Do
        Me.LvProc.Items.Clear()
        Me.LvProc.Columns.Clear()
        Me.IML.Images.Clear()
        Dim u As Integer = 0
        If rApp.Checked = True Then

            ' The zero-width second column is hidden and carries the window handle text that the
            ' buttons parse back with CInt.
            Me.LvProc.Columns.Add("Application", Me.LvProc.Width - 16, HorizontalAlignment.Left)
            Me.LvProc.Columns.Add("ProcID", 0, HorizontalAlignment.Left)

            Dim hWnd As IntPtr = Win32Window.GetWindow(GetDesktopWindow(), Win32Window.GetWindowParam.GW_HWNDFIRST)

            ' hWnd is advanced before it is examined, so each pass handles the window after the
            ' previous one; the pass that reaches the GW_HWNDLAST window still processes it, and
            ' then the loop ends.
            Do Until hWnd.ToInt32 = Win32Window.GetWindow(GetDesktopWindow(), Win32Window.GetWindowParam.GW_HWNDLAST).ToInt32

                Try
                    ' Get the next window (in order) in the list
                    hWnd = Win32Window.GetWindow(hWnd, Win32Window.GetWindowParam.GW_HWNDNEXT)

                    ' Make sure it's not an owned window, we only want top-level stuff
                    If Win32Window.GetWindow(hWnd, Win32Window.GetWindowParam.GW_OWNER).ToInt32 = 0 Then
                        ' Make sure it's visible - invisible windows are hidden away and we don't care about those
                        If IsWindowVisible(hWnd) Then
                            ' OK, get the caption of the window
                            Dim wCaption As String = GetWindowText(hWnd)
                            If wCaption <> "" And wCaption <> "Desktop" Then
                                Dim Proc As Integer
                                ' Proc receives the owning process id, which is then passed to
                                ' GetModuleFileName as the module handle to get the executable
                                ' path.
                                GetWindowThreadProcessId(hWnd, Proc)
                                Dim ProcessName As String = GetCurrentProcessName(New IntPtr(Proc))
                                ' With the leading *, any path ending in these names matches, so
                                ' the shell and this program itself are kept off the list.
                                If Not ProcessName Like "*shell32.exe" And Not ProcessName Like "*SmartTools.exe" Then
                                    Dim ico As New HIconToIcon.NativeIcontoIcon(ProcessName)
                                    Dim iconSmall As Icon = ico.NetIconSmall

                                    IML.Images.Add(iconSmall)
                                    Dim itm As New ListViewItem(wCaption)
                                    Dim sitm As New ListViewItem.ListViewSubItem()
                                    sitm.Text = hWnd.ToString
                                    itm.SubItems.Add(sitm)
                                    itm.ImageIndex = u
                                    LvProc.Items.Add(itm)
                                    u += 1
                                End If
                            End If
                        End If
                    End If
                Catch ex As WinAPIException

                End Try
            Loop
            Else
                ' In process mode each row holds the process handle text; no icons are added, so
                ' no ImageIndex is set.
                Dim procs() As ToolHelp.Process = ToolHelp.Process.GetProcesses
                Me.LvProc.Columns.Add("Process", Me.LvProc.Width - 16, HorizontalAlignment.Left)
                Me.LvProc.Columns.Add("ID", 0, HorizontalAlignment.Right)
                For Each proc As ToolHelp.Process In procs
                    Dim itm As New ListViewItem(proc.ProcessName)
                    Dim sitm As New ListViewItem.ListViewSubItem()
                    sitm.Text = proc.Handle.ToString
                    itm.SubItems.Add(sitm)
                    LvProc.Items.Add(itm)
                    u += 1
                Next
            End If
            ' With 12 or fewer rows, the first column widens from Width - 16 to Width - 2; for
            ' example, on a 240-pixel list it goes from 224 to 238.
            If u <= 12 Then
                Me.LvProc.Columns(0).Width = Me.LvProc.Width - 2
            End If
            ' On an empty list nothing gets focused, so the buttons' FocusedItem checks skip their
            ' work.
            If u > 0 Then
                LvProc.Items(0).Selected = True
                LvProc.Items(0).Focused = True
                LvProc.Focus()
            End If
            Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' The call has three arguments, so it resolves to the coredll declaration. Captions are read
    ''' into a 256-character buffer, so longer ones come back shortened.
    ''' </summary>
    Private Function GetWindowText(ByVal hWnd As IntPtr) As String
        Dim sb As New StringBuilder(256)
        GetWindowText(hWnd, sb, sb.Capacity)
        GetWindowText = sb.ToString
    End Function

    Dim asm As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()


    ''' <summary>
    ''' Draws the bar image at x 0 and x 120, plus white lines at x 39, 90, 149 and 200 that flank
    ''' BtnStop (40–89) and BtnSwitch (150–199). The bitmap is reloaded from resources on every
    ''' paint and disposed afterwards.
    ''' </summary>
    Private Sub FrmProcess_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        Dim g As System.Drawing.Graphics = e.Graphics
        Dim bmpBar As New Bitmap(asm.GetManifestResourceStream("SmartTools.bar.gif"))
        g.DrawImage(bmpBar, 0, 275)
        g.DrawImage(bmpBar, 120, 275)
        g.DrawLine(New Pen(Color.White), 39, 275, 39, 295)
        g.DrawLine(New Pen(Color.White), 90, 275, 90, 295)
        g.DrawLine(New Pen(Color.White), 149, 275, 149, 295)
        g.DrawLine(New Pen(Color.White), 200, 275, 200, 295)
        bmpBar.Dispose()
    End Sub

    ''' <summary>
    ''' BtnSwitch is hidden in process mode because the hidden column then holds a process handle,
    ''' not a window handle for SetForegroundWindow.
    ''' </summary>
    Private Sub rPr_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rPr.CheckedChanged
        If rPr.Checked = True Then
            BtnSwitch.Visible = False
        Else
            BtnSwitch.Visible = True
        End If
        Call PrManager_Load()
    End Sub

    Private Sub FrmProcess_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Call PrManager_Load()
    End Sub


    Private Sub BtnStop_Click() Handles BtnStop.Click
        If rPr.Checked Then
            If LvProc.FocusedItem IsNot Nothing Then
                Dim hwndp As String = LvProc.FocusedItem.SubItems(1).Text
                Dim pcaption As String = "WARNING: Terminating a process can cause undesired results including loss of data and system instability. The process will not be given the chance to save its state or data before it is terminated. Are you sure you want to terminate the process?"
                If MessageBox.Show(pcaption, "SMT", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
                    Dim procs() As ToolHelp.Process = ToolHelp.Process.GetProcesses
                    Dim proc As ToolHelp.Process
                    For Each proc In procs
                        ' Matching uses the same Handle.ToString text that PrManager_Load stored.
                        ' If the process has already exited, nothing matches, nothing is killed,
                        ' and the list is simply reloaded.
                        If proc.Handle.ToString = hwndp Then
                            proc.Kill()
                            Exit For
                        End If
                    Next
                    PrManager_Load()
                End If
            End If
        Else
            If LvProc.FocusedItem IsNot Nothing Then
                ' In application mode the hidden column text is parsed back into a window handle,
                ' and message &H10 is sent to it.
                Dim hWnd As New IntPtr(CInt(LvProc.FocusedItem.SubItems(1).Text))
                SendMessage(hWnd, &H10, 0, 0)

                Dim w As Integer = 0
                Cursor.Current = Cursors.WaitCursor
                ' Spins with the wait cursor until one second has passed, blocking the UI thread,
                ' so the reload happens about a second after the message; w is only incremented.
                Dim sleepTill As Date = Now.AddMilliseconds(1000)
                Do Until sleepTill < Now
                    w = w + 10
                Loop
                PrManager_Load()
                Cursor.Current = Cursors.Default
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only reachable in application mode, where the button is visible and the focused row's hidden
    ''' column holds a window handle.
    ''' </summary>
    Private Sub BtnSwitch_Click() Handles BtnSwitch.Click
        If LvProc.FocusedItem IsNot Nothing Then
            Dim hWnd As New IntPtr(CInt(LvProc.FocusedItem.SubItems(1).Text))
            Win32Window.SetForegroundWindow(hWnd)
        End If
    End Sub


    Private Declare Function GetWindowText Lib "coredll" (ByVal hWnd As IntPtr, ByVal sb As StringBuilder, ByVal maxCount As Integer) As Integer
    Private Declare Function GetWindowThreadProcessId Lib "coredll" (ByVal hWnd As IntPtr, ByRef lpdwProcessId As Integer) As IntPtr
    Private Declare Function GetDesktopWindow Lib "coredll" () As IntPtr
    Private Declare Function EnumWindows Lib "coredll" (ByVal lpEnumFunc As IntPtr, ByVal lParam As Int32) As Boolean
    Private Declare Function GetModuleFileName Lib "coredll" (ByVal hModule As IntPtr, ByVal lpFilename As StringBuilder, ByVal nSize As Integer) As Integer
    Private Declare Function SendMessage Lib "Coredll" (ByVal hWnd As IntPtr, ByVal mSg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As IntPtr
    Private Declare Function IsWindowVisible Lib "coredll" (ByVal hWnd As IntPtr) As Boolean

    ''' <summary>
    ''' PrManager_Load matches the end of this path against the excluded names and passes it to
    ''' NativeIcontoIcon for the row icon.
    ''' </summary>
    Public Function GetCurrentProcessName(ByVal wHandle As IntPtr) As String
        Dim sb As New StringBuilder(256)
        GetModuleFileName(wHandle, sb, sb.Capacity)
        GetCurrentProcessName = sb.ToString
    End Function

    Private Sub FrmProcess_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        FrProc = Nothing
    End Sub

End Class
End Namespace
