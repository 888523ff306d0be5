Option Strict Off
Option Explicit On 

Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Controls
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports System.Windows.Forms

''' <summary>
''' The ProgId differs from the class name. Clients that create this tool by ProgId must use that
''' string, and renaming the class does not change it.
''' </summary>
<ComClass(clsOutputRasterByDragRect.ClassId, clsOutputRasterByDragRect.InterfaceId, clsOutputRasterByDragRect.EventsId), _
 ProgId("DataPickup.clsOutRasterByDragRect")> _
Public NotInheritable Class clsOutputRasterByDragRect
	Inherits BaseTool

#Region "COM GUIDs"
	Public Const ClassId As String = "f9290f0f-2789-461d-a21e-f3b266876147"
	Public Const InterfaceId As String = "1680aaa4-31c8-4749-8338-418f908235b3"
	Public Const EventsId As String = "51ffba49-bd22-4500-8376-a30955cf567a"
#End Region

#Region "COM Registration Function(s)"
	<ComRegisterFunction()> _
	<ComVisible(False)> _
	Public Shared Sub RegisterFunction(ByVal registerType As Type)
		' Required for ArcGIS Component Category Registrar support
		ArcGISCategoryRegistration(registerType)
	End Sub

	<ComUnregisterFunction()> _
	<ComVisible(False)> _
	Public Shared Sub UnregisterFunction(ByVal registerType As Type)
		' Required for ArcGIS Component Category Registrar support
		ArcGISCategoryUnregistration(registerType)
	End Sub

	Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
		' Braces are doubled to escape them, giving
		' HKEY_CLASSES_ROOT\CLSID\{f9290f0f-2789-461d-a21e-f3b266876147}.
		Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
		' Registered with both the controls and the ArcMap command categories. Unregistration
		' below removes both.
		ControlsCommands.Register(regKey)
		MxCommands.Register(regKey)

	End Sub

	Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
		Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
		ControlsCommands.Unregister(regKey)
		MxCommands.Unregister(regKey)
	End Sub
#End Region
    Dim m_hookHelper As IHookHelper
    Dim m_pFillSymbol As ISimpleFillSymbol 'define a filled fillsymbol
    Dim m_pMap As IMap


    Public Sub New()
        MyBase.New()
        m_category = ""  'localizable text 
        m_caption = ""  'localizable text 
        m_message = "This should work in ArcMap/MapControl/PageLayoutControl"  'localizable text
        m_toolTip = ""  'localizable text 
        m_name = "通过在屏幕上画矩形输出栅格"  'unique id, non-localizable (e.g. "MyCategory_MyCommand") 

        Try
            ' Bitmap and cursor share one Try. If the bitmap resource is missing, the cursor is
            ' never loaded and the default cursor stays.
            Dim bitmapResourceName As String = Me.GetType().Name & ".bmp"
            m_bitmap = New Bitmap(Me.GetType(), bitmapResourceName)
            ' Embedded resource clsOutputRasterByDragRect.cur, named after the type like the
            ' bitmap.
            Dim cursorResourceName As String = Me.GetType.Name & ".cur"
            Me.m_cursor = New System.Windows.Forms.Cursor(Me.GetType, cursorResourceName)
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.Message, "Invalid Bitmap")
        End Try
    End Sub
    ''' <summary>
    ''' The only constructor that sets m_pMap. The parameterless one leaves it Nothing;
    ''' the export form takes the hook instead.
    ''' </summary>
    Public Sub New(ByVal pFillSymbol As ISimpleFillSymbol, ByVal pmap As IMap)
        MyBase.New()
        m_category = ""  'localizable text 
        m_caption = ""  'localizable text 
        m_message = ""  'localizable text
        m_toolTip = ""  'localizable text 
        m_name = "通过在屏幕上画矩形输出栅格" 'unique id, non-localizable (e.g. "MyCategory_MyCommand") 

        Try
            Dim bitmapResourceName As String = Me.GetType().Name & ".bmp"
            m_bitmap = New Bitmap(Me.GetType(), bitmapResourceName)
            Dim cursorResourceName As String = Me.GetType.Name & ".cur"
            Me.m_cursor = New System.Windows.Forms.Cursor(Me.GetType, cursorResourceName)
            m_pFillSymbol = pFillSymbol
            m_pMap = pmap
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.Message, "Invalid Bitmap")
        End Try
    End Sub
    Public Overrides Sub OnCreate(ByVal hook As Object)
        If m_hookHelper Is Nothing Then
            m_hookHelper = New HookHelperClass()
        End If

        ' If hook is Nothing, the helper stays unhooked, and OnMouseDown's use of ActiveView
        ' depends on an earlier hook.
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
                m_enabled = False
            Else
                m_enabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Left empty because this tool does its work on mouse down, not on selection.
    ''' </summary>
    Public Overrides Sub OnClick()
    End Sub

    'Event handler for MouseDown
    Public Overrides Sub OnMouseDown(ByVal Button As Integer, _
                                    ByVal Shift As Integer, _
                                    ByVal X As Integer, _
                                    ByVal Y As Integer)
        Dim pRubberEnvelope As IRubberBand
        pRubberEnvelope = New RubberEnvelopeClass 'instantiate a rubberenvelope

        Dim pActiveView As IActiveView
        pActiveView = m_hookHelper.ActiveView 'get activeview

        Dim pEnvClip As IEnvelope
        ' TrackNew runs the whole press-drag-release loop itself and returns only after the button
        ' is released.
        pEnvClip = pRubberEnvelope.TrackNew(pActiveView.ScreenDisplay, Nothing)  'track a rubberenvelope

        ' The envelope takes the focus map's spatial reference, and the form below receives
        ' the hook (the map control).
        ' A click without a drag gives an empty envelope, and then no dialog opens.
        If pEnvClip IsNot Nothing AndAlso Not pEnvClip.IsEmpty Then
            pEnvClip.SpatialReference = m_hookHelper.FocusMap.SpatialReference 'set spatial reference
            Dim pform As New frmDataExoprt(m_hookHelper.Hook, pEnvClip)
            pform.ShowDialog()
            pform.Dispose()
            pform = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Empty because TrackNew already handles movement and release during the drag.
    ''' </summary>
    Public Overrides Sub OnMouseMove(ByVal Button As Integer, _
                                    ByVal Shift As Integer, _
                                    ByVal X As Integer, _
                                    ByVal Y As Integer)

    End Sub

    'Event handler for MouseUp
    Public Overrides Sub OnMouseUp(ByVal Button As Integer, _
                                    ByVal Shift As Integer, _
                                    ByVal X As Integer, _
                                    ByVal Y As Integer)

    End Sub
End Class
