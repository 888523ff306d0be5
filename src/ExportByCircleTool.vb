' A map tool that lets the user drag a rubber-band circle on the active view and turns it into a
' closed circular polygon in the focus map's spatial reference. The polygon is passed to
' AddCreateElement with the stored fill symbol, then handed in a one-item Collection to
' frmDrawObjectClip, which opens as a modal dialog if its InitForm accepts it. OnCreate must
' attach a hook before any mouse event, because OnMouseDown reads the active view and focus map
' from the hook helper. The tool disables itself when the hook gives no active view. Any error in
' the drag-to-dialog sequence becomes a message box and is not propagated.
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Controls
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
''' <summary>
''' COM-visible map tool. The user drags a circle on the map, and the circle itself is passed to
''' frmDrawObjectClip as the clip shape. ComClass takes its GUIDs from ClassId below.
''' </summary>
<ProgId("DataPickup.ExportByCircleTool"), _
  ComClass(ExportByCircleTool.ClassId, ExportByCircleTool.InterfaceId, ExportByCircleTool.EventsId)> _
Public NotInheritable Class ExportByCircleTool
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseTool

#Region "Class ID"
    Public Const ClassId As String = "43611586-6dd3-43b1-b352-83a4f908f0f7"
    Public Const InterfaceId As String = "8d640870-daae-4cf6-baa8-a101643d897d"
    Public Const EventsId As String = "ded2b93f-ddad-4e2a-b7da-6ddc65f1fbfd"
#End Region

#Region "COM Registration Function(s)"
    ''' <summary>
    ''' Runs at COM registration and lists the tool in the ArcGIS command categories through the
    ''' helper below.
    ''' </summary>
    <ComRegisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)

        'Add any COM registration code after the ArcGISCategoryRegistration() call

    End Sub

    <ComUnregisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)

        'Add any COM unregistration code after the ArcGISCategoryUnregistration() call

    End Sub

#Region "ArcGIS Component Category Registrar generated code"
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The doubled braces emit literal braces, so GUID g gives HKEY_CLASSES_ROOT\CLSID\{g}.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ESRI.ArcGIS.ADF.CATIDs.ControlsCommands.Register(regKey)
        ' Registers in both ControlsCommands and MxCommands, so the tool is offered to
        ' control-based hosts and to ArcMap.
        ESRI.ArcGIS.ADF.CATIDs.MxCommands.Register(regKey)
    End Sub
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ' Removes both category entries that registration added.
        ESRI.ArcGIS.ADF.CATIDs.ControlsCommands.Unregister(regKey)
        ESRI.ArcGIS.ADF.CATIDs.MxCommands.Unregister(regKey)
    End Sub

