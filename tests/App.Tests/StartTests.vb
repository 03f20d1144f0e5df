Imports SmartTools.Registry

Public Class StartTests
    <Fact>
    Public Sub FirstStartAddsBatteryProcessAndPowerOffIconsAndATrayClickShowsTheWindow()
        NewDevice()
        Using Answering(DialogResult.OK)
            Dim main = StartTool()
            ' On a fresh device only the battery, process and power-off tray icons show; memory,
            ' storage and reset stay hidden until settings turn them on.
            Assert.True(Tray(main, "trayIcon").Visible)
            Assert.True(Tray(main, "trayProcIcon").Visible)
            Assert.True(Tray(main, "trayOffIcon").Visible)
            Assert.False(Tray(main, "trayMemIcon").Visible)
            Assert.False(Tray(main, "trayStIcon").Visible)
            Assert.False(Tray(main, "trayResetIcon").Visible)

            main.Hide()
            ' Clicking the battery tray icon must bring the hidden window back.
            ClickTray(main, "trayIcon")
            Pump()
            Assert.True(main.Visible)
            Assert.Equal("Battery & Memory", main.Text)
            ExitTool(main)
        End Using
    End Sub

    <Fact>
    Public Sub RegistryStringsReadBackAsStoredAndMissingValuesAsNothing()
        NewDevice()
        RegistryModule.CreateNewKey(RegistryModule.HKEY_LOCAL_MACHINE, "Software\Test")
        RegistryModule.SetKeyValue(RegistryModule.HKEY_LOCAL_MACHINE, "Software\Test", "Flag", "True", RegistryModule.REG_SZ)

        Assert.Equal("True", RegistryModule.QueryValue(RegistryModule.HKEY_LOCAL_MACHINE, "Software\Test", "Flag"))
        ' An absent value under an existing key and a value under an absent key both read back as
        ' Nothing, not as an empty string.
        Assert.Null(RegistryModule.QueryValue(RegistryModule.HKEY_LOCAL_MACHINE, "Software\Test", "Other"))
        Assert.Null(RegistryModule.QueryValue(RegistryModule.HKEY_LOCAL_MACHINE, "Software\Missing", "Flag"))
    End Sub
End Class
