' Represents one story of the building geometry as a database-backed record whose saving and dirty
' tracking come from DBProjectObject. One constructor rebuilds a story from stored values and a
' record id; the other, called from the UI, starts with id 0 and optional defaults. Changing
' height, roof type, roof structure or pitch marks the record dirty. Save writes those values and
' the story type under a case id, with enums as numbers and decimals in invariant culture.
' DeepCopy clones the story and calls FlagAsNew(0) on the clone.
Imports System.Data.SQLite
Imports MELTEBEX.BEopt.BEoptCommon.StringEnum
Imports MELTEBEX.BEopt.BEoptCommon

Public Class Story
    Inherits DBProjectObject

#Region "Constructors/Destructors"

    ''' <summary>
    ''' The first argument is passed to the base class as the record id, together with the name
    ''' BEoptGeometryStory. Every other value is stored as given.
    ''' </summary>
    Public Sub New(ByVal geometryStoryId As Integer, ByVal storyHeight As Double?, _
                   ByVal roofTypeID As RoofTypeNum, ByVal roofStructureTypeID As RoofStructureType, ByVal roofPitch As Double?, ByVal storyType As StoryTypeEnum)

        MyBase.New(geometryStoryId, "BEoptGeometryStory", False)
        Me._StoryHeight = storyHeight
        Me._RoofType = roofTypeID
        Me._RoofStructure = roofStructureTypeID
        Me._RoofPitch = roofPitch
        Me._StoryType = storyType

    End Sub

    'This overload is called from the UI
    Public Sub New(Optional ByVal enabled As Boolean = False, _
                   Optional aType As StoryTypeEnum = 0, _
                   Optional ByVal aHeight As Single? = Nothing, _
                   Optional ByVal aRoofType As RoofTypeNum = RoofTypeNum.Gable, _
                   Optional ByVal aRoofPitch As Single? = Nothing, _
                   Optional ByVal aRoofStructure As RoofStructureType = RoofStructureType.TrussCantilever)

        MyBase.New(0, "BEoptGeometryStory", False)

        'Common
        If Not IsNothing(enabled) Then Me._IsEnabled = enabled
        ' Neither IsNothing test can fail, because a Boolean or enum value is never Nothing, so
        ' enabled and aType are always assigned. aType defaults to 0, which is not a StoryTypeEnum
        ' member.
        If Not IsNothing(aType) Then Me._StoryType = aType

        'No default value
        Me._StoryHeight = If(aHeight Is Nothing, CType(Nothing, Double?), CType(aHeight, Double?))
        Me._RoofType = aRoofType
        ' Single? widens to Double? with Nothing kept, so an omitted height or pitch stays unset.
        ' A Single 8.1 becomes about 8.100000381 as a Double, because the widening keeps only
        ' single precision.
        Me._RoofPitch = If(aRoofPitch Is Nothing, CType(Nothing, Double?), CType(aRoofPitch, Double?))
        Me._RoofStructure = aRoofStructure
    End Sub

    ''' <summary>
    ''' Saved by number: Gable is 0 and Hip is 1.
    ''' </summary>
    Public Enum RoofTypeNum
        Gable
        Hip
    End Enum
    ''' <summary>
    ''' Saved by number: TrussCantilever is 0 and Rafter is 1.
    ''' </summary>
    Public Enum RoofStructureType
        TrussCantilever
        Rafter
    End Enum
#End Region

