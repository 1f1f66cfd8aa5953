Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports NetTopologySuite.IO

''' <summary>What the window does, through its own handlers.</summary>
Public Class FormTests

    <Fact>
    Public Sub StartOpensTheWindowWithRunDisabled()
        ' A window made without opening anything. Its caption and label are matched word for word,
        ' so rewording either text in the form breaks this check.
        Using form As New DSAS21_30.DSAS21_30
            Assert.Equal("DSAS 2.1 to 3.0 Import Tool", form.Text)
            Assert.Equal("Select Input Shapefile:", form.lblOpen.Text)
            Assert.False(form.btnConvert.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub OpenShapesOpensAPolylineShapefileWithItsFeatures()
        Using form As DSAS21_30.DSAS21_30 = FormWithLines(NewFolder())
            ' The private field is read by its name, so renaming m_ShapeFClass in the form breaks
            ' this test. The expected 3 is the number of lines the shapefile from FormWithLines
            ' must hold.
            Dim shapes As IFeatureClass = Member(form, "m_ShapeFClass")
            Assert.Equal(esriGeometryType.esriGeometryPolyline, shapes.ShapeType)
            Assert.Equal(3, shapes.FeatureCount(Nothing))
        End Using
    End Sub

    <Fact>
    Public Sub RunIsEnabledOnlyWithShapefileGeodatabaseAndName()
        ' Two windows: one with no shapefile and one with the lines loaded. For the empty one,
        ' filling both text boxes must still leave Run off.
        Using empty As New DSAS21_30.DSAS21_30, form As DSAS21_30.DSAS21_30 = FormWithLines(NewFolder())
            empty.txtGDB.Text = "out.mdb"
            empty.txtOutputName.Text = "Transects"
            Assert.False(empty.btnConvert.Enabled)

            form.txtOutputName.Text = "Transects"
            Assert.False(form.btnConvert.Enabled)
            form.txtGDB.Text = "out.mdb"
            ' This is a name different from the one already set, so the text really changes;
            ' assigning the same text again raises no TextChanged in Windows Forms.
            form.txtOutputName.Text = "Transects2"
            Assert.True(form.btnConvert.Enabled)
            form.txtOutputName.Text = ""
            Assert.False(form.btnConvert.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub RunWritesTheTransectsAndBothTablesIntoTheGeodatabase()
        ' FindESRI must find the key, else the click waits on a message box.
        Assert.NotNull(Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\ESRI\ArcGIS"))
        Dim folder As String = NewFolder()
        Dim gdbPath As String = Path.Combine(folder, "out.mdb")
        ' An empty file opens as an empty geodatabase rather than failing as unreadable XML.
        File.WriteAllText(gdbPath, "")
        Using form As DSAS21_30.DSAS21_30 = FormWithLines(folder)
            SetMember(form, "m_AccessName", gdbPath)
            form.txtGDB.Text = gdbPath
            form.txtOutputName.Text = "Transects"
            ' The private click handler is called by its name with the button as sender, instead
            ' of clicking the button.
            Member(form, "btnConvert_Click", form.btnConvert, EventArgs.Empty)
            Assert.Equal("Transaction complete. 3 features converted.", form.lblInput.Text)
            Assert.Equal(100, form.prgRun.Value)
        End Using

        Dim saved As DataSet = ReadGeodatabase(gdbPath)
        Dim transects As DataTable = saved.Tables("Transects")
        Assert.Equal(Projection, transects.Columns("SHAPE").ExtendedProperties("SpatialReference"))
        ' The 30 survives only because a string field with a length above 0 gets that length as
        ' its column's MaxLength.
        Assert.Equal(30, transects.Columns("ProcTime").MaxLength)
        Assert.Equal(3, transects.Rows.Count)
        Assert.Equal(3, saved.Tables("Transects_Intersect").Rows.Count)
        Assert.Equal(3, saved.Tables("Transects_Distance").Rows.Count)
        For i As Integer = 0 To 2
            Dim row As DataRow = transects.Rows(i)
            ' Shapes are compared topologically, not as text, so a line written back with other
            ' WKT formatting or its vertices in reverse order still matches.
            Assert.True(Lines(i).EqualsTopologically(New WKTReader().Read(CStr(row("SHAPE")))))
            Assert.Equal(i, row("TransOrder"))
            For Each table As String In {"Transects_Intersect", "Transects_Distance"}
                ' Rows of the three tables must line up by position. The first transect gets
                ' OBJECTID 1, because the OID column is seeded at 1, so the first Intersect row
                ' and the first Distance row must both carry TransectId 1.
                Assert.Equal(row("OBJECTID"), saved.Tables(table).Rows(i)("TransectId"))
            Next
        Next
    End Sub

End Class
