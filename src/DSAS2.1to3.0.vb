' Converts a polyline shapefile into a new feature class, plus _Intersect and _Distance tables,
' inside a chosen personal geodatabase, calling InsertFeature once per input line. btnLoad runs
' browseShapes and then OpenShapes, which leaves the opened class in m_ShapeFClass. btnGDB runs
' browseGeoDatabase, which sets m_AccessName and txtGDB. ChkRun is called after loading, after
' picking the database and on each edit of txtOutputName, and it enables btnConvert only when all
' three inputs are present. btnConvert_Click checks the text boxes and calls OpenGeoDatabase,
' which builds the schema from parallel name and field-property lists and then inserts rows inside
' one Geodbases transaction.
Option Explicit On

Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.Geometry

Partial Public Class DSAS21_30

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#Region " Variable Declarations "
    ''' <summary>
    ''' Folder of the last shapefile picked. It stays empty until the first pick, and browseShapes
    ''' starts its dialog there.
    ''' </summary>
    Private m_sStartShapefileBrowseLoc As String
    Public m_pInPropertySet As ESRI.ArcGIS.esriSystem.IPropertySet
    'these variables will contain the pathname to the shapefile,
    'and the shapefile name
    Private m_strPathName As String
    ''' <summary>
    ''' File name including its .shp extension, e.g. coast.shp. OpenShapes passes it to
    ''' OpenFeatureClass within the folder workspace.
    ''' </summary>
    Private m_strDataName As String
    'this variable will contain the pathname to the access database
    Private m_AccessName As String
    'This variable will contain the shapefile being converted
    Private m_ShapeFClass As IFeatureClass
    'this variable will contain the Distance table
    Private m_GDBtable As ITable
    Private m_intPTCTFld, m_intShrIDFld, m_intBaseIDFld As Integer
