Imports System.IO

''' <summary>
''' Each test writes its images into the shared window's image folder, then checks boxes on the
''' window's thread and reads the status labels back.
''' </summary>
Public Class ImageTests
    <Fact>
    Public Sub EachImageInTheFolderIsReadyWhenChecked()
        ' MakeImage fills each file with random bytes seeded by its length, so every checkbox
        ' finds its file at the listed length.
        For Each image In Images
            MakeImage(image.Key, image.Value)
        Next
        Try
            Run(Sub() Array.ForEach(Boxes, Sub(b) b.Checked = True))
            Assert.Equal({"Ready", "Ready", "Ready", "Ready"}, Run(Function() Labels.Select(Function(l) l.Text).ToArray()))
        Finally
            ' Unchecking in Finally leaves the shared window with no image chosen, even when an
            ' assertion fails.
            Run(Sub() Array.ForEach(Boxes, Sub(b) b.Checked = False))
        End Try
    End Sub

    <Fact>
    Public Sub AMissingImageIsWarnedAndLeftUnchecked()
        Dim captions = {"No Bootloader File", "No Image File", "No Image File", "No Image File"}
        For i = 0 To 3
            ' Deleting the file before checking the box makes the window warn. Box 0, the
            ' bootloader, gets its own caption.
            File.Delete(Path.Combine(ImageDir, Images.Keys(i)))
            Dim box = Boxes(i)
            Assert.Contains(Images.Keys(i), Dialog(Sub() box.Checked = True, captions(i)))
            Assert.False(Run(Function() box.Checked))
            Assert.Equal("Not selected", Run(Function() Labels(i).Text))
        Next
    End Sub

    <Fact>
    Public Sub ABootloaderOfAnotherLengthAnsweredNoIsLeftUnchecked()
        ' This is one byte short of the 163672 listed for ap61.rom, so the length check warns and
        ' answering No keeps the box unchecked.
        MakeImage("ap61.rom", 163671)
        Assert.Contains("NOT correct", Dialog(Sub() Win.chkBoot.Checked = True, "Invalid Boot File Length", DialogResult.No))
        Assert.False(Run(Function() Win.chkBoot.Checked))
    End Sub
End Class
