' Stands in for ArcGIS's ArcObjects (ESRI.ArcGIS.Geodatabase): the types that describe fields, datasets,
' workspaces and their rows. Workspace.vb holds the classes that keep the data.
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Geodatabase

    Public Enum esriFieldType
        esriFieldTypeSmallInteger
        esriFieldTypeInteger
        esriFieldTypeSingle
        esriFieldTypeDouble
        esriFieldTypeString
        esriFieldTypeDate
        esriFieldTypeOID
        esriFieldTypeGeometry
    End Enum

    Public Enum esriFeatureType
        esriFTSimple
        esriFTSimpleJunction
        esriFTSimpleEdge
        esriFTComplexJunction
        esriFTComplexEdge
        esriFTAnnotation
    End Enum

    Public Enum esriDatasetType
        esriDTFeatureClass
        esriDTTable
    End Enum

    Public Enum esriWorkspaceType
        esriFileSystemWorkspace
        esriLocalDatabaseWorkspace
    End Enum

    Public Interface IField
        ReadOnly Property Name As String
        ReadOnly Property Type As esriFieldType
        ReadOnly Property Length As Integer
        ReadOnly Property GeometryDef As IGeometryDef
    End Interface

    Public Interface IFieldEdit
        WriteOnly Property Name As String
        WriteOnly Property AliasName As String
        WriteOnly Property Type As esriFieldType
        WriteOnly Property Length As Integer
        WriteOnly Property Precision As Integer
        WriteOnly Property Scale As Integer
        WriteOnly Property GeometryDef As IGeometryDef
    End Interface

    Public Class Field
        Implements IField, IFieldEdit
        Public Property Name As String Implements IField.Name, IFieldEdit.Name
        ''' <summary>
        ''' AliasName, Precision and Scale are kept here but IField gives none of them back and no
        ''' table is built from them, unlike ArcObjects, whose IField reports all three.
        ''' </summary>
        Public Property AliasName As String Implements IFieldEdit.AliasName
        Public Property Type As esriFieldType Implements IField.Type, IFieldEdit.Type
        Public Property Length As Integer Implements IField.Length, IFieldEdit.Length
        Public Property Precision As Integer Implements IFieldEdit.Precision
        Public Property Scale As Integer Implements IFieldEdit.Scale
        Public Property GeometryDef As IGeometryDef Implements IField.GeometryDef, IFieldEdit.GeometryDef
    End Class

    Public Interface IFields
        ReadOnly Property FieldCount As Integer
        ReadOnly Property Field(ByVal index As Integer) As IField
        Function FindField(ByVal name As String) As Integer
    End Interface

    Public Interface IFieldsEdit
        Sub AddField(ByVal field As IField)
    End Interface

    Public Class Fields
        Implements IFields, IFieldsEdit
        Private ReadOnly m_fields As New List(Of IField)

        Public ReadOnly Property FieldCount As Integer Implements IFields.FieldCount
            Get
                Return m_fields.Count
            End Get
        End Property

        Public ReadOnly Property Field(ByVal index As Integer) As IField Implements IFields.Field
            Get
                Return m_fields(index)
            End Get
        End Property

        ' -1 where no field has the name; names are compared without regard to case.
        Public Function FindField(ByVal name As String) As Integer Implements IFields.FindField
            Return m_fields.FindIndex(Function(field) String.Equals(field.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Sub AddField(ByVal field As IField) Implements IFieldsEdit.AddField
            m_fields.Add(field)
        End Sub
    End Class

    Public Interface IGeometryDef
        ReadOnly Property GeometryType As esriGeometryType
        ReadOnly Property SpatialReference As ISpatialReference
    End Interface

    Public Interface IGeometryDefEdit
        WriteOnly Property GeometryType As esriGeometryType
        WriteOnly Property GridCount As Integer
        WriteOnly Property GridSize(ByVal index As Integer) As Double
        WriteOnly Property AvgNumPoints As Integer
        WriteOnly Property HasM As Boolean
        WriteOnly Property HasZ As Boolean
        WriteOnly Property SpatialReference As ISpatialReference
    End Interface

    Public Class GeometryDef
        Implements IGeometryDef, IGeometryDefEdit
        ''' <summary>
        ''' Grid sizes, grid count, average point count, HasM and HasZ are stored but neither
        ''' IGeometryDef nor any table reads them back, so every feature class here has no Z or M
        ''' values and no spatial index. ArcObjects reports them through IGeometryDef and takes a
        ''' class's Z and M awareness from them.
        ''' </summary>
        Private ReadOnly m_gridSizes As New Dictionary(Of Integer, Double)
        Public Property GeometryType As esriGeometryType Implements IGeometryDef.GeometryType, IGeometryDefEdit.GeometryType
        Public Property GridCount As Integer Implements IGeometryDefEdit.GridCount
        Public Property AvgNumPoints As Integer Implements IGeometryDefEdit.AvgNumPoints
        Public Property HasM As Boolean Implements IGeometryDefEdit.HasM
        Public Property HasZ As Boolean Implements IGeometryDefEdit.HasZ
        Public Property SpatialReference As ISpatialReference Implements IGeometryDef.SpatialReference, IGeometryDefEdit.SpatialReference

        Public WriteOnly Property GridSize(ByVal index As Integer) As Double Implements IGeometryDefEdit.GridSize
            Set(ByVal value As Double)
                m_gridSizes(index) = value
            End Set
        End Property
    End Class

    Public Interface IWorkspaceFactory
        Function OpenFromFile(ByVal fileName As String, ByVal hWnd As Integer) As IWorkspace
        ReadOnly Property WorkspaceType As esriWorkspaceType
    End Interface

    Public Interface IWorkspace
        ReadOnly Property PathName As String
        ReadOnly Property WorkspaceFactory As IWorkspaceFactory
    End Interface

    Public Interface IWorkspace2
        Function NameExists(ByVal type As esriDatasetType, ByVal name As String) As Boolean
    End Interface

    Public Interface IFeatureWorkspace
        Function OpenFeatureClass(ByVal name As String) As IFeatureClass
        Function OpenTable(ByVal name As String) As ITable
        Function CreateFeatureClass(ByVal name As String, ByVal fields As IFields, ByVal clsid As UID, ByVal extclsid As UID,
                                    ByVal featureType As esriFeatureType, ByVal shapeFieldName As String, ByVal configKeyword As String) As IFeatureClass
        Function CreateTable(ByVal name As String, ByVal fields As IFields, ByVal clsid As UID, ByVal extclsid As UID,
                             ByVal configKeyword As String) As ITable
    End Interface

    Public Interface IWorkspaceEdit
        Function IsBeingEdited() As Boolean
        Sub StartEditing(ByVal withUndoRedo As Boolean)
        Sub StartEditOperation()
        Sub StopEditOperation()
        Sub AbortEditOperation()
        Sub StopEditing(ByVal saveEdits As Boolean)
    End Interface

    Public Interface IDataset
        ReadOnly Property Workspace As IWorkspace
        Function CanDelete() As Boolean
        Sub Delete()
    End Interface

    Public Interface IQueryFilter
    End Interface

    Public Interface ITable
        ReadOnly Property Fields As IFields
        Function CreateRow() As IRow
    End Interface

    Public Interface IRow
        Property Value(ByVal index As Integer) As Object
        Sub Store()
    End Interface

    Public Interface IFeature
        Property Shape As IGeometry
        ReadOnly Property Extent As IEnvelope
        Property Value(ByVal index As Integer) As Object
        ReadOnly Property Fields As IFields
        ReadOnly Property OID As Integer
        Sub Store()
    End Interface

    Public Interface IFeatureClass
        ReadOnly Property ShapeType As esriGeometryType
        Function Search(ByVal filter As IQueryFilter, ByVal recycling As Boolean) As IFeatureCursor
        Function FeatureCount(ByVal filter As IQueryFilter) As Integer
        Function CreateFeature() As IFeature
    End Interface

    Public Interface IFeatureCursor
        Function NextFeature() As IFeature
    End Interface

End Namespace
