Imports System.IO
Imports System.Reflection
Imports MHCF.Utils

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A fresh device for each test (registry file and device-state file of the stand-ins), a way to
''' answer the modal dialogs the tool opens, and access to the forms' private parts.
''' </summary>
Public Module Harness
    Public Const DefaultState As String = "MainBattery=80" & vbLf & "BackupBattery=30" & vbLf & "ACLine=1" & vbLf &
        "ObjectStoreMB=120" & vbLf & "ObjectStoreFreeMB=30" & vbLf & "MemoryMB=64" & vbLf & "MemoryFreeMB=16" & vbLf &
        "Card=Storage Card;256;64" & vbLf & "Card=SD Card;1024;512" & vbLf
    Public ReadOnly Messages As New List(Of String)
    Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic

    Public Sub NewDevice(Optional ByVal state As String = DefaultState)
        Environment.SetEnvironmentVariable("COREDLL_REGISTRY", Path.GetTempFileName())
        Environment.SetEnvironmentVariable("DEVICE_STATE", Path.GetTempFileName())
        SetState(state)
        Messages.Clear()
        SmartTools.General.PermitWork = True
        SmartTools.General.FrProc = Nothing
        SmartTools.General.Settings = New SmartTools.ClsSettings
    End Sub

    Public Sub SetState(ByVal state As String)
        File.WriteAllText(Environment.GetEnvironmentVariable("DEVICE_STATE"), state)
    End Sub

    ''' <summary>A field, or a WithEvents field (a property in VB).</summary>
    Public Function GetField(ByVal target As Object, ByVal name As String) As Object
        Dim field = target.GetType().GetField(name, Flags)
        If field Is Nothing Then Return target.GetType().GetProperty(name, Flags).GetValue(target)
        Return field.GetValue(target)
    End Function

    Public Sub SetField(ByVal target As Object, ByVal name As String, ByVal value As Object)
        target.GetType().GetField(name, Flags).SetValue(target, value)
    End Sub

    Public Function CallPrivate(ByVal target As Object, ByVal name As String, ByVal ParamArray args() As Object) As Object
        Return target.GetType().GetMethod(name, Flags).Invoke(target, args)
    End Function

    ''' <summary>The WinForms NotifyIcon under a MHCF tray icon field of the form.</summary>
    Public Function Tray(ByVal form As Object, ByVal field As String) As System.Windows.Forms.NotifyIcon
        Return DirectCast(GetField(GetField(form, field), "_icon"), System.Windows.Forms.NotifyIcon)
    End Function

    ''' <summary>A user's click on a tray icon.</summary>
    Public Sub ClickTray(ByVal form As Object, ByVal field As String)
        GetType(System.Windows.Forms.NotifyIcon).GetMethod("OnClick", Flags).Invoke(Tray(form, field), New Object() {EventArgs.Empty})
    End Sub

    Public Sub Pump(Optional ByVal ms As Integer = 300)
        Dim until As Date = Now.AddMilliseconds(ms)
        Do While Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    ''' <summary>
    ''' While the result is not disposed, each message box that opens is answered with `answer` and
    ''' its text kept in Messages; any other modal form is handed to `other`.
    ''' </summary>
    Public Function Answering(ByVal answer As DialogResult, Optional ByVal other As Action(Of Form) = Nothing) As IDisposable
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                       If f.GetType().Name = "MessageBoxForm" AndAlso f.Visible Then
                                           Messages.Add(CStr(GetField(f, "msgbox_text")))
                                           Dim buttons() As Button = CType(GetField(f, "buttons"), Button())
                                           Dim pick As Button = buttons.FirstOrDefault(Function(b) b IsNot Nothing AndAlso b.Text.Replace("&", "") = answer.ToString())
                                           If pick Is Nothing Then pick = buttons(0)
                                           pick.PerformClick()
                                       ElseIf f.Modal AndAlso f.Visible AndAlso other IsNot Nothing Then
                                           other(f)
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Return timer
    End Function

    ''' <summary>For Answering: each other modal form's title goes into `titles`, and the form is closed.</summary>
    Public Function ClosingInto(ByVal titles As List(Of String)) As Action(Of Form)
        Return Sub(f As Form)
                   titles.Add(f.Text)
                   f.Close()
               End Sub
    End Function

    ''' <summary>Starts the tool as FrmMain.Main does, without a message loop of its own.</summary>
    Public Function StartTool() As SmartTools.FrmMain
        Dim main As New SmartTools.FrmMain
        main.Show()
        Pump()
        Return main
    End Function

    ''' <summary>File/Exit without the question: tray icons removed, form closed.</summary>
    Public Sub ExitTool(ByVal main As SmartTools.FrmMain)
        StopTimer(main)
        SetField(main, "AllowClose", True)
        main.Close()
        main.Dispose()
        If SmartTools.General.FrProc IsNot Nothing Then SmartTools.General.FrProc.Dispose()
    End Sub

    ''' <summary>The 6 s timer would go on after the test (the program ends with its window).</summary>
    Public Sub StopTimer(ByVal main As SmartTools.FrmMain)
        DirectCast(GetField(main, "MT"), Timer).Stop()
    End Sub

    ''' <summary>Runs `action` with this process's stderr (where libcoredll reports) sent to a file; returns what was written.</summary>
    Public Function NativeStderr(ByVal action As Action) As String
        Dim file As String = Path.GetTempFileName()
        Dim saved As Integer = dup(2)
        Dim fd As Integer = open(file, 1)
        dup2(fd, 2)
        Try
            action()
        Finally
            dup2(saved, 2)
            close(fd)
            close(saved)
        End Try
        Return IO.File.ReadAllText(file)
    End Function

    Declare Function dup Lib "libc" (ByVal fd As Integer) As Integer
    Declare Function dup2 Lib "libc" (ByVal fd As Integer, ByVal fd2 As Integer) As Integer
    Declare Function open Lib "libc" (ByVal path As String, ByVal flags As Integer) As Integer
    Declare Function close Lib "libc" (ByVal fd As Integer) As Integer
End Module
