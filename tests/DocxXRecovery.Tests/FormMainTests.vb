''' <summary>
''' Tests of FormMain's window behaviour, each showing a real form and acting on it through its
''' controls. The form is shown before any check because its Load handler runs only on showing. Menu
''' items and buttons are clicked with PerformClick, and each test checks the visible result: the
''' temp folder removed, the About window open, the form disposed, or the popup shown. A drop is
''' simulated by invoking the text box's protected OnDragDrop through reflection. The last test pins
''' the string helpers to fixed examples, including empty input.
''' </summary>
Public Class FormMainTests

    <Fact>
    Public Sub LoadClearsTheTempFolder()
        Directory.CreateDirectory(Damaged.Folder)
        ' The folder gets a file before the form exists, so only the form's load can have removed
        ' it.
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

            ' Single fails unless exactly one FormAbout is open, so a second window opened by the
            ' click would also fail the test.
            Dim about As DocxXRecovery.FormAbout = System.Windows.Forms.Application.OpenForms.OfType(Of DocxXRecovery.FormAbout)().Single()
            Assert.True(about.Visible)
            Assert.Equal("About " & form.AppName, about.Text)
            ' Closing removes the window from OpenForms, so later tests start without it.
            about.Close()
        End Using
    End Sub

    <Fact>
    Public Sub FileExitClosesTheWindow()
        ' No Using block, so a disposed form can only come from the Exit click closing it.
        Dim form As New DocxXRecovery.FormMain
        form.Show()
        form.miExit.PerformClick()

        Assert.True(form.IsDisposed)
    End Sub

    <Fact>
    Public Sub DropPutsTheFirstExistingFileInThePathBox()
        ' GetTempFileName creates the file, so this path exists and the one with the added suffix
        ' does not.
        Dim existing As String = Path.GetTempFileName()
        Dim missing As String = existing & ".missing"

        Using form As New DocxXRecovery.FormMain
            form.Show()
            Drop(form, existing, missing)
            Assert.Equal(existing, form.txtInputFile.Text)
            form.txtInputFile.Text = ""
            ' The box stays empty even though the second file exists, so only the first dropped
            ' path is considered.
            Drop(form, missing, existing)
            Assert.Equal("", form.txtInputFile.Text)
        End Using
    End Sub

    ''' <summary>
    ''' Raises the path box's DragDrop event, as a drop of these files does.
    ''' </summary>
    Private Shared Sub Drop(ByVal form As DocxXRecovery.FormMain, ByVal ParamArray files As String())
        Dim data As New System.Windows.Forms.DataObject(System.Windows.Forms.DataFormats.FileDrop, files)
        Dim drag As New System.Windows.Forms.DragEventArgs(data, 0, 0, 0, System.Windows.Forms.DragDropEffects.Copy, System.Windows.Forms.DragDropEffects.Copy)
        ' OnDragDrop is protected on Control; invoking it on the text box raises its DragDrop
        ' event with the paths under FileDrop.
        GetType(System.Windows.Forms.Control).GetMethod("OnDragDrop", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(form.txtInputFile, {drag})
    End Sub

    <Fact>
    Public Sub ArrowButtonShowsTheMethodsPopup()
        Using form As New DocxXRecovery.FormMain
            form.Show()
            form.btnRecoverMethods.PerformClick()

            Assert.True(form.popupRecover.Visible)
            form.popupRecover.Close()
        End Using
    End Sub

    <Fact>
    Public Sub StringRulesFollowTheirExamples()
        Using form As New DocxXRecovery.FormMain
            Assert.Equal("1234", form.DelFromLeft("byte ", "byte 1234"))
            Assert.Equal("", form.DelFromLeft("byte ", ""))
            Assert.Equal("zipRepaired-My_File", form.DelFromRight(".docx", "zipRepaired-My_File.docx"))
            ' The whole trailing "a.docx" is removed, not just an extension.
            Assert.Equal("C:\docs\", form.DelFromRight("a.docx", "C:\docs\a.docx"))
            ' When the end does not match, the string comes back unchanged.
            Assert.Equal("zipRepaired-My_File.docm", form.DelFromRight(".docx", "zipRepaired-My_File.docm"))
            Assert.Equal("cba", form.ReverseString("abc"))
            Assert.Equal("", form.ReverseString(""))
        End Using
    End Sub

End Class
