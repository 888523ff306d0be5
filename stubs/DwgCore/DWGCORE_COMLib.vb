' Stand-in for DWGCORE_COMLib (a DWG writer COM library): the writer's members; its DWG output is
' not stood in yet.
Imports ESRI.ArcGIS.Geodatabase

Namespace DWGCORE_COMLib

    Public Interface IDwgWriter
        Sub PrepareWriteDwg(ByVal modelName As String, ByVal fileName As String)
        Sub FeatureClass2DwgFile(ByVal featureClass As IFeatureClass)
        Property RWorkSpace As IWorkspace
        Property ExtendAttrTbManager As DXEXTENDATTRMANAGERLib.IDxExtendAttrTbManager
    End Interface

    Public Class DwgWriter
        Implements IDwgWriter

        Public Property RWorkSpace As IWorkspace Implements IDwgWriter.RWorkSpace
        Public Property ExtendAttrTbManager As DXEXTENDATTRMANAGERLib.IDxExtendAttrTbManager Implements IDwgWriter.ExtendAttrTbManager

        Public Sub PrepareWriteDwg(ByVal modelName As String, ByVal fileName As String) Implements IDwgWriter.PrepareWriteDwg
            Throw New NotSupportedException("DWG writing: not stood in yet")
        End Sub

        Public Sub FeatureClass2DwgFile(ByVal featureClass As IFeatureClass) Implements IDwgWriter.FeatureClass2DwgFile
            Throw New NotSupportedException("DWG writing: not stood in yet")
        End Sub
    End Class

    Public Class DwgWriterClass
        Inherits DwgWriter
    End Class

End Namespace

' Stand-in for DXEXTENDATTRMANAGERLib, the extended-attribute table manager handed to the DWG writer.
Namespace DXEXTENDATTRMANAGERLib

    Public Interface IDxExtendAttrTbManager
        Sub InitFromWorkspace(ByVal workspace As IWorkspace, ByVal table As Object)
    End Interface

    Public Class DxExtendAttrTbManager
        Implements IDxExtendAttrTbManager

        Public Sub InitFromWorkspace(ByVal workspace As IWorkspace, ByVal table As Object) Implements IDxExtendAttrTbManager.InitFromWorkspace
            Throw New NotSupportedException("DWG extended attributes: not stood in yet")
        End Sub
    End Class

    Public Class DxExtendAttrTbManagerClass
        Inherits DxExtendAttrTbManager
    End Class

End Namespace
