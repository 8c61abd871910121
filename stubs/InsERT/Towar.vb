' Stands in for the ERP's API (namespace InsERT): a product card, loaded from tw__Towar and
' saved back by Zapisz (a new card also gets its tw_Cena row). Wyswietl (the ERP's editor
' window) shows nothing.
Namespace InsERT

    Public Class Towar
        Private ReadOnly mSesja As Sesja
        Private mId As Integer = 0
        Private mVatId As Object = DBNull.Value
        Private mCena As Object = DBNull.Value
        Private ReadOnly mKody As TwKodyKreskowe

        ''' <summary>A new product (TowaryManager.DodajTowar).</summary>
        Friend Sub New(ByVal s As Sesja)
            mSesja = s
            mKody = New TwKodyKreskowe
        End Sub

        Friend Shared Function Wczytaj(ByVal s As Sesja, ByVal IdLubSymbol As Object) As Towar
            Dim dt As DataTable = s.Tabela("SELECT tw_Id, tw_Symbol, tw_Nazwa, tw_Opis, tw_Uwagi, tw_PodstKodKresk, tw_IdVatSp FROM dbo.tw__Towar WHERE " & Sesja.WarunekIdLubSymbol("tw_", IdLubSymbol), "@k", IdLubSymbol)
            If dt.Rows.Count = 0 Then
                Throw New Exception("Brak towaru " & Sesja.Tekst(IdLubSymbol) & " w bazie danych.")
            End If
            Dim r As DataRow = dt.Rows(0)
            Dim t As New Towar(s)
            t.mId = CInt(r("tw_Id"))
            t.Symbol = Sesja.Tekst(r("tw_Symbol"))
            t.Nazwa = Sesja.Tekst(r("tw_Nazwa"))
            t.Opis = Sesja.Tekst(r("tw_Opis"))
            t.Uwagi = Sesja.Tekst(r("tw_Uwagi"))
            t.mVatId = r("tw_IdVatSp")
            t.mKody.Podstawowy = Sesja.Tekst(r("tw_PodstKodKresk"))
            Return t
        End Function

        Public ReadOnly Property Identyfikator As Integer
            Get
                Return mId
            End Get
        End Property

        Public Property Symbol As String = ""

        Public Property Nazwa As String = ""

        Public Property Opis As String = ""

        Public Property Uwagi As String = ""

        ''' <summary>The VAT rate of the product (sl_StawkaVAT.vat_Id), for sale and purchase.</summary>
        Public Property VatId As Object
            Get
                Return mVatId
            End Get
            Set(ByVal value As Object)
                mVatId = Sesja.IdLubNull(value)
            End Set
        End Property

        ''' <summary>The net price of the card (price level 1 of tw_Cena).</summary>
        Public Property CenaKartotekowa As Object
            Get
                Return mCena
            End Get
            Set(ByVal value As Object)
                mCena = If(value Is Nothing OrElse IsDBNull(value), DBNull.Value, CObj(CDec(value)))
            End Set
        End Property

        Public ReadOnly Property KodyKreskowe As TwKodyKreskowe
            Get
                Return mKody
            End Get
        End Property

        ''' <summary>
        ''' Saves the card: a new product gets its tw__Towar row (unit szt, the first visible VAT
        ''' rate when none is given) and its tw_Cena row; for a loaded one the fields are written
        ''' back.
        ''' </summary>
        Public Sub Zapisz()
            If String.IsNullOrEmpty(If(Symbol, "").Trim) Then
                Throw New Exception("Nie podano symbolu towaru.")
            End If
            Using c As SqlConnection = mSesja.Polacz()
                Using t As SqlTransaction = c.BeginTransaction()
                    If Not IsDBNull(Sesja.Wartosc(c, t, "SELECT tw_Id FROM dbo.tw__Towar WHERE tw_Symbol=@s AND tw_Id<>@id", "@s", Symbol, "@id", mId)) Then
                        Throw New Exception("Towar o symbolu " & Symbol & " już istnieje.")
                    End If
                    If IsDBNull(mVatId) Then
                        mVatId = Sesja.Wartosc(c, t, "SELECT vat_Id FROM dbo.sl_StawkaVAT WHERE vat_CzyWidoczna=1 ORDER BY vat_Pozycja, vat_Id")
                    End If
                    Dim Kod As Object = Sesja.TekstLubNull(If(String.IsNullOrEmpty(mKody.Podstawowy), Nothing, mKody.Podstawowy))
                    Dim Stawka As Decimal = Sesja.Kwota(Sesja.Wartosc(c, t, "SELECT vat_Stawka FROM dbo.sl_StawkaVAT WHERE vat_Id=@v", "@v", mVatId))
                    If mId = 0 Then
                        Dim Id As Integer = Sesja.NoweId(c, t, "tw__Towar", "tw_Id")
                        Sesja.Wykonaj(c, t, "INSERT INTO dbo.tw__Towar (tw_Id, tw_Symbol, tw_Nazwa, tw_Opis, tw_Uwagi, tw_JednMiary, tw_PodstKodKresk, tw_IdVatSp, tw_IdVatZak) " &
                                          "VALUES (@id, @s, @n, @o, @u, 'szt', @kk, @v, @v)",
                                          "@id", Id, "@s", Symbol, "@n", Nazwa, "@o", Opis, "@u", Uwagi, "@kk", Kod, "@v", mVatId)
                        Dim Netto As Decimal = If(IsDBNull(mCena), 0D, CDec(mCena))
                        Sesja.Wykonaj(c, t, "INSERT INTO dbo.tw_Cena (tc_Id, tc_IdTowar, tc_CenaNetto1, tc_CenaBrutto1) VALUES (@tc, @id, @n, @b)",
                                          "@tc", Sesja.NoweId(c, t, "tw_Cena", "tc_Id"), "@id", Id, "@n", Netto, "@b", Math.Round(Netto * (100D + Stawka) / 100D, 2))
                        mId = Id
                    Else
                        Sesja.Wykonaj(c, t, "UPDATE dbo.tw__Towar SET tw_Symbol=@s, tw_Nazwa=@n, tw_Opis=@o, tw_Uwagi=@u, tw_PodstKodKresk=@kk, tw_IdVatSp=@v WHERE tw_Id=@id",
                                          "@s", Symbol, "@n", Nazwa, "@o", Opis, "@u", Uwagi, "@kk", Kod, "@v", mVatId, "@id", mId)
                        If Not IsDBNull(mCena) Then
                            Sesja.Wykonaj(c, t, "UPDATE dbo.tw_Cena SET tc_CenaNetto1=@n, tc_CenaBrutto1=@b WHERE tc_IdTowar=@id",
                                              "@n", CDec(mCena), "@b", Math.Round(CDec(mCena) * (100D + Stawka) / 100D, 2), "@id", mId)
                        End If
                    End If
                    t.Commit()
                End Using
            End Using
        End Sub

        ''' <summary>Would open the ERP's editor window; the stand-in has none, so nothing is shown.</summary>
        Public Sub Wyswietl(Optional ByVal Modalnie As Boolean = False)
        End Sub

        Public Sub Zamknij()
        End Sub
    End Class

    ''' <summary>The barcodes of a product: Podstawowy is tw__Towar.tw_PodstKodKresk.</summary>
    Public Class TwKodyKreskowe
        Public Property Podstawowy As String = ""
    End Class

End Namespace
