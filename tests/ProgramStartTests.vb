''' <summary>The program starts, as a user starts it, to its main window on the stand-ins.</summary>
Public Class ProgramStartTests

    ''' <summary>
    ''' Builds the query text from kolumna and rekord for one configuration record of program 4;
    ''' Wartosc returns the first column of the first row.
    ''' </summary>
    Private Shared Function Konfiguracja(baza As String, rekord As Integer, kolumna As String) As Object
        Return Wartosc(baza, "SELECT " & kolumna & " FROM dbo.ralsaza_konfiguracja WHERE konf_prgId=4 AND konf_KonfId=" & rekord)
    End Function

    ''' <summary>
    ''' On a fresh database, the first start must show the database-choice window and write three
    ''' configuration records for program 4, with 338 in konf_money4 of record 2. The log table must
    ''' also exist and be empty, since the COUNT query fails on a missing table.
    ''' </summary>
    <Fact>
    Public Sub PierwszyStartZapisujeKonfiguracjeITworzyTabeleLogu()
        Using p = ProgramStart.Uruchom()
            Assert.Contains(p.Okna, Function(t) t.Contains("wybór bazy danych"))
            Assert.Equal(3, CInt(Wartosc(p.Baza, "SELECT COUNT(*) FROM dbo.ralsaza_konfiguracja WHERE konf_prgId=4")))
            Assert.Equal(338D, CDec(Konfiguracja(p.Baza, 2, "konf_money4")))
            Assert.Equal(0, CInt(Wartosc(p.Baza, "SELECT COUNT(*) FROM dbo.ralsaza_LogEcodZKFS")))
            Assert.DoesNotContain(p.Okna, Function(t) t.Contains("Uruchomiono nowszą wersję"))
            ' Both capitalisations are checked because String.Contains is case-sensitive.
            Assert.DoesNotContain(p.Okna, Function(t) t.Contains("błąd") OrElse t.Contains("Błąd"))
        End Using
    End Sub

    ''' <summary>
    ''' Record 2 is changed in the database between the two starts. Reading 7 back through
    ''' konf2.VInt5 after Ponownie proves the second start loaded the stored configuration instead
    ''' of writing new records, and the count staying at 3 shows nothing was duplicated.
    ''' </summary>
    <Fact>
    Public Sub DrugiStartCzytaKonfiguracjeINiePytaOBaze()
        Using p = ProgramStart.Uruchom()
            ' The update runs on its own connection, which is closed before the restart.
            Using c = Polaczenie(p.Baza), cmd As New SqlClient.SqlCommand("UPDATE dbo.ralsaza_konfiguracja SET konf_int5=7 WHERE konf_prgId=4 AND konf_KonfId=2", c)
                cmd.ExecuteNonQuery()
            End Using
            p.Ponownie()
            Assert.DoesNotContain(p.Okna, Function(t) t.Contains("wybór bazy danych"))
            Assert.Contains(p.Okna, Function(t) t.Contains("Logowanie operatora"))
            Assert.Equal(7, CType(p.Pole("konf2"), fenrerex.Wspolne_RALSAZA.Konfiguracja_RALSAZA).VInt5)
            Assert.Equal(3, CInt(Wartosc(p.Baza, "SELECT COUNT(*) FROM dbo.ralsaza_konfiguracja WHERE konf_prgId=4")))
            Assert.Equal("Zalogowano: Szef", CType(p.Pole("lb_status"), ToolStripStatusLabel).Text)
        End Using
    End Sub

    ''' <summary>
    ''' Without a licence, the Demo flag is set and the lb_werDemo label is shown.
    ''' </summary>
    <Fact>
    Public Sub ProgramBezLicencjiDzialaJakoDemo()
        Using p = ProgramStart.Uruchom()
            Assert.True(CBool(p.Pole("Demo")))
            Assert.True(CType(p.Pole("lb_werDemo"), Label).Visible)
        End Using
    End Sub

    <Fact>
    Public Sub OknoGlowneMaPrzyciskiTrybowIZamowieniaOdKlienta()
        Using p = ProgramStart.Uruchom()
            Assert.True(p.Form1.Visible)
            Assert.True(CType(p.Pole("RB_ZK_IN"), RadioButton).Checked)
            ' All eight mode buttons must be visible before any is clicked.
            For Each rb In {"RB_ZK_IN", "RB_ZK_POTW_OUT", "RB_FS_OUT", "RB_KFS_OUT", "RB_AW_Wysylka", "RB_ZD_OUT", "RB_FZ_IN", "RB_KFZ_IN"}
                Assert.True(CType(p.Pole(rb), RadioButton).Visible, rb)
            Next
            Assert.Equal("Zalogowano: Szef", CType(p.Pole("lb_status"), ToolStripStatusLabel).Text)
            ' The click list is the first list rotated by one: RB_ZK_IN, already checked, is
            ' clicked last. Each click therefore changes the mode, and the form ends back in its
            ' starting mode.
            For Each rb In {"RB_ZK_POTW_OUT", "RB_FS_OUT", "RB_KFS_OUT", "RB_AW_Wysylka", "RB_ZD_OUT", "RB_FZ_IN", "RB_KFZ_IN", "RB_ZK_IN"}
                p.Kliknij(rb)   ' each mode's grid layout
                Assert.True(CType(p.Pole(rb), RadioButton).Checked, rb)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub StartPrzenosiStarePlikiXmlDoArchiwum()
        Using p = ProgramStart.Uruchom()
            ' With konf_int8 set to 3, the restart must move the file dated ten days back and
            ' leave the one written just now.
            Using c = Polaczenie(p.Baza), cmd As New SqlClient.SqlCommand("UPDATE dbo.ralsaza_konfiguracja SET konf_int8=3 WHERE konf_prgId=4 AND konf_KonfId=2", c)
                cmd.ExecuteNonQuery()
            End Using
            Dim zk = Path.Combine(p.Katalog, "ZK"), dawno = Date.Now.AddDays(-10)
            File.WriteAllText(Path.Combine(zk, "stary.xml"), "<a/>")
            File.SetLastWriteTime(Path.Combine(zk, "stary.xml"), dawno)
            File.WriteAllText(Path.Combine(zk, "nowy.xml"), "<a/>")
            p.Ponownie()
            ' The archive subfolder is named after the year and month of the old file's write
            ' time, under the folder spelled Archiuwm.
            Assert.True(File.Exists(Path.Combine(zk, "Archiuwm", dawno.ToString("yyyy-MM"), "stary.xml")))
            Assert.False(File.Exists(Path.Combine(zk, "stary.xml")))
            Assert.True(File.Exists(Path.Combine(zk, "nowy.xml")))
        End Using
    End Sub

    <Fact>
    Public Sub StartPokazujeNowaWersjeZManifestu()
        Using p = ProgramStart.Uruchom()
            Assert.False(CType(p.Pole("pic_NowaWersja"), PictureBox).Visible)
            Dim manifest = Path.Combine(p.Katalog, "ZENTALIO.xml")
            File.WriteAllText(manifest, "<AktualneWersje><Program Nazwa=""ZENTALIO""><Wersja>339</Wersja><Pliki><Plik>zentalio.exe</Plik></Pliki></Program></AktualneWersje>")
            ' The manifest path reaches the program through RALSAZA_UPDATE_MANIFEST, which is set
            ' before the restart. The icon must be hidden before the manifest exists and visible
            ' after.
            Environment.SetEnvironmentVariable("RALSAZA_UPDATE_MANIFEST", manifest)
            p.Ponownie()
            Assert.True(CType(p.Pole("pic_NowaWersja"), PictureBox).Visible)
        End Using
    End Sub
End Class
