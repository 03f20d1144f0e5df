' Shows the main and backup battery, internal storage, memory and storage card levels as gauges
' drawn into an off-screen bitmap, and mirrors some of these levels in system tray icons. A
' six-second timer and each Paint call run UpdateDeviceData, whose routines read fresh device
' objects, refresh the gauges into RC, and set labels and tray icon resource ids; the timer then
' copies RC onto the form. The form starts hidden and closes only once AllowClose is set, either
' from File/Exit or when the once-a-day licence check clears PermitWork. Menus, toolbar buttons,
' tray icon clicks and taps on gauges open other forms, control panel applets or help, or ask for
' a soft reset or power off.
Imports SmartTools.DeviceInfo
Imports System.Drawing.Imaging
Imports MHCF.Utils
Imports System.Reflection
Imports SmartTools.EVRAFEN.Controls

Namespace SmartTools
    Public Class FrmMain

#Region " Declarations "

        ''' <summary>
        ''' Native kernel call used only by SoftResetSystem, which passes zero pointers and sizes
        ''' for both buffers; lpBytesReturned is declared by value, so nothing is read back through
        ''' it.
        ''' </summary>
        Public Declare Function KernelIoControl Lib "coredll.dll" (ByVal dwIoControlCode As Integer, _
           ByVal lpInBuf As IntPtr, _
           ByVal nInBufSize As Integer, _
           ByVal lpOutBuf As IntPtr, _
           ByVal nOutBufSize As Integer, _
           ByVal lpBytesReturned As Integer) As Integer

        ''' <summary>
        ''' Key code that PowerOffSystem sends as a synthetic press and release.
        ''' </summary>
        Const VK_OFF = 223
        Public Const KEYEVENTF_KEYDOWN As Integer = &H0
        Public Const KEYEVENTF_KEYUP As Integer = &H2
        ''' <summary>
        ''' Native keyboard event injection; PowerOffSystem calls it once for the press and once
        ''' with KEYEVENTF_KEYUP so the key is not left held down.
        ''' </summary>
        Public Declare Sub keybd_event Lib "coredll.dll" (ByVal bVK As Byte, ByVal bScan As Byte, ByVal dwFlags As Int32, ByVal dwExtraInfo As Int32)

        ''' <summary>
        ''' Receives the handles and ids from the native CreateProcess. Sequential layout keeps the
        ''' four fields in declaration order for marshalling, and because this is a class the native
        ''' call writes into the caller's instance.
        ''' </summary>
        <Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential)> Public Class ProcessInfo
            Public hProcess As IntPtr
            Public hThread As IntPtr
            Public ProcessId As Integer
            Public ThreadId As Integer
        End Class

        ''' <summary>
        ''' Raw ten-argument declaration behind the Shared three-argument CreateProcess wrapper
        ''' below; overload resolution picks it only when every argument is supplied. The startup
        ''' info goes in as a plain byte array.
        ''' </summary>
        Public Declare Function CreateProcess Lib "CoreDll.dll" (ByVal imageName As String, _
                                            ByVal cmdLine As String, _
                                            ByVal lpProcessAttributes As IntPtr, _
                                            ByVal lpThreadAttributes As IntPtr, _
                                            ByVal boolInheritHandles As Integer, _
                                            ByVal dwCreationFlags As Integer, _
                                            ByVal lpEnvironment As IntPtr, _
                                            ByVal lpszCurrentDir As IntPtr, _
                                            ByVal si As Byte(), _
                                            ByVal pi As ProcessInfo) As Integer

        Friend WithEvents LblCF As ComboLabel
        Friend WithEvents MnuCards As System.Windows.Forms.ContextMenu
        Friend WithEvents BtnFile As AdvancedButton
        Friend WithEvents MnuFile As System.Windows.Forms.ContextMenu
        Friend WithEvents ItmExit As System.Windows.Forms.MenuItem
        Friend WithEvents BtnTools As AdvancedButton
        Friend WithEvents MnuTools As System.Windows.Forms.ContextMenu
        Friend WithEvents ItmUsage As System.Windows.Forms.MenuItem
        Friend WithEvents ItmSettings As System.Windows.Forms.MenuItem
        Friend WithEvents ItmHelp As System.Windows.Forms.MenuItem
        Friend WithEvents ItmAbout As System.Windows.Forms.MenuItem
        Friend WithEvents BtnProcess As AdvancedButton
        Friend WithEvents BtnSettings As AdvancedButton
        Friend WithEvents BtnQuestion As AdvancedButton
        Friend WithEvents BtnPercent As AdvancedButton
        Friend WithEvents BtnMB As AdvancedButton

        Private s As Integer
        ''' <summary>
        ''' Source of every embedded bitmap. Resource names are the file names prefixed with
        ''' "SmartTools."; for a name that isn't found, GetManifestResourceStream returns Nothing
        ''' and the Bitmap constructor then throws.
        ''' </summary>
        Dim asm As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        ''' <summary>
        ''' Scratch colour-key attributes shared by every icon-drawing routine. Each draw assigns a
        ''' new instance just before use, so no key carries over from one icon to the next.
        ''' </summary>
        Private imAttr As ImageAttributes
        ''' <summary>
        ''' Close gate: Close_Cancel cancels every close while this is False, and FrmMain_Closing
        ''' removes the tray icons only when it is True.
        ''' </summary>
        Private AllowClose As Boolean
        ''' <summary>
        ''' Each update routine creates a new instance for every read and sets it back to Nothing in
        ''' its Finally block, so outside an update these fields hold Nothing.
        ''' </summary>
        Friend BatteryInfo As Battery
        Friend StorageInfo As Storage
        Friend MemoryInfo As Memory
        Friend BatteryBar As vProgressBar
        Friend BackupBatteryBar As vProgressBar
        Friend StorageDiagram As RoundDiagram
        Friend StorageCardDiagram As RoundDiagram
        Friend MemoryDiagram As RoundDiagram
        Private ACLine As ACLineStatus = ACLineStatus.Unplugged
        Private LastCheck As DateTime
        Private LastRegularCheck As DateTime
        ''' <summary>
        ''' Off-screen canvas for the gauges, legends and icons, which Paint and the timer copy to
        ''' the form. VB runs field initializers after MyBase.New and before InitializeComponent, so
        ''' this bitmap takes the form's size at that point and is never resized.
        ''' </summary>
        Private RC As New Bitmap(Me.Width, Me.Height)
        ''' <summary>
        ''' Index into MnuCards of the card whose gauge is shown. It equals the id that card's
        ''' ExtMenuItem reports, and UpdateStorageCards resets it to 0 whenever it points past the
        ''' last item.
        ''' </summary>
        Private SelectedCard As Integer
        ''' <summary>
        ''' Read by the three capacity routines to choose between percent and megabyte labels; only
        ''' BtnPercent and BtnMB change it.
        ''' </summary>
        Private SizeSwitch As SizeType
        ''' <summary>
        ''' Set at the end of Load. Until then, Paint draws only the background and legends and does
        ''' not query any device.
        ''' </summary>
        Private ObjectLoaded As Boolean
        ''' <summary>
        ''' Calendar day on which the licence check last permitted work; FrmMain_GotFocus compares
        ''' it with today's date.
        ''' </summary>
        Private ActiveDate As DateTime
        ''' <summary>
        ''' Each tray icon is paired with the resource id string it currently shows from res.dll.
        ''' The update routines overwrite the id, so PutIcon re-adds an icon at the latest level
        ''' after a settings change.
        ''' </summary>
        Friend WithEvents trayIcon As New MHCF.Utils.NotifyIcon
        Dim icoIdx As String = "#104"
        Friend WithEvents trayMemIcon As New MHCF.Utils.NotifyIcon
        Dim icoIdxMem As String = "#101"
        Friend WithEvents trayStIcon As New MHCF.Utils.NotifyIcon
        Dim icoIdxSt As String = "#109"
        Friend WithEvents trayOffIcon As New MHCF.Utils.NotifyIcon
        Dim icoIdxOff As String = "#112"
        Friend WithEvents trayProcIcon As New MHCF.Utils.NotifyIcon
        Dim icoIdxProc As String = "#113"
        Friend WithEvents trayResetIcon As New MHCF.Utils.NotifyIcon
        Dim icoIdxReset As String = "#114"
        ''' <summary>
        ''' Builds the controls the designer does not create. Each button gets a normal and a
        ''' highlighted bitmap from embedded resources and appears once its Parent is set to the
        ''' form; the menus are only built here, and the click handlers show them.
        ''' </summary>
        Private Sub InitializeCustomControls()
            AddHandler Me.Closing, AddressOf Close_Cancel
            ' The constructor arguments place each gauge on RC. MouseDown builds its hit
            ' rectangles from the same gauges' Left, Top, Width and Height, so moving a gauge
            ' moves its tap area too.
            BatteryBar = New vProgressBar(30, 90, 45, 60)
            BackupBatteryBar = New vProgressBar(30, 90, 45, 150)
            StorageDiagram = New RoundDiagram(60, 204, 20)
            ' Magenta fill and blue grades match the "Used" and "Free" swatches that Legends
            ' draws.
            StorageDiagram.FillColor = Color.Magenta
            StorageDiagram.GradesColor = Color.Blue
            StorageDiagram.ContourColor = Color.White
            MemoryDiagram = New RoundDiagram(60, 204, 90)
            MemoryDiagram.FillColor = Color.Magenta
            MemoryDiagram.GradesColor = Color.Blue
            MemoryDiagram.ContourColor = Color.White
            StorageCardDiagram = New RoundDiagram(60, 204, 160)
            StorageCardDiagram.FillColor = Color.Magenta
            StorageCardDiagram.GradesColor = Color.Blue
            StorageCardDiagram.ContourColor = Color.White

            'Storage Card Label
            LblCF = New ComboLabel
            LblCF.Font = New Font("Tahoma", 8.25, FontStyle.Regular)
            LblCF.ForeColor = Color.Black
            LblCF.Location = New Point(154, 185)
            LblCF.Size = New Size(80, 17)
            LblCF.Text = "Storage Card"
            LblCF.Parent = Me

            'Storage Card ContextMenu
            MnuCards = New ContextMenu

            'File
            BtnFile = New AdvancedButton
            ' The File and Tools buttons sit side by side at the top edge, and their menus pop up
            ' at matching x offsets in BtnFile_Click and btnTools_Click.
            BtnFile.Bounds = New Rectangle(0, 0, 40, 20)
            BtnFile.Icon = New System.Drawing.Bitmap(asm.GetManifestResourceStream("SmartTools.mnufile.gif"))
            BtnFile.IconOn = New System.Drawing.Bitmap(asm.GetManifestResourceStream("SmartTools.mnufileon.gif"))
            BtnFile.Parent = Me
            MnuFile = New ContextMenu
            ItmExit = New MenuItem
            ItmExit.Text = "Exit"
            MnuFile.MenuItems.Add(ItmExit)

            'Tools
            BtnTools = New AdvancedButton
            BtnTools.Bounds = New Rectangle(40, 0, 50, 20)
            BtnTools.Icon = New System.Drawing.Bitmap(asm.GetManifestResourceStream("SmartTools.mnutools.gif"))
            BtnTools.IconOn = New System.Drawing.Bitmap(asm.GetManifestResourceStream("SmartTools.mnutoolson.gif"))
            BtnTools.Parent = Me
            MnuTools = New ContextMenu
            ItmUsage = New MenuItem
            ItmUsage.Text = "Processes"
            MnuTools.MenuItems.Add(ItmUsage)
            ItmSettings = New MenuItem
            ItmSettings.Text = "Settings"
            MnuTools.MenuItems.Add(ItmSettings)
            ItmHelp = New MenuItem
            ItmHelp.Text = "Help"
            MnuTools.MenuItems.Add(ItmHelp)
            ItmAbout = New MenuItem
            ItmAbout.Text = "About"
            MnuTools.MenuItems.Add(ItmAbout)

            'Define Buttons
            BtnProcess = New AdvancedButton
            BtnProcess.Bounds = New Rectangle(110, 0, 20, 20)
            BtnProcess.Icon = New Bitmap(asm.GetManifestResourceStream("SmartTools.process.gif"))
            BtnProcess.IconOn = New Bitmap(asm.GetManifestResourceStream("SmartTools.processon.gif"))
            BtnProcess.Parent = Me

            BtnSettings = New AdvancedButton
            BtnSettings.Bounds = New Rectangle(130, 0, 20, 20)
            BtnSettings.Icon = New Bitmap(asm.GetManifestResourceStream("SmartTools.Settings.gif"))
            BtnSettings.IconOn = New Bitmap(asm.GetManifestResourceStream("SmartTools.Settingson.gif"))
            BtnSettings.Parent = Me

            BtnQuestion = New AdvancedButton
            BtnQuestion.Bounds = New Rectangle(150, 0, 20, 20)
            BtnQuestion.Icon = New Bitmap(asm.GetManifestResourceStream("SmartTools.question.gif"))
            BtnQuestion.IconOn = New Bitmap(asm.GetManifestResourceStream("SmartTools.questionon.gif"))
            BtnQuestion.Parent = Me

            ' Unit toggles for the capacity labels, placed below the battery area.
            BtnPercent = New AdvancedButton
            BtnPercent.Bounds = New Rectangle(16, 160, 20, 20)
            BtnPercent.Icon = New Bitmap(asm.GetManifestResourceStream("SmartTools.percent.gif"))
            BtnPercent.IconOn = New Bitmap(asm.GetManifestResourceStream("SmartTools.percenton.gif"))
            BtnPercent.Parent = Me

            BtnMB = New AdvancedButton
            BtnMB.Bounds = New Rectangle(38, 160, 20, 20)
            BtnMB.Icon = New Bitmap(asm.GetManifestResourceStream("SmartTools.mb.gif"))
            BtnMB.IconOn = New Bitmap(asm.GetManifestResourceStream("SmartTools.mbon.gif"))
            BtnMB.Parent = Me
        End Sub

#End Region

        ''' <summary>
        ''' Entry point. Application.Run keeps the message loop going until the form actually
        ''' closes, which Close_Cancel allows only after AllowClose is True.
        ''' </summary>
        Public Shared Sub Main()
            Application.Run(New FrmMain())
        End Sub

        ''' <summary>
        ''' InitializeCustomControls runs after the designer setup; it creates the gauges and buttons
        ''' and hooks Close_Cancel to Closing.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            InitializeComponent()
            InitializeCustomControls()
        End Sub
