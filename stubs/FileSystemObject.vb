' Stand-in for Windows Script Host's Scripting.FileSystemObject COM object, which Mono does not
' have: only OpenTextFile as it is called (mode 8, appending, creating a missing file), and WriteLine and Close on the stream it returns.
<System.Runtime.InteropServices.ProgId("Scripting.FileSystemObject")>
Public Class FileSystemObject
    Public Function OpenTextFile(ByVal Path As String, ByVal IOMode As Integer, ByVal Create As Boolean) As TextStream
        Return New TextStream(New System.IO.StreamWriter(Path, True))
    End Function
End Class

Public Class TextStream
    Private ReadOnly _Writer As System.IO.StreamWriter

    Public Sub New(ByVal Writer As System.IO.StreamWriter)
        _Writer = Writer
    End Sub

    Public Sub WriteLine(ByVal Text As Object)
        _Writer.Write(CStr(Text) & vbCrLf)
    End Sub

    Public Sub Close()
        _Writer.Close()
    End Sub
End Class
