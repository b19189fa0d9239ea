Imports System.IO.Compression
Imports System.Xml

''' <summary>
''' A damaged document and what the recovery methods make of it.
''' </summary>
Module Damaged

    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "SavvyRecovery")
    Public ReadOnly Repaired As String = Path.Combine(Folder, "qwr-repaired-Damaged_Report.docx")
    Public Const Media As String = "word/media/image1.png"

    ''' <summary>
    ''' Writes "Damaged Report.docx": ten paragraphs, an end tag that matches no start tag, five
    ''' more paragraphs, and a stored part (the media part unless named) whose bytes no longer
    ''' match their CRC.
    ''' </summary>
    Function MakeDocument(Optional ByVal damagedPart As String = Media) As String

        Dim body As New Text.StringBuilder
        For i As Integer = 0 To 9
            body.Append("<w:p><w:r><w:t>Before " & i & " lorem ipsum dolor sit amet</w:t></w:r></w:p>")
        Next
        body.Append("<w:p><w:r><w:t>Broken</w:t></w:bad></w:r></w:p>")
        For i As Integer = 0 To 4
            body.Append("<w:p><w:r><w:t>After " & i & "</w:t></w:r></w:p>")
        Next

        Dim folder As String = Path.Combine(Path.GetTempPath(), "DocxXRecovery.Tests")
        Directory.CreateDirectory(folder)
        Dim file As String = Path.Combine(folder, "Damaged Report.docx")
        IO.File.Delete(file)
        ' Random bytes don't compress, so the package holds them as they are and they can be damaged.
        Dim picture(999) As Byte
        Dim random As New Random(7)
        random.NextBytes(picture)
        Using package As ZipArchive = ZipFile.Open(file, ZipArchiveMode.Create)
            Write(package, "[Content_Types].xml", "<Types xmlns=""http://schemas.openxmlformats.org/package/2006/content-types""><Default Extension=""rels"" ContentType=""application/vnd.openxmlformats-package.relationships+xml""/><Default Extension=""xml"" ContentType=""application/xml""/><Default Extension=""png"" ContentType=""image/png""/></Types>")
            Write(package, "_rels/.rels", "<Relationships xmlns=""http://schemas.openxmlformats.org/package/2006/relationships""><Relationship Id=""rId1"" Type=""http://schemas.openxmlformats.org/officeDocument/2006/relationships/officeDocument"" Target=""word/document.xml""/></Relationships>")
            Write(package, "word/document.xml", "<?xml version=""1.0"" encoding=""UTF-8""?>" & vbLf & "<w:document xmlns:w=""http://schemas.openxmlformats.org/wordprocessingml/2006/main""><w:body>" & body.ToString & "</w:body></w:document>")
            Using stream As Stream = package.CreateEntry(damagedPart).Open()
                stream.Write(picture, 0, picture.Length)
            End Using
        End Using

        Dim bytes As Byte() = IO.File.ReadAllBytes(file)
        Dim at As Integer = Enumerable.Range(0, bytes.Length).First(Function(i) bytes.Skip(i).Take(16).SequenceEqual(picture.Take(16)))
        bytes(at + 500) = bytes(at + 500) Xor CByte(&HFF)
        IO.File.WriteAllBytes(file, bytes)
        Return file

    End Function

    Private Sub Write(ByVal package As ZipArchive, ByVal name As String, ByVal text As String)
        Using writer As New StreamWriter(package.CreateEntry(name).Open())
            writer.Write(text)
        End Using
    End Sub

    ''' <summary>
    ''' Shows FormMain with the damaged document in its path box and the truncation amount set,
    ''' runs the click, and returns what the Word stand-in was given to open.
    ''' </summary>
    Function Recover(ByVal click As Action(Of DocxXRecovery.FormMain), Optional ByVal amount As Decimal = 50, Optional ByVal damagedPart As String = Media) As String

        Dim opened As New StringWriter
        Dim console As TextWriter = System.Console.Out
        System.Console.SetOut(opened)
        Try
            Using form As New DocxXRecovery.FormMain
                form.Show()
                form.txtInputFile.Text = MakeDocument(damagedPart)
                form.txtTruncationAmount.Value = amount
                click(form)
            End Using
        Finally
            System.Console.SetOut(console)
        End Try
        Return opened.ToString.Trim

    End Function

    ''' <summary>
    ''' The repaired package's parts, without its folder entries.
    ''' </summary>
    Function Entries() As String()
        Using package As ZipArchive = ZipFile.OpenRead(Repaired)
            Return package.Entries.Select(Function(entry) entry.FullName).Where(Function(name) Not name.EndsWith("/")).OrderBy(Function(name) name).ToArray
        End Using
    End Function

    ''' <summary>
    ''' The text of the repaired word/document.xml, which must load as XML.
    ''' </summary>
    Function DocumentText() As String
        Using package As ZipArchive = ZipFile.OpenRead(Repaired)
            Dim xml As New XmlDocument
            xml.Load(package.GetEntry("word/document.xml").Open())
            Return xml.InnerText
        End Using
    End Function

End Module
