''' <summary>
''' Each test has Damaged.Recover build the damaged package, set the truncation amount and run one
''' method. It then compares the path Word printed with the repaired file's path and reads that
''' package back. AssertCutBeforeTheDamage checks the surviving body text. The entry lists then tell
''' the methods apart: methods 1 and auto keep the media part, 2 and 3 yield only the blank parts,
''' and 4 drops the damaged part.
''' </summary>
Public Class RecoveryTests

    ''' <summary>
    ''' Assert.Equal compares arrays element by element, so this order must match the sorted order
    ''' Entries returns.
    ''' </summary>
    Private Shared ReadOnly BlankParts As String() = {"[Content_Types].xml", "_rels/.rels", "word/document.xml"}

    ''' <summary>
    ''' The result keeps the paragraphs before the damage, cut 50 bytes before it, and none after.
    ''' </summary>
    Private Shared Sub AssertCutBeforeTheDamage()
        Dim text As String = Damaged.DocumentText()
        ' Counting 50 bytes back from the bad tag's name removes "<w:p><w:r><w:t>Broken</w:t></"
        ' (29 bytes) and "met</w:t></w:r></w:p>" (21), leaving text that ends in "sit a".
        Assert.Contains("Before 9 lorem ipsum dolor sit a", text)
        Assert.DoesNotContain("Broken", text)
        Assert.DoesNotContain("After", text)
    End Sub

    <Fact>
    Public Sub Method1RepairsTheWholePackage()
        Assert.Equal(Damaged.Repaired, Damaged.Recover(Sub(form) form.menuitemMethod1.PerformClick()))
        AssertCutBeforeTheDamage()
        Assert.Contains(Damaged.Media, Damaged.Entries())
    End Sub

    <Fact>
    Public Sub Method2TransplantsIntoTheBlankPackage()
        Assert.Equal(Damaged.Repaired, Damaged.Recover(Sub(form) form.menuitemMethod2.PerformClick()))
        AssertCutBeforeTheDamage()
        Assert.Equal(BlankParts, Damaged.Entries())
    End Sub

    <Fact>
    Public Sub Method3SalvagesIntoTheBlankPackage()
        ' The drive's root, which a user may not write to, is no place for the result.
        Dim atRoot As String = Path.Combine(Path.GetPathRoot(Damaged.Folder), Path.GetFileName(Damaged.Repaired))
        ' A file left here earlier would make the check at the end fail regardless of this run.
        File.Delete(atRoot)
        Assert.Equal(Damaged.Repaired, Damaged.Recover(Sub(form) form.menuitemMethod3.PerformClick()))
        AssertCutBeforeTheDamage()
        Assert.Equal(BlankParts, Damaged.Entries())
        Assert.False(File.Exists(atRoot))
    End Sub

    <Fact>
    Public Sub Method4DropsTheDamagedMediaPart()
        Assert.Equal(Damaged.Repaired, Damaged.Recover(Sub(form) form.menuitemMethod4.PerformClick()))
        AssertCutBeforeTheDamage()
        Assert.DoesNotContain(Damaged.Media, Damaged.Entries())
    End Sub

    <Fact>
    Public Sub Method4DeletesNothingOutsideItsFolder()
        ' Resolved against the extract folder, this damaged part's name is the document itself.
        Damaged.Recover(Sub(form) form.menuitemMethod4.PerformClick(), damagedPart:="../../DocxXRecovery.Tests/Damaged Report.docx")
        ' Method 4 deletes the damaged part by its name, so this file surviving shows the deletion
        ' stayed inside the extract folder.
        Assert.True(File.Exists(Path.Combine(Path.GetTempPath(), "DocxXRecovery.Tests", "Damaged Report.docx")))
    End Sub

    <Fact>
    Public Sub AutoStopsAtTheFirstMethodThatOpens()
        Assert.Equal(Damaged.Repaired, Damaged.Recover(Sub(form) form.btnAutoRecover.PerformClick()))
        AssertCutBeforeTheDamage()
        ' Only method 1 keeps the media part, so its presence shows the run stopped after method
        ' 1.
        Assert.Contains(Damaged.Media, Damaged.Entries())
    End Sub

    <Fact>
    Public Sub LargerTruncationAmountCutsEarlier()
        Damaged.Recover(Sub(form) form.menuitemMethod1.PerformClick(), 100)
        Dim text As String = Damaged.DocumentText()
        ' 100 bytes reach 50 further back, past "Before 9 lorem ipsum dolor sit a" (32) and
        ' "<w:p><w:r><w:t>" (15), into paragraph 8's "</w:p>", so that paragraph's text stays
        ' whole.
        Assert.Contains("Before 8 lorem ipsum dolor sit amet", text)
        Assert.DoesNotContain("Before 9", text)
    End Sub

End Class
