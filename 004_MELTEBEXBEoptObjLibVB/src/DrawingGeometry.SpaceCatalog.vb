' Builds the catalog of space types that can be painted onto the drawing grid, and applies the
' automatic edits that follow a paint stroke on one level. InitializeSpaces appends each space to
' the shared spaces list. Grid cells hold indexes into that list: GridSpaceNumDisplayed for the
' active level, and GridSpaceNumStored indexed by level, X and Y. AutoDraw compares the displayed
' level with its stored copy inside the drawn bounding box. It shifts or clears the neighbouring
' stored levels through the two ChangeSpace helpers, which log each real change for undo, and then
' writes the displayed level back with DrawingCopyArray. InitializeSpaces has to run before
' AutoDraw, because AutoDraw reads space flags by list index.
Option Strict On

Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports MELTEBEX.BEopt.BEoptCommon
Imports System.Math

Partial Public Class DrawingGeometry
    Inherits DBProjectObject

    'store number of first foundation space (e.g., slab, crawl, basement)
    'store number of first roof space

    'store 3D array of the grid with space num values

    Public Sub InitializeSpaces()

        'create spaces
        '-----------
        Dim slab As Space
        ' InitializeSpaces appends 23 Space objects in a fixed order: 19 paintable spaces, then
        ' Ground, Outside, Roof and MultipleSpaces. The list position of each one is the number
        ' that grid cells store. The list is not cleared first, so a second call on the same list
        ' adds another set, and the SaveChar check then reports those entries as duplicates.
        Dim crawl As Space
        Dim unfBase As Space
        Dim ffBase As Space
        Dim zndbase As Space
        Dim uatt As Space
        Dim fatt As Space
        Dim vc As Space
        Dim zndgar As Space
        Dim garrf As Space
        Dim zndpr As Space
        Dim zndmba As Space
        Dim zndmbs As Space
        Dim zndmbh As Space
        Dim zndmbu As Space
        Dim zndadd As Space
        Dim erase_Renamed As Space
        Dim zndsa As Space
        Dim DupChars As IList(Of Char)

        'erase
        spaces.Add(New Space(6))
        ' Each space is appended first and then fetched back as the last list item, so the With
        ' block configures the same instance that sits in the list. The local variable is only a
        ' handle to it.
        erase_Renamed = spaces.Item(spaces.Count - 1)
        With erase_Renamed
            .Name = "Erase"
            .Display = True
            .Color = Color.White
            .SaveChar = "0"c

            ' The loop walks the level enum from Foundation up to the value 5, enabling Erase on
            ' each level in that range. The four MF boundary spaces use the same range.
            For lvl As Story.StoryTypeEnum = Story.StoryTypeEnum.Foundation To CType(5, Story.StoryTypeEnum)
                .EnabledOnLevel(lvl) = True
            Next

            ' Erase is the only entry in this catalog flagged as default for index 6.
            .IsDefaultSpace(6) = True

            .TooltipText = "Erase building geometry."

            .SpaceType = Space.SpaceTypeEnum.EraseSpace
        End With

        'slab
        spaces.Add(New Space(6))
        slab = spaces.Item(spaces.Count - 1)
        With slab
            .Name = "Slab" 'conditioned slab (below living/garage)
            .XMLname = "Slab"
            .Display = True
            .Color = Color.FromArgb(255, 180, 88, 224)
            .SaveChar = "S"c

            ' Slab is enabled on level 1 only. It is the earliest entry in this catalog marked
            ' default there, so AutoDraw's search for the first default foundation space settles
            ' on it.
            .EnabledOnLevel(1) = True

            .IsDefaultSpace(1) = True
            .IsFoundationSpace = True

            .TooltipText = "Concrete slab foundation below living space and/or garage."

            .SpaceType = Space.SpaceTypeEnum.Slab
        End With

        'crawlspace
        spaces.Add(New Space(6))
        crawl = spaces.Item(spaces.Count - 1)
        With crawl
            .Name = "Crawlspace"
            .PassToXML = True
            .XMLname = "Crawlspace"
            .Display = True
            .Color = Color.FromArgb(255, 234, 92, 45)
            .SaveChar = "C"c

            .EnabledOnLevel(1) = True

            .IsCrawlspace = True
            .IsFoundationSpace = True

            .TooltipText = "Crawlspace that can have vents to allow natural airflow. Insulation can be placed in the crawlspace ceiling or along the exterior walls."

            .SpaceType = Space.SpaceTypeEnum.Crawlspace
        End With

        'unfinished basement
        spaces.Add(New Space(6))
        unfBase = spaces.Item(spaces.Count - 1)
        With unfBase
            .Name = "Unfinished Basement" 'unconditioned enclosed basement
            .PassToXML = True
            .XMLname = "UnfinishedBasement"
            .Display = True
            .Color = Color.FromArgb(255, 41, 123, 245)
            .SaveChar = "U"c

            .EnabledOnLevel(1) = True

            .IsBasement = True
            .IsFoundationSpace = True

            .TooltipText = "Unfinished basement space without direct supply of heating or cooling. Insulation can be placed along the exterior walls (for indirect conditioning) or in the basement ceiling."

            .SpaceType = Space.SpaceTypeEnum.UnfinishedBasement
        End With

        'finished basement
        spaces.Add(New Space(6))
        ffBase = spaces.Item(spaces.Count - 1)
        With ffBase
            .Name = "Finished Basement"
            .PassToXML = True
            .XMLname = "FinishedBasement"
            .Display = True
            .Color = Color.FromArgb(255, 77, 241, 63)
            .SaveChar = "B"c

            .EnabledOnLevel(1) = True

            .IsFinished = True
            .IsBasement = True
            .IsFoundationSpace = True

            .TooltipText = "Finished basement space with direct heating or cooling. Insulation can be placed along the exterior walls."

            .SpaceType = Space.SpaceTypeEnum.FinishedBasement
        End With

        'pier and beam
        spaces.Add(New Space(6))
        ' AutoDraw treats a swap between Pier & Beam and Slab on one cell as needing no shift of
        ' the other levels. Foundation-level changes go through AutoDraw_PierBeam, which can end
        ' AutoDraw early.
        Dim PB As Space = spaces.Item(spaces.Count - 1)
        With PB
            .Name = "Pier & Beam"
            .PassToXML = True
            .XMLname = "PierBeam"
            .Display = True
            .Color = Color.FromArgb(255, 255, 165, 0)
            .SaveChar = "P"c

            .EnabledOnLevel(1) = True

            .IsPierBeam = True
            .IsFoundationSpace = True

            .TooltipText = "Pier & Beam foundation cannot be mixed with other foundation types. Insulation can be placed above the open crawlspace."

            .SpaceType = Space.SpaceTypeEnum.PierBeam
        End With

        'living space
        spaces.Add(New Space(6))
        zndbase = spaces.Item(spaces.Count - 1)
        With zndbase
            .Name = "Living"
            .PassToXML = True
            .XMLname = "Living"
            .Display = True
            .Color = Color.FromArgb(255, 0, 192, 0)
            .SaveChar = "L"c

            ' Living is enabled and marked default on each level from First through 4 but not on
            ' 5, so it never answers AutoDraw's level-5 roof search.
            For lvl As Story.StoryTypeEnum = Story.StoryTypeEnum.First To CType(4, Story.StoryTypeEnum)
                .EnabledOnLevel(lvl) = True
                .IsDefaultSpace(lvl) = True
            Next

            .IsFinished = True
            .CanHaveWindows = True
            .CanHaveDoors = True

            .TooltipText = "Living space with direct heating and cooling. This includes living rooms, kitchens, bedrooms, bathrooms, etc."

            .SpaceType = Space.SpaceTypeEnum.Living
        End With

        'garage
        spaces.Add(New Space(6))
        zndgar = spaces.Item(spaces.Count - 1)
        With zndgar
            .Name = "Garage"
            .PassToXML = True
            .XMLname = "Garage"
            .Display = True
            .Color = Color.FromArgb(255, 150, 27, 27)
            .SaveChar = "G"c

            ' Garage is enabled on level 2 alone. AutoDraw declines to record an attic as the
            ' shifted roof space when the stored cell below it holds a Garage.
            .EnabledOnLevel(2) = True

            .CanHaveDoors = True

            .TooltipText = "Unconditioned garage space. Must have a slab foundation."

            .SpaceType = Space.SpaceTypeEnum.Garage
        End With

        'open to below
        spaces.Add(New Space(6))
        zndadd = spaces.Item(spaces.Count - 1)
        With zndadd
            .Name = "Open to Below"
            .XMLname = "2-story"
            .Display = True
            .Color = Color.FromArgb(255, 139, 108, 67)
            .SaveChar = "O"c

            For lvl As Story.StoryTypeEnum = Story.StoryTypeEnum.Second To CType(4, Story.StoryTypeEnum)
                .EnabledOnLevel(lvl) = True
            Next

            .CanHaveWindows = True
            ' Open to Below, Vaulted Ceiling and Garage Roof are the three entries flagged
            ' IsMultiSpace. Like Slab, this entry does not set PassToXML.
            .IsMultiSpace = True

            '3 types
            '(1) Air space between attached condo units
            '(2) Portion of a living space without a floor above, shades space below, uses space below's temps
            '(3) Portion of attic above a finished space, like a cathedral ceiling (not this object)
            .TooltipText = "Extension of the space below (creating, for example, a 2-story space). Does not increase the total finished floor area."

            .SpaceType = Space.SpaceTypeEnum.OpentoBelow
        End With

        'uatt 
        spaces.Add(New Space(6))
        uatt = spaces.Item(spaces.Count - 1)
        With uatt
            .Name = "Unfinished Attic"
            .PassToXML = True
            .XMLname = "UnfinishedAttic"
            .Display = True
            .Color = Color.FromArgb(255, 239, 224, 41)
            .SaveChar = "A"c

            ' Setting IsDefaultSpace on level 5 makes Unfinished Attic the earliest entry that
            ' AutoDraw's first-roof search finds, since no earlier catalog entry sets that level.
            For lvl As Story.StoryTypeEnum = Story.StoryTypeEnum.Second To CType(5, Story.StoryTypeEnum)
                .IsDefaultSpace(lvl) = True
                .EnabledOnLevel(lvl) = True
            Next

            .IsUnderRoof = True
            ' Every under-roof space, the deck and the MF boundaries set the above-level border
            ' flag. Only the porch roof and the four MF boundaries also set the below-level one.
            .IgnoreDrawingBorderOnAboveLevel = True

            .TooltipText = "Unfinished attic space without direct supply of heating or cooling. Can have vents to allow natural airflow. Insulation can be placed on the attic floor or at the roof/walls."

            .SpaceType = Space.SpaceTypeEnum.UnfinishedAttic
        End With

        'fatt
        spaces.Add(New Space(6))
        fatt = spaces.Item(spaces.Count - 1)
        With fatt
            .Name = "Finished Attic"
            .PassToXML = True
            .XMLname = "FinishedAttic"
            .Display = True
            .Color = Color.FromArgb(255, 111, 142, 79)
            .SaveChar = "F"c

            For lvl As Story.StoryTypeEnum = Story.StoryTypeEnum.Second To CType(5, Story.StoryTypeEnum)
                .EnabledOnLevel(lvl) = True
            Next

            .IsFinished = True
            .IsUnderRoof = True
            .CanHaveWindows = True
            .IgnoreDrawingBorderOnAboveLevel = True

            .TooltipText = "Finished attic living space with direct heating and cooling. Insulation is placed at the walls and roof."

            .SpaceType = Space.SpaceTypeEnum.FinishedAttic
        End With

        'cathedral ceiling
        spaces.Add(New Space(6))
        vc = spaces.Item(spaces.Count - 1)
        With vc
            .Name = "Vaulted Ceiling"
            .XMLname = "Cathedral"
            .Display = True
            .Color = Color.FromArgb(255, 95, 0, 127)
            .SaveChar = "V"c

            For lvl As Story.StoryTypeEnum = Story.StoryTypeEnum.Second To CType(5, Story.StoryTypeEnum)
                .EnabledOnLevel(lvl) = True
            Next

            .CanHaveWindows = True
            .IsUnderRoof = True
            .IsMultiSpace = True
            .IgnoreDrawingBorderOnAboveLevel = True
            .IsCathedralSpace = True

            .TooltipText = "When above conditioned space, insulation is at the roof; otherwise uninsulated. Does not increase the total finished floor area."

            .SpaceType = Space.SpaceTypeEnum.VaultedCeiling
        End With

        'garage attic
        spaces.Add(New Space(6))
        garrf = spaces.Item(spaces.Count - 1)
        With garrf
            .Name = "Garage Roof"
            .XMLname = "GarageRoof"
            .Display = True
            .Color = Color.FromArgb(255, 127, 0, 95)
            .SaveChar = "R"c

            ' Garage Roof is enabled on level 3 only, one level above Garage. AutoDraw skips its
            ' shifted-roof recording for any cell painted with it.
            .EnabledOnLevel(3) = True

            .IsUnderRoof = True
            .IsMultiSpace = True
            .IgnoreDrawingBorderOnAboveLevel = True
            .IsCathedralSpace = True

            .TooltipText = "Uninsulated roof above garage."

            .SpaceType = Space.SpaceTypeEnum.GarageRoof
        End With

        'eave/porch roof; shading surface pitched like the roof
        spaces.Add(New Space(6))
        zndpr = spaces.Item(spaces.Count - 1)
        With zndpr
            .Name = "Porch Roof (Pitched)"
            .PassToXML = True
            .XMLname = "PorchRoof"
            .Display = True
            .Color = Color.FromArgb(255, 169, 223, 231)
            .SaveChar = "H"c

            For lvl As Story.StoryTypeEnum = Story.StoryTypeEnum.Second To CType(5, Story.StoryTypeEnum)
                .EnabledOnLevel(lvl) = True
            Next

            .IsUnderRoof = True
            .IgnoreDrawingBorderOnAboveLevel = True
            .IgnoreDrawingBorderOnBelowLevel = True
            ' The porch roof sits under a roof but is excluded from AutoDraw's shifted-roof
            ' recording. Its IsShading flag on the level above can make AutoDraw leave a cell
            ' empty instead of pulling this space down.
            .IsNoEavesWhenDetachedFromRoof = True
            .IsShading = True

            .TooltipText = "Shading surface pitched like the roof. If a porch roof is attached to another roof (e.g., attic or vaulted ceiling), it will be extended based on eave options; otherwise, it will not."

            .SpaceType = Space.SpaceTypeEnum.PorchRoofOverhang
        End With

        'flat roof; shading surface like the top of a deck
        spaces.Add(New Space(6))
        zndsa = spaces.Item(spaces.Count - 1)
        With zndsa
            .Name = "Flat Roof / Deck" 'Above-ground deck
            .PassToXML = True
            .XMLname = "Deck"
            .Display = True
            .Color = Color.FromArgb(255, 180, 180, 180)
            .SaveChar = "D"c

            For lvl As Story.StoryTypeEnum = Story.StoryTypeEnum.Second To CType(5, Story.StoryTypeEnum)
                .EnabledOnLevel(lvl) = True
            Next

            .CanHaveWindows = True
            ' The deck is the only catalog entry with IsFloorOnly. AutoDraw records it as the last
            ' roof space only when the stored level below the cell holds a finished space.
            .IsFloorOnly = True
            .IgnoreDrawingBorderOnAboveLevel = True
            .IsShading = True

            'Cantilevered portion of decks will cause shading.
            'Deck over space below will function as a flat roof (but without option-based eaves).

            .TooltipText = "Horizontal shading/roof surface. Cantilevered portions of decks will cause shading. Deck over space below will function as a flat roof (but without option-based eaves)."

            .SpaceType = Space.SpaceTypeEnum.FlatRoofDeck
        End With

        'multifamily adiabatic
        spaces.Add(New Space(6))
        zndmba = spaces.Item(spaces.Count - 1)
        With zndmba
            .Name = "MF Boundary, Adiabatic"
            .PassToXML = True
            .XMLname = "MFAdiabatic"
            .Display = True
            .Color = Color.FromArgb(255, 0, 0, 0)
            .SaveChar = "1"c

            For lvl As Story.StoryTypeEnum = Story.StoryTypeEnum.Foundation To CType(5, Story.StoryTypeEnum)
                .EnabledOnLevel(lvl) = True
            Next

            .IgnoreDrawingBorderOnAboveLevel = True
            .IgnoreDrawingBorderOnBelowLevel = True

            ' All four MF boundary spaces set IsMFSpace. AutoDraw never shifts other levels for a
            ' cell painted with one of them, because these spaces are not mixed with normal ones.
            .IsMFSpace = True

            .TooltipText = "Multi-family space with same conditioning as adjacent space (e.g., other housing unit or conditioned corridor adjacent to living space). Adjacent wall/floor/ceiling surfaces will be treated as adiabatic."

            .SpaceType = Space.SpaceTypeEnum.MFAdiabatic
        End With

        'multifamily buffer space
        spaces.Add(New Space(6))
        zndmbs = spaces.Item(spaces.Count - 1)
        With zndmbs
            .Name = "MF Boundary, Buffer Space" 'used for dealing with stairwells (semienclosed buffer spaces)
            .PassToXML = True
            .XMLname = "MFBufferSpace"
            .Display = True
            .Color = Color.FromArgb(255, 60, 60, 60)
            .SaveChar = "2"c

            For lvl As Story.StoryTypeEnum = Story.StoryTypeEnum.Foundation To CType(5, Story.StoryTypeEnum)
                .EnabledOnLevel(lvl) = True
            Next

            .IgnoreDrawingBorderOnAboveLevel = True
            .IgnoreDrawingBorderOnBelowLevel = True

            .IsMFSpace = True

            .TooltipText = "Multi-family unconditioned buffer space (e.g., enclosed unconditioned stairwell). Adjacent wall/floor/ceiling surfaces will experience temperatures that are the average of living space and outside, with a minimum of 50 deg-F."

            .SpaceType = Space.SpaceTypeEnum.MFBufferSpace
        End With

        'multifamily heated space
        spaces.Add(New Space(6))
        zndmbh = spaces.Item(spaces.Count - 1)
        With zndmbh
            .Name = "MF Boundary, Heated Space"
            .PassToXML = True
            .XMLname = "MFHeatedSpace"
            .Display = True
            .Color = Color.FromArgb(255, 90, 90, 90)
            .SaveChar = "3"c

            For lvl As Story.StoryTypeEnum = Story.StoryTypeEnum.Foundation To CType(5, Story.StoryTypeEnum)
                .EnabledOnLevel(lvl) = True
            Next

            .IgnoreDrawingBorderOnAboveLevel = True
            .IgnoreDrawingBorderOnBelowLevel = True

            .IsMFSpace = True

            .TooltipText = "Multi-family heated space (e.g., shared laundry/equipment space). Adjacent wall/floor/ceiling surfaces will experience temperatures that are the average of living space and outside, with a minimum of 68 deg-F."

            .SpaceType = Space.SpaceTypeEnum.MFHeatedSpace
        End With

        'multifamily non-freezing space
        spaces.Add(New Space(6))
        zndmbu = spaces.Item(spaces.Count - 1)
        With zndmbu
            .Name = "MF Boundary, Non-Freezing Space"
            .PassToXML = True
            .XMLname = "MFNonFreezingSpace"
            .Display = True
            .Color = Color.FromArgb(255, 120, 120, 120)
            .SaveChar = "4"c

            For lvl As Story.StoryTypeEnum = Story.StoryTypeEnum.Foundation To CType(5, Story.StoryTypeEnum)
                .EnabledOnLevel(lvl) = True
            Next

            .IgnoreDrawingBorderOnAboveLevel = True
            .IgnoreDrawingBorderOnBelowLevel = True
            .IsMFSpace = True

            .TooltipText = "Multi-family non-freezing space (e.g., shared parking garage ceiling). Adjacent wall/floor/ceiling surfaces will experience temperatures that float with outside, with a minimum of 40 deg-F."

            .SpaceType = Space.SpaceTypeEnum.MFNonFreezingSpace
        End With

        '----------------

        DupChars = New List(Of Char)
        ' Each space's SaveChar is checked against those seen so far. A repeat only raises a
        ' message box: the loop continues and both spaces stay in the list. The check runs before
        ' Ground, Outside, Roof and MultipleSpaces are added, and those four set no SaveChar, so
        ' they are never compared.
        For Each s In spaces
            If DupChars.Contains(s.SaveChar) Then
                MsgBox("Error: Duplicate Space SaveChar: " & s.SaveChar)
            End If
            DupChars.Add(s.SaveChar)
        Next

        'ground
        spaces.Add(New Space(6))
        ' The last four entries set only a name, a type and, for all but Roof, an XML name. They
        ' set no colour, Display, SaveChar or enabled level.
        Dim grnd As Space = spaces.Item(spaces.Count - 1)
        With grnd
            .Name = "Ground"
            .PassToXML = True
            .XMLname = "Ground"
            .SpaceType = Space.SpaceTypeEnum.Ground
        End With

        'outside
        spaces.Add(New Space(6))
        Dim out As Space = spaces.Item(spaces.Count - 1)
        With out
            .Name = "Outside"
            .PassToXML = True
            .XMLname = "Outside"
            .SpaceType = Space.SpaceTypeEnum.Outside
        End With

        'roof
        spaces.Add(New Space(6))
        Dim zndroof As Space = spaces.Item(spaces.Count - 1)
        With zndroof
            .Name = "Roof"
            .SpaceType = Space.SpaceTypeEnum.Roof
        End With

        'multiple spaces
        spaces.Add(New Space(6))
        Dim multi As Space = spaces.Item(spaces.Count - 1)
        With multi
            .Name = "MultipleSpaces"
            .XMLname = "MultipleSpaces"
            .SpaceType = Space.SpaceTypeEnum.MultipleSpaces
        End With

    End Sub

    'this macro copies the Displayed grid back to the originating (Stored) grid
    Public Sub DrawingCopyArray(ByRef FromArray As UInt16(,), ByRef ToArray As UInt16(,,))
        ' Copies a single-level grid into the ActiveLevelNum slice of a multi-level grid. Loop
        ' bounds come from the source, so the destination's second and third dimensions must reach
        ' at least the source's upper bounds, or the write throws IndexOutOfRangeException.
        ' Destination cells beyond the source's range keep their values. Example: a 0..39 by 0..29
        ' source writes 1,200 cells into ToArray(ActiveLevelNum, 0..39, 0..29).
        Dim i, j, LevelNum, x, y As Integer

        LevelNum = ActiveLevelNum
        x = UBound(FromArray, 1)
        y = UBound(FromArray, 2)

        For i = 0 To x
            For j = 0 To y
                ToArray(LevelNum, i, j) = FromArray(i, j)
            Next
        Next

    End Sub

    Public Sub DrawingCopyArray(ByRef FromArray As UInt16(,,), ByRef ToArray As UInt16(,), Optional ByVal lvlNum As Int16 = -1)
        Dim i, j, LevelNum, x, y As Integer

        ' The default lvlNum of -1 selects ActiveLevelNum, and any other value is used directly as
        ' the level index. Bounds are taken from the source's second and third dimensions, so the
        ' 2D destination must be at least that large.
        If lvlNum = -1 Then
            LevelNum = ActiveLevelNum
        Else
            LevelNum = lvlNum
        End If
        x = UBound(FromArray, 2)
        y = UBound(FromArray, 3)

        For i = 0 To x
            For j = 0 To y
                ToArray(i, j) = FromArray(LevelNum, i, j)
            Next
        Next

    End Sub

    ''' <summary>
    ''' AutoDraw returns -1 on nearly every path. The one other result is the displayed space number
    ''' of the first foundation-level cell for which AutoDraw_PierBeam returns True. That early
    ''' return, like those at level 6 and after ClearDrawing, skips the copies into GridSpaceNumNew
    ''' and GridSpaceNumStored at the end.
    ''' </summary>
    Public Function AutoDraw() As Integer
        Dim startLevelNum, CellX, CellY, LevelNum As Integer
        Dim ClearFlag, Clear2Flag As Boolean
        Dim PierBeamBelowFlag, PierBeamBelowAddPierBeamFlag As Boolean
        Dim HighestLevelDrawn As Integer
        Dim BoundariesUsed As DrawnCellsBoundary
        ' Both shifted numbers start at 0 on every call, and 0 means nothing was recorded. When
        ' several cells qualify, the last one in scan order wins (Y outer, X inner).
        Dim ShiftedRoofSpaceNumber, ShiftedFoundationSpaceNumber As UInt16

        ' With UsingGeoInputFile set, every automatic edit is skipped and only the undo copy, the
        ' write-back and the foundation update run.
        If Not UsingGeoInputFile Then
            'normally checking one level above the displayed level
            startLevelNum = ActiveLevelNum
            ' At level 6 the function returns at once, so neither the undo copy nor the write-back
            ' to the stored grid happens.
            If startLevelNum = 6 Then
                Return -1
            End If

            'find highest drawn level
            BoundariesUsed = CalculateDrawnCellsBoundaryForGridSpaceNumStored(True)
            HighestLevelDrawn = GetHighestLevelDrawn()

            'find first roof and foundation space
            For SpaceIdx As UInt16 = 0 To NumSpaces
                ' Each field is filled only while it is still 0, taking the first index whose
                ' IsDefaultSpace flag is set for level 5 (roof) or level 1 (foundation). With this
                ' file's catalog, those are Unfinished Attic and Slab. Because 0 means unset, a
                ' match at index 0 would not stick, and the scan repeats on each call until a
                ' nonzero index is found.
                If LastRoofSpaceNum = 0 AndAlso spaces(SpaceIdx).IsDefaultSpace(5) Then
                    LastRoofSpaceNum = SpaceIdx
                End If
                If LastFoundationSpaceNum = 0 AndAlso spaces(SpaceIdx).IsDefaultSpace(1) Then
                    LastFoundationSpaceNum = SpaceIdx
                End If
            Next

            'find if there are any spaces on the displayed level and if
            'there are spaces on the above level, used to determine if a shape should be erased on the current level or turned into a plane
            ClearFlag = True
            ' ClearFlag stays True only if no displayed cell in the box has a nonzero SpaceType.
            ' Clear2Flag stays True only if every drawn cell is a deck newly placed over a cell
            ' whose stored space here is not already a deck. Example: painting only new decks
            ' leaves Clear2Flag True, while repainting an existing deck cell or drawing Living
            ' clears it.
            Clear2Flag = True
            For CellY = BoundariesUsed.MinY To BoundariesUsed.MaxY
                For CellX = BoundariesUsed.MinX To BoundariesUsed.MaxX
                    'find if a shape is drawn on the displayed level 
                    If spaces(GridSpaceNumDisplayed(CellX, CellY)).SpaceType <> 0 Then
                        ClearFlag = False 'shape drawn
                        If spaces(GridSpaceNumDisplayed(CellX, CellY)).SpaceType <> Space.SpaceTypeEnum.FlatRoofDeck _
                            Or ((spaces(GridSpaceNumDisplayed(CellX, CellY)).SpaceType = Space.SpaceTypeEnum.FlatRoofDeck) _
                                And (spaces(GridSpaceNumStored(startLevelNum, CellX, CellY)).SpaceType = Space.SpaceTypeEnum.FlatRoofDeck)) Then
                            Clear2Flag = False
                        End If
                    End If
                    ' Once both flags are False no later cell can change them, so both loops stop
                    ' early.
                    If ClearFlag = False And Clear2Flag = False Then Exit For
                Next
                If ClearFlag = False And Clear2Flag = False Then Exit For
            Next

            'erase upper level because the lower level where the shapes were drawn is turned off
            If ClearFlag = True Then Clear2Flag = False
            If ClearFlag = True Then
                ' The whole drawing is cleared when the emptied level is 1, when it is 2 and the
                ' highest drawn level is 3, or when it is 3 and is itself the highest. Example:
                ' emptying level 2 with drawing up to level 3 calls ClearDrawing, but with drawing
                ' up to level 4 it takes the per-cell path instead.
                If startLevelNum = 1 OrElse _
                    (startLevelNum = 2 AndAlso startLevelNum + 1 = HighestLevelDrawn) OrElse _
                    (startLevelNum = 3 AndAlso startLevelNum = HighestLevelDrawn) Then
                    'foundation level, or the current level is the top drawn level: erase the entire drawing
                    ClearDrawing(True)
                    Return -1
                Else
                    'erase levels between displayed level and last level
                    For CellY = BoundariesUsed.MinY To BoundariesUsed.MaxY
                        For CellX = BoundariesUsed.MinX To BoundariesUsed.MaxX
                            ' A cell whose stored space here is under a roof, or is a deck over a
                            ' nonempty cell, is pushed down. This level is cleared and the space
                            ' moves into, or clears, the level below.
                            If spaces(GridSpaceNumStored(startLevelNum, CellX, CellY)).IsUnderRoof OrElse _
                                (spaces(GridSpaceNumStored(startLevelNum, CellX, CellY)).SpaceType = Space.SpaceTypeEnum.FlatRoofDeck AndAlso spaces(GridSpaceNumStored(startLevelNum - 1, CellX, CellY)).SpaceType <> 0) Then
                                'compare with space below
                                'erase the current level, convert the current level's spaces to those on the level below
                                If startLevelNum = 3 Then
                                    For LevelNum = 1 To startLevelNum - 1
                                        AutoDraw_ChangeSpaceForStoredGrid(LevelNum, CellX, CellY, 0)
                                    Next
                                Else
                                    ' Above level 3, the space moves down one level unless the
                                    ' cell two levels down is empty, in which case the level below
                                    ' is cleared instead. At level 2 the test is skipped and level
                                    ' 1 takes the space. Example: at level 4 with level 2 empty
                                    ' here, level 3 becomes 0.
                                    If startLevelNum > 2 AndAlso GridSpaceNumStored(startLevelNum - 2, CellX, CellY) = 0 Then
                                        AutoDraw_ChangeSpaceForStoredGrid(startLevelNum - 1, CellX, CellY, 0)
                                    Else
                                        AutoDraw_ChangeSpaceForStoredGrid(startLevelNum - 1, CellX, CellY, GridSpaceNumStored(startLevelNum, CellX, CellY))
                                    End If
                                End If
                                ' The stored level and the displayed cell are both zeroed, so the
                                ' write-back at the end leaves this level empty for the cell.
                                AutoDraw_ChangeSpaceForStoredGrid(startLevelNum, CellX, CellY, 0)
                                AutoDraw_ChangeSpaceForDisplayedGrid(CellX, CellY, 0)
                            Else
                                'space is being drawn above an empty, roofless, space; draw a shading surface or an underlying space

                                If startLevelNum = 2 AndAlso _
                                    (spaces(GridSpaceNumStored(startLevelNum + 1, CellX, CellY)).SpaceType = Space.SpaceTypeEnum.OpentoBelow _
                                    OrElse spaces(GridSpaceNumStored(startLevelNum + 1, CellX, CellY)).IsUnderRoof) Then
                                    'don't draw a deck atop a cell on the first level with space above it that fills the cell
                                    AutoDraw_ChangeSpaceForDisplayedGrid(CellX, CellY, 0)
                                    GoTo NextCell
                                End If

                                ' Above level 1, if the level below is empty here and the level
                                ' above is under a roof or shading, the displayed cell is left
                                ' blank, so no such surface is pulled down onto empty space.
                                If startLevelNum <> 1 AndAlso _
                                    spaces(GridSpaceNumStored(startLevelNum - 1, CellX, CellY)).SpaceType = 0 Then
                                    If spaces(GridSpaceNumStored(startLevelNum + 1, CellX, CellY)).IsUnderRoof OrElse _
                                        spaces(GridSpaceNumStored(startLevelNum + 1, CellX, CellY)).IsShading Then
                                        AutoDraw_ChangeSpaceForDisplayedGrid(CellX, CellY, 0)
                                        GoTo NextCell
                                    End If
                                End If

                                'shading device or other space below
                                AutoDraw_ChangeSpaceForDisplayedGrid(CellX, CellY, GridSpaceNumStored(startLevelNum + 1, CellX, CellY))
