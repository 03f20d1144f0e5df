' Exposes device status through OpenNETCF (object store size, physical memory and battery power)
' and provides two owner-drawn controls. Storage and Memory query the system again on every
' property read, while Battery works from a power-status snapshot taken in its constructor and
' refreshed only when Update is called. AdvancedButton paints either flat colours or assigned
' bitmaps, depending on a pressed flag that its mouse handlers toggle. ClsBatMemBar paints three
' embedded 16x16 icons in a row, treating each icon's top-left pixel colour as transparent.
Imports System.Drawing.Imaging

Namespace SmartTools


Namespace DeviceInfo
Public Class Storage

    Private wFreeStorage As Integer
    Private wTotalStorage As Integer

    ''' <summary>
    ''' The property is declared without As, so it returns Object. Each read queries the object
    ''' store again, and the backing field only holds the last value read.
    ''' </summary>
    Public ReadOnly Property FreeStorage()
        Get
            wFreeStorage = OpenNETCF.IO.ObjectStoreInformation.GetStoreInformation.FreeSize
            Return wFreeStorage
        End Get
    End Property

    Public ReadOnly Property TotalStorage()
        Get
            wTotalStorage = OpenNETCF.IO.ObjectStoreInformation.GetStoreInformation.StoreSize
            Return wTotalStorage
        End Get
    End Property

End Class

Public Class Memory

    Private wFreeMemory As Integer
    Private wTotalMemory As Integer
    ''' <summary>
    ''' Both memory properties share this field, and each read overwrites it with a fresh
    ''' GlobalMemoryStatus result.
    ''' </summary>
    Dim wStatus As OpenNETCF.Win32.Core.MemoryStatus

    Public ReadOnly Property FreeMemory()
        Get
            wStatus = OpenNETCF.Win32.Core.GlobalMemoryStatus
            wFreeMemory = wStatus.AvailablePhysical
            Return wFreeMemory
        End Get
    End Property

    Public ReadOnly Property TotalMemory()
        Get
            wStatus = OpenNETCF.Win32.Core.GlobalMemoryStatus
            wTotalMemory = wStatus.TotalPhysical
            Return wTotalMemory
        End Get
    End Property

End Class

