' Stand-in for ESRI.ArcGIS.esriSystem (ArcObjects): cloning, property sets, sets and UIDs.
Namespace ESRI.ArcGIS.esriSystem

    Public Interface IClone
        Function Clone() As IClone
    End Interface

    Public Enum esriUnits
        esriUnknownUnits = 0
        esriInches = 1
        esriPoints = 2
        esriFeet = 3
        esriYards = 4
        esriMiles = 5
        esriMillimeters = 7
        esriCentimeters = 8
        esriMeters = 9
        esriKilometers = 10
        esriDecimalDegrees = 11
        esriDecimeters = 12
    End Enum

    Public Interface IName
        Function Open() As Object
        Property NameString As String
    End Interface

    Public Interface ITrackCancel
    End Interface

    Public Interface IPropertySet
        Sub SetProperty(ByVal Name As String, ByVal Value As Object)
        Function GetProperty(ByVal Name As String) As Object
    End Interface

    Public Class PropertySet
        Implements IPropertySet

        Private ReadOnly m_values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Public Sub SetProperty(ByVal Name As String, ByVal Value As Object) Implements IPropertySet.SetProperty
            m_values(Name) = Value
        End Sub

        Public Function GetProperty(ByVal Name As String) As Object Implements IPropertySet.GetProperty
            Dim v As Object = Nothing
            m_values.TryGetValue(Name, v)
            Return v
        End Function
    End Class

    Public Class PropertySetClass
        Inherits PropertySet
    End Class

    Public Interface ISet
        Sub Add(ByVal unk As Object)
    End Interface

    Public Class [Set]
        Implements ISet

        Private ReadOnly m_items As New List(Of Object)

        Public Sub Add(ByVal unk As Object) Implements ISet.Add
            m_items.Add(unk)
        End Sub
    End Class

    Public Class SetClass
        Inherits [Set]
    End Class

    Public Interface IUID
    End Interface

    Public Class UID
        Implements IUID
        ''' <summary>
        ''' In this stub any value is stored as given, whereas in ArcObjects setting Value to a
        ''' ProgID or GUID string resolves it and raises an error for an unknown one.
        ''' </summary>
        Public Property Value As Object
    End Class

    Public Class UIDClass
        Inherits UID
    End Class

End Namespace
