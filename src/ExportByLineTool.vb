' A map tool that lets the user sketch a rubber-band polyline on the active view and sends it to
' frmDrawObjectClip as the shape to extract data by. The polyline takes the focus map's spatial
' reference and is passed to AddCreateElement with the stored fill symbol. It is then put in a
' one-item Collection for InitForm, and the dialog opens modally only if InitForm succeeds.
' OnCreate must attach a hook that yields an active view, otherwise the tool is disabled, since
' OnMouseDown draws on that view. Errors anywhere in that sequence are reported in a message box.
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Controls
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

<ProgId("DataPickup.ExportByLineTool"), _
  ComClass(ExportByLineTool.ClassId, ExportByLineTool.InterfaceId, ExportByLineTool.EventsId)> _
Public NotInheritable Class ExportByLineTool
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseTool

#Region "Class ID"
    ''' <summary>
    ''' COM identity of this tool, distinct from the circle and point tools. ComClass above takes
    ''' these GUIDs.
    ''' </summary>
    Public Const ClassId As String = "293c74ed-68f0-4f48-b402-d024cc54fbd8"
    Public Const InterfaceId As String = "25f744b9-d700-43d2-ab33-5b37f4136b85"
    Public Const EventsId As String = "e3f45ddb-1b93-420e-91b4-05856283306f"
#End Region

#Region "COM Registration Function(s)"
    ''' <summary>
    ''' Runs at COM registration and adds the tool to the ArcGIS command categories.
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
        ' The doubled braces become literal braces, so GUID g gives HKEY_CLASSES_ROOT\CLSID\{g}.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ESRI.ArcGIS.ADF.CATIDs.ControlsCommands.Register(regKey)
        ' The tool is registered in both ControlsCommands and MxCommands, so control-based hosts
        ' and ArcMap can both list it.
        ESRI.ArcGIS.ADF.CATIDs.MxCommands.Register(regKey)
    End Sub
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ' Unregisters both categories with the same key that registration used.
        ESRI.ArcGIS.ADF.CATIDs.ControlsCommands.Unregister(regKey)
        ESRI.ArcGIS.ADF.CATIDs.MxCommands.Unregister(regKey)
    End Sub

#End Region
#End Region

    ''' <summary>
    ''' Set to Nothing when OnCreate cannot reach an active view, which also disables the tool.
    ''' </summary>
    Private m_hookHelper As IHookHelper
    ''' <summary>
    ''' The symbol passed with the sketched line to AddCreateElement; it is Nothing unless the
    ''' two-argument constructor supplied it.
    ''' </summary>
    Private m_pFillSymbol As ISimpleFillSymbol
    ''' <summary>
    ''' The map given to frmDrawObjectClip. The line's spatial reference comes from the hook's
    ''' FocusMap instead.
    ''' </summary>
    Private m_pMap As IMap
    ''' <summary>
    ''' The parameterless constructor used by COM; the symbol and map remain Nothing.
    ''' </summary>
    Public Sub New()
        MyBase.m_category = "" 'localizable text
        MyBase.m_caption = "" 'localizable text 
        MyBase.m_message = "This should work in ArcMap/MapControl/PageLayoutControl" 'localizable text
        MyBase.m_toolTip = "" 'localizable text
        MyBase.m_name = "按根据选择线图形缓冲提取数据" 'unique id, non-localizable (e.g. "MyCategory_ArcMapCommand")

        Try
            Dim bitmapResourceName As String = Me.GetType().Name + ".bmp"
            MyBase.m_bitmap = New Bitmap(Me.GetType(), bitmapResourceName)
            ' Loads "ExportByLineTool.cur" in the same Try as the bitmap, so a bitmap failure also
            ' leaves the default cursor.
            MyBase.m_cursor = New System.Windows.Forms.Cursor(Me.GetType(), Me.GetType().Name + ".cur")
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.Message, "Invalid Bitmap")
        End Try
    End Sub
    ''' <summary>
    ''' Used when code creates the tool with the fill symbol and target map it needs.
    ''' </summary>
    Public Sub New(ByVal pFillSymbol As ISimpleFillSymbol, ByVal pmap As IMap)
        MyBase.m_category = "" 'localizable text
        MyBase.m_caption = "" 'localizable text 
        MyBase.m_message = "This should work in ArcMap/MapControl/PageLayoutControl" 'localizable text
        MyBase.m_toolTip = "" 'localizable text
        MyBase.m_name = "按根据选择线图形缓冲提取数据" 'unique id, non-localizable (e.g. "MyCategory_ArcMapCommand")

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
    ''' Enables the tool only when the hook can be assigned and exposes an active view. A failure
    ''' drops the helper and disables the tool, while a null hook leaves the enabled state
    ''' unchanged.
    ''' </summary>
    Public Overrides Sub OnCreate(ByVal hook As Object)
        If m_hookHelper Is Nothing Then
            m_hookHelper = New HookHelperClass
        End If
        If Not hook Is Nothing Then
            Try
                m_hookHelper.Hook = hook
                ' Without an active view there is no screen display to track the line on.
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
    ''' Empty, because the tool acts on mouse down.
    ''' </summary>
    Public Overrides Sub OnClick()

    End Sub

    ''' <summary>
    ''' The mouse arguments are not read, because TrackNew runs the sketch itself.
    ''' </summary>
    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Try
            Dim pRubberBand As IRubberBand = New RubberLine
            Dim pActiveView As IActiveView = m_hookHelper.ActiveView
            ' RubberLine.TrackNew collects vertices until the sketch ends and returns a polyline.
            ' Nothing as the symbol keeps the default feedback.
            Dim pPath As IPolyline = CType(pRubberBand.TrackNew(pActiveView.ScreenDisplay, Nothing), IPolyline)
            ' Unlike the circle tool, no length or emptiness check comes before the line is used.
            pPath.SpatialReference = m_hookHelper.FocusMap.SpatialReference
            AddCreateElement(pPath, pActiveView, m_pFillSymbol)
            ' A 1-based VB Collection holding just the sketched line.
            Dim pCol As New Collection
            pCol.Add(pPath)
            ' Using disposes the form when the block exits, whatever the outcome.
            Using filfrmDoEtlCtrl As New frmDrawObjectClip
                ' The dialog appears only if InitForm returns True. The last argument is True
                ' here, the same as in the point tool.
                If filfrmDoEtlCtrl.InitForm(m_pMap, pCol, Nothing, True) Then
                    filfrmDoEtlCtrl.ShowDialog()
                End If
            End Using

        Catch ex As Exception
            ' Shows the exception message and keeps the tool active.
            MsgBox("运行按根据选择线图形缓冲提取数据时出错。错误原因：" & ex.Message, MsgBoxStyle.Information, "提示")
        End Try
    End Sub

    ''' <summary>
    ''' Left empty because the rubber band handles movement and release.
    ''' </summary>
    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

    End Sub

    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

    End Sub

End Class
