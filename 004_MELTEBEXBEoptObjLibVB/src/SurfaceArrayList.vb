' Keeps a list of surfaces that can be deep-copied one surface at a time, and resized like ReDim
' with or without Preserve.
Imports System.Collections.Generic

Public Class SurfaceArrayList
    Inherits System.Collections.Generic.List(Of Surface)
    Public Sub New()
        MyBase.New()
    End Sub
    Public Function DeepClone() As SurfaceArrayList
        Dim new_List As New SurfaceArrayList()
        For i As Integer = 0 To Count - 1
            new_List.Add(Me.Item(i).DeepClone())
        Next
        Return new_List
    End Function
    Public Sub Resize(ByVal newSize As Integer, ByVal preserve As Boolean)
        ' Without preserve, the list is cleared and refilled with newSize new surfaces, and a size
        ' of zero or less leaves it empty.
        If Not preserve Then
            Me.Clear()
            For j = 1 To newSize
                Dim tempSurface As New Surface
                Me.Add(tempSurface)
            Next
        Else
            If newSize < Me.Count Then
                Me.RemoveRange(newSize, Me.Count - newSize)
            ElseIf newSize > Me.Count Then
                ' The loop bound is evaluated once, so with Count 2 and newSize 5 exactly three
                ' surfaces are added even though Count grows inside the loop.
                For j = 1 To newSize - Me.Count
                    Dim tempSurface As New Surface
                    Me.Add(tempSurface)
                Next
            End If
        End If
    End Sub
End Class