Public Class Battery

    ''' <summary>
    ''' This initial value is replaced at once by the constructor. After that, every property reads
    ''' this snapshot, so values stay stale until Update is called.
    ''' </summary>
    Dim PowerStatus As OpenNETCF.Win32.Core.SystemPowerStatus = New OpenNETCF.Win32.Core.SystemPowerStatus

    Private wBackupBatteryLife As StructBatteryLife
    Private wMainBatteryLife As StructBatteryLife
    Private wACLineStatus As OpenNETCF.Win32.Core.ACLineStatus

    Public Enum BatteryColor
        Green = 0
        Yellow = 1
        Red = 2
    End Enum

    Public Structure StructBatteryLife

        Public StringValue As String
        Public ColorValue As BatteryColor
        Public IntValue As Integer

    End Structure

    ''' <summary>
    ''' Call this before reading BackupBatteryLife, MainBatteryLife or ACLineStatus to get current
    ''' values.
    ''' </summary>
    Public Sub Update()
        PowerStatus = OpenNETCF.Win32.Core.GetSystemPowerStatusEx(True)
    End Sub

    Public Sub New()
        PowerStatus = OpenNETCF.Win32.Core.GetSystemPowerStatusEx(True)
    End Sub

    ''' <summary>
    ''' Builds the percent text, the colour band and the raw number from the snapshot. For example,
    ''' 35 gives "35%", Yellow and 35. A negative percent matches no case, so tmpColor keeps its
    ''' default of 0, which is Green. The result is a structure, so the caller receives a copy.
    ''' </summary>
    Public ReadOnly Property BackupBatteryLife() As StructBatteryLife
        Get
            wBackupBatteryLife.StringValue = String.Format("{0}%", PowerStatus.BackupBatteryLifePercent)

            Dim tmpColor As BatteryColor
            ' Backup battery bands: 50 and above is green, 20 to 49 is yellow, 0 to 19 is red.
            Select Case PowerStatus.BackupBatteryLifePercent
                Case Is >= 50
                    tmpColor = BatteryColor.Green
                Case Is >= 20
                    tmpColor = BatteryColor.Yellow
                Case Is >= 0
                    tmpColor = BatteryColor.Red
            End Select
            wBackupBatteryLife.ColorValue = tmpColor
            wBackupBatteryLife.IntValue = PowerStatus.BackupBatteryLifePercent

            Return wBackupBatteryLife
        End Get
    End Property

    ''' <summary>
    ''' This works like BackupBatteryLife but with a yellow floor of 21, so 21 gives "21%", Yellow
    ''' and 21.
    ''' </summary>
    Public ReadOnly Property MainBatteryLife() As StructBatteryLife
        Get
            wMainBatteryLife.StringValue = String.Format("{0}%", PowerStatus.BatteryLifePercent)

            Dim tmpColor As BatteryColor
            ' Main battery bands: 50 and above is green, 21 to 49 is yellow, 0 to 20 is red. For
            ' example, 20% rates red here.
            Select Case PowerStatus.BatteryLifePercent
                Case Is >= 50
                    tmpColor = BatteryColor.Green
                Case Is >= 21
                    tmpColor = BatteryColor.Yellow
                Case Is >= 0
                    tmpColor = BatteryColor.Red
            End Select
            wMainBatteryLife.ColorValue = tmpColor
            wMainBatteryLife.IntValue = PowerStatus.BatteryLifePercent

            Return wMainBatteryLife
        End Get
    End Property

    Public ReadOnly Property ACLineStatus() As OpenNETCF.Win32.Core.ACLineStatus
        Get
            wACLineStatus = PowerStatus.ACLineStatus
            Return wACLineStatus
        End Get
    End Property

End Class
End Namespace

Public Class AdvancedButton
    Inherits System.Windows.Forms.Control

    ''' <summary>
    ''' This parameterless event is raised only from OnMouseUp, after the control has repainted in
    ''' its released state.
    ''' </summary>
    Public Event Click()

    Private _Icon As Bitmap
    Private _IconOn As Bitmap
    Private _On As Boolean
    ''' <summary>
    ''' These flags become True the first time Icon or IconOn is assigned, and nothing resets them.
    ''' They choose between drawing a bitmap and drawing flat colours.
    ''' </summary>
    Private IsGraphic As Boolean
    Private IsGraphicOn As Boolean

    Public Property Icon() As Bitmap
        Get
            Return _Icon
        End Get
        Set(ByVal Value As Bitmap)
            IsGraphic = True
            _Icon = Value
        End Set
    End Property

    Public Property IconOn() As Bitmap
        Get
            Return _IconOn
        End Get
        Set(ByVal Value As Bitmap)
            IsGraphicOn = True
            _IconOn = Value
        End Set
    End Property

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        PaintControl()
    End Sub

    ''' <summary>
    ''' Draws through CreateGraphics instead of the paint arguments, so the mouse handlers can call
    ''' it outside a paint cycle. Released: red fill with a black border, or _Icon at the origin.
    ''' Pressed: blue fill with a LawnGreen border, or _IconOn. The border uses Width - 1 and Height
    ''' - 1 so it stays inside the client area.
    ''' </summary>
    Private Sub PaintControl()
        Dim g As Graphics = Me.CreateGraphics()

        If Not _On Then
            If Not IsGraphic Then
                g.FillRectangle(New SolidBrush(Color.Red), 0, 0, Me.Width, Me.Height)
                g.DrawRectangle(New Pen(Color.Black), 0, 0, Me.Width - 1, Me.Height - 1)
            Else
                g.DrawImage(_Icon, 0, 0)
            End If
        Else
            If Not IsGraphicOn Then
                g.FillRectangle(New SolidBrush(Color.Blue), 0, 0, Me.Width, Me.Height)
                g.DrawRectangle(New Pen(Color.LawnGreen), 0, 0, Me.Width - 1, Me.Height - 1)
            Else
                g.DrawImage(_IconOn, 0, 0)
            End If
        End If

        g.Dispose()
    End Sub

    ''' <summary>
    ''' Left empty so the background is never erased. Any area a bitmap does not cover keeps
    ''' whatever was drawn there before.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)

    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        _On = False
        PaintControl()
        RaiseEvent Click()
    End Sub

    ''' <summary>
    ''' Toggles the pressed flag. Because OnMouseUp always clears it, a normal press and release
    ''' shows the "on" look only while the button is held.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        If Not _On Then
            _On = True
        Else
            _On = False
        End If
        PaintControl()
    End Sub

End Class

Public Class ClsBatMemBar
    Inherits Control

    Private asm As Reflection.Assembly
    Private imAttr As System.Drawing.Imaging.ImageAttributes

    Public Sub New()
        asm = Reflection.Assembly.GetExecutingAssembly
    End Sub

    ''' <summary>
    ''' Reloads all three GIF resources on every paint. Each colour key uses pixel (0,0) as both its
    ''' lower and upper bound, so only that exact colour becomes transparent. The icons sit at x =
    ''' 2, 20 and 38: each is 16 wide with a 2-pixel gap. The resource names are fixed and are not
    ''' tied to the Battery, Memory or Storage values.
    ''' </summary>
    Private Sub PaintControl()
        Dim g As Graphics = CreateGraphics()

        Dim btBat As New System.Drawing.Bitmap(asm.GetManifestResourceStream("SmartTools.b_charged.gif"))
        imAttr = New ImageAttributes
        imAttr.SetColorKey(btBat.GetPixel(0, 0), btBat.GetPixel(0, 0))
        g.DrawImage(btBat, New Rectangle(2, 2, 16, 16), 0, 0, 16, 16, GraphicsUnit.Pixel, imAttr)
        btBat.Dispose()

        Dim btMem As New System.Drawing.Bitmap(asm.GetManifestResourceStream("SmartTools.m_green.gif"))
        imAttr = New ImageAttributes
        imAttr.SetColorKey(btMem.GetPixel(0, 0), btMem.GetPixel(0, 0))
        g.DrawImage(btMem, New Rectangle(20, 2, 16, 16), 0, 0, 16, 16, GraphicsUnit.Pixel, imAttr)
        btMem.Dispose()

        Dim btStor As New System.Drawing.Bitmap(asm.GetManifestResourceStream("SmartTools.st_green.gif"))
        imAttr = New ImageAttributes
        imAttr.SetColorKey(btStor.GetPixel(0, 0), btStor.GetPixel(0, 0))
        g.DrawImage(btStor, New Rectangle(38, 2, 16, 16), 0, 0, 16, 16, GraphicsUnit.Pixel, imAttr)
        btStor.Dispose()

        g.Dispose()
    End Sub

    ''' <summary>
    ''' Routes the control's own Paint event to PaintControl, which draws through its own Graphics
    ''' and not through e.Graphics.
    ''' </summary>
    Private Sub ClsBatMemBar_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        PaintControl()
    End Sub

End Class

End Namespace
