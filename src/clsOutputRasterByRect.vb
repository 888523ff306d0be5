' Registered through COM as an ArcGIS controls command whose click opens frmOutputRasterByRect
' modally, passing only the map given to the constructor. The parameterless constructor passes
' Nothing. OnCreate binds the hook but never touches the enabled flag.
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Controls
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry
Imports System.Windows.Forms

<ComClass(clsOutputRasterByRect.ClassId, clsOutputRasterByRect.InterfaceId, clsOutputRasterByRect.EventsId), _
 ProgId("DataPickup.clsOutputRasterByRect")> _
Public NotInheritable Class clsOutputRasterByRect
	Inherits BaseCommand

#Region "COM GUIDs"
	Public Const ClassId As String = "09dcdcd4-a6ef-457d-a4ce-757981e83cb9"
	Public Const InterfaceId As String = "7a637cbf-865f-4472-9cac-53d525446c84"
	Public Const EventsId As String = "e3ef3e4b-8298-49a6-93a5-3427aa65e68e"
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
		Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
		' The key is HKEY_CLASSES_ROOT\CLSID\{<type GUID>}, because String.Format turns each
		' doubled brace into one literal brace; only the controls-commands category is used.
		ControlsCommands.Register(regKey)
	End Sub

	Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
		Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
		ControlsCommands.Unregister(regKey)
	End Sub
#End Region

	''' <summary>
	''' Bound to the hook in OnCreate but not read by OnClick.
	''' </summary>
	Private m_hookHelper As IHookHelper
	Private m_pMap As IMap

	Public Sub New()
		MyBase.New()
		m_category = ""  'localizable text 
		m_caption = ""  'localizable text 
		m_message = ""
		m_toolTip = ""  'localizable text 
		m_name = "通过矩形输出栅格"   'unique id, non-localizable (e.g. "MyCategory_MyCommand") 

		Try
			Dim bitmapResourceName = Me.GetType().Name & ".bmp"

			' Loads clsOutputRasterByRect.bmp from the embedded resources; a failure is only
			' traced.
			m_bitmap = New Bitmap(Me.GetType(), bitmapResourceName)
		Catch ex As Exception
			System.Diagnostics.Trace.WriteLine(ex.Message, "Invalid Bitmap")
		End Try
	End Sub

	Public Sub New(ByVal pmap As IMap)
		MyBase.New()
		m_category = ""  'localizable text 
		m_caption = ""  'localizable text 
		m_message = ""
		m_toolTip = ""  'localizable text 
		m_name = "通过矩形输出栅格"   'unique id, non-localizable (e.g. "MyCategory_MyCommand") 
		Try
			' Assigned before the bitmap load, so a missing icon cannot lose it.
			m_pMap = pmap
			Dim bitmapResourceName = Me.GetType().Name & ".bmp"

			m_bitmap = New Bitmap(Me.GetType(), bitmapResourceName)
		Catch ex As Exception
			System.Diagnostics.Trace.WriteLine(ex.Message, "Invalid Bitmap")
		End Try

	End Sub

	''' <summary>
	''' Unlike the other commands, this one has no Try and no active-view check, so an exception
	''' from setting Hook reaches the caller and m_enabled is never set here.
	''' </summary>
	Public Overrides Sub OnCreate(ByVal hook As Object)
		If m_hookHelper Is Nothing Then
			m_hookHelper = New HookHelperClass()
		End If
		If Not hook Is Nothing Then
			m_hookHelper.Hook = hook
		End If
	End Sub

    Public Overrides Sub OnClick()
        ' A fresh modal form is created per click and disposed after it closes; it receives
        ' Nothing when the parameterless constructor was used.
        Dim pform As New frmOutputRasterByRect(m_pMap)
        pform.ShowDialog()
        pform.Dispose()
        pform = Nothing
	End Sub

End Class
