' Stands in for the ERP's API (namespace InsERT): what the ERP host hands to a plug-in: the
' running application (Navireo: database connection, operator, warehouse, its managers), a module window
' with its document list (Modul: the rows the user selected), and the licence text object.
' The host stand-in makes them with New Navireo(connection string, operator id, warehouse id)
' and New Modul(navireo, document ids ...).
Namespace InsERT

    Public Class Navireo
        Private ReadOnly mSesja As Sesja
        Private ReadOnly mBaza As NavireoBaza
        Private ReadOnly mDokumenty As SuDokumentyManager
        Private ReadOnly mKontrahenci As KontrahenciManager
        Private ReadOnly mTowary As TowaryManager

        ''' <summary>
        ''' The application as the host runs it: the ERP database (a SqlClient connection string
        ''' to the SQL Server stand-in), the logged-in operator (pd_Uzytkownik.uz_Id) and the
        ''' current warehouse (sl_Magazyn.mag_Id).
        ''' </summary>
        Public Sub New(ByVal PolaczenieStr As String, ByVal OperatorId As Integer, ByVal MagazynId As Integer)
            mSesja = New Sesja(PolaczenieStr, OperatorId, "", MagazynId)
            mSesja.Aplikacja = Me
            mBaza = New NavireoBaza(PolaczenieStr)
            mDokumenty = New SuDokumentyManager(mSesja)
            mKontrahenci = New KontrahenciManager(mSesja)
            mTowary = New TowaryManager(mSesja)
        End Sub

        Public ReadOnly Property Baza As NavireoBaza
            Get
                Return mBaza
            End Get
        End Property

        Public ReadOnly Property OperatorId As Integer
            Get
                Return mSesja.OperatorId
            End Get
        End Property

        Public ReadOnly Property MagazynId As Integer
            Get
                Return mSesja.MagazynId
            End Get
        End Property

        ''' <summary>Documents of the application; a loaded document's Aplikacja is this object.</summary>
        Public ReadOnly Property SuDokumentyManager As SuDokumentyManager
            Get
                Return mDokumenty
            End Get
        End Property

        ''' <summary>Customers and products of the application (the pickers' F2 adds through them).</summary>
        Public ReadOnly Property KontrahenciManager As KontrahenciManager
            Get
                Return mKontrahenci
            End Get
        End Property

        Public ReadOnly Property TowaryManager As TowaryManager
            Get
                Return mTowary
            End Get
        End Property
    End Class

    ''' <summary>The application's database.</summary>
    Public Class NavireoBaza
        Private ReadOnly mPolaczenieStr As String
        Private mPolaczenie As SqlConnection

        Friend Sub New(ByVal PolaczenieStr As String)
            mPolaczenieStr = PolaczenieStr
        End Sub

        ''' <summary>The application's open connection to its database.</summary>
        Public Function PolaczenieAdoNet4_0() As SqlConnection
            If mPolaczenie Is Nothing Then mPolaczenie = New SqlConnection(mPolaczenieStr)
            If mPolaczenie.State <> ConnectionState.Open Then mPolaczenie.Open()
            Return mPolaczenie
        End Function
    End Class

    ''' <summary>
    ''' A module window of the application with its document list: oModul(1) is the list,
    ''' oModul(1, row) one of its rows. The rows are 1 .. n, one per document given, all selected.
    ''' </summary>
    Public Class Modul
        Private ReadOnly mAplikacja As Navireo
        Private ReadOnly mLista As ModulLista

        Public Sub New(ByVal Aplikacja As Navireo, ByVal ParamArray ZaznaczoneDokumenty() As Integer)
            mAplikacja = Aplikacja
            mLista = New ModulLista(Aplikacja, ZaznaczoneDokumenty)
        End Sub

        Public ReadOnly Property Aplikacja As Navireo
            Get
                Return mAplikacja
            End Get
        End Property

        ''' <summary>The module's list (the stand-in's module has one list, number 1).</summary>
        Default Public ReadOnly Property Item(ByVal Lista As Integer) As ModulLista
            Get
                If Lista <> 1 Then Throw New ArgumentOutOfRangeException("Lista")
                Return mLista
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Lista As Integer, ByVal Wiersz As Integer) As ModulWiersz
            Get
                Return Item(Lista).Item(Wiersz)
            End Get
        End Property
    End Class

    Public Class ModulLista
        Private ReadOnly mAplikacja As Navireo
        Private ReadOnly mDokumenty() As Integer

        Friend Sub New(ByVal Aplikacja As Navireo, ByVal Dokumenty() As Integer)
            mAplikacja = Aplikacja
            mDokumenty = Dokumenty
        End Sub

        ''' <summary>The selected rows (row numbers).</summary>
        Public ReadOnly Property ZaznaczoneWiersze As List(Of Integer)
            Get
                Return Enumerable.Range(1, mDokumenty.Length).ToList()
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Wiersz As Integer) As ModulWiersz
            Get
                If Wiersz < 1 OrElse Wiersz > mDokumenty.Length Then Throw New ArgumentOutOfRangeException("Wiersz")
                Return New ModulWiersz(mAplikacja, mDokumenty(Wiersz - 1))
            End Get
        End Property
    End Class

    ''' <summary>A row of a module's document list: the columns of its dok__Dokument row.</summary>
    Public Class ModulWiersz
        Private ReadOnly mAplikacja As Navireo
        Private ReadOnly mDokId As Integer
        Private mDane As DataRow

        Friend Sub New(ByVal Aplikacja As Navireo, ByVal DokId As Integer)
            mAplikacja = Aplikacja
            mDokId = DokId
        End Sub

        Public ReadOnly Property Value(ByVal Kolumna As String) As Object
            Get
                If mDane Is Nothing Then
                    Dim dt As DataTable = Sesja.Tabela(mAplikacja.Baza.PolaczenieAdoNet4_0(), Nothing, "SELECT * FROM dbo.dok__Dokument WHERE dok_Id=@id", "@id", mDokId)
                    If dt.Rows.Count = 0 Then Throw New Exception("Brak dokumentu o identyfikatorze " & mDokId.ToString & " w bazie danych.")
                    mDane = dt.Rows(0)
                End If
                Return mDane(Kolumna)
            End Get
        End Property
    End Class

    ''' <summary>The licence text a plug-in component shows (KomponentInfo.Licencja).</summary>
    Public Class Licencja
        Public Property TekstLicencji As String = ""
    End Class

End Namespace
