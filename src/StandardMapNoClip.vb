' Provides an ArcGIS command that opens the frmStandardMapNoClip dialog for a map handed to it
' when the command is constructed. Registration and unregistration write and remove the ArcGIS
' controls command category entry under the class's CLSID key. OnCreate binds the host hook to a
' HookHelper, but OnClick does not read it. The dialog instead gets the map stored by the
' two-argument constructor.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Framework
Imports System.Drawing
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Controls
Imports ESRI.ArcGIS.Carto


''' <summary>
''' Summary description for StandardMapNoClip.
''' </summary>
<ComClass(StandardMapNoClip.ClassId, StandardMapNoClip.InterfaceId, StandardMapNoClip.EventsId)> _
<ProgId("DataPickup.StandardMapNoClip")> _
Public NotInheritable Class StandardMapNoClip
    Inherits BaseCommand

    ''' <summary>
    ''' ComClass on the class takes it.
    ''' </summary>
    Public Const ClassId As String = "995c224d-c2ad-479a-8aee-9811dd3896a5"
    Public Const InterfaceId As String = "fc29a563-abef-40e6-a7ca-ce6daf34f155"
    Public Const EventsId As String = "0df8ac95-ee91-4ead-b7ae-4ef71f1d4ff0"

    ''' <summary>
    ''' Created on the first OnCreate and rebound whenever a later call passes a non-Nothing hook.
    ''' </summary>
    Private m_hookHelper As IHookHelper = Nothing

    ''' <summary>
    ''' Only the two-argument constructor sets this. After the parameterless one it stays Nothing,
    ''' and OnClick passes that Nothing to the dialog.
    ''' </summary>
    Private m_pMap As IMap

    Private m_pGCS As ISpatialReference

#Region "COM 注册函数"
    <ComVisible(False)> _
    <ComRegisterFunction()> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ArcGISCategoryRegistration(registerType)

    End Sub

    <ComVisible(False)> _
    <ComUnregisterFunction()> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ArcGISCategoryUnregistration(registerType)


    End Sub

#Region "ArcGIS Component Category Registrar generated code"
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The doubled braces are emitted literally, giving
        ' HKEY_CLASSES_ROOT\CLSID\{995c224d-c2ad-479a-8aee-9811dd3896a5} for this class.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ControlsCommands.Register(regKey)

    End Sub
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ControlsCommands.Unregister(regKey)

    End Sub

#End Region
#End Region

    Public Sub New()
        m_category = ""
        m_caption = ""
        m_message = ""
        m_toolTip = ""
        m_name = "按标准图号裁切"

        Try
            ' Looks for the embedded resource StandardMapNoClip.bmp beside this type. On failure
            ' the message is traced and the command is left without a bitmap.
            Dim bitmapResourceName As String = Me.GetType().Name & ".bmp"
            m_bitmap = New Bitmap(Me.GetType(), bitmapResourceName)
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.Message, "Invalid Bitmap")
        End Try
    End Sub
    Public Sub New(ByVal pmap As IMap, ByVal pGCS As ISpatialReference)
        m_category = ""
        m_caption = ""
        m_message = ""
        m_toolTip = ""
        m_name = "按标准图号裁切"

        Try
            Dim bitmapResourceName As String = Me.GetType().Name & ".bmp"
            m_bitmap = New Bitmap(Me.GetType(), bitmapResourceName)
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.Message, "Invalid Bitmap")
        End Try

        ' Both references are stored exactly as passed, with no check for Nothing.
        m_pMap = pmap
        m_pGCS = pGCS

    End Sub
    Public Overrides Sub OnCreate(ByVal hook As Object)
        If m_hookHelper Is Nothing Then
            m_hookHelper = New HookHelper
        End If
        If Not hook Is Nothing Then
            m_hookHelper.Hook = hook
        End If
    End Sub

    Public Overrides Sub OnClick()
        ' Using disposes the form once the modal dialog closes, and also when ShowDialog throws.
        Using frm As New frmStandardMapNoClip(m_pMap)
            frm.ShowDialog()
        End Using

    End Sub

End Class
