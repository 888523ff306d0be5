' A map tool that lets the user pick a point on the active view and passes it to frmDrawObjectClip
' as the shape to extract data around. The point takes the focus map's spatial reference and is
' passed to AddCreateElement with the stored symbol. It is then put in a one-item Collection for
' InitForm, which decides whether the modal dialog is shown. OnCreate must attach a hook that
' yields an active view, or the tool is disabled. Any error from picking to closing the dialog is
' reported in a message box.
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Controls
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

<ProgId("DataPickup.ExportByPointTool"), _
  ComClass(ExportByPointTool.ClassId, ExportByPointTool.InterfaceId, ExportByPointTool.EventsId)> _
Public NotInheritable Class ExportByPointTool
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseTool

#Region "Class ID"
    ''' <summary>
    ''' COM identity of this tool. ComClass above takes these, and they must
    ''' differ from the other tools' GUIDs.
    ''' </summary>
    Public Const ClassId As String = "118c9102-5091-48b5-b5d1-b3e3fd27e786"
    Public Const InterfaceId As String = "561846c4-c808-4e5f-88ef-435c7f512d21"
    Public Const EventsId As String = "07f7b564-f694-4533-a49c-f2a01a6a50c5"
#End Region

#Region "COM Registration Function(s)"
    ''' <summary>
    ''' Runs at COM registration and lists the tool in the ArcGIS command categories.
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
        ' The doubled braces give literal braces, so GUID g becomes HKEY_CLASSES_ROOT\CLSID\{g}.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ESRI.ArcGIS.ADF.CATIDs.ControlsCommands.Register(regKey)
        ' The tool is registered in ControlsCommands and MxCommands, so both control-based hosts
        ' and ArcMap see it.
        ESRI.ArcGIS.ADF.CATIDs.MxCommands.Register(regKey)
    End Sub
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ' Unregistration clears both categories using the key built the same way.
        ESRI.ArcGIS.ADF.CATIDs.ControlsCommands.Unregister(regKey)
        ESRI.ArcGIS.ADF.CATIDs.MxCommands.Unregister(regKey)
    End Sub

#End Region
#End Region

    ''' <summary>
    ''' Reset to Nothing when OnCreate finds no active view, which also disables the tool.
    ''' </summary>
    Private m_hookHelper As IHookHelper
    ''' <summary>
    ''' The symbol given to AddCreateElement with the picked point; it is set only by the
    ''' two-argument constructor.
    ''' </summary>
    Private m_pFillSymbol As ISimpleFillSymbol
    ''' <summary>
    ''' The map for frmDrawObjectClip. The point's spatial reference is taken from the hook's
    ''' FocusMap instead.
    ''' </summary>
    Private m_pMap As IMap
    ''' <summary>
    ''' The COM-creatable constructor; the symbol and map stay Nothing.
    ''' </summary>
    Public Sub New()
        MyBase.m_category = "" 'localizable text
        MyBase.m_caption = "" 'localizable text 
        MyBase.m_message = "This should work in ArcMap/MapControl/PageLayoutControl" 'localizable text
        MyBase.m_toolTip = "" 'localizable text
        MyBase.m_name = "按根据选择点图形缓冲提取数据" 'unique id, non-localizable (e.g. "MyCategory_ArcMapCommand")

        Try
            Dim bitmapResourceName As String = Me.GetType().Name + ".bmp"
            MyBase.m_bitmap = New Bitmap(Me.GetType(), bitmapResourceName)
            ' Loads "ExportByPointTool.cur" after the bitmap in one Try, so a bitmap failure also
            ' skips the cursor.
            MyBase.m_cursor = New System.Windows.Forms.Cursor(Me.GetType(), Me.GetType().Name + ".cur")
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.Message, "Invalid Bitmap")
        End Try
    End Sub
    ''' <summary>
    ''' Used when code supplies the fill symbol and target map directly.
    ''' </summary>
    Public Sub New(ByVal pFillSymbol As ISimpleFillSymbol, ByVal pmap As IMap)
        MyBase.m_category = "" 'localizable text
        MyBase.m_caption = "" 'localizable text 
        MyBase.m_message = "This should work in ArcMap/MapControl/PageLayoutControl" 'localizable text
        MyBase.m_toolTip = "" 'localizable text
        MyBase.m_name = "按根据选择点图形缓冲提取数据" 'unique id, non-localizable (e.g. "MyCategory_ArcMapCommand")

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
    ''' Leaves the tool enabled only when assigning the hook succeeds and an active view exists. A
    ''' failure clears the helper and disables the tool, while a null hook changes nothing.
    ''' </summary>
    Public Overrides Sub OnCreate(ByVal hook As Object)
        If m_hookHelper Is Nothing Then
            m_hookHelper = New HookHelperClass
        End If
        If Not hook Is Nothing Then
            Try
                m_hookHelper.Hook = hook
                ' The active view's screen display is needed to track the point.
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
    ''' No action on click; the point is captured on mouse down.
    ''' </summary>
    Public Overrides Sub OnClick()

    End Sub

    ''' <summary>
    ''' X and Y are not used directly, because RubberPoint.TrackNew reads the pointer location
    ''' itself.
    ''' </summary>
    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Try
            Dim pActiveView As IActiveView = m_hookHelper.ActiveView
            Dim pRubberBand As IRubberBand = New RubberPoint
            ' TrackNew returns the picked location as an IPoint; Nothing as the symbol keeps the
            ' default feedback.
            Dim pPoint As IPoint = CType(pRubberBand.TrackNew(pActiveView.ScreenDisplay, Nothing), IPoint)
            pPoint.SpatialReference = m_hookHelper.FocusMap.SpatialReference
            AddCreateElement(pPoint, pActiveView, m_pFillSymbol)
            ' A 1-based VB Collection holding only the picked point.
            Dim pCol As New Collection
            pCol.Add(pPoint)
            Dim filfrmDoEtlCtrl As New frmDrawObjectClip
            ' InitForm gets True as its last argument, as the line tool does. The dialog opens
            ' only when InitForm returns True.
            If filfrmDoEtlCtrl.InitForm(m_pMap, pCol, Nothing, True) Then
                filfrmDoEtlCtrl.ShowDialog()
            End If
            ' Disposes the form explicitly once the dialog closes, because a form shown with
            ' ShowDialog is not disposed on close.
            filfrmDoEtlCtrl.Dispose()

        Catch ex As Exception
            ' Reports the exception text, and the tool remains selected for another attempt.
            MsgBox("运行按根据选择点图形缓冲提取数据时出错。错误原因：" & ex.Message, MsgBoxStyle.Information, "提示")
        End Try
    End Sub

    ''' <summary>
    ''' Empty, because point tracking needs no move or release handling.
    ''' </summary>
    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

    End Sub

    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

    End Sub

End Class
