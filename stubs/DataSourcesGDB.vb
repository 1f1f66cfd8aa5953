' Stands in for ArcGIS's ArcObjects (ESRI.ArcGIS.DataSourcesGDB): a personal geodatabase. An Access
' .mdb can't be written here, so the chosen file holds the geodatabase as a DataSet saved by WriteXml.
Imports ESRI.ArcGIS.Geodatabase

Namespace ESRI.ArcGIS.DataSourcesGDB

    Public Class AccessWorkspaceFactory
        Implements IWorkspaceFactory

        ' An empty or missing file opens as an empty geodatabase; a file that is no such DataSet fails.
        Public Function OpenFromFile(ByVal fileName As String, ByVal hWnd As Integer) As IWorkspace Implements IWorkspaceFactory.OpenFromFile
            Dim workspace As New Workspace(Me, fileName)
            If File.Exists(fileName) AndAlso New FileInfo(fileName).Length > 0 Then workspace.Data.ReadXml(fileName, XmlReadMode.ReadSchema)
            Return workspace
        End Function

        Public ReadOnly Property WorkspaceType As esriWorkspaceType Implements IWorkspaceFactory.WorkspaceType
            Get
                Return esriWorkspaceType.esriLocalDatabaseWorkspace
            End Get
        End Property
    End Class

End Namespace
