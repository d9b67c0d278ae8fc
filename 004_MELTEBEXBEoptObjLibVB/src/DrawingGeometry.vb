' Holds a house's drawn floor plan together with its building inputs (bed, bath and occupant
' counts, foundation heights) and its view state (zoom, scroll, rendering angles). The long
' constructor chains to the short one, which builds the spaces and stories, and then parses the
' saved "SpacesDrawn" text. SetSpaceStrings and SetLevelFromString turn that text into
' GridSpaceNumStored, a level-by-column-by-row grid of space numbers, and derive the displayed and
' working grids from it. SpacesDrawnRepresentation and GetLevelString reverse the process, and
' Save passes the result to the base save along with the scalar fields. DeepCopy clones every
' grid, list and surface set, and UpdateCellPos derives per-cell foot and pixel positions from
' NumGridCells.
Imports MELTEBEX.BEopt.BEoptCommon

Public Partial Class DrawingGeometry
    Inherits DBProjectObject

#Region "Variables"

#Region "Model Inputs"

    ''' <summary>
    ''' DeepCopy either deep-copies this renderer or leaves the copy's renderer as Nothing. When the
    ''' renderer is set, DeepCopy reads its angles and zoom into the copy's Rendering* fields.
    ''' </summary>
    Private _DwgRenderer As DrawingRendering

    Private _NumBeds As Integer
    Private _NumBaths As Integer
    ''' <summary>
    ''' Nothing means no occupant count is set. Save writes it with Nullable ToString, which gives
    ''' an empty string when there is no value.
    ''' </summary>
    Private _NumOccupants As Integer?
    Private _FFA As Single
    Private _RetrofitAgeOfHome As Single

    Private _CrawlspaceHeight As Single
    Private _PierbeamHeight As Single
    Private _BasementHeight As Single
    Private _FoundationAboveGradeHeight As Single

    Private _GeometryErrorID As Integer
    Private _GeometryWarningID As Integer

    ''' <summary>
    ''' Both scroll positions start at -1. The long constructor overwrites them with the stored
    ''' values, and Save persists them.
    ''' </summary>
    Private _ScrollVerticalPosition As Integer = -1
    Private _ScrollHorizontalPosition As Integer = -1
    Private _ZoomScale As Integer
    ''' <summary>
    ''' SetSpaceStrings sets this to DrawingAreaSize by DrawingAreaSize (200 x 200). UpdateCellPos
    ''' returns early when either side is 0, and SpacesDrawnRepresentation writes nothing unless X
    ''' is greater than 1.
    ''' </summary>
    Private _NumGridCells As Point

    ''' <summary>
    ''' A space's index in this list is the number stored in the grid arrays. Per the NumSpaces
    ''' comment, one entry is the MiscNull space. Entry 0's SaveChar is the character
    ''' SetLevelFromString excludes from the OpenProj bounds.
    ''' </summary>
    Public spaces As IList(Of Space)
    Public stories As IList(Of Story)

    Public UndoNum As Integer
    Public RedoNum As Integer

    ''' <summary>
    ''' Index into spaces. ActiveSpaceNum maps it to the first space of the same SpaceType.
    ''' </summary>
    Private _ActiveSpaceButtonIndex As Short
    Private _ActiveLevelNum As Short
    Private _Surfaces As SurfaceArrayList
    Private IslandBorderSurfaces As SurfaceArrayList
    Private _NumSurfaces As Integer
    Private NumIslandBorderSurfaces As Short

    ''' <summary>
    ''' OpenProjMin and OpenProjMax form the bounding box of cells that do not hold space 0.
    ''' SetLevelFromString only widens this box and never shrinks it, so it keeps whatever starting
    ''' values it had.
    ''' </summary>
    Public OpenProjMin As Cell
    Public OpenProjMax As Cell
    Public CellPos As CellPosType

    Private _DrawingGeometryXML As String
    Private _PriorDrawingGeometryXML As String

    Private WindowAreaFractionOfWallArea As Single
    Private WindowAreaFractionOfTotalFront As Single
    Private WindowAreaFractionOfTotalBack As Single
    Private WindowAreaFractionOfTotalLeft As Single
    Private WindowAreaFractionOfTotalRight As Single

    Private WindowAreaWallRatioFront As Single
    Private WindowAreaWallRatioBack As Single
    Private WindowAreaWallRatioLeft As Single
    Private WindowAreaWallRatioRight As Single

    Private WindowAreaSqftFront As Single
    Private WindowAreaSqftBack As Single
    Private WindowAreaSqftLeft As Single
    Private WindowAreaSqftRight As Single

    Private DoorAreaSqft As Single

    Private EavesDepth As Single

    Private LeftNeighborOffsetX As Single
    Private RightNeighborOffsetX As Single
    Private BackNeighborOffsetX As Single
    Private FrontNeighborOffsetX As Single

    Private OverhangDepth As Single
    Private OverhangOffset As Single
    Private OverhangWidthExtension As Single
    ''' <summary>
    ''' A 5 x 5 grid, with indexes 0 to 4 in each direction. DeepCopy reallocates it at the same
    ''' size before copying.
    ''' </summary>
    Private OverhangAvailable(4, 4) As Boolean

    Private BuildingOrientation As Single

    Public RenderingRotateAngleVertical As Single = 45
    Public RenderingRotateAngleZ As Single = 45
    Public RenderingZoomFactor As Single = 1.0F

    Public UsingGeoInputFile As Boolean = False
    Public Property IsLoading As Boolean

    Private LastFoundationSpaceNum As UShort
    Private LastRoofSpaceNum As UShort
    Private HasPierBeamFoundationType As Boolean = False
    Private HasCrawlspaceOrBasementFoundationType As Boolean = False

    ''' <summary>
    ''' Indexed as (level, column, row). SetSpaceStrings allocates it as (0..NumStories+1, 0..X+1,
    ''' 0..Y+1), which is 8 x 202 x 202 for a 200-cell grid. Parsing fills columns and rows from 1.
    ''' </summary>
    Public GridSpaceNumStored(,,) As UShort
    ''' <summary>
    ''' A two-dimensional copy of level DefaultLevel from GridSpaceNumStored. SetSpaceStrings
    ''' creates it only when the saved text reaches that level.
    ''' </summary>
    Public GridSpaceNumDisplayed(,) As UShort
    ''' <summary>
    ''' Sized like one level of GridSpaceNumStored and filled through DrawingCopyArray with level
    ''' argument -1.
    ''' </summary>
    Public GridSpaceNumNew(,) As UInt16

    ''' <summary>
    ''' SetSpaceStrings re-creates both arrays with bounds 0..NumUndosAndRedos, which gives 16 slots
    ''' each.
    ''' </summary>
    Public UndoStates() As UndoRedoState
    Public RedoStates() As UndoRedoState

    Public Const NumUndosAndRedos As Short = 15
    ''' <summary>
    ''' Fixes the level dimension of GridSpaceNumStored at 0..NumStories+1, which is 0..7.
    ''' </summary>
    Public Const NumStories As Short = 6
    Private Const MaxZoomScale As Short = 1

    ''' <summary>
    ''' Level 2 is the active level on construction. It is also the level copied into
    ''' GridSpaceNumDisplayed.
    ''' </summary>
    Public Const DefaultLevel As Short = 2

    Private Const NoData As Integer = -99999
    Private Const CoordRes As Short = 3
    ''' <summary>
    ''' Serves two roles. It is the grid size per side when loading and the window width used when
    ''' saving. UpdateCellPos also treats it as a total length in feet, so 200 cells give 1 ft per
    ''' cell.
    ''' </summary>
    Public Const DrawingAreaSize As Short = 200
    Public Const NumPixelsPerGridBox As Short = 10
    Public Const NumLinesPerMajor As Short = 5

#End Region

#End Region

#Region "Properties"

    ''' <summary>
    ''' SetSpaceStrings runs last because each saved character is matched against the spaces that
    ''' the chained constructor has already built. When _isNew is True, ClearData runs twice: once
    ''' in the chained constructor and once here.
    ''' </summary>
    Public Sub New(ByVal newID As Integer, ByVal retrofitAgeOfHome As Single, ByVal crawlspaceHeight As Single,
                   ByVal basementHeight As Single, ByVal foundationAboveGradeHeight As Single, ByVal errorID As Integer, ByVal warningID As Integer,
                   ByVal pierbeamHeight As Single, ByVal spacesDrawn As String, ByVal zoomScale As Int32, ByVal scrollHoriz As Int32, ByVal scrollVert As Int32,
                   ByVal renderRotateVertical As Single, ByVal renderRotateZ As Single, ByVal renderZoomFactor As Single,
                   ByVal numBeds As Int32, ByVal numBaths As Int32, ByVal numOccupants As Int32?,
                   Optional ByVal _isNew As Boolean = False)
        Me.New(newID, _isNew)

        Me._NumBeds = numBeds
        Me._NumBaths = numBaths
        Me._NumOccupants = numOccupants

        Me._RetrofitAgeOfHome = retrofitAgeOfHome

        Me._CrawlspaceHeight = crawlspaceHeight
        Me._PierbeamHeight = pierbeamHeight
        Me._BasementHeight = basementHeight
        Me._FoundationAboveGradeHeight = foundationAboveGradeHeight

        Me._GeometryErrorID = errorID
        Me._GeometryWarningID = warningID

        Me._ZoomScale = zoomScale
        Me._ScrollHorizontalPosition = scrollHoriz
        Me._ScrollVerticalPosition = scrollVert

        Me.RenderingRotateAngleVertical = renderRotateVertical
        Me.RenderingRotateAngleZ = renderRotateZ
        Me.RenderingZoomFactor = renderZoomFactor

        ClearData()

        SetSpaceStrings(spacesDrawn)
    End Sub

    ''' <summary>
    ''' Sets the defaults of 3 beds, 2 baths and no occupant count. New objects also get a fresh
    ''' CellPos, InitializeVars, InitializeStories and ClearData. InitializeSpaces and
    ''' UpdateSpacesVisibilityAndPositions run in every case. For objects that are not new, stories
    ''' stays empty here.
    ''' </summary>
    Public Sub New(ByVal newID As Integer, ByVal _isNew As Boolean)
        MyBase.New(newID, "BEoptGeometry", False)

        ' This assignment goes through the property setter, so it also sets IsDirty.
        ZoomScale = 1

        _NumBaths = 2
        _NumOccupants = Nothing
        _NumBeds = 3

        Me.IsNew = _isNew

        stories = New List(Of Story)
        spaces = New List(Of Space)

        If _isNew Then
            CellPos = New CellPosType
        End If

        ActiveLevelNum = DrawingGeometry.DefaultLevel

        If _isNew Then
            InitializeVars()
        End If

        InitializeSpaces()

        If _isNew Then
            InitializeStories()
        End If

        UpdateSpacesVisibilityAndPositions()

        Surfaces = New SurfaceArrayList
        IslandBorderSurfaces = New SurfaceArrayList

        If _isNew Then
            ClearData()
        End If
    End Sub

    Public Property DwgRenderer() As DrawingRendering
        Get
            Return _DwgRenderer
        End Get
        Set(ByVal value As DrawingRendering)
            _DwgRenderer = value
        End Set
    End Property

    Public ReadOnly Property NumberStories() As Short
        Get
            Return DrawingGeometry.NumStories
        End Get
    End Property

    Public Property ActiveSpaceButtonIndex() As Short
        Get
            Return _ActiveSpaceButtonIndex
        End Get
        Set(ByVal Value As Short)
            If Value <> _ActiveSpaceButtonIndex Then
                _ActiveSpaceButtonIndex = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Scans from index 0 and returns the first space whose SpaceType matches the active button's
    ''' space. With two spaces of the same type at 3 and 5, button index 5 yields 3. The loop always
    ''' reaches the button's own index if no earlier match exists.
    ''' </summary>
    Public ReadOnly Property ActiveSpaceNum() As UShort
        Get
            For i As Integer = 0 To spaces.Count - 1
                If spaces(i).SpaceType = spaces(ActiveSpaceButtonIndex).SpaceType Then
                    Return i
                End If
            Next
            Throw New Exception("Cannot find ActiveSpaceNum")
        End Get
    End Property

    ''' <summary>
    ''' Count minus one. SetLevelFromString uses this as an inclusive upper bound (0 To NumSpaces),
    ''' so every index 0..Count-1 is searched.
    ''' </summary>
    Public ReadOnly Property NumSpaces() As UShort
        Get
            If spaces Is Nothing Then
                Return 0
            Else
                'Subtract one for the MiscNull space
                Return spaces.Count - 1
            End If
        End Get
    End Property

    ''' <summary>
    ''' Subtracts one on the assumption that the MiscNull space is among the non-temporary ones.
    ''' </summary>
    Public ReadOnly Property NumNonTemporarySpaces() As UShort
        Get
            If spaces Is Nothing Then
                Return 0
            Else
                'Subtract one for the MiscNull space
                Return (From s In spaces Where Not s.IsTemporary Select s).Count - 1
            End If
        End Get
    End Property

    ''' <summary>
    ''' This setter, and the ones for horizontal scroll, zoom, retrofit age and the foundation
    ''' heights, set IsDirty even when the value is unchanged.
    ''' </summary>
    Public Property ScrollVerticalPosition() As Integer
        Get
            Return _ScrollVerticalPosition
        End Get
        Set(ByVal Value As Integer)
            _ScrollVerticalPosition = Value
            Me.IsDirty = True
        End Set
    End Property

    Public Property ScrollHorizontalPosition() As Integer
        Get
            Return _ScrollHorizontalPosition
        End Get
        Set(ByVal Value As Integer)
            _ScrollHorizontalPosition = Value
            Me.IsDirty = True
        End Set
    End Property

    Public Property ZoomScale() As Integer
        Get
            Return _ZoomScale
        End Get
        Set(ByVal Value As Integer)
            _ZoomScale = Value
            Me.IsDirty = True
        End Set
    End Property

    Public Property NumGridCells() As Point
        Get
            Return _NumGridCells
        End Get
        Set(ByVal Value As Point)
            _NumGridCells = Value
        End Set
    End Property

    Public Property NumBeds() As Integer
        Get
            Return _NumBeds
        End Get
        Set(ByVal value As Integer)
            ' IsDirty is set only when the value actually changes. NumBaths follows the same rule.
            If Not value = _NumBeds Then
                Me.IsDirty = True
            End If
            _NumBeds = value
        End Set
    End Property

    Public Property NumBaths() As Integer
        Get
            Return _NumBaths
        End Get
        Set(ByVal value As Integer)
            If Not value = _NumBaths Then
                Me.IsDirty = True
            End If
            _NumBaths = value
        End Set
    End Property

    Public Property NumOccupants() As Integer?
        Get
            Return _NumOccupants
        End Get
        Set(ByVal value As Integer?)
            ' Nullable.Equals treats two Nothing values as equal and treats Nothing against a
            ' number as different. Clearing a set count therefore marks the object dirty.
            If Not Nullable.Equals(value, _NumOccupants) Then
                Me.IsDirty = True
            End If
            _NumOccupants = value
        End Set
    End Property

    Public Property FFA() As Single
        Get
            Return _FFA
        End Get
        Set(ByVal value As Single)
            ' Does not set IsDirty, and Save does not write FFA.
            _FFA = value
        End Set
    End Property

    Public Property RetrofitAgeOfHome() As Single
        Get
            Return _RetrofitAgeOfHome
        End Get
        Set(ByVal value As Single)
            _RetrofitAgeOfHome = value
            Me.IsDirty = True
        End Set
    End Property


    Public Property CrawlspaceHeight() As Single
        Get
            Return _CrawlspaceHeight
        End Get
        Set(ByVal Value As Single)
            _CrawlspaceHeight = Value
            Me.IsDirty = True
        End Set
    End Property

    Public Property PierbeamHeight() As Single
        Get
            Return _PierbeamHeight
        End Get
        Set(ByVal Value As Single)
            _PierbeamHeight = Value
            Me.IsDirty = True
        End Set
    End Property

    Public Property BasementHeight() As Single
        Get
            Return _BasementHeight
        End Get
        Set(ByVal Value As Single)
            _BasementHeight = Value
            Me.IsDirty = True
        End Set
    End Property

    Public Property FoundationAboveGradeHeight() As Single
        Get
            Return _FoundationAboveGradeHeight
        End Get
        Set(ByVal Value As Single)
            _FoundationAboveGradeHeight = Value
            Me.IsDirty = True
        End Set
    End Property

    Public Property GeometryErrorID() As Integer
        Get
            Return _GeometryErrorID
        End Get
        Set(ByVal Value As Integer)
            ' The error and warning IDs do not set IsDirty, but Save writes both.
            _GeometryErrorID = Value
        End Set
    End Property

    Public Property GeometryWarningID() As Integer
        Get
            Return _GeometryWarningID
        End Get
        Set(ByVal Value As Integer)
            _GeometryWarningID = Value
        End Set
    End Property

    Public Property ActiveLevelNum() As Short
        Get
            Return _ActiveLevelNum
        End Get
        Set(ByVal Value As Short)
            _ActiveLevelNum = Value
        End Set
    End Property

    Public Property Surfaces() As SurfaceArrayList
        Get
            Return _Surfaces
        End Get
        Set(ByVal Value As SurfaceArrayList)
            _Surfaces = Value
        End Set
    End Property

    Public Property NumSurfaces() As Integer
        Get
            Return _NumSurfaces
        End Get
        Set(ByVal Value As Integer)
            _NumSurfaces = Value
        End Set
    End Property

    Public Property DrawingGeometryXML() As String
        Get
            Return _DrawingGeometryXML
        End Get
        Set(ByVal Value As String)
            _DrawingGeometryXML = Value
        End Set
    End Property

    Public Property PriorDrawingGeometryXML() As String
        Get
            Return _PriorDrawingGeometryXML
        End Get
        Set(ByVal Value As String)
            _PriorDrawingGeometryXML = Value
        End Set
    End Property

    ''' <summary>
    ''' Builds one block per story, using StoryType as the level index into GridSpaceNumStored. Rows
    ''' are joined by "|" and blocks by "^". Passing DrawingAreaSize limits each block to columns
    ''' and rows 1..200. SetSpaceStrings reads block n back as level n, so the two agree only when
    ''' stories are ordered with StoryType equal to their position.
    ''' </summary>
    Public ReadOnly Property SpacesDrawnRepresentation() As String
        Get
            Dim sb As New System.Text.StringBuilder()

            If NumGridCells.X > 1 Then
                For Each storyItem As Story In stories
                    sb.Append(GetLevelString(storyItem.StoryType, NumGridCells.X, NumGridCells.Y, spaces, GridSpaceNumStored, "|", DrawingGeometry.DrawingAreaSize) + "^")
                Next
            End If

            If sb.Length > 0 Then
                ' Removes the "^" appended after the last block. Six stories therefore give six
                ' blocks separated by five carets.
                sb.Length -= 1
            End If

            Return sb.ToString
        End Get
    End Property

#End Region

#Region "Functions / Subs"

    Public Sub [Save]()
        ' Parameters are cleared first so that none left on the shared command carry into this
        ' save.
        DBManagement.ProjectDBCommand.Parameters.Clear()

        ' Single values are written with the invariant culture so the decimal separator is always
        ' a period. Integer counts use the "d" format, and an unset NumOccupants becomes an empty
        ' string.
        MyBase.Save(New List(Of Tuple(Of String, String))(New Tuple(Of String, String)() { _
                Tuple.Create(Of String, String)("RetrofitAgeOfHome", _RetrofitAgeOfHome.ToString(System.Globalization.CultureInfo.InvariantCulture)),
                Tuple.Create(Of String, String)("CrawlspaceHeight", _CrawlspaceHeight.ToString(System.Globalization.CultureInfo.InvariantCulture)),
                Tuple.Create(Of String, String)("BasementHeight", _BasementHeight.ToString(System.Globalization.CultureInfo.InvariantCulture)),
                Tuple.Create(Of String, String)("FoundationAboveGradeHeight", _FoundationAboveGradeHeight.ToString(System.Globalization.CultureInfo.InvariantCulture)),
                Tuple.Create(Of String, String)("GeometryErrorID", _GeometryErrorID.ToString("d")),
                Tuple.Create(Of String, String)("GeometryWarningID", _GeometryWarningID.ToString("d")),
                Tuple.Create(Of String, String)("SpacesDrawn", SpacesDrawnRepresentation),
                Tuple.Create(Of String, String)("PierBeamHeight", _PierbeamHeight.ToString(System.Globalization.CultureInfo.InvariantCulture)),
                Tuple.Create(Of String, String)("ZoomScale", _ZoomScale.ToString),
                Tuple.Create(Of String, String)("ScrollVerticalPosition", _ScrollVerticalPosition.ToString),
                Tuple.Create(Of String, String)("ScrollHorizontalPosition", _ScrollHorizontalPosition.ToString),
                Tuple.Create(Of String, String)("NumBeds", _NumBeds.ToString("d")),
                Tuple.Create(Of String, String)("NumBaths", _NumBaths.ToString("d")),
                Tuple.Create(Of String, String)("NumOccupants", _NumOccupants.ToString)
                }), Nothing)

        ' Each story is saved after the geometry record, with this object's ID passed in.
        For Each storyItem As Story In stories
            storyItem.Save(Me.ID)
        Next

    End Sub

    ''' <summary>
    ''' MemberwiseClone copies every field first, and each reference-typed member is then replaced
    ''' with its own copy. GridSpaceNumStored, GridSpaceNumDisplayed, GridSpaceNumNew, the undo and
    ''' redo arrays, CellPos and both surface lists must already exist. Otherwise UBound or the
    ''' member calls fail, for example after SetSpaceStrings returned early.
    ''' </summary>
    Public Function DeepCopy(ByVal IsTemporary As Boolean, ByVal csID As Integer, ByVal newRenderer As Boolean) As DrawingGeometry
        Dim dg As DrawingGeometry
        Dim NumX As Integer, NumY As Integer
        Dim NumZ As Integer, iCopy As Integer

        'Make a shallow copy
        dg = CType(Me.MemberwiseClone, DrawingGeometry)
        If IsTemporary Then
            dg.IsTemporary = True
        End If

        If newRenderer Then
            ' Requires the source renderer to be set whenever newRenderer is True.
            dg.DwgRenderer = Me.DwgRenderer.DeepCopy()
        Else
            dg.DwgRenderer = Nothing
        End If
        ' Reads from the source renderer in both branches when it is set; otherwise the
        ' cloned view fields are kept.
        If Me.DwgRenderer IsNot Nothing Then
            dg.RenderingRotateAngleVertical = Me.DwgRenderer.RotateAngleVertical
            dg.RenderingRotateAngleZ = Me.DwgRenderer.RotateAngleZ
            dg.RenderingZoomFactor = Me.DwgRenderer.zoomFactor
        End If

        'Make a deep copy
        'spaces
        dg.spaces = New List(Of Space)
        For iCopy = 0 To Me.spaces.Count - 1
            ' Each space and story is copied with the same IsTemporary flag as the geometry.
            dg.spaces.Add(Me.spaces(iCopy).DeepCopy(IsTemporary))
        Next

        dg.stories = New List(Of Story)
        For iCopy = 0 To Me.stories.Count - 1
            dg.stories.Add(Me.stories(iCopy).DeepCopy(IsTemporary))
        Next

        'Array of spaces. SpaceNum stored here for the level, row, column cell of that space
        NumX = UBound(Me.GridSpaceNumStored, 1)
        NumY = UBound(Me.GridSpaceNumStored, 2)
        NumZ = UBound(Me.GridSpaceNumStored, 3)
        ReDim dg.GridSpaceNumStored(NumX, NumY, NumZ)
        ' The target is allocated with the same bounds, so Array.Copy over Length elements maps
        ' every (level, column, row) to the same position. For a 200-cell grid that is 8 * 202 *
        ' 202 = 326,432 elements.
        System.Array.Copy(Me.GridSpaceNumStored, dg.GridSpaceNumStored, Me.GridSpaceNumStored.Length)
        'Array of spaces that are displayed, but with WindowWidth and DoorWidth spaces
        NumX = UBound(Me.GridSpaceNumDisplayed, 1)
        NumY = UBound(Me.GridSpaceNumDisplayed, 2)
        ReDim dg.GridSpaceNumDisplayed(NumX, NumY)
        System.Array.Copy(Me.GridSpaceNumDisplayed, dg.GridSpaceNumDisplayed, Me.GridSpaceNumDisplayed.Length)
        'Storage array
        NumX = UBound(Me.GridSpaceNumNew, 1)
        NumY = UBound(Me.GridSpaceNumNew, 2)
        ReDim dg.GridSpaceNumNew(NumX, NumY)
        System.Array.Copy(Me.GridSpaceNumNew, dg.GridSpaceNumNew, Me.GridSpaceNumNew.Length)

        NumX = UBound(Me.UndoStates)
        ReDim dg.UndoStates(NumX)
        System.Array.Copy(Me.UndoStates, dg.UndoStates, Me.UndoStates.Length)

        NumX = UBound(Me.RedoStates)
        ReDim dg.RedoStates(NumX)
        System.Array.Copy(Me.RedoStates, dg.RedoStates, Me.RedoStates.Length)

        dg.Surfaces = Me.Surfaces.DeepClone

        dg.IslandBorderSurfaces = Me.IslandBorderSurfaces.DeepClone

        ' A fresh 5 x 5 array receives all 25 values, so the clone no longer shares the source's
        ' array.
        ReDim dg.OverhangAvailable(4, 4)
        System.Array.Copy(Me.OverhangAvailable, dg.OverhangAvailable, Me.OverhangAvailable.Length)

        dg.CellPos = Me.CellPos.DeepCopy

        ' Temporary copies are flagged new with ID 0. Other copies use csID.
        dg.FlagAsNew(IIf(IsTemporary, 0, csID))
        Return dg

    End Function

    ''' <summary>
    ''' Builds boundary positions 0..X+1 in feet and in pixels, walking from the far edge back to 0.
    ''' For example, with X = 200 and 10 pixels per foot, LeftFt(ix) = ix * (200 / 200) = ix and
    ''' LeftGS(ix) = 10 * ix. RightGS(ix) and RightFt(ix) copy the next boundary's left values.
    ''' Because the loop runs downward, index ix+1 is already filled; the last index X+1 gets left
    ''' values only.
    ''' </summary>
    Public Sub UpdateCellPos(ByVal PanelWidth As Integer, ByVal PanelHeight As Integer, ByVal NumPixelsPerGridBox As Short, ByVal NumPixelsPerFoot As Short)
        Dim ix As Integer, iy As Integer, m As Integer

        If Me.NumGridCells.X = 0 Then Exit Sub
        If Me.NumGridCells.Y = 0 Then Exit Sub

        ' ReDim Preserve keeps values already present, so CellPos must exist before this call.
        ReDim Preserve Me.CellPos.LeftGS(Me.NumGridCells.X + 1)
        ReDim Preserve Me.CellPos.LeftFt(Me.NumGridCells.X + 1)
        ReDim Preserve Me.CellPos.LeftOffset(Me.NumGridCells.X + 1)
        ReDim Preserve Me.CellPos.RightGS(Me.NumGridCells.X + 1)
        ReDim Preserve Me.CellPos.RightFt(Me.NumGridCells.X + 1)
        ReDim Preserve Me.CellPos.RightOffset(Me.NumGridCells.X + 1)

        ReDim Preserve Me.CellPos.TopGS(Me.NumGridCells.Y + 1)
        ReDim Preserve Me.CellPos.TopFt(Me.NumGridCells.Y + 1)
        ReDim Preserve Me.CellPos.TopOffset(Me.NumGridCells.Y + 1)
        ReDim Preserve Me.CellPos.BottomGS(Me.NumGridCells.Y + 1)
        ReDim Preserve Me.CellPos.BottomFt(Me.NumGridCells.Y + 1)
        ReDim Preserve Me.CellPos.BottomOffset(Me.NumGridCells.Y + 1)

        'Set up cell positions for the x-direction
        m = PanelWidth
        For ix = Me.NumGridCells.X + 1 To 0 Step -1
            ' The NumPixelsPerGridBox parameter hides the class constant of the same name. m
            ' starts at the panel width and drops by NumPixelsPerFoot each step. With a width of
            ' 2020, 10 pixels per foot and 50 per box, 2020 Mod 50 = 20 gives both offsets 1. The
            ' next step, 2010 Mod 50 = 10, counts as on a line and sets RightOffset to 0.
            If m Mod NumPixelsPerGridBox = NumPixelsPerFoot Then
                'On a line.
                Me.CellPos.LeftOffset(ix) = 1
                Me.CellPos.RightOffset(ix) = 0
            Else
                Me.CellPos.LeftOffset(ix) = 1
                Me.CellPos.RightOffset(ix) = 1
            End If

            ' The division with / yields a Double, so 400 cells would give 0.5 ft per cell.
            Me.CellPos.LeftFt(ix) = ix * (DrawingGeometry.DrawingAreaSize / Me.NumGridCells.X)
            Me.CellPos.LeftGS(ix) = Me.GetXPosGSfromFt(Me.CellPos.LeftFt(ix), NumPixelsPerFoot)
            If ix <= Me.NumGridCells.X Then
                Me.CellPos.RightGS(ix) = Me.CellPos.LeftGS(ix + 1)
                Me.CellPos.RightFt(ix) = Me.CellPos.LeftFt(ix + 1)
            End If

            m -= NumPixelsPerFoot
        Next

        'Set up CellPos for the y-direction
        m = PanelHeight
        ' Repeats the column logic for rows, using PanelHeight with Top and Bottom in place of
        ' Left and Right.
        For iy = Me.NumGridCells.Y + 1 To 0 Step -1
            If m Mod NumPixelsPerGridBox = NumPixelsPerFoot Then
                'On a line.
                Me.CellPos.TopOffset(iy) = 1
                Me.CellPos.BottomOffset(iy) = 0
            Else
                Me.CellPos.TopOffset(iy) = 1
                Me.CellPos.BottomOffset(iy) = 1
            End If

            Me.CellPos.TopFt(iy) = iy * (DrawingGeometry.DrawingAreaSize / Me.NumGridCells.Y)
            Me.CellPos.TopGS(iy) = Me.GetYPosGSfromFt(Me.CellPos.TopFt(iy), NumPixelsPerFoot)
            If iy <= Me.NumGridCells.Y Then
                Me.CellPos.BottomGS(iy) = Me.CellPos.TopGS(iy + 1)
                Me.CellPos.BottomFt(iy) = Me.CellPos.TopFt(iy + 1)
            End If

            m -= NumPixelsPerFoot
        Next iy

    End Sub

    ''' <summary>
    ''' Pixels are feet multiplied by pixels per foot, for example 12.5 ft * 10 = 125. PosFt is
    ''' ByRef but is not changed, and GetYPosGSfromFt does the same calculation.
    ''' </summary>
    Public Function GetXPosGSfromFt(ByRef PosFt As Single, ByVal NumPixelsPerFoot As Short) As Single
        Dim PosGS As Single

        PosGS = PosFt * NumPixelsPerFoot
        Return PosGS

    End Function

    Public Function GetYPosGSfromFt(ByRef PosFt As Single, ByVal NumPixelsPerFoot As Short) As Single
        Dim PosGS As Single

        PosGS = PosFt * NumPixelsPerFoot
        Return PosGS

    End Function

    ''' <summary>
    ''' Splits the text into levels on "^" and each level into rows on "|". Block n becomes level n
    ''' and row string k becomes row k, counting from 1. Each character's position is its column.
    ''' </summary>
    Public Sub SetSpaceStrings(ByVal spacesDrawn As String)
        Dim NumZ As Integer, iZ As Integer, LevelString() As String
        Dim ShapeString() As String

        LevelString = Split(spacesDrawn, "^")
        ShapeString = Split(LevelString(0), "|")

        ' Returns early only when there is no first row and no stories. The grid arrays then stay
        ' as they were, possibly Nothing. An empty string with stories present still parses,
        ' because Split gives one empty row.
        If String.IsNullOrEmpty(ShapeString(0)) AndAlso (stories Is Nothing OrElse stories.Count = 0) Then
            Exit Sub
        End If

        ' The grid is always set to 200 x 200, whatever the row lengths in the text.
        Me.NumGridCells = New Point(DrawingGeometry.DrawingAreaSize, DrawingGeometry.DrawingAreaSize)

        ' A new allocation is all zeros, so any cell the text does not reach holds space 0.
        ReDim Me.GridSpaceNumStored(DrawingGeometry.NumStories + 1, Me.NumGridCells.X + 1, Me.NumGridCells.Y + 1)

        'Set the values inside
        NumZ = LevelString.GetUpperBound(0)
        For iZ = 0 To NumZ
            'Replace grid space with numbers
            If iZ > 0 Then
                ShapeString = Split(LevelString(iZ), "|")
            End If

            'Set the values inside
            For ix As Integer = 1 To UBound(ShapeString) + 1

                'This procedure replaces the character string with the appropriate space num for each cell
                SetLevelFromString(iZ, ix, ShapeString(ix - 1), Me.NumSpaces, Me.spaces,
                                   Me.GridSpaceNumStored, Me.OpenProjMin, Me.OpenProjMax)

            Next

            ' If the text has fewer than DefaultLevel + 1 blocks, this branch never runs and
            ' GridSpaceNumDisplayed is not created.
            If iZ = DrawingGeometry.DefaultLevel Then
                ReDim Me.GridSpaceNumDisplayed(UBound(Me.GridSpaceNumStored, 2), UBound(Me.GridSpaceNumStored, 3))
                Me.DrawingCopyArray(Me.GridSpaceNumStored, Me.GridSpaceNumDisplayed, iZ)
            End If
        Next

        ReDim Me.GridSpaceNumNew(UBound(Me.GridSpaceNumStored, 2), UBound(Me.GridSpaceNumStored, 3))
        Me.DrawingCopyArray(Me.GridSpaceNumStored, Me.GridSpaceNumNew, -1)

        ' Reallocating both arrays discards any undo and redo history on every load.
        ReDim Me.UndoStates(DrawingGeometry.NumUndosAndRedos)
        ReDim Me.RedoStates(DrawingGeometry.NumUndosAndRedos)

    End Sub

    ''' <summary>
    ''' Each character is matched by a linear search from index 0, so when two spaces share a
    ''' SaveChar, the lower index wins. A character with no matching space throws.
    ''' LastFoundationSpaceNum and LastRoofSpaceNum end up holding the space of the last matching
    ''' cell in scan order. Roof tracking skips porch roof overhangs and garage roofs.
    ''' </summary>
    Public Sub SetLevelFromString(ByVal LevelNum As Integer, ByVal Row As Integer, ByVal LevelString As String, ByVal NumSpaces As UShort, ByVal Spaces As IList(Of Space),
                                  ByRef GridSpaceNumStored(,,) As UShort, ByRef OpenProjMin As Cell, ByRef OpenProjMax As Cell)
        'Given LevelString as "aaaabbbbaa", sets:
        ' GridSpaceNumStored(LevelNum, xColumn, Row) to 1 for "a" and to 2 for "b"
        ' Keeps the min and max x (column) and y (row) of the cells that are not the first space
        Dim i As Integer, SpaceNum As UShort
        Dim Char2 As Char
        Dim ix As Integer
        Dim FoundIt As Boolean
        Dim Num1 As Integer

        Num1 = Microsoft.VisualBasic.Len(LevelString)

        ix = 1
        For i = 1 To Num1
            'Figure out what the space numbers are that match with the character in the string
            Char2 = LevelString.Chars(i - 1)

            'Find the spaceNum that the Char matches
            FoundIt = False
            For SpaceNum = 0 To NumSpaces
                If Spaces(SpaceNum).SaveChar = Char2 Then
                    GridSpaceNumStored(LevelNum, ix, Row) = SpaceNum
                    With Spaces(SpaceNum)
                        If .IsFoundationSpace Then
                            LastFoundationSpaceNum = SpaceNum
                        End If
                        If .IsUnderRoof AndAlso _
                            Not .SpaceType = Space.SpaceTypeEnum.PorchRoofOverhang AndAlso _
                            Not .SpaceType = Space.SpaceTypeEnum.GarageRoof Then
                            LastRoofSpaceNum = SpaceNum
                        End If
                    End With
                    FoundIt = True
                    Exit For
                End If
            Next SpaceNum
            If Not FoundIt Then
                Throw New Exception("SetLevelFromString: Could not find space.")
            End If

            'Keep a record of the min and max x and y values for the x, y of the selected border
            If Char2 <> Spaces(0).SaveChar Then
                If ix < OpenProjMin.X Then
                    OpenProjMin.X = ix
                End If
                If ix > OpenProjMax.X Then
                    OpenProjMax.X = ix
                End If
                If Row < OpenProjMin.y Then
                    OpenProjMin.y = Row
                End If
                If Row > OpenProjMax.y Then
                    OpenProjMax.y = Row
                End If
            End If

            ix = ix + 1
        Next i

    End Sub

    ''' <summary>
    ''' Looks up each stored space number in Spaces and emits its SaveChar. Rows are separated by
    ''' RowDelim, with none after the last row. With DrawAreaSize -1, indexes 0..N inclusive are
    ''' read, giving N+1 characters per row.
    ''' </summary>
    Public Function GetLevelString(ByVal LevelNum As Integer, ByVal NumGridCellsX As Integer, ByVal NumGridCellsY As Integer, ByVal Spaces As IList(Of Space),
                                   ByVal GridSpaceNumStored(,,) As UShort, Optional ByVal RowDelim As String = vbCrLf, Optional ByVal DrawAreaSize As Short = -1) As String
        Dim sb As New System.Text.StringBuilder()
        Dim c As Cell
        Dim yStart As Integer, yEnd As Integer
        Dim xStart As Integer, xEnd As Integer

        If DrawAreaSize = -1 Then
            yStart = 0
            yEnd = NumGridCellsY
            xStart = 0
            xEnd = NumGridCellsX
        Else
            ' This takes a window centered on the grid. For a 200-cell grid and size 200: rows
            ' and columns 1 to 200.
            yStart = CInt(NumGridCellsY / 2 - DrawAreaSize / 2) + 1
            yEnd = CInt(NumGridCellsY / 2 + DrawAreaSize / 2)
            xStart = CInt(NumGridCellsX / 2 - DrawAreaSize / 2) + 1
            xEnd = CInt(NumGridCellsX / 2 + DrawAreaSize / 2)
        End If

        ' The two fields of a Cell serve as the loop counters, so c holds the current row and
        ' column.
        For c.y = yStart To yEnd
            For c.X = xStart To xEnd
                sb.Append(Spaces(GridSpaceNumStored(LevelNum, c.X, c.y)).SaveChar)
            Next
            If c.y < yEnd Then
                sb.Append(RowDelim)
            End If
        Next

        Return sb.ToString
    End Function

#End Region

End Class