#End Region

    ''' <summary>
    ''' Runs on each click: it checks for ArcGIS, asks for a shapefile and opens it. If the dialog
    ''' is cancelled after an earlier pick, the old folder and name are still set, so the earlier
    ''' shapefile is opened again.
    ''' </summary>
    Private Sub btnLoad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLoad.Click

        Try
            If Not FindESRI() Then
                MsgBox("ArcGIS Must be installed to run this software.  Please Install ArcGIS and try again.", MsgBoxStyle.Exclamation, "Cannot Run DSAS 2.1 to 3.0")
                Exit Sub
            End If
            browseShapes()
            ' Both stay empty until a first successful pick. Leaving here skips the ChkRun after
            ' End Try, and nothing has changed in that case.
            If (m_strPathName = "" Or m_strDataName = "") Then
                Exit Sub
            End If
            OpenShapes()
            If (m_ShapeFClass Is Nothing) Then
                'can't open shapefile, exit
                MsgBox("Cannot Open Input Shapefile.", MsgBoxStyle.Exclamation, "Invalid Input Shapefile")
                ' Exit Sub skips the ChkRun after End Try, so the button state is refreshed here.
                ' OpenShapes leaves the class Nothing both when the workspace can't open and after
                ' its own polyline-type message, so a non-polyline file shows two messages.
                btnConvert.Enabled = ChkRun()
                Exit Sub
            End If
        Catch ex As System.Runtime.InteropServices.COMException
            MsgBox(ex.Message, MsgBoxStyle.Information, ex.TargetSite.Name)
        Catch ex As System.Exception
            MsgBox(ex.Message, MsgBoxStyle.Information, ex.TargetSite.Name)
        Finally
        End Try
        btnConvert.Enabled = ChkRun()
    End Sub

    ''' <summary>
    ''' Opens the folder m_strPathName as a shapefile workspace and the file m_strDataName within
    ''' it, and keeps the class only if its shape type is polyline. Errors are shown here and
    ''' swallowed, so the caller tests m_ShapeFClass for Nothing instead.
    ''' </summary>
    Private Sub OpenShapes()

        Dim pFeatWork As IFeatureWorkspace
        Dim pWorkspace As IWorkspace
        Dim pWorkspaceFact As IWorkspaceFactory

        ' A shapefile that fails to open leaves no class from an earlier choice behind.
        m_ShapeFClass = Nothing
        Try
            pWorkspaceFact = New ShapefileWorkspaceFactory
            pWorkspace = pWorkspaceFact.OpenFromFile(m_strPathName, 0)
            If Not (pWorkspace Is Nothing) Then
                pFeatWork = pWorkspace
                ' The class is opened once to test its type and again to keep it, so a
                ' non-polyline file never reaches m_ShapeFClass.
                If Not (pFeatWork.OpenFeatureClass(m_strDataName).ShapeType = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolyline) Then
                    MsgBox("Input features must be of type polyline.", MsgBoxStyle.Exclamation, "Invalid Feature Type")
                    m_ShapeFClass = Nothing
                    btnConvert.Enabled = ChkRun()
                    Exit Sub
                End If
                m_ShapeFClass = pFeatWork.OpenFeatureClass(m_strDataName)
            End If

        Catch ex As System.Runtime.InteropServices.COMException
            MsgBox(ex.Message, MsgBoxStyle.Information, ex.TargetSite.Name)
        Catch ex As System.Exception
            MsgBox(ex.Message, MsgBoxStyle.Information, ex.TargetSite.Name)
        Finally
        End Try
        pFeatWork = Nothing
        pWorkspaceFact = Nothing
        pWorkspace = Nothing
    End Sub

    ''' <summary>
    ''' Stores the chosen .mdb path, then refreshes the convert button and moves focus to the output
    ''' name, the last input ChkRun needs.
    ''' </summary>
    Private Sub btnGDB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGDB.Click

        Try
            If Not FindESRI() Then
                MsgBox("ArcGIS Must be installed to run this software.  Please Install ArcGIS and try again.", MsgBoxStyle.Exclamation, "Cannot Run DSAS 2.1 to 3.0")
                Exit Sub
            End If
            browseGeoDatabase()
            btnConvert.Enabled = ChkRun()
            Me.txtOutputName.Focus()
        Catch ex As System.Runtime.InteropServices.COMException
            MsgBox(ex.Message, MsgBoxStyle.Information, ex.TargetSite.Name)
        Catch ex As System.Exception
            MsgBox(ex.Message, MsgBoxStyle.Information, ex.TargetSite.Name)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Asks for a shapefile, starting in the folder last chosen. On OK it sets the folder, the file
    ''' name and txtSelected; Cancel changes nothing.
    ''' </summary>
    Private Sub browseShapes()
        Dim pDialog As New OpenFileDialog
        pDialog.Title = "Select Input Shapefile"
        pDialog.Filter = "Shapefiles (*.shp)|*.shp"
        pDialog.InitialDirectory = m_sStartShapefileBrowseLoc
        If pDialog.ShowDialog(Me) = DialogResult.OK Then
            ' For C:\data\coast.shp this gives C:\data and coast.shp. The folder also becomes the
            ' starting location of the next dialog.
            m_strPathName = System.IO.Path.GetDirectoryName(pDialog.FileName)
            m_strDataName = System.IO.Path.GetFileName(pDialog.FileName)
            m_sStartShapefileBrowseLoc = m_strPathName
            txtSelected.Text = pDialog.FileName
        End If
        pDialog.Dispose()
    End Sub

    ''' <summary>
    ''' Asks for a personal geodatabase. On OK it sets m_AccessName and txtGDB; Cancel changes nothing.
    ''' </summary>
    Private Sub browseGeoDatabase()
        Dim pDialog As New OpenFileDialog
        pDialog.Title = "Select Output Geodatabase"
        pDialog.Filter = "Personal Geodatabases (*.mdb)|*.mdb"
        If pDialog.ShowDialog(Me) = DialogResult.OK Then
            m_AccessName = pDialog.FileName
            txtGDB.Text = pDialog.FileName
        End If
        pDialog.Dispose()
    End Sub

    ''' <summary>
    ''' The shapefile is not rechecked here, because the button is enabled through ChkRun calls,
    ''' which require m_ShapeFClass. Each Exit Sub in the checks comes before the wait cursor is
    ''' set, so none of them leaves it showing.
    ''' </summary>
    Private Sub btnConvert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConvert.Click

        Try
            If Not FindESRI() Then
                MsgBox("ArcGIS Must be installed to run this software.  Please Install ArcGIS and try again.", MsgBoxStyle.Exclamation, "Cannot Run DSAS 2.1 to 3.0")
                btnConvert.Enabled = ChkRun()
                Exit Sub
            End If
            If txtSelected.Text = "" Then
                MsgBox("Must select input shapefile.")
                Exit Sub
            End If
            If txtGDB.Text = "" Then
                MsgBox("Must select output geodatabase.", MsgBoxStyle.Exclamation, "Invalid Output Database")
                Exit Sub
            End If
            If txtOutputName.Text = "" Then
                MsgBox("Must enter output feature class name.", MsgBoxStyle.Exclamation, "Invalid Output")
                Exit Sub
            End If

            Me.btnConvert.Cursor = Cursors.WaitCursor
            ' OpenGeoDatabase catches its own errors, so the cursor reset below is reached once it
            ' returns.
            OpenGeoDatabase()

        Catch ex As System.Runtime.InteropServices.COMException
            MsgBox(ex.Message, MsgBoxStyle.Information, ex.TargetSite.Name)
        Catch ex As System.Exception
            MsgBox(ex.Message, MsgBoxStyle.Information, ex.TargetSite.Name)
        Finally
        End Try
        Me.btnConvert.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Does nothing while m_AccessName is empty; browseGeoDatabase sets it together with txtGDB.
    ''' Otherwise it creates the feature class named by txtOutputName and two tables named with
    ''' _Intersect and _Distance suffixes. It then calls InsertFeature once per input polyline
    ''' inside a transaction and reports the count in lblInput.
    ''' </summary>
    Private Sub OpenGeoDatabase()
        If Not (m_AccessName = "") Then
            Dim pDistTable As ITable
            Dim pDistanceFieldNames, pIntersectFieldNames As ArrayList
            Dim pIntersectTable As ITable
            Dim pFeatureCursor As IFeatureCursor
            Dim pInputFeat, pCurFeat As ESRI.ArcGIS.Geodatabase.IFeature
            Dim pCurline As IPolyline
            Dim pWorkspace As IWorkspace
            Dim pFeatureWorkspace As IFeatureWorkspace
            Dim pSpRef As ISpatialReference
            Dim pFldsTran As ArrayList
            Dim pGeomDef As IGeometryDef
            Dim pFactoryObj As IWorkspaceFactory
            Dim bCreated As Boolean
            Dim intOID, intBaseID, intFrontID As Integer
            Dim pStatInt As Long
            Dim tmpGdbOut As Geodbases
            Dim pClassID As ESRI.ArcGIS.esriSystem.UID = New ESRI.ArcGIS.esriSystem.UIDClass
            Dim pEXT As ESRI.ArcGIS.esriSystem.UID = New ESRI.ArcGIS.esriSystem.UIDClass
            Dim GeomType As ESRI.ArcGIS.Geometry.esriGeometryType
            Dim pFieldProperties As ArrayList

            pClassID.Value = "esriGeoDatabase.Feature"
            pEXT = Nothing
            GeomType = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolyline

            tmpGdbOut = New Geodbases
            pStatInt = 0
            Try
                pFeatureCursor = m_ShapeFClass.Search(Nothing, False)
                ' The cursor covers all features with no filter, and it is non-recycling, so each
                ' fetch is a separate object. This first feature is read only to reject empty or
                ' non-polyline input and to supply the spatial reference. It is not lost, because
                ' the loop below starts from it.
                pInputFeat = pFeatureCursor.NextFeature
                If (pInputFeat Is Nothing) Then
                    MsgBox("No Input Features Found!", MsgBoxStyle.Exclamation, "Invalid Feature Class")
                    Exit Sub
                Else
                    ' Only the first feature's geometry type is checked; later ones are taken as
                    ' polylines.
                    If Not (pInputFeat.Shape.GeometryType = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolyline) Then
                        MsgBox("Input Features Must be of Type Polyline.", MsgBoxStyle.Exclamation, "Invalid Feature Type")
                        Exit Sub
                    End If
                End If
                'create new spatial reference object
                pSpRef = pInputFeat.Extent.SpatialReference
                'define geometry properties
                pGeomDef = tmpGdbOut.CreateGeometryDef(ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolyline, 1, 10, 2, False, False, pSpRef)
                ' Read in order, these names match the AddTransectFields property lists from their
                ' third entry on, after the OID and geometry entries, which have no name here. For
                ' example, BaselineID pairs with the first Integer entry and ProcTime with the
                ' 30-character string.
                pFldsTran = SetTransectFieldNames()
                pFieldProperties = AddTransectFields(pGeomDef)
                ' Intersect names likewise match the AddFields entries that follow its OID entry.
                pIntersectFieldNames = SetFieldNames("Intersect")
                ' The feature class is created first, then the _Intersect table, then the
                ' _Distance table. A failure at either of the first two leaves through Exit Sub
                ' with no message from this method and lblInput unchanged.
                tmpGdbOut.OpenAccessWorkspace(Me.m_AccessName)
                bCreated = tmpGdbOut.CreateWorkspaceFeatureClass(txtOutputName.Text, pFldsTran, pFieldProperties, ESRI.ArcGIS.Geodatabase.esriFeatureType.esriFTSimple, GeomType, Nothing, "")
                If Not bCreated Then Exit Sub
                pFieldProperties = AddFields("Intersect")
                bCreated = tmpGdbOut.CreateWorkspaceTable(txtOutputName.Text & "_Intersect", pIntersectFieldNames, pFieldProperties, Nothing, "")
                If Not bCreated Then Exit Sub
                ' GeodbTable is read straight after the _Intersect table is created, before the
                ' next CreateWorkspaceTable call.
                pIntersectTable = tmpGdbOut.GeodbTable
                pDistanceFieldNames = SetFieldNames("Distance")
                pFieldProperties = AddFields("Distance")
                ' Exit Try, unlike the Exit Sub above, lands after End Try. lblInput then reads
                ' Transaction complete. 0 features converted., because pStatInt is still 0. Both
                ' Exit Try paths come before StartTransaction.
                If Not tmpGdbOut.CreateWorkspaceTable(txtOutputName.Text & "_Distance", pDistanceFieldNames, pFieldProperties, Nothing, "") Then Exit Try
                pDistTable = tmpGdbOut.DistanceTable
                If (pDistTable Is Nothing) Then
                    MsgBox("Distance Table not found!")
                    Exit Try
                End If
                ' Every insert in the loop runs between this call and StopTransaction. Both catch
                ' blocks also call StopTransaction, so an error mid-loop still ends the
                ' transaction.
                tmpGdbOut.StartTransaction()
                'create buffer array and reset variable
                Dim transHash As Hashtable
                Dim baseID_array As ArrayList
                transHash = New Hashtable
                baseID_array = New ArrayList

                While Not (pInputFeat Is Nothing)
                    ' Counted before the insert.
                    pStatInt = pStatInt + 1
                    ' Value(0) is the input feature's first field; it goes to
                    ' SetTransectFieldValues as the baseline ID.
                    intBaseID = pInputFeat.Value(0)
                    'create line object from input polyline
                    pCurline = pInputFeat.Shape
                    ' Fills transHash with one entry keyed by this polyline. The table is cleared
                    ' after each insert, so Hashtable.Add never meets a key already present.
                    SetTransectFieldValues(pCurline, transHash, intBaseID)

                    'save record
                    tmpGdbOut.InsertFeature(Nothing, pFldsTran, pIntersectFieldNames, transHash)
                    transHash.Clear()
                    baseID_array.Clear()
                    pInputFeat = pFeatureCursor.NextFeature
                    ' Floating division, then scaled. For example, the 3rd of 12 features gives
                    ' 25, and the 1st of 3 gives 33.33, which is rounded to 33 when assigned.
                    ' FeatureCount is queried again on each pass.
                    prgRun.Value = (pStatInt / m_ShapeFClass.FeatureCount(Nothing)) * 100
                End While
                tmpGdbOut.StopTransaction()
            Catch Comex As System.Runtime.InteropServices.COMException
                ' Exit Sub in either catch skips the lblInput update and the reference clearing
                ' below.
                tmpGdbOut.StopTransaction()
                MsgBox(Comex.Message, MsgBoxStyle.Information, Comex.TargetSite.Name)
                Exit Sub
            Catch ex As System.Exception
                tmpGdbOut.StopTransaction()
                MsgBox(ex.Message, MsgBoxStyle.Information, ex.TargetSite.Name)
                Exit Sub
            Finally
            End Try
            ' Shown when the loop finished or Exit Try left it; after a caught error the label
            ' stays unchanged.
            Me.lblInput.Text = "Transaction complete. " & CStr(pStatInt) & " features converted."
            ' Reached after the loop or an Exit Try; drops this method's references before it
            ' returns.
            tmpGdbOut = Nothing
            pCurFeat = Nothing
            pWorkspace = Nothing
            pFactoryObj = Nothing
            pFeatureWorkspace = Nothing
            GeomType = Nothing
            pClassID = Nothing
            pGeomDef = Nothing
            pFldsTran = Nothing
            pFieldProperties = Nothing
            pIntersectFieldNames = Nothing
            pDistanceFieldNames = Nothing
            pIntersectTable = Nothing
            pDistTable = Nothing
            pInputFeat = Nothing
            pFeatureCursor = Nothing
            pSpRef = Nothing
            pCurline = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Builds the value list for one output feature and files it in transHash, using the polyline
    ''' object itself as the key. The leading entries follow SetTransectFieldNames order: the
    ''' timestamp sits at ProcTime's position and the empty string at ShorelineDates'. The caller's
    ''' baseline ID goes in at positions 1 and 21, and every other value is 0. ByRef is not needed
    ''' for the caller to see the Add, since Hashtable is a reference type.
    ''' </summary>
    Private Sub SetTransectFieldValues(ByVal inPolyline As IPolyline, ByRef transHash As Hashtable, ByVal intOID As Integer)
        'create array, add fields and add to Hashtable
        Dim pArray As ArrayList
        pArray = New ArrayList
        pArray.Add(0)
        pArray.Add(intOID)
        pArray.Add(CreateTimestamp)
        pArray.Add(0) 'AUTOGEN always 0
        pArray.Add(0)
        pArray.Add(0)
        pArray.Add(0)
        pArray.Add(0)
        pArray.Add(0)
        pArray.Add("")
        pArray.Add(0)
        pArray.Add(0)
        pArray.Add(0)
        pArray.Add(0)
        pArray.Add(0)
        pArray.Add(0)
        pArray.Add(0)
        pArray.Add(0)
        pArray.Add(0)
        pArray.Add(0)
        pArray.Add(0)
        pArray.Add(intOID)
        pArray.Add(0) 'BEGXALL - in coor sys x start
        pArray.Add(0) 'BEGIN Y ALL
        pArray.Add(0)
        pArray.Add(0)
        'add key and arraylist to Hashtable
        transHash.Add(inPolyline, pArray)

    End Sub

    ''' <summary>
    ''' Splits at the last backslash. For C:\data\coast.shp, iPos is 8, so option 0 returns C:\data
    ''' and any other option returns coast.shp. With no backslash iPos is 0, and Strings.Left gets a
    ''' length of -1, which raises an ArgumentException.
    ''' </summary>
    Private Function GetPathName(ByVal sPath As String, ByVal iOption As Integer) As String
        'this function returns the path string minus the file name, or
        'the file name
        '
        'option parameter values:
        '   0   return the path name minus the file name
        '   1   return only the file name from the path
        '
        Dim iPos As Long
        Dim sFile As String
        Dim sPathName As String

        iPos = InStrRev(sPath, "\")
        sFile = Strings.Right(sPath, Len(sPath) - iPos)
        sPathName = Strings.Left(sPath, iPos - 1)

        If iOption = 0 Then
            GetPathName = sPathName
        Else
            GetPathName = sFile
        End If
    End Function

    ''' <summary>
    ''' Packs one field's schema as a six-item list in the fixed order alias, type, geometry
    ''' definition, length, precision, scale. Every entry of AddTransectFields and AddFields is such
    ''' a list, and readers must index it in that order.
    ''' </summary>
    Private Function SetFieldProperties(ByVal inFldAliasName As String, ByVal inFldType As ESRI.ArcGIS.Geodatabase.esriFieldType, ByVal inFldGeomDef As ESRI.ArcGIS.Geodatabase.IGeometryDef, ByVal inFldLength As Integer, ByVal inFldPrecision As Integer, ByVal inFldScale As Integer) As ArrayList
        Dim pCurArray As ArrayList

        pCurArray = New ArrayList
        pCurArray.Add(inFldAliasName)
        pCurArray.Add(inFldType)
        pCurArray.Add(inFldGeomDef)
        pCurArray.Add(inFldLength)
        pCurArray.Add(inFldPrecision)
        pCurArray.Add(inFldScale)

        Return pCurArray
    End Function

    ''' <summary>
    ''' Field names of the output feature class, in the order OpenGeoDatabase passes them alongside
    ''' the matching property lists.
    ''' </summary>
    Private Function SetTransectFieldNames() As ArrayList
        Dim pTempArray As ArrayList
        pTempArray = New ArrayList
        pTempArray.Add("BaselineID")
        pTempArray.Add("TransOrder")
        pTempArray.Add("ProcTime")
        pTempArray.Add("Autogen")
        pTempArray.Add("StartX")
        pTempArray.Add("StartY")
        pTempArray.Add("EndX")
        pTempArray.Add("EndY")
        pTempArray.Add("Azimuth")
        pTempArray.Add("ShorelineDates")
        pTempArray.Add("PointCNT")
        pTempArray.Add("EPR")
        pTempArray.Add("JKR")
        pTempArray.Add("WLR")
        pTempArray.Add("WR2")
        pTempArray.Add("WSE")
        pTempArray.Add("WCI")
        pTempArray.Add("LRR")
        pTempArray.Add("LR2")
        pTempArray.Add("LSE")
        pTempArray.Add("LCI")
        Return pTempArray
    End Function

    ''' <summary>
    ''' Returns the field names of the _Distance or _Intersect table; any other inType yields an
    ''' empty list. The OID column gets no name here, so the names match AddFields entries from the
    ''' second on.
    ''' </summary>
    Public Function SetFieldNames(ByVal inType As String) As ArrayList
        Dim pTempArray As ArrayList
        pTempArray = New ArrayList
        If inType = "Distance" Then 'parameters
            pTempArray.Add("TransectId")
            pTempArray.Add("BaselineId")
            pTempArray.Add("ShorelineId")
            pTempArray.Add("SCE")
            pTempArray.Add("SCE_+-")
            pTempArray.Add("NSM")
            pTempArray.Add("NSM_+-")
        ElseIf inType = "Intersect" Then
            pTempArray.Add("TransectId")
            pTempArray.Add("BaselineId")
            pTempArray.Add("ShorelineId")
            pTempArray.Add("Distance")
            pTempArray.Add("IntersectX")
            pTempArray.Add("IntersectY")
        End If
        Return pTempArray
    End Function

    ''' <summary>
    ''' Only the first two entries, OID and geometry, carry alias text, and only the geometry entry
    ''' carries geomDef. The Double fields use either precision 20 with scale 10, or length 10,
    ''' precision 9 and scale 2.
    ''' </summary>
    Private Function AddTransectFields(ByVal geomDef As ESRI.ArcGIS.Geodatabase.IGeometryDef) As ArrayList
        Dim pFldsTran As ArrayList
        'ok build an array list for the field objects
        pFldsTran = New ArrayList
        pFldsTran.Add(SetFieldProperties("object identifier", ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeOID, Nothing, 0, 0, 0))
        pFldsTran.Add(SetFieldProperties("geometry", ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeGeometry, geomDef, 0, 0, 0))
        pFldsTran.Add(SetFieldProperties("", ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeInteger, Nothing, 8, 8, 0))
        pFldsTran.Add(SetFieldProperties("", ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeInteger, Nothing, 8, 8, 0))
        pFldsTran.Add(SetFieldProperties("", ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeString, Nothing, 30, 0, 0))
        pFldsTran.Add(SetFieldProperties("", ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeString, Nothing, 1, 0, 0))
        pFldsTran.Add(SetFieldProperties("", ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))
        pFldsTran.Add(SetFieldProperties("", ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))
        pFldsTran.Add(SetFieldProperties("", ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))
        pFldsTran.Add(SetFieldProperties("", ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))
        pFldsTran.Add(SetFieldProperties("", ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble, Nothing, 10, 9, 2))
        pFldsTran.Add(SetFieldProperties("", ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeString, Nothing, 255, 0, 0))
        pFldsTran.Add(SetFieldProperties("", ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeSmallInteger, Nothing, 4, 4, 0))
        pFldsTran.Add(SetFieldProperties("", ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble, Nothing, 10, 9, 2))
        pFldsTran.Add(SetFieldProperties("", ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble, Nothing, 10, 9, 2))
        pFldsTran.Add(SetFieldProperties("", ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))
        pFldsTran.Add(SetFieldProperties("", ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))
        pFldsTran.Add(SetFieldProperties("", ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))
        pFldsTran.Add(SetFieldProperties("", ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))
        pFldsTran.Add(SetFieldProperties("", ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble, Nothing, 10, 9, 2))
        pFldsTran.Add(SetFieldProperties("", ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))
        pFldsTran.Add(SetFieldProperties("", ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))
        pFldsTran.Add(SetFieldProperties("", ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))
        Return pFldsTran
    End Function

    ''' <summary>
    ''' Schema lists for the two tables, each starting with an OID entry. The _Distance version has
    ''' one more Double than _Intersect, matching its extra name. Any other inType yields an empty
    ''' list.
    ''' </summary>
    Private Function AddFields(ByVal inType As String) As ArrayList
        Dim pArrayCur As ArrayList
        pArrayCur = New ArrayList
        If inType = "Intersect" Then
            pArrayCur.Add(SetFieldProperties("object identifier", ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeOID, Nothing, 0, 0, 0))
            pArrayCur.Add(SetFieldProperties("", ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeInteger, Nothing, 8, 8, 0))
            pArrayCur.Add(SetFieldProperties("", ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeInteger, Nothing, 8, 8, 0))
            pArrayCur.Add(SetFieldProperties("", ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeString, Nothing, 255, 0, 0))
            pArrayCur.Add(SetFieldProperties("", ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble, Nothing, 10, 9, 2))
            pArrayCur.Add(SetFieldProperties("", ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble, Nothing, 10, 9, 2))
            pArrayCur.Add(SetFieldProperties("", ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble, Nothing, 10, 9, 2))
        ElseIf (inType = "Distance") Then
            pArrayCur.Add(SetFieldProperties("object identifier", ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeOID, Nothing, 0, 0, 0))
            pArrayCur.Add(SetFieldProperties("", ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeInteger, Nothing, 8, 8, 0))
            pArrayCur.Add(SetFieldProperties("", ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeInteger, Nothing, 8, 8, 0))
            pArrayCur.Add(SetFieldProperties("", ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeString, Nothing, 255, 0, 0))
            pArrayCur.Add(SetFieldProperties("", ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble, Nothing, 10, 9, 2))
            pArrayCur.Add(SetFieldProperties("", ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble, Nothing, 10, 9, 2))
            pArrayCur.Add(SetFieldProperties("", ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble, Nothing, 10, 9, 2))
            pArrayCur.Add(SetFieldProperties("", ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble, Nothing, 10, 9, 2))
        End If
        Return pArrayCur
    End Function

    ''' <summary>
    ''' Returns True only with an open shapefile class, a non-empty geodatabase box and a non-empty
    ''' output name. It tests txtGDB rather than m_AccessName. All three conditions are evaluated
    ''' every time, since And does not short-circuit.
    ''' </summary>
    Private Function ChkRun() As Boolean
        If ((Not (m_ShapeFClass Is Nothing)) And (Not (txtGDB.Text = "")) And (Not (txtOutputName.Text = ""))) Then
            Return True
        Else : Return False
        End If
    End Function

    ''' <summary>
    ''' Local time as year/month/day hour:minute:second on a 24-hour clock, 19 characters. In a
    ''' custom format, / and : take the current culture's separators.
    ''' </summary>
    Private Function CreateTimestamp() As String
        CreateTimestamp = Date.Now.ToString("yyyy/MM/dd HH:mm:ss")
    End Function

    ''' <summary>
    ''' Keeps btnConvert in step with the output name as it is typed or cleared.
    ''' </summary>
    Private Sub txtOutputName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOutputName.TextChanged
        btnConvert.Enabled = ChkRun()
    End Sub

    ''' <summary>
    ''' Opens the LocalMachine subkey named below read-only. The key's presence alone counts as
    ''' found, and the key is closed at once.
    ''' </summary>
    Private Function FindESRI() As Boolean
        Dim bFound As Boolean = True
        'This function checks if arcmap is really installed
        Dim pReg As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\\ESRI\\ArcGIS", False)

        If (pReg Is Nothing) Then
            bFound = False
        Else
            pReg.Close()
        End If
        Return bFound
    End Function
End Class
