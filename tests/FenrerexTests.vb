Imports fenrerex

''' <summary>
''' Each script test builds its own .trc with Trc in a fresh temp folder and removes that folder
''' afterwards, so tests share no files.
''' </summary>
Public Class FenrerexTests

    ' Writes the lines as a plain file in a new temp folder, compresses it for the program number
    ' and gives the path of the .trc (the plain file is removed).
    Private Shared Function Trc(nrProgramu As Short, ParamArray linie() As String) As String
        ' A GUID-named folder keeps repeated or parallel runs from colliding on the same
        ' skrypty.sql.
        Dim dir = Path.Combine(Path.GetTempPath(), "fenrerex_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim plik = Path.Combine(dir, "skrypty.sql")
        ' The lines are joined with CRLF and a trailing CRLF is added, so the closing section
        ' marker is a complete line.
        File.WriteAllText(plik, String.Join(vbCrLf, linie) & vbCrLf)
        ' Compress must return 0; any other code fails the test before the .trc is used.
        Assert.Equal(0S, New CompressedFile(plik, nrProgramu).Compress())
        File.Delete(plik)
        ' The .trc path is built from the plain file's name rather than read back from the
        ' compressor.
        Return plik & ".trc"
    End Function

    <Fact>
    Public Sub PlikInnegoProgramuJestOdrzucany()
        Dim plik = Trc(5, "**** BEGIN: DEKLARACJA_SKRYPTOW", "1,Widok", "**** END: DEKLARACJA_SKRYPTOW")
        Dim cf As New CompressedFile(plik, 4)
        ' The file was compressed for program 5, so opening it as program 4 gives -5 and leaves no
        ' decompressed file behind.
        Assert.Equal(-5S, cf.Decompress())
        Assert.False(File.Exists(cf.DeCompressedFileName))
        ' On the same file, Skrypty_SQL stays uninitialised for program 4 and loads for program 5.
        Assert.False(New Skrypty_SQL(plik, 4).tbl_initialized)
        Assert.True(New Skrypty_SQL(plik, 5).tbl_initialized)
        Directory.Delete(Path.GetDirectoryName(plik), True)
    End Sub

    <Fact>
    Public Sub PlikNieskompresowanyNieMaNumeruProgramu()
        Dim plik = Path.GetTempFileName()
        File.WriteAllText(plik, "SELECT 1")
        ' A file that never went through Compress reports program number -1.
        Assert.Equal(-1S, New CompressedFile(plik, 4).FileProgramNumer)
        File.Delete(plik)
    End Sub

    <Fact>
    Public Sub PlikUsunietyPrzedCzytaniemDajeKodBledu()
        Dim plik = Trc(4, "**** BEGIN: A", "SELECT 1", "**** END: A")
        Dim cf As New CompressedFile(plik, 4)
        ' The folder is removed after the CompressedFile exists, so the read itself fails: it
        ' returns an empty string and sets error -4.
        Directory.Delete(Path.GetDirectoryName(plik), True)
        Assert.Equal("", cf.CzytajSekcjeDanych("A"))
        Assert.Equal(-4S, cf.BladNr)
    End Sub

    <Fact>
    Public Sub SkryptWybieranyWedlugZakresuWersji()
        ' The POZYCJA section comes first and DODAJ_1_200 before DODAJ_1: names are not prefixes.
        Dim plik = Trc(4,
            "**** BEGIN: DEKLARACJA_SKRYPTOW_POZYCJA",
            "1,100,199,DODAJ_1,PRZYWROC_1",
            "1,200,299,DODAJ_1_200,PRZYWROC_1_200",
            "**** END: DEKLARACJA_SKRYPTOW_POZYCJA",
            "**** BEGIN: DEKLARACJA_SKRYPTOW",
            "1,Widok",
            "**** END: DEKLARACJA_SKRYPTOW",
            "**** BEGIN: DODAJ_1_200", "SELECT 200", "**** END: DODAJ_1_200",
            "**** BEGIN: DODAJ_1", "SELECT 100", "**** END: DODAJ_1")
        Dim s As New Skrypty_SQL(plik, 4)
        Assert.True(s.tbl_initialized)
        Assert.Equal(1, s.tbl_wlasne_skrypty.Length)
        ' 150 lies in 100..199, so the first row's add script is returned. 200 falls in the second
        ' row. With True, 299, the inclusive upper bound, gives the restore name. 300 matches no
        ' row and gives "".
        Assert.Equal("DODAJ_1", s.znajdz_wersje_skryptu(False, 150, 1))
        Assert.Equal("DODAJ_1_200", s.znajdz_wersje_skryptu(False, 200, 1))
        Assert.Equal("PRZYWROC_1_200", s.znajdz_wersje_skryptu(True, 299, 1))
        Assert.Equal("", s.znajdz_wersje_skryptu(False, 300, 1))
        ' Only "SELECT 100" comes back, so the DODAJ_1_200 section before it is not read as
        ' DODAJ_1.
        Assert.Equal({"SELECT 100"}, s.ReadSqlScripts("DODAJ_1"))
        Directory.Delete(Path.GetDirectoryName(plik), True)
    End Sub

    <Fact>
    Public Sub GoDzieliTylkoNaWlasnejLinii()
        Dim plik = Trc(4, "**** BEGIN: A", "SELECT 'GOTOWKA' AS KATEGORIA", "GO", "SELECT 2", "**** END: A")
        ' "GOTOWKA" contains GO inside a line. Only the standalone GO line splits the script, and
        ' that line is dropped.
        Assert.Equal({"SELECT 'GOTOWKA' AS KATEGORIA", "SELECT 2"}, New CompressedFile(plik, 4).ReadSqlScript("A"))
        Directory.Delete(Path.GetDirectoryName(plik), True)
    End Sub

    <Fact>
    Public Sub KontrolkaZmieniaSieZFormatka()
        Using fm As New Windows.Forms.Form With {.Size = New Drawing.Size(300, 200)}
            Dim txt As New Windows.Forms.TextBox With {.Name = "txtA", .Multiline = True, .Location = New Drawing.Point(30, 20), .Size = New Drawing.Size(100, 50)}
            Dim btn As New Windows.Forms.Button With {.Name = "btnB", .Location = New Drawing.Point(200, 120), .Size = New Drawing.Size(60, 25)}
            fm.Controls.AddRange({txt, btn})
            Dim zmiana As New ChangeFormSizeLocation(fm)
            ' The form goes from 300x200 to 600x400. The txtA flags keep its location at 30,20 and
            ' double its size to 200x100. The btnB flags keep its size at 60x25 and double its
            ' location to 400,240.
            zmiana.AddControls({"txtA"}, False, False, True, True)
            zmiana.AddControls({"btnB"}, True, True, False, False)
            fm.Size = New Drawing.Size(600, 400)
            ' Resize_Form is called directly after the size change, so the result does not depend
            ' on a Resize event.
            zmiana.Resize_Form()
            Assert.Equal(New Drawing.Rectangle(30, 20, 200, 100), txt.Bounds)
            Assert.Equal(New Drawing.Rectangle(400, 240, 60, 25), btn.Bounds)
        End Using
    End Sub
End Class
