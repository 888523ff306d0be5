' Stand-in for ESRI.ArcGIS.SystemUI (ArcObjects): the command and tool interfaces the host calls.
Namespace ESRI.ArcGIS.SystemUI

    Public Interface ICommand
        Sub OnCreate(ByVal hook As Object)
        Sub OnClick()
    End Interface

    Public Interface ITool
        Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
    End Interface

End Namespace