' Every path through this branch, including the jumps, shifts the higher stored levels down one
' step and empties the highest. Example: at level 2 with HighestLevelDrawn 5, levels 3 and 4 take
' the values of 4 and 5, and level 5 becomes 0.
NextCell:
                                For LevelNum = CShort(startLevelNum + 1) To CShort(HighestLevelDrawn - 1)
                                    AutoDraw_ChangeSpaceForStoredGrid(LevelNum, CellX, CellY, GridSpaceNumStored(LevelNum + 1, CellX, CellY))
                                Next
                                AutoDraw_ChangeSpaceForStoredGrid(HighestLevelDrawn, CellX, CellY, 0)
                            End If
                        Next
                    Next
                End If
            End If

            ' Only new decks were drawn. A deck over finished space becomes the last roof space,
            ' and everything above this level inside the box is erased.
            If Clear2Flag = True Then
                For CellY = BoundariesUsed.MinY To BoundariesUsed.MaxY
                    For CellX = BoundariesUsed.MinX To BoundariesUsed.MaxX
                        If spaces(GridSpaceNumDisplayed(CellX, CellY)).SpaceType = Space.SpaceTypeEnum.FlatRoofDeck And spaces(GridSpaceNumStored(startLevelNum - 1, CellX, CellY)).IsFinished Then
                            'If this is a roof top cell then save the roof top cell in case there is a proposed overhang of finished space that is
                            'not supported below by foundation.
                            LastRoofSpaceNum = GridSpaceNumDisplayed(CellX, CellY)
                        End If
                    Next
                Next

                'erase all deeper levels
                For LevelNum = CShort(startLevelNum + 1) To HighestLevelDrawn
                    For CellY = BoundariesUsed.MinY To BoundariesUsed.MaxY
                        For CellX = BoundariesUsed.MinX To BoundariesUsed.MaxX
                            AutoDraw_ChangeSpaceForStoredGrid(LevelNum, CellX, CellY, 0)
                        Next
                    Next
                Next

            Else
                'pier and beam is not mixed with other stuff on the foundation level;
                'check if pier and beam is already stored on the foundation level
                PierBeamBelowFlag = False
                If startLevelNum = 1 Then
                    For CellY = BoundariesUsed.MinY To BoundariesUsed.MaxY
                        For CellX = BoundariesUsed.MinX To BoundariesUsed.MaxX
                            If spaces(GridSpaceNumStored(startLevelNum, CellX, CellY)).SpaceType = Space.SpaceTypeEnum.PierBeam Then
                                PierBeamBelowFlag = True
                                Exit For
                            End If
                        Next
                        If PierBeamBelowFlag = True Then Exit For
                    Next
                End If
                ' PierBeamBelowAddPierBeamFlag starts False and is handed to AutoDraw_PierBeam
                ' alongside PierBeamBelowFlag for each changed foundation cell.
                PierBeamBelowAddPierBeamFlag = False

                For CellY = BoundariesUsed.MinY To BoundariesUsed.MaxY
                    For CellX = BoundariesUsed.MinX To BoundariesUsed.MaxX
                        ' Only cells whose displayed value differs from the stored one at this
                        ' level are processed, so repainting a cell with the same space changes
                        ' nothing.
                        If GridSpaceNumDisplayed(CellX, CellY) <> GridSpaceNumStored(startLevelNum, CellX, CellY) Then
                            'a different shape is replacing a pre-existing shape
                            If spaces(GridSpaceNumDisplayed(CellX, CellY)).SpaceType <> 0 Then
                                If spaces(GridSpaceNumDisplayed(CellX, CellY)).SpaceType <> Space.SpaceTypeEnum.GarageRoof Then

                                    ' An attic, finished attic or vaulted ceiling that is not over
                                    ' a garage, or a deck over finished space, is recorded. After
                                    ' the scan it replaces LastRoofSpaceNum, which is passed to
                                    ' the level handlers.
                                    If spaces(GridSpaceNumDisplayed(CellX, CellY)).IsUnderRoof And Not spaces(GridSpaceNumDisplayed(CellX, CellY)).SpaceType = Space.SpaceTypeEnum.PorchRoofOverhang And Not spaces(GridSpaceNumStored(startLevelNum - 1, CellX, CellY)).SpaceType = Space.SpaceTypeEnum.Garage Then
                                        'if this is an unfinished attic, finished attic, vaulted ceiling then save it in case there is a proposed overhang of
                                        'finished space that is not supported below by foundation.
                                        'Don't bother if the space under the attic is a garage.
                                        ShiftedRoofSpaceNumber = GridSpaceNumDisplayed(CellX, CellY)

                                    ElseIf spaces(GridSpaceNumDisplayed(CellX, CellY)).SpaceType = Space.SpaceTypeEnum.FlatRoofDeck And spaces(GridSpaceNumStored(startLevelNum - 1, CellX, CellY)).IsFinished Then
                                        'if this is a roof top cell then save the roof top cell in case there is a proposed overhang of finished space that is
                                        'not supported below by foundation.
                                        ShiftedRoofSpaceNumber = GridSpaceNumDisplayed(CellX, CellY)
                                    End If
                                End If

                                'record the number of the foundation space that is shifted
                                'foundation refers to slabs, PierBeam, crawlspaces, basements
                                If spaces(GridSpaceNumDisplayed(CellX, CellY)).IsFoundationSpace Then
                                    ShiftedFoundationSpaceNumber = GridSpaceNumDisplayed(CellX, CellY)
                                End If
                            End If

                            ' On level 1 the pier-and-beam check runs before any shift. If it
                            ' returns True, AutoDraw returns this cell's displayed number at once
                            ' and skips the remaining cells and the final copies.
                            If startLevelNum = 1 Then
                                If AutoDraw_PierBeam(CellX, CellY, PierBeamBelowFlag, PierBeamBelowAddPierBeamFlag) Then
                                    Return GridSpaceNumDisplayed(CellX, CellY)
                                End If
                            End If

                            'a swap between pier and beam and slab does not shift the other levels
                            If spaces(GridSpaceNumStored(startLevelNum, CellX, CellY)).SpaceType = Space.SpaceTypeEnum.PierBeam AndAlso spaces(GridSpaceNumDisplayed(CellX, CellY)).SpaceType = Space.SpaceTypeEnum.Slab Then Continue For
                            If spaces(GridSpaceNumStored(startLevelNum, CellX, CellY)).SpaceType = Space.SpaceTypeEnum.Slab AndAlso spaces(GridSpaceNumDisplayed(CellX, CellY)).SpaceType = Space.SpaceTypeEnum.PierBeam Then Continue For

                            'If the displayed grid has an MF space then don't let any actions shift the spaces in any
                            'way since MF spaces are not allowed to be mixed with the normal spaces.
                            If spaces(GridSpaceNumDisplayed(CellX, CellY)).IsMFSpace Then Continue For

                            ' Each changed cell is handed to the handler for its level:
                            ' foundation, first story, or any higher level below 6. The two story
                            ' handlers also receive the cell's stored value from before the
                            ' change.
                            If startLevelNum = 1 Then
                                AutoDraw_FoundationLevel(startLevelNum, CellX, CellY, HighestLevelDrawn, LastRoofSpaceNum)

                            ElseIf startLevelNum = 2 Then
                                AutoDraw_FirstStory(startLevelNum, CellX, CellY, HighestLevelDrawn, LastRoofSpaceNum, LastFoundationSpaceNum, GridSpaceNumStored(startLevelNum, CellX, CellY))

                            ElseIf startLevelNum <> 6 Then
                                AutoDraw_UpperStory(startLevelNum, CellX, CellY, HighestLevelDrawn, LastRoofSpaceNum, LastFoundationSpaceNum, GridSpaceNumStored(startLevelNum, CellX, CellY))

                            End If

                        End If

                    Next

                Next

                ' Nonzero recorded numbers replace the remembered last roof and foundation spaces,
                ' so later AutoDraw calls start from the most recently painted ones.
                If ShiftedRoofSpaceNumber <> 0 Then
                    'saves a copy of the displayed roof like space
                    LastRoofSpaceNum = ShiftedRoofSpaceNumber
                End If

                If ShiftedFoundationSpaceNumber <> 0 Then
                    'saves a copy of the displayed foundation like space
                    LastFoundationSpaceNum = ShiftedFoundationSpaceNumber
                End If

            End If
        End If

        'copy displayed grid to the new copy grid for the grid that
        'tracks changes to be appended to the undo record for undo/redo
        Array.Copy(GridSpaceNumDisplayed, GridSpaceNumNew, GridSpaceNumDisplayed.Length)

        'copy array containing only one level to array containing all levels
        DrawingCopyArray(GridSpaceNumDisplayed, GridSpaceNumStored)
        ' It runs after the write-back, so it sees the final stored grid.
        UpdateHasFoundationTypes()

        Return -1

    End Function

    Private Sub AutoDraw_ChangeSpaceForDisplayedGrid(ByVal CellX As Integer, ByVal CellY As Integer, ByVal NewSpace As UInt16)
        Dim Cell As UndoRedoCell

        ' The cell's old displayed value is captured before the overwrite. It is appended to the
        ' undo state only when it differs from NewSpace, so no-op writes add no undo entries.
        Cell = New UndoRedoCell(New Point((CellX), (CellY)), ActiveLevelNum, GridSpaceNumDisplayed(CellX, CellY))
        GridSpaceNumDisplayed(CellX, CellY) = NewSpace
        If Cell.SpaceNum <> NewSpace Then
            AppendUndoStateCell(Cell)
        End If

    End Sub

    Private Sub AutoDraw_ChangeSpaceForStoredGrid(ByVal LevelNum As Integer, ByVal CellX As Integer, ByVal CellY As Integer, ByVal NewSpace As UInt16)
        Dim Cell As UndoRedoCell

        ' Same as the displayed helper, but for one level of the stored grid. The level is
        ' narrowed with CShort for the undo cell, so a level outside Short's range throws an
        ' OverflowException.
        Cell = New UndoRedoCell(New Point((CellX), (CellY)), CShort(LevelNum), GridSpaceNumStored(LevelNum, CellX, CellY))
        GridSpaceNumStored(LevelNum, CellX, CellY) = NewSpace
        If Cell.SpaceNum <> NewSpace Then
            AppendUndoStateCell(Cell)
        End If

    End Sub

End Class
