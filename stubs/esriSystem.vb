' Stands in for ArcGIS's ArcObjects (ESRI.ArcGIS.esriSystem): a property set and a class identifier.
Namespace ESRI.ArcGIS.esriSystem

    Public Interface IPropertySet
    End Interface

    Public Interface UID
        Property Value As Object
    End Interface

    Public Class UIDClass
        Implements UID
        Public Property Value As Object Implements UID.Value
    End Class

End Namespace
