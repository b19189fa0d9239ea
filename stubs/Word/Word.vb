' Stand-in for Microsoft Word, a host program that is not on this machine, reached on Windows
' through its interop assembly and COM. It has only the members the program calls: it checks the
' document as Word would load it, writes the opened file's path to standard output and shows no
' window.
Imports System.IO
Imports System.IO.Compression
Imports System.Xml

Public Class Application

    Public Property Visible As Boolean

    Public ReadOnly Property Documents As New Documents

    Public Sub Quit(Optional ByVal SaveChanges As Object = Nothing)
    End Sub

End Class

Public Class ApplicationClass
    Inherits Application
End Class

Public Class Documents

    ''' <summary>
    ''' Fails, as Word does, when the file is missing or is not a zip package whose
    ''' word/document.xml loads as XML.
    ''' </summary>
    Public Function Open(ByVal FileName As Object, Optional ByVal OpenAndRepair As Object = Nothing) As Document

        Using package As ZipArchive = ZipFile.OpenRead(CStr(FileName))
            Dim part As ZipArchiveEntry = package.GetEntry("word/document.xml")
            If part Is Nothing Then
                Throw New IOException("The file " & CStr(FileName) & " has no word/document.xml.")
            End If
            Using stream As Stream = part.Open()
                Dim xml As New XmlDocument
                xml.Load(stream)
            End Using
        End Using
        Console.WriteLine(FileName)
        Return New Document

    End Function

End Class

Public Class Document
End Class