#Region "Properties"
    Private _IsEnabled As Boolean
    ''' <summary>
    ''' IsEnabled and the Add…Ctrl flags neither mark the record dirty nor get written by Save.
    ''' </summary>
    Public Property IsEnabled As Boolean
        Get
            Return Me._IsEnabled
        End Get
        Set(ByVal value As Boolean)
            Me._IsEnabled = value
        End Set
    End Property
    Private _AddBasementCtrl As Boolean
    Public Property AddBasementCtrl As Boolean
        Get
            Return Me._AddBasementCtrl
        End Get
        Set(ByVal value As Boolean)
            Me._AddBasementCtrl = value
        End Set
    End Property
    Private _AddCrawlspaceCtrl As Boolean
    Public Property AddCrawlspaceCtrl As Boolean
        Get
            Return Me._AddCrawlspaceCtrl
        End Get
        Set(ByVal value As Boolean)
            Me._AddCrawlspaceCtrl = value
        End Set
    End Property
    Private _AddPierbeamCtrl As Boolean
    Public Property AddPierbeamCtrl As Boolean
        Get
            Return Me._AddPierbeamCtrl
        End Get
        Set(ByVal value As Boolean)
            Me._AddPierbeamCtrl = value
        End Set
    End Property
    Private _AddWallCtrl As Boolean
    Public Property AddWallCtrl As Boolean
        Get
            Return Me._AddWallCtrl
        End Get
        Set(ByVal value As Boolean)
            Me._AddWallCtrl = value
        End Set
    End Property
    Private _AddRoofCtrl As Boolean
    Public Property AddRoofCtrl As Boolean
        Get
            Return Me._AddRoofCtrl
        End Get
        Set(ByVal value As Boolean)
            Me._AddRoofCtrl = value
        End Set
    End Property
    Private _StoryHeight As Double?
    Public Property StoryHeight As Double?
        Get
            Return Me._StoryHeight
        End Get
        Set(ByVal value As Double?)
            Me._StoryHeight = value
            ' Each of the four saved setters marks the record dirty even when the new value equals
            ' the old one.
            MyBase.IsDirty = True
        End Set
    End Property

    Private _RoofType As RoofTypeNum
    Public Property RoofType As RoofTypeNum
        Get
            Return Me._RoofType
        End Get
        Set(ByVal value As RoofTypeNum)
            Me._RoofType = value
            MyBase.IsDirty = True
        End Set
    End Property
    Private _RoofStructure As RoofStructureType
    Public Property RoofStructure As RoofStructureType
        Get
            Return Me._RoofStructure
        End Get
        Set(ByVal value As RoofStructureType)
            Me._RoofStructure = value
            MyBase.IsDirty = True
        End Set
    End Property
    Private _RoofPitch As Double?
    Public Property RoofPitch As Double?
        Get
            Return Me._RoofPitch
        End Get
        Set(ByVal value As Double?)
            Me._RoofPitch = value
            MyBase.IsDirty = True
        End Set
    End Property

    ''' <summary>
    ''' ReadOnly, so only the constructors set the story type, and DeepCopy clones carry it over.
    ''' </summary>
    Private ReadOnly _StoryType As StoryTypeEnum
    ''' <summary>
    ''' Numbering starts at 1 and Save writes the number, so Second is stored as 3.
    ''' </summary>
    Public Enum StoryTypeEnum As Short
        Foundation = 1
        First = 2
        Second = 3
        'Third
        Third = 4
        'Fourth
        Fourth = 5
        'Roof
        Roof = 6
    End Enum
    Public ReadOnly Property StoryType As StoryTypeEnum
        Get
            Return Me._StoryType
        End Get
    End Property

#End Region

#Region "Methods"

    Public Function DeepCopy(ByVal IsTempObject As Boolean) As Story
        ' This class's own fields are all values (Booleans, enums and nullable Doubles), so the
        ' shallow clone shares nothing mutable declared here.
        Dim copy As Story = Me.MemberwiseClone()
        If IsTempObject Then copy.IsTemporary = True
        'Make sure it saves fresh
        copy.FlagAsNew(0)

        Return copy
    End Function

    Public Overloads Sub Save(ByVal csID As Integer)
        ' Each tuple pairs a column name with its text value. Enums are written as numbers through
        ' format "d". The nullable Doubles use invariant culture, so 8.5 stays "8.5" rather than
        ' "8,5", and an unset height or pitch becomes Nothing through the ?. operator.
        Dim values As New List(Of Tuple(Of String, String))
        values.AddRange(New Tuple(Of String, String)() {Tuple.Create("CaseID", csID.ToString()), Tuple.Create("GeometryStoryTypeID", Me._StoryType.ToString("d")), Tuple.Create("RoofTypeID", Me._RoofType.ToString("d")), Tuple.Create("StoryHeight", Me._StoryHeight?.ToString(System.Globalization.CultureInfo.InvariantCulture)), Tuple.Create("RoofPitch", Me._RoofPitch?.ToString(System.Globalization.CultureInfo.InvariantCulture)), Tuple.Create("RoofStructureID", Me._RoofStructure.ToString("d"))})
        MyBase.Save(values, Nothing)
    End Sub

#End Region


End Class
