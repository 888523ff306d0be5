' Stand-in for ESRI.ArcGIS.Controls (ArcObjects): the hook helper, and the map control that the
' host hands to each command as its hook.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Controls

    Public Interface IHookHelper
        Property Hook As Object
        ReadOnly Property ActiveView As IActiveView
        ReadOnly Property FocusMap As IMap
    End Interface

    Public Class HookHelper
        Implements IHookHelper

        Private m_hook As Object

        Public Property Hook As Object Implements IHookHelper.Hook
            Get
                Return m_hook
            End Get
            Set(ByVal value As Object)
                m_hook = value
            End Set
        End Property

        Public ReadOnly Property ActiveView As IActiveView Implements IHookHelper.ActiveView
            Get
                If TypeOf m_hook Is IMapControl2 Then Return CType(m_hook, IMapControl2).ActiveView
                Return TryCast(m_hook, IActiveView)
            End Get
        End Property

        Public ReadOnly Property FocusMap As IMap Implements IHookHelper.FocusMap
            Get
                If TypeOf m_hook Is IMapControl2 Then Return CType(m_hook, IMapControl2).Map
                Return TryCast(m_hook, IMap)
            End Get
        End Property
    End Class

    Public Class HookHelperClass
        Inherits HookHelper
    End Class

    Public Interface IMapControl2
        ReadOnly Property ActiveView As IActiveView
        Property Map As IMap
        Property Extent As IEnvelope
        Property SpatialReference As ISpatialReference
        ReadOnly Property LayerCount As Integer
        ReadOnly Property Layer(ByVal index As Integer) As ILayer
        Sub AddLayer(ByVal Layer As ILayer, Optional ByVal toIndex As Integer = 0)
        Sub Refresh(Optional ByVal phase As esriViewDrawPhase = esriViewDrawPhase.esriViewAll, Optional ByVal layerOrElement As Object = Nothing, Optional ByVal envelope As Object = Nothing)
    End Interface

    Public Interface IMapControl3
        Inherits IMapControl2
    End Interface

    ''' <summary>The host's map control: one map, shown as its active view.</summary>
    Public Class MapControl
        Implements IMapControl3

        Private m_map As IMap

        Public Sub New(ByVal map As IMap)
            m_map = map
        End Sub

        Public ReadOnly Property ActiveView As IActiveView Implements IMapControl2.ActiveView
            Get
                Return CType(m_map, IActiveView)
            End Get
        End Property

        Public Property Map As IMap Implements IMapControl2.Map
            Get
                Return m_map
            End Get
            Set(ByVal value As IMap)
                m_map = value
            End Set
        End Property

        Public Property Extent As IEnvelope Implements IMapControl2.Extent
            Get
                Return ActiveView.Extent
            End Get
            Set(ByVal value As IEnvelope)
                ActiveView.Extent = value
            End Set
        End Property

        Public Property SpatialReference As ISpatialReference Implements IMapControl2.SpatialReference
            Get
                Return m_map.SpatialReference
            End Get
            Set(ByVal value As ISpatialReference)
                m_map.SpatialReference = value
            End Set
        End Property

        Public ReadOnly Property LayerCount As Integer Implements IMapControl2.LayerCount
            Get
                Return m_map.LayerCount
            End Get
        End Property

        Public ReadOnly Property Layer(ByVal index As Integer) As ILayer Implements IMapControl2.Layer
            Get
                Return m_map.Layer(index)
            End Get
        End Property

        Public Sub AddLayer(ByVal Layer As ILayer, Optional ByVal toIndex As Integer = 0) Implements IMapControl2.AddLayer
            m_map.AddLayer(Layer)
        End Sub

        Public Sub Refresh(Optional ByVal phase As esriViewDrawPhase = esriViewDrawPhase.esriViewAll, Optional ByVal layerOrElement As Object = Nothing, Optional ByVal envelope As Object = Nothing) Implements IMapControl2.Refresh
            ActiveView.Refresh()
        End Sub
    End Class

End Namespace
