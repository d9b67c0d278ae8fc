Imports System.Drawing
Imports System.Math

Imports MELTEBEX.BEopt.BEoptCommon

Partial Public Class DrawingGeometry
    Inherits DBProjectObject

#Region "Properties"

#End Region
#Region "Drawing"

    Public Sub ClearDrawing(Optional ByVal SkipUndo As Boolean = False)
        'Save in undo array
        If SkipUndo = False Then
            Dim Cells As IList(Of UndoRedoCell) = New List(Of UndoRedoCell) '1 item in this array defines information for ALL color changes in a make/save set
            For LevelNum As Short = 1 To 6
                For X As Integer = 0 To NumGridCells.X
                    For Y As Integer = 0 To NumGridCells.Y
                        ' Empty cells are left out of the undo set.
                        If spaces(GridSpaceNumStored(LevelNum, X, Y)).SpaceType <> Space.SpaceTypeEnum.EraseSpace Then 'Include changed spaces only
                            Cells.Add(New UndoRedoCell(New Point(X, Y), LevelNum, GridSpaceNumStored(LevelNum, X, Y)))
                        End If
                    Next
                Next
            Next
            SaveUndoState(Cells)
        End If

        ClearData()

        'Level must be set by a button push so all necessary conditions take place
        SetActiveLevel(2)
        UpdateFloorSensitivity()

        RenderObject_Create(True, True)

        UpdateSpacesVisibilityAndPositions()
        ' The auto-draw space numbers are reset only when no surfaces are left.
        If NumSurfaces = 0 Then
            AutoDraw_ResetLastSpaceNums()
        End If

        UpdateLevelDetails()
    End Sub
    Public Sub RecenterDrawing()
        'Re-center the layout
        If OpenProjMax.X >= 0 Then
            'Save all stories
            Dim storiesOld As UShort(,,) = New UShort(7, NumGridCells.X + 1, NumGridCells.Y + 1) {}
            For LevelNum As Short = 1 To 7
                ' Only cells inside the recorded extent are carried over; anything outside it is
                ' lost by the ReDim below.
                For X As Integer = OpenProjMin.X To OpenProjMax.X
                    For Y As Integer = OpenProjMin.Y To OpenProjMax.Y
                        storiesOld(LevelNum, X, Y) = GridSpaceNumStored(LevelNum, X, Y)
                    Next
                Next
            Next

            'Resize arrays for all non-temp stories
            ReDim GridSpaceNumStored(7, NumGridCells.X + 1, NumGridCells.Y + 1)
            ' The old undo and redo sets hold pre-shift cell positions, so they are discarded
            ' here.
            ReDim UndoStates(15)
            ReDim RedoStates(15)

            'Copy from old non-temp stories to new non-temp stories at new locations
            Dim currentCenter As New Cell
            ' CInt rounds halves to even. Example: Min 10 and Max 31 give 20.5, which becomes 20;
            ' with 100 cells, delta is 50 - 20 = 30.
            currentCenter.X = CInt((OpenProjMin.X + OpenProjMax.X) / 2)
            currentCenter.Y = CInt((OpenProjMin.Y + OpenProjMax.Y) / 2)
            Dim delta As New Cell
            delta.X = CInt(NumGridCells.X / 2) - currentCenter.X
            delta.Y = CInt(NumGridCells.Y / 2) - currentCenter.Y
            For LevelNum As Short = 1 To 7
                For X As Integer = OpenProjMin.X To OpenProjMax.X
                    For Y As Integer = OpenProjMin.Y To OpenProjMax.Y
                        GridSpaceNumStored(LevelNum, X + delta.X, Y + delta.Y) = storiesOld(LevelNum, X, Y)
                    Next
                Next
            Next
        End If
    End Sub
    Public Sub SetDrawingArraysAndRecenter()
        ' The recenter must run first so that the New and Displayed copies are taken from the
        ' shifted stored grid.
        RecenterDrawing()

        'Redim
        ReDim GridSpaceNumNew(NumGridCells.X + 1, NumGridCells.Y + 1)
        DrawingCopyArray(GridSpaceNumStored, GridSpaceNumNew, -1) 'Basics
        ReDim GridSpaceNumDisplayed(NumGridCells.X + 1, NumGridCells.Y + 1)
        DrawingCopyArray(GridSpaceNumStored, GridSpaceNumDisplayed, -1) 'Basics

        DwgRenderer.REN_Resize()

        ' Counters are reset to match the undo and redo arrays cleared by RecenterDrawing.
        UndoNum = 0
        RedoNum = 0
        'Set & make visible the undo/redo buttons 
        DirectCast(Me, BEoptEvent).RaiseUpdateUndoRedoControlsEvent(UndoNum, RedoNum)
    End Sub
    Public Sub DRAW_SetRoofType(ByVal LevelNum As Integer, ByVal NewRoofType As String)
        ' Any other string leaves the current roof type unchanged.
        If NewRoofType = "Hip" Then
            stories(LevelNum).RoofType = Story.RoofTypeNum.Hip
        ElseIf NewRoofType = "Gable" Then
            stories(LevelNum).RoofType = Story.RoofTypeNum.Gable
        End If
    End Sub
    Public Sub DRAW_SetRoofStructure(ByVal LevelNum As Integer, ByVal NewRoofStructure As String)
        ' Any other string leaves the current roof structure unchanged.
        If NewRoofStructure = "Truss, Cantilever" Then
            stories(LevelNum).RoofStructure = Story.RoofStructureType.TrussCantilever
        ElseIf NewRoofStructure = "Rafter" Then
            stories(LevelNum).RoofStructure = Story.RoofStructureType.Rafter
        End If
    End Sub

