' A map tool that lets the user sketch a polygon on the active view, draws it with the fill symbol
' given at construction, and passes it to the clip form so data inside that shape can be
' extracted. OnCreate binds the tool to its host through a hook helper and enables it only when
' the host exposes an active view. OnMouseDown then uses that helper for the screen display and
' the focus map's spatial reference. The fill symbol and target map come from the two-argument
' constructor and are used only when the mouse goes down. The registration routines add the class
' to the command categories of both the controls and the desktop application when the assembly is
' registered for COM.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Controls
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Display

<ComClass(ExportByPolygonTool.ClassId, ExportByPolygonTool.InterfaceId, ExportByPolygonTool.EventsId), ProgId("DataPickup.ExportByPolygonTool")> _
Public NotInheritable Class ExportByPolygonTool
    Inherits BaseTool

#Region "COM GUIDs"
    ''' <summary>
    ''' The three GUIDs identify the class, its COM interface and its event interface; changing any
    ''' of them makes the host see a different component, and existing registrations no longer match
    ''' it.
    ''' </summary>
    Public Const ClassId As String = "2bb8fa24-bb95-4435-8ebc-84500ed1bb8c"
    Public Const InterfaceId As String = "09b650b5-a3c7-47de-b121-2b5639bbd338"
    Public Const EventsId As String = "b1b153e6-de80-41aa-abf7-81648c00fc69"
#End Region

#Region "COM Registration Function(s)"
    ''' <summary>
    ''' Runs when the assembly is registered for COM and is itself hidden from COM clients.
    ''' </summary>
    <ComRegisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)

    End Sub

    <ComUnregisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)

    End Sub

#Region "ArcGIS Component Category Registrar generated code"
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The doubled braces are escapes for literal braces, so the key ends in the GUID wrapped
        ' in braces, e.g. HKEY_CLASSES_ROOT\CLSID\{2bb8fa24-bb95-4435-8ebc-84500ed1bb8c}.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ControlsCommands.Register(regKey)
        MxCommands.Register(regKey)

    End Sub
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ControlsCommands.Unregister(regKey)
        MxCommands.Unregister(regKey)


    End Sub

#End Region
#End Region

    ''' <summary>
    ''' Set in OnCreate and reset to Nothing when the hook fails or has no active view, which leaves
    ''' the tool disabled.
    ''' </summary>
    Private m_hookHelper As IHookHelper
    Private m_pFillSymbol As ISimpleFillSymbol
    Private m_pMap As IMap
    Public Sub New()
        MyBase.New()

        MyBase.m_category = "" 'localizable text 
        MyBase.m_caption = "" 'localizable text 
        MyBase.m_message = "This should work in ArcMap/MapControl/PageLayoutControl" 'localizable text 
        MyBase.m_toolTip = "" 'localizable text 
        ' m_name is the identifier the framework keys the command by, so it has to stay unique
        ' among commands.
        MyBase.m_name = "按选择多边形范围(缓冲)提取数据" 'unique id, non-localizable (e.g. "MyCategory_ArcMapCommand")

        Try
            ' The image and cursor are embedded resources named after the class,
            ' ExportByPolygonTool.bmp and ExportByPolygonTool.cur. If either is missing, the error
            ' is only traced and the tool runs without it.
            Dim bitmapResourceName As String = Me.GetType().Name + ".bmp"
            MyBase.m_bitmap = New Bitmap(Me.GetType(), bitmapResourceName)
            MyBase.m_cursor = New System.Windows.Forms.Cursor(Me.GetType(), Me.GetType().Name + ".cur")
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.Message, "Invalid Bitmap")
        End Try
    End Sub
    ''' <summary>
    ''' Only this constructor fills the symbol and the map that OnMouseDown passes on; the
    ''' parameterless one leaves both as Nothing.
    ''' </summary>
    Public Sub New(ByVal pFillSymbol As ISimpleFillSymbol, ByVal pmap As IMap)
        MyBase.New()

        MyBase.m_category = "" 'localizable text 
        MyBase.m_caption = "" 'localizable text 
        MyBase.m_message = "This should work in ArcMap/MapControl/PageLayoutControl" 'localizable text 
        MyBase.m_toolTip = "" 'localizable text 
        MyBase.m_name = "按选择多边形范围(缓冲)提取数据" 'unique id, non-localizable (e.g. "MyCategory_ArcMapCommand")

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
    Public Overrides Sub OnCreate(ByVal hook As Object)
        ' The helper is created once and reused; a hook that throws or lacks an active view clears
        ' it again and disables the tool.
        If Me.m_hookHelper Is Nothing Then Me.m_hookHelper = New HookHelperClass
        ' A Nothing hook leaves the enabled state as the base class set it.
        If Not hook Is Nothing Then

            Try
                m_hookHelper.Hook = hook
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
    Public Overrides Sub OnClick()
    End Sub
    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Try


            Dim pPoly As IPolygon
            Dim pRubberBand As IRubberBand
            Dim pAv As IActiveView

            pRubberBand = New RubberPolygon

            pAv = m_hookHelper.ActiveView

            ' TrackNew blocks while the user places vertices and returns the finished polygon; a
            ' Nothing result ends the handler without drawing anything.
            pPoly = pRubberBand.TrackNew(pAv.ScreenDisplay, Nothing)
            If pPoly Is Nothing Then Exit Sub
            ' The sketch takes the focus map's spatial reference, so the drawn element and the
            ' clip geometry share the map's coordinate system.
            pPoly.SpatialReference = m_hookHelper.FocusMap.SpatialReference
            ' Draws the sketch on the view with the supplied fill symbol before the dialog opens,
            ' so the chosen area stays visible while the user works in the form.
            AddCreateElement(pPoly, pAv, m_pFillSymbol)
            ' An empty sketch is still drawn but is not sent to the form.
            If Not pPoly Is Nothing AndAlso Not pPoly.IsEmpty Then
                pPoly.SpatialReference = m_hookHelper.FocusMap.SpatialReference
                ' The form takes a Collection of geometries. Here it holds a single polygon, and
                ' Nothing is passed in place of feature IDs.
                Dim pCol As New Collection
                pCol.Add(pPoly)

                Using newFrmClipByGeometry As New frmDrawObjectClip
                    ' The dialog opens only when InitForm returns True; the Using block disposes
                    ' the form either way.
                    If newFrmClipByGeometry.InitForm(m_pMap, pCol, Nothing, False) Then
                        newFrmClipByGeometry.ShowDialog()
                    End If
                End Using
            End If
        Catch ex As Exception
            ' Any failure in the handler is shown in a message box rather than passed up to the
            ' host.
            MsgBox("运行按选择多边形范围(缓冲)提取数据时出错。" + "错误原因：" + ex.Message, MsgBoxStyle.Information, "提示")
        End Try

    End Sub
    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
    End Sub
    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
    End Sub

End Class
