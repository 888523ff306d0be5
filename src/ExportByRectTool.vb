' A map tool that lets the user drag a rectangle on the active view, draws that rectangle with the
' fill symbol given at construction, and opens the clip form with it so data inside the area can
' be extracted. OnCreate attaches a hook helper and enables the tool only when the host offers an
' active view. OnMouseDown uses that helper for the screen display and spatial reference, and uses
' the map stored by the two-argument constructor as the form's target. GetPolygon turns the
' dragged envelope into the closed polygon handed to the form, while the envelope itself is what
' gets drawn. The registration routines add the class to the command categories of both the
' controls and the desktop application.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Controls
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Display

<ComClass(ExportByRectTool.ClassId, ExportByRectTool.InterfaceId, ExportByRectTool.EventsId), ProgId("DataPickup.ExportByRectTool")> _
Public NotInheritable Class ExportByRectTool
    Inherits BaseTool

#Region "COM GUIDs"
    ''' <summary>
    ''' The three GUIDs fix the COM identity of the class, its interface and its events; changing
    ''' them breaks the match with existing registrations.
    ''' </summary>
    Public Const ClassId As String = "4b1ba9ab-7e8c-48f3-8683-56d03d47cda8"
    Public Const InterfaceId As String = "7dd27099-4be1-4161-8e94-de5661a0f760"
    Public Const EventsId As String = "0b4413da-ab17-493e-8586-1e34e0e6e111"
#End Region

#Region "COM Registration Function(s)"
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
        ' The doubled braces produce literal braces, so the key reads
        ' HKEY_CLASSES_ROOT\CLSID\{GUID} for this class.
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
    ''' Assigned in OnCreate and cleared when the hook fails or has no active view, which keeps the
    ''' tool disabled.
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
        ' m_name is the command's unique identifier for the framework.
        MyBase.m_name = "根据选择矩形图形(缓冲)提取数据" 'unique id, non-localizable (e.g. "MyCategory_ArcMapCommand")

        Try
            ' Loads ExportByRectTool.bmp and ExportByRectTool.cur from embedded resources; if
            ' either fails, the error is traced and the tool has no image or cursor.
            Dim bitmapResourceName As String = Me.GetType().Name + ".bmp"
            MyBase.m_bitmap = New Bitmap(Me.GetType(), bitmapResourceName)
            MyBase.m_cursor = New System.Windows.Forms.Cursor(Me.GetType(), Me.GetType().Name + ".cur")
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.Message, "Invalid Bitmap")
        End Try

    End Sub
    ''' <summary>
    ''' Only this constructor supplies the fill symbol and target map used in OnMouseDown; the
    ''' parameterless one leaves them Nothing.
    ''' </summary>
    Public Sub New(ByVal pFillSymbol As ISimpleFillSymbol, ByVal pmap As IMap)
        MyBase.New()

        MyBase.m_category = "" 'localizable text 
        MyBase.m_caption = "" 'localizable text 
        MyBase.m_message = "This should work in ArcMap/MapControl/PageLayoutControl" 'localizable text 
        MyBase.m_toolTip = "" 'localizable text 
        MyBase.m_name = "根据选择矩形图形(缓冲)提取数据" 'unique id, non-localizable (e.g. "MyCategory_ArcMapCommand")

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
        ' The helper is created once. A hook that throws or lacks an active view sets it back to
        ' Nothing, and the tool is then disabled.
        If Me.m_hookHelper Is Nothing Then Me.m_hookHelper = New HookHelperClass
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
            Dim pEnvelope As IEnvelope
            Dim pRubberBand As IRubberBand
            Dim pAv As IActiveView

            pRubberBand = New RubberEnvelope

            pAv = m_hookHelper.ActiveView

            ' TrackNew blocks while the user drags and returns the rectangle. A Nothing or empty
            ' envelope skips everything below, so nothing is drawn and no form opens.
            pEnvelope = pRubberBand.TrackNew(pAv.ScreenDisplay, Nothing)

            If Not pEnvelope Is Nothing AndAlso Not pEnvelope.IsEmpty Then
                ' Both the envelope and the derived polygon get the focus map's spatial reference:
                ' the first for the drawn element, the second for the clip geometry.
                pEnvelope.SpatialReference = m_hookHelper.FocusMap.SpatialReference
                Dim pPolygon As IPolygon = GetPolygon(pEnvelope)
                pPolygon.SpatialReference = m_hookHelper.FocusMap.SpatialReference
                ' The envelope, not the polygon, is drawn with the supplied symbol.
                AddCreateElement(pEnvelope, pAv, m_pFillSymbol)

                Dim pCol As New Collection
                pCol.Add(pPolygon)

                ' The form is shown only if InitForm returns True, and it is disposed once the
                ' dialog closes.
                Dim newFrmClipByGeometry As New frmDrawObjectClip
                If newFrmClipByGeometry.InitForm(m_pMap, pCol, Nothing, False) Then
                    newFrmClipByGeometry.ShowDialog()
                End If
                newFrmClipByGeometry.Dispose()
            End If
        Catch ex As Exception
            ' Errors from tracking, drawing or the form are shown in a message box instead of
            ' reaching the host.
            MsgBox("运行根据选择矩形图形(缓冲)提取数据时出错。" + "错误原因：" + ex.Message, MsgBoxStyle.Information, "提示")
        End Try

    End Sub
    ''' <summary>
    ''' Builds the ring lower-left, upper-left, upper-right, lower-right and back to lower-left, a
    ''' clockwise outer ring closed by repeating the first point. For example, an envelope from
    ''' (0,0) to (10,5) gives (0,0),(0,5),(10,5),(10,0),(0,0).
    ''' </summary>
    Private Function GetPolygon(ByVal pEn As IEnvelope) As IPolygon
        ' The polygon is created through IPointCollection so vertices can be appended, and the
        ' same object is returned as IPolygon.
        Dim pPolygon As IPointCollection = New Polygon
        pPolygon.AddPoint(pEn.LowerLeft)
        pPolygon.AddPoint(pEn.UpperLeft)
        pPolygon.AddPoint(pEn.UpperRight)
        pPolygon.AddPoint(pEn.LowerRight)
        pPolygon.AddPoint(pEn.LowerLeft)
        Return pPolygon
    End Function
    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
    End Sub
    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
    End Sub

End Class
