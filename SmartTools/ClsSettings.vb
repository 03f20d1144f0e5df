' Holds two pieces: ComboLabel, a control that paints its text followed by a small down-pointing
' triangle, and ClsSettings, which exposes five Boolean flags stored as "True" or "False" strings
' under one registry key. ComboLabel redraws through its own Graphics whenever it is painted or
' its text changes. ClsSettings keeps no state between calls: each getter queries the registry
' afresh and each setter writes straight back. The constructor runs key creation for that path
' before any property is used.
Namespace SmartTools
Public Class ComboLabel
    Inherits System.Windows.Forms.Control
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Both Paint and TextChanged go to Draw, so a text change is drawn immediately instead of only
    ''' on the next paint.
    ''' </summary>
    Private Sub ComboLabel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        Draw()
    End Sub

    Private Sub ComboLabel_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.TextChanged
        Draw()
    End Sub

    ''' <summary>
    ''' Draws through a Graphics from CreateGraphics rather than the one in PaintEventArgs, which is
    ''' what lets the TextChanged handler call it too; that Graphics is disposed at the end.
    ''' </summary>
    Private Sub Draw()
        Dim g As Graphics
        'General area
        g = CreateGraphics()
        ' The whole client area is filled with BackColor first so the previous text does not show
        ' under the new text.
        g.FillRectangle(New SolidBrush(BackColor), 0, 0, Width, Height)
        'Draw String
        g.DrawString(Text, Font, New SolidBrush(ForeColor), 0, 1)
        'Draw down arrow
        Dim p() As Point
        ' Blanks a 9-pixel strip at the right edge, starting at x = Width - 9, covering any text
        ' that ran into the arrow's space.
        g.FillRectangle(New SolidBrush(BackColor), Width - 1 - 8, 0, 9, Height)
        ' The Single width from MeasureString is converted to Integer on assignment.
        Dim w As Integer = g.MeasureString(Text, Font).Width
        Dim L As Integer
        'Border (With screen fix)
        If w > Width - 8 Then L = Width - 8 Else L = w + 4
        ' A triangle 7 pixels wide along y = 6 with its tip 4 pixels lower at (L + 3, 10), so it
        ' points down.
        p = New Point() {New Point(L, 6), New Point(L + 7, 6), New Point(L + 3, 10)}
        g.FillPolygon(New SolidBrush(ForeColor), p)

        g.Dispose()
    End Sub