#Region "Undo/Redo"
    Public Sub AppendUndoStateCell(ByVal Cell As UndoRedoCell)
        ' Only the first cell recorded for a location and level is kept, so undo restores the
        ' state from before the first change in the set.
        For Each UndoRedoCell As UndoRedoCell In UndoStates(UndoNum).Cells
            If Cell.Location.X = UndoRedoCell.Location.X AndAlso Cell.Location.Y = UndoRedoCell.Location.Y AndAlso Cell.LevelNum = UndoRedoCell.LevelNum Then
                Exit Sub
            End If
        Next
        UndoStates(UndoNum).Cells.Add(Cell)
    End Sub
    Public Sub SaveUndoState(ByVal Cells As IList(Of UndoRedoCell))

        If UndoNum = 15 Then 'Full
            ' When the history is full, slots 2 to 15 are copied down to 1 to 14, dropping the
            ' oldest set, and slot 15 is then overwritten. Slot 0 never holds a saved set.
            For I As Integer = 1 To 14
                UndoStates(I).Cells.Clear()
                For Each UndoRedoCell As UndoRedoCell In UndoStates(I + 1).Cells
                    UndoStates(I).Cells.Add(New UndoRedoCell(New Point(UndoRedoCell.Location.X, UndoRedoCell.Location.Y), UndoRedoCell.LevelNum, UndoRedoCell.SpaceNum))
                Next
            Next
        Else
            UndoNum += 1
        End If
        ' A new action discards any redo history.
        RedoNum = 0


        If Cells Is Nothing Then
            UndoStates(UndoNum).Cells = New List(Of UndoRedoCell)
        Else
            ' The caller's list is stored as is, so AppendUndoStateCell later adds to this same
            ' list.
            UndoStates(UndoNum).Cells = Cells
        End If

        'Set & make visible the undo/redo buttons 
        DirectCast(Me, BEoptEvent).RaiseUpdateUndoRedoControlsEvent(UndoNum, RedoNum)
    End Sub
