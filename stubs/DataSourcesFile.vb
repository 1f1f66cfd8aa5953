' Stands in for ArcGIS's ArcObjects (ESRI.ArcGIS.DataSourcesFile): a folder of shapefiles, read with
' NetTopologySuite.IO.Esri.Shapefile. A shapefile's fields are FID (the record number from 0), Shape,
' then the columns of its .dbf.
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports NetTopologySuite.IO.Esri
Imports NetTopologySuite.IO.Esri.Dbf
Imports NetTopologySuite.IO.Esri.Dbf.Fields

Namespace ESRI.ArcGIS.DataSourcesFile

    Public Class ShapefileWorkspaceFactory
        Implements IWorkspaceFactory

        Public Function OpenFromFile(ByVal fileName As String, ByVal hWnd As Integer) As IWorkspace Implements IWorkspaceFactory.OpenFromFile
            If Not Directory.Exists(fileName) Then Throw New DirectoryNotFoundException(fileName)
            Return New ShapefileWorkspace(Me, fileName)
        End Function

        Public ReadOnly Property WorkspaceType As esriWorkspaceType Implements IWorkspaceFactory.WorkspaceType
            Get
                Return esriWorkspaceType.esriFileSystemWorkspace
            End Get
        End Property
    End Class

    Public Class ShapefileWorkspace
        Inherits Workspace

        Friend Sub New(ByVal factory As IWorkspaceFactory, ByVal folder As String)
            MyBase.New(factory, folder)
        End Sub

        ' The name may be given with or without ".shp".
        Public Overrides Function OpenFeatureClass(ByVal name As String) As IFeatureClass
            If name.EndsWith(".shp", StringComparison.OrdinalIgnoreCase) Then name = name.Substring(0, name.Length - 4)
            ' The shapefile is read into memory once, on first open, and later opens in this
            ' workspace return that copy; features stored through it change only the copy and
            ' never the .shp, unlike ArcObjects, where a shapefile feature class reads and edits
            ' the file itself.
            If Not Data.Tables.Contains(name) Then Data.Tables.Add(Read(Path.Combine(PathName, name & ".shp"), name))
            Return MyBase.OpenFeatureClass(name)
        End Function

        Private Shared Function Read(ByVal shpPath As String, ByVal name As String) As DataTable
            Using reader As Shapefiles.Readers.ShapefileReader = Shapefile.OpenRead(shpPath)
                Dim fields As New Fields
                fields.AddField(New Field With {.Name = "FID", .Type = esriFieldType.esriFieldTypeOID})
                fields.AddField(New Field With {.Name = "Shape", .Type = esriFieldType.esriFieldTypeGeometry, .GeometryDef = New GeometryDef With {
                    .GeometryType = Shape.TypeOfShape(reader.ShapeType), .SpatialReference = New SpatialReference(If(reader.Projection, ""))}})
                For Each dbfField As DbfField In reader.Fields
                    fields.AddField(New Field With {.Name = dbfField.Name, .Type = TypeOfField(dbfField), .Length = dbfField.Length})
                Next
                Dim table As DataTable = NewTable(name, fields, "Shape")
                While reader.Read()
                    Dim values As New List(Of Object) From {table.Rows.Count, reader.Geometry.AsText()}
                    values.AddRange(reader.Fields.Select(Function(dbfField) If(dbfField.Value, DBNull.Value)))
                    table.Rows.Add(values.ToArray())
                End While
                Return table
            End Using
        End Function

        Private Shared Function TypeOfField(ByVal dbfField As DbfField) As esriFieldType
            Select Case dbfField.FieldType
                Case DbfType.Date
                    Return esriFieldType.esriFieldTypeDate
                Case DbfType.Numeric, DbfType.Float
                    Return If(TypeOf dbfField Is DbfNumericInt32Field, esriFieldType.esriFieldTypeInteger, esriFieldType.esriFieldTypeDouble)
                Case Else
                    Return esriFieldType.esriFieldTypeString
            End Select
        End Function
    End Class

End Namespace
