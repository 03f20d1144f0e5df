' A small dialog whose caller supplies the message, the button pair and the screen rectangle, then
' reads the public wDlgResult after it closes. The constructor only stores these values; OnLoad,
' which runs once the handle exists, applies the bounds and border style and sets the button
' captions and message text. Each button maps to a result according to the same ButtonsType, and
' Paint draws an embedded image beside the message.
Namespace SmartTools.Messaging
Public Class DlgAdv
    Enum MessageType
        Question
        Alert
        Inform
    End Enum
    Enum ButtonsType
        OK_Cancel
        Yes_NO
    End Enum
    Enum DlgResult
        OK
        Yes
        Cancel
        No
    End Enum
    Dim asm As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
    ''' <summary>
    ''' Starts as OK, the enum's zero value, so a dialog closed without either button reports OK.
    ''' </summary>
    Public wDlgResult As DlgResult
    Dim wMessageType As MessageType
    Dim wButtonsType As ButtonsType
    Dim wBounds As System.Drawing.Rectangle
    Dim wText As String

    Public Sub New(ByVal MessageType As MessageType, ByVal Text As String, ByVal ButtonsType As ButtonsType, ByVal Bounds As System.Drawing.Rectangle)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        wMessageType = MessageType
        wText = Text
        wButtonsType = ButtonsType
        wBounds = Bounds
    End Sub
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        ' This form's own window is moved to the bounds given to the constructor.
        Dim hwnd As System.IntPtr = Me.Handle
        OpenNETCF.Win32.Win32Window.SetWindowPos(hwnd, CType(-3, OpenNETCF.Win32.Win32Window.SetWindowPosZOrder), wBounds.X, wBounds.Y, wBounds.Width, wBounds.Height, _
            CType(&H200, OpenNETCF.Win32.Win32Window.SetWindowPosFlags))
        Dim windowStyle As OpenNETCF.Win32.Win32Window.WindowStyle
        windowStyle = OpenNETCF.Win32.Win32Window.WindowStyle.WS_BORDER Or OpenNETCF.Win32.Win32Window.WindowStyle.WS_CAPTION
        OpenNETCF.Win32.Win32Window.SetWindowStyle(hwnd, windowStyle)

        ' OK_Cancel gives the captions OK and Cancel, and Yes_NO gives Yes and No; the click
        ' handlers below use the same switch to pick the matching result.
        Select Case wButtonsType
            Case ButtonsType.OK_Cancel
                BtnOK.Text = "OK"
                BtnCancel.Text = "Cancel"
            Case ButtonsType.Yes_NO
                BtnOK.Text = "Yes"
                BtnCancel.Text = "No"
        End Select
        LblMessage.Text = wText
    End Sub

    Private Sub BtnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOK.Click
        Select Case wButtonsType
            Case ButtonsType.OK_Cancel
                Me.wDlgResult = DlgResult.OK
            Case ButtonsType.Yes_NO
                wDlgResult = DlgResult.Yes
        End Select
        Me.Close()
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCancel.Click
        Select Case wButtonsType
            Case ButtonsType.OK_Cancel
                Me.wDlgResult = DlgResult.Cancel
            Case ButtonsType.Yes_NO
                wDlgResult = DlgResult.No
        End Select
        Me.Close()
    End Sub

    Private Sub DlgAdv_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        ' The resource name must match an embedded resource in this assembly; the stream and
        ' bitmap are recreated and disposed on each paint, and the image is drawn at (8, 24).
        Using stream As IO.Stream = asm.GetManifestResourceStream("SmartTools.voskl.gif"), image As New System.Drawing.Bitmap(stream)
            e.Graphics.DrawImage(image, 8, 24)
        End Using
    End Sub
End Class
End Namespace
