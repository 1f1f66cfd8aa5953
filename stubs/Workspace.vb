' Stands in for ArcGIS's ArcObjects (ESRI.ArcGIS.Geodatabase): a workspace keeps its datasets as the
' DataTables of one System.Data.DataSet, a column per field: OBJECTID numbered from 1, the shape as
' well-known text, string lengths kept, and the field types, shape field and spatial reference as
' extended properties, so that DataSet.WriteXml saves all of it with its schema.
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Geodatabase

    Public Class Workspace
        Implements IWorkspace, IWorkspace2, IFeatureWorkspace, IWorkspaceEdit

        Private Shared ReadOnly ClrTypes As New Dictionary(Of esriFieldType, Type) From {
            {esriFieldType.esriFieldTypeSmallInteger, GetType(Short)}, {esriFieldType.esriFieldTypeInteger, GetType(Integer)},
            {esriFieldType.esriFieldTypeSingle, GetType(Single)}, {esriFieldType.esriFieldTypeDouble, GetType(Double)},
            {esriFieldType.esriFieldTypeString, GetType(String)}, {esriFieldType.esriFieldTypeDate, GetType(Date)},
            {esriFieldType.esriFieldTypeOID, GetType(Integer)}, {esriFieldType.esriFieldTypeGeometry, GetType(String)}}
        Friend ReadOnly Data As New DataSet
        Private ReadOnly m_factory As IWorkspaceFactory
        Private ReadOnly m_pathName As String
        Private m_editing As Boolean

        Friend Sub New(ByVal factory As IWorkspaceFactory, ByVal pathName As String)
            m_factory = factory
            m_pathName = pathName
        End Sub

        Public ReadOnly Property PathName As String Implements IWorkspace.PathName
            Get
                Return m_pathName
            End Get
        End Property

        Public ReadOnly Property WorkspaceFactory As IWorkspaceFactory Implements IWorkspace.WorkspaceFactory
            Get
                Return m_factory
            End Get
        End Property

        ' Writes the whole workspace, schema included, to its file.
        Friend Sub Save()
            Data.WriteXml(m_pathName, XmlWriteMode.WriteSchema)
        End Sub

        Public Function NameExists(ByVal type As esriDatasetType, ByVal name As String) As Boolean Implements IWorkspace2.NameExists
            Return Data.Tables.Contains(name) AndAlso
                Data.Tables(name).ExtendedProperties.ContainsKey("ShapeField") = (type = esriDatasetType.esriDTFeatureClass)
        End Function

        Public Overridable Function OpenFeatureClass(ByVal name As String) As IFeatureClass Implements IFeatureWorkspace.OpenFeatureClass
            Return OpenTable(name)
        End Function

        Public Function OpenTable(ByVal name As String) As ITable Implements IFeatureWorkspace.OpenTable
            If Not Data.Tables.Contains(name) Then Throw New ArgumentException(name & " does not exist in " & m_pathName & ".")
            Return New Table(Me, Data.Tables(name))
        End Function

        Public Function CreateFeatureClass(ByVal name As String, ByVal fields As IFields, ByVal clsid As UID, ByVal extclsid As UID,
                                           ByVal featureType As esriFeatureType, ByVal shapeFieldName As String, ByVal configKeyword As String) As IFeatureClass Implements IFeatureWorkspace.CreateFeatureClass
            Return Create(NewTable(name, fields, shapeFieldName))
        End Function

        Public Function CreateTable(ByVal name As String, ByVal fields As IFields, ByVal clsid As UID, ByVal extclsid As UID,
                                    ByVal configKeyword As String) As ITable Implements IFeatureWorkspace.CreateTable
            Return Create(NewTable(name, fields, Nothing))
        End Function

        Private Function Create(ByVal data As DataTable) As Table
            Me.Data.Tables.Add(data)
            Save()
            Return New Table(Me, data)
        End Function

        ' A DataTable with a column for each field; shapeFieldName marks a feature class.
        Friend Shared Function NewTable(ByVal name As String, ByVal fields As IFields, ByVal shapeFieldName As String) As DataTable
            Dim table As New DataTable(name)
            For i As Integer = 0 To fields.FieldCount - 1
                Dim field As IField = fields.Field(i)
                Dim column As DataColumn = table.Columns.Add(field.Name, ClrTypes(field.Type))
                column.ExtendedProperties("FieldType") = field.Type.ToString()
                If field.Type = esriFieldType.esriFieldTypeOID Then
                    column.AutoIncrement = True
                    column.AutoIncrementSeed = 1
                ElseIf field.Type = esriFieldType.esriFieldTypeString AndAlso field.Length > 0 Then
                    column.MaxLength = field.Length
                ElseIf field.Type = esriFieldType.esriFieldTypeGeometry Then
                    column.ExtendedProperties("GeometryType") = field.GeometryDef.GeometryType.ToString()
                    column.ExtendedProperties("SpatialReference") = CType(field.GeometryDef.SpatialReference, SpatialReference).Text
                End If
            Next
            If shapeFieldName IsNot Nothing Then table.ExtendedProperties("ShapeField") = shapeFieldName
            Return table
        End Function

        Public Function IsBeingEdited() As Boolean Implements IWorkspaceEdit.IsBeingEdited
            Return m_editing
        End Function

        Public Sub StartEditing(ByVal withUndoRedo As Boolean) Implements IWorkspaceEdit.StartEditing
            m_editing = True
        End Sub

        ' An operation's edits are the changes since it started: AbortEditOperation rejects them.
        Public Sub AcceptEdits() Implements IWorkspaceEdit.StartEditOperation, IWorkspaceEdit.StopEditOperation
            Data.AcceptChanges()
        End Sub

        Public Sub AbortEditOperation() Implements IWorkspaceEdit.AbortEditOperation
            Data.RejectChanges()
        End Sub

        ''' <summary>
        ''' When saveEdits is False the file is left unwritten, but the tables in memory keep every
        ''' edit, unlike ArcObjects, where StopEditing(False) throws away the edits of the session.
        ''' </summary>
        Public Sub StopEditing(ByVal saveEdits As Boolean) Implements IWorkspaceEdit.StopEditing
            If saveEdits Then Save()
            m_editing = False
        End Sub
    End Class

    ' One class serves feature classes and tables, of a geodatabase or of a shapefile.
    Public Class Table
        Implements ITable, IFeatureClass, IDataset
        Private ReadOnly m_workspace As Workspace
        Friend ReadOnly Data As DataTable

        Friend Sub New(ByVal workspace As Workspace, ByVal data As DataTable)
            m_workspace = workspace
            Me.Data = data
        End Sub

        Friend Function ShapeColumn() As DataColumn
            Return Data.Columns(CStr(Data.ExtendedProperties("ShapeField")))
        End Function

        Friend Function Column(ByVal type As esriFieldType) As DataColumn
            Return Data.Columns.Cast(Of DataColumn).First(Function(c) CStr(c.ExtendedProperties("FieldType")) = type.ToString())
        End Function

        Public ReadOnly Property Fields As IFields Implements ITable.Fields
            Get
                Dim result As New Fields
                For Each column As DataColumn In Data.Columns
                    ' A new Fields is built on each call, and the shape field comes back with no
                    ' GeometryDef, unlike ArcObjects, where a feature class's shape field always
                    ' gives its geometry definition.
                    result.AddField(New Field With {.Name = column.ColumnName, .Length = column.MaxLength,
                        .Type = [Enum].Parse(GetType(esriFieldType), CStr(column.ExtendedProperties("FieldType")))})
                Next
                Return result
            End Get
        End Property

        Public ReadOnly Property ShapeType As esriGeometryType Implements IFeatureClass.ShapeType
            Get
                Return [Enum].Parse(GetType(esriGeometryType), CStr(ShapeColumn.ExtendedProperties("GeometryType")))
            End Get
        End Property

        Public Function CreateRow() As IRow Implements ITable.CreateRow
            Return New Row(Me, Data.NewRow())
        End Function

        Public Function CreateFeature() As IFeature Implements IFeatureClass.CreateFeature
            Return New Row(Me, Data.NewRow())
        End Function

        ' Every row, in order; each feature is an object of its own.
        Public Function Search(ByVal filter As IQueryFilter, ByVal recycling As Boolean) As IFeatureCursor Implements IFeatureClass.Search
            ' The filter is not applied, unlike ArcObjects, where a query filter limits the rows
            ' that come back. FeatureCount likewise counts every row, whatever filter it gets.
            Return New FeatureCursor(Me)
        End Function

        Public Function FeatureCount(ByVal filter As IQueryFilter) As Integer Implements IFeatureClass.FeatureCount
            Return Data.Rows.Count
        End Function

        Public ReadOnly Property Workspace As IWorkspace Implements IDataset.Workspace
            Get
                Return m_workspace
            End Get
        End Property

        Public Function CanDelete() As Boolean Implements IDataset.CanDelete
            Return m_workspace IsNot Nothing AndAlso m_workspace.WorkspaceFactory.WorkspaceType = esriWorkspaceType.esriLocalDatabaseWorkspace
        End Function

        Public Sub Delete() Implements IDataset.Delete
            m_workspace.Data.Tables.Remove(Data)
            m_workspace.Save()
        End Sub
    End Class

    Public Class Row
        Implements IRow, IFeature
        Private ReadOnly m_table As Table
        Private ReadOnly m_row As DataRow

        Friend Sub New(ByVal table As Table, ByVal row As DataRow)
            m_table = table
            m_row = row
        End Sub

        Public Property Value(ByVal index As Integer) As Object Implements IRow.Value, IFeature.Value
            Get
                Return m_row(index)
            End Get
            Set(ByVal value As Object)
                m_row(index) = If(value, DBNull.Value)
            End Set
        End Property

        Public Property Shape As IGeometry Implements IFeature.Shape
            Get
                Return Geometry.Shape.FromText(CStr(m_row(m_table.ShapeColumn)))
            End Get
            Set(ByVal value As IGeometry)
                m_row(m_table.ShapeColumn) = CType(value, Geometry.Shape).Value.AsText()
            End Set
        End Property

        Public ReadOnly Property Extent As IEnvelope Implements IFeature.Extent
            Get
                Return New Envelope With {.SpatialReference = New SpatialReference(CStr(m_table.ShapeColumn.ExtendedProperties("SpatialReference")))}
            End Get
        End Property

        Public ReadOnly Property Fields As IFields Implements IFeature.Fields
            Get
                Return m_table.Fields
            End Get
        End Property

        Public ReadOnly Property OID As Integer Implements IFeature.OID
            Get
                Return m_row(m_table.Column(esriFieldType.esriFieldTypeOID))
            End Get
        End Property

        Public Sub Store() Implements IRow.Store, IFeature.Store
            If m_row.RowState = DataRowState.Detached Then m_table.Data.Rows.Add(m_row)
        End Sub
    End Class

    Public Class FeatureCursor
        Implements IFeatureCursor
        Private ReadOnly m_table As Table
        Private m_position As Integer

        Friend Sub New(ByVal table As Table)
            m_table = table
        End Sub

        Public Function NextFeature() As IFeature Implements IFeatureCursor.NextFeature
            If m_position >= m_table.Data.Rows.Count Then Return Nothing
            m_position += 1
            Return New Row(m_table, m_table.Data.Rows(m_position - 1))
        End Function
    End Class

End Namespace
