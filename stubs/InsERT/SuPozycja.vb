' Stands in for the ERP's API (namespace InsERT): a line of a document (dok_Pozycja), a line of
' a correction with its values before and after (...PoKorekcie), and a row of a document's VAT
' summary (dok_Vat). Prices are per the line's unit Jm; values are computed from quantity,
' price, discount and the VAT rate, rounded to the grosz.
Namespace InsERT

    Public Class SuPozycja
        Protected ReadOnly mDok As SuDokument
        Private mLp As Integer
        Private mTowarId As Object = DBNull.Value
        Private mTowarNazwa As String = ""
        Private mUslJedn As Boolean = False
        Private mUslJednNazwa As String = ""
        Private mUslJednPKWiU As String = ""
        Private mJm As String = ""
        Protected mPrzelicznik As Decimal = 1D
        Private mIloscJm As Decimal = 1D
        Private mCenaNetto As Decimal = 0D
        Private mRabat As Decimal = 0D
        Private mVatId As Object = DBNull.Value
        Private mVatProc As Decimal = 0D
        Private mDoId As Object = DBNull.Value

        Friend Sub New(ByVal Dok As SuDokument)
            mDok = Dok
        End Sub

        ''' <summary>A saved line (a dok_Pozycja row with tw_Nazwa and jm_Przelicznik).</summary>
        Friend Sub New(ByVal Dok As SuDokument, ByVal r As DataRow)
            mDok = Dok
            mLp = CInt(r("ob_Lp"))
            mTowarId = r("ob_TowId")
            mTowarNazwa = Sesja.Tekst(r("tw_Nazwa"))
            mUslJedn = CBool(r("ob_UslJednorazowa"))
            mUslJednNazwa = Sesja.Tekst(r("ob_UslJednNazwa"))
            mUslJednPKWiU = Sesja.Tekst(r("ob_UslJednPKWiU"))
            Opis = Sesja.Tekst(r("ob_Opis"))
            KodDostawy = Sesja.Tekst(r("ob_KodDostawy"))
            mJm = Sesja.Tekst(r("ob_Jm"))
            mPrzelicznik = If(IsDBNull(r("jm_Przelicznik")), 1D, CDec(r("jm_Przelicznik")))
            mIloscJm = Sesja.Kwota(r("ob_Ilosc"))
            mCenaNetto = Sesja.Kwota(r("ob_CenaNetto"))
            mRabat = Sesja.Kwota(r("ob_Rabat"))
            mVatId = r("ob_VatId")
            mVatProc = Sesja.Kwota(r("ob_VatProc"))
            mDoId = r("ob_DoId")
        End Sub

        ''' <summary>A new line of a product (SuPozycje.Dodaj).</summary>
        Friend Overridable Sub Nowa(ByVal Lp As Integer, ByVal TowarId As Integer, ByVal Nazwa As String, ByVal Jm As String, ByVal VatId As Integer, ByVal Cena As Decimal, ByVal Rabat As Decimal)
            mLp = Lp
            mTowarId = TowarId
            mTowarNazwa = Nazwa
            mJm = Jm
            mPrzelicznik = 1D
            mCenaNetto = Cena
            mRabat = Rabat
            Me.VatId = VatId
        End Sub

        Friend Shared Function Zaokr(ByVal x As Decimal) As Decimal
            Return Math.Round(x, 2, MidpointRounding.AwayFromZero)
        End Function

        ' The price and value formulas, the same before and after a correction.
        Protected Shared Function PoRabacie(ByVal Cena As Decimal, ByVal Rabat As Decimal) As Decimal
            Return Zaokr(Cena * (100D - Rabat) / 100D)
        End Function

        Protected Shared Function Brutto(ByVal Netto As Decimal, ByVal VatProc As Decimal) As Decimal
            Return Zaokr(Netto * (100D + VatProc) / 100D)
        End Function

        Friend Shared Function KwotaVat(ByVal Netto As Decimal, ByVal VatProc As Decimal) As Decimal
            Return Zaokr(Netto * VatProc / 100D)
        End Function

        ''' <summary>Base units in one unit Jm of the line's product (1 for its basic unit).</summary>
        Protected Function Przelicznik(ByVal Jm As String) As Decimal
            If IsDBNull(mTowarId) Then Return 1D
            Dim dt As DataTable = mDok.Sesja.Tabela("SELECT T.tw_JednMiary, J.jm_Przelicznik FROM dbo.tw__Towar T LEFT JOIN dbo.tw_JednMiary J ON J.jm_IdTowar=T.tw_Id AND J.jm_IdJednMiary=@jm WHERE T.tw_Id=@id",
                                                    "@jm", Jm, "@id", mTowarId)
            If dt.Rows.Count > 0 AndAlso String.Equals(Sesja.Tekst(dt.Rows(0)("tw_JednMiary")), Jm, StringComparison.OrdinalIgnoreCase) Then Return 1D
            If dt.Rows.Count = 0 OrElse IsDBNull(dt.Rows(0)("jm_Przelicznik")) Then
                Throw New Exception("Towar " & mTowarNazwa & " nie ma jednostki miary " & Jm & ".")
            End If
            Return CDec(dt.Rows(0)("jm_Przelicznik"))
        End Function

        Public ReadOnly Property Lp As Integer
            Get
                Return mLp
            End Get
        End Property

        ''' <summary>The product (tw__Towar.tw_Id); DBNull on a one-off service line.</summary>
        Public ReadOnly Property TowarId As Object
            Get
                Return mTowarId
            End Get
        End Property

        Public ReadOnly Property TowarNazwa As String
            Get
                Return mTowarNazwa
            End Get
        End Property

        Public ReadOnly Property UslugaJednorazowa As Boolean
            Get
                Return mUslJedn
            End Get
        End Property

        Public ReadOnly Property UslJednNazwa As String
            Get
                Return mUslJednNazwa
            End Get
        End Property

        Public ReadOnly Property UslJednPKWiU As String
            Get
                Return mUslJednPKWiU
            End Get
        End Property

        Public Property Opis As String = ""

        Public Property KodDostawy As String = ""

        ''' <summary>
        ''' The unit of the line: the product's basic unit or one of its tw_JednMiary units. The
        ''' prices follow the unit (a carton of 6 costs 6 pieces).
        ''' </summary>
        Public Property Jm As String
            Get
                Return mJm
            End Get
            Set(ByVal value As String)
                Dim p As Decimal = Przelicznik(value)
                ZmienJm(p / mPrzelicznik)
                mJm = value
                mPrzelicznik = p
            End Set
        End Property

        Protected Overridable Sub ZmienJm(ByVal Mnoznik As Decimal)
            mCenaNetto = Zaokr(mCenaNetto * Mnoznik)
        End Sub

        Public Property IloscJm As Decimal
            Get
                Return mIloscJm
            End Get
            Set(ByVal value As Decimal)
                mIloscJm = value
            End Set
        End Property

        ''' <summary>The quantity in the product's basic unit.</summary>
        Public ReadOnly Property Ilosc As Decimal
            Get
                Return mIloscJm * mPrzelicznik
            End Get
        End Property

        Public Property CenaNettoPrzedRabatem As Decimal
            Get
                Return mCenaNetto
            End Get
            Set(ByVal value As Decimal)
                mCenaNetto = value
            End Set
        End Property

        Public Property RabatProcent As Decimal
            Get
                Return mRabat
            End Get
            Set(ByVal value As Decimal)
                mRabat = value
            End Set
        End Property

        ''' <summary>The VAT rate: set by its id (sl_StawkaVAT.vat_Id) or its symbol (e.g. "zw").</summary>
        Public Property VatId As Object
            Get
                Return mVatId
            End Get
            Set(ByVal value As Object)
                Dim r As DataRow = mDok.Stawka(value)
                mVatId = CInt(r("vat_Id"))
                mVatProc = CDec(r("vat_Stawka"))
            End Set
        End Property

        Public ReadOnly Property VatProcent As Decimal
            Get
                Return mVatProc
            End Get
        End Property

        Public ReadOnly Property CenaNettoPoRabacie As Decimal
            Get
                Return PoRabacie(mCenaNetto, mRabat)
            End Get
        End Property

        Public ReadOnly Property CenaBruttoPrzedRabatem As Decimal
            Get
                Return Brutto(mCenaNetto, mVatProc)
            End Get
        End Property

        Public ReadOnly Property CenaBruttoPoRabacie As Decimal
            Get
                Return Brutto(CenaNettoPoRabacie, mVatProc)
            End Get
        End Property

        Public ReadOnly Property WartoscNettoPrzedRabatem As Decimal
            Get
                Return Zaokr(mIloscJm * mCenaNetto)
            End Get
        End Property

        Public ReadOnly Property WartoscNettoPoRabacie As Decimal
            Get
                Return Zaokr(mIloscJm * CenaNettoPoRabacie)
            End Get
        End Property

        Public ReadOnly Property WartoscVatPoRabacie As Decimal
            Get
                Return KwotaVat(WartoscNettoPoRabacie, mVatProc)
            End Get
        End Property

        Public ReadOnly Property WartoscBruttoPoRabacie As Decimal
            Get
                Return WartoscNettoPoRabacie + WartoscVatPoRabacie
            End Get
        End Property

        ''' <summary>Removes the line from its document; the lines after it move up.</summary>
        Public Sub Usun()
            mDok.Linie.Remove(Me)
            For i As Integer = 0 To mDok.Linie.Count - 1
                mDok.Linie(i).mLp = i + 1
            Next
        End Sub

        Friend Sub Zapisz(ByVal c As SqlConnection, ByVal t As SqlTransaction, ByVal ObId As Integer, ByVal DokId As Integer)
            Dim k As SuPozycjaKorekty = TryCast(Me, SuPozycjaKorekty)
            Sesja.Wykonaj(c, t, "INSERT INTO dbo.dok_Pozycja (ob_Id, ob_DokId, ob_DoId, ob_Lp, ob_TowId, ob_UslJednorazowa, ob_UslJednNazwa, ob_UslJednPKWiU, ob_Opis, ob_KodDostawy, " &
                "ob_Jm, ob_Ilosc, ob_CenaNetto, ob_CenaBrutto, ob_Rabat, ob_CenaNettoPoRabacie, ob_CenaBruttoPoRabacie, ob_WartNetto, ob_WartVat, ob_WartBrutto, ob_VatId, ob_VatProc, " &
                "ob_PrzyczynaKorektyId, ob_IloscPoKorekcie, ob_CenaNettoPoKorekcie, ob_CenaBruttoPoKorekcie, ob_RabatPoKorekcie, ob_CenaNettoPoRabaciePoKorekcie, ob_CenaBruttoPoRabaciePoKorekcie, " &
                "ob_WartNettoPoKorekcie, ob_WartVatPoKorekcie, ob_WartBruttoPoKorekcie, ob_VatIdPoKorekcie, ob_VatProcPoKorekcie) VALUES (" &
                "@id, @dok, @doid, @lp, @tow, @usl, @uslnazwa, @uslpkwiu, @opis, @kod, @jm, @il, @cn, @cb, @rab, @cnr, @cbr, @wn, @wv, @wb, @vat, @proc, " &
                "@prz, @ilk, @cnk, @cbk, @rabk, @cnrk, @cbrk, @wnk, @wvk, @wbk, @vatk, @prock)",
                "@id", ObId, "@dok", DokId, "@doid", mDoId, "@lp", mLp, "@tow", mTowarId, "@usl", mUslJedn, "@uslnazwa", mUslJednNazwa, "@uslpkwiu", mUslJednPKWiU,
                "@opis", Opis, "@kod", KodDostawy, "@jm", mJm, "@il", mIloscJm, "@cn", mCenaNetto, "@cb", CenaBruttoPrzedRabatem, "@rab", mRabat,
                "@cnr", CenaNettoPoRabacie, "@cbr", CenaBruttoPoRabacie, "@wn", WartoscNettoPoRabacie, "@wv", WartoscVatPoRabacie, "@wb", WartoscBruttoPoRabacie,
                "@vat", mVatId, "@proc", mVatProc,
                "@prz", If(k Is Nothing, DBNull.Value, Sesja.IdLubNull(k.PrzyczynaKorektyId)),
                "@ilk", If(k Is Nothing, DBNull.Value, CObj(k.IloscJmPoKorekcie)),
                "@cnk", If(k Is Nothing, DBNull.Value, CObj(k.CenaNettoPrzedRabatemPoKorekcie)),
                "@cbk", If(k Is Nothing, DBNull.Value, CObj(k.CenaBruttoPrzedRabatemPoKorekcie)),
                "@rabk", If(k Is Nothing, DBNull.Value, CObj(k.RabatProcentPoKorekcie)),
                "@cnrk", If(k Is Nothing, DBNull.Value, CObj(k.CenaNettoPoRabaciePoKorekcie)),
                "@cbrk", If(k Is Nothing, DBNull.Value, CObj(k.CenaBruttoPoRabaciePoKorekcie)),
                "@wnk", If(k Is Nothing, DBNull.Value, CObj(k.WartoscNettoPoRabaciePoKorekcie)),
                "@wvk", If(k Is Nothing, DBNull.Value, CObj(k.WartoscVatPoRabaciePoKorekcie)),
                "@wbk", If(k Is Nothing, DBNull.Value, CObj(k.WartoscBruttoPoRabaciePoKorekcie)),
                "@vatk", If(k Is Nothing, DBNull.Value, k.VatIdPoKorekcie),
                "@prock", If(k Is Nothing, DBNull.Value, CObj(k.VatProcentPoKorekcie)))
        End Sub
    End Class

    ''' <summary>
    ''' A line of a correction: the SuPozycja values are those before the correction, the
    ''' ...PoKorekcie ones those after it. A new line starts with the same values on both sides.
    ''' </summary>
    Public Class SuPozycjaKorekty
        Inherits SuPozycja

        Private mIloscPo As Decimal = 1D
        Private mCenaNettoPo As Decimal = 0D
        Private mRabatPo As Decimal = 0D
        Private mVatIdPo As Object = DBNull.Value
        Private mVatProcPo As Decimal = 0D
        Private mPrzyczyna As Object = DBNull.Value

        Friend Sub New(ByVal Dok As SuDokument)
            MyBase.New(Dok)
        End Sub

        Friend Sub New(ByVal Dok As SuDokument, ByVal r As DataRow)
            MyBase.New(Dok, r)
            mIloscPo = If(IsDBNull(r("ob_IloscPoKorekcie")), IloscJm, CDec(r("ob_IloscPoKorekcie")))
            mCenaNettoPo = If(IsDBNull(r("ob_CenaNettoPoKorekcie")), CenaNettoPrzedRabatem, CDec(r("ob_CenaNettoPoKorekcie")))
            mRabatPo = If(IsDBNull(r("ob_RabatPoKorekcie")), RabatProcent, CDec(r("ob_RabatPoKorekcie")))
            mVatIdPo = If(IsDBNull(r("ob_VatIdPoKorekcie")), VatId, r("ob_VatIdPoKorekcie"))
            mVatProcPo = If(IsDBNull(r("ob_VatProcPoKorekcie")), VatProcent, CDec(r("ob_VatProcPoKorekcie")))
            mPrzyczyna = r("ob_PrzyczynaKorektyId")
        End Sub

        Friend Overrides Sub Nowa(ByVal Lp As Integer, ByVal TowarId As Integer, ByVal Nazwa As String, ByVal Jm As String, ByVal VatId As Integer, ByVal Cena As Decimal, ByVal Rabat As Decimal)
            MyBase.Nowa(Lp, TowarId, Nazwa, Jm, VatId, Cena, Rabat)
            mIloscPo = IloscJm
            mCenaNettoPo = Cena
            mRabatPo = Rabat
            VatIdPoKorekcie = VatId
        End Sub

        Protected Overrides Sub ZmienJm(ByVal Mnoznik As Decimal)
            MyBase.ZmienJm(Mnoznik)
            mCenaNettoPo = Zaokr(mCenaNettoPo * Mnoznik)
        End Sub

        ''' <summary>The reason of the correction (sl_PrzyczynaKorekty.pkr_Id).</summary>
        Public Property PrzyczynaKorektyId As Object
            Get
                Return mPrzyczyna
            End Get
            Set(ByVal value As Object)
                mPrzyczyna = Sesja.IdLubNull(value)
            End Set
        End Property

        Public Property IloscJmPoKorekcie As Decimal
            Get
                Return mIloscPo
            End Get
            Set(ByVal value As Decimal)
                mIloscPo = value
            End Set
        End Property

        Public ReadOnly Property IloscPoKorekcie As Decimal
            Get
                Return mIloscPo * mPrzelicznik
            End Get
        End Property

        Public Property CenaNettoPrzedRabatemPoKorekcie As Decimal
            Get
                Return mCenaNettoPo
            End Get
            Set(ByVal value As Decimal)
                mCenaNettoPo = value
            End Set
        End Property

        Public Property RabatProcentPoKorekcie As Decimal
            Get
                Return mRabatPo
            End Get
            Set(ByVal value As Decimal)
                mRabatPo = value
            End Set
        End Property

        Public Property VatIdPoKorekcie As Object
            Get
                Return mVatIdPo
            End Get
            Set(ByVal value As Object)
                Dim r As DataRow = mDok.Stawka(value)
                mVatIdPo = CInt(r("vat_Id"))
                mVatProcPo = CDec(r("vat_Stawka"))
            End Set
        End Property

        Public ReadOnly Property VatProcentPoKorekcie As Decimal
            Get
                Return mVatProcPo
            End Get
        End Property

        Public ReadOnly Property CenaNettoPoRabaciePoKorekcie As Decimal
            Get
                Return PoRabacie(mCenaNettoPo, mRabatPo)
            End Get
        End Property

        Public ReadOnly Property CenaBruttoPrzedRabatemPoKorekcie As Decimal
            Get
                Return Brutto(mCenaNettoPo, mVatProcPo)
            End Get
        End Property

        Public ReadOnly Property CenaBruttoPoRabaciePoKorekcie As Decimal
            Get
                Return Brutto(CenaNettoPoRabaciePoKorekcie, mVatProcPo)
            End Get
        End Property

        Public ReadOnly Property WartoscNettoPrzedRabatemPoKorekcie As Decimal
            Get
                Return Zaokr(mIloscPo * mCenaNettoPo)
            End Get
        End Property

        Public ReadOnly Property WartoscNettoPoRabaciePoKorekcie As Decimal
            Get
                Return Zaokr(mIloscPo * CenaNettoPoRabaciePoKorekcie)
            End Get
        End Property

        Public ReadOnly Property WartoscVatPoRabaciePoKorekcie As Decimal
            Get
                Return KwotaVat(WartoscNettoPoRabaciePoKorekcie, mVatProcPo)
            End Get
        End Property

        Public ReadOnly Property WartoscBruttoPoRabaciePoKorekcie As Decimal
            Get
                Return WartoscNettoPoRabaciePoKorekcie + WartoscVatPoRabaciePoKorekcie
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A row of a document's VAT summary. On a correction Rodzaj tells which of the three rows of
    ''' a rate it is: 1 before, 2 the correction, 3 after (0 on other documents).
    ''' </summary>
    Public Class SuVat
        Private ReadOnly mVatId As Integer
        Private ReadOnly mSymbol As String
        Private ReadOnly mProcent As Decimal
        Friend ReadOnly Rodzaj As Integer

        Friend Sub New(ByVal VatId As Integer, ByVal Symbol As String, ByVal Procent As Decimal, ByVal Rodzaj As Integer)
            mVatId = VatId
            mSymbol = Symbol
            mProcent = Procent
            Me.Rodzaj = Rodzaj
        End Sub

        Public ReadOnly Property VatId As Integer
            Get
                Return mVatId
            End Get
        End Property

        Public ReadOnly Property VatSymbol As String
            Get
                Return mSymbol
            End Get
        End Property

        Public ReadOnly Property VatProcent As Decimal
            Get
                Return mProcent
            End Get
        End Property

        Public Property WartoscNetto As Decimal
        Public Property WartoscVat As Decimal
        Public Property WartoscBrutto As Decimal
    End Class

End Namespace
