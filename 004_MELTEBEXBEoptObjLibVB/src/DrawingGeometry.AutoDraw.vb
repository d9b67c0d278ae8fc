' Keeps the stored multi-level floor plan consistent after a cell in the displayed grid changes,
' by filling, replacing or clearing the stored levels above and below that cell. Each handler
' reads the displayed cell's space type through spaces(GridSpaceNumDisplayed(CellX, CellY)) and
' compares it with neighbouring stored levels read through GridSpaceNumStored(level, x, y).
' Changes are written only through AutoDraw_ChangeSpaceForStoredGrid and
' AutoDraw_ChangeSpaceForDisplayedGrid. AutoDraw_FoundationLevel, AutoDraw_FirstStory and
' AutoDraw_UpperStory each handle one band of levels and draw on three helpers: an upward scan for
' any occupied level, a downward scan for the first under-roof level, and
' AutoDraw_ClearSpaceAbove, which resets a run of multi-space cells and reports where it stopped.
' AutoDraw_PierBeam instead rewrites the whole grid at once and reruns AutoDraw when it changed
' anything.
Imports System.Math

Partial Public Class DrawingGeometry
    Inherits BEoptCommon.DBProjectObject

#Region "Auto-Draw Functions"


    ''' <summary>
    ''' Converts every occupied cell of the displayed grid in one pass and reports whether anything
    ''' changed. When the clicked cell is PierBeam, each other occupied cell takes spaces(5)'s type.
    ''' Otherwise, and only when isAnyPierBeam holds, each occupied cell with a different space
    ''' number takes the clicked cell's type. TriedToConvertSpace is ByRef so the caller sees that a
    ''' conversion was attempted; once it is True, later calls return False without touching the
    ''' grid.
    ''' </summary>
    Private Function AutoDraw_PierBeam(ByVal CellX As Integer, ByVal CellY As Integer, ByVal isAnyPierBeam As Boolean, ByRef TriedToConvertSpace As Boolean) As Boolean
        If TriedToConvertSpace Then
            Return False
        End If

        ' Set by any cell change; it decides both whether AutoDraw reruns and the value returned.
        Dim ReDraw As Boolean = False
        Dim SpaceClicked As Space

        If spaces(GridSpaceNumDisplayed(CellX, CellY)).SpaceType = Space.SpaceTypeEnum.PierBeam Then
            ' The flag is set before the loop, so it stays True even when no cell needed
            ' converting and the method returns False.
            TriedToConvertSpace = True
            ' Both bounds are inclusive, so cells 0 through NumGridCells.X and 0 through
            ' NumGridCells.Y are all visited.
            For Y As Integer = 0 To NumGridCells.Y
                For X As Integer = 0 To NumGridCells.X
                    SpaceClicked = spaces(GridSpaceNumDisplayed(X, Y))
                    ' Empty cells and cells that are already PierBeam are left as they are.
                    If SpaceClicked.SpaceType <> Space.SpaceTypeEnum.None AndAlso _
                       SpaceClicked.SpaceType <> Space.SpaceTypeEnum.PierBeam Then
                        AutoDraw_ChangeSpaceForDisplayedGrid(X, Y, spaces(5).SpaceType)
                        ReDraw = True
                        ' Stored levels 2 and 3 are tested by fixed number, not relative to the
                        ' displayed level: a garage at level 2 gets the value 6 and a garage roof
                        ' at level 3 gets 9.
                        If spaces(GridSpaceNumStored(2, X, Y)).SpaceType = Space.SpaceTypeEnum.Garage Then
                            AutoDraw_ChangeSpaceForStoredGrid(2, X, Y, 6)
                        End If
                        If spaces(GridSpaceNumStored(3, X, Y)).SpaceType = Space.SpaceTypeEnum.GarageRoof Then
                            AutoDraw_ChangeSpaceForStoredGrid(3, X, Y, 9)
                        End If
                    End If
                Next
            Next
        ElseIf spaces(GridSpaceNumDisplayed(CellX, CellY)).SpaceType <> Space.SpaceTypeEnum.None Then
            If isAnyPierBeam Then
                TriedToConvertSpace = True
                ' Cells already holding this space number are skipped, the clicked cell among
                ' them, so only cells of other spaces are rewritten.
                Dim ClickedSpaceNum As UShort = GridSpaceNumDisplayed(CellX, CellY)
                For Y As Integer = 0 To NumGridCells.Y
                    For X As Integer = 0 To NumGridCells.X
                        SpaceClicked = spaces(GridSpaceNumDisplayed(X, Y))
                        If SpaceClicked.SpaceType <> Space.SpaceTypeEnum.None AndAlso _
                           GridSpaceNumDisplayed(X, Y) <> ClickedSpaceNum Then
                            AutoDraw_ChangeSpaceForDisplayedGrid(X, Y, spaces(ClickedSpaceNum).SpaceType)
                            ReDraw = True
                        End If
                    Next
                Next
            End If
        End If

        ' AutoDraw runs only after a real change, so a call that finds nothing to convert leaves
        ' the drawing as it was.
        If ReDraw Then
            AutoDraw()
        End If

        Return ReDraw
    End Function

    ''' <summary>
    ''' Handles levels 1 through 3 (first story and garage levels).
    ''' </summary>
    ''' <param name="LevelNum">Variable passed in to reduce memory allocations.</param>
    ''' <param name="CellX">Variable passed in to reduce memory allocations.</param>
    ''' <param name="CellY">Variable passed in to reduce memory allocations.</param>
    ''' <param name="HighestLevelDrawn">Variable passed in to reduce memory allocations.</param>
    ''' <param name="DefaultAtticSpaceNum">Variable passed in to reduce memory allocations.</param>
    ''' <param name="DefaultFoundationSpaceNum">Variable passed in to reduce memory allocations.</param>
    ''' <param name="PrevSpaceNum">Variable passed in to reduce memory allocations.</param>
    Private Sub AutoDraw_FirstStory(ByRef LevelNum As Integer, ByRef CellX As Integer, ByRef CellY As Integer, ByRef HighestLevelDrawn As Integer, ByRef DefaultAtticSpaceNum As UInt16, ByRef DefaultFoundationSpaceNum As UInt16, ByRef PrevSpaceNum As UInt16)
        ' There are three cases, by the displayed cell. An occupied non-garage cell gets a
        ' foundation below and an attic above if either is missing. A garage cell always sets its
        ' own foundation and the level above it. An empty cell clears the roof above and resets
        ' the foundation below.
        If spaces(GridSpaceNumDisplayed(CellX, CellY)).SpaceType <> Space.SpaceTypeEnum.None Then
            If spaces(GridSpaceNumDisplayed(CellX, CellY)).SpaceType <> Space.SpaceTypeEnum.Garage Then
                ' Only an empty foundation level is filled, so a foundation already chosen for
                ' this cell is kept.
                If spaces(GridSpaceNumStored(LevelNum - 1, CellX, CellY)).SpaceType = Space.SpaceTypeEnum.None Then
                    AutoDraw_ChangeSpaceForStoredGrid(LevelNum - 1, CellX, CellY, spaces(DefaultFoundationSpaceNum).SpaceType)
                End If
                If spaces(GridSpaceNumStored(LevelNum + 1, CellX, CellY)).SpaceType = Space.SpaceTypeEnum.None Then
                    ' The choice depends on whether anything sits from LevelNum + 2 up to
                    ' HighestLevelDrawn. With nothing there, the default attic is used; otherwise
                    ' spaces(14)'s type goes between this story and the occupied level higher up.
                    If Not AutoDraw_IsSpaceAnyLevelAbove(LevelNum + 2S, HighestLevelDrawn, CellX, CellY) Then
                        AutoDraw_ChangeSpaceForStoredGrid(LevelNum + 1, CellX, CellY, spaces(DefaultAtticSpaceNum).SpaceType)
                    Else
                        AutoDraw_ChangeSpaceForStoredGrid(LevelNum + 1, CellX, CellY, spaces(14).SpaceType)
                    End If
                ElseIf spaces(GridSpaceNumStored(LevelNum + 1, CellX, CellY)).SpaceType = Space.SpaceTypeEnum.GarageRoof _
                    OrElse spaces(GridSpaceNumStored(LevelNum + 1, CellX, CellY)).SpaceType = Space.SpaceTypeEnum.PorchRoofOverhang Then
                    AutoDraw_ChangeSpaceForStoredGrid(LevelNum + 1, CellX, CellY, spaces(DefaultAtticSpaceNum).SpaceType)
                End If
            Else
                If spaces(GridSpaceNumDisplayed(CellX, CellY)).SpaceType = Space.SpaceTypeEnum.Garage Then
                    ' Unlike a non-garage story, a garage always overwrites the level below. It
                    ' uses spaces(5)'s type when HasPierBeamFoundationType is set and spaces(1)'s
                    ' type otherwise.
                    If HasPierBeamFoundationType Then
                        AutoDraw_ChangeSpaceForStoredGrid(LevelNum - 1, CellX, CellY, spaces(5).SpaceType)
                    Else
                        AutoDraw_ChangeSpaceForStoredGrid(LevelNum - 1, CellX, CellY, spaces(1).SpaceType)
                    End If
                    If spaces(GridSpaceNumStored(LevelNum + 1, CellX, CellY)).SpaceType = Space.SpaceTypeEnum.None Then
                        If Not AutoDraw_IsSpaceAnyLevelAbove(LevelNum + 2S, HighestLevelDrawn, CellX, CellY) Then
                            AutoDraw_ChangeSpaceForStoredGrid(LevelNum + 1, CellX, CellY, spaces(12).SpaceType)
                        Else
                            AutoDraw_ChangeSpaceForStoredGrid(LevelNum + 1, CellX, CellY, spaces(14).SpaceType)
                        End If
                    ElseIf spaces(GridSpaceNumStored(LevelNum + 1, CellX, CellY)).SpaceType = Space.SpaceTypeEnum.OpentoBelow Then
                        ' An open-to-below cell above a garage is replaced. The run of multi-space
                        ' cells starting at LevelNum + 1 is reset, and the level where the reset
                        ' stopped is then examined.
                        Dim TopLevelFound As Short = AutoDraw_ClearSpaceAbove(LevelNum + 1, HighestLevelDrawn, CellX, CellY, True)
                        ' That first non-multi-space level is reset if it is a roof or a flat roof
                        ' deck, but a porch overhang there is kept.
                        If spaces(GridSpaceNumStored(TopLevelFound, CellX, CellY)).IsUnderRoof _
                           OrElse spaces(GridSpaceNumStored(TopLevelFound, CellX, CellY)).SpaceType = Space.SpaceTypeEnum.FlatRoofDeck Then
                            If spaces(GridSpaceNumStored(TopLevelFound, CellX, CellY)).SpaceType <> Space.SpaceTypeEnum.PorchRoofOverhang Then
                                AutoDraw_ChangeSpaceForStoredGrid(TopLevelFound, CellX, CellY, 0)
                            End If
                        End If
                        ' Here the scan starts at LevelNum + 1, the level just cleared, rather
                        ' than at LevelNum + 2 as in the empty-above case.
                        If Not AutoDraw_IsSpaceAnyLevelAbove(LevelNum + 1, HighestLevelDrawn, CellX, CellY) Then
                            AutoDraw_ChangeSpaceForStoredGrid(LevelNum + 1, CellX, CellY, spaces(12).SpaceType)
                        Else
                            AutoDraw_ChangeSpaceForStoredGrid(LevelNum + 1, CellX, CellY, spaces(14).SpaceType)
                        End If
                    ElseIf spaces(GridSpaceNumStored(LevelNum + 1, CellX, CellY)).SpaceType <> Space.SpaceTypeEnum.FinishedAttic AndAlso spaces(GridSpaceNumStored(LevelNum + 1, CellX, CellY)).SpaceType <> Space.SpaceTypeEnum.Living Then
                        AutoDraw_ChangeSpaceForStoredGrid(LevelNum + 1, CellX, CellY, spaces(12).SpaceType)
                        If spaces(GridSpaceNumStored(LevelNum + 2, CellX, CellY)).IsUnderRoof Then
                            AutoDraw_ChangeSpaceForStoredGrid(LevelNum + 2, CellX, CellY, 0)
                        End If
                    End If
                End If
            End If
        Else
            ' Empty cell: a roof directly above is reset. A flat roof deck above is reset only
            ' when PrevSpaceNum's space is not None, and a porch overhang above is always kept.
            If spaces(GridSpaceNumStored(LevelNum + 1, CellX, CellY)).IsUnderRoof OrElse _
            (spaces(GridSpaceNumStored(LevelNum + 1, CellX, CellY)).SpaceType = Space.SpaceTypeEnum.FlatRoofDeck AndAlso spaces(PrevSpaceNum).SpaceType <> Space.SpaceTypeEnum.None) Then
                If spaces(GridSpaceNumStored(LevelNum + 1, CellX, CellY)).SpaceType <> Space.SpaceTypeEnum.PorchRoofOverhang Then
                    AutoDraw_ChangeSpaceForStoredGrid(LevelNum + 1, CellX, CellY, 0)
                End If
            ElseIf spaces(GridSpaceNumStored(LevelNum + 1, CellX, CellY)).SpaceType = Space.SpaceTypeEnum.OpentoBelow Then
                ' Example: with LevelNum 2 and HighestLevelDrawn 5, if levels 3 and 4 are
                ' multi-space and level 5 is not, levels 3 and 4 are reset and 5 is returned and
                ' tested for a roof.
                Dim TopLevelFound As Short = AutoDraw_ClearSpaceAbove(LevelNum + 1, HighestLevelDrawn, CellX, CellY, True)
                If spaces(GridSpaceNumStored(TopLevelFound, CellX, CellY)).IsUnderRoof OrElse _
                   spaces(GridSpaceNumStored(TopLevelFound, CellX, CellY)).SpaceType = Space.SpaceTypeEnum.FlatRoofDeck Then
                    If spaces(GridSpaceNumStored(TopLevelFound, CellX, CellY)).SpaceType <> Space.SpaceTypeEnum.PorchRoofOverhang Then
                        AutoDraw_ChangeSpaceForStoredGrid(TopLevelFound, CellX, CellY, 0)
                    End If
                End If
            End If
            ' The foundation under an emptied cell is always reset, and only after the levels
            ' above have been handled.
            AutoDraw_ChangeSpaceForStoredGrid(LevelNum - 1, CellX, CellY, 0)
        End If
    End Sub

    ''' <summary>
    ''' Returns True at the first occupied stored level from LowestLevel up to HighestLevel at this
    ''' cell. An empty range, where LowestLevel exceeds HighestLevel, gives False. Callers pass
    ''' expressions such as LevelNum + 2S, which VB passes as temporary copies even though the
    ''' parameter is ByRef.
    ''' </summary>
    Private Function AutoDraw_IsSpaceAnyLevelAbove(ByRef LowestLevel As Integer, ByRef HighestLevel As Integer, ByRef CellX As Integer, ByRef CellY As Integer) As Boolean
        For AboveLevelNum As Integer = LowestLevel To HighestLevel
            If spaces(GridSpaceNumStored(AboveLevelNum, CellX, CellY)).SpaceType <> Space.SpaceTypeEnum.None Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Resets stored levels upward from LowestLevel and returns the level number last examined.
    ''' With UseMultispaceCheck True, the condition reduces to stopping at the first cell that is
    ''' not multi-space, which is left untouched and returned. With False, the loop never exits
    ''' early and resets every level through HighestLevel. If every level in range is reset,
    ''' HighestLevel is returned; if LowestLevel exceeds HighestLevel, 0 is returned.
    ''' </summary>
    Private Function AutoDraw_ClearSpaceAbove(ByRef LowestLevel As Integer, ByRef HighestLevel As Integer, ByRef CellX As Integer, ByRef CellY As Integer, ByRef UseMultispaceCheck As Boolean) As Short
        ' The loop counter is Integer but the result is Short, so each level number is narrowed
        ' when it is assigned here.
        Dim AboveLevelNum As Short = 0
        For i As Integer = LowestLevel To HighestLevel
            AboveLevelNum = i
            If UseMultispaceCheck AndAlso (Not UseMultispaceCheck OrElse Not spaces(GridSpaceNumStored(i, CellX, CellY)).IsMultiSpace) Then
                Exit For
            End If
            AutoDraw_ChangeSpaceForStoredGrid(i, CellX, CellY, 0)
        Next

        Return AboveLevelNum
    End Function

    ''' <summary>
    ''' Handles the basement level.
    ''' </summary>
    ''' <param name="LevelNum">Variable passed in to reduce memory allocations.</param>
    ''' <param name="CellX">Variable passed in to reduce memory allocations.</param>
    ''' <param name="CellY">Variable passed in to reduce memory allocations.</param>
    ''' <param name="HighestLevelDrawn">Variable passed in to reduce memory allocations.</param>
    ''' <param name="DefaultAtticSpaceNum">Variable passed in to reduce memory allocations.</param>
    Private Sub AutoDraw_FoundationLevel(ByRef LevelNum As Integer, ByRef CellX As Integer, ByRef CellY As Integer, ByRef HighestLevelDrawn As Integer, ByRef DefaultAtticSpaceNum As UInt16)
        ' Mirrors AutoDraw_FirstStory one level lower: LevelNum + 1 is the story and LevelNum + 2
        ' the level above it. An occupied basement cell forces the story above to spaces(6)'s type
        ' unless that story is already living.
        If spaces(GridSpaceNumDisplayed(CellX, CellY)).SpaceType <> Space.SpaceTypeEnum.None Then
            If spaces(GridSpaceNumStored(LevelNum + 1, CellX, CellY)).SpaceType <> Space.SpaceTypeEnum.Living Then
                AutoDraw_ChangeSpaceForStoredGrid(LevelNum + 1, CellX, CellY, spaces(6).SpaceType)
            End If
            ' The attic level is chosen as in AutoDraw_FirstStory, with the occupancy scan
            ' starting at LevelNum + 3.
            If spaces(GridSpaceNumStored(LevelNum + 2, CellX, CellY)).SpaceType = Space.SpaceTypeEnum.None Then
                If Not AutoDraw_IsSpaceAnyLevelAbove(LevelNum + 3S, HighestLevelDrawn, CellX, CellY) Then
                    AutoDraw_ChangeSpaceForStoredGrid(LevelNum + 2, CellX, CellY, spaces(DefaultAtticSpaceNum).SpaceType)
                Else
                    AutoDraw_ChangeSpaceForStoredGrid(LevelNum + 2, CellX, CellY, spaces(14).SpaceType)
                End If
            ElseIf spaces(GridSpaceNumStored(LevelNum + 2, CellX, CellY)).SpaceType = Space.SpaceTypeEnum.GarageRoof OrElse _
               spaces(GridSpaceNumStored(LevelNum + 2, CellX, CellY)).SpaceType = Space.SpaceTypeEnum.PorchRoofOverhang Then
                AutoDraw_ChangeSpaceForStoredGrid(LevelNum + 2, CellX, CellY, spaces(DefaultAtticSpaceNum).SpaceType)
            End If
        Else
            ' The flat-roof-deck test reads LevelNum + 1 before that level is reset at the end of
            ' this branch, so moving that reset earlier would change the outcome.
            If spaces(GridSpaceNumStored(LevelNum + 2, CellX, CellY)).IsUnderRoof OrElse _
            (spaces(GridSpaceNumStored(LevelNum + 2, CellX, CellY)).SpaceType = Space.SpaceTypeEnum.FlatRoofDeck AndAlso spaces(GridSpaceNumStored(LevelNum + 1, CellX, CellY)).SpaceType <> Space.SpaceTypeEnum.None) Then
                If spaces(GridSpaceNumStored(LevelNum + 2, CellX, CellY)).SpaceType <> Space.SpaceTypeEnum.PorchRoofOverhang Then
                    AutoDraw_ChangeSpaceForStoredGrid(LevelNum + 2, CellX, CellY, 0)
                End If
            ElseIf spaces(GridSpaceNumStored(LevelNum + 2, CellX, CellY)).SpaceType = Space.SpaceTypeEnum.OpentoBelow Then
                ' Same clearing as in AutoDraw_FirstStory, starting two levels up because the
                ' story itself sits at LevelNum + 1.
                Dim TopLevelFound As Short = AutoDraw_ClearSpaceAbove(LevelNum + 2, HighestLevelDrawn, CellX, CellY, True)
                If spaces(GridSpaceNumStored(TopLevelFound, CellX, CellY)).IsUnderRoof OrElse _
                   spaces(GridSpaceNumStored(TopLevelFound, CellX, CellY)).SpaceType = Space.SpaceTypeEnum.FlatRoofDeck Then
                    If spaces(GridSpaceNumStored(TopLevelFound, CellX, CellY)).SpaceType <> Space.SpaceTypeEnum.PorchRoofOverhang Then
                        AutoDraw_ChangeSpaceForStoredGrid(TopLevelFound, CellX, CellY, 0)
                    End If
                End If
            End If
            ' Emptying the basement cell also resets the story directly above it.
            AutoDraw_ChangeSpaceForStoredGrid(LevelNum + 1, CellX, CellY, 0)
        End If
    End Sub

    ''' <summary>
    ''' Handles a displayed cell on an upper level, chosen by its space type. A living or
    ''' open-to-below cell needs a floor below and a roof above. A garage roof or porch overhang
    ''' rebuilds or clears the levels under it and drops any roof or shading above. An attic-type
    ''' cell makes sure a story lies below, and a flat roof deck clears what is above it. An emptied
    ''' cell clears the roof above, then replaces, resets or keeps the levels below according to
    ''' PrevSpaceNum's space.
    ''' </summary>
    Private Sub AutoDraw_UpperStory(ByRef LevelNum As Integer, ByRef CellX As Integer, ByRef CellY As Integer, ByRef HighestLevelDrawn As Integer, ByRef DefaultAtticSpaceNum As UInt16, ByRef DefaultFoundationSpaceNum As UInt16, ByRef PrevSpaceNum As UInt16)
        If spaces(GridSpaceNumDisplayed(CellX, CellY)).SpaceType <> Space.SpaceTypeEnum.None Then
            If spaces(GridSpaceNumDisplayed(CellX, CellY)).SpaceType = Space.SpaceTypeEnum.Living Then
                ' A roof directly below a living story is replaced with spaces(14)'s type.
                If spaces(GridSpaceNumStored(LevelNum - 1, CellX, CellY)).IsUnderRoof Then
                    AutoDraw_ChangeSpaceForStoredGrid(LevelNum - 1, CellX, CellY, spaces(14).SpaceType)
                End If
                If spaces(GridSpaceNumStored(LevelNum + 1, CellX, CellY)).SpaceType = Space.SpaceTypeEnum.None Then
                    If Not AutoDraw_IsSpaceAnyLevelAbove(LevelNum + 2S, HighestLevelDrawn, CellX, CellY) Then
                        'should be Hip Roof or Attic when possible
                        If (spaces(PrevSpaceNum).IsUnderRoof OrElse spaces(PrevSpaceNum).SpaceType = Space.SpaceTypeEnum.FlatRoofDeck) AndAlso _
                           spaces(PrevSpaceNum).SpaceType <> Space.SpaceTypeEnum.GarageRoof AndAlso spaces(PrevSpaceNum).SpaceType <> Space.SpaceTypeEnum.PorchRoofOverhang Then
                            AutoDraw_ChangeSpaceForStoredGrid(LevelNum + 1, CellX, CellY, spaces(PrevSpaceNum).SpaceType)
                        Else
                            AutoDraw_ChangeSpaceForStoredGrid(LevelNum + 1, CellX, CellY, spaces(DefaultAtticSpaceNum).SpaceType)
                        End If
                    Else
                        AutoDraw_ChangeSpaceForStoredGrid(LevelNum + 1, CellX, CellY, spaces(14).SpaceType)
                    End If
                ElseIf spaces(GridSpaceNumStored(LevelNum + 1, CellX, CellY)).SpaceType = Space.SpaceTypeEnum.GarageRoof OrElse _
                spaces(GridSpaceNumStored(LevelNum + 1, CellX, CellY)).SpaceType = Space.SpaceTypeEnum.PorchRoofOverhang Then
                    AutoDraw_ChangeSpaceForStoredGrid(LevelNum + 1, CellX, CellY, spaces(DefaultAtticSpaceNum).SpaceType)
                End If
            ElseIf spaces(GridSpaceNumDisplayed(CellX, CellY)).SpaceType = Space.SpaceTypeEnum.GarageRoof Then
                ' A garage roof rebuilds the garage beneath it. Two levels down gets spaces(1)'s
                ' type unless it is already pier-and-beam, and one level down gets spaces(7)'s
                ' type.
                If spaces(GridSpaceNumStored(LevelNum - 2, CellX, CellY)).SpaceType <> Space.SpaceTypeEnum.PierBeam Then
                    AutoDraw_ChangeSpaceForStoredGrid(LevelNum - 2, CellX, CellY, spaces(1).SpaceType)
                End If
                AutoDraw_ChangeSpaceForStoredGrid(LevelNum - 1, CellX, CellY, spaces(7).SpaceType)
                ' A roof or shading space directly above a garage roof is reset.
                If spaces(GridSpaceNumStored(LevelNum + 1, CellX, CellY)).IsUnderRoof OrElse spaces(GridSpaceNumStored(LevelNum + 1, CellX, CellY)).IsShading Then
                    AutoDraw_ChangeSpaceForStoredGrid(LevelNum + 1, CellX, CellY, 0)
                End If
            ElseIf spaces(GridSpaceNumDisplayed(CellX, CellY)).SpaceType = Space.SpaceTypeEnum.PorchRoofOverhang Then
                ' Both LevelNum = 3 tests select the same case, in which levels 1 and 2 under a
                ' porch overhang are both reset.
                If LevelNum = 3 Then
                    AutoDraw_ChangeSpaceForStoredGrid(LevelNum - 2, CellX, CellY, 0)
                End If
                If LevelNum = 3 Then
                    AutoDraw_ChangeSpaceForStoredGrid(LevelNum - 1, CellX, CellY, 0)
                Else
                    ' On other levels a flat roof deck below is kept. An occupied level below gets
                    ' spaces(14)'s type when the level two down is occupied, and is reset when it
                    ' is not. For example, at LevelNum 4 with levels 3 and 2 occupied, level 3
                    ' gets spaces(14)'s type; with level 2 empty, level 3 is reset.
                    If spaces(GridSpaceNumStored(LevelNum - 1, CellX, CellY)).SpaceType <> Space.SpaceTypeEnum.FlatRoofDeck Then
                        If spaces(GridSpaceNumStored(LevelNum - 1, CellX, CellY)).SpaceType <> Space.SpaceTypeEnum.None Then
                            If spaces(GridSpaceNumStored(LevelNum - 2, CellX, CellY)).SpaceType <> Space.SpaceTypeEnum.None Then
                                AutoDraw_ChangeSpaceForStoredGrid(LevelNum - 1, CellX, CellY, spaces(14).SpaceType)
                            Else
                                AutoDraw_ChangeSpaceForStoredGrid(LevelNum - 1, CellX, CellY, 0)
                            End If
                        Else
                            ' The search runs from LevelNum - 1 down to level 2. A porch overhang
                            ' found there is reset; any other roof becomes space 14. With no roof
                            ' found (0), nothing changes.
                            Dim LevelFound As Short = AutoDraw_IsRoofSpaceAnyLevelBelow(LevelNum - 1, 2, CellX, CellY)
                            If spaces(GridSpaceNumStored(LevelFound, CellX, CellY)).SpaceType = Space.SpaceTypeEnum.PorchRoofOverhang Then
                                AutoDraw_ChangeSpaceForStoredGrid(LevelFound, CellX, CellY, 0)
                            ElseIf LevelFound > 0 Then
                                AutoDraw_ChangeSpaceForStoredGrid(LevelFound, CellX, CellY, spaces(14).SpaceType)
                            End If
                        End If
                    End If
                End If
                ' As with a garage roof, a roof or shading space directly above the porch overhang
                ' is reset.
                If spaces(GridSpaceNumStored(LevelNum + 1, CellX, CellY)).IsUnderRoof OrElse spaces(GridSpaceNumStored(LevelNum + 1, CellX, CellY)).IsShading Then
                    AutoDraw_ChangeSpaceForStoredGrid(LevelNum + 1, CellX, CellY, 0)
                End If
            ElseIf spaces(GridSpaceNumDisplayed(CellX, CellY)).IsUnderRoof Then
                ' The GarageRoof and PorchRoofOverhang branches are tested first, so cells of
                ' those types never reach this branch. An attic-type cell needs a story under it:
                ' anything other than living, open-to-below or garage becomes space 6, and the
                ' roof found further down, if any, is capped or reset. At level 3, an empty
                ' level 1 gets the default foundation.
                If spaces(GridSpaceNumStored(LevelNum - 1, CellX, CellY)).SpaceType <> Space.SpaceTypeEnum.Living AndAlso spaces(GridSpaceNumStored(LevelNum - 1, CellX, CellY)).SpaceType <> Space.SpaceTypeEnum.OpentoBelow AndAlso _
                    spaces(GridSpaceNumStored(LevelNum - 1, CellX, CellY)).SpaceType <> Space.SpaceTypeEnum.Garage Then
                    AutoDraw_ChangeSpaceForStoredGrid(LevelNum - 1, CellX, CellY, spaces(6).SpaceType)
                    ' Example: at LevelNum 4 the downward search covers only level 2. At LevelNum
                    ' 3 its range, 1 down to 2, is empty, so it returns 0.
                    Dim LevelFound As Short = AutoDraw_IsRoofSpaceAnyLevelBelow(LevelNum - 2, 2, CellX, CellY)
                    If spaces(GridSpaceNumStored(LevelFound, CellX, CellY)).SpaceType = Space.SpaceTypeEnum.PorchRoofOverhang Then
                        AutoDraw_ChangeSpaceForStoredGrid(LevelFound, CellX, CellY, 0)
                    ElseIf LevelFound > 0 Then
                        AutoDraw_ChangeSpaceForStoredGrid(LevelFound, CellX, CellY, spaces(14).SpaceType)
                    End If
                    ' Only at level 3 can the foundation, level 1, sit directly under the story
                    ' just set, so only then is an empty level 1 filled.
                    If LevelNum = 3 Then
                        If spaces(GridSpaceNumStored(1, CellX, CellY)).SpaceType = Space.SpaceTypeEnum.None Then
                            AutoDraw_ChangeSpaceForStoredGrid(1, CellX, CellY, spaces(DefaultFoundationSpaceNum).SpaceType)
                        End If
                    End If
                End If
                ' A roof or shading space directly above an attic-type cell is reset.
                If spaces(GridSpaceNumStored(LevelNum + 1, CellX, CellY)).IsUnderRoof OrElse spaces(GridSpaceNumStored(LevelNum + 1, CellX, CellY)).IsShading Then
                    AutoDraw_ChangeSpaceForStoredGrid(LevelNum + 1, CellX, CellY, 0)
                End If
            ElseIf spaces(GridSpaceNumDisplayed(CellX, CellY)).SpaceType = Space.SpaceTypeEnum.FlatRoofDeck Then
                ' A flat roof deck takes nothing directly above it. A roof there is reset, and an
                ' open-to-below run is cleared as in the empty-cell case.
                If spaces(GridSpaceNumStored(LevelNum + 1, CellX, CellY)).IsUnderRoof Then
                    AutoDraw_ChangeSpaceForStoredGrid(LevelNum + 1, CellX, CellY, 0)
                ElseIf spaces(GridSpaceNumStored(LevelNum + 1, CellX, CellY)).SpaceType = Space.SpaceTypeEnum.OpentoBelow Then
                    Dim TopLevelFound As Short = AutoDraw_ClearSpaceAbove(LevelNum + 1, HighestLevelDrawn, CellX, CellY, True)
                    If spaces(GridSpaceNumStored(TopLevelFound, CellX, CellY)).IsUnderRoof OrElse _
                       spaces(GridSpaceNumStored(TopLevelFound, CellX, CellY)).SpaceType = Space.SpaceTypeEnum.FlatRoofDeck Then
                        If spaces(GridSpaceNumStored(TopLevelFound, CellX, CellY)).SpaceType <> Space.SpaceTypeEnum.PorchRoofOverhang Then
                            AutoDraw_ChangeSpaceForStoredGrid(TopLevelFound, CellX, CellY, 0)
                        End If
                    End If
                End If
                'Since another flat roof deck space should never be directly below a flat roof deck space, 
                '    we don't have to clear the level below
            ElseIf spaces(GridSpaceNumDisplayed(CellX, CellY)).SpaceType = Space.SpaceTypeEnum.OpentoBelow Then
                ' An open-to-below cell needs a floor. An empty, roof or flat-deck level below
                ' becomes spaces(6)'s type, and at level 3 an empty level 1 also gets the default
                ' foundation.
                If spaces(GridSpaceNumStored(LevelNum - 1, CellX, CellY)).SpaceType = Space.SpaceTypeEnum.None OrElse _
                   spaces(GridSpaceNumStored(LevelNum - 1, CellX, CellY)).IsUnderRoof OrElse _
                   spaces(GridSpaceNumStored(LevelNum - 1, CellX, CellY)).SpaceType = Space.SpaceTypeEnum.FlatRoofDeck Then
                    AutoDraw_ChangeSpaceForStoredGrid(LevelNum - 1, CellX, CellY, spaces(6).SpaceType)
                    If LevelNum = 3 Then
                        If spaces(GridSpaceNumStored(1, CellX, CellY)).SpaceType = Space.SpaceTypeEnum.None Then
                            AutoDraw_ChangeSpaceForStoredGrid(1, CellX, CellY, spaces(DefaultFoundationSpaceNum).SpaceType)
                        End If
                    End If
                End If
                ' The level above is chosen as for a living cell, except that the test on
                ' PrevSpaceNum's space has no separate flat-roof-deck clause.
                If spaces(GridSpaceNumStored(LevelNum + 1, CellX, CellY)).SpaceType = Space.SpaceTypeEnum.None Then
                    If Not AutoDraw_IsSpaceAnyLevelAbove(LevelNum + 2S, HighestLevelDrawn, CellX, CellY) Then
                        If spaces(PrevSpaceNum).IsUnderRoof AndAlso spaces(PrevSpaceNum).SpaceType <> Space.SpaceTypeEnum.GarageRoof AndAlso spaces(PrevSpaceNum).SpaceType <> Space.SpaceTypeEnum.PorchRoofOverhang Then
                            AutoDraw_ChangeSpaceForStoredGrid(LevelNum + 1, CellX, CellY, spaces(PrevSpaceNum).SpaceType)
                        Else
                            AutoDraw_ChangeSpaceForStoredGrid(LevelNum + 1, CellX, CellY, spaces(DefaultAtticSpaceNum).SpaceType)
                        End If
                    Else
                        AutoDraw_ChangeSpaceForStoredGrid(LevelNum + 1, CellX, CellY, spaces(14).SpaceType)
                    End If
                ElseIf spaces(GridSpaceNumStored(LevelNum + 1, CellX, CellY)).SpaceType = Space.SpaceTypeEnum.GarageRoof OrElse _
                spaces(GridSpaceNumStored(LevelNum + 1, CellX, CellY)).SpaceType = Space.SpaceTypeEnum.PorchRoofOverhang Then
                    AutoDraw_ChangeSpaceForStoredGrid(LevelNum + 1, CellX, CellY, spaces(DefaultAtticSpaceNum).SpaceType)
                End If
            End If
        Else
            If spaces(GridSpaceNumStored(LevelNum + 1, CellX, CellY)).IsUnderRoof AndAlso spaces(GridSpaceNumStored(LevelNum + 1, CellX, CellY)).SpaceType <> Space.SpaceTypeEnum.PorchRoofOverhang Then 'Under roof at one level up
                ' This handles an emptied upper cell: the levels above are cleared first, as in
                ' the other handlers, and then the levels below are settled.
                AutoDraw_ChangeSpaceForStoredGrid(LevelNum + 1, CellX, CellY, 0)
            ElseIf spaces(GridSpaceNumStored(LevelNum + 1, CellX, CellY)).SpaceType = Space.SpaceTypeEnum.OpentoBelow Then
                Dim TopLevelFound As Short = AutoDraw_ClearSpaceAbove(LevelNum + 1, HighestLevelDrawn, CellX, CellY, True)
                If spaces(GridSpaceNumStored(TopLevelFound, CellX, CellY)).IsUnderRoof OrElse _
                   spaces(GridSpaceNumStored(TopLevelFound, CellX, CellY)).SpaceType = Space.SpaceTypeEnum.FlatRoofDeck Then
                    If spaces(GridSpaceNumStored(TopLevelFound, CellX, CellY)).SpaceType <> Space.SpaceTypeEnum.PorchRoofOverhang Then
                        AutoDraw_ChangeSpaceForStoredGrid(TopLevelFound, CellX, CellY, 0)
                    End If
                End If
            End If

            ' If PrevSpaceNum's space was living or open-to-below and the level below is living,
            ' open-to-below or garage, the displayed cell itself takes spaces(14)'s type instead
            ' of staying empty.
            If spaces(PrevSpaceNum).SpaceType = Space.SpaceTypeEnum.Living OrElse spaces(PrevSpaceNum).SpaceType = Space.SpaceTypeEnum.OpentoBelow Then
                If spaces(GridSpaceNumStored(LevelNum - 1, CellX, CellY)).SpaceType = Space.SpaceTypeEnum.Living OrElse _
                spaces(GridSpaceNumStored(LevelNum - 1, CellX, CellY)).SpaceType = Space.SpaceTypeEnum.OpentoBelow OrElse _
                spaces(GridSpaceNumStored(LevelNum - 1, CellX, CellY)).SpaceType = Space.SpaceTypeEnum.Garage Then
                    AutoDraw_ChangeSpaceForDisplayedGrid(CellX, CellY, spaces(14).SpaceType)
                End If
            Else
                ' Otherwise, a living or open-to-below story two levels down gives the level
                ' directly below spaces(14)'s type. Failing that, the level below is reset unless
                ' it is a flat roof deck, and at level 3 an occupied level 1 is reset as well.
                ' Example: at LevelNum 4 with level 2 living, level 3 gets spaces(14)'s type.
                If spaces(GridSpaceNumStored(LevelNum - 2, CellX, CellY)).SpaceType = Space.SpaceTypeEnum.Living OrElse _
                spaces(GridSpaceNumStored(LevelNum - 2, CellX, CellY)).SpaceType = Space.SpaceTypeEnum.OpentoBelow Then
                    AutoDraw_ChangeSpaceForStoredGrid(LevelNum - 1, CellX, CellY, spaces(14).SpaceType)
                Else
                    If spaces(GridSpaceNumStored(LevelNum - 1, CellX, CellY)).SpaceType <> Space.SpaceTypeEnum.FlatRoofDeck Then
                        AutoDraw_ChangeSpaceForStoredGrid(LevelNum - 1, CellX, CellY, 0)
                        If LevelNum = 3 AndAlso spaces(GridSpaceNumStored(1, CellX, CellY)).SpaceType <> Space.SpaceTypeEnum.None Then
                            AutoDraw_ChangeSpaceForStoredGrid(1, CellX, CellY, 0)
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Scans stored levels downward from HighestLevel to LowestLevel and returns the first one
    ''' whose space is under a roof. It returns 0 when none is found or the range is empty. Example:
    ''' with HighestLevel 4, LowestLevel 2 and only level 3 under a roof, it returns 3 and never
    ''' reads level 2.
    ''' </summary>
    Private Function AutoDraw_IsRoofSpaceAnyLevelBelow(ByRef HighestLevel As Integer, ByRef LowestLevel As Integer, ByRef CellX As Integer, ByRef CellY As Integer) As Short
        For BelowLevelNum As Integer = HighestLevel To LowestLevel Step -1
            If spaces(GridSpaceNumStored(BelowLevelNum, CellX, CellY)).IsUnderRoof Then
                Return BelowLevelNum
            End If
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Public entry point that zeroes LastRoofSpaceNum and LastFoundationSpaceNum together.
    ''' </summary>
    Public Sub AutoDraw_ResetLastSpaceNums()
        LastRoofSpaceNum = 0
        LastFoundationSpaceNum = 0
    End Sub

#End Region

End Class
