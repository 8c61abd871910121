Imports fenrerex

Public Class CompressedFileTests

    <Fact>
    Public Sub CompressAndDecompressGiveBackTheSameText()
        ' A fresh folder per run keeps runs apart; it is deleted with its contents at the end.
        Dim dir = Path.Combine(Path.GetTempPath(), "trc_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim plik = Path.Combine(dir, "skrypt.sql")
        ' CRLF breaks and Polish letters make the round trip cover line endings and non-ASCII
        ' text.
        Dim tekst = "SELECT 1" & vbCrLf & "GO" & vbCrLf & "UPDATE tw__Towar SET tw_Nazwa = 'ąęś'" & vbCrLf
        File.WriteAllText(plik, tekst)

        Assert.Equal(0S, New CompressedFile(plik, 4).Compress())
        ' With the source deleted, the file read at the end can only come from Decompress.
        File.Delete(plik)

        Dim trc As New CompressedFile(plik & ".trc", 4)
        Assert.True(trc.FileCompressed)
        Assert.Equal(CByte(4), trc.FileProgramNumer)
        Assert.Equal(0S, trc.Decompress())
        Assert.Equal(tekst, File.ReadAllText(plik))
        Directory.Delete(dir, True)
    End Sub
End Class
