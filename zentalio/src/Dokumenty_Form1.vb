' Holds plain data classes nested in the form: document and buyer mapping data, country, order and
' PKWiU/CN records. It also holds a standalone warehouse record that fills itself from the
' database in its constructor. Fields start at -1, an empty string or 1 Jan 1900 until other code
' sets them. For warehouses, configuration value konf3.VInt4 decides where the GLN comes from: the
' warehouse description, a custom field, or nowhere.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Public Class cDokumentDaneKhZK
        Public ILNBuyer As String = ""
        Public ILNBuyerHQ As String = ""
        Public ILNDeliveryPoint As String = ""
        Public ILNInvoicee As String = ""
        Public ILNInvoiceeNIP As String = ""
        Public CodeByBuyer As String = ""

        Public IdBuyer As Integer = -1
        Public IdDeliveryPoint As Integer = -1

        Public IdZam As Integer = -1
        Public IdZamLog As Integer = -1
        Public IdAwizoLog As Integer = -1
        Public DokTyp As Integer = -1
        Public WersjaECOD As Integer = -1
        Public NumerWZ As String = ""
        Public NumerAwizo As String = ""
        Public DataAwizo As Date = New Date(1900, 1, 1)
        Public DataDostawyAwizo As Date = New Date(1900, 1, 1)
        ''' <summary>
        ''' Each instance creates its own three empty DataTables, so instances never share mapping
        ''' tables.
        ''' </summary>
        Public DTDaneMapowaniaZKAw As New DataTable
        Public DTDaneMapowaniaFS As New DataTable
        Public DTDaneMapowaniaDok As New DataTable
        Public UzyjDaneGLNzZK As Boolean = False
    End Class

    Public Class cPanstwo
        Public Id As Integer = -1
        Public Nazwa As String = ""
        Public Kod As String = ""
    End Class

    Public Class cDaneZamowienia
        Public DokId As Integer = -1
        Public DokNrPelny As String = ""
        Public DokNrPelnyOrg As String = ""
        Public DokDataWyst As Date = Date.Today
    End Class

    Public Class cPKWiUCN
        Public KodPKWiUCN As String = ""
        Public OpisPola As String = "PKWiU"
        Public WagaKg As Decimal = 0
    End Class

End Class

Public Class cDaneMagazynu

    Public Property MagId As Integer = -1
    Public Property MagSymbol As String = ""
    Public Property MagNazwa As String = ""
    Public Property MagOpis As String = ""
    Public Property GLN As String = ""
    Public Property Adres As String = ""
    Public Property KodPocztowy As String = ""
    Public Property Miejscowosc As String = ""
    Public Property ISOPanstwo As String = ""
    Public Property IdPanstwo As Integer = -1

    ''' <summary>
    ''' If the query fails or does not return exactly one row, every property keeps its default,
    ''' including MagId = -1.
    ''' </summary>
    Public Sub New(ByVal IdMagazynu As Integer)
        Dim wynik As Boolean
        Dim dtTemp As New DataTable
        ' The inner join to addresses of type 7 means a warehouse without such an address returns
        ' no row. When VInt4 is not positive, the fixed id -99999 is joined in place of a field
        ' id. W.* brings in all custom-data columns so one can be read by name later.
        Dim Sql As String = "SELECT M.mag_id, M.mag_Symbol, M.mag_Nazwa, M.mag_Opis, A.adr_Adres, A.adr_Miejscowosc, A.adr_Kod, A.adr_IdPanstwo, P.pwp_Pole as NazwaPola, W.* FROM dbo.sl_Magazyn M INNER JOIN dbo.adr__Ewid A ON a.adr_TypAdresu=7 AND A.adr_IdObiektu=M.mag_id LEFT JOIN dbo.pw_Dane W ON W.pwd_TypObiektu=-150 AND W.pwd_IdObiektu=M.mag_id LEFT JOIN dbo.pw_Pole P ON P.pwp_id=" & If(Form1.konf3.VInt4 > 0, Form1.konf3.VInt4.ToString, "-99999") & " WHERE M.mag_Id=" & IdMagazynu.ToString

        wynik = Wspolne_RALSAZA.sql_Select(Form1.Myconn.SqlConn, True, dtTemp, Sql, "Błąd odczytu danych magazynu", Nothing, 1500, Nothing)
        ' A duplicate row from the joins, such as two type-7 addresses, also leaves the defaults.
        If wynik = True AndAlso dtTemp.Rows.Count = 1 Then
            Dim r As DataRow
            r = dtTemp.Rows(0)
            _MagId = IdMagazynu

            Dim NazwaPola As String = ""

            If Not IsDBNull(r("mag_Symbol")) Then _MagSymbol = r("mag_Symbol")
            If Not IsDBNull(r("mag_Nazwa")) Then _MagNazwa = r("mag_Nazwa")
            If Not IsDBNull(r("mag_Opis")) Then _MagOpis = r("mag_Opis")

            If Not IsDBNull(r("adr_Adres")) Then _Adres = r("adr_Adres")
            If Not IsDBNull(r("adr_Miejscowosc")) Then _Miejscowosc = r("adr_Miejscowosc")
            If Not IsDBNull(r("adr_Kod")) Then _KodPocztowy = r("adr_Kod")
            If Not IsDBNull(r("adr_IdPanstwo")) Then _IdPanstwo = r("adr_IdPanstwo")

            ' NazwaPola is the name of the pw_Dane column that holds the GLN when a field is
            ' configured.
            If Not IsDBNull(r("NazwaPola")) Then NazwaPola = r("NazwaPola")

            ' If NazwaPola names a column absent from the result, r(NazwaPola) throws; the
            ' exception is swallowed and GLN stays empty.
            Try
                ' VInt4 = 0 takes the GLN from the description; a negative VInt4 leaves it empty.
                If Form1.konf3.VInt4 = 0 Then
                    _GLN = _MagOpis
                ElseIf Form1.konf3.VInt4 > 0 AndAlso Not String.IsNullOrEmpty(NazwaPola) AndAlso Not IsDBNull(r(NazwaPola)) Then
                    _GLN = r(NazwaPola)
                End If
            Catch ex As Exception

            End Try

            ' The ISO country code is looked up only for a positive country id.
            If _IdPanstwo > 0 Then _ISOPanstwo = Form1.PodajKodPanstwaISO3166(_IdPanstwo)
        End If

    End Sub

End Class
