' Small helpers the geometry code shares.
Public Module Utility
    ' Copies each edge into new points; empty slots stay empty.
    Public Sub EdgeTypeArrayDeepCopy(ByVal Source() As EdgeType, ByRef Dest() As EdgeType)
        For i As Integer = 0 To UBound(Source)
            Dest(i) = If(Source(i) Is Nothing, Nothing, Source(i).EdgeTypeDeepCopy())
        Next
    End Sub

    Public Function GetSpaceTypeTypeFromString(ByVal SpaceType As Space.SpaceTypeEnum) As spacetypeType
        Return CType(SpaceType, spacetypeType)
    End Function
End Module
