' Stand-in for ADODB (ActiveX Data Objects): the connection, command and recordset members the
' code calls. The SQL runs on a local SQLite file through Mono.Data.Sqlite; the connection string
' names it ("Data Source=<file>"). As in ADO, "?" marks a command's parameters, a forward-only
' recordset counts -1 records, and a recordset that was never opened raises error 3704.
Imports Mono.Data.Sqlite

Namespace ADODB

    Public Enum CursorTypeEnum
        adOpenForwardOnly = 0
        adOpenStatic = 3
    End Enum

    Public Enum DataTypeEnum
        adInteger = 3
        adVarWChar = 202
    End Enum

    Public Enum ParameterDirectionEnum
        adParamInput = 1
    End Enum

    Public Class Connection
        Friend m_db As SqliteConnection

        Public Sub Open(ByVal ConnectionString As String)
            m_db = New SqliteConnection(ConnectionString)
            m_db.Open()
        End Sub

        Public Function Execute(ByVal CommandText As String) As Recordset
            Return New Command() With {.ActiveConnection = Me, .CommandText = CommandText}.Execute()
        End Function
    End Class

    Public Class ConnectionClass
        Inherits Connection
    End Class

    Public Class Parameter
        Public Property Value As Object
    End Class

    Public Class Parameters
        Friend ReadOnly Items As New List(Of Parameter)

        Public Sub Append(ByVal Object1 As Parameter)
            Items.Add(Object1)
        End Sub
    End Class

    Public Class Command
        Public Property ActiveConnection As Connection
        Public Property CommandText As String = ""
        Public ReadOnly Property Parameters As New Parameters

        Public Function CreateParameter(ByVal Name As String, ByVal Type As DataTypeEnum, ByVal Direction As ParameterDirectionEnum, ByVal Size As Integer, ByVal Value As Object) As Parameter
            Return New Parameter() With {.Value = Value}
        End Function

        ''' <summary>Runs the SQL; a query gives an open forward-only recordset, anything else a closed one.</summary>
        Public Function Execute() As Recordset
            Dim rs As New Recordset()
            rs.Load(Run(), CursorTypeEnum.adOpenForwardOnly)
            Return rs
        End Function

        Friend Function Run() As DataTable
            If ActiveConnection Is Nothing OrElse ActiveConnection.m_db Is Nothing Then Throw New Runtime.InteropServices.COMException("The connection cannot be used to perform this operation.", 3709)
            Using c = ActiveConnection.m_db.CreateCommand()
                c.CommandText = CommandText
                For Each p In Parameters.Items
                    c.Parameters.Add(New SqliteParameter() With {.Value = p.Value})
                Next
                Using r = c.ExecuteReader()
                    If r.FieldCount = 0 Then Return Nothing
                    Dim t As New DataTable()
                    t.Load(r)
                    Return t
                End Using
            End Using
        End Function
    End Class

    Public Class CommandClass
        Inherits Command
    End Class

    ''' <summary>The rows a query gave.</summary>
    Public Class Recordset
        Private m_rows As DataTable
        Private m_cursor As CursorTypeEnum

        Private Function Closed() As Exception
            Return New Runtime.InteropServices.COMException("Operation is not allowed when the object is closed.", 3704)
        End Function

        Friend Sub Load(ByVal rows As DataTable, ByVal cursor As CursorTypeEnum)
            m_rows = rows
            m_cursor = cursor
        End Sub

        ''' <summary>Opens the rows of a command, run with its parameters on its connection, or of an SQL text run on the connection given.</summary>
        Public Sub Open(ByVal Source As Object, Optional ByVal ActiveConnection As Object = Nothing, Optional ByVal CursorType As CursorTypeEnum = CursorTypeEnum.adOpenForwardOnly)
            If TypeOf Source Is String Then Source = New Command() With {.ActiveConnection = ActiveConnection, .CommandText = Source}
            Load(CType(Source, Command).Run(), CursorType)
        End Sub

        Public ReadOnly Property RecordCount As Integer
            Get
                If m_rows Is Nothing Then Throw Closed()
                Return If(m_cursor = CursorTypeEnum.adOpenForwardOnly, -1, m_rows.Rows.Count)
            End Get
        End Property

        Public ReadOnly Property EOF As Boolean
            Get
                If m_rows Is Nothing Then Throw Closed()
                Return m_rows.Rows.Count = 0
            End Get
        End Property

        ''' <summary>The first row's value of a column, by name or position (the value itself: a Field type
        ''' here would hide the Geodatabase one where both namespaces are imported).</summary>
        Public ReadOnly Property Fields(ByVal Index As Object) As Object
            Get
                If m_rows Is Nothing Then Throw Closed()
                Return If(TypeOf Index Is String, m_rows.Rows(0)(CStr(Index)), m_rows.Rows(0)(CInt(Index)))
            End Get
        End Property

        Public Sub Close()
            If m_rows Is Nothing Then Throw Closed()
            m_rows = Nothing
        End Sub
    End Class

    Public Class RecordsetClass
        Inherits Recordset
    End Class

End Namespace
