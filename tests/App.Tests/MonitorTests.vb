Imports SmartTools.DeviceInfo

Public Class MonitorTests
    ''' <summary>
    ''' Reads the Text of a private field of the form cast to Control, so the name must match the
    ''' form's field name exactly.
    ''' </summary>
    Private Shared Function Label(ByVal main As SmartTools.FrmMain, ByVal name As String) As String
        Return DirectCast(GetField(main, name), Control).Text
    End Function

    Private Shared Sub Press(ByVal main As SmartTools.FrmMain, ByVal button As String)
        ' Fires the control's private OnMouseUp with a left-button release at (1,1) rather than
        ' Click, which is how these tests press the form's buttons.
        CallPrivate(GetField(main, button), "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0))
    End Sub

    Private Shared Sub Tick(ByVal main As SmartTools.FrmMain)
        ' Calls OnTick on the form's MT field directly, so labels and icons are recomputed from
        ' the current device state at once instead of after a wait.
        CallPrivate(GetField(main, "MT"), "OnTick", EventArgs.Empty)
    End Sub

    <Fact>
    Public Sub WindowShowsBatteriesStorageMemoryAndCardAndTheTrayIconsFollowTheLevels()
        NewDevice()
        Using Answering(DialogResult.OK)
            Dim main = StartTool()
            ' The first tick reads DefaultState: 80% main and 30% backup battery, and 30 MB
            ' storage and 16 MB memory free, each 25% of its total.
            Tick(main)
            Assert.Equal("80%", Label(main, "LblMainPerc"))
            Assert.Equal("30%", Label(main, "LblBackupPerc"))
            Assert.Equal(Color.Green, main.BatteryBar.GradesColor)
            Assert.Equal(Color.Gold, main.BackupBatteryBar.GradesColor)
            Assert.Equal("25% free", Label(main, "LblStorPerc"))
            Assert.Equal("25% free", Label(main, "LblMemPerc"))
            Assert.Equal("25% free", Label(main, "LblCFPerc"))
            Assert.Equal("Storage Card", Label(main, "LblCF"))
            Assert.Equal("#104", Tray(main, "trayIcon").Text)
            Assert.Equal("#102", Tray(main, "trayMemIcon").Text)
            Assert.Equal("#110", Tray(main, "trayStIcon").Text)

            ' Dropping the main battery to 15% and setting ACLine=0 moves the bar into the lowest
            ' colour band; 15 lies between the 20 and 10 rows of the threshold theory, which give
            ' #107 and #108.
            SetState(DefaultState.Replace("MainBattery=80", "MainBattery=15").Replace("ACLine=1", "ACLine=0"))
            Tick(main)
            Assert.Equal("15%", Label(main, "LblMainPerc"))
            Assert.Equal(Color.Firebrick, main.BatteryBar.GradesColor)
            Assert.Equal("#107", Tray(main, "trayIcon").Text)
            ExitTool(main)
        End Using
    End Sub

    <Fact>
    Public Sub MegabytesAndPercentButtonsSwitchTheLabels()
        NewDevice()
        Using Answering(DialogResult.OK)
            Dim main = StartTool()
            ' BtnMB switches all three labels to free megabytes formatted by FormatNumber to two
            ' decimals, which with DefaultState are 30, 16 and 64.
            Press(main, "BtnMB")
            Assert.Equal(FormatNumber(30, 2) & " MB", Label(main, "LblStorPerc"))
            Assert.Equal(FormatNumber(16, 2) & " MB", Label(main, "LblMemPerc"))
            Assert.Equal(FormatNumber(64, 2) & " MB", Label(main, "LblCFPerc"))
            Press(main, "BtnPercent")
            Assert.Equal("25% free", Label(main, "LblStorPerc"))
            ExitTool(main)
        End Using
    End Sub

    <Fact>
    Public Sub CardMenuListsTheCardsAndAPickShowsThatCardOrNoCardsWithoutOne()
        NewDevice()
        Using Answering(DialogResult.OK)
            Dim main = StartTool()
            Dim cards = DirectCast(GetField(main, "MnuCards"), ContextMenu)
            ' The card menu lists the state's Card= lines in order.
            Assert.Equal({"Storage Card", "SD Card"}, cards.MenuItems.Cast(Of MenuItem).Select(Function(m) m.Text))
            Dim picked = cards.MenuItems(1)
            Tick(main)
            ' A tick with unchanged cards keeps the same MenuItem objects, so a reference taken
            ' before the tick still clicks a live item.
            Assert.Same(picked, cards.MenuItems(1))
            picked.PerformClick()
            Assert.Equal("SD Card", Label(main, "LblCF"))
            Assert.Equal("50% free", Label(main, "LblCFPerc"))
            Assert.Equal({False, True}, cards.MenuItems.Cast(Of MenuItem).Select(Function(m) m.Checked))

            ' Appending another Card= line, with vbLf as the line break, adds a third menu item on
            ' the next tick.
            SetState(DefaultState & "Card=CF Card;128;32" & vbLf)
            Tick(main)
            Assert.Equal({"Storage Card", "SD Card", "CF Card"}, cards.MenuItems.Cast(Of MenuItem).Select(Function(m) m.Text))
            ' Renaming every Card= line to # leaves no card entries, and the label must then read
            ' No cards rather than keep the last card.
            SetState(DefaultState.Replace("Card=", "#"))
            Tick(main)
            Assert.Equal("No cards", Label(main, "LblCF"))
            ExitTool(main)
        End Using
    End Sub

    <Fact>
    Public Sub ATapOnABatteryGaugeOpensThePowerPanelAndOnAMemoryGaugeTheMemoryPanel()
        NewDevice()
        ' Programs start by their literal path (no MONO_IOMAP), so the stand-in panel is made by the shell.
        Dim record = IO.Path.GetTempFileName()
        ' The script appends its arguments as one line to the temp file, so each panel launch the
        ' tool makes can be read back afterwards.
        Process.Start("sh", "-c 'mkdir -p /windows && printf ""#!/bin/sh\necho \""\$*\"" >> " & record & "\n"" > /windows/ctlpnl.exe && chmod +x /windows/ctlpnl.exe'").WaitForExit()
        Using Answering(DialogResult.OK)
            Dim main = StartTool()
            Dim tap = Sub(x As Integer, y As Integer) CallPrivate(main, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
            tap(main.BatteryBar.Left + 1, main.BatteryBar.Top + 1)
            tap(main.MemoryDiagram.Left + 30, main.MemoryDiagram.Top + 30)
            ' The panel runs as its own process, so the pause gives both launches time to append;
            ' the lines are sorted because their order is not fixed.
            Threading.Thread.Sleep(500)
            Assert.Equal({"cplmain.cpl, 3", "cplmain.cpl, 4"}, IO.File.ReadAllLines(record).OrderBy(Function(l) l))
            ExitTool(main)
        End Using
        Process.Start("rm", "/windows/ctlpnl.exe").WaitForExit()
    End Sub

    <Theory>
    <InlineData(50, 0, 50, 0)>
    <InlineData(21, 1, 20, 1)>
    <InlineData(20, 2, 19, 2)>
    <InlineData(0, 2, 0, 2)>
    Public Sub BatteryColourBands(ByVal main As Integer, ByVal mainColour As Integer, ByVal backup As Integer, ByVal backupColour As Integer)
        ' Only the main and backup levels change. The cases put the band edges one apart: main 21
        ' is band 1 and main 20 is band 2, while backup 20 is still band 1 and backup 19 is band
        ' 2.
        NewDevice(DefaultState.Replace("MainBattery=80", "MainBattery=" & main).Replace("BackupBattery=30", "BackupBattery=" & backup))
        Dim battery As New Battery
        Assert.Equal(CType(mainColour, Battery.BatteryColor), battery.MainBatteryLife.ColorValue)
        Assert.Equal(CType(backupColour, Battery.BatteryColor), battery.BackupBatteryLife.ColorValue)
    End Sub

    <Theory>
    <InlineData(71, 50, "#104", "#101", "#109")>
    <InlineData(70, 49, "#105", "#102", "#110")>
    <InlineData(49, 20, "#106", "#103", "#111")>
    <InlineData(20, 0, "#107", "#103", "#111")>
    <InlineData(10, 0, "#108", "#103", "#111")>
    <InlineData(0, 0, "#108", "#103", "#111")>
    Public Sub TrayIconThresholdsAndZeroKeepsTheLastIcon(ByVal battery As Integer, ByVal free As Integer, ByVal batteryIcon As String, ByVal memoryIcon As String, ByVal storageIcon As String)
        NewDevice()
        Using Answering(DialogResult.OK)
            Dim main = StartTool()
            ' This first tick sets battery 10 and 10% free (12 of 120 MB storage, 6.4 of 64 MB
            ' memory), so the lowest icons are already shown; a 0 reading in the case under test
            ' must then keep them.
            SetState(DefaultState.Replace("MainBattery=80", "MainBattery=10").Replace("ObjectStoreFreeMB=30", "ObjectStoreFreeMB=12").Replace("MemoryFreeMB=16", "MemoryFreeMB=6.4"))
            Tick(main)
            ' Free space is scaled by 1.2 and 0.64 so the percent free equals free: for free 49,
            ' 58.8 MB and 31.36 MB both give 49%.
            SetState(DefaultState.Replace("MainBattery=80", "MainBattery=" & battery).Replace("ObjectStoreFreeMB=30", "ObjectStoreFreeMB=" & (free * 1.2)).Replace("MemoryFreeMB=16", "MemoryFreeMB=" & (free * 0.64)))
            Tick(main)
            Assert.Equal(batteryIcon, Tray(main, "trayIcon").Text)
            Assert.Equal(memoryIcon, Tray(main, "trayMemIcon").Text)
            Assert.Equal(storageIcon, Tray(main, "trayStIcon").Text)
            ExitTool(main)
        End Using
    End Sub
End Class
