' Holds one roof vertex as three Single coordinates that callers read and write freely through X,
' Y and Z. Two points count as equal only when every coordinate matches exactly.
Imports System.Math

Public Class RoofPoint

#Region "Constructors/Destructors"
    Public Sub New()
    End Sub

    Public Sub New(ByVal x As Single, ByVal y As Single, ByVal z As Single)
        Me.X = x
        Me.Y = y
        Me.Z = z
    End Sub
#End Region

#Region "Methods"

    Public Overrides Function ToString() As String
        ' Each coordinate is formatted with the current culture, so under a comma decimal
        ' separator the point 1.5, 2, 3 prints as (1,5,2,3).
        Return "(" & Me.X & "," & Me.Y & "," & Me.Z & ")"
    End Function

    Public Function IsEqual(ByVal testPoint As RoofPoint) As Boolean
        ' The comparison is exact with no tolerance, so 1.0 and 1.00001 differ, and a Nothing
        ' testPoint throws NullReferenceException.
        If testPoint.X = Me._x AndAlso testPoint.Y = Me._y AndAlso testPoint.Z = Me._z Then Return True Else Return False
    End Function

#End Region

#Region "Properties"
    Private _x As Single
    Private _y As Single
    Private _z As Single
    Public Property X As Single
        Get
            Return Me._x
        End Get
        Set(ByVal value As Single)
            Me._x = value
        End Set
    End Property
    Public Property Y As Single
        Get
            Return Me._y
        End Get
        Set(ByVal value As Single)
            Me._y = value
        End Set
    End Property
    Public Property Z As Single
        Get
            Return Me._z
        End Get
        Set(ByVal value As Single)
            Me._z = value
        End Set
    End Property
#End Region

End Class
