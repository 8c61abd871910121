Imports System.Data.SqlClient
Imports fenrerex

Namespace GT_KONTRAHENCI
    ''' <summary>
    ''' List picker of customers and suppliers (kh__Kontrahent with the main address in adr__Ewid),
    ''' a modal dialog with a searchable grid.
    ''' </summary>
    Public Class GT_KhList

        ''' <summary>Which contractors the list holds.</summary>
        Public Enum RodzajKontrahentowEnum
            ''' <summary>Customers and suppliers: every contractor.</summary>
            OdbirocyDostawcy = 0
        End Enum

        Public Structure StrKhResult
            Public KhId As Integer
        End Structure

        ''' <summary>
        ''' Shows the list over fm and returns the chosen contractors (an empty list when cancelled).
        ''' JedenWybor: one contractor only, otherwise several can be ticked. PokazZablokowanych:
        ''' blocked contractors (kh_Zablokowany) are listed too. The Pokaz* flags add the columns
        ''' full name, NIP, address, postcode and town to symbol and name. Szukaj is the starting text
        ''' of the search box; trans the open transaction of conn, if any.
        ''' </summary>
        Public Shared Function GTKhListInit(ByVal fm As Form, ByVal conn As SqlConnection, ByVal Rodzaj As RodzajKontrahentowEnum,
                                            ByVal JedenWybor As Boolean, ByVal PokazZablokowanych As Boolean,
                                            ByVal PokazNazwePelna As Boolean, ByVal PokazNIP As Boolean, ByVal PokazAdres As Boolean,
                                            ByVal PokazKodPocztowy As Boolean, ByVal PokazMiejscowosc As Boolean,
                                            Optional ByVal Szukaj As String = "", Optional ByVal trans As SqlTransaction = Nothing) As List(Of StrKhResult)
            Dim wynik As New List(Of StrKhResult)
            Dim sql As String = "SELECT K.kh_Id, K.kh_Symbol, ISNULL(A.adr_Nazwa,'') AS Nazwa, ISNULL(A.adr_NazwaPelna,'') AS NazwaPelna, " &
                "ISNULL(A.adr_NIP,'') AS NIP, ISNULL(A.adr_Adres,'') AS Adres, ISNULL(A.adr_Kod,'') AS KodPocztowy, ISNULL(A.adr_Miejscowosc,'') AS Miejscowosc " &
                "FROM dbo.kh__Kontrahent K LEFT JOIN dbo.adr__Ewid A ON A.adr_IdObiektu=K.kh_Id AND A.adr_TypAdresu=1"
            If Not PokazZablokowanych Then sql &= " WHERE K.kh_Zablokowany=0"
            sql &= " ORDER BY A.adr_Nazwa, K.kh_Symbol"

            Dim dt As DataTable = GT_BAZY_DANYCH.CzytajTabele(conn, sql, "Błąd odczytu listy kontrahentów.", trans)
            If dt Is Nothing Then Return wynik

            Dim kol As New List(Of KeyValuePair(Of String, String))
            kol.Add(New KeyValuePair(Of String, String)("kh_Symbol", "Symbol"))
            kol.Add(New KeyValuePair(Of String, String)("Nazwa", "Nazwa"))
            If PokazNazwePelna Then kol.Add(New KeyValuePair(Of String, String)("NazwaPelna", "Nazwa pełna"))
            If PokazNIP Then kol.Add(New KeyValuePair(Of String, String)("NIP", "NIP"))
            If PokazAdres Then kol.Add(New KeyValuePair(Of String, String)("Adres", "Adres"))
            If PokazKodPocztowy Then kol.Add(New KeyValuePair(Of String, String)("KodPocztowy", "Kod pocztowy"))
            If PokazMiejscowosc Then kol.Add(New KeyValuePair(Of String, String)("Miejscowosc", "Miejscowość"))

            For Each id As Integer In GT_ListaWyboru.Wybierz(fm, "Wybór kontrahenta", Not JedenWybor, dt, "kh_Id", kol, Szukaj)
                Dim r As New StrKhResult
                r.KhId = id
                wynik.Add(r)
            Next
            Return wynik
        End Function
    End Class
End Namespace
