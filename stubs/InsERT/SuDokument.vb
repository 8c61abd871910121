' Stands in for the ERP's API (namespace InsERT): a document of the ERP (order, invoice,
' correction ...), kept in dok__Dokument with its lines in dok_Pozycja and its VAT summary in
' dok_Vat of the SQL Server stand-in's database.
'   dok_Typ: 1 FZ, 2 FS, 5 KFZ, 6 KFS, 11 WZ, 15 ZD, 16 ZK. NumerPelny is "<symbol> <n>/<year>",
'   numbered per type and year of the issue date.
'   Header values the database may hold as NULL come back as DBNull (ids, dates, texts), except
'   Uwagi: the callers read it as text (CStr, String parameters), so NULL comes back as "".
'   A line's quantity IloscJm is in the line's unit Jm; dok_Pozycja.ob_Ilosc holds it, and Ilosc
'   is it in the product's basic unit (times tw_JednMiary.jm_Przelicznik). Prices are per Jm.
'   Corrections (KFZ, KFS): each line holds the values before and after (...PoKorekcie); the
'   VAT summary has three rows per rate: before, the correction (difference), after; the
'   document's values are the correction's.
Namespace InsERT

    Public Enum SubiektDokumentStatusEnum
        ' 0 and 3 are the other states the program writes as numbers.
        gtaSubiektDokumentStatusWywolany = 1
    End Enum

    Public Enum KontrolaRezerwacjiTowaruEnum
        gtaKontrolaRezerwacjiPomin
    End Enum

    Public Class SuDokument
        Private ReadOnly mSesja As Sesja
        Private mId As Object = DBNull.Value
        Private ReadOnly mTyp As Integer
        Private ReadOnly mPodtyp As Integer
        Private mPodtytul As Object = DBNull.Value
        Private mNumerPelny As Object = DBNull.Value
        Private mNr As Object = DBNull.Value
        Private mMagId As Object = DBNull.Value
        Private mWystawil As Object = DBNull.Value
        Private mOperatorId As Object = DBNull.Value
        Private mRodzajOperacjiVat As Integer = 0
        Private mWalutaKurs As Decimal = 1D
        Private mCenyKurs As Decimal = 1D
        Private mWalutaDataKursu As Object = DBNull.Value
        Private mDataMag As Object = DBNull.Value
        Private mDoDokId As Object = DBNull.Value
        Private mKatId As Object = DBNull.Value
        Private mStawki As List(Of DataRow)
        Friend ReadOnly Linie As New List(Of SuPozycja)
        Friend ReadOnly Vaty As New List(Of SuVat)
        Private ReadOnly mPozycje As SuPozycje
        Private ReadOnly mPozycjeVat As SuPozycjeVat
        Private ReadOnly mBrakujace As New SuPozycjeBrakujace

        Public Property NumerOryginalny As Object = DBNull.Value
        Public Property KontrahentId As Object = DBNull.Value
        Public Property OdbiorcaId As Object = DBNull.Value
        Public Property DataWystawienia As Date = Date.Today
        Public Property DataOtrzymania As Object = DBNull.Value
        Public Property DataZakonczeniaDostawy As Object = DBNull.Value
        Public Property TerminRealizacji As Object = DBNull.Value
        Public Property Uwagi As Object = ""
        Public Property WalutaSymbol As String = "PLN"
        Public Property KursCenyDataKursu As Object = DBNull.Value
        Public Property PoziomCenyId As Object = DBNull.Value
        Public Property RabatProcent As Decimal = 0D
        Public Property Rezerwacja As Boolean = False
        Public Property AutoPrzeliczanie As Boolean = True
        Public Property VatLiczonyAutomatycznie As Boolean = True
        Public Property StatusDokumentu As SubiektDokumentStatusEnum = CType(0, SubiektDokumentStatusEnum)
        Public Property PodzielonaPlatnosc As Boolean = False
        Public Property DoDokumentuNumerPelny As Object = DBNull.Value
        Public Property DoDokumentuDataWystawienia As Object = DBNull.Value
        Public Property PlatnoscGotowkaKwota As Decimal = 0D
        Public Property PlatnoscKartaKwota As Decimal = 0D
        Public Property PlatnoscKredytKwota As Decimal = 0D
        Public Property PlatnoscPrzelewKwota As Decimal = 0D
        Public Property PlatnoscRatyKwota As Decimal = 0D
        Public Property PlatnoscKartaId As Object = DBNull.Value
        Public Property PlatnoscKredytId As Object = DBNull.Value
        Public Property PlatnoscRatyId As Object = DBNull.Value
        Public Property PlatnoscKredytTermin As Object = DBNull.Value

        ''' <summary>A new document of the session: the session's warehouse and operator.</summary>
        Friend Sub New(ByVal s As Sesja, ByVal Typ As Integer, ByVal Podtyp As Integer)
            mSesja = s
            mTyp = Typ
            mPodtyp = Podtyp
            mMagId = s.MagazynId
            mWystawil = s.OperatorNazwa
            mOperatorId = s.OperatorId
            mPozycje = New SuPozycje(Me)
            mPozycjeVat = New SuPozycjeVat(Me)
        End Sub

        Friend ReadOnly Property Sesja As Sesja
            Get
                Return mSesja
            End Get
        End Property

        ''' <summary>KFZ and KFS: lines with values before and after the correction.</summary>
        Friend ReadOnly Property Korekta As Boolean
            Get
                Return mTyp = 5 OrElse mTyp = 6
            End Get
        End Property

        ''' <summary>Purchase documents (FZ, KFZ, ZD) take the product's purchase VAT rate.</summary>
        Friend ReadOnly Property Zakupowy As Boolean
            Get
                Return mTyp = 1 OrElse mTyp = 5 OrElse mTyp = 15
            End Get
        End Property

        ''' <summary>
        ''' The row of sl_StawkaVAT (vat_Id, vat_Symbol, vat_Stawka) of a rate given by its id (a
        ''' number) or its symbol (a string, e.g. "zw").
        ''' </summary>
        Friend Function Stawka(ByVal IdLubSymbol As Object) As DataRow
            If mStawki Is Nothing Then
                mStawki = New List(Of DataRow)
                For Each r As DataRow In mSesja.Tabela("SELECT vat_Id, vat_Symbol, vat_Stawka FROM dbo.sl_StawkaVAT ORDER BY vat_Pozycja, vat_Id").Rows
                    mStawki.Add(r)
                Next
            End If
            For Each r As DataRow In mStawki
                If TypeOf IdLubSymbol Is String Then
                    If String.Equals(CStr(r("vat_Symbol")), CStr(IdLubSymbol), StringComparison.OrdinalIgnoreCase) Then Return r
                ElseIf CInt(r("vat_Id")) = CInt(IdLubSymbol) Then
                    Return r
                End If
            Next
            Throw New Exception("Brak stawki VAT " & IdLubSymbol.ToString & ".")
        End Function

        Public ReadOnly Property Aplikacja As Navireo
            Get
                Return mSesja.Aplikacja
            End Get
        End Property

        Public ReadOnly Property Identyfikator As Object
            Get
                Return mId
            End Get
        End Property

        Public ReadOnly Property Typ As Integer
            Get
                Return mTyp
            End Get
        End Property

        Public ReadOnly Property Podtyp As Integer
            Get
                Return mPodtyp
            End Get
        End Property

        Public ReadOnly Property Podtytul As Object
            Get
                Return mPodtytul
            End Get
        End Property

        Public ReadOnly Property NumerPelny As Object
            Get
                Return mNumerPelny
            End Get
        End Property

        Public ReadOnly Property DataMagazynowa As Object
            Get
                Return mDataMag
            End Get
        End Property

        Public ReadOnly Property Wystawil As Object
            Get
                Return mWystawil
            End Get
        End Property

        Public ReadOnly Property MagazynNadawczyId As Object
            Get
                Return mMagId
            End Get
        End Property

        Public ReadOnly Property TransakcjaRodzajOperacjiVat As Integer
            Get
                Return mRodzajOperacjiVat
            End Get
        End Property

        Public ReadOnly Property WalutaDataKursu As Object
            Get
                Return mWalutaDataKursu
            End Get
        End Property

        Public ReadOnly Property DoDokumentuId As Object
            Get
                Return mDoDokId
            End Get
        End Property

        Public ReadOnly Property Pozycje As SuPozycje
            Get
                Return mPozycje
            End Get
        End Property

        Public ReadOnly Property PozycjeVat As SuPozycjeVat
            Get
                Return mPozycjeVat
            End Get
        End Property

        Public ReadOnly Property PozycjeBrakujace As SuPozycjeBrakujace
            Get
                Return mBrakujace
            End Get
        End Property

        ' The document's values are the sums of its VAT summary (of the correction rows on a
        ' correction).
        Private Function Suma(ByVal Pole As Func(Of SuVat, Decimal)) As Decimal
            Dim s As Decimal = 0D
            For Each v As SuVat In Vaty
                If v.Rodzaj = 0 OrElse v.Rodzaj = 2 Then s += Pole(v)
            Next
            Return s
        End Function

        Public ReadOnly Property WartoscNetto As Decimal
            Get
                Return Suma(Function(v) v.WartoscNetto)
            End Get
        End Property

        Public ReadOnly Property WartoscVat As Decimal
            Get
                Return Suma(Function(v) v.WartoscVat)
            End Get
        End Property

        Public ReadOnly Property WartoscBrutto As Decimal
            Get
                Return Suma(Function(v) v.WartoscBrutto)
            End Get
        End Property

        ''' <summary>
        ''' Takes the customer's parameters from its card: the price level (kh__Kontrahent.kh_Cena).
        ''' </summary>
        Public Sub PobierzParametryKontrahenta()
            If IsDBNull(KontrahentId) Then Throw New Exception("Nie wybrano kontrahenta dokumentu.")
            Dim dt As DataTable = mSesja.Tabela("SELECT kh_Cena FROM dbo.kh__Kontrahent WHERE kh_Id=@id", "@id", KontrahentId)
            If dt.Rows.Count = 0 Then Throw New Exception("Brak kontrahenta o identyfikatorze " & KontrahentId.ToString & ".")
            If Not IsDBNull(dt.Rows(0)("kh_Cena")) Then PoziomCenyId = CInt(dt.Rows(0)("kh_Cena"))
        End Sub

        ''' <summary>The database keeps no exchange rates, so the rate stays as it is.</summary>
        Public Sub PobierzKursWalutyWgParametrow()
        End Sub

        ''' <summary>The database keeps no exchange rates, so the price rate stays as it is.</summary>
        Public Sub PobierzKursCenyWgParametrow()
        End Sub

        ''' <summary>
        ''' Recomputes the VAT summary from the lines and the rates of sl_StawkaVAT (unless
        ''' VatLiczonyAutomatycznie is off, when the summary stays as set), then puts what the
        ''' other payment forms leave of the gross value on credit.
        ''' </summary>
        Public Sub Przelicz()
            If VatLiczonyAutomatycznie Then
                Dim Nowe As New List(Of SuVat)
                Dim Stawki As New List(Of Integer)
                For Each p As SuPozycja In Linie
                    If Not IsDBNull(p.VatId) AndAlso Not Stawki.Contains(CInt(p.VatId)) Then Stawki.Add(CInt(p.VatId))
                    If Korekta Then
                        Dim pk As SuPozycjaKorekty = CType(p, SuPozycjaKorekty)
                        If Not IsDBNull(pk.VatIdPoKorekcie) AndAlso Not Stawki.Contains(CInt(pk.VatIdPoKorekcie)) Then Stawki.Add(CInt(pk.VatIdPoKorekcie))
                    End If
                Next
                For Each id As Integer In Stawki
                    Dim NettoPrzed As Decimal = 0D, NettoPo As Decimal = 0D
                    For Each p As SuPozycja In Linie
                        If Not IsDBNull(p.VatId) AndAlso CInt(p.VatId) = id Then NettoPrzed += p.WartoscNettoPoRabacie
                        If Korekta Then
                            Dim pk As SuPozycjaKorekty = CType(p, SuPozycjaKorekty)
                            If Not IsDBNull(pk.VatIdPoKorekcie) AndAlso CInt(pk.VatIdPoKorekcie) = id Then NettoPo += pk.WartoscNettoPoRabaciePoKorekcie
                        End If
                    Next
                    If Korekta Then
                        Dim Przed As SuVat = NowyVat(id, 1, NettoPrzed)
                        Dim Po As SuVat = NowyVat(id, 3, NettoPo)
                        Dim Kor As SuVat = NowyVat(id, 2, 0D)
                        Kor.WartoscNetto = Po.WartoscNetto - Przed.WartoscNetto
                        Kor.WartoscVat = Po.WartoscVat - Przed.WartoscVat
                        Kor.WartoscBrutto = Po.WartoscBrutto - Przed.WartoscBrutto
                        Nowe.Add(Przed) : Nowe.Add(Kor) : Nowe.Add(Po)
                    Else
                        Nowe.Add(NowyVat(id, 0, NettoPrzed))
                    End If
                Next
                Vaty.Clear()
                Vaty.AddRange(Nowe)
            End If
            PlatnoscKredytKwota = WartoscBrutto - PlatnoscGotowkaKwota - PlatnoscKartaKwota - PlatnoscPrzelewKwota - PlatnoscRatyKwota
        End Sub

        Private Function NowyVat(ByVal VatId As Integer, ByVal Rodzaj As Integer, ByVal Netto As Decimal) As SuVat
            Dim r As DataRow = Stawka(VatId)
            Dim v As New SuVat(VatId, CStr(r("vat_Symbol")), CDec(r("vat_Stawka")), Rodzaj)
            v.WartoscNetto = Netto
            v.WartoscVat = SuPozycja.KwotaVat(Netto, v.VatProcent)
            v.WartoscBrutto = v.WartoscNetto + v.WartoscVat
            Return v
        End Function

        ''' <summary>
        ''' Checks the document as Zapisz would, without writing: the customer exists, there are
        ''' lines, each line's product exists and has a VAT rate, and a correction's lines give a
        ''' reason when su_Parametr requires it.
        ''' </summary>
        Public Sub ZapiszSymulacja()
            Using c As SqlConnection = mSesja.Polacz()
                Sprawdz(c, Nothing)
            End Using
        End Sub

        Private Sub Sprawdz(ByVal c As SqlConnection, ByVal t As SqlTransaction)
            If IsDBNull(KontrahentId) Then Throw New Exception("Nie wybrano kontrahenta dokumentu.")
            If IsDBNull(Sesja.Wartosc(c, t, "SELECT kh_Id FROM dbo.kh__Kontrahent WHERE kh_Id=@id", "@id", KontrahentId)) Then
                Throw New Exception("Brak kontrahenta o identyfikatorze " & KontrahentId.ToString & ".")
            End If
            If Not IsDBNull(OdbiorcaId) AndAlso IsDBNull(Sesja.Wartosc(c, t, "SELECT kh_Id FROM dbo.kh__Kontrahent WHERE kh_Id=@id", "@id", OdbiorcaId)) Then
                Throw New Exception("Brak odbiorcy o identyfikatorze " & OdbiorcaId.ToString & ".")
            End If
            If Linie.Count = 0 Then Throw New Exception("Dokument nie zawiera pozycji.")
            Dim Przyczyna As Boolean = False
            If Korekta Then
                Dim w As Object = Sesja.Wartosc(c, t, "SELECT su_WymagajPrzyczynyKorekty FROM dbo.su_Parametr WHERE su_Id=1")
                Przyczyna = Not IsDBNull(w) AndAlso CBool(w)
            End If
            For Each p As SuPozycja In Linie
                If Not p.UslugaJednorazowa AndAlso (IsDBNull(p.TowarId) OrElse IsDBNull(Sesja.Wartosc(c, t, "SELECT tw_Id FROM dbo.tw__Towar WHERE tw_Id=@id", "@id", p.TowarId))) Then
                    Throw New Exception("Pozycja " & p.Lp.ToString & ": brak towaru w bazie danych.")
                End If
                If IsDBNull(p.VatId) Then Throw New Exception("Pozycja " & p.Lp.ToString & ": nie podano stawki VAT.")
                If Przyczyna AndAlso IsDBNull(CType(p, SuPozycjaKorekty).PrzyczynaKorektyId) Then
                    Throw New Exception("Pozycja " & p.Lp.ToString & ": nie podano przyczyny korekty.")
                End If
            Next
        End Sub

        Private Shared Function SymbolTypu(ByVal Typ As Integer) As String
            Select Case Typ
                Case 1 : Return "FZ"
                Case 2 : Return "FS"
                Case 5 : Return "KFZ"
                Case 6 : Return "KFS"
                Case 11 : Return "WZ"
                Case 15 : Return "ZD"
                Case 16 : Return "ZK"
                Case Else : Return "DOK"
            End Select
        End Function

        ''' <summary>
        ''' Saves the document: a new one gets its id and its number (per type and year), and the
        ''' addresses of the customer and the recipient as they stand now (adr_Historia); its lines
        ''' and VAT summary are written anew.
        ''' </summary>
        Public Sub Zapisz()
            If AutoPrzeliczanie AndAlso VatLiczonyAutomatycznie Then Przelicz()
            Using c As SqlConnection = mSesja.Polacz()
                Using t As SqlTransaction = c.BeginTransaction()
                    Sprawdz(c, t)
                    If IsDBNull(mDataMag) AndAlso mTyp <> 15 AndAlso mTyp <> 16 Then mDataMag = DataWystawienia
                    Dim Nowy As Boolean = IsDBNull(mId)
                    Dim Id As Integer
                    If Nowy Then
                        Id = Sesja.NoweId(c, t, "dok__Dokument", "dok_Id")
                        Dim Rok As Integer = DataWystawienia.Year
                        Dim Max As Object = Sesja.Wartosc(c, t, "SELECT MAX(dok_Nr) FROM dbo.dok__Dokument WHERE dok_Typ=@t AND dok_DataWyst>=@od AND dok_DataWyst<@do",
                                                          "@t", mTyp, "@od", New Date(Rok, 1, 1), "@do", New Date(Rok + 1, 1, 1))
                        mNr = If(IsDBNull(Max), 1, CInt(Max) + 1)
                        mNumerPelny = SymbolTypu(mTyp) & " " & mNr.ToString & "/" & Rok.ToString
                        If IsDBNull(mPodtytul) Then mPodtytul = ""
                    Else
                        Id = CInt(mId)
                        Sesja.Wykonaj(c, t, "DELETE FROM dbo.dok__Dokument WHERE dok_Id=@id", "@id", Id)
                        Sesja.Wykonaj(c, t, "DELETE FROM dbo.dok_Pozycja WHERE ob_DokId=@id", "@id", Id)
                        Sesja.Wykonaj(c, t, "DELETE FROM dbo.dok_Vat WHERE dv_DokId=@id", "@id", Id)
                    End If
                    Dim PlatnikAdr As Object = AdresHistoria(c, t, KontrahentId)
                    Dim OdbiorcaAdr As Object = AdresHistoria(c, t, OdbiorcaId)

                    Sesja.Wykonaj(c, t, "INSERT INTO dbo.dok__Dokument (dok_Id, dok_Typ, dok_Podtyp, dok_Podtytul, dok_MagId, dok_Nr, dok_NrPelny, dok_NrPelnyOryg, " &
                        "dok_DoDokId, dok_DoDokNrPelny, dok_DoDokDataWyst, dok_DataWyst, dok_DataMag, dok_DataOtrzym, dok_DataZakonczenia, dok_TerminRealizacji, " &
                        "dok_PlatnikId, dok_PlatnikAdreshId, dok_OdbiorcaId, dok_OdbiorcaAdreshId, dok_PersonelId, dok_Wystawil, dok_Status, dok_KatId, dok_Uwagi, " &
                        "dok_RodzajOperacjiVat, dok_Waluta, dok_WalutaKurs, dok_WalutaDataKursu, dok_CenyPoziom, dok_CenyKurs, dok_CenyDataKursu, dok_Rabat, dok_Rezerwacja, " &
                        "dok_WartNetto, dok_WartVat, dok_WartBrutto, dok_KwWartosc, dok_KwGotowka, dok_KwKarta, dok_KwKredyt, dok_KwPrzelew, dok_KwRaty, " &
                        "dok_KartaId, dok_KredytId, dok_RatyId, dok_PlatTermin, dok_MechanizmPodzielonejPlatnosci) VALUES (" &
                        "@id, @typ, @podtyp, @podtytul, @mag, @nr, @nrp, @nro, @dodok, @dodoknr, @dodokdata, @dw, @dm, @dotrz, @dzak, @term, " &
                        "@pl, @pladr, @odb, @odbadr, @pers, @wyst, @status, @kat, @uwagi, @rov, @wal, @walkurs, @waldata, @cp, @ckurs, @cdata, @rabat, @rez, " &
                        "@netto, @vat, @brutto, @kw, @got, @karta, @kredyt, @przelew, @raty, @kartaid, @kredytid, @ratyid, @termin, @mpp)",
                        "@id", Id, "@typ", mTyp, "@podtyp", mPodtyp, "@podtytul", mPodtytul, "@mag", mMagId, "@nr", mNr, "@nrp", mNumerPelny,
                        "@nro", Sesja.TekstLubNull(NumerOryginalny), "@dodok", mDoDokId, "@dodoknr", Sesja.TekstLubNull(DoDokumentuNumerPelny),
                        "@dodokdata", Sesja.DataLubNull(DoDokumentuDataWystawienia), "@dw", DataWystawienia, "@dm", Sesja.DataLubNull(mDataMag),
                        "@dotrz", Sesja.DataLubNull(DataOtrzymania), "@dzak", Sesja.DataLubNull(DataZakonczeniaDostawy), "@term", Sesja.DataLubNull(TerminRealizacji),
                        "@pl", Sesja.IdLubNull(KontrahentId), "@pladr", PlatnikAdr, "@odb", Sesja.IdLubNull(OdbiorcaId), "@odbadr", OdbiorcaAdr,
                        "@pers", mOperatorId, "@wyst", mWystawil, "@status", CInt(StatusDokumentu), "@kat", mKatId, "@uwagi", Sesja.TekstLubNull(Uwagi),
                        "@rov", mRodzajOperacjiVat, "@wal", WalutaSymbol, "@walkurs", mWalutaKurs, "@waldata", mWalutaDataKursu,
                        "@cp", Sesja.IdLubNull(PoziomCenyId), "@ckurs", mCenyKurs, "@cdata", Sesja.DataLubNull(KursCenyDataKursu), "@rabat", RabatProcent, "@rez", Rezerwacja,
                        "@netto", WartoscNetto, "@vat", WartoscVat, "@brutto", WartoscBrutto, "@kw", WartoscBrutto,
                        "@got", PlatnoscGotowkaKwota, "@karta", PlatnoscKartaKwota, "@kredyt", PlatnoscKredytKwota, "@przelew", PlatnoscPrzelewKwota, "@raty", PlatnoscRatyKwota,
                        "@kartaid", Sesja.IdLubNull(PlatnoscKartaId), "@kredytid", Sesja.IdLubNull(PlatnoscKredytId), "@ratyid", Sesja.IdLubNull(PlatnoscRatyId),
                        "@termin", Sesja.DataLubNull(PlatnoscKredytTermin), "@mpp", PodzielonaPlatnosc)

                    If Linie.Count > 0 Then
                        Dim ObId As Integer = Sesja.NoweId(c, t, "dok_Pozycja", "ob_Id", Linie.Count)
                        For Each p As SuPozycja In Linie
                            p.Zapisz(c, t, ObId, Id)
                            ObId += 1
                        Next
                    End If
                    If Vaty.Count > 0 Then
                        Dim DvId As Integer = Sesja.NoweId(c, t, "dok_Vat", "dv_Id", Vaty.Count)
                        For i As Integer = 0 To Vaty.Count - 1
                            Dim v As SuVat = Vaty(i)
                            Sesja.Wykonaj(c, t, "INSERT INTO dbo.dok_Vat (dv_Id, dv_DokId, dv_Lp, dv_Rodzaj, dv_VatId, dv_VatProc, dv_WartNetto, dv_WartVat, dv_WartBrutto) " &
                                              "VALUES (@id, @dok, @lp, @rodz, @vat, @proc, @n, @v, @b)",
                                              "@id", DvId + i, "@dok", Id, "@lp", i + 1, "@rodz", v.Rodzaj, "@vat", v.VatId, "@proc", v.VatProcent,
                                              "@n", v.WartoscNetto, "@v", v.WartoscVat, "@b", v.WartoscBrutto)
                        Next
                    End If
                    t.Commit()
                    mId = Id
                End Using
            End Using
        End Sub

        ''' <summary>A copy of the customer's main address as it stands now; its adr_Historia id.</summary>
        Private Shared Function AdresHistoria(ByVal c As SqlConnection, ByVal t As SqlTransaction, ByVal KhId As Object) As Object
            If IsDBNull(KhId) Then Return DBNull.Value
            Dim a As DataTable = Sesja.Tabela(c, t, "SELECT adr_Id, adr_Symbol, adr_Nazwa, adr_NazwaPelna, adr_Adres, adr_Ulica, adr_NrDomu, adr_NrLokalu, adr_Kod, adr_Miejscowosc, adr_IdPanstwo, adr_NIP " &
                                             "FROM dbo.adr__Ewid WHERE adr_IdObiektu=@id AND adr_TypAdresu=1", "@id", KhId)
            If a.Rows.Count = 0 Then Return DBNull.Value
            Dim r As DataRow = a.Rows(0)
            Dim Id As Integer = Sesja.NoweId(c, t, "adr_Historia", "adrh_Id")
            Sesja.Wykonaj(c, t, "INSERT INTO dbo.adr_Historia (adrh_Id, adrh_IdAdresu, adrh_Symbol, adrh_Nazwa, adrh_NazwaPelna, adrh_Adres, adrh_Ulica, adrh_NrDomu, adrh_NrLokalu, adrh_Kod, adrh_Miejscowosc, adrh_IdPanstwo, adrh_NIP) " &
                              "VALUES (@id, @a, @s, @n, @np, @adr, @u, @nd, @nl, @k, @m, @p, @nip)",
                              "@id", Id, "@a", r("adr_Id"), "@s", r("adr_Symbol"), "@n", r("adr_Nazwa"), "@np", r("adr_NazwaPelna"), "@adr", r("adr_Adres"),
                              "@u", r("adr_Ulica"), "@nd", r("adr_NrDomu"), "@nl", r("adr_NrLokalu"), "@k", r("adr_Kod"), "@m", r("adr_Miejscowosc"),
                              "@p", r("adr_IdPanstwo"), "@nip", r("adr_NIP"))
            Return Id
        End Function

        ''' <summary>Loads a saved document with its lines and VAT summary.</summary>
        Friend Shared Function Wczytaj(ByVal s As Sesja, ByVal Id As Integer) As SuDokument
            Dim Nag As DataTable, Poz As DataTable, Vat As DataTable
            Using c As SqlConnection = s.Polacz()
                Nag = Sesja.Tabela(c, Nothing, "SELECT * FROM dbo.dok__Dokument WHERE dok_Id=@id", "@id", Id)
                If Nag.Rows.Count = 0 Then Throw New Exception("Brak dokumentu o identyfikatorze " & Id.ToString & " w bazie danych.")
                Poz = Sesja.Tabela(c, Nothing, "SELECT P.*, T.tw_Nazwa, J.jm_Przelicznik FROM dbo.dok_Pozycja P LEFT JOIN dbo.tw__Towar T ON T.tw_Id=P.ob_TowId " &
                                   "LEFT JOIN dbo.tw_JednMiary J ON J.jm_IdTowar=P.ob_TowId AND J.jm_IdJednMiary=P.ob_Jm WHERE P.ob_DokId=@id ORDER BY P.ob_Lp", "@id", Id)
                Vat = Sesja.Tabela(c, Nothing, "SELECT V.*, S.vat_Symbol FROM dbo.dok_Vat V LEFT JOIN dbo.sl_StawkaVAT S ON S.vat_Id=V.dv_VatId WHERE V.dv_DokId=@id ORDER BY V.dv_Lp", "@id", Id)
            End Using
            Dim r As DataRow = Nag.Rows(0)
            Dim d As New SuDokument(s, CInt(r("dok_Typ")), CInt(r("dok_Podtyp")))
            d.mId = CInt(r("dok_Id"))
            d.mPodtytul = r("dok_Podtytul")
            d.mMagId = r("dok_MagId")
            d.mNr = r("dok_Nr")
            d.mNumerPelny = r("dok_NrPelny")
            d.NumerOryginalny = r("dok_NrPelnyOryg")
            d.mDoDokId = r("dok_DoDokId")
            d.DoDokumentuNumerPelny = r("dok_DoDokNrPelny")
            d.DoDokumentuDataWystawienia = r("dok_DoDokDataWyst")
            d.DataWystawienia = CDate(r("dok_DataWyst"))
            d.mDataMag = r("dok_DataMag")
            d.DataOtrzymania = r("dok_DataOtrzym")
            d.DataZakonczeniaDostawy = r("dok_DataZakonczenia")
            d.TerminRealizacji = r("dok_TerminRealizacji")
            d.KontrahentId = r("dok_PlatnikId")
            d.OdbiorcaId = r("dok_OdbiorcaId")
            d.mOperatorId = r("dok_PersonelId")
            d.mWystawil = r("dok_Wystawil")
            d.StatusDokumentu = CType(CInt(r("dok_Status")), SubiektDokumentStatusEnum)
            d.mKatId = r("dok_KatId")
            d.Uwagi = Sesja.Tekst(r("dok_Uwagi"))
            d.mRodzajOperacjiVat = CInt(r("dok_RodzajOperacjiVat"))
            d.WalutaSymbol = Sesja.Tekst(r("dok_Waluta"))
            d.mWalutaKurs = Sesja.Kwota(r("dok_WalutaKurs"))
            d.mWalutaDataKursu = r("dok_WalutaDataKursu")
            d.PoziomCenyId = r("dok_CenyPoziom")
            d.mCenyKurs = Sesja.Kwota(r("dok_CenyKurs"))
            d.KursCenyDataKursu = r("dok_CenyDataKursu")
            d.RabatProcent = Sesja.Kwota(r("dok_Rabat"))
            d.Rezerwacja = CBool(r("dok_Rezerwacja"))
            d.PlatnoscGotowkaKwota = Sesja.Kwota(r("dok_KwGotowka"))
            d.PlatnoscKartaKwota = Sesja.Kwota(r("dok_KwKarta"))
            d.PlatnoscKredytKwota = Sesja.Kwota(r("dok_KwKredyt"))
            d.PlatnoscPrzelewKwota = Sesja.Kwota(r("dok_KwPrzelew"))
            d.PlatnoscRatyKwota = Sesja.Kwota(r("dok_KwRaty"))
            d.PlatnoscKartaId = r("dok_KartaId")
            d.PlatnoscKredytId = r("dok_KredytId")
            d.PlatnoscRatyId = r("dok_RatyId")
            d.PlatnoscKredytTermin = r("dok_PlatTermin")
            d.PodzielonaPlatnosc = CBool(r("dok_MechanizmPodzielonejPlatnosci"))
            For Each p As DataRow In Poz.Rows
                d.Linie.Add(If(d.Korekta, New SuPozycjaKorekty(d, p), New SuPozycja(d, p)))
            Next
            For Each v As DataRow In Vat.Rows
                Dim o As New SuVat(CInt(v("dv_VatId")), Sesja.Tekst(v("vat_Symbol")), Sesja.Kwota(v("dv_VatProc")), CInt(v("dv_Rodzaj")))
                o.WartoscNetto = Sesja.Kwota(v("dv_WartNetto"))
                o.WartoscVat = Sesja.Kwota(v("dv_WartVat"))
                o.WartoscBrutto = Sesja.Kwota(v("dv_WartBrutto"))
                d.Vaty.Add(o)
            Next
            Return d
        End Function

        ''' <summary>Closes the document (nothing is held open).</summary>
        Public Sub Zamknij()
        End Sub

        ''' <summary>Would open the ERP's document window; the stand-in has none, so nothing is shown.</summary>
        Public Sub Wyswietl(Optional ByVal Modalnie As Boolean = False)
        End Sub
    End Class

    ''' <summary>A list of a document (its lines, its VAT summary): Item(1) .. Item(Liczba).</summary>
    Public MustInherit Class SuLista(Of T)
        Implements IEnumerable

        Private ReadOnly mElementy As List(Of T)

        Friend Sub New(ByVal Elementy As List(Of T))
            mElementy = Elementy
        End Sub

        Public ReadOnly Property Liczba As Integer
            Get
                Return mElementy.Count
            End Get
        End Property

        Public Function Item(ByVal Indeks As Integer) As T
            Return mElementy(Indeks - 1)
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mElementy.ToList().GetEnumerator()
        End Function
    End Class

    ''' <summary>The lines of a document.</summary>
    Public Class SuPozycje
        Inherits SuLista(Of SuPozycja)

        Private ReadOnly mDok As SuDokument

        Friend Sub New(ByVal Dok As SuDokument)
            MyBase.New(Dok.Linie)
            mDok = Dok
        End Sub

        ''' <summary>
        ''' Adds a line for a product: its name, unit and VAT rate (of sale, or of purchase on
        ''' purchase documents), its price from tw_Cena at the document's price level (1 when none),
        ''' the document's discount, quantity 1. On a correction the values after are the same.
        ''' </summary>
        Public Function Dodaj(ByVal TowarId As Object) As SuPozycja
            Dim dt As DataTable = mDok.Sesja.Tabela("SELECT T.tw_Id, T.tw_Nazwa, T.tw_JednMiary, T.tw_IdVatSp, T.tw_IdVatZak, C.tc_CenaNetto1, C.tc_CenaNetto2, C.tc_CenaNetto3 " &
                                                    "FROM dbo.tw__Towar T LEFT JOIN dbo.tw_Cena C ON C.tc_IdTowar=T.tw_Id WHERE T.tw_Id=@id", "@id", TowarId)
            If dt.Rows.Count = 0 Then Throw New Exception("Brak towaru o identyfikatorze " & Sesja.Tekst(TowarId) & " w bazie danych.")
            Dim r As DataRow = dt.Rows(0)
            Dim Poziom As Integer = If(IsDBNull(mDok.PoziomCenyId), 1, CInt(mDok.PoziomCenyId))
            If Poziom < 1 OrElse Poziom > 3 Then Poziom = 1
            Dim p As SuPozycja = If(mDok.Korekta, New SuPozycjaKorekty(mDok), New SuPozycja(mDok))
            p.Nowa(mDok.Linie.Count + 1, CInt(r("tw_Id")), Sesja.Tekst(r("tw_Nazwa")), Sesja.Tekst(r("tw_JednMiary")),
                   CInt(If(mDok.Zakupowy, r("tw_IdVatZak"), r("tw_IdVatSp"))), Sesja.Kwota(r("tc_CenaNetto" & Poziom.ToString)), mDok.RabatProcent)
            mDok.Linie.Add(p)
            Return p
        End Function
    End Class

    ''' <summary>The VAT summary of a document.</summary>
    Public Class SuPozycjeVat
        Inherits SuLista(Of SuVat)

        Friend Sub New(ByVal Dok As SuDokument)
            MyBase.New(Dok.Vaty)
        End Sub
    End Class

    ''' <summary>What to do with lines the stock cannot cover (the stand-in keeps no stock).</summary>
    Public Class SuPozycjeBrakujace
        Public Property PomijanieRezerwacji As KontrolaRezerwacjiTowaruEnum
    End Class

End Namespace
