' Stands in for the ERP's API (namespace InsERT): the managers of a session that create, load
' and check documents, customers and products in the SQL Server stand-in's database.
Namespace InsERT

    Public Class SuDokumentyManager
        Private ReadOnly mSesja As Sesja

        Friend Sub New(ByVal s As Sesja)
            mSesja = s
        End Sub

        ''' <summary>A new order from a customer (ZK, dok_Typ 16), not yet saved.</summary>
        Public Function DodajZK() As SuDokument
            Return New SuDokument(mSesja, 16, 0)
        End Function

        ''' <summary>A new purchase invoice (FZ, dok_Typ 1), not yet saved.</summary>
        Public Function DodajFZ() As SuDokument
            Return New SuDokument(mSesja, 1, 0)
        End Function

        ''' <summary>
        ''' A new purchase correction (KFZ, dok_Typ 5) of an invoice that is not in the database:
        ''' the corrected invoice is given by DoDokumentuNumerPelny and DoDokumentuDataWystawienia,
        ''' each line holds its values before and after the correction.
        ''' </summary>
        Public Function DodajKFZn() As SuDokument
            Return New SuDokument(mSesja, 5, 0)
        End Function

        ''' <summary>Loads a saved document (dok__Dokument with its dok_Pozycja and dok_Vat rows).</summary>
        Public Function WczytajDokument(ByVal Identyfikator As Object) As SuDokument
            Return SuDokument.Wczytaj(mSesja, CInt(Identyfikator))
        End Function
    End Class

    ''' <summary>
    ''' Customers and suppliers. A customer is named by its id (a number) or by its symbol
    ''' (a string, kh_Symbol).
    ''' </summary>
    Public Class KontrahenciManager
        Private ReadOnly mSesja As Sesja

        Friend Sub New(ByVal s As Sesja)
            mSesja = s
        End Sub

        Public Function Istnieje(ByVal IdLubSymbol As Object) As Boolean
            Return mSesja.Istnieje("kh__Kontrahent", "kh_", IdLubSymbol)
        End Function

        Public Function Wczytaj(ByVal IdLubSymbol As Object) As Kontrahent
            Return Kontrahent.Wczytaj(mSesja, IdLubSymbol)
        End Function

        Public Function WczytajKontrahenta(ByVal IdLubSymbol As Object) As Kontrahent
            Return Kontrahent.Wczytaj(mSesja, IdLubSymbol)
        End Function

        ''' <summary>A new customer, saved by its Zapisz.</summary>
        Public Function DodajKontrahenta() As Kontrahent
            Return New Kontrahent(mSesja)
        End Function
    End Class

    ''' <summary>Products. A product is named by its id (a number) or by its symbol (tw_Symbol).</summary>
    Public Class TowaryManager
        Private ReadOnly mSesja As Sesja

        Friend Sub New(ByVal s As Sesja)
            mSesja = s
        End Sub

        Public Function Istnieje(ByVal IdLubSymbol As Object) As Boolean
            Return mSesja.Istnieje("tw__Towar", "tw_", IdLubSymbol)
        End Function

        Public Function Wczytaj(ByVal IdLubSymbol As Object) As Towar
            Return Towar.Wczytaj(mSesja, IdLubSymbol)
        End Function

        Public Function WczytajTowar(ByVal IdLubSymbol As Object) As Towar
            Return Towar.Wczytaj(mSesja, IdLubSymbol)
        End Function

        ''' <summary>A new product, saved by its Zapisz.</summary>
        Public Function DodajTowar() As Towar
            Return New Towar(mSesja)
        End Function
    End Class

End Namespace
