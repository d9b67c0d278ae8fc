' The roof-edge generator's interface and the event record of its shrinking outline.
Public Interface IEdgeGenerator
    Function GetRoofEdges(ByVal roofVertices() As RoofPoint) As EdgeType()
End Interface

' NoEvent is 0: an unset event reads as no event.
Public Enum EventTypeEnum
    NoEvent
    EdgeEvent
    SplitEvent
End Enum

Public Structure CurrEvent
    Public EventType As EventTypeEnum
    Public EdgeEventStartingVertexNum As Integer
    Public SplitEventVertexNum As Integer
    Public SplitEventVertexNumOther As Integer
    Public SplitEventEdgeStartingVertexNum As Integer
    Public SplitEventEdgeEndingVertexNum As Integer
End Structure
