Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports DSAS21_30

''' <summary>Geodbases as RUN uses it and as a library.</summary>
Public Class GeodbasesTests

    ''' <summary>A geodatabase in a new file with feature class Transects, made with RUN's fields.</summary>
    Private Shared Function NewGeodatabase(ByVal form As DSAS21_30.DSAS21_30, ByVal gdbPath As String) As Geodbases
        Dim gdb As New Geodbases
        gdb.OpenAccessWorkspace(gdbPath)
        ' The spatial reference carries the text of Projection, which is copied onto the shape
        ' column's extended properties when the feature class is made.
        Dim geomDef As IGeometryDef = gdb.CreateGeometryDef(esriGeometryType.esriGeometryPolyline, 1, 10, 2, False, False, New SpatialReference(Projection))
        ' SetTransectFieldNames and AddTransectFields are private to the form and are called by
        ' name. The geometry definition is passed to AddTransectFields.
        Assert.True(gdb.CreateWorkspaceFeatureClass("Transects", Member(form, "SetTransectFieldNames"), Member(form, "AddTransectFields", geomDef),
                                                    esriFeatureType.esriFTSimple, esriGeometryType.esriGeometryPolyline))
        Return gdb
    End Function

    <Fact>
    Public Sub CreateWorkspaceTableReplacesAnExistingTableAndItsRows()
        Dim gdbPath As String = Path.Combine(NewFolder(), "out.mdb")
        Using form As New DSAS21_30.DSAS21_30
            Dim gdb As New Geodbases
            gdb.OpenAccessWorkspace(gdbPath)
            Assert.True(gdb.CreateWorkspaceTable("T_Intersect", form.SetFieldNames("Intersect"), Member(form, "AddFields", "Intersect")))
            gdb.StartTransaction()
            ' The count read back is 1 only if this row reached the file. The workspace writes its
            ' file only when editing stops with saveEdits True or when a table is created or
            ' deleted.
            gdb.GeodbTable.CreateRow().Store()
            gdb.StopTransaction()
            Assert.Equal(1, ReadGeodatabase(gdbPath).Tables("T_Intersect").Rows.Count)

            ' Creating the table again under the same name must drop the old table: the row count
            ' in the file falls from 1 to 0.
            Assert.True(gdb.CreateWorkspaceTable("T_Intersect", form.SetFieldNames("Intersect"), Member(form, "AddFields", "Intersect")))
            Assert.Equal(0, ReadGeodatabase(gdbPath).Tables("T_Intersect").Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub LayerOpensItsGeodatabaseButNotAShapefileFolder()
        Dim folder As String = NewFolder()
        WriteLines(folder)
        Dim gdbPath As String = Path.Combine(folder, "out.mdb")
        Using form As New DSAS21_30.DSAS21_30
            Dim opened As New Geodbases
            opened.OpenAccessWorkspace(NewGeodatabase(form, gdbPath).GeodbFeatureLayer())
            ' The workspace is reached through the layer's feature class, and its PathName must be
            ' the very file the geodatabase was made in.
            Assert.Equal(gdbPath, opened.AccessWorkspace.PathName)

            Dim shapes As IFeatureWorkspace = New ShapefileWorkspaceFactory().OpenFromFile(folder, 0)
            ' The feature class comes from a folder of shapefiles, whose factory reports
            ' esriFileSystemWorkspace. The workspace opened just before must not survive:
            ' AccessWorkspace has to become Nothing.
            opened.OpenAccessWorkspace(New FeatureLayer With {.FeatureClass = shapes.OpenFeatureClass("lines")})
            Assert.Null(opened.AccessWorkspace)
        End Using
    End Sub

    <Fact>
    Public Sub InsertFeatureWritesAsManyFieldsAsItIsGiven()
        Dim folder As String = NewFolder()
        WriteLines(folder)
        Using form As New DSAS21_30.DSAS21_30
            Dim gdb As Geodbases = NewGeodatabase(form, Path.Combine(folder, "out.mdb"))
            Dim shapes As IFeatureWorkspace = New ShapefileWorkspaceFactory().OpenFromFile(folder, 0)
            Dim values As New Hashtable
            ' The key is the shape of the first line in the shapefile. The value lists field
            ' values in the same order as the names passed to InsertFeature: 7 for TransOrder and
            ' "now" for ProcTime.
            values.Add(shapes.OpenFeatureClass("lines").Search(Nothing, False).NextFeature.Shape, New ArrayList From {7, "now"})
            ' Only two field names are given, although Transects has more fields, and both must
            ' still be written.
            gdb.InsertFeature(Nothing, New ArrayList From {"TransOrder", "ProcTime"}, Nothing, values)
            Dim stored As IFeature = gdb.GeodbFeatureClass.Search(Nothing, False).NextFeature
            Assert.Equal(7, stored.Value(stored.Fields.FindField("TransOrder")))
            Assert.Equal("now", stored.Value(stored.Fields.FindField("ProcTime")))
        End Using
    End Sub

    <Fact>
    Public Sub AbortTransactionTakesBackTheFeatureOfTheCurrentOperation()
        Using form As New DSAS21_30.DSAS21_30
            Dim gdb As Geodbases = NewGeodatabase(form, Path.Combine(NewFolder(), "out.mdb"))
            gdb.StartTransaction()
            gdb.GeodbFeatureClass.CreateFeature().Store()
            ' The count goes from 0 to 1 after Store and must go back to 0 after the abort.
            ' RejectChanges removes a row that is still in the Added state.
            Assert.Equal(1, gdb.GeodbFeatureClass.FeatureCount(Nothing))
            gdb.AbortTransaction()
            Assert.Equal(0, gdb.GeodbFeatureClass.FeatureCount(Nothing))
        End Using
    End Sub

End Class
