''' <summary>
''' Pairs a wall surface number with its own EdgeType instance, created on construction.
''' </summary>
Public Class WallEdgeType
    Public WallSurfaceNum As Short
    Public WallEdge As New EdgeType
End Class
