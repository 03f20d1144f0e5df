''' <summary>
''' Drives the tool's tray icons and menu items end to end and checks what they produce: message-box
''' texts, forms opened, window state, and the lines the native library writes to stderr. Each test
''' starts with NewDevice and StartTool inside an Answering block, so any message box shown while
''' starting is answered and cannot block. Each ends with ExitTool or StopTimer so the main form's
''' timer does not outlive the test. Native calls are seen only through NativeStderr, so an empty
''' string there means no native call was made.
''' </summary>
Public Class CommandTests
    ''' <summary>
    ''' The button is looked up by field name, so the name must match a field or WithEvents property
    ''' of the dialog form.
    ''' </summary>
    Private Shared Function Answer(ByVal button As String) As Action(Of Form)
        Return Sub(f As Form) DirectCast(GetField(f, button), Button).PerformClick()
    End Function

    <Fact>
    Public Sub SoftResetAsksAndOnlyYesResetsTheDevice()
        NewDevice()
        Dim main As SmartTools.FrmMain = Nothing
        Using Answering(DialogResult.OK)
            main = StartTool()
        End Using
        Dim dialogs As New List(Of String)
        Dim bounds = main.Bounds
        ' The reset question is a modal form rather than a message box, so `other` records its
        ' label and button texts and answers Cancel.
        Using Answering(DialogResult.OK, Sub(f As Form)
                                              dialogs.Add(CStr(GetField(f, "LblMessage").Text) & "|" & CStr(GetField(f, "BtnOK").Text) & "|" & CStr(GetField(f, "BtnCancel").Text))
                                              Answer("BtnCancel")(f)
                                          End Sub)
            ' Cancel must reach no native call at all, hence the empty stderr.
            Assert.Equal("", NativeStderr(Sub() ClickTray(main, "trayResetIcon")))
        End Using
        Assert.Equal({"This will perform a soft reset. Make sure to save your work before.|Yes|No"}, dialogs)
        ' Pump lets pending messages run before checking that the main form kept its bounds after
        ' the dialog closed.
        Pump()
        Assert.Equal(bounds, main.Bounds)
        ' Answering OK to the same question must produce exactly one KernelIoControl line.
        Using Answering(DialogResult.OK, Answer("BtnOK"))
            Assert.Equal("coredll: KernelIoControl 0x0101003C" & vbLf, NativeStderr(Sub() ClickTray(main, "trayResetIcon")))
        End Using
        ExitTool(main)
    End Sub

    <Fact>
    Public Sub PowerOffPressesAndReleasesThePowerKey()
        NewDevice()
        Using Answering(DialogResult.OK)
            Dim main = StartTool()
            ' Two lines for the same key code are expected in this order, flag 0 first and then
            ' flag 2.
            Assert.Equal("coredll: keybd_event 223 0" & vbLf & "coredll: keybd_event 223 2" & vbLf, NativeStderr(Sub() ClickTray(main, "trayOffIcon")))
            ExitTool(main)
        End Using
    End Sub

    <Fact>
    Public Sub HelpFromTheMenuAndTheQuestionButtonStartsTheHelpViewer()
        NewDevice()
        Using Answering(DialogResult.OK)
            Dim main = StartTool()
            Dim line = "coredll: CreateProcess peghelp.exe \Windows\smt.htm#Main_Contents" & vbLf
            Assert.Equal(line, NativeStderr(Sub() DirectCast(GetField(main, "ItmHelp"), MenuItem).PerformClick()))
            ' The question button acts on mouse-up, so OnMouseUp is invoked directly, and both
            ' paths must give the identical line.
            Assert.Equal(line, NativeStderr(Sub() CallPrivate(GetField(main, "BtnQuestion"), "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0))))
            ExitTool(main)
        End Using
    End Sub

    <Fact>
    Public Sub ToolsMenuOpensProcessesSettingsAndAboutAndTheProcessIconOpensTheProcessManager()
        NewDevice()
        Dim opened As New List(Of String)
        ' Each modal form's title is recorded and the form is closed at once, so `opened` lists
        ' titles in opening order.
        Using Answering(DialogResult.OK, ClosingInto(opened))
            Dim main = StartTool()
            DirectCast(GetField(main, "ItmSettings"), MenuItem).PerformClick()
            DirectCast(GetField(main, "ItmAbout"), MenuItem).PerformClick()
            Assert.Equal({"Settings", "About"}, opened)
            ' The process window is not modal, so it never enters `opened` and is checked through
            ' the shared FrProc instead.
            DirectCast(GetField(main, "ItmUsage"), MenuItem).PerformClick()
            Assert.True(SmartTools.General.FrProc.Visible)
            SmartTools.General.FrProc.Hide()
            ' After Hide, the tray icon must make the same FrProc visible again.
            ClickTray(main, "trayProcIcon")
            Assert.True(SmartTools.General.FrProc.Visible)
            ExitTool(main)
        End Using
    End Sub

    <Fact>
    Public Sub OnlyFileExitAnsweredYesClosesAndRemovesTheTrayIcons()
        NewDevice()
        Dim main As SmartTools.FrmMain
        ' Every message box here is answered No, so neither Close nor File/Exit may end the tool.
        Using Answering(DialogResult.No)
            main = StartTool()
            main.Close()
            Assert.Equal("Use 'File/Exit' to close the program.", Messages.Last())
            DirectCast(GetField(main, "ItmExit"), MenuItem).PerformClick()
            Assert.StartsWith("Are you sure you want to stop Smart Tools?", Messages.Last())
        End Using
        Assert.True(main.Visible)
        Assert.True(Tray(main, "trayIcon").Visible)
        Using Answering(DialogResult.Yes)
            DirectCast(GetField(main, "ItmExit"), MenuItem).PerformClick()
        End Using
        StopTimer(main)
        Assert.False(main.Visible)
        Assert.False(Tray(main, "trayIcon").Visible)
        Assert.False(Tray(main, "trayOffIcon").Visible)
    End Sub
End Class
