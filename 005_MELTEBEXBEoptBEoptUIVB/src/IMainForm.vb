''' <summary>
''' What the drawing screens ask of the main window.
''' </summary>
Public Interface IMainForm
    Sub UpdateFinishedFloorArea(ByVal TotalFFA As Single)
    Sub UpdateDrawing()
End Interface

''' <summary>
''' The levels of the geometry screen, numbered as DrawingGeometry.ActiveLevelNum.
''' </summary>
Public Enum StoryLevels
    FND = 1
    FLR1 = 2
    FLR2 = 3
    FLR3 = 4
    FLR4 = 5
    ATTIC = 6
End Enum
