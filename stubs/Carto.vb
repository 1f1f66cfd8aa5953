' Stands in for ArcGIS's ArcObjects (ESRI.ArcGIS.Carto): a layer on a feature class, and a table
' made on its own.
Imports ESRI.ArcGIS.Geodatabase

Namespace ESRI.ArcGIS.Carto

    Public Interface IFeatureLayer
        Property FeatureClass As IFeatureClass
    End Interface

    ' Also the dataset of its feature class.
    Public Class FeatureLayer
        Implements IFeatureLayer, IDataset
        Public Property FeatureClass As IFeatureClass Implements IFeatureLayer.FeatureClass

        Public ReadOnly Property Workspace As IWorkspace Implements IDataset.Workspace
            Get
                Return CType(FeatureClass, IDataset).Workspace
            End Get
        End Property

        Public Function CanDelete() As Boolean Implements IDataset.CanDelete
            Return CType(FeatureClass, IDataset).CanDelete()
        End Function

        Public Sub Delete() Implements IDataset.Delete
            CType(FeatureClass, IDataset).Delete()
        End Sub
    End Class

    ' An empty table that belongs to no workspace.
    Public Class StandaloneTable
        Inherits Table

        Public Sub New()
            MyBase.New(Nothing, New DataTable)
        End Sub
    End Class

End Namespace
