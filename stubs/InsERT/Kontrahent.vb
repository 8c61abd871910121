' Stands in for the ERP's API (namespace InsERT): a customer or supplier card, loaded from
' kh__Kontrahent with its main address (adr__Ewid, adr_TypAdresu 1) and its delivery address
' (adr_TypAdresu 2), saved back by Zapisz. Wyswietl (the ERP's editor window) shows nothing.
Namespace InsERT

    Public Class Kontrahent
        Private ReadOnly mSesja As Sesja
        Private mId As Integer = 0
        Private mSymbol As String = ""
        Private mNazwa As String = ""
        Private mNazwaPelna As String = ""
        Private mUlica As String = ""
        Private mNrDomu As String = ""
        Private mNrLokalu As String = ""
        Private mKod As String = ""
        Private mMiejscowosc As String = ""
        Private mPanstwo As Object = DBNull.Value
        Private mNIP As String = ""
        Private mAdresDostawy As Boolean = False
        Private ReadOnly mDost As New Dictionary(Of String, Object)
        Private ReadOnly mPola(8) As String
        Private mZmieniony As Boolean = False

        ''' <summary>A new customer (KontrahenciManager.DodajKontrahenta).</summary>
        Friend Sub New(ByVal s As Sesja)
            mSesja = s
            For i As Integer = 1 To 8
                mPola(i) = ""
            Next
            For Each k As String In {"adr_Nazwa", "adr_Ulica", "adr_NrDomu", "adr_NrLokalu", "adr_Miejscowosc", "adr_Kod"}
                mDost(k) = ""
            Next
            mDost("adr_IdPanstwo") = DBNull.Value
        End Sub

        Friend Shared Function Wczytaj(ByVal s As Sesja, ByVal IdLubSymbol As Object) As Kontrahent
            Dim kh As DataTable, adr As DataTable
            Using c As SqlConnection = s.Polacz()
                kh = Sesja.Tabela(c, Nothing, "SELECT kh_Id, kh_Symbol, kh_AdresDostawy, kh_Pole1, kh_Pole2, kh_Pole3, kh_Pole4, kh_Pole5, kh_Pole6, kh_Pole7, kh_Pole8 FROM dbo.kh__Kontrahent WHERE " & Sesja.WarunekIdLubSymbol("kh_", IdLubSymbol), "@k", IdLubSymbol)
                If kh.Rows.Count = 0 Then
                    Throw New Exception("Brak kontrahenta " & Sesja.Tekst(IdLubSymbol) & " w bazie danych.")
                End If
                adr = Sesja.Tabela(c, Nothing, "SELECT adr_TypAdresu, adr_Nazwa, adr_NazwaPelna, adr_Ulica, adr_NrDomu, adr_NrLokalu, adr_Kod, adr_Miejscowosc, adr_IdPanstwo, adr_NIP FROM dbo.adr__Ewid WHERE adr_IdObiektu=@id AND adr_TypAdresu IN (1, 2)", "@id", kh.Rows(0)("kh_Id"))
            End Using

            Dim k As New Kontrahent(s)
            Dim r As DataRow = kh.Rows(0)
            k.mId = CInt(r("kh_Id"))
            k.mSymbol = Sesja.Tekst(r("kh_Symbol"))
            k.mAdresDostawy = Not IsDBNull(r("kh_AdresDostawy")) AndAlso CBool(r("kh_AdresDostawy"))
            For i As Integer = 1 To 8
                k.mPola(i) = Sesja.Tekst(r("kh_Pole" & i.ToString))
            Next
            For Each a As DataRow In adr.Rows
                If CInt(a("adr_TypAdresu")) = 1 Then
                    k.mNazwa = Sesja.Tekst(a("adr_Nazwa"))
                    k.mNazwaPelna = Sesja.Tekst(a("adr_NazwaPelna"))
                    k.mUlica = Sesja.Tekst(a("adr_Ulica"))
                    k.mNrDomu = Sesja.Tekst(a("adr_NrDomu"))
                    k.mNrLokalu = Sesja.Tekst(a("adr_NrLokalu"))
                    k.mKod = Sesja.Tekst(a("adr_Kod"))
                    k.mMiejscowosc = Sesja.Tekst(a("adr_Miejscowosc"))
                    k.mPanstwo = a("adr_IdPanstwo")
                    k.mNIP = Sesja.Tekst(a("adr_NIP"))
                Else
                    For Each kol As String In {"adr_Nazwa", "adr_Ulica", "adr_NrDomu", "adr_NrLokalu", "adr_Miejscowosc", "adr_Kod"}
                        k.mDost(kol) = Sesja.Tekst(a(kol))
                    Next
                    k.mDost("adr_IdPanstwo") = a("adr_IdPanstwo")
                End If
            Next
            Return k
        End Function

        Public ReadOnly Property Identyfikator As Integer
            Get
                Return mId
            End Get
        End Property

        Public Property Symbol As String
            Get
                Return mSymbol
            End Get
            Set(ByVal value As String)
                mSymbol = value : mZmieniony = True
            End Set
        End Property

        Public Property Nazwa As String
            Get
                Return mNazwa
            End Get
            Set(ByVal value As String)
                mNazwa = value : mZmieniony = True
            End Set
        End Property

        Public Property NazwaPelna As String
            Get
                Return mNazwaPelna
            End Get
            Set(ByVal value As String)
                mNazwaPelna = value : mZmieniony = True
            End Set
        End Property

        Public Property Ulica As String
            Get
                Return mUlica
            End Get
            Set(ByVal value As String)
                mUlica = value : mZmieniony = True
            End Set
        End Property

        Public ReadOnly Property NrDomu As String
            Get
                Return mNrDomu
            End Get
        End Property

        Public ReadOnly Property NrLokalu As String
            Get
                Return mNrLokalu
            End Get
        End Property

        Public Property KodPocztowy As String
            Get
                Return mKod
            End Get
            Set(ByVal value As String)
                mKod = value : mZmieniony = True
            End Set
        End Property

        Public Property Miejscowosc As String
            Get
                Return mMiejscowosc
            End Get
            Set(ByVal value As String)
                mMiejscowosc = value : mZmieniony = True
            End Set
        End Property

        ''' <summary>The country: sl_Panstwo.pa_Id, DBNull when not given.</summary>
        Public Property Panstwo As Object
            Get
                Return mPanstwo
            End Get
            Set(ByVal value As Object)
                mPanstwo = Sesja.IdLubNull(value) : mZmieniony = True
            End Set
        End Property

        Public Property NIP As String
            Get
                Return mNIP
            End Get
            Set(ByVal value As String)
                mNIP = value : mZmieniony = True
            End Set
        End Property

        ''' <summary>True when the customer has a delivery address (the AdrDost... fields).</summary>
        Public ReadOnly Property AdresDostawy As Boolean
            Get
                Return mAdresDostawy
            End Get
        End Property

        Public ReadOnly Property AdrDostNazwa As String
            Get
                Return CStr(mDost("adr_Nazwa"))
            End Get
        End Property

        Public ReadOnly Property AdrDostUlica As String
            Get
                Return CStr(mDost("adr_Ulica"))
            End Get
        End Property

        Public ReadOnly Property AdrDostNrDomu As String
            Get
                Return CStr(mDost("adr_NrDomu"))
            End Get
        End Property

        Public ReadOnly Property AdrDostNrLokalu As String
            Get
                Return CStr(mDost("adr_NrLokalu"))
            End Get
        End Property

        Public ReadOnly Property AdrDostMiejscowosc As String
            Get
                Return CStr(mDost("adr_Miejscowosc"))
            End Get
        End Property

        Public ReadOnly Property AdrDostKodPocztowy As String
            Get
                Return CStr(mDost("adr_Kod"))
            End Get
        End Property

        Public ReadOnly Property AdrDostPanstwo As Object
            Get
                Return mDost("adr_IdPanstwo")
            End Get
        End Property

        ' Custom fields kh_Pole1..kh_Pole8.
        Public ReadOnly Property Pole1 As String
            Get
                Return mPola(1)
            End Get
        End Property

        Public ReadOnly Property Pole2 As String
            Get
                Return mPola(2)
            End Get
        End Property

        Public ReadOnly Property Pole3 As String
            Get
                Return mPola(3)
            End Get
        End Property

        Public ReadOnly Property Pole4 As String
            Get
                Return mPola(4)
            End Get
        End Property

        Public ReadOnly Property Pole5 As String
            Get
                Return mPola(5)
            End Get
        End Property

        Public ReadOnly Property Pole6 As String
            Get
                Return mPola(6)
            End Get
        End Property

        Public ReadOnly Property Pole7 As String
            Get
                Return mPola(7)
            End Get
        End Property

        Public ReadOnly Property Pole8 As String
            Get
                Return mPola(8)
            End Get
        End Property

        ''' <summary>
        ''' Saves the card: a new customer gets its kh__Kontrahent and main address rows; for a
        ''' loaded one the changed symbol, name, address and NIP are written back.
        ''' </summary>
        Public Sub Zapisz()
            If mId > 0 AndAlso Not mZmieniony Then Return
            If String.IsNullOrEmpty(If(mSymbol, "").Trim) Then
                Throw New Exception("Nie podano symbolu kontrahenta.")
            End If
            Using c As SqlConnection = mSesja.Polacz()
                Using t As SqlTransaction = c.BeginTransaction()
                    If Not IsDBNull(Sesja.Wartosc(c, t, "SELECT kh_Id FROM dbo.kh__Kontrahent WHERE kh_Symbol=@s AND kh_Id<>@id", "@s", mSymbol, "@id", mId)) Then
                        Throw New Exception("Kontrahent o symbolu " & mSymbol & " już istnieje.")
                    End If
                    Dim Adres As String = (mUlica & " " & mNrDomu & If(String.IsNullOrEmpty(mNrLokalu), "", "/" & mNrLokalu)).Trim
                    If mId = 0 Then
                        Dim Id As Integer = Sesja.NoweId(c, t, "kh__Kontrahent", "kh_Id")
                        Dim AdrId As Integer = Sesja.NoweId(c, t, "adr__Ewid", "adr_Id")
                        Sesja.Wykonaj(c, t, "INSERT INTO dbo.kh__Kontrahent (kh_Id, kh_Symbol) VALUES (@id, @s)", "@id", Id, "@s", mSymbol)
                        Sesja.Wykonaj(c, t, "INSERT INTO dbo.adr__Ewid (adr_Id, adr_IdObiektu, adr_TypAdresu, adr_Symbol, adr_Nazwa, adr_NazwaPelna, adr_Adres, adr_Ulica, adr_NrDomu, adr_NrLokalu, adr_Kod, adr_Miejscowosc, adr_IdPanstwo, adr_NIP) " &
                                          "VALUES (@a, @id, 1, @s, @n, @np, @adr, @u, @nd, @nl, @k, @m, @p, @nip)",
                                          "@a", AdrId, "@id", Id, "@s", mSymbol, "@n", mNazwa, "@np", mNazwaPelna, "@adr", Adres, "@u", mUlica, "@nd", mNrDomu, "@nl", mNrLokalu,
                                          "@k", mKod, "@m", mMiejscowosc, "@p", mPanstwo, "@nip", mNIP)
                        mId = Id
                    Else
                        Sesja.Wykonaj(c, t, "UPDATE dbo.kh__Kontrahent SET kh_Symbol=@s WHERE kh_Id=@id", "@s", mSymbol, "@id", mId)
                        Sesja.Wykonaj(c, t, "UPDATE dbo.adr__Ewid SET adr_Symbol=@s, adr_Nazwa=@n, adr_NazwaPelna=@np, adr_Ulica=@u, adr_Kod=@k, adr_Miejscowosc=@m, adr_IdPanstwo=@p, adr_NIP=@nip " &
                                          "WHERE adr_IdObiektu=@id AND adr_TypAdresu=1",
                                          "@s", mSymbol, "@n", mNazwa, "@np", mNazwaPelna, "@u", mUlica, "@k", mKod, "@m", mMiejscowosc, "@p", mPanstwo, "@nip", mNIP, "@id", mId)
                    End If
                    t.Commit()
                End Using
            End Using
            mZmieniony = False
        End Sub

        ''' <summary>Would open the ERP's editor window; the stand-in has none, so nothing is shown.</summary>
        Public Sub Wyswietl(Optional ByVal Modalnie As Boolean = False)
        End Sub

        Public Sub Zamknij()
        End Sub
    End Class

End Namespace
