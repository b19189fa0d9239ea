Public Class FormMainTests

    <Fact>
    Public Sub LoadClearsTheTempFolder()
        Directory.CreateDirectory(Damaged.Folder)
        File.WriteAllText(Path.Combine(Damaged.Folder, "qwr-repaired-old.docx"), "left behind")

        Using form As New DocxXRecovery.FormMain
            form.Show()
            Assert.False(Directory.Exists(Damaged.Folder))
        End Using
    End Sub

    <Fact>
    Public Sub HelpAboutShowsTheAboutWindow()
        Using form As New DocxXRecovery.FormMain
            form.Show()
            form.miAbout.PerformClick()

            Dim about As DocxXRecovery.FormAbout = System.Windows.Forms.Application.OpenForms.OfType(Of DocxXRecovery.FormAbout)().Single()
            Assert.True(about.Visible)
            Assert.Equal("About " & form.AppName, about.Text)
            about.Close()
        End Using
    End Sub

    <Fact>
    Public Sub FileExitClosesTheWindow()
        Dim form As New DocxXRecovery.FormMain
        form.Show()
        form.miExit.PerformClick()

        Assert.True(form.IsDisposed)
    End Sub

    <Fact>
    Public Sub StringRulesFollowTheirExamples()
        Using form As New DocxXRecovery.FormMain
            Assert.Equal("1234", form.DelFromLeft("byte ", "byte 1234"))
            Assert.Equal("", form.DelFromLeft("byte ", ""))
            Assert.Equal("zipRepaired-My_File", form.DelFromRight(".docx", "zipRepaired-My_File.docx"))
            Assert.Equal("C:\docs\", form.DelFromRight("a.docx", "C:\docs\a.docx"))
            Assert.Equal("zipRepaired-My_File.docm", form.DelFromRight(".docx", "zipRepaired-My_File.docm"))
            Assert.Equal("cba", form.ReverseString("abc"))
            Assert.Equal("", form.ReverseString(""))
        End Using
    End Sub

End Class