#End Region
    Public Sub ClearData()
        ReDim GridSpaceNumStored(7, NumGridCells.X + 1, NumGridCells.Y + 1) '0 denotes "defined, but not yet drawn" and < 0 denotes "undefined"
        ReDim GridSpaceNumNew(NumGridCells.X + 1, NumGridCells.Y + 1)
        ReDim GridSpaceNumDisplayed(NumGridCells.X + 1, NumGridCells.Y + 1)

        ' Preserve keeps existing undo and redo sets, unlike the plain ReDim in RecenterDrawing.
        ReDim Preserve UndoStates(15)
        ReDim Preserve RedoStates(15)

        ' These values also make RecenterDrawing skip the shift until a real extent has been
        ' recorded, since Max.X stays below 0.
        OpenProjMin.X = 30000 'Initialize at extreme value so if query occurs before value is set, it doesn't return a valid space
        OpenProjMax.X = -30000
        OpenProjMin.Y = 30000
        OpenProjMax.Y = -30000
    End Sub
    Public Sub SetActiveLevel(ByRef NewActiveLevelNum As Short)
        ActiveLevelNum = NewActiveLevelNum
        UpdateSpacesVisibilityAndPositions()
        UpdateLevelDetails()
        ' This copy runs after the level number changes, so the New grid takes the newly active
        ' level.
        DrawingCopyArray(GridSpaceNumStored, GridSpaceNumNew, -1)
    End Sub
    Public Sub GetSpaceAreaAroundCell(ByRef LevelNum As Integer, ByVal CellX As Integer, ByVal CellY As Integer, ByRef ReturnSpaceArea As Single, ByRef ReturnSpaceWidth As Single, ByRef ReturnSpaceDepth As Single)
        'Get the area of the space enclosing the cell indicated, units cells
        Dim SurfaceIndex As Short = SurfaceNumForFloorWithCell(Surface.SurfaceTypeEnum.FloorForTooltips, LevelNum, CellX, CellY)
        ' On -1 the ByRef outputs are left exactly as the caller passed them.
        If SurfaceIndex = -1 Then
            'This can happen: we may have switched floors and then the tooltip for the new floor is called (before the timer sets it false again) and thus the pointed-to cell is empty for this floor, so just carry-on
        Else
            ' The grid spans 200 units on each axis. Example: with 100 by 100 cells each cell is 2
            ' by 2, so 25 cells give an area of 100.
            ReturnSpaceArea = CSng(Surfaces(SurfaceIndex).HorizGridCells.Count * (DrawingAreaSize / NumGridCells.X) * (DrawingAreaSize / NumGridCells.Y))
            If ReturnSpaceArea > 0 Then
                ReturnSpaceWidth = -1
                ReturnSpaceDepth = -1
                'Determine if we have a rectangular space
                Dim MinCell As New Cell 'Vert/Horiz grid cell location # in drawing grid system
                MinCell.X = NumGridCells.X
                MinCell.Y = NumGridCells.Y
                Dim MaxCell As New Cell 'Vert/Horiz grid cell location # in drawing grid system
                MaxCell.X = 0
                MaxCell.Y = 0
                For Each HorizGridCell As Cell In Surfaces(SurfaceIndex).HorizGridCells
                    If HorizGridCell.X > MaxCell.X Then MaxCell.X = HorizGridCell.X
                    If HorizGridCell.X < MinCell.X Then MinCell.X = HorizGridCell.X
                    If HorizGridCell.Y > MaxCell.Y Then MaxCell.Y = HorizGridCell.Y
                    If HorizGridCell.Y < MinCell.Y Then MinCell.Y = HorizGridCell.Y
                Next
                Dim dX As Single = MaxCell.X - MinCell.X + 1
                Dim dY As Single = MaxCell.Y - MinCell.Y + 1
                ' The space is rectangular only when its cells fill the whole bounding box.
                ' Example: a 3 by 4 box holding 12 cells gives 12 / 3 = 4 and passes; 11 cells
                ' give 11 / 3, which fails, so width and depth stay -1.
                If Surfaces(SurfaceIndex).HorizGridCells.Count / dX = dY Then
                    ReturnSpaceWidth = CSng((MaxCell.X - MinCell.X + 1) / NumGridCells.X * DrawingAreaSize)
                    ReturnSpaceDepth = CSng((MaxCell.Y - MinCell.Y + 1) / NumGridCells.Y * DrawingAreaSize)
                End If
            End If
        End If
    End Sub
    Public Sub UpdateSpacesVisibilityAndPositions()
        'Update "visibility" - what image the icon in the object pallete shows as in each cell.  Implicit in each basic cell in the drawing grid space is exactly what part of the bigger picture image it shows (cell sides differ for walls, vs. dormers, vs. example spaces).

        'Start at main space if...
        Dim CurrentSpaceIndex As Short
        ' Space 0 and a space not enabled on this level are replaced by the first default space
        ' for the level. If none is a default, the index is left unchanged.
        If ActiveSpaceButtonIndex = -1 OrElse Not spaces(ActiveSpaceButtonIndex).EnabledOnLevel(ActiveLevelNum) OrElse ActiveSpaceButtonIndex = 0 Then
            For CurrentSpaceIndex = 0 To NumNonTemporarySpaces - 1
                If spaces(CurrentSpaceIndex).IsDefaultSpace(ActiveLevelNum) Then
                    ActiveSpaceButtonIndex = CurrentSpaceIndex
                    Exit For
                End If
            Next
        End If

        'Turn on All stories space
        spaces(0).IsVisible = True
        'Make spaces invisible if on a different level except for All-stories space and quick templates
        For CurrentSpaceIndex = 1 To NumNonTemporarySpaces - 1
            ' Spaces whose Display is off keep whatever visibility they had.
            If spaces(CurrentSpaceIndex).Display AndAlso Not CurrentSpaceIndex = 0 Then
                spaces(CurrentSpaceIndex).IsVisible = spaces(CurrentSpaceIndex).EnabledOnLevel(ActiveLevelNum)
            End If
        Next

    End Sub
    Public Sub GetSpaceAreasByLevel(ByRef SpaceAreaByLevelAggregate As Single(,), ByRef SpaceAreaByLevelDisaggregate As Single(,))
        Dim cellArea = CSng(DrawingAreaSize / NumGridCells.X * (DrawingAreaSize / NumGridCells.Y))
        ReDim SpaceAreaByLevelAggregate(6, NumSpaces)
        ReDim SpaceAreaByLevelDisaggregate(6, NumSpaces)
        ' Only levels 1 to 5 are tallied; the result arrays are indexed directly by space number,
        ' 0 to NumSpaces.
        For LevelNum As Integer = 1 To 5
            For X As Integer = 0 To _NumGridCells.X
                For Y As Integer = 0 To _NumGridCells.Y
                    Dim SpaceNum As Integer = GridSpaceNumStored(LevelNum, X, Y)
                    SpaceAreaByLevelDisaggregate(LevelNum, SpaceNum) += cellArea
                    ' The disaggregate total counts the drawn space itself, while the aggregate
                    ' total credits a multi-space cell to the space found below it.
                    If spaces(SpaceNum).IsMultiSpace Then
                        SpaceNum = GetMultiSpaceBelow(LevelNum, X, Y) 'Must check for above found and according below since the space above could be ANY type (including a silly roof, for instance)
                    End If
                    SpaceAreaByLevelAggregate(LevelNum, SpaceNum) += cellArea
                Next
            Next
        Next
    End Sub

    Private Sub GetSpaceAreasByLevelFromSurfaces(ByRef SpaceAreaByLevel As Single(,), ByRef rSurfaces As SurfaceArrayList)
        ReDim SpaceAreaByLevel(6, NumSpaces)
        For SurfaceIndex As Integer = 0 To NumSurfaces - 1
            Dim lS As Surface = rSurfaces(SurfaceIndex)
            If lS.SurfaceType = Surface.SurfaceTypeEnum.FloorSim Then
                SpaceAreaByLevel(lS.SurfaceLevel, lS.SpaceAbove) += lS.SurfaceArea
            End If
            lS = Nothing
        Next
    End Sub

    Public Sub UpdateLevelDetails()
        Dim SpaceAreaByLevelAggregate(0, 0), SpaceAreaByLevelDisaggregate(0, 0) As Single
        GetSpaceAreasByLevel(SpaceAreaByLevelAggregate, SpaceAreaByLevelDisaggregate)

        If ActiveLevelNum = 1 Then
            'Update control arrays for UI
            For SpaceNum As Integer = 0 To NumSpaces
                ' Each flag ends True if any space of the kind has area on level 1; otherwise the
                ' last pass leaves it False.
                If spaces(SpaceNum).IsBasement AndAlso SpaceAreaByLevelDisaggregate(ActiveLevelNum, SpaceNum) > 0 Then
                    stories(ActiveLevelNum).AddBasementCtrl = True
                    Exit For
                Else
                    stories(ActiveLevelNum).AddBasementCtrl = False
                End If
            Next
            For SpaceNum As Integer = 0 To NumSpaces
                If spaces(SpaceNum).IsCrawlspace AndAlso SpaceAreaByLevelDisaggregate(ActiveLevelNum, SpaceNum) > 0 Then
                    stories(ActiveLevelNum).AddCrawlspaceCtrl = True
                    Exit For
                Else
                    stories(ActiveLevelNum).AddCrawlspaceCtrl = False
                End If
            Next
            For SpaceNum As Integer = 0 To NumSpaces
                If spaces(SpaceNum).IsPierBeam AndAlso SpaceAreaByLevelDisaggregate(ActiveLevelNum, SpaceNum) > 0 Then
                    stories(ActiveLevelNum).AddPierbeamCtrl = True
                    Exit For
                Else
                    stories(ActiveLevelNum).AddPierbeamCtrl = False
                End If
            Next

        Else
            'Determine if we CAN have a wall as well as IF there is a wall and update the control array values
            For SpaceNum As Integer = 1 To NumSpaces
                If spaces(SpaceNum).IsUnderRoof = False AndAlso spaces(SpaceNum).IsFloorOnly = False AndAlso SpaceAreaByLevelDisaggregate(ActiveLevelNum, SpaceNum) > 0 AndAlso spaces(SpaceNum).IsMFSpace = False Then
                    stories(ActiveLevelNum).AddWallCtrl = True
                    Exit For
                Else
                    stories(ActiveLevelNum).AddWallCtrl = False
                End If
            Next
            'Determine if we CAN have a roof as well as IF there is a roof and update the control array values
            For SpaceNum As Integer = 0 To NumSpaces
                If spaces(SpaceNum).IsUnderRoof AndAlso SpaceAreaByLevelDisaggregate(ActiveLevelNum, SpaceNum) > 0 Then
                    stories(ActiveLevelNum).AddRoofCtrl = True
                    Exit For
                Else
                    stories(ActiveLevelNum).AddRoofCtrl = False
                End If
            Next
        End If
    End Sub
    Public Sub UpdateFloorSensitivity()
        If GridSpaceNumStored Is Nothing Then Exit Sub

        Dim HighestLevelNumDrawn As Integer = GetHighestLevelDrawn()
        Dim HighestLevelIsOnlyUnderRoof As Boolean = GetHighestLevelDrawnIsOnlyUnderRoof(HighestLevelNumDrawn)
        Dim NumEmptyLevelsToAddOnTopOrFirstFloor As Short
        Dim RoofExists As Boolean = GetRoofExists()
        ' A top level holding only under-roof spaces cannot carry another floor, so no empty level
        ' above it is offered.
        If HighestLevelIsOnlyUnderRoof Then
            NumEmptyLevelsToAddOnTopOrFirstFloor = 0
        Else
            NumEmptyLevelsToAddOnTopOrFirstFloor = 1
        End If

        'If there are no stories project, activate 1st floor
        If HighestLevelNumDrawn = 0 Then
            HighestLevelNumDrawn += 1
            NumEmptyLevelsToAddOnTopOrFirstFloor = 1
        End If

        'Below the highest level drawn (plus 1) allow all to be levels to be drawn
        For I As Integer = 1 To Math.Min(1 + HighestLevelNumDrawn, 6)
            stories(I).IsEnabled = True
        Next
        'Above the highest level drawn (plus basement grad +1 to get the next level) make all levels'sensitivity = false
        For I As Integer = Math.Max((HighestLevelNumDrawn + NumEmptyLevelsToAddOnTopOrFirstFloor + 1), 2) To 6
            stories(I).IsEnabled = False
        Next

        'Always make the roof level available (if the main space isn't totally empty)
        stories(6).IsEnabled = RoofExists

        'If the current floor is not made accessible by changing sensitivity of other floors, adjust the active layer
        If ActiveLevelNum <= 6 Then
            If Not stories(ActiveLevelNum).IsEnabled Then
                ' Falls back to the nearest enabled level below. A level above 6 is never moved
                ' here.
                For I As Integer = ActiveLevelNum - 1 To 1 Step -1
                    If stories(I).IsEnabled Then
                        SetActiveLevel(CShort(I))
                        Exit For
                    End If
                Next
            End If
        End If
    End Sub

#End Region

End Class
