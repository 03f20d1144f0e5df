Option Strict On

Namespace SmartTools.DeviceInfo
''' <summary>
''' Draws a vertical gauge into a private bitmap and copies it onto a caller's Graphics. The whole
''' bar gets GradesColor, then evenly spaced stripes of GradesAltColor, then the unfilled top part
''' is covered with FillColor. The visible level therefore rises from the bottom as
''' ActualNumberOfGrades approaches TotalNumberOfGrades.
''' </summary>
Public Class vProgressBar
    ''' <summary>
    ''' Left and Top only set where Refresh places the bitmap. Width and Height drive the drawing,
    ''' but the bitmap keeps the size given to the constructor, so changing them later does not
    ''' resize it.
    ''' </summary>
    Public Left As Integer
    Public Top As Integer
    Public Width As Integer
    Public Height As Integer

    ''' <summary>
    ''' Off-screen image, redrawn completely on every Refresh.
    ''' </summary>
    Private _RectAll As Bitmap


    Private wTotalNumberOfGrades As Integer
    Private wActualNumberOfGrades As Integer
    Private wGradesColor As Color
    ''' <summary>
    ''' The constructor gives this no value, so it stays the empty Color until a caller sets
    ''' GradesAltColor.
    ''' </summary>
    Private wGradesAltColor As Color
    Private wContourColor As Color
    Private wFillColor As Color

    ''' <summary>
    ''' Arguments come in width, height, top, left order; note that top precedes left.
    ''' </summary>
    Public Sub New(ByVal wWidth As Integer, ByVal wHeight As Integer, ByVal wTop As Integer, ByVal wLeft As Integer)


        _RectAll = New Bitmap(wWidth, wHeight) ' Image
        Me.Height = wHeight
        Me.Width = wWidth
        '--------------------------------------------------------------------

        Me.Left = wLeft

        Me.Top = wTop
        '--------------------------------------------------------------------
        wGradesColor = Color.Blue
        wContourColor = Color.Black
        wFillColor = Color.Silver

    End Sub


    Private Sub PaintControl()
        Dim Gr As Graphics

        Gr = Graphics.FromImage(_RectAll)
        '--------------------------------------------------------------------

        Dim wGradesAll As Integer = CInt(Me.Height / 10) ' Aici se stabileste cate nuante de albastru
        Dim wGradesNr As Integer
        Dim wGradesRect As Rectangle
        '--------------------------------------------------------------------
        Dim WholeBar As Rectangle = New Rectangle(0, 0, Me.Width, Me.Height)
        ' The unfilled height is Height minus the filled share. With Height 100, Total 20 and
        ' Actual 5, each grade is 5 px, so 100 - 25 = 75: the top 75 px get FillColor and the
        ' bottom 25 keep the stripes. TotalNumberOfGrades must be positive; with zero the quotient
        ' is infinite or NaN and CInt throws, outside Refresh's Try.
        Dim EmptyBar As Rectangle = New Rectangle(0, 0, Me.Width, _
                                   CInt(Me.Height - (Me.Height / Me.TotalNumberOfGrades) * Me.ActualNumberOfGrades))
        Gr.FillRectangle(New SolidBrush(Me.GradesColor), WholeBar)

        '--------------------------------------------------------------------
        wGradesRect = New Rectangle(2, 0, Me.Width - 4, 8)
        For wGradesNr = 1 To wGradesAll
            Gr.FillRectangle(New SolidBrush(Me.GradesAltColor), wGradesRect)
            wGradesRect.Y = wGradesRect.Y + 10
        Next
        '--------------------------------------------------------------------
        Gr.FillRectangle(New SolidBrush(Me.FillColor), EmptyBar)
        ' Width-1 and Height-1 keep the one-pixel outline inside the bitmap, whose last column and
        ' row are at Width-1 and Height-1.
        Gr.DrawRectangle(New Pen(Me.ContourColor), WholeBar.X, WholeBar.Y, WholeBar.Width - 1, WholeBar.Height - 1)
        Gr.Dispose()
    End Sub
    ''' <summary>
    ''' Repaints the bitmap, then copies it at (Left, Top). Only the copy is guarded, and a failure
    ''' there shows a message box; errors raised while painting reach the caller.
    ''' </summary>
    Public Sub Refresh(ByVal wGraphics As Graphics)
        Me.PaintControl()
        Try
            wGraphics.DrawImage(_RectAll, Me.Left, Me.Top)
        Catch ex As Exception
            MessageBox.Show("Refresh - " & ex.Message)
        End Try
    End Sub

    Public Property FillColor() As Color
        Get
            Return wFillColor
        End Get
        Set(ByVal Value As Color)
            wFillColor = Value
        End Set
    End Property


    Public Property ContourColor() As Color
        Get
            Return wContourColor
        End Get
        Set(ByVal Value As Color)
            wContourColor = Value
        End Set
    End Property

    Public Property GradesColor() As Color
        Get
            Return wGradesColor
        End Get
        Set(ByVal Value As Color)
            wGradesColor = Value
        End Set
    End Property

    Public Property GradesAltColor() As Color
        Get
            Return wGradesAltColor
        End Get
        Set(ByVal Value As Color)
            wGradesAltColor = Value
        End Set
    End Property


    Public Property TotalNumberOfGrades() As Integer
        Get
            Return wTotalNumberOfGrades
        End Get
        Set(ByVal Value As Integer)
            wTotalNumberOfGrades = Value
        End Set
    End Property
    Public Property ActualNumberOfGrades() As Integer
        Get
            Return wActualNumberOfGrades
        End Get
        Set(ByVal Value As Integer)
            wActualNumberOfGrades = Value
        End Set
    End Property

End Class


''' <summary>
''' Draws a pie-style gauge: a filled circle with a GradesColor sector covering ActualNumberOfGrades
''' / TotalNumberOfGrades of a full turn. The sector starts at the left edge and sweeps clockwise
''' through the top.
''' </summary>
Public Class RoundDiagram
    Public Left As Integer
    Public Top As Integer
    Public Width As Integer
    Public Height As Integer

    Private _RectAll As Bitmap

    Private wTotalNumberOfGrades As Integer
    Private wActualNumberOfGrades As Integer
    Private wGradesColor As Color
    Private wContourColor As Color
    Private wFillColor As Color

    Public Sub New(ByVal wDiametre As Integer, ByVal wTop As Integer, ByVal wLeft As Integer)
        _RectAll = New Bitmap(wDiametre, wDiametre) ' Image
        ' These are one less than the bitmap side, so the ellipse drawn from 0 to Width stays on
        ' the bitmap.
        Me.Height = wDiametre - 1
        Me.Width = wDiametre - 1
        Me.Left = wLeft
        Me.Top = wTop
        wGradesColor = Color.Blue
        wContourColor = Color.Black
        wFillColor = Color.Pink
    End Sub

    Private Sub PaintControl()

        Dim wPresentAngle As Double  ' Stabileste unghiurile in grade - vectorVert - punctReper - punctCurent
        Dim wFullAngle As Double


        ' Only this point's Y is used; it supplies the centre's vertical coordinate.
        Dim wHorizontalFrom As Point = New Point(0, CInt((0 + Me.Height) / 2))

        Dim wHorizontalTo As Point = New Point(CInt((0 + Me.Width) / 2), wHorizontalFrom.Y)

        ' Sector size in degrees: Total 4 and Actual 1 give 90. With Actual 0 the polygon holds
        ' only the leftmost point and the centre, so it encloses no area.
        wFullAngle = 360 / Me.TotalNumberOfGrades * Me.wActualNumberOfGrades
        ' CInt(wFullAngle + 1) is the upper index, so 90 degrees gives indices 0..91: one rim
        ' point for each whole degree from 0 to 90, plus a last slot for the centre. A fractional
        ' angle such as 51.43 gives bound 52, and so rim points 0..51.
        Dim wPoints(CInt(wFullAngle + 1)) As Point

        ' Closing the polygon at the centre makes it a pie slice rather than a chord segment.
        wPoints(UBound(wPoints)) = wHorizontalTo

        Dim wRadians As Double   '   Valoarea unghiului in radiani
        Dim wProj As Double   'Proiectia punctului curent pe axa orizontala - vezi geometria analitica
        Dim wIntX As Double
        Dim wIntY As Double


        For wCount As Integer = 0 To UBound(wPoints) - 1
            wPresentAngle = CDbl(wCount)

            ' The constant is pi/180, converting 90 minus the angle to radians. The cosine of that
            ' equals the sine of the angle, so wProj is the rim point's vertical distance from the
            ' centre.
            wRadians = 0.017453292519943295 * (180 - (90 + wPresentAngle))
            wProj = Math.Abs(Me.Width / 2 * Math.Cos(wRadians))

            ' The horizontal offset is sqrt(r^2 - wProj^2), which equals |r cos a|. Between 90 and
            ' 270 degrees the point lies right of the centre, otherwise left. The radius comes
            ' from Width/2 only, relying on the square bitmap.
            If wPresentAngle > 90 And wPresentAngle < 270 Then
                wIntX = wHorizontalTo.X + Math.Pow(Math.Pow(Me.Width / 2, 2) - Math.Pow(wProj, 2), 0.5)
            Else
                wIntX = wHorizontalTo.X - Math.Pow(Math.Pow(Me.Width / 2, 2) - Math.Pow(wProj, 2), 0.5)
            End If

            ' Up to 180 degrees the point lies above the centre, since screen Y grows downward.
            ' For example, with r = 50 and a = 30, wProj = 25 and the offset is about 43.3, giving
            ' roughly (7, 25). An angle of 0 gives the leftmost point, 90 the top and 180 the
            ' right.
            If wPresentAngle <= 180 Then
                wIntY = wHorizontalTo.Y - wProj
            Else
                wIntY = wHorizontalTo.Y + wProj
            End If

            wPoints(wCount) = New Point(CInt(wIntX), CInt(wIntY))
        Next

        Dim Gr As Graphics = Graphics.FromImage(_RectAll)

        Dim Elipsa As Rectangle = New Rectangle(0, 0, Me.Width, Me.Height)

        Dim RectGradMaxim As Rectangle = New Rectangle(0, 0, Me.Width + 1, Me.Height + 1)

        ' Clears the whole bitmap (Width+1 by Height+1) to white, so the previous frame's sector
        ' cannot show through.
        Gr.FillRectangle(New SolidBrush(Color.White), RectGradMaxim)


        ' Order matters: the circle goes over the background, the sector over the circle, and the
        ' outline last so the sector edge does not cover it.
        Gr.FillEllipse(New SolidBrush(Me.FillColor), Elipsa)
        Gr.FillPolygon(New SolidBrush(Me.GradesColor), wPoints)
        Gr.DrawEllipse(New Pen(Me.ContourColor), Elipsa)


        Gr.Dispose()


    End Sub
    ''' <summary>
    ''' Repaints fully before each copy; as in the bar, only DrawImage is inside the Try.
    ''' </summary>
    Public Sub Refresh(ByVal wGraphics As Graphics)
        Me.PaintControl()
        Try
            wGraphics.DrawImage(_RectAll, Me.Left, Me.Top)

        Catch ex As Exception
            MessageBox.Show("Refresh - " & ex.Message)
        End Try
    End Sub

    Public Property FillColor() As Color
        Get
            Return wFillColor
        End Get
        Set(ByVal Value As Color)
            wFillColor = Value
        End Set
    End Property

    Public Property ContourColor() As Color
        Get
            Return wContourColor
        End Get
        Set(ByVal Value As Color)
            wContourColor = Value
        End Set
    End Property

    Public Property GradesColor() As Color
        Get
            Return wGradesColor
        End Get
        Set(ByVal Value As Color)
            wGradesColor = Value
        End Set
    End Property
    Public Property TotalNumberOfGrades() As Integer
        Get
            Return wTotalNumberOfGrades
        End Get
        Set(ByVal Value As Integer)
            wTotalNumberOfGrades = Value
        End Set
    End Property
    Public Property ActualNumberOfGrades() As Integer
        Get
            Return wActualNumberOfGrades
        End Get
        Set(ByVal Value As Integer)
            wActualNumberOfGrades = Value
        End Set
    End Property

End Class
End Namespace
