Imports DSAS21_30
Imports NetTopologySuite.Features
Imports NetTopologySuite.Geometries
Imports NetTopologySuite.IO.Esri

' Forms are made one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Reaches the form's private members as its own handlers do, and writes the data a test reads.
''' </summary>
Module Support
    Public Const Projection As String = "PROJCS[""NAD_1983_UTM_Zone_18N""]"

    Public Function Member(ByVal target As Object, ByVal name As String, ParamArray args() As Object) As Object
        Const flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public
        Dim field As FieldInfo = target.GetType().GetField(name, flags)
        If field IsNot Nothing Then Return field.GetValue(target)
        Return target.GetType().GetMethod(name, flags).Invoke(target, args)
    End Function

    Public Sub SetMember(ByVal target As Object, ByVal name As String, ByVal value As Object)
        target.GetType().GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(target, value)
    End Sub

    Public Function NewFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ''' <summary>The geodatabase file as the stand-in saved it.</summary>
    Public Function ReadGeodatabase(ByVal gdbPath As String) As DataSet
        Dim saved As New DataSet
        saved.ReadXml(gdbPath)
        Return saved
    End Function

    Public ReadOnly Lines() As LineString = {
        New LineString({New Coordinate(0, 0), New Coordinate(10.5, 20.25)}),
        New LineString({New Coordinate(5, 5), New Coordinate(6, 7), New Coordinate(8.125, 9)}),
        New LineString({New Coordinate(-3, 4), New Coordinate(-1, 2)})}

    ''' <summary>Writes lines.shp, the three Lines with a .prj, into folder.</summary>
    Public Sub WriteLines(ByVal folder As String)
        Dim features As New List(Of IFeature)
        For Each line As LineString In Lines
            Dim attributes As New AttributesTable
            attributes.Add("Name", "line" & features.Count)
            features.Add(New Feature(line, attributes))
        Next
        Shapefile.WriteAllFeatures(features, Path.Combine(folder, "lines.shp"), Projection)
    End Sub

    ''' <summary>A form with lines.shp open, as browseShapes and OpenShapes leave it.</summary>
    Public Function FormWithLines(ByVal folder As String) As DSAS21_30.DSAS21_30
        WriteLines(folder)
        Dim form As New DSAS21_30.DSAS21_30
        SetMember(form, "m_strPathName", folder)
        SetMember(form, "m_strDataName", "lines.shp")
        form.txtSelected.Text = Path.Combine(folder, "lines.shp")
        Member(form, "OpenShapes")
        Return form
    End Function
End Module