#End Region
#End Region

    ''' <summary>
    ''' Becomes Nothing when OnCreate fails to reach an active view; the tool is then disabled, so
    ''' OnMouseDown is not expected to run.
    ''' </summary>
    Private m_hookHelper As IHookHelper
    ''' <summary>
    ''' The symbol that OnMouseDown passes to AddCreateElement with the circle; it is Nothing after
    ''' the parameterless constructor.
    ''' </summary>
    Private m_pFillSymbol As ISimpleFillSymbol
    ''' <summary>
    ''' The map handed to frmDrawObjectClip. The polygon's spatial reference comes from the hook's
    ''' FocusMap instead, which can be a different map.
    ''' </summary>
    Private m_pMap As IMap

    ''' <summary>
    ''' The parameterless constructor used for COM creation; it leaves the symbol and target map as
    ''' Nothing.
    ''' </summary>
    Public Sub New()
        MyBase.m_category = "" 'localizable text
        MyBase.m_caption = "" 'localizable text 
        MyBase.m_message = "This should work in ArcMap/MapControl/PageLayoutControl" 'localizable text
        MyBase.m_toolTip = "" 'localizable text
        MyBase.m_name = "按根据选择圆图形(缓冲)提取数据" 'unique id, non-localizable (e.g. "MyCategory_ArcMapCommand")

        Try
            Dim bitmapResourceName As String = Me.GetType().Name + ".bmp"
            MyBase.m_bitmap = New Bitmap(Me.GetType(), bitmapResourceName)
            ' Loads the cursor "ExportByCircleTool.cur" in the same Try as the bitmap, so a
            ' missing bitmap also skips the cursor.
            MyBase.m_cursor = New System.Windows.Forms.Cursor(Me.GetType(), Me.GetType().Name + ".cur")
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.Message, "Invalid Bitmap")
        End Try
    End Sub
    ''' <summary>
    ''' Used by code that creates the tool directly with the fill symbol and target map.
    ''' </summary>
    Public Sub New(ByVal pFillSymbol As ISimpleFillSymbol, ByVal pmap As IMap)
        MyBase.m_category = "" 'localizable text
        MyBase.m_caption = "" 'localizable text 
        MyBase.m_message = "This should work in ArcMap/MapControl/PageLayoutControl" 'localizable text
        MyBase.m_toolTip = "" 'localizable text
        MyBase.m_name = "按根据选择圆图形(缓冲)提取数据" 'unique id, non-localizable (e.g. "MyCategory_ArcMapCommand")

        Try
            Dim bitmapResourceName As String = Me.GetType().Name + ".bmp"
            MyBase.m_bitmap = New Bitmap(Me.GetType(), bitmapResourceName)
            MyBase.m_cursor = New System.Windows.Forms.Cursor(Me.GetType(), Me.GetType().Name + ".cur")
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.Message, "Invalid Bitmap")
        End Try

        m_pFillSymbol = pFillSymbol
        m_pMap = pmap
    End Sub

    ''' <summary>
    ''' The tool stays enabled only if the hook can be assigned and yields an active view; a failure
    ''' discards the helper and disables the tool. A null hook leaves the enabled state as it was.
    ''' </summary>
    Public Overrides Sub OnCreate(ByVal hook As Object)
        If m_hookHelper Is Nothing Then
            m_hookHelper = New HookHelperClass
        End If
        If Not hook Is Nothing Then
            Try
                m_hookHelper.Hook = hook
                ' A hook without an active view cannot supply the screen display that OnMouseDown
                ' tracks on.
                If m_hookHelper.ActiveView Is Nothing Then
                    m_hookHelper = Nothing
                End If
            Catch
                m_hookHelper = Nothing
            End Try
            If m_hookHelper Is Nothing Then
                MyBase.m_enabled = False
            Else
                MyBase.m_enabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clicking does nothing; all of the work starts on mouse down.
    ''' </summary>
    Public Overrides Sub OnClick()

    End Sub

    ''' <summary>
    ''' The button, shift and coordinates are not read, because TrackNew captures the whole drag
    ''' itself.
    ''' </summary>
    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Try
            Dim pRubberBand As IRubberBand = New RubberCircle
            Dim pActiveView As IActiveView = m_hookHelper.ActiveView
            ' TrackNew runs its own drag loop until the mouse is released and returns the circular
            ' arc; Nothing as the symbol leaves the rubber-band default.
            Dim pPath As ICircularArc = CType(pRubberBand.TrackNew(pActiveView.ScreenDisplay, Nothing), ICircularArc)

            pPath.SpatialReference = m_hookHelper.FocusMap.SpatialReference
            ' A click without a drag gives radius 0. That case, like an empty arc, returns before
            ' any graphic or dialog.
            If pPath.Radius = 0 Then Exit Sub
            If pPath.IsEmpty Then Exit Sub

            Dim pSegmentCollection As ISegmentCollection = New Polygon
            pSegmentCollection.AddSegment(pPath)
            ' SetCircle sets the collection to a full circle with the tracked centre and radius,
            ' so the polygon is a closed circular ring.
            pSegmentCollection.SetCircle(pPath.CenterPoint, pPath.Radius)
            Dim pCircleBuff As IPolygon = pSegmentCollection
            ' Gives the polygon the focus map's coordinate system, so the graphic and the clip
            ' shape share it.
            pCircleBuff.SpatialReference = m_hookHelper.FocusMap.SpatialReference
            AddCreateElement(pCircleBuff, pActiveView, m_pFillSymbol)
            ' A VB Collection, which is 1-based; it holds the one polygon for InitForm.
            Dim pCol As New Collection
            pCol.Add(pCircleBuff)
            ' Using disposes the form when the block exits, even if ShowDialog throws.
            Using filfrmDoEtlCtrl As New frmDrawObjectClip

                ' The dialog opens only when InitForm returns True. This tool passes False as the
                ' last argument, while the line and point tools pass True.
                If filfrmDoEtlCtrl.InitForm(m_pMap, pCol, Nothing, False) Then
                    filfrmDoEtlCtrl.ShowDialog()
                End If
            End Using

        Catch ex As Exception
            ' The exception message is shown to the user, and the tool stays active for another
            ' try.
            MsgBox("运行按根据选择圆图形(缓冲)提取数据时出错。错误原因：" & ex.Message, MsgBoxStyle.Information, "提示")
        End Try
    End Sub

    ''' <summary>
    ''' Left empty because TrackNew handles pointer movement during the drag.
    ''' </summary>
    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

    End Sub

    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

    End Sub

End Class
