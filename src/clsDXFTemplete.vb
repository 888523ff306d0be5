' Loads a layer-mapping table from an Access .mdb file over ODBC into a collection of clsFC2DXF
' records. ReadFromMdb gets its connection string from GetConnectionString, runs a fixed SELECT on
' FC2CADTemplete and adds one record per row to m_pFC2DXFs. Each column is copied in its own Try,
' so a value that can't be assigned falls back to a default instead of dropping the row.
Imports System.Data.Odbc
Public Class clsDXFTemplete
    ''' <summary>
    ''' Filled by ReadFromMdb; cleared before rows are read and cleared again if reading fails.
    ''' </summary>
    Public m_pFC2DXFs As New Collection

    Public Function ReadFromMdb(ByVal fileName As String) As Boolean
        Dim strConn As String = GetConnectionString(fileName)
        Dim strSql As String = "SELECT CADLayerName, CADColorIndex,CADStyle,FeatureClassName,CodeField,CodeValue FROM FC2CADTemplete;"
        Dim pFC2DXF As clsFC2DXF
        Dim pConn As OdbcConnection
        Dim pd As OdbcCommand
        Try
            pConn = New OdbcConnection(strConn)
            pd = pConn.CreateCommand
            pd.CommandText = strSql
        Catch ex As Exception
            MsgBox("DXF对照模版表名不正确,必须是FC2CADTemplete。或者字段内容不正确。字段只能是CADLayerName, CADColorIndex,CADStyle,FeatureClassName,CodeField,CodeValue", MsgBoxStyle.Critical, "错误")
            Return False
        End Try

        ' Cleared only after the command is built, so a failure in the block above leaves the
        ' previous contents in place.
        m_pFC2DXFs.Clear()
        Dim pr As OdbcDataReader = Nothing
        Try
            pConn.Open()
            pr = pd.ExecuteReader
            While pr.Read
                pFC2DXF = New clsFC2DXF
                '给pFC2DXF赋值
                Try
                    ' No fallback here: if assigning the column fails, the field keeps clsFC2DXF's
                    ' default.
                    pFC2DXF.m_DXFLayerName = pr(0)
                Catch ex As Exception
                End Try
                Try
                    ' A row whose color can't be assigned, such as a NULL, gets index 7.
                    pFC2DXF.m_DXFColorIndex = pr(1)
                Catch ex As Exception
                    pFC2DXF.m_DXFColorIndex = 7
                End Try
                Try
                    pFC2DXF.m_DXFLineType = pr(2)
                Catch ex As Exception
                    pFC2DXF.m_DXFLineType = "CONTINUOUS"
                End Try
                Try
                    pFC2DXF.m_FCLayerName = pr(3)
                Catch ex As Exception
                End Try
                Try
                    pFC2DXF.m_CODEFieldName = pr(4)
                Catch ex As Exception
                    pFC2DXF.m_CODEFieldName = "CODE"
                End Try
                Try
                    pFC2DXF.m_CODEValue = pr(5)
                Catch ex As Exception
                    pFC2DXF.m_CODEValue = "0"
                End Try

                m_pFC2DXFs.Add(pFC2DXF)
            End While
            pr.Close()
            Return True
        Catch ex As Exception
            m_pFC2DXFs.Clear()
            MsgBox(ex.Message, MsgBoxStyle.Critical, "错误")
            Return False
        Finally
            ' Finally runs after either Return; the success path already closed the reader, hence
            ' the IsClosed check.
            If pr IsNot Nothing AndAlso Not pr.IsClosed Then pr.Close()
            pd.Dispose()
            pConn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' The path is embedded as given, with user Admin and an empty password.
    ''' </summary>
    Private Shared Function GetConnectionString(ByVal FileName As String) As String
        '内定义连接字符串
        'Odbc连接Access
        Dim strOdbc As String = "Driver={Microsoft Access Driver (*.mdb)};Dbq=" & FileName & ";Uid=Admin;Pwd=;"
        Return strOdbc
    End Function
End Class
