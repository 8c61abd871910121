Imports System.Data.SqlClient
Imports fenrerex

Namespace GT_KONTRAHENCI
    ''' <summary>
    ''' Search as you type for a customer or supplier (kh__Kontrahent with its main address in
    ''' adr__Ewid) by symbol, name, full name or NIP. See GT_Instynkt for the keys. F2 adds a new
    ''' customer through the ERP API object given to InitSfera, prefilled with the *NowegoKontrahenta
    ''' data, and takes it as the preliminary choice.
    ''' </summary>
    Public Class GT_KhInstynkt
        Inherits GT_Instynkt

        ''' <summary>The kind of document the customer is looked for (dok_Typ numbers).</summary>
        Public Enum GTTypDok
            FS = 2
        End Enum

        Public Event PoWybraniuKhEnter(ByVal KhSymbol As String, ByVal KhId As Integer)
        Public Event PoWstepnymWybraniuKhEnter(ByVal KhSymbol As String, ByVal KhId As Integer)

        Public Property NazwaNowegoKontrahenta As String = ""
        Public Property SymbolNowegoKontrahenta As String = ""
        Public Property AdresNowegoKontrahenta As String = ""
        Public Property KodPNowegoKontrahenta As String = ""
        Public Property MiastoNowegoKontrahenta As String = ""
        ''' <summary>sl_Panstwo id; -1 leaves the ERP's default country.</summary>
        Public Property PanstwoIdNowegoKontrahenta As Integer = -1
        Public Property NIPNowegoKontrahenta As String = ""

        ''' <summary>
        ''' Attaches the search to the text box (the name of the chosen customer goes there) and the
        ''' label (its symbol). SzerokoscListy is the list's width in pixels, IloscWierszy the number
        ''' of rows it shows at most. TypDok names the document the customer is wanted for; the
        ''' search offers every contractor for it (the program also matches suppliers with FS).
        ''' </summary>
        Public Sub Init(ByVal TekstNazwa As TextBox, ByVal EtykietaSymbol As Label, ByVal SqlConn As SqlConnection, ByVal TypDok As GTTypDok, ByVal SzerokoscListy As Integer, ByVal IloscWierszy As Integer)
            InitBaza(TekstNazwa, EtykietaSymbol, SqlConn, SzerokoscListy, IloscWierszy)
        End Sub

        Protected Overrides ReadOnly Property KolumnyListy As String()
            Get
                Return New String() {"Symbol", "Nazwa", "NIP", "Miejscowość"}
            End Get
        End Property

        Protected Overrides ReadOnly Property SzerokosciKolumn As Single()
            Get
                Return New Single() {0.2F, 0.4F, 0.2F, 0.2F}
            End Get
        End Property

        Private Const SqlKolumny As String = "SELECT K.kh_Id, K.kh_Symbol, ISNULL(A.adr_Nazwa,'') AS Nazwa, ISNULL(A.adr_NIP,'') AS NIP, ISNULL(A.adr_Miejscowosc,'') AS Miejscowosc " &
            "FROM dbo.kh__Kontrahent K LEFT JOIN dbo.adr__Ewid A ON A.adr_IdObiektu=K.kh_Id AND A.adr_TypAdresu=1 "

        Protected Overrides Function SqlSzukaj(ByVal IloscSlow As Integer) As String
            Dim sql As String = SqlKolumny.Replace("SELECT ", "SELECT TOP 100 ") & "WHERE 1=1"
            For i As Integer = 0 To IloscSlow - 1
                sql &= " AND (K.kh_Symbol LIKE @w" & i & " OR A.adr_Nazwa LIKE @w" & i & " OR A.adr_NazwaPelna LIKE @w" & i &
                       " OR REPLACE(A.adr_NIP,'-','') LIKE REPLACE(@w" & i & ",'-',''))"
            Next
            Return sql & " ORDER BY A.adr_Nazwa, K.kh_Symbol"
        End Function

        Protected Overrides Function SqlWgId() As String
            Return SqlKolumny & "WHERE K.kh_Id=@id"
        End Function

        Protected Overrides Function SqlWgSymbolu() As String
            Return SqlKolumny & "WHERE K.kh_Symbol=@symbol"
        End Function

        Protected Overrides Sub PoWyborzeWstepnym(ByVal Symbol As String, ByVal Id As Integer)
            RaiseEvent PoWstepnymWybraniuKhEnter(Symbol, Id)
        End Sub

        Protected Overrides Sub PoWyborze(ByVal Symbol As String, ByVal Id As Integer)
            RaiseEvent PoWybraniuKhEnter(Symbol, Id)
        End Sub

        ''' <summary>
        ''' A new customer through the ERP API: filled from the *NowegoKontrahenta data, shown in
        ''' the ERP's editor, saved. Returns its id.
        ''' </summary>
        Protected Overrides Function DodajNowyWSferze() As Integer
            Dim oKh As Object = oSfera.KontrahenciManager.DodajKontrahenta()
            Try
                oKh.Symbol = SymbolNowegoKontrahenta
                oKh.Nazwa = NazwaNowegoKontrahenta
                oKh.NazwaPelna = NazwaNowegoKontrahenta
                oKh.Ulica = AdresNowegoKontrahenta
                oKh.KodPocztowy = KodPNowegoKontrahenta
                oKh.Miejscowosc = MiastoNowegoKontrahenta
                If PanstwoIdNowegoKontrahenta > 0 Then oKh.Panstwo = PanstwoIdNowegoKontrahenta
                oKh.NIP = NIPNowegoKontrahenta
                oKh.Wyswietl(False)
                oKh.Zapisz()
                Return CInt(oKh.Identyfikator)
            Finally
                oKh.Zamknij()
            End Try
        End Function
    End Class
End Namespace
