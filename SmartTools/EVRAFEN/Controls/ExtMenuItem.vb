Namespace SmartTools.EVRAFEN.Controls
''' <summary>
''' Следует на один уровень выше обычного MenuItem
''' </summary>
''' <remarks></remarks>
Public Class ExtMenuItem
    Inherits MenuItem
    ''' <summary>
    ''' This number is fixed at construction and passed with every click. OnClick does not call the
    ''' base method, so only ItemClick fires, not Click.
    ''' </summary>
    Private iID As Integer
    ''' <summary>
    ''' Номер пункта
    ''' </summary>
    ''' <remarks></remarks>
    Public Event ItemClick(ByVal ID As Integer)
    ''' <summary>
    ''' Подменю
    ''' </summary>
    ''' <param name="ID">номер пункта</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal ID As Integer)
        iID = ID
    End Sub
    ''' <summary>
    ''' Перекрытие родительского метода
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnClick(ByVal e As System.EventArgs)
        'при клике на пункте - вызываем событие
        RaiseEvent ItemClick(iID)

    End Sub

End Class
End Namespace
