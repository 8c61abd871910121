' Example of the library's own jobs, on input it writes itself into a temp folder:
'   Example.exe [gt_version ...]          script archive: CompressedFile and Skrypty_SQL (default versions 150 250)
'   Example.exe --form [--resize-test]    form whose named controls follow its size: ChangeFormSizeLocation;
'                                          --resize-test resizes it itself, prints the bounds and closes
Module Program
    ''' <summary>
    ''' Compress writes this number as the archive's one-byte header, and Decompress returns -5
    ''' unless the header byte equals it, so both CompressedFile instances below must get the same
    ''' value.
    ''' </summary>
    Const NumerProgramu As Short = 4

    ' Two declaration sections, then the add and restore sections they name, batches separated by GO.
    ReadOnly PlikSkryptow() As String = {
        "-- Script archive of the example",
        "**** BEGIN: DEKLARACJA_SKRYPTOW",
        "1,View of goods by category",
        "**** END: DEKLARACJA_SKRYPTOW",
        "**** BEGIN: DEKLARACJA_SKRYPTOW_POZYCJA",
        "1,100,199,DODAJ_1_V1,PRZYWROC_1_V1",
        "1,200,299,DODAJ_1_V2,PRZYWROC_1_V2",
        "**** END: DEKLARACJA_SKRYPTOW_POZYCJA",
        "**** BEGIN: DODAJ_1_V1",
        "CREATE VIEW dbo.ralsaza_vKATEGORIA AS SELECT tw_Id, tw_Symbol FROM dbo.tw__Towar",
        "GO",
        "GRANT SELECT ON dbo.ralsaza_vKATEGORIA TO public",
        "**** END: DODAJ_1_V1",
        "**** BEGIN: PRZYWROC_1_V1",
        "DROP VIEW dbo.ralsaza_vKATEGORIA",
        "**** END: PRZYWROC_1_V1",
        "**** BEGIN: DODAJ_1_V2",
        "CREATE VIEW dbo.ralsaza_vKATEGORIA AS SELECT tw_Id, tw_Symbol, tw_Nazwa FROM dbo.tw__Towar",
        "GO",
        "GRANT SELECT ON dbo.ralsaza_vKATEGORIA TO public",
        "GO",
        "UPDATE dbo.ralsaza_konfiguracja SET konf_int1 = 2 WHERE konf_Id = 1",
        "**** END: DODAJ_1_V2",
        "**** BEGIN: PRZYWROC_1_V2",
        "DROP VIEW dbo.ralsaza_vKATEGORIA",
        "GO",
        "UPDATE dbo.ralsaza_konfiguracja SET konf_int1 = 0 WHERE konf_Id = 1",
        "**** END: PRZYWROC_1_V2"}

    Function Main(args() As String) As Integer
        ' If "--form" appears anywhere, the form demo runs and every other argument except
        ' "--resize-test" is ignored.
        If Array.IndexOf(args, "--form") >= 0 Then
            Formatka(Array.IndexOf(args, "--resize-test") >= 0)
            Return 0
        End If
        Dim wersje As New List(Of Integer)
        For Each a As String In args
            ' Each argument must be an integer; CInt throws on any other text.
            wersje.Add(CInt(a))
        Next
        ' Each default falls in one of the declared ranges: 150 is in 100 to 199 and 250 is in 200
        ' to 299.
        If wersje.Count = 0 Then wersje.AddRange({150, 250})
        Return Skrypty(wersje)
    End Function

    Function Skrypty(wersje As List(Of Integer)) As Integer
        ' A GUID-named folder keeps separate runs apart. It is removed with everything in it at
        ' the end.
        Dim katalog = Path.Combine(Path.GetTempPath(), "fenrerex-example-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(katalog)
        Dim plik = Path.Combine(katalog, "skrypty.sql")
        ' The exact text is kept so that it can be compared with the restored file after
        ' decompression.
        Dim tekst = String.Join(vbCrLf, PlikSkryptow) & vbCrLf
        File.WriteAllText(plik, tekst)
        Console.WriteLine("Script file: " & plik & " (" & New FileInfo(plik).Length & " bytes)")

        ' On success this writes skrypty.sql.trc beside the source; a nonzero result is one of
        ' CompressedFile's error codes.
        Dim rs = New CompressedFile(plik, NumerProgramu).Compress()
        If rs <> 0 Then Console.WriteLine("Compress failed: " & rs) : Return 1
        ' The plain file must be gone, because Decompress without overwrite returns -6 when its
        ' target already exists.
        File.Delete(plik)
        ' Opening the .trc makes the constructor read the header, which sets FileProgramNumer to
        ' the stored byte, 4.
        Dim trc As New CompressedFile(plik & ".trc", NumerProgramu)
        Console.WriteLine("Compressed:  " & trc.FileInfo.FullName & " (" & trc.FileInfo.Length & " bytes), program number " & trc.FileProgramNumer)

        Dim skrypty_sql As New Skrypty_SQL(trc.FileInfo.FullName, NumerProgramu)
        If Not skrypty_sql.tbl_initialized Then Console.WriteLine("Skrypty_SQL could not load the declarations") : Return 1
        For Each wersja In wersje
            Console.WriteLine("GT version " & wersja & ":")
            For Each skrypt In skrypty_sql.tbl_wlasne_skrypty
                For Each oryginalna In {False, True}
                    Dim sekcja = skrypty_sql.znajdz_wersje_skryptu(oryginalna, wersja, skrypt.Id)
                    Console.WriteLine("  script " & skrypt.Id & " """ & skrypt.ScriptName & """, " & If(oryginalna, "restore", "add") & ": " & If(sekcja = "", "(none for this version)", sekcja))
                    ' An empty name means no section is printed for this version, so there are no
                    ' batches to read.
                    If sekcja = "" Then Continue For
                    Dim nr = 0
                    For Each partia In skrypty_sql.ReadSqlScripts(sekcja)
                        nr += 1
                        Console.WriteLine("    batch " & nr & ": " & partia)
                    Next
                Next
            Next
        Next

        ' The decompressed name is the archive name with ".trc" removed, so this recreates plik.
        rs = trc.Decompress()
        ' This instance opens a file without the .trc extension, so FileCompressed is False and
        ' FileProgramNumer is -1.
        Dim jawny As New CompressedFile(plik, NumerProgramu)
        Console.WriteLine("Decompressed: " & plik & " (code " & rs & "), same as written: " & (File.ReadAllText(plik) = tekst) &
                          ", compressed " & jawny.FileCompressed & ", program number " & jawny.FileProgramNumer)
        Directory.Delete(katalog, True)
        Return If(rs = 0, 0, 1)
    End Function

    Sub Formatka(test As Boolean)
        ' ChangeFormSizeLocation takes 400x300 as its baseline when it is constructed, so every
        ' later size is scaled against it.
        Dim fm As New Form With {.Text = "ChangeFormSizeLocation", .StartPosition = FormStartPosition.Manual,
                                 .Location = New Point(0, 0), .Size = New Size(400, 300)}
        Dim txt As New TextBox With {.Name = "txtSkrypt", .Multiline = True, .Text = "Resize the form",
                                     .Location = New Point(10, 10), .Size = New Size(360, 190)}
        Dim lbl As New Label With {.Name = "lblWersja", .Text = "GT version 150",
                                   .Location = New Point(10, 215), .Size = New Size(200, 20)}
        Dim btn As New Button With {.Name = "btnZamknij", .Text = "Close",
                                    .Location = New Point(290, 210), .Size = New Size(80, 25)}
        fm.Controls.AddRange({txt, lbl, btn})

        Dim zmiana As New ChangeFormSizeLocation(fm)
        ' The text box stays in place and scales in both directions: at 600x450 it becomes
        ' 360*600/400 = 540 wide and 190*450/300 = 285 high.
        zmiana.AddControls({"txtSkrypt"}, False, False, True, True)
        ' The label keeps its X position and height. Y becomes 215*450/300 = 322.5, rounded down
        ' to 322, and the width becomes 300.
        zmiana.AddControls({"lblWersja"}, False, True, True, False)
        ' The button keeps its 80x25 size and moves to 290*1.5 = 435 and 210*1.5 = 315.
        zmiana.AddControls({"btnZamknij"}, True, True, False, False)
        ' Called without arguments, Resize_Form reads the form's current size.
        AddHandler fm.Resize, Sub() zmiana.Resize_Form()
        AddHandler btn.Click, Sub() fm.Close()
        If test Then
            ' Shown fires after the first display. Closing here ends Application.Run, so the test
            ' exits without user input.
            AddHandler fm.Shown, Sub()
                                     Granice(fm, "Form " & fm.Size.ToString() & ":")
                                     fm.Size = New Size(600, 450)
                                     Granice(fm, "Form " & fm.Size.ToString() & ":")
                                     fm.Close()
                                 End Sub
        End If
        Application.Run(fm)
    End Sub

    Sub Granice(fm As Form, tytul As String)
        Console.WriteLine(tytul)
        ' Only the form's direct child controls are listed.
        For Each c As Control In fm.Controls
            Console.WriteLine("  " & c.Name & " " & c.Bounds.ToString())
        Next
    End Sub
End Module
