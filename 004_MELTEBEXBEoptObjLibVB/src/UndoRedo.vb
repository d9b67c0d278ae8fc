' One drawing cell's space before a change, and the set of cells one undo or redo step restores.
Public Class UndoRedoCell
    Public ReadOnly Location As Point
    Public ReadOnly LevelNum As Short
    Public ReadOnly SpaceNum As UShort

    Public Sub New(ByVal Location As Point, ByVal LevelNum As Short, ByVal SpaceNum As UShort)
        Me.Location = Location
        Me.LevelNum = LevelNum
        Me.SpaceNum = SpaceNum
    End Sub
End Class

Public Structure UndoRedoState
    Public Cells As IList(Of UndoRedoCell)
End Structure
