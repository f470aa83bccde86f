' Stand-in for the Scripting.FileSystemObject COM class (scrrun.dll) that Module1.writearray makes
' with CreateObject: a text file created, a line written, the file closed.
Namespace Scripting
    Public Class FileSystemObject
        Public Function CreateTextFile(ByVal FileName As String, Optional ByVal Overwrite As Boolean = True, Optional ByVal Unicode As Boolean = False) As TextStream
            If Not Overwrite AndAlso IO.File.Exists(FileName) Then Throw New IO.IOException("File already exists")
            Return New TextStream(New IO.StreamWriter(FileName, False, If(Unicode, Text.Encoding.Unicode, Text.Encoding.Default)))
        End Function
    End Class

    Public Class TextStream
        Private ReadOnly writer As IO.StreamWriter

        Friend Sub New(ByVal writer As IO.StreamWriter)
            Me.writer = writer
        End Sub

        Public Sub WriteLine(Optional ByVal Text As String = "")
            writer.Write(Text & vbCrLf)
        End Sub

        Public Sub Close()
            writer.Close()
        End Sub
    End Class
End Namespace