#Region "Code gestion device"

        ''' <summary>
        ''' Each routine below has its own Try, so a failed read on one device still lets the others
        ''' update. Results go into RC and the labels only; the callers copy RC to the screen.
        ''' </summary>
        Private Sub UpdateDeviceData()
            'Update battery status
            UpdateMainBattery()
            UpdateBackupBattery()
            'Update Storage
            UpdateStorage()
            'Update Memory
            UpdateMemory()
            'Update Storage Cards
            UpdateStorageCards()
        End Sub

        ''' <summary>
        ''' Reads a new Battery, sets the bar to the main battery level out of 100, and chooses the
        ''' bar's gradient pair from the level's colour category.
        ''' </summary>
        Private Sub UpdateMainBattery()
            Try
                Dim g As Graphics
                Dim hIcon As Bitmap
                BatteryInfo = New Battery
                BatteryBar.TotalNumberOfGrades = 100
                BatteryBar.ActualNumberOfGrades = BatteryInfo.MainBatteryLife.IntValue
                Select Case BatteryInfo.MainBatteryLife.ColorValue
                    Case Battery.BatteryColor.Green
                        BatteryBar.GradesColor = Color.Green
                        BatteryBar.GradesAltColor = Color.MediumSeaGreen
                    Case Battery.BatteryColor.Yellow
                        BatteryBar.GradesColor = Color.Gold
                        BatteryBar.GradesAltColor = Color.Yellow
                    Case Battery.BatteryColor.Red
                        BatteryBar.GradesColor = Color.Firebrick
                        BatteryBar.GradesAltColor = Color.Red
                End Select
                ' Chooses the tray icon from five level bands, and the first matching band wins.
                ' For example, 55 fails "> 70" and matches "> 49", giving "#105". At 0 or below no
                ' case matches, so icoIdx keeps its previous value.
                Select Case BatteryInfo.MainBatteryLife.IntValue
                    Case Is > 70
                        icoIdx = "#104"
                    Case Is > 49
                        icoIdx = "#105"
                    Case Is > 20
                        icoIdx = "#106"
                    Case Is > 10
                        icoIdx = "#107"
                    Case Is > 0
                        icoIdx = "#108"
                End Select
                ' The tray icon updates even while the form is hidden; only drawing into RC and
                ' the label depend on Visible.
                trayIcon.ModifyIconFromLibrary("res.dll", icoIdx)
                If Me.Visible Then
                    g = Graphics.FromImage(RC)
                    BatteryBar.Refresh(g)
                    LblMainPerc.Text = BatteryInfo.MainBatteryLife.StringValue
                    hIcon = New Bitmap(asm.GetManifestResourceStream("SmartTools.poweron.gif"))
                    ' The icon slot is cleared to white first, so the plug icon disappears on the
                    ' first update after AC power is no longer online.
                    g.FillRectangle(New SolidBrush(Color.White), New Rectangle(BatteryBar.Left - 35, BatteryBar.Top + 50, 32, 32))
                    If BatteryInfo.ACLineStatus = OpenNETCF.Win32.Core.ACLineStatus.Online Then
                        imAttr = New ImageAttributes
                        ' The top-left pixel is used as both bounds of the colour key, which makes
                        ' that one colour transparent so the icon's background does not cover the
                        ' white slot.
                        imAttr.SetColorKey(hIcon.GetPixel(0, 0), hIcon.GetPixel(0, 0))
                        g.DrawImage(hIcon, New Rectangle(BatteryBar.Left - 35, BatteryBar.Top + 50, 32, 32), 0, 0, 32, 32, GraphicsUnit.Pixel, imAttr)
                        imAttr = Nothing
                    End If
                    hIcon.Dispose()
                    g.Dispose()
                End If
            Catch wne As OpenNETCF.Win32.WinAPIException

            Catch e As Exception

            Finally
                BatteryInfo = Nothing
            End Try
        End Sub

        ''' <summary>
        ''' Works like the main battery update but for the backup battery, with no tray icon or
        ''' charger icon; the bar is refreshed into RC and the label set only while the form is
        ''' visible.
        ''' </summary>
        Private Sub UpdateBackupBattery()
            Try
                Dim g As Graphics
                BatteryInfo = New Battery
                BackupBatteryBar.TotalNumberOfGrades = 100
                BackupBatteryBar.ActualNumberOfGrades = BatteryInfo.BackupBatteryLife.IntValue
                Select Case BatteryInfo.BackupBatteryLife.ColorValue
                    Case Battery.BatteryColor.Green
                        BackupBatteryBar.GradesColor = Color.Green
                        BackupBatteryBar.GradesAltColor = Color.MediumSeaGreen
                    Case Battery.BatteryColor.Yellow
                        BackupBatteryBar.GradesColor = Color.Gold
                        BackupBatteryBar.GradesAltColor = Color.Yellow
                    Case Battery.BatteryColor.Red
                        BackupBatteryBar.GradesColor = Color.Firebrick
                        BackupBatteryBar.GradesAltColor = Color.Red
                End Select
                If Me.Visible Then
                    g = Graphics.FromImage(RC)
                    BackupBatteryBar.Refresh(g)
                    g.Dispose()
                    LblBackupPerc.Text = BatteryInfo.BackupBatteryLife.StringValue
                End If
            Catch wne As OpenNETCF.Win32.WinAPIException

            Catch e As Exception

            Finally
                BatteryInfo = Nothing
            End Try
        End Sub

        ''' <summary>
        ''' Dividing both free and total space by 1024*1024 cancels out, so the result is the free
        ''' percentage: 300 MB free of 1200 MB gives 300 / (1200 / 100) = 25. The value is read back
        ''' from the diagram for the label and the icon band.
        ''' </summary>
        Private Sub UpdateStorage()
            Try
                Dim g As Graphics
                Dim s As String
                StorageInfo = New Storage
                StorageDiagram.TotalNumberOfGrades = 100
                StorageDiagram.ActualNumberOfGrades = StorageInfo.FreeStorage / 1024 / 1024 / (StorageInfo.TotalStorage / 1024 / 1024 / 100)
                ' Unlike the battery bars, this diagram is refreshed into RC even while the form
                ' is hidden.
                g = Graphics.FromImage(RC)
                StorageDiagram.Refresh(g)
                g.Dispose()
                ' SizeSwitch affects only the label; the diagram always shows the percentage. In
                ' megabyte mode the free space is shown with two decimals in the current culture's
                ' number format.
                If SizeSwitch = SizeType.Percent Then
                    LblStorPerc.Text = StorageDiagram.ActualNumberOfGrades & "% free"
                Else
                    LblStorPerc.Text = FormatNumber(StorageInfo.FreeStorage / 1024 / 1024, 2) & " MB"
                End If

                ' First matching band wins: above 49 gives "#109", above 20 gives "#110", and
                ' above 0 gives "#111". At 0 the storage icon keeps its previous id.
                Select Case StorageDiagram.ActualNumberOfGrades
                    Case Is > 49
                        icoIdxSt = "#109"
                    Case Is > 20
                        icoIdxSt = "#110"
                    Case Is > 0
                        icoIdxSt = "#111"
                End Select
                trayStIcon.ModifyIconFromLibrary("res.dll", icoIdxSt)
                ' Total capacity in whole megabytes; while the form is visible it is drawn in
                ' white on the diagram together with the storage icon.
                s = FormatNumber(StorageInfo.TotalStorage / 1024 / 1024, 0) & " MB"
                If Me.Visible Then
                    g = Graphics.FromImage(RC)
                    g.DrawString(s, New Font("Tahoma", 7, FontStyle.Bold), New SolidBrush(Color.White), StorageDiagram.Left + 10, StorageDiagram.Top + 10)
                    Dim hIconStorage As Bitmap = New Bitmap(asm.GetManifestResourceStream("SmartTools.hdd.gif"))
                    imAttr = New ImageAttributes
                    imAttr.SetColorKey(hIconStorage.GetPixel(0, 0), hIconStorage.GetPixel(0, 0))
                    g.DrawImage(hIconStorage, New Rectangle(StorageDiagram.Left + 35, StorageDiagram.Top + 35, 32, 32), 0, 0, 32, 32, GraphicsUnit.Pixel, imAttr)
                    imAttr = Nothing
                    hIconStorage.Dispose()

                    g.Dispose()
                End If
            Catch wne As OpenNETCF.Win32.WinAPIException

            Catch e As Exception

            Finally
                StorageInfo = Nothing
            End Try
        End Sub

        ''' <summary>
        ''' Shows the selected storage card's free space on the third diagram and keeps MnuCards and
        ''' LblCF in step with the cards present. There is no Finally block, so an exception ends
        ''' the update with whatever was already set.
        ''' </summary>
        Private Sub UpdateStorageCards()
            Dim Sel As String
            Dim i As Integer = 0
            Dim mi As ExtMenuItem
            Dim s, v As String
            Dim g As Graphics
            Dim h As Bitmap
            Try
                ' The card menu is rebuilt on the update where the cards differ from its items, so
                ' inserted or removed cards show up on the next tick and an open menu keeps its
                ' items; each item's id is its position in this list.
                Dim names() As String = OpenNETCF.IO.StorageCard.GetStorageCardNames()
                ' The names are compared with the menu captions in order, so an added, removed,
                ' renamed or reordered card triggers a rebuild. The rebuild numbers the ids from
                ' 0, which matches each item's Index.
                If Not names.SequenceEqual(From m As MenuItem In MnuCards.MenuItems Select m.Text) Then
                    MnuCards.MenuItems.Clear()
                    For Each s In names
                        mi = New ExtMenuItem(i)
                        mi.Text = s
                        AddHandler mi.ItemClick, AddressOf MenuCards_Click
                        MnuCards.MenuItems.Add(mi)
                        i = i + 1
                    Next
                End If
                If MnuCards.MenuItems.Count > 0 Then
                    'If the selected one is not present, setting it to zero.
                    If SelectedCard > MnuCards.MenuItems.Count - 1 Then
                        SelectedCard = 0
                    End If
                    ' Only this routine adds items to MnuCards, and each one is an ExtMenuItem, so
                    ' the loop variable's type always fits. Exactly one item, the selected card,
                    ' ends up checked.
                    For Each mi In MnuCards.MenuItems : mi.Checked = (mi.Index = SelectedCard) : Next
                    Sel = MnuCards.MenuItems(SelectedCard).Text
                    LblCF.Text = Sel
                    StorageCardDiagram.TotalNumberOfGrades = 100
                    ' Uses the same percentage formula as internal storage, applied to the card's
                    ' free and total bytes. GetDiskFreeSpace is queried again for every value
                    ' rather than stored once.
                    StorageCardDiagram.ActualNumberOfGrades = ((OpenNETCF.IO.StorageCard.GetDiskFreeSpace(Sel).TotalFreeBytes / 1024 / 1024) / (OpenNETCF.IO.StorageCard.GetDiskFreeSpace(Sel).TotalBytes / 1024 / 1024 / 100))
                    g = Graphics.FromImage(RC)
                    StorageCardDiagram.Refresh(g)
                    g.Dispose()
                    If SizeSwitch = SizeType.Percent Then
                        LblCFPerc.Text = StorageCardDiagram.ActualNumberOfGrades & "% free"
                    Else
                        LblCFPerc.Text = FormatNumber((OpenNETCF.IO.StorageCard.GetDiskFreeSpace(Sel).TotalFreeBytes / 1024 / 1024), 2) & " MB"
                    End If
                    ' The card's total size in whole megabytes is drawn on the diagram with the
                    ' card icon, in the same layout as the storage diagram.
                    v = FormatNumber((OpenNETCF.IO.StorageCard.GetDiskFreeSpace(Sel).TotalBytes / 1024 / 1024), 0) & " MB"
                    If Me.Visible Then
                        g = Graphics.FromImage(RC)
                        g.DrawString(v, New Font("Tahoma", 7, FontStyle.Bold), New SolidBrush(Color.White), StorageCardDiagram.Left + 10, StorageCardDiagram.Top + 10)
                        h = New Bitmap(asm.GetManifestResourceStream("SmartTools.cf.gif"))
                        imAttr = New ImageAttributes
                        imAttr.SetColorKey(h.GetPixel(0, 0), h.GetPixel(0, 0))
                        g.DrawImage(h, New Rectangle(StorageCardDiagram.Left + 35, StorageCardDiagram.Top + 35, 32, 32), 0, 0, 32, 32, GraphicsUnit.Pixel, imAttr)
                        imAttr = Nothing
                        h.Dispose()
                        g.Dispose()
                    End If
                Else
                    If Me.Visible Then
                        LblCF.Text = "No cards"
                        If SizeSwitch = SizeType.Percent Then
                            LblCFPerc.Text = "%"
                        Else
                            LblCFPerc.Text = "MB"
                        End If
                    End If
                End If
            Catch wne As OpenNETCF.Win32.WinAPIException

            Catch e As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Applies the same free-percentage, label and band logic as UpdateStorage to memory, with
        ''' its own tray icon ids "#101" to "#103". For example, 35 percent free matches "&gt; 20"
        ''' and gives "#102".
        ''' </summary>
        Private Sub UpdateMemory()
            Try
                Dim g As Graphics
                Dim s As String
                MemoryInfo = New Memory
                MemoryDiagram.TotalNumberOfGrades = 100
                MemoryDiagram.ActualNumberOfGrades = MemoryInfo.FreeMemory / 1024 / 1024 / (MemoryInfo.TotalMemory / 1024 / 1024 / 100)
                g = Graphics.FromImage(RC)
                MemoryDiagram.Refresh(g)
                g.Dispose()
                If SizeSwitch = SizeType.Percent Then
                    LblMemPerc.Text = MemoryDiagram.ActualNumberOfGrades & "% free"
                Else
                    LblMemPerc.Text = FormatNumber(MemoryInfo.FreeMemory / 1024 / 1024, 2) & " MB"
                End If

                Select Case MemoryDiagram.ActualNumberOfGrades
                    Case Is > 49
                        icoIdxMem = "#101"
                    Case Is > 20
                        icoIdxMem = "#102"
                    Case Is > 0
                        icoIdxMem = "#103"
                End Select
                trayMemIcon.ModifyIconFromLibrary("res.dll", icoIdxMem)

                s = FormatNumber(MemoryInfo.TotalMemory / 1024 / 1024, 0) & " MB"
                If Me.Visible Then
                    g = Graphics.FromImage(RC)
                    ' The total caption sits three pixels further right than on the storage
                    ' diagrams.
                    g.DrawString(s, New Font("Tahoma", 7, FontStyle.Bold), New SolidBrush(Color.White), MemoryDiagram.Left + 13, MemoryDiagram.Top + 10)
                    Dim hIconStorage As Bitmap = New Bitmap(asm.GetManifestResourceStream("SmartTools.memory2.gif"))
                    imAttr = New ImageAttributes
                    imAttr.SetColorKey(hIconStorage.GetPixel(0, 0), hIconStorage.GetPixel(0, 0))
                    g.DrawImage(hIconStorage, New Rectangle(MemoryDiagram.Left + 35, MemoryDiagram.Top + 35, 32, 32), 0, 0, 32, 32, GraphicsUnit.Pixel, imAttr)
                    imAttr = Nothing
                    hIconStorage.Dispose()
                    g.Dispose()
                End If
            Catch wne As OpenNETCF.Win32.WinAPIException

            Catch e As Exception

            Finally
                MemoryInfo = Nothing
            End Try
        End Sub

        ''' <summary>
        ''' Draws the static captions, the separator line, the Free and Used swatches and the two
        ''' battery icons into RC. Only Paint calls it, after UpdateDeviceData, so these are drawn
        ''' over fresh gauges; timer ticks do not redraw them.
        ''' </summary>
        Private Sub Legends()
            If Me.Visible Then
                Dim g As Graphics = Graphics.FromImage(RC)
                Dim s As String
                Dim hIcon As Bitmap
                s = "Main Battery"
                g.DrawString(s, New Font("Tahoma", 8.25, FontStyle.Regular), New SolidBrush(Color.Black), 45, 138)
                s = "Backup Battery"
                g.DrawString(s, New Font("Tahoma", 8.25, FontStyle.Regular), New SolidBrush(Color.Black), 135, 138)
                s = "Storage"
                g.DrawString(s, New Font("Tahoma", 8.25, FontStyle.Regular), New SolidBrush(Color.Black), 35, 185)
                s = "Memory"
                g.DrawString(s, New Font("Tahoma", 8.25, FontStyle.Regular), New SolidBrush(Color.Black), 102, 185)
                g.DrawLine(New Pen(Color.Gray), 5, 156, 235, 156)
                Dim y As Int32 = 165
                ' Blue for "Free" and magenta for "Used" match the grade and fill colours set on
                ' the three round diagrams.
                g.FillRectangle(New SolidBrush(Color.Blue), 75, y, 10, 10)
                g.DrawRectangle(New Pen(Color.Black), 75, y, 10, 10)
                g.DrawString("Free", New Font("Tahoma", 8.25, FontStyle.Regular), New SolidBrush(Color.Black), 90, y)
                g.FillRectangle(New SolidBrush(Color.Magenta), 130, y, 10, 10)
                g.DrawRectangle(New Pen(Color.Black), 130, y, 10, 10)
                g.DrawString("Used", New Font("Tahoma", 8.25, FontStyle.Regular), New SolidBrush(Color.Black), 145, y)

                ' The battery icons are placed relative to their bars, so they move when the bars
                ' are repositioned.
                hIcon = New Bitmap(asm.GetManifestResourceStream("SmartTools.mainbattery.gif"))
                imAttr = New ImageAttributes
                imAttr.SetColorKey(hIcon.GetPixel(0, 0), hIcon.GetPixel(0, 0))
                g.DrawImage(hIcon, New Rectangle(BatteryBar.Left + 30, BatteryBar.Top + 50, 32, 32), 0, 0, 32, 32, GraphicsUnit.Pixel, imAttr)
                hIcon.Dispose()

                hIcon = New Bitmap(asm.GetManifestResourceStream("SmartTools.backbattery.gif"))
                imAttr = New ImageAttributes
                imAttr.SetColorKey(hIcon.GetPixel(0, 0), hIcon.GetPixel(0, 0))
                g.DrawImage(hIcon, New Rectangle(BackupBatteryBar.Left + 35, BackupBatteryBar.Top + 55, 32, 32), 0, 0, 32, 32, GraphicsUnit.Pixel, imAttr)
                imAttr = Nothing
                hIcon.Dispose()

                g.Dispose()
            End If
        End Sub

#End Region


#Region "Icons and commands"
        ''' <summary>
        ''' Called after the settings dialog closes. RemoveIcon runs first, using the flags set by
        ''' the last PutIcon, so it removes the icons PutIcon added; PutIcon then re-adds icons for
        ''' the current settings and sets every flag again.
        ''' </summary>
        Private Sub ModifyIcon()
            RemoveIcon()
            If OffIcon = icons.Offline And Settings.ShowOffIcon Then
                OffIcon = icons.Online
            Else
                If OffIcon = icons.Online And Not Settings.ShowOffIcon Then
                    OffIcon = icons.Offline
                End If
            End If
            If ResetIcon = icons.Offline And Settings.ShowResetIcon Then
                ResetIcon = icons.Online
            Else
                If ResetIcon = icons.Online And Not Settings.ShowResetIcon Then
                    ResetIcon = icons.Offline
                End If
            End If
            If StorageIcon = icons.Offline And Settings.ShowStorageIcon Then
                StorageIcon = icons.Online
            Else
                If ResetIcon = icons.Online And Not Settings.ShowStorageIcon Then
                    StorageIcon = icons.Offline
                End If
            End If
            If MemoryIcon = icons.Offline And Settings.ShowMemoryIcon Then
                MemoryIcon = icons.Online
            Else
                If ResetIcon = icons.Online And Not Settings.ShowMemoryIcon Then
                    MemoryIcon = icons.Offline
                End If
            End If
            PutIcon()
        End Sub

        ''' <summary>
        ''' The battery and process icons are always added; the memory, storage, reset and off icons
        ''' are added only when their setting is on. Each flag records whether its icon was added so
        ''' that RemoveIcon knows which icons to remove.
        ''' </summary>
        Private Sub PutIcon()
            trayIcon.AddIconFromLibrary("res.dll", icoIdx)
            If Settings.ShowMemoryIcon Then
                trayMemIcon.AddIconFromLibrary("res.dll", icoIdxMem)
                MemoryIcon = icons.Online
            Else
                MemoryIcon = icons.Offline
            End If
            If Settings.ShowStorageIcon Then
                trayStIcon.AddIconFromLibrary("res.dll", icoIdxSt)
                StorageIcon = icons.Online
            Else
                StorageIcon = icons.Offline
            End If
            trayProcIcon.AddIconFromLibrary("res.dll", icoIdxProc)
            If Settings.ShowResetIcon Then
                trayResetIcon.AddIconFromLibrary("res.dll", icoIdxReset)
                ResetIcon = icons.Online
            Else
                ResetIcon = icons.Offline
            End If
            If Settings.ShowOffIcon Then
                trayOffIcon.AddIconFromLibrary("res.dll", icoIdxOff)
                OffIcon = icons.Online
            Else
                OffIcon = icons.Offline
            End If
        End Sub

        ''' <summary>
        ''' Mirrors PutIcon: the battery and process icons are removed unconditionally and the
        ''' others only when their flag is Online.
        ''' </summary>
        Private Sub RemoveIcon()
            trayIcon.RemoveIcon()
            If MemoryIcon = icons.Online Then
                trayMemIcon.RemoveIcon()
            End If
            If StorageIcon = icons.Online Then
                trayStIcon.RemoveIcon()
            End If
            trayProcIcon.RemoveIcon()
            If ResetIcon = icons.Online Then
                trayResetIcon.RemoveIcon()
            End If
            If OffIcon = icons.Online Then
                trayOffIcon.RemoveIcon()
            End If
        End Sub

        ''' <summary>
        ''' Shows the hidden form and then brings the window that currently has focus to the front.
        ''' </summary>
        Private Sub trayIcon_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles trayIcon.Click
            Me.Show()
            OpenNETCF.Win32.Win32Window.SetForegroundWindow(OpenNETCF.Win32.Win32Window.GetFocus)
        End Sub

        ''' <summary>
        ''' Behaves the same as a click on the battery tray icon.
        ''' </summary>
        Private Sub trayMemIcon_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles trayMemIcon.Click
            Me.Show()
            OpenNETCF.Win32.Win32Window.SetForegroundWindow(OpenNETCF.Win32.Win32Window.GetFocus)
        End Sub

        ''' <summary>
        ''' Behaves the same as a click on the battery tray icon.
        ''' </summary>
        Private Sub trayStIcon_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles trayStIcon.Click
            Me.Show()
            OpenNETCF.Win32.Win32Window.SetForegroundWindow(OpenNETCF.Win32.Win32Window.GetFocus)
        End Sub

        ''' <summary>
        ''' Reuses the one FrmProcess instance shared with the Processes menu item and the toolbar
        ''' button, and creates it on first use.
        ''' </summary>
        Private Sub trayProcIcon_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles trayProcIcon.Click
            If FrProc Is Nothing Then
                FrProc = New FrmProcess
            End If
            FrProc.Show()
            OpenNETCF.Win32.Win32Window.SetForegroundWindow(OpenNETCF.Win32.Win32Window.GetFocus)
        End Sub

        Private Sub trayResetIcon_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles trayResetIcon.Click
            SoftResetSystem()
        End Sub

        ''' <summary>
        ''' Sends the off key at once, with no confirmation, unlike the reset icon.
        ''' </summary>
        Private Sub trayOffIcon_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles trayOffIcon.Click
            PowerOffSystem()
        End Sub

        ''' <summary>
        ''' The reset runs only when the confirmation returns Yes; any other answer does nothing.
        ''' </summary>
        Private Sub SoftResetSystem()
            Dim Msg As String
            Dim D As SmartTools.Messaging.DlgAdv
            Dim dwControlCode, lpBytesReturned As Integer
            Msg = "This will perform a soft reset. Make sure to save your work before."
            D = New SmartTools.Messaging.DlgAdv(Messaging.DlgAdv.MessageType.Inform, Msg, _
            Messaging.DlgAdv.ButtonsType.Yes_NO, New Drawing.Rectangle(36, 50, 168, 136))
            ' The dialog is modal, so its answer is available as soon as ShowDialog returns.
            D.ShowDialog()
            If D.wDlgResult = Messaging.DlgAdv.DlgResult.Yes Then
                ' This control code is passed to KernelIoControl with no input or output buffers,
                ' and the call's return value is not checked.
                dwControlCode = &H101003C
                lpBytesReturned = 0
                KernelIoControl(dwControlCode, IntPtr.Zero, 0, IntPtr.Zero, 0, lpBytesReturned)
            End If
        End Sub

        ''' <summary>
        ''' Sends one full press and release of VK_OFF, with a zero scan code and no extra info.
        ''' </summary>
        Public Sub PowerOffSystem()
            keybd_event(VK_OFF, 0, 0, 0)
            keybd_event(VK_OFF, 0, KEYEVENTF_KEYUP, 0)
        End Sub

        Private Sub BtnFile_Click() Handles BtnFile.Click
            ' A new unparented Control is passed as the menu's owner on every click.
            MnuFile.Show(New Control, New System.Drawing.Point(0, 45))
        End Sub

        Private Sub LblCF_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LblCF.Click
            ' Opens the card list at the label's left edge, ten pixels above it.
            MnuCards.Show(New Control, New Point(LblCF.Left, LblCF.Top - 10))
        End Sub

        ''' <summary>
        ''' Handles every card item's ItemClick, where id is the item's position. Updating and
        ''' copying RC to the screen at once shows the new card without waiting for the next timer
        ''' tick.
        ''' </summary>
        Private Sub MenuCards_Click(ByVal id As Integer)
            SelectedCard = id
            UpdateStorageCards()
            With Me.CreateGraphics
                .DrawImage(RC, 0, 0)
                .Dispose()
            End With
        End Sub

        ''' <summary>
        ''' AllowClose is set before Close so that Close_Cancel lets the close through and
        ''' FrmMain_Closing removes the tray icons.
        ''' </summary>
        Private Sub ItmExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ItmExit.Click
            If MessageBox.Show("Are you sure you want to stop Smart Tools? The system tray icons will also be removed.", "SMT", _
                                System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question, _
                                System.Windows.Forms.MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then
                AllowClose = True
                Me.Close()
            End If
        End Sub

        Private Sub btnTools_Click() Handles BtnTools.Click
            MnuTools.Show(New Control, New System.Drawing.Point(40, 45))
        End Sub

        Private Sub ItmUsage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ItmUsage.Click
            If FrProc Is Nothing Then
                FrProc = New FrmProcess
            End If
            FrProc.Show()
        End Sub

        ''' <summary>
        ''' The settings dialog is modal, so ModifyIcon runs only after it closes.
        ''' </summary>
        Private Sub ItmSettings_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ItmSettings.Click
            Dim FrSet As FrmSettings
            FrSet = New FrmSettings()
            FrSet.ShowDialog()
            ModifyIcon()
        End Sub

        Private Sub BtnProcess_Click() Handles BtnProcess.Click
            If FrProc Is Nothing Then
                FrProc = New FrmProcess
            End If
            FrProc.Show()
        End Sub

        Private Sub BtnSettings_Click() Handles BtnSettings.Click
            Dim FrSet As FrmSettings
            FrSet = New FrmSettings()
            FrSet.ShowDialog()
            ModifyIcon()
        End Sub

        ''' <summary>
        ''' Switches the capacity labels to percent and recomputes the three capacity gauges; the
        ''' battery routines do not read SizeSwitch. RC is not copied here, so the redrawn diagrams
        ''' appear on the next tick or paint, while the labels change immediately.
        ''' </summary>
        Private Sub BtnPercent_Click() Handles BtnPercent.Click
            SizeSwitch = SizeType.Percent
            UpdateStorage()
            UpdateStorageCards()
            UpdateMemory()
        End Sub

        ''' <summary>
        ''' Same as BtnPercent_Click, with labels in megabytes.
        ''' </summary>
        Private Sub BtnMB_Click() Handles BtnMB.Click
            SizeSwitch = SizeType.Megabytes
            UpdateStorage()
            UpdateStorageCards()
            UpdateMemory()
        End Sub

        Private Sub ItmAbout_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ItmAbout.Click
            Dim FrmAb As FrmAbout
            FrmAb = New FrmAbout()
            FrmAb.ShowDialog()
        End Sub

        ''' <summary>
        ''' The help button and the Help menu item share runHelp.
        ''' </summary>
        Private Sub BtnQuestion_Click() Handles BtnQuestion.Click
            runHelp()
        End Sub

        Private Sub ItmHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ItmHelp.Click
            runHelp()
        End Sub

        ''' <summary>
        ''' Starts the help viewer with the program's help page as its command line; the Boolean
        ''' result is ignored.
        ''' </summary>
        Private Sub runHelp()
            Dim pi As New ProcessInfo
            CreateProcess("peghelp.exe", "\Windows\smt.htm#Main_Contents", pi)
        End Sub


        ''' <summary>
        ''' Supplies the unused native arguments: no security attributes, no handle inheritance,
        ''' creation flags 0, no environment or current directory, and a zeroed 129-byte startup
        ''' buffer (New Byte(128) has an upper bound of 128). It returns True when the native call
        ''' returns non-zero. A Nothing pi is replaced only locally.
        ''' </summary>
        Public Shared Function CreateProcess(ByVal ExeName As String, ByVal CmdLine As _
           String, ByVal pi As ProcessInfo) As Boolean
            Dim res As Integer
            Dim flags As Integer = 0   'can specify priority here (realtime, high, etc)
            Dim sa As Byte() = New Byte(128) {}
            If pi Is Nothing Then
                pi = New ProcessInfo
            End If
            res = FrmMain.CreateProcess(ExeName, CmdLine, IntPtr.Zero, IntPtr.Zero, 0, flags, IntPtr.Zero, IntPtr.Zero, sa, pi)
            Return res <> 0
        End Function

        ''' <summary>
        ''' All setup is skipped when PermitWork is False. Otherwise Load hides the form, sets
        ''' MyPath to the assembly's folder, loads settings, adds the tray icons and then starts the
        ''' timer.
        ''' </summary>
        Private Sub FrmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            If PermitWork = False Then
                Exit Sub
            End If
            Me.Hide()
            MyPath = IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.GetName.CodeBase)
            Settings = New ClsSettings
            ' First-run default: the off icon is switched on only while FirstLoad is False, and
            ' after that the user's setting is left alone.
            If Settings.FirstLoad = False Then
                Settings.ShowOffIcon = True
                Settings.FirstLoad = True
            End If
            PutIcon()
            ObjectLoaded = True
            ' ObjectLoaded now lets Paint query devices, and the timer then updates every 6000 ms.
            MT.Interval = 6000 '6 seconds
            MT.Enabled = True
        End Sub

        Private Sub FrmMain_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
            If AllowClose = True Then
                RemoveIcon()
            End If
        End Sub

        ''' <summary>
        ''' Rebuilds RC from scratch: a white background, the bar.gif strip drawn at x 0 and 120,
        ''' the live gauges once loaded, and the legends; it then copies RC to the form in one draw.
        ''' </summary>
        Private Sub FrmMain_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
            Dim g As Graphics = Graphics.FromImage(RC)
            Dim hIcon As Bitmap = New Bitmap(asm.GetManifestResourceStream("SmartTools.bar.gif"))
            g.FillRectangle(New SolidBrush(Color.White), 0, 0, Me.Width, Me.Height)
            g.DrawImage(hIcon, 0, 0)
            g.DrawImage(hIcon, 120, 0)
            g.Dispose()
            hIcon.Dispose()
            If ObjectLoaded = True Then UpdateDeviceData()
            Legends()
            e.Graphics.DrawImage(RC, 0, 0)
        End Sub

        ''' <summary>
        ''' Refreshes every gauge in RC and copies RC onto the form; the background and legends stay
        ''' as the last Paint drew them.
        ''' </summary>
        Private Sub MT_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MT.Tick
            UpdateDeviceData()
            With Me.CreateGraphics
                .DrawImage(RC, 0, 0)
                .Dispose()
            End With
        End Sub

        ''' <summary>
        ''' Attached in InitializeCustomControls. It cancels every close, including one from the
        ''' window's own close control, until AllowClose is set, and tells the user to use File/Exit
        ''' instead.
        ''' </summary>
        Protected Sub Close_Cancel(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs)
            If Not AllowClose Then
                e.Cancel = True
                MessageBox.Show("Use 'File/Exit' to close the program.")
            Else
                e.Cancel = False
            End If
        End Sub

        ''' <summary>
        ''' The title is shown only while the form is active and is cleared again on Deactivate.
        ''' </summary>
        Private Sub FrmMain_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
            Me.Text = "Battery & Memory"
        End Sub

        Private Sub FrmMain_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
            Me.Text = ""
        End Sub

        ''' <summary>
        ''' Each gauge's own bounds are its tap area. Either battery opens the power panel, and
        ''' storage, memory or the card diagram opens the memory panel; a point inside two
        ''' overlapping areas launches both panels.
        ''' </summary>
        Private Sub FrmMain_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
            Dim Batt1MouseArea As New Drawing.Rectangle(BatteryBar.Left, BatteryBar.Top, BatteryBar.Width, BatteryBar.Height)
            Dim Batt2MouseArea As New Drawing.Rectangle(BackupBatteryBar.Left, BackupBatteryBar.Top, BackupBatteryBar.Width, BackupBatteryBar.Height)
            Dim Mem1MouseArea As New Drawing.Rectangle(MemoryDiagram.Left, MemoryDiagram.Top, MemoryDiagram.Width, MemoryDiagram.Height)
            Dim Strg1MouseArea As New Drawing.Rectangle(StorageDiagram.Left, StorageDiagram.Top, StorageDiagram.Width, StorageDiagram.Height)
            Dim StrgCrdMouseArea As New Drawing.Rectangle(StorageCardDiagram.Left, StorageCardDiagram.Top, StorageCardDiagram.Width, StorageCardDiagram.Height)
            If Batt1MouseArea.Contains(e.X, e.Y) Then
                OpenPowerPanel()
            End If
            If Batt2MouseArea.Contains(e.X, e.Y) Then
                OpenPowerPanel()
            End If
            If Mem1MouseArea.Contains(e.X, e.Y) Then
                OpenMemoryPanel()
            End If
            If Strg1MouseArea.Contains(e.X, e.Y) Then
                OpenMemoryPanel()
            End If
            If StrgCrdMouseArea.Contains(e.X, e.Y) Then
                OpenMemoryPanel()
            End If
        End Sub

        ''' <summary>
        ''' Launch failures are swallowed, so if the panel cannot start the tap has no visible
        ''' effect.
        ''' </summary>
        Private Sub OpenMemoryPanel()
            Try
                OpenNETCF.Diagnostics.Process.Start("\windows\ctlpnl.exe", "cplmain.cpl, 4")
            Catch ex As Exception
            End Try
        End Sub

        Private Sub OpenPowerPanel()
            Try
                OpenNETCF.Diagnostics.Process.Start("\windows\ctlpnl.exe", "cplmain.cpl, 3")
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Builds an iDateInserter with today's date and runs its Insert_iDate; the daily check
        ''' calls this just before ProverkaPrav.
        ''' </summary>
        Public Sub Inserting_iDate()
            Dim Insert_iDate As SmartTools.Registry.Zapischik.iDateInserter
            Insert_iDate = New SmartTools.Registry.Zapischik.iDateInserter("SOFTWARE\lns\power", "settings", Today, "ControlPanel\azdf", "WM", 10)
            Insert_iDate.Insert_iDate()
        End Sub

        ''' <summary>
        ''' Sets PermitWork and regInfoStr from w.TsiCupleno: 1 permits work, 3 refuses it and shows
        ''' the expiry message and the About form, and 2 decides from w.iDte. Any other value leaves
        ''' both fields unchanged.
        ''' </summary>
        Public Sub ProverkaPrav()
            Dim w As SmartTools.Registry.Prover
            w = New SmartTools.Registry.Prover("SOFTWARE\wUtils\Set", "klm", "SOFTWARE\lns\power", "settings", 10, "ControlPanel\azdf", "WM")
            Select Case w.TsiCupleno
                Case 1
                    PermitWork = True
                    regInfoStr = "Registered software"
                Case 2
                    If CLng(10 - DateDiff(DateInterval.Day, w.iDte, Today())) > 10 Then
                        PermitWork = False
                        regInfoStr = "Trial period expired"
                        MessageBox.Show("The trial period has expired. Please register.", "SMT", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
                        Dim FrmAb As FrmAbout
                        FrmAb = New FrmAbout()
                        FrmAb.ShowDialog()
                    Else
                        PermitWork = True
                        PermitWork = True
                        ' Days left is 10 minus the days elapsed since w.iDte; for example, 3 days
                        ' after it the text reads "7 days left in the trial period".
                        regInfoStr = CStr(CLng(10 - DateDiff(DateInterval.Day, w.iDte, Today()))) & " days left in the trial period"

                    End If
                Case 3
                    PermitWork = False
                    regInfoStr = "Trial period expired"
                    MessageBox.Show("The trial period has expired. Please register.", "SMT", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
                    Dim FrmAb As FrmAbout
                    FrmAb = New FrmAbout()
                    FrmAb.ShowDialog()
            End Select
        End Sub

        ''' <summary>
        ''' The licence check runs at most once per calendar day; ActiveDate starts at its default
        ''' value, so the first show or focus always runs it.
        ''' </summary>
        Private Sub FrmMain_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.GotFocus, MyBase.Activated, MyBase.Shown
            ' Once PermitWork is False this returns immediately, so the close below runs only when
            ' this call's own ProverkaPrav set it to False.
            If PermitWork = False Then Exit Sub
            If ActiveDate <> Now().Date() Then
                Inserting_iDate()
                ProverkaPrav()
                ' ActiveDate moves forward only when the check permits work.
                If PermitWork = True Then
                    ActiveDate = Now.Date()
                End If
            End If
            'AFTER ALL CHECK WORK PERMIT ==> FALSE - EXIT PROGRAMM
            If PermitWork = False Then
                AllowClose = True
                Close()
            End If

        End Sub

#Region "enums"
        ''' <summary>
        ''' Separate from OpenNETCF.Win32.Core.ACLineStatus, which UpdateMainBattery uses for its AC
        ''' test.
        ''' </summary>
        Private Enum ACLineStatus
            Plugged = 0
            Unplugged = 1
        End Enum

        ''' <summary>
        ''' Percent is the zero value, so SizeSwitch starts in percent mode until BtnMB is pressed.
        ''' </summary>
        Private Enum SizeType
            Percent = 0
            Megabytes = 1
        End Enum
#End Region
#End Region
    End Class
End Namespace
