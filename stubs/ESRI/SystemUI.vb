' Stand-in for ESRI.ArcGIS.SystemUI (ArcObjects): the command and tool interfaces the host calls.
Namespace ESRI.ArcGIS.SystemUI

    Public Interface ICommand
        Sub OnCreate(ByVal hook As Object)
        Sub OnClick()
        ReadOnly Property Enabled As Boolean
        ReadOnly Property Name As String
        ReadOnly Property Caption As String
    End Interface

    Public Interface ITool
        Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Sub OnDblClick()
        Function Deactivate() As Boolean
    End Interface

End Namespace
