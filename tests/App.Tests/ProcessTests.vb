''' <summary>
''' Drives the process manager form against real programs: the tool started under mono and xclock
''' for the applications view, and a sleep process for the processes view. Rows, Pick and Press read
''' the LvProc list, select and focus one row, and press a button through its private OnMouseUp, so
''' BtnSwitch and BtnStop act on the focused item. Each test kills what it started in Finally,
''' whether or not its asserts pass.
''' </summary>
Public Class ProcessTests
    Private Shared Function Rows(ByVal manager As SmartTools.FrmProcess) As List(Of String)
        Return DirectCast(GetField(manager, "LvProc"), ListView).Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToList()
    End Function

    Private Shared Sub Pick(ByVal manager As SmartTools.FrmProcess, ByVal text As String)
        Dim item = DirectCast(GetField(manager, "LvProc"), ListView).Items.Cast(Of ListViewItem).First(Function(i) i.Text = text)
        item.Selected = True
        item.Focused = True
    End Sub

    Private Shared Sub Press(ByVal manager As SmartTools.FrmProcess, ByVal button As String)
        CallPrivate(GetField(manager, button), "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0))
    End Sub

    <Fact>
    Public Sub ApplicationsListsOtherProgramsWindowsWithIconsButNotTheToolAndSwitchAndStopActOnThem()
        NewDevice()
        Dim tool = Process.Start(New ProcessStartInfo("mono", "SmartTools.exe") With {.UseShellExecute = False})
        Dim clock = Process.Start("xclock")
        ' Three seconds give both programs time to open their windows before the list is filled.
        Threading.Thread.Sleep(3000)
        Try
            Using manager As New SmartTools.FrmProcess
                manager.Show()
                ' OnActivated is called directly to fill the list; the tool's own window, titled
                ' Battery & Memory, must be left out, and there must be one image per row.
                CallPrivate(manager, "OnActivated", EventArgs.Empty)
                Dim listed = Rows(manager)
                Assert.Contains("xclock", listed)
                Assert.DoesNotContain("Battery & Memory", listed)
                Assert.Equal(listed.Count, DirectCast(GetField(manager, "IML"), ImageList).Images.Count)

                Pick(manager, "xclock")
                ' In the applications view the second column holds the window handle as decimal
                ' text.
                Dim hWnd = CInt(DirectCast(GetField(manager, "LvProc"), ListView).FocusedItem.SubItems(1).Text)
                Press(manager, "BtnSwitch")
                Dim desktop = DirectCast(CallPrivate(manager, "GetDesktopWindow"), IntPtr)
                ' Switching must put that window first in the desktop's child order, which is what
                ' GW_HWNDFIRST returns.
                Assert.Equal(hWnd, OpenNETCF.Win32.Win32Window.GetWindow(desktop, OpenNETCF.Win32.Win32Window.GetWindowParam.GW_HWNDFIRST).ToInt32())

                Press(manager, "BtnStop")
                Assert.True(clock.WaitForExit(3000))
                Assert.DoesNotContain("xclock", Rows(manager))
            End Using
        Finally
            tool.Kill()
            If Not clock.HasExited Then clock.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub ProcessesListsThisMachinesProcessesAndStopKillsOneAfterTheWarning()
        NewDevice()
        Dim sleeper = Process.Start("sleep", "600")
        Try
            Using Answering(DialogResult.Yes)
                Using manager As New SmartTools.FrmProcess
                    manager.Show()
                    DirectCast(GetField(manager, "rPr"), RadioButton).Checked = True
                    Assert.Contains("sleep", Rows(manager))

                    Dim list = DirectCast(GetField(manager, "LvProc"), ListView)
                    ' In the processes view the second column holds the process id instead, which
                    ' picks out this exact sleep among any others.
                    Dim row = list.Items.Cast(Of ListViewItem).First(Function(i) i.SubItems(1).Text = sleeper.Id.ToString())
                    row.Selected = True
                    row.Focused = True
                    Press(manager, "BtnStop")
                    ' Stop warns before killing, and the Yes answer lets the kill go ahead.
                    Assert.StartsWith("WARNING: Terminating a process", Messages.Single())
                    Assert.True(sleeper.WaitForExit(3000))
                End Using
            End Using
        Finally
            If Not sleeper.HasExited Then sleeper.Kill()
        End Try
    End Sub
End Class