End Class
''' <summary>
''' Each setting is a string value, "True" or "False", under the Settings key in HKEY_LOCAL_MACHINE.
''' </summary>
Public Class ClsSettings
    ''' <summary>
    ''' Runs CreateNewKey for the same Settings path that every property below reads and writes,
    ''' each time an instance is made.
    ''' </summary>
    Public Sub New()
        SmartTools.Registry.RegistryModule.CreateNewKey(SmartTools.Registry.RegistryModule.HKEY_LOCAL_MACHINE, "Software\EVRAFEN\SMT\Settings")
    End Sub
    ''' <summary>
    ''' Each backing field is overwritten by its getter on every read and never returned without a
    ''' fresh registry query, so it caches nothing.
    ''' </summary>
    Private wOfficon As Boolean
    Public Property ShowOffIcon() As Boolean
        Get
            ' Only a query result equal to "True" yields True; every other result yields False.
            If SmartTools.Registry.RegistryModule.QueryValue(SmartTools.Registry.RegistryModule.HKEY_LOCAL_MACHINE, "Software\EVRAFEN\SMT\Settings", "ShowOFFicon") = "True" Then
                wOfficon = True
            Else
                wOfficon = False
            End If
            Return wOfficon
        End Get
        Set(ByVal Value As Boolean)
            ' Writes the same two strings the getter tests for, as REG_SZ, so a value set here
            ' reads back unchanged.
            Dim setval As String
            If Value = False Then
                setval = "False"
            Else
                setval = "True"
            End If
            SmartTools.Registry.RegistryModule.SetKeyValue(SmartTools.Registry.RegistryModule.HKEY_LOCAL_MACHINE, "Software\EVRAFEN\SMT\Settings", "ShowOFFicon", setval, SmartTools.Registry.RegistryModule.REG_SZ)
        End Set
    End Property
    Private wReseticon As Boolean
    Public Property ShowResetIcon() As Boolean
        Get
            ' Same read rule as ShowOffIcon, under the value name ShowReseticon; the setter writes
            ' to that same name.
            If SmartTools.Registry.RegistryModule.QueryValue(SmartTools.Registry.RegistryModule.HKEY_LOCAL_MACHINE, "Software\EVRAFEN\SMT\Settings", "ShowReseticon") = "True" Then
                wReseticon = True
            Else
                wReseticon = False
            End If
            Return wReseticon
        End Get
        Set(ByVal Value As Boolean)
            Dim setval As String
            If Value = False Then
                setval = "False"
            Else
                setval = "True"
            End If
            SmartTools.Registry.RegistryModule.SetKeyValue(SmartTools.Registry.RegistryModule.HKEY_LOCAL_MACHINE, "Software\EVRAFEN\SMT\Settings", "ShowReseticon", setval, SmartTools.Registry.RegistryModule.REG_SZ)
        End Set
    End Property
    Private wStorageicon As Boolean
    Public Property ShowStorageIcon() As Boolean
        Get
            ' Same pattern again, under the value name ShowStorageicon.
            If SmartTools.Registry.RegistryModule.QueryValue(SmartTools.Registry.RegistryModule.HKEY_LOCAL_MACHINE, "Software\EVRAFEN\SMT\Settings", "ShowStorageicon") = "True" Then
                wStorageicon = True
            Else
                wStorageicon = False
            End If
            Return wStorageicon
        End Get
        Set(ByVal Value As Boolean)
            Dim setval As String
            If Value = False Then
                setval = "False"
            Else
                setval = "True"
            End If
            SmartTools.Registry.RegistryModule.SetKeyValue(SmartTools.Registry.RegistryModule.HKEY_LOCAL_MACHINE, "Software\EVRAFEN\SMT\Settings", "ShowStorageicon", setval, SmartTools.Registry.RegistryModule.REG_SZ)
        End Set
    End Property
    Private wMemoryicon As Boolean
    Public Property ShowMemoryIcon() As Boolean
        Get
            ' Same pattern again, under the value name ShowMemoryicon.
            If SmartTools.Registry.RegistryModule.QueryValue(SmartTools.Registry.RegistryModule.HKEY_LOCAL_MACHINE, "Software\EVRAFEN\SMT\Settings", "ShowMemoryicon") = "True" Then
                wMemoryicon = True
            Else
                wMemoryicon = False
            End If
            Return wMemoryicon
        End Get
        Set(ByVal Value As Boolean)
            Dim setval As String
            If Value = False Then
                setval = "False"
            Else
                setval = "True"
            End If
            SmartTools.Registry.RegistryModule.SetKeyValue(SmartTools.Registry.RegistryModule.HKEY_LOCAL_MACHINE, "Software\EVRAFEN\SMT\Settings", "ShowMemoryicon", setval, SmartTools.Registry.RegistryModule.REG_SZ)
        End Set
    End Property
    Private wFirstLoad As Boolean
    Public Property FirstLoad() As Boolean
        Get
            ' FirstLoad reads as False for any stored text other than "True".
            If SmartTools.Registry.RegistryModule.QueryValue(SmartTools.Registry.RegistryModule.HKEY_LOCAL_MACHINE, "Software\EVRAFEN\SMT\Settings", "FirstLoad") = "True" Then
                wFirstLoad = True
            Else
                wFirstLoad = False
            End If
            Return wFirstLoad
        End Get
        Set(ByVal Value As Boolean)
            Dim setval As String
            If Value = False Then
                setval = "False"
            Else
                setval = "True"
            End If
            SmartTools.Registry.RegistryModule.SetKeyValue(SmartTools.Registry.RegistryModule.HKEY_LOCAL_MACHINE, "Software\EVRAFEN\SMT\Settings", "FirstLoad", setval, SmartTools.Registry.RegistryModule.REG_SZ)
        End Set
    End Property

End Class
End Namespace
