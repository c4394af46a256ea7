''' <summary>
''' Gives every control of a form a TabIndex in reading order: in each container, across a row
''' first (by Left), then down to the next row (by Top). Controls whose tops are at most 5 pixels
''' apart, such as a label, its box and the buttons beside it, stand in one row.
''' </summary>
Public Class TabOrderManager

    Public Enum TabScheme
        AcrossFirst
    End Enum

    Private ReadOnly container As Control

    Public Sub New(ByVal container As Control)
        Me.container = container
    End Sub

    Public Sub SetTabOrder(ByVal scheme As TabScheme)
        setOrder(container)
    End Sub

    Private Sub setOrder(ByVal parent As Control)
        Dim children As New List(Of Control)
        For Each child As Control In parent.Controls
            children.Add(child)
        Next
        children.Sort(Function(a, b) If(Math.Abs(a.Top - b.Top) > 5, a.Top.CompareTo(b.Top), a.Left.CompareTo(b.Left)))
        For i As Integer = 0 To children.Count - 1
            children(i).TabIndex = i
            setOrder(children(i))
        Next
    End Sub

End Class
