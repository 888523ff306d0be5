' Stand-in for ADODB (ActiveX Data Objects): the recordset, command and connection members the
' code calls. There is no OLE DB provider here, so no SQL is run; a recordset that was never
' opened behaves as ADO's does, and reading it raises error 3704.
Namespace ADODB

    Public Class Connection
        Public Function Execute(ByVal CommandText As String) As Recordset
            Throw New NotSupportedException("ADODB: no OLE DB provider on this machine")
        End Function
    End Class

    Public Class ConnectionClass
        Inherits Connection
    End Class

    Public Class Command
        Public Property ActiveConnection As Connection
        Public Property CommandText As String = ""

        Public Function Execute() As Recordset
            If ActiveConnection Is Nothing Then Throw New Runtime.InteropServices.COMException("The connection cannot be used to perform this operation.", 3709)
            Return ActiveConnection.Execute(CommandText)
        End Function
    End Class

    Public Class CommandClass
        Inherits Command
    End Class

    ''' <summary>A recordset is opened only on a connection, so here it stays closed.</summary>
    Public Class Recordset
        Private Function Closed() As Exception
            Return New Runtime.InteropServices.COMException("Operation is not allowed when the object is closed.", 3704)
        End Function

        Public ReadOnly Property EOF As Boolean
            Get
                Throw Closed()
            End Get
        End Property

        Public ReadOnly Property RecordCount As Integer
            Get
                Throw Closed()
            End Get
        End Property

        Public ReadOnly Property Fields(ByVal Index As Object) As Object
            Get
                Throw Closed()
            End Get
        End Property

        Public Sub Close()
            Throw Closed()
        End Sub
    End Class

    Public Class RecordsetClass
        Inherits Recordset
    End Class

End Namespace
