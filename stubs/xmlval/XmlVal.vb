' Stand-in for xmlval.exe "file": checks that the file is well-formed XML. At the first error it
' writes a message holding "byte N", N being the error's byte offset in the file, to standard
' error; a good file gives no output.
Imports System.IO
Imports System.Text
Imports System.Xml

Module XmlVal

    Function Main(ByVal args As String()) As Integer

        Dim file As String = args(0).Replace("\"c, "/"c)
        Try
            Using reader As XmlReader = XmlReader.Create(file)
                While reader.Read()
                End While
            End Using
            Return 0
        Catch ex As XmlException
            ' The reader gives a line and a position in it; the byte offset counts the UTF-8 bytes
            ' of the lines before and of the characters before the position.
            Dim lines As String() = IO.File.ReadAllText(file).Split(ControlChars.Lf)
            Dim offset As Integer = 0
            For i As Integer = 0 To ex.LineNumber - 2
                offset += Encoding.UTF8.GetByteCount(lines(i)) + 1
            Next
            Dim line As String = lines(Math.Max(ex.LineNumber - 1, 0))
            offset += Encoding.UTF8.GetByteCount(line.Substring(0, Math.Min(Math.Max(ex.LinePosition - 1, 0), line.Length)))
            Console.Error.WriteLine("Error at byte " & offset & ": " & ex.Message)
            Return 1
        End Try

    End Function

End Module
