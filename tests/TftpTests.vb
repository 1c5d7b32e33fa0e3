Imports System.IO

Public Class TftpTests
    <Fact>
    Public Sub AClientReadsAFileOfTheFolderBlockByBlock()
        ' 1300 bytes go as blocks of 512, 512 and 276. 1024 bytes fill two blocks, so a third
        ' block of 0 bytes has to end the transfer.
        For Each length In {1300, 1024} 'a short last block, and an empty one
            Dim sent = MakeImage("tftp.bin", length)
            Assert.Equal(sent, Fetch("127.0.0.1", "tftp.bin"))
        Next
    End Sub

    <Fact>
    Public Sub AMissingEmptyOrOutsideFileGetsAnErrorPacketWithCode1()
        MakeImage("empty.bin", 0)
        Dim outside As String = Path.Combine(ImageDir, "..", "outside.bin")
        File.WriteAllText(outside, "outside")
        Try
            ' The three names are a file that does not exist, one of zero bytes, and a path that
            ' climbs out of the image folder with a backslash.
            For Each name In {"missing.bin", "empty.bin", "..\outside.bin"}
                Dim ex = Assert.Throws(Of IOException)(Function() Fetch("127.0.0.1", name))
                Assert.StartsWith("Error 1: ", ex.Message)
            Next
        Finally
            ' The file sits outside the image folder, so it is removed even when an assertion
            ' fails.
            File.Delete(outside)
        End Try
    End Sub
End Class
