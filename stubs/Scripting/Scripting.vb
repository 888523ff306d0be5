' Stand-in for Scripting (the Windows Script Runtime): FileSystemObject and its text streams,
' real files written in the system's ANSI code page (GB2312). CreateObject finds it by name.
Namespace Scripting

    Public Class FileSystemObject
        Public Function CreateTextFile(ByVal FileName As String, Optional ByVal Overwrite As Boolean = True, Optional ByVal Unicode As Boolean = False) As TextStream
            If Not Overwrite AndAlso IO.File.Exists(FileName) Then Throw New IO.IOException("File already exists: " & FileName)
            Return New TextStream(New IO.StreamWriter(FileName, False, If(Unicode, Text.Encoding.Unicode, Text.Encoding.GetEncoding("GB2312"))))
        End Function
    End Class

    Public Class TextStream
        Private ReadOnly m_writer As IO.StreamWriter

        Friend Sub New(ByVal writer As IO.StreamWriter)
            m_writer = writer
        End Sub

        Public Sub WriteLine(Optional ByVal Text As String = "")
            m_writer.Write(Text & vbCrLf)
        End Sub

        Public Sub Close()
            m_writer.Close()
        End Sub
    End Class

End Namespace
