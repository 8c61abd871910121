Imports System.Data.SqlClient
Imports fenrerex

Namespace GT_TOWARY
    ''' <summary>
    ''' List picker of products (tw__Towar), a modal dialog with a searchable grid.
    ''' </summary>
    Public Class GT_TwList

        ''' <summary>Which products the list holds.</summary>
        Public Enum RodzajTowarowEnum
            ''' <summary>Goods and services: every product.</summary>
            Wszystkie = 0
        End Enum

        Public Structure StrTwResult
            Public twSymbol As String
        End Structure

        ''' <summary>
        ''' Shows the list over fm and returns the chosen products (an empty list when cancelled).
        ''' JedenWybor: one product only, otherwise several can be ticked. PokazZablokowane: blocked
        ''' products (tw_Zablokowany) are listed too. The Pokaz* flags add the columns barcode, unit,
        ''' supplier's symbol and PKWiU to symbol and name. Szukaj is the starting text of the search
        ''' box; trans the open transaction of conn, if any.
        ''' </summary>
        Public Shared Function GTTwListInit(ByVal fm As Form, ByVal conn As SqlConnection, ByVal Rodzaj As RodzajTowarowEnum,
                                            ByVal JedenWybor As Boolean, ByVal PokazZablokowane As Boolean,
                                            ByVal PokazKodKreskowy As Boolean, ByVal PokazJednostke As Boolean,
                                            ByVal PokazSymbolDostawcy As Boolean, ByVal PokazPKWiU As Boolean,
                                            Optional ByVal Szukaj As String = "", Optional ByVal trans As SqlTransaction = Nothing) As List(Of StrTwResult)
            Dim wynik As New List(Of StrTwResult)
            Dim sql As String = "SELECT T.tw_Id, T.tw_Symbol, T.tw_Nazwa, ISNULL(T.tw_PodstKodKresk,'') AS EAN, T.tw_JednMiary, " &
                "ISNULL(T.tw_DostSymbol,'') AS DostSymbol, ISNULL(T.tw_PKWiU,'') AS PKWiU FROM dbo.tw__Towar T"
            If Not PokazZablokowane Then sql &= " WHERE T.tw_Zablokowany=0"
            sql &= " ORDER BY T.tw_Nazwa, T.tw_Symbol"

            Dim dt As DataTable = GT_BAZY_DANYCH.CzytajTabele(conn, sql, "Błąd odczytu listy towarów.", trans)
            If dt Is Nothing Then Return wynik

            Dim kol As New List(Of KeyValuePair(Of String, String))
            kol.Add(New KeyValuePair(Of String, String)("tw_Symbol", "Symbol"))
            kol.Add(New KeyValuePair(Of String, String)("tw_Nazwa", "Nazwa"))
            If PokazKodKreskowy Then kol.Add(New KeyValuePair(Of String, String)("EAN", "Kod kreskowy"))
            If PokazJednostke Then kol.Add(New KeyValuePair(Of String, String)("tw_JednMiary", "J.m."))
            If PokazSymbolDostawcy Then kol.Add(New KeyValuePair(Of String, String)("DostSymbol", "Symbol u dostawcy"))
            If PokazPKWiU Then kol.Add(New KeyValuePair(Of String, String)("PKWiU", "PKWiU"))

            For Each id As Integer In GT_ListaWyboru.Wybierz(fm, "Wybór towaru", Not JedenWybor, dt, "tw_Id", kol, Szukaj)
                Dim r As New StrTwResult
                r.twSymbol = dt.Select("tw_Id=" & id.ToString)(0)("tw_Symbol").ToString
                wynik.Add(r)
            Next
            Return wynik
        End Function
    End Class
End Namespace
