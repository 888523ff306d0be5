' Registered through COM in both the controls-commands and ArcMap-commands categories; its click
' opens frmOutputRasterByMapNo modally with the map and spatial reference held since construction.
' Which of the three constructors is used decides those values: no arguments gives Nothing for
' both, and one argument gives only the spatial reference. OnCreate validates the hook to enable
' or disable the command, whereas OnClick relies solely on the constructor fields.
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Controls
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry
Imports System.Windows.Forms

<ComClass(clsOutputRasterByMapNo.ClassId, clsOutputRasterByMapNo.InterfaceId, clsOutputRasterByMapNo.EventsId), _
 ProgId("DataPickup.clsOutputRasterByMapNo")> _
Public NotInheritable Class clsOutputRasterByMapNo
	Inherits BaseCommand

#Region "COM GUIDs"
	Public Const ClassId As String = "37ab0906-fbe4-4c7d-8657-89a793df7e4d"
	Public Const InterfaceId As String = "e4611780-75c1-4810-aedb-22033e868a54"
	Public Const EventsId As String = "3700251d-99b4-4134-9684-62dc547b2dc6"
#End Region

#Region "COM Registration Function(s)"
	''' <summary>
	''' Invoked when the assembly is registered for COM; UnregisterFunction below is its counterpart
	''' on unregistration.
	''' </summary>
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
		Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
		ControlsCommands.Register(regKey)
		' Unlike the other commands here, this one also registers under MxCommands, so ArcMap
		' lists it as well as the controls.
		MxCommands.Register(regKey)
	End Sub

	Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
		Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
		' The colon puts two statements on one line; both categories are removed in the same order
		' they were added.
		ControlsCommands.Unregister(regKey) : MxCommands.Unregister(regKey)
	End Sub

#End Region

    ''' <summary>
    ''' Assigned in OnCreate and reset to Nothing on a failed or view-less hook; OnClick does not
    ''' read it.
    ''' </summary>
    Private m_hookHelper As IHookHelper
    Private m_pGCS As ISpatialReference
	Private m_pMap As IMap

	Public Sub New()
		MyBase.New()
        m_category = ""  'localizable text 
		m_caption = ""  'localizable text 
		m_message = "This should work in ArcMap/MapControl/PageLayoutControl"  'localizable text
		m_toolTip = ""  'localizable text 
        m_name = "通过图号输出栅格"   'unique id, non-localizable (e.g. "MyCategory_MyCommand") 

		Try
			Dim bitmapResourceName = Me.GetType().Name & ".bmp"

			' Reads clsOutputRasterByMapNo.bmp from the embedded resources; on failure the message
			' is traced and construction continues without an icon.
			m_bitmap = New Bitmap(Me.GetType(), bitmapResourceName)
		Catch ex As Exception
			System.Diagnostics.Trace.WriteLine(ex.Message, "Invalid Bitmap")
		End Try
	End Sub

	'需要设置2个参数，一个主map，一个地理坐标系
	Public Sub New(ByVal pmap As IMap, ByVal pGCS As ISpatialReference)
		MyBase.New()
        m_category = ""  'localizable text 
		m_caption = ""  'localizable text 
		m_message = "This should work in ArcMap/MapControl/PageLayoutControl"  'localizable text
		m_toolTip = ""  'localizable text 
        m_name = "通过图号输出栅格"   'unique id, non-localizable (e.g. "MyCategory_MyCommand") 

		Try
			' These two assignments come before the bitmap load in the same Try, so an icon error
			' cannot leave them unset.
			m_pMap = pmap
            m_pGCS = pGCS

			Dim bitmapResourceName = Me.GetType().Name & ".bmp"

			m_bitmap = New Bitmap(Me.GetType(), bitmapResourceName)
		Catch ex As Exception
			System.Diagnostics.Trace.WriteLine(ex.Message, "Invalid Bitmap")
		End Try

	End Sub

	'只需要设置1个参数，一个地理坐标
	Public Sub New(ByVal pGCS As ISpatialReference)
		MyBase.New()
        m_category = ""  'localizable text 
		m_caption = ""  'localizable text 
		m_message = "This should work in ArcMap/MapControl/PageLayoutControl"  'localizable text
		m_toolTip = ""  'localizable text 
        m_name = "通过图号输出栅格"   'unique id, non-localizable (e.g. "MyCategory_MyCommand") 
        ' Outside the Try, so the spatial reference is always kept; the map field stays Nothing
        ' for this constructor.
        m_pGCS = pGCS
		Try
			Dim bitmapResourceName = Me.GetType().Name & ".bmp"

			m_bitmap = New Bitmap(Me.GetType(), bitmapResourceName)
		Catch ex As Exception
			System.Diagnostics.Trace.WriteLine(ex.Message, "Invalid Bitmap")
		End Try
	End Sub

	Public Overrides Sub OnCreate(ByVal hook As Object)
		If m_hookHelper Is Nothing Then
			m_hookHelper = New HookHelperClass()
		End If
		' If hook is Nothing, binding is skipped and the enabled flag keeps its prior value.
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

    Public Overrides Sub OnClick()
        ' Modal display blocks until the user closes the form; Dispose then releases it, and the
        ' next click creates a new instance.
        Dim pform As New frmOutputRasterByMapNo(m_pMap, m_pGCS)
        pform.ShowDialog()
        pform.Dispose()
        pform = Nothing
	End Sub

End Class
