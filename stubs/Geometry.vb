' Stands in for ArcGIS's ArcObjects (ESRI.ArcGIS.Geometry): geometries wrap NetTopologySuite's, and a
' spatial reference holds the text of a projection (.prj), empty where it is unknown.
Imports NetTopologySuite.IO
Imports NetTopologySuite.IO.Esri

Namespace ESRI.ArcGIS.Geometry

    Public Enum esriGeometryType
        esriGeometryNull
        esriGeometryPoint
        esriGeometryMultipoint
        esriGeometryPolyline
        esriGeometryPolygon
        esriGeometryLine
    End Enum

    Public Interface IGeometry
        ReadOnly Property GeometryType As esriGeometryType
    End Interface

    Public Interface IPolyline
        Inherits IGeometry
    End Interface

    Public Interface ISpatialReference
    End Interface

    Public Interface IEnvelope
        Property SpatialReference As ISpatialReference
    End Interface

    Public Class SpatialReference
        Implements ISpatialReference
        Friend ReadOnly Text As String

        Public Sub New(ByVal text As String)
            Me.Text = text
        End Sub
    End Class

    ''' <summary>
    ''' Holds only a spatial reference and no coordinates, unlike ArcObjects, whose envelope also
    ''' carries the minimum and maximum X and Y of the shape.
    ''' </summary>
    Public Class Envelope
        Implements IEnvelope
        Public Property SpatialReference As ISpatialReference Implements IEnvelope.SpatialReference
    End Class

    Public Class Shape
        Implements IGeometry
        Friend ReadOnly Value As NetTopologySuite.Geometries.Geometry

        Friend Sub New(ByVal value As NetTopologySuite.Geometries.Geometry)
            Me.Value = value
        End Sub

        ' A polyline comes back as an IPolyline, any other shape as an IGeometry.
        Friend Shared Function FromText(ByVal wkt As String) As Shape
            Dim value As NetTopologySuite.Geometries.Geometry = New WKTReader().Read(wkt)
            If Shapefile.GetShapeType(value).IsPolyLine() Then Return New Polyline(value)
            Return New Shape(value)
        End Function

        Friend Shared Function TypeOfShape(ByVal type As ShapeType) As esriGeometryType
            If type.IsPolyLine() Then Return esriGeometryType.esriGeometryPolyline
            If type.IsPolygon() Then Return esriGeometryType.esriGeometryPolygon
            If type.IsMultiPoint() Then Return esriGeometryType.esriGeometryMultipoint
            If type.IsPoint() Then Return esriGeometryType.esriGeometryPoint
            Return esriGeometryType.esriGeometryNull
        End Function

        Public ReadOnly Property GeometryType As esriGeometryType Implements IGeometry.GeometryType
            Get
                Return TypeOfShape(Shapefile.GetShapeType(Value))
            End Get
        End Property
    End Class

    Public Class Polyline
        Inherits Shape
        Implements IPolyline

        Friend Sub New(ByVal value As NetTopologySuite.Geometries.Geometry)
            MyBase.New(value)
        End Sub
    End Class

End Namespace
