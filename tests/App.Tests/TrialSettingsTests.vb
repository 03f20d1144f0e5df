Imports SmartTools.Registry

Public Class TrialSettingsTests
    Private Shared Sub InstallDate(ByVal day As Date)
        ' Uses the same key, value name and 10-day length that Prover is given in TrialStates, so
        ' a test can backdate the install before the tool starts.
        Dim inserter As New Zapischik.iDateInserter("SOFTWARE\lns\power", "settings", day, "ControlPanel\azdf", "WM", 10)
        Using Answering(DialogResult.OK)
            inserter.Insert_iDate()
        End Using
        ' Messages raised while writing are dropped, so each test's Messages holds only its own.
        Messages.Clear()
    End Sub

    ''' <summary>A user's tap on a check box (setting Checked raises no CheckStateChanged under Mono).</summary>
    Private Shared Sub Tap(ByVal box As Object)
        CallPrivate(box, "OnClick", EventArgs.Empty)
    End Sub

    <Fact>
    Public Sub FirstShowRecordsTheDateAndTellsOfTheTrialAndAboutShowsTheDaysLeft()
        NewDevice()
        Dim about As String = Nothing
        Using Answering(DialogResult.OK, Sub(f As Form)
                                              ' LblRegInfo is read inside the dialog callback,
                                              ' before the About form closes.
                                              about = CStr(GetField(f, "LblRegInfo").Text)
                                              f.Close()
                                          End Sub)
            Dim main = StartTool()
            ' On first start the trial notice is the first message, and the date is stored as
            ' MM/dd/yy in the invariant culture.
            Assert.Equal("This is a shareware program with a trial period of 10 days.", Messages.First())
            Assert.Equal(Today.ToString("MM/dd/yy", Globalization.CultureInfo.InvariantCulture), RegistryModule.QueryValue(RegistryModule.HKEY_LOCAL_MACHINE, "SOFTWARE\lns\power", "settings"))
            DirectCast(GetField(main, "ItmAbout"), MenuItem).PerformClick()
            ' Started on its install day, the trial still has all 10 days left.
            Assert.Equal("10 days left in the trial period", about)
            Assert.True(main.Visible)
            ExitTool(main)
        End Using
    End Sub

    <Fact>
    Public Sub ExpiredTrialTellsShowsAboutAndCloses()
        NewDevice()
        ' Eleven days back is past the 10-day trial, so startup shows only the expiry message,
        ' opens About and leaves the main window hidden.
        InstallDate(Today.AddDays(-11))
        Dim forms As New List(Of String)
        Using Answering(DialogResult.OK, ClosingInto(forms))
            Dim main = StartTool()
            Assert.Equal({"The trial period has expired. Please register."}, Messages)
            Assert.Equal({"About"}, forms)
            Assert.False(main.Visible)
            ExitTool(main)
        End Using
    End Sub

    <Theory>
    <InlineData(-3, "", 2)>
    <InlineData(-9, "", 2)>
    <InlineData(-10, "", 3)>
    <InlineData(-3, "tampered", 3)>
    <InlineData(-3, "registered", 1)>
    Public Sub TrialStates(ByVal installedDaysAgo As Integer, ByVal change As String, ByVal expected As Integer)
        NewDevice()
        ' Cases: 3 and 9 days in give 2; 10 days in already gives 3, so the tenth day is not
        ' counted; changing the WM value gives 3 even at 3 days; a klm value under the Set key
        ' gives 1 whatever the date.
        InstallDate(Today.AddDays(installedDaysAgo))
        If change = "tampered" Then RegistryModule.SetKeyValue(RegistryModule.HKEY_LOCAL_MACHINE, "ControlPanel\azdf", "WM", "12345", RegistryModule.REG_SZ)
        If change = "registered" Then
            RegistryModule.CreateNewKey(RegistryModule.HKEY_LOCAL_MACHINE, "SOFTWARE\wUtils\Set")
            RegistryModule.SetKeyValue(RegistryModule.HKEY_LOCAL_MACHINE, "SOFTWARE\wUtils\Set", "klm", "x", RegistryModule.REG_SZ)
        End If
        Dim check As New Prover("SOFTWARE\wUtils\Set", "klm", "SOFTWARE\lns\power", "settings", 10, "ControlPanel\azdf", "WM")
        Assert.Equal(expected, check.TsiCupleno)
    End Sub

    <Fact>
    Public Sub AWrongRegistrationCodeIsNotAccepted()
        NewDevice()
        Using Answering(DialogResult.OK)
            Dim about As New SmartTools.FrmAbout
            about.Show()
            DirectCast(GetField(about, "FldPass"), TextBox).Text = "wrong"
            ' A rejected code leaves PermitWork off and writes no klm value, which is checked
            ' after the form is disposed.
            DirectCast(GetField(about, "BtnSavePass"), Button).PerformClick()
            Assert.Equal({"Sorry, your registration code has not been accepted."}, Messages)
            Assert.False(SmartTools.General.PermitWork)
            about.Dispose()
        End Using
        Assert.Null(RegistryModule.QueryValue(RegistryModule.HKEY_LOCAL_MACHINE, "SOFTWARE\wUtils\Set", "klm"))
    End Sub

    <Fact>
    Public Sub SettingsAreStoredAndTheTrayFollowsThemWhenTheDialogCloses()
        NewDevice()
        Using Answering(DialogResult.OK, Sub(f As Form)
                                              ' Each tap flips a box from its start state
                                              ' (power-off on, reset and memory off), and the tray
                                              ' is checked only after the dialog closes.
                                              Tap(GetField(f, "CheckOffIcon"))
                                              Tap(GetField(f, "CheckResetIcon"))
                                              Tap(GetField(f, "CheckMemoryIcon"))
                                              f.Close()
                                          End Sub)
            Dim main = StartTool()
            DirectCast(GetField(main, "ItmSettings"), MenuItem).PerformClick()
            Assert.False(Tray(main, "trayOffIcon").Visible)
            Assert.True(Tray(main, "trayResetIcon").Visible)
            Assert.True(Tray(main, "trayMemIcon").Visible)
            Assert.False(Tray(main, "trayStIcon").Visible)
            ExitTool(main)
        End Using
        ' A fresh ClsSettings reads the stored values back, so the choices outlast the tool.
        Dim restarted As New SmartTools.ClsSettings
        Assert.False(restarted.ShowOffIcon)
        Assert.True(restarted.ShowResetIcon)
        Assert.True(restarted.ShowMemoryIcon)
        Assert.False(restarted.ShowStorageIcon)
    End Sub

    <Fact>
    Public Sub AWholeNumberValueIsStoredAndReadBack()
        NewDevice()
        ' A REG_DWORD is passed as the string 42 and QueryValue returns it as the string 42.
        RegistryModule.SetKeyValue(RegistryModule.HKEY_LOCAL_MACHINE, "Software\EVRAFEN\SMT\Settings", "Count", "42", RegistryModule.REG_DWORD)
        Assert.Equal("42", RegistryModule.QueryValue(RegistryModule.HKEY_LOCAL_MACHINE, "Software\EVRAFEN\SMT\Settings", "Count"))
    End Sub

    <Fact>
    Public Sub RunAtStartupCopiesTheShortcutAndUncheckingDeletesIt()
        NewDevice()
        IO.Directory.CreateDirectory("/Windows/StartUp")
        ' The startup copy is deleted first so the box starts unchecked; the first tap copies the
        ' shortcut from /Windows and the second removes the copy.
        If Not IO.File.Exists("/Windows/SmartTools.lnk") Then IO.File.WriteAllText("/Windows/SmartTools.lnk", "shortcut")
        IO.File.Delete("/Windows/StartUp/SmartTools.lnk")
        Using settings As New SmartTools.FrmSettings
            settings.Show()
            Dim box = DirectCast(GetField(settings, "CheckStartup"), CheckBox)
            Tap(box)
            Assert.True(IO.File.Exists("/Windows/StartUp/SmartTools.lnk"))
            Tap(box)
            Assert.False(IO.File.Exists("/Windows/StartUp/SmartTools.lnk"))
        End Using
    End Sub
End Class
