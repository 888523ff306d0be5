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
                ' Only a map control, or a hook that is itself the view or map, resolves here. The
                ' ArcObjects HookHelper also accepts other hooks, such as a page layout control, a
                ' toolbar control or the ArcMap application.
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
    End Class

    Public Class MapControlClass
        Inherits MapControl

        Public Sub New(ByVal map As IMap)
            MyBase.New(map)
        End Sub
    End Class

End Namespace
