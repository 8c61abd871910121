Imports System.Data.SqlClient
Imports fenrerex

Namespace GT_TOWARY
    ''' <summary>
    ''' Search as you type for a product (tw__Towar) by symbol, name, basic barcode or supplier's
    ''' symbol. See GT_Instynkt for the keys. F2 either adds a new product through the ERP API object
    ''' given to InitSfera, prefilled with the *NowegoTowaru data (UzywajSferyF2), or raises PoF2 for
    ''' the caller to return a product symbol, which is then taken as the preliminary choice.
    ''' </summary>
    Public Class GT_TwInstynkt
        Inherits GT_Instynkt

        ''' <summary>The kind of document the product is looked for (dok_Typ numbers).</summary>
        Public Enum GTTypDok
            FS = 2
        End Enum

        Public Event PoWybraniuTwEnter(ByVal TwSymbol As String, ByVal TwId As Integer)
        Public Event PoWstepnymWybraniuTwEnter(ByVal TwSymbol As String, ByVal TwId As Integer)
        Public Event PoF2(ByRef TwSymbol As String)

        Public Property NazwaNowegoTowaru As String = ""
        Public Property SymbolNowegoTowaru As String = ""
        Public Property EANNowegoTowaru As String = ""
        ''' <summary>sl_StawkaVAT id; -1 leaves the ERP's default rate.</summary>
        Public Property VatIdNowegoTowaru As Integer = -1
        Public Property OpisNowegoTowaru As String = ""
        Public Property UwagiNowegoTowaru As String = ""
        Public Property CenaNowegoTowaru As Decimal = 0D
        ''' <summary>When True, CenaNowegoTowaru is written to the new product as its catalogue price.</summary>
        Public Property CzyUstawCeneKartotekowa As Boolean = False
        ''' <summary>True: F2 adds a new product through the ERP API; False: F2 raises PoF2.</summary>
        Public Property UzywajSferyF2 As Boolean = True

        ''' <summary>
        ''' Attaches the search to the text box (the name of the chosen product goes there) and the
        ''' label (its symbol). SzerokoscListy is the list's width in pixels, IloscWierszy the number
        ''' of rows it shows at most. MagazynId and TypDok name the warehouse and the document the
        ''' product is wanted for; the search offers every product for them (the database keeps no
        ''' per-warehouse product lists).
        ''' </summary>
        Public Sub Init(ByVal TekstNazwa As TextBox, ByVal EtykietaSymbol As Label, ByVal MagazynId As Integer, ByVal SqlConn As SqlConnection, ByVal TypDok As GTTypDok, ByVal SzerokoscListy As Integer, ByVal IloscWierszy As Integer)
            InitBaza(TekstNazwa, EtykietaSymbol, SqlConn, SzerokoscListy, IloscWierszy)
        End Sub

        Protected Overrides ReadOnly Property KolumnyListy As String()
            Get
                Return New String() {"Symbol", "Nazwa", "Kod kreskowy", "J.m."}
            End Get
        End Property

        Protected Overrides ReadOnly Property SzerokosciKolumn As Single()
            Get
                Return New Single() {0.22F, 0.48F, 0.2F, 0.1F}
            End Get
        End Property

        Private Const SqlKolumny As String = "SELECT T.tw_Id, T.tw_Symbol, T.tw_Nazwa, ISNULL(T.tw_PodstKodKresk,'') AS EAN, T.tw_JednMiary FROM dbo.tw__Towar T "

        Protected Overrides Function SqlSzukaj(ByVal IloscSlow As Integer) As String
            Dim sql As String = SqlKolumny.Replace("SELECT ", "SELECT TOP 100 ") & "WHERE 1=1"
            For i As Integer = 0 To IloscSlow - 1
                sql &= " AND (T.tw_Symbol LIKE @w" & i & " OR T.tw_Nazwa LIKE @w" & i & " OR T.tw_PodstKodKresk LIKE @w" & i & " OR T.tw_DostSymbol LIKE @w" & i & ")"
            Next
            Return sql & " ORDER BY T.tw_Nazwa, T.tw_Symbol"
        End Function

        Protected Overrides Function SqlWgId() As String
            Return SqlKolumny & "WHERE T.tw_Id=@id"
        End Function

        Protected Overrides Function SqlWgSymbolu() As String
            Return SqlKolumny & "WHERE T.tw_Symbol=@symbol"
        End Function

        Protected Overrides Sub PoWyborzeWstepnym(ByVal Symbol As String, ByVal Id As Integer)
            RaiseEvent PoWstepnymWybraniuTwEnter(Symbol, Id)
        End Sub

        Protected Overrides Sub PoWyborze(ByVal Symbol As String, ByVal Id As Integer)
            RaiseEvent PoWybraniuTwEnter(Symbol, Id)
        End Sub

        Protected Overrides ReadOnly Property F2Lista As Boolean
            Get
                Return Not UzywajSferyF2
            End Get
        End Property

        Protected Overrides Sub PoF2Lista(ByRef Symbol As String)
            RaiseEvent PoF2(Symbol)
        End Sub

        ''' <summary>
        ''' A new product through the ERP API: filled from the *NowegoTowaru data, shown in the ERP's
        ''' editor, saved. Returns its id.
        ''' </summary>
        Protected Overrides Function DodajNowyWSferze() As Integer
            Dim oTw As Object = oSfera.TowaryManager.DodajTowar()
            Try
                oTw.Symbol = SymbolNowegoTowaru
                oTw.Nazwa = NazwaNowegoTowaru
                If Not String.IsNullOrEmpty(EANNowegoTowaru) Then oTw.KodyKreskowe.Podstawowy = EANNowegoTowaru
                If VatIdNowegoTowaru > 0 Then oTw.VatId = VatIdNowegoTowaru
                If Not String.IsNullOrEmpty(OpisNowegoTowaru) Then oTw.Opis = OpisNowegoTowaru
                If Not String.IsNullOrEmpty(UwagiNowegoTowaru) Then oTw.Uwagi = UwagiNowegoTowaru
                If CzyUstawCeneKartotekowa AndAlso CenaNowegoTowaru > 0 Then oTw.CenaKartotekowa = CenaNowegoTowaru
                oTw.Wyswietl(False)
                oTw.Zapisz()
                Return CInt(oTw.Identyfikator)
            Finally
                oTw.Zamknij()
            End Try
        End Function
    End Class
End Namespace
