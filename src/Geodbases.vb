' Wraps one Access personal geodatabase workspace so callers can create feature classes and tables
' from parallel lists of field names and field properties, then fill them with features. Every
' operation depends on m_ws, which is set by opening the workspace from a file or taking it from a
' feature layer. CreateFields rebuilds m_flds, and the create methods then read it to define the
' new feature class (kept in m_featCls) or table (kept in m_table or m_distTable, chosen by name).
' InsertFeature stores one feature per geometry and then writes one row into each of the two
' tables, keyed by that feature's OID. StartTransaction and StopTransaction (or AbortTransaction)
' bracket the inserts in an edit session.
Option Strict Off
Option Explicit On 
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Carto

Public Class Geodbases
    ''' <summary>
    ''' Workspace shared by every create, insert and transaction method; Nothing means none is open
    ''' or the layer's workspace was rejected.
    ''' </summary>
    Private m_ws As IWorkspace
    Private m_featCls As IFeatureClass
    Private m_table As ITable
    Private m_distTable As ITable
    ''' <summary>
    ''' Field collection built by the last CreateFields call; each create method overwrites it
    ''' before use.
    ''' </summary>
    Private m_flds As IFields
    ''' <summary>
    ''' OID of the most recently stored feature, used only for trace output.
    ''' </summary>
    Private m_objectId As Integer
    ''' <summary>
    ''' TraceSwitch levels come from the application configuration; TraceInfo is true when the level
    ''' is Info or Verbose.
    ''' </summary>
    Private m_errorSwitch As New TraceSwitch("ErrorTrace", "Error Trace")
    Private m_infoSwitch As New TraceSwitch("InfoTrace", "Info Trace")

    ' class encapsulates the most commonly used geodatase concepts and objects,
    ' including workspaces, feature classes and their managers, feature layers
    ' tables, fields, and geometry definitions
    ' Properties include: workspace for an access geodatabase, feature class,
    ' feature layer, table, field collection, geometry definition
    ' Methods include: open geodatase connection, create a feature class,
    ' create a table, create field collection for specified geometry type and
    ' spatial reference system, insert new feature creates a single feature
    ' and inserts it into a specified feature class.

    ' Note that this class is designed to write to a personal geodatabase only.

    Public Property AccessWorkspace() As IWorkspace
        Get
            Return m_ws
        End Get
        Set(ByVal Value As IWorkspace)
            m_ws = Value
        End Set
    End Property
    Public Property GeodbFields() As IFields
        Get
            Return m_flds
        End Get
        Set(ByVal Value As IFields)
            m_flds = Value
        End Set
    End Property

    Public Property GeodbFeatureClass() As IFeatureClass
        Get
            Return m_featCls
        End Get
        Set(ByVal Value As IFeatureClass)
            m_featCls = Value
        End Set
    End Property

    Public Property GeodbTable() As ITable
        Get
            Return m_table
        End Get
        Set(ByVal Value As ITable)
            m_table = Value
        End Set
    End Property

    Public Property DistanceTable() As ITable
        Get
            Return m_distTable
        End Get
        Set(ByVal Value As ITable)
            m_distTable = Value
        End Set
    End Property
    ''' <summary>
    ''' Builds a new layer on each call around the current m_featCls, so the layer has no feature
    ''' class until one has been created or assigned.
    ''' </summary>
    Public Function GeodbFeatureLayer() As IFeatureLayer
        ' returns layer associated with a specified feature class
        Dim feat As IFeatureLayer = New FeatureLayer
        feat.FeatureClass = m_featCls
        Return feat
    End Function

    Public Overridable Sub OpenAccessWorkspace(ByVal personalGeodbFileName As String)
        ' Cleared first so that if OpenFromFile throws, m_ws stays Nothing rather than keeping a
        ' previous workspace.
        m_ws = Nothing
        Dim wsFactory As IWorkspaceFactory = New AccessWorkspaceFactory
        ' The 0 is passed as the parent window handle for the open.
        m_ws = wsFactory.OpenFromFile(personalGeodbFileName, 0)
        If m_infoSwitch.TraceInfo = True Then writeLine("Geodatabase :" & m_ws.PathName)
    End Sub
    Public Overridable Sub OpenAccessWorkspace(ByVal featLayer As IFeatureLayer)
        m_ws = Nothing
        ' The layer's feature class is cast to IDataset to reach the workspace that holds it.
        Dim dSet As IDataset = featLayer
        m_ws = dSet.Workspace
        ' Only local database workspaces are kept; any other type leaves m_ws Nothing, so later
        ' create and transaction calls do nothing or return False.
        If m_ws.WorkspaceFactory.WorkspaceType <> esriWorkspaceType.esriLocalDatabaseWorkspace Then
            m_ws = Nothing
        Else
            If m_infoSwitch.TraceInfo = True Then writeLine("Geodatabase :" & m_ws.PathName)
        End If
    End Sub

    ''' <summary>
    ''' Opens an edit session with undo/redo and one edit operation; if an edit session is already
    ''' open, nothing new is started, so repeated calls do not nest.
    ''' </summary>
    Public Overridable Sub StartTransaction()
        If Not (m_ws Is Nothing) Then
            Dim wsEdit As IWorkspaceEdit = m_ws
            If Not wsEdit.IsBeingEdited() Then
                wsEdit.StartEditing(True)
                wsEdit.StartEditOperation()
            End If
        End If
    End Sub
    Public Overridable Sub StopTransaction()
        If Not (m_ws Is Nothing) Then
            Dim wsEdit As IWorkspaceEdit = m_ws
            If wsEdit.IsBeingEdited() = True Then
                ' The edit operation must be closed before the session; StopEditing(True) then
                ' saves all edits.
                wsEdit.StopEditOperation()
                wsEdit.StopEditing(True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Discards the work of the current edit operation only; the edit session itself stays open.
    ''' </summary>
    Public Overridable Sub AbortTransaction()
        If Not (m_ws Is Nothing) Then
            Dim wsEdit As IWorkspaceEdit = m_ws
            If wsEdit.IsBeingEdited() = True Then
                wsEdit.AbortEditOperation()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns False without creating anything when no workspace is open, the name is empty, the
    ''' name is taken, the feature type is annotation, or no geometry field is produced. The feature
    ''' type picks the class UID and can override geomType. For example, a simple junction always
    ''' becomes a point class whatever geomType was passed. propCollection's second entry must
    ''' describe the SHAPE field.
    ''' </summary>
    Public Overridable Function CreateWorkspaceFeatureClass(ByVal featureClassName As String, ByVal nameCollection As ArrayList, ByVal propCollection As ArrayList _
                                                            , ByVal featType As ESRI.ArcGIS.Geodatabase.esriFeatureType, ByVal geomType As esriGeometryType, Optional ByVal pCLSEXT As ESRI.ArcGIS.esriSystem.UID = Nothing, Optional ByVal configKeyword As String = "") As Boolean
        Dim clsUid As UID = New UIDClass
        Dim nFields, i As Integer
        Dim shapeName As String
        ' Exit Function returns the default False.
        If m_ws Is Nothing Then Exit Function
        Dim workspace2 As IWorkspace2 = m_ws
        Dim featuretableworkspace As IFeatureWorkspace = m_ws
        If featureClassName = "" Then
            MsgBox("Feature class name not found!", MsgBoxStyle.Information, "Create Workspace Feature Class")
            Return False
        End If
        If featuretableworkspace Is Nothing Then Exit Function
        If workspace2.NameExists(esriDatasetType.esriDTFeatureClass, featureClassName) = True Then
            ' A dataset with the name already exists. Alert the user and return
            MsgBox(featureClassName & " already exists in geodatabase.")
            Return False
        End If

        ' Cleared before creation so a failed call does not leave an older feature class in place.
        m_featCls = Nothing

        ' geometry nad feature class type must match one another
        Select Case featType
            Case esriFeatureType.esriFTSimple
                clsUid.Value = "esriGeoDatabase.Feature"
                ' A single line segment type cannot be a feature class shape, so simple features
                ' given it are stored as polylines.
                If geomType = esriGeometryType.esriGeometryLine Then geomType = esriGeometryType.esriGeometryPolyline
            Case esriFeatureType.esriFTSimpleJunction
                geomType = esriGeometryType.esriGeometryPoint
                clsUid.Value = "esriGeoDatabase.SimpleJunctionFeature"
            ' Complex junctions keep whatever geometry type the caller passed.
            Case esriFeatureType.esriFTComplexJunction
                clsUid.Value = "esriGeoDatabase.ComplexJunctionFeature"
            Case esriFeatureType.esriFTSimpleEdge
                geomType = esriGeometryType.esriGeometryPolyline
                clsUid.Value = "esriGeoDatabase.SimpleEdgeFeature"
            Case esriFeatureType.esriFTComplexEdge
                geomType = esriGeometryType.esriGeometryPolyline
                clsUid.Value = "esriGeoDatabase.ComplexEdgeFeature"
            ' Annotation classes are not supported and return False.
            Case esriFeatureType.esriFTAnnotation
                Exit Function
        End Select
        CreateFields(nameCollection, propCollection, True)
        nFields = m_flds.FieldCount
        ' If several geometry fields exist, the last one found becomes the shape field.
        For i = 0 To nFields - 1
            If m_flds.Field(i).Type = esriFieldType.esriFieldTypeGeometry Then
                shapeName = m_flds.Field(i).Name
            End If
        Next i
        If shapeName = "" Then
            MsgBox("Shape field not found!", MsgBoxStyle.Information)
            Return False
        End If
        ' Writes the chosen geometry type into the shape field's own geometry definition,
        ' overriding the type set when that definition was built.
        CType(m_flds.Field(m_flds.FindField(shapeName)).GeometryDef, IGeometryDefEdit).GeometryType = geomType
        ' Create the specified feature class according to the information
        ' in the feature class description object.
        m_featCls = featuretableworkspace.CreateFeatureClass(featureClassName, m_flds, clsUid, pCLSEXT, featType, shapeName, configKeyword)

        ' Send back the created feature class.
        Return True
    End Function

    ''' <summary>
    ''' Any existing table of the same name is deleted first, so its schema and rows are replaced.
    ''' The table name decides where the result is kept: a name containing "Intersect" goes to
    ''' m_table, one containing "Distance" (e.g. "TransectDistance") goes to m_distTable. Intersect
    ''' wins if both appear. A name with neither is created but not kept, and True is still
    ''' returned. InStr here is case-sensitive.
    ''' </summary>
    Public Overridable Function CreateWorkspaceTable(ByVal tableName As String, ByVal nameCollection As ArrayList, ByVal propCollection As ArrayList _
                                                     , Optional ByVal pCLSEXT As ESRI.ArcGIS.esriSystem.UID = Nothing, Optional ByVal configKeyword As String = "") As Boolean
        Dim clsUid As UID = New UIDClass
        If m_ws Is Nothing Then Return False
        Dim workspace2 As IWorkspace2 = m_ws
        Dim featuretableworkspace As IFeatureWorkspace = m_ws
        If tableName = "" Then
            MsgBox("Table name not found!", MsgBoxStyle.Information, "Create Workspace Table")
            Return False
        End If
        ' Exit Function returns False.
        If featuretableworkspace Is Nothing Then Exit Function

        If workspace2.NameExists(esriDatasetType.esriDTTable, tableName) = True Then
            ' Delete if table with schema already exists.
            Dim ds As IDataset = featuretableworkspace.OpenTable(tableName)
            ' If the existing table cannot be deleted, the call fails rather than reusing the old
            ' schema.
            If ds.CanDelete() Then
                ds.Delete()
            Else
                Return False
            End If
        End If

        clsUid.Value = "esriGeoDatabase.Object"

        ' Built without SHAPE, so propCollection's first entry describes OBJECTID and each later
        ' entry pairs with one name.
        CreateFields(nameCollection, propCollection, False)
        If InStr(tableName, "Intersect") > 0 Then
            m_table = New StandaloneTable
            m_table = featuretableworkspace.CreateTable(tableName, m_flds, clsUid, pCLSEXT, configKeyword)
        ElseIf InStr(tableName, "Distance") > 0 Then
            m_distTable = New StandaloneTable
            m_distTable = featuretableworkspace.CreateTable(tableName, m_flds, clsUid, pCLSEXT, configKeyword)
        End If

        Return True
    End Function

    ''' <summary>
    ''' Pairs property lists with field names in order. Each entry of propCollection is an ArrayList
    ''' of six items: alias, field type, geometry definition, length, precision, scale. The first
    ''' entry always builds OBJECTID, the second builds SHAPE when isFeatureClass is True, and each
    ''' name then takes the next entry. For example, names {"Length","Azimuth"} for a feature class
    ''' need four property lists. Fewer entries make Current fail after MoveNext runs off the end.
    ''' </summary>
    Public Overridable Sub CreateFields(ByVal nameCollection As ArrayList, ByVal propCollection As ArrayList, ByVal isFeatureClass As Boolean)
        Dim fld As IField
        Dim pEdit As IFieldsEdit
        Dim fldName As String
        Dim nameEnumerator As System.Collections.IEnumerator = nameCollection.GetEnumerator
        Dim propEnumerator As System.Collections.IEnumerator = propCollection.GetEnumerator
        ' A fresh collection replaces m_flds, so fields from an earlier call are not carried over.
        m_flds = New Fields
        pEdit = m_flds
        Dim fldProp As ArrayList
        propEnumerator.MoveNext()
        fldProp = propEnumerator.Current
        pEdit.AddField(CreateField("OBJECTID", fldProp.Item(0), fldProp.Item(1), fldProp.Item(2), fldProp.Item(3), fldProp.Item(4), fldProp.Item(5)))
        If isFeatureClass = True Then
            propEnumerator.MoveNext()
            fldProp = propEnumerator.Current
            pEdit.AddField(CreateField("SHAPE", fldProp.Item(0), fldProp.Item(1), fldProp.Item(2), fldProp.Item(3), fldProp.Item(4), fldProp.Item(5)))
        End If
        Do While nameEnumerator.MoveNext
            fldName = CType(nameEnumerator.Current, String)
            propEnumerator.MoveNext()
            fldProp = propEnumerator.Current
            pEdit.AddField(CreateField(fldName, fldProp.Item(0), fldProp.Item(1), fldProp.Item(2), fldProp.Item(3), fldProp.Item(4), fldProp.Item(5)))
        Loop

    End Sub
    ''' <summary>
    ''' Option Strict Off lets the untyped ArrayList items convert to these parameter types on the
    ''' call.
    ''' </summary>
    Public Overridable Function CreateField(ByVal fldName As String, ByVal fldAliasName As String, _
                                            ByVal fldType As ESRI.ArcGIS.Geodatabase.esriFieldType, _
                                            ByVal fldGeomDef As IGeometryDef, _
                                            ByVal fldLength As Integer, _
                                            ByVal fldPrecision As Integer, _
                                            ByVal fldScale As Integer) As IField
        Dim fld As IField = New Field
        Dim pEdit As IFieldEdit = fld
        pEdit.Name = fldName
        pEdit.AliasName = fldAliasName
        pEdit.Type = fldType
        ' Only a geometry field needs a geometry definition; Nothing leaves it unset.
        If Not fldGeomDef Is Nothing Then
            pEdit.GeometryDef = fldGeomDef
        End If
        ' Comparing an Integer with Nothing compares it with 0, so a length, precision or scale of
        ' 0 leaves the field's default untouched.
        If fldLength <> Nothing Then
            pEdit.Length = fldLength
        End If
        If fldPrecision <> Nothing Then
            pEdit.Precision = fldPrecision
        End If
        If fldScale <> Nothing Then
            pEdit.Scale = fldScale
        End If
        Return fld
    End Function
    ''' <summary>
    ''' Without a spatial reference, shows an error and returns Nothing, so a SHAPE field built from
    ''' the result has no geometry definition.
    ''' </summary>
    Public Overridable Function CreateGeometryDef(ByVal inEsriGeometryType As esriGeometryType, ByVal _
                                inGridCount As Integer, ByVal inGridSize As Integer, ByVal _
                                inAvgNumPoints As Integer, ByVal inHasM As Boolean, ByVal _
                                inHasZ As Boolean, ByVal _
                                inSpatialReference As ISpatialReference) As IGeometryDef
        If inSpatialReference Is Nothing Then
            MsgBox("Spatial reference for geometry not found! Can not proceed.", MsgBoxStyle.Critical, "Error")
            Exit Function
        Else
            ' Make a new geometry definition for the field that contains the geometry.
            Dim outGeometryDef As IGeometryDef = New GeometryDef
            Dim geoDef As IGeometryDefEdit = outGeometryDef
            geoDef.GeometryType = inEsriGeometryType
            geoDef.GridCount = inGridCount
            ' Only the first spatial index grid level is given a size.
            geoDef.GridSize(0) = inGridSize
            geoDef.AvgNumPoints = inAvgNumPoints
            geoDef.HasM = inHasM
            geoDef.HasZ = inHasZ
            geoDef.SpatialReference = inSpatialReference
            CreateGeometryDef = outGeometryDef
        End If
    End Function

    ''' <summary>
    ''' Each entry of fcFieldValues becomes one feature: the key is the geometry and the value is an
    ''' ArrayList of attributes in the same order as fcFieldNames. Hashtable enumeration order is
    ''' unspecified, so features are not stored in the order the entries were added. Passing Nothing
    ''' for inFeatureClass uses m_featCls, so CreateWorkspaceFeatureClass or the property setter
    ''' must run first.
    ''' </summary>
    Public Overridable Sub InsertFeature(ByVal inFeatureClass As IFeatureClass, ByRef fcFieldNames As ArrayList, _
                                         ByRef tabFieldNames As ArrayList, _
                                         ByRef fcFieldValues As Hashtable)
        Dim fieldIndices(fcFieldNames.Count) As Integer
        Dim fieldTypes(fcFieldNames.Count) As esriFieldType
        Dim fld As Integer = 0
        Dim lastFieldIndex As Integer = fcFieldNames.Count - 1

        ' Use a hash table to determine what fields are present
        ' Note that hash table requires a key and object. Here
        ' the key is the geometry and the object is a list of
        ' tabular data

        Dim myHashTable As New Hashtable
        Dim tabValueList As New ArrayList
        Dim fieldIndicesFound As Boolean = False
        Dim inShape As IGeometry
        Dim i As Integer
        Dim newFeature As IFeature
        If inFeatureClass Is Nothing Then
            inFeatureClass = m_featCls
        End If
        Dim hashEnumerator As System.Collections.IDictionaryEnumerator = fcFieldValues.GetEnumerator
        Do While hashEnumerator.MoveNext()
            newFeature = inFeatureClass.CreateFeature
            ' Field positions and types are read once from the first feature and reused for all
            ' later features of the same class.
            If Not fieldIndicesFound Then
                For fld = 0 To lastFieldIndex
                    ' determine the difference between the field types
                    fieldIndices(fld) = newFeature.Fields.FindField(fcFieldNames(fld))
                    fieldTypes(fld) = newFeature.Fields.Field(fieldIndices(fld)).Type
                Next fld
                fieldIndicesFound = True
            End If

            ' The key's geometry type must match the class's shape type for the feature to store.
            newFeature.Shape = hashEnumerator.Key
            tabValueList = hashEnumerator.Value
            For fld = 0 To lastFieldIndex
                Select Case fieldTypes(fld)
                    Case esriFieldType.esriFieldTypeDouble
                        newFeature.Value(fieldIndices(fld)) = CDbl(tabValueList(fld))
                    Case esriFieldType.esriFieldTypeDate
                        newFeature.Value(fieldIndices(fld)) = CDate(tabValueList(fld))
                    Case esriFieldType.esriFieldTypeInteger
                        newFeature.Value(fieldIndices(fld)) = CInt(tabValueList(fld))
                    Case esriFieldType.esriFieldTypeString
                        newFeature.Value(fieldIndices(fld)) = CStr(tabValueList(fld))
                    Case esriFieldType.esriFieldTypeSingle
                        newFeature.Value(fieldIndices(fld)) = CSng(tabValueList(fld))
                    ' Small integers are converted with CInt, the same as long integers.
                    Case esriFieldType.esriFieldTypeSmallInteger
                        newFeature.Value(fieldIndices(fld)) = CInt(tabValueList(fld))
                    Case Else
                        ' An unsupported field type only shows a message; that value stays unset
                        ' and the feature is still stored.
                        MsgBox("The input field type is not valid!", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Error...")
                End Select
            Next fld
            ' The OID is available only after Store, and both table inserts below depend on it.
            newFeature.Store()
            m_objectId = newFeature.OID
            ' insert associate tabular data into geodatabase tables
            Call insertTableRows(newFeature.OID, 0)
            Call insertDistanceRows(newFeature.OID)
            ' cleanup
            If (Not newFeature Is Nothing) Then
                newFeature = Nothing
            End If
            If m_infoSwitch.TraceInfo = True Then writeLine("Object id : " & m_objectId)

        Loop

    End Sub
    ''' <summary>
    ''' Writes only the TransectId field, so every other field of the row keeps its default. For
    ''' example, feature OID 12 produces a row with TransectId 12. Does nothing if no intersect
    ''' table has been created or assigned. The table must have a "TransectId" field.
    ''' </summary>
    Private Sub insertTableRows(ByVal transOid As Integer, ByVal inDist As Double)
        Dim i As Integer
        Dim isFirstTime As Boolean = False
        Dim i1 As Integer ' field index
        Dim transectFieldIndex As Integer ' field index

        ' initialize the field indexes
        If m_table Is Nothing Then
            Exit Sub
        End If
        Dim intRow As IRow = m_table.CreateRow

        ' determine intersection table field indexes
        transectFieldIndex = m_table.Fields.FindField("TransectId")

        ' insert attributes into row
        With intRow
            .Value(transectFieldIndex) = (transOid)
        End With
        intRow.Store()

        intRow = Nothing
    End Sub
    ''' <summary>
    ''' Same as insertTableRows but for the distance table; does nothing when m_distTable is
    ''' Nothing.
    ''' </summary>
    Private Sub insertDistanceRows(ByVal transOid As Integer)
        Dim i As Integer
        Dim isFirstTime As Boolean = False
        Dim i1 As Integer ' field index
        Dim transectFieldIndex As Integer ' field index

        ' initialize the field indexes
        If m_distTable Is Nothing Then
            Exit Sub
        End If
        Dim distRow As IRow = m_distTable.CreateRow

        ' determine distance table field indexes
        transectFieldIndex = m_distTable.Fields.FindField("TransectId")

        ' insert attributes into row
        With distRow
            .Value(transectFieldIndex) = (transOid)
        End With
        distRow.Store()

        distRow = Nothing
    End Sub
    Private Sub writeLine(ByVal msg As String)
        ' The bracketed local time is passed as the trace category, so listeners show it before
        ' the message.
        Trace.WriteLine(msg, "[" & CStr(DateTime.Now) & "] ")
    End Sub

End Class
