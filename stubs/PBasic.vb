' Stand-in for the GeoMedia host's geometry types: only the members that ObleRa calls.
Namespace Intergraph.GeoMedia.PBasic

    <Serializable> Public Class Point
        Public Property X As Double
        Public Property Y As Double
        Public Property Z As Double
    End Class

    ''' <summary>Each geometry's Type is its class name.</summary>
    <Serializable> Public MustInherit Class Geometry
        Public ReadOnly Property [Type] As String
            Get
                Return Me.GetType().Name
            End Get
        End Property
    End Class

    <Serializable> Public Class OrientedPointGeometry
        Inherits Geometry
        Public Property Origin As Point
    End Class

    <Serializable> Public Class PolylineGeometry
        Inherits Geometry
        Public ReadOnly Property Points As New Collection
    End Class

    <Serializable> Public Class PolygonGeometry
        Inherits Geometry
        Public ReadOnly Property Points As New Collection
    End Class

    <Serializable> Public Class BoundaryGeometry
        Inherits Geometry
        Public Property Exterior As Object
        Public ReadOnly Property Holes As New Collection
    End Class

    <Serializable> Public Class GeometryCollection
        Inherits Geometry
        Private ReadOnly members As New Collection

        Public Sub Add(ByVal Geometry As Object)
            members.Add(Geometry)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return members.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Integer) As Object
            Get
                Return members(Index)
            End Get
        End Property
    End Class

End Namespace
