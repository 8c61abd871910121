''' <summary>
''' Builds a VAT summary table for a correction document, with one Korekta_Vat row per VAT id
''' holding its before-correction and after-correction net, VAT and gross sums, plus the same six
''' totals across all rows. DodajKorektaTabelkaVat takes VAT lines and DodajKorPoz takes correction
''' positions; both find or append rows in Tabelka by VAT id. Each adds the "before" values to the
''' row of the old id and the "after" values to the row of the new id. Errors go to blad and are not
''' rethrown, so any row appended or sum added before the failure stays in the table.
''' </summary>
Public Class tabelka_Vat
    ''' <summary>
    ''' One row per VAT id; the fields without "pokorekcie" hold sums before the correction and
    ''' those with it hold sums after.
    ''' </summary>
    Public Structure Korekta_Vat
        Public vat_id As Integer
        Public vat_stawka As Decimal
        Public vat_symbol As String
        Public vat_netto As Decimal
        Public vat_vat As Decimal
        Public vat_brutto As Decimal
        Public vat_netto_pokorekcie As Decimal
        Public vat_vat_pokorekcie As Decimal
        Public vat_brutto_pokorekcie As Decimal
    End Structure
    ''' <summary>
    ''' Running totals kept in step with the row sums by the two adding methods, so SumaNetto
    ''' matches the sum of vat_netto over Tabelka unless a setter is used directly.
    ''' </summary>
    Private _SumaNetto As Decimal
    Private _SumaVat As Decimal
    Private _SumaBrutto As Decimal
    Private _SumaNettoPoKorekcie As Decimal
    Private _SumaVatPoKorekcie As Decimal
    Private _SumaBruttoPoKorekcie As Decimal
    Private _Tabelka() As Korekta_Vat
    Property SumaNetto() As Decimal
        Get
            Return Me._SumaNetto
        End Get
        Set(ByVal Value As Decimal)
            Me._SumaNetto = Value
        End Set
    End Property
    Property SumaVat() As decimal
        Get
            Return Me._SumaVat
        End Get
        Set(ByVal Value As decimal)
            Me._SumaVat = Value
        End Set
    End Property
    Property SumaBrutto() As Decimal
        Get
            Return Me._SumaBrutto
        End Get
        Set(ByVal Value As decimal)
            Me._SumaBrutto = Value
        End Set
    End Property
    Property SumaNettoPoKorekcie() As Decimal
        Get
            Return Me._SumaNettoPoKorekcie
        End Get
        Set(ByVal Value As Decimal)
            Me._SumaNettoPoKorekcie = Value
        End Set
    End Property
    Property SumaVatPoKorekcie() As decimal
        Get
            Return Me._SumaVatPoKorekcie
        End Get
        Set(ByVal Value As decimal)
            Me._SumaVatPoKorekcie = Value
        End Set
    End Property
    Property SumaBruttoPoKorekcie() As Decimal
        Get
            Return Me._SumaBruttoPoKorekcie
        End Get
        Set(ByVal Value As decimal)
            Me._SumaBruttoPoKorekcie = Value
        End Set
    End Property
    Property Tabelka() As Korekta_Vat()
        Get
            Return Me._Tabelka
        End Get
        Set(ByVal Value() As Korekta_Vat)
            Me._Tabelka = Value
        End Set
    End Property

    Sub New()
        ' An empty array rather than Nothing, so Tabelka.Length is 0 and the search loops run zero
        ' times on the first call.
        Tabelka = New Korekta_Vat(-1) {}
        ReDim Preserve Tabelka(-1)
        SumaNetto = 0
        SumaNettoPoKorekcie = 0
        SumaBrutto = 0
        SumaBruttoPoKorekcie = 0
        SumaVat = 0
        SumaVatPoKorekcie = 0
    End Sub
    Public Function DodajKorektaTabelkaVat(ByVal oVatPrzed As InsERT.SuVat, ByVal oVatKorekta As InsERT.SuVat, ByVal oVatPo As InsERT.SuVat) As Boolean
        ' -1 means no row with that VAT id exists yet.
        Dim pozycjaPrzed As Integer = -1
        Dim pozycjaPo As Integer = -1
        Try

            ' Nothing or DBNull ids or net values end the call with False before Tabelka or any
            ' total is changed.
            If oVatPrzed Is Nothing OrElse oVatKorekta Is Nothing OrElse oVatPo Is Nothing Then
                Return False
            End If
            If IsDBNull(oVatPrzed.VatId) OrElse IsDBNull(oVatKorekta.VatId) OrElse IsDBNull(oVatPo.VatId) OrElse IsDBNull(oVatPrzed.WartoscNetto) OrElse IsDBNull(oVatKorekta.WartoscNetto) OrElse IsDBNull(oVatPo.WartoscNetto) Then
                Return False
            End If

            ' Ids are unique within Tabelka because a row is only appended when the search misses,
            ' so at most one index matches each id.
            For i As Integer = 0 To Tabelka.Length - 1
                With Tabelka(i)
                    If .vat_id = oVatPo.VatId Then pozycjaPo = i
                    If .vat_id = oVatPrzed.VatId Then pozycjaPrzed = i
                End With
            Next
            ' Appends a zeroed row for the old VAT id so the sums below can be added to it.
            If pozycjaPrzed = -1 Then
                Dim l As Integer = Tabelka.Length
                ReDim Preserve Tabelka(l)
                pozycjaPrzed = l
                Tabelka(l).vat_id = oVatPrzed.VatId
                Tabelka(l).vat_stawka = oVatPrzed.VatProcent
                ' Symbol "E" for a rate whose Vat_Symbol in Form1.vat is "zw", otherwise "S"; if
                ' Find returns no row, the indexing throws and the call ends in the Catch with
                ' this row already appended.
                Tabelka(l).vat_symbol = IIf(Form1.vat.Rows.Find(oVatPrzed.VatId)("Vat_Symbol") = "zw", "E", "S")
                Tabelka(l).vat_brutto_pokorekcie = 0
                Tabelka(l).vat_brutto = 0
                Tabelka(l).vat_vat = 0
                Tabelka(l).vat_vat_pokorekcie = 0
                Tabelka(l).vat_netto = 0
                Tabelka(l).vat_netto_pokorekcie = 0
            End If
            ' Needed when both ids were new: the search ran before the append, so pozycjaPo is
            ' still -1 and a second row with the same id would otherwise be added.
            If oVatPrzed.VatId = oVatPo.VatId Then pozycjaPo = pozycjaPrzed
            If pozycjaPo = -1 Then
                Dim l As Integer = Tabelka.Length
                ReDim Preserve Tabelka(l)
                pozycjaPo = l
                Tabelka(l).vat_id = oVatPo.VatId
                Tabelka(l).vat_stawka = oVatPo.VatProcent
                Tabelka(l).vat_symbol = IIf(Form1.vat.Rows.Find(oVatPo.VatId)("Vat_Symbol") = "zw", "E", "S")
                Tabelka(l).vat_brutto_pokorekcie = 0
                Tabelka(l).vat_brutto = 0
                Tabelka(l).vat_vat = 0
                Tabelka(l).vat_vat_pokorekcie = 0
                Tabelka(l).vat_netto = 0
                Tabelka(l).vat_netto_pokorekcie = 0

            End If

            ' Before values go to the old id's plain columns and after values to the new id's
            ' corrected columns. For example, net 100 moving from id 1 to id 2 adds 100 to row 1's
            ' vat_netto and 100 to row 2's vat_netto_pokorekcie.
            Tabelka(pozycjaPrzed).vat_brutto += oVatPrzed.WartoscBrutto
            Tabelka(pozycjaPo).vat_brutto_pokorekcie += oVatPo.WartoscBrutto
            Tabelka(pozycjaPrzed).vat_vat += oVatPrzed.WartoscVat
            Tabelka(pozycjaPo).vat_vat_pokorekcie += oVatPo.WartoscVat
            Tabelka(pozycjaPrzed).vat_netto += oVatPrzed.WartoscNetto
            Tabelka(pozycjaPo).vat_netto_pokorekcie += oVatPo.WartoscNetto


            ' The overall totals take the same amounts, so they stay equal to the row sums.
            SumaNetto += oVatPrzed.WartoscNetto
            SumaNettoPoKorekcie += oVatPo.WartoscNetto
            SumaBrutto += oVatPrzed.WartoscBrutto
            SumaBruttoPoKorekcie += oVatPo.WartoscBrutto
            SumaVat += oVatPrzed.WartoscVat
            SumaVatPoKorekcie += oVatPo.WartoscVat

        Catch ex As Exception
            blad("Błąd tabelki VAT", ex, Nothing, Nothing)
        End Try
        Return DodajKorektaTabelkaVat


    End Function
    ''' <summary>
    ''' Handles one correction position in the same way as DodajKorektaTabelkaVat, but uses the
    ''' after-discount values and takes the old and new id and rate from one object.
    ''' </summary>
    Public Sub DodajKorPoz(ByVal oPozKor As InsERT.SuPozycjaKorekty)
        Dim pozycjaPrzed As Integer = -1
        Dim pozycjaPo As Integer = -1
        Try

            ' With Or, both ids are always read. A DBNull id skips the position silently, and a
            ' Nothing oPozKor throws and is reported through blad.
            If IsDBNull(oPozKor.VatIdPoKorekcie) Or IsDBNull(oPozKor.VatId) Then
                Exit Sub
            End If
            For i As Integer = 0 To Tabelka.Length - 1
                With Tabelka(i)
                    If .vat_id = oPozKor.VatIdPoKorekcie Then pozycjaPo = i
                    If .vat_id = oPozKor.VatId Then pozycjaPrzed = i
                End With
            Next
            If pozycjaPrzed = -1 Then
                Dim l As Integer = Tabelka.Length
                ReDim Preserve Tabelka(l)
                pozycjaPrzed = l
                Tabelka(l).vat_id = oPozKor.VatId
                ' The old row takes VatProcent, and the new row below takes VatProcentPoKorekcie.
                Tabelka(l).vat_stawka = oPozKor.VatProcent
                Tabelka(l).vat_symbol = IIf(Form1.vat.Rows.Find(oPozKor.VatId)("Vat_Symbol") = "zw", "E", "S")
                Tabelka(l).vat_brutto_pokorekcie = 0
                Tabelka(l).vat_brutto = 0
                Tabelka(l).vat_vat = 0
                Tabelka(l).vat_vat_pokorekcie = 0
                Tabelka(l).vat_netto = 0
                Tabelka(l).vat_netto_pokorekcie = 0
            End If
            ' Same reason as in DodajKorektaTabelkaVat: it keeps a second row with the same id
            ' from being appended.
            If oPozKor.VatId = oPozKor.VatIdPoKorekcie Then pozycjaPo = pozycjaPrzed
            If pozycjaPo = -1 Then
                Dim l As Integer = Tabelka.Length
                ReDim Preserve Tabelka(l)
                pozycjaPo = l
                Tabelka(l).vat_id = oPozKor.VatIdPoKorekcie
                Tabelka(l).vat_stawka = oPozKor.VatProcentPoKorekcie
                Tabelka(l).vat_symbol = IIf(Form1.vat.Rows.Find(oPozKor.VatIdPoKorekcie)("Vat_Symbol") = "zw", "E", "S")
                Tabelka(l).vat_brutto_pokorekcie = 0
                Tabelka(l).vat_brutto = 0
                Tabelka(l).vat_vat = 0
                Tabelka(l).vat_vat_pokorekcie = 0
                Tabelka(l).vat_netto = 0
                Tabelka(l).vat_netto_pokorekcie = 0

            End If

            ' After-discount values are summed here, so rows built from positions reflect the
            ' discount, in the same columns as the VAT-line method uses.
            Tabelka(pozycjaPrzed).vat_brutto += oPozKor.WartoscBruttoPoRabacie
            Tabelka(pozycjaPo).vat_brutto_pokorekcie += oPozKor.WartoscBruttoPoRabaciePoKorekcie
            Tabelka(pozycjaPrzed).vat_vat += oPozKor.WartoscVatPoRabacie
            Tabelka(pozycjaPo).vat_vat_pokorekcie += oPozKor.WartoscVatPoRabaciePoKorekcie
            Tabelka(pozycjaPrzed).vat_netto += oPozKor.WartoscNettoPoRabacie
            Tabelka(pozycjaPo).vat_netto_pokorekcie += oPozKor.WartoscNettoPoRabaciePoKorekcie


            ' Same totals as the VAT-line method, so mixing both kinds of input adds into one set
            ' of sums.
            SumaNetto += oPozKor.WartoscNettoPoRabacie
            SumaNettoPoKorekcie += oPozKor.WartoscNettoPoRabaciePoKorekcie
            SumaBrutto += oPozKor.WartoscBruttoPoRabacie
            SumaBruttoPoKorekcie += oPozKor.WartoscBruttoPoRabaciePoKorekcie
            SumaVat += oPozKor.WartoscVatPoRabacie
            SumaVatPoKorekcie += oPozKor.WartoscVatPoRabaciePoKorekcie

        Catch ex As Exception
            blad("Błąd tabelki VAT", ex, Nothing, Nothing)
        End Try
    End Sub
End Class
