' Stands in for the ERP's API (namespace InsERT): the entry object GT that starts a session of
' the ERP for a program (the library's GT_SferaGT), and the session object Subiekt with its
' managers. Login is checked against pd_Uzytkownik of the SQL Server stand-in's database.
Namespace InsERT

    Public Enum ProduktEnum
        gtaProduktSubiekt
    End Enum

    Public Class GT
        Public Property Produkt As ProduktEnum = ProduktEnum.gtaProduktSubiekt
        Public Property Serwer As String = ""
        Public Property Baza As String = ""
        ''' <summary>SQL login and its password (Autentykacja 0).</summary>
        Public Property Uzytkownik As String = ""
        Public Property UzytkownikHaslo As String = ""
        ''' <summary>0 SQL login, 1 Windows authentication.</summary>
        Public Property Autentykacja As Integer = 0
        ''' <summary>The operator: pd_Uzytkownik.uz_Id, and the operator's password.</summary>
        Public Property [Operator] As Integer
        Public Property OperatorHaslo As String = ""

        ''' <summary>
        ''' Opens the database, checks the operator and the password against pd_Uzytkownik and
        ''' gives the session. The warehouse is the main one of sl_Magazyn (else the first).
        ''' </summary>
        Public Function Uruchom() As Subiekt
            Dim b As New SqlConnectionStringBuilder
            b.DataSource = Serwer
            b.InitialCatalog = Baza
            If Autentykacja = 1 Then
                b.IntegratedSecurity = True
            Else
                b.UserID = Uzytkownik
                b.Password = UzytkownikHaslo
            End If

            Dim Uz As DataTable, Mag As DataTable
            Try
                Using c As New SqlConnection(b.ConnectionString)
                    c.Open()
                    Uz = Sesja.Tabela(c, Nothing, "SELECT uz_Id, uz_Nazwisko, uz_Imie, uz_Haslo FROM dbo.pd_Uzytkownik WHERE uz_Id=@id", "@id", [Operator])
                    Mag = Sesja.Tabela(c, Nothing, "SELECT mag_Id FROM dbo.sl_Magazyn ORDER BY mag_Glowny DESC, mag_Id")
                End Using
            Catch ex As SqlException
                Throw New Exception("Nie można połączyć się z bazą danych " & Baza & " na serwerze " & Serwer & ": " & ex.Message, ex)
            End Try

            If Uz.Rows.Count = 0 Then
                Throw New Exception("Brak operatora o identyfikatorze " & [Operator].ToString & " w bazie danych " & Baza & ".")
            End If
            Dim r As DataRow = Uz.Rows(0)
            If Sesja.Tekst(r("uz_Haslo")) <> If(OperatorHaslo, "") Then
                Throw New Exception("Błędne hasło operatora " & Sesja.Tekst(r("uz_Nazwisko")) & ".")
            End If
            If Mag.Rows.Count = 0 Then
                Throw New Exception("Brak magazynu w bazie danych " & Baza & ".")
            End If

            Dim Nazwa As String = (Sesja.Tekst(r("uz_Nazwisko")) & " " & Sesja.Tekst(r("uz_Imie"))).Trim
            Return New Subiekt(New Sesja(b.ConnectionString, CInt(r("uz_Id")), Nazwa, CInt(Mag.Rows(0)("mag_Id"))))
        End Function
    End Class

    Public Class Subiekt
        Private ReadOnly mSesja As Sesja
        Private ReadOnly mDokumenty As SuDokumentyManager
        Private ReadOnly mKontrahenci As KontrahenciManager
        Private ReadOnly mTowary As TowaryManager

        Friend Sub New(ByVal s As Sesja)
            mSesja = s
            mDokumenty = New SuDokumentyManager(s)
            mKontrahenci = New KontrahenciManager(s)
            mTowary = New TowaryManager(s)
        End Sub

        Public ReadOnly Property SuDokumentyManager As SuDokumentyManager
            Get
                Return mDokumenty
            End Get
        End Property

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

        ''' <summary>The warehouse new documents go to; it must be a row of sl_Magazyn.</summary>
        Public Property MagazynId As Integer
            Get
                Return mSesja.MagazynId
            End Get
            Set(ByVal value As Integer)
                Using c As SqlConnection = mSesja.Polacz()
                    If IsDBNull(Sesja.Wartosc(c, Nothing, "SELECT mag_Id FROM dbo.sl_Magazyn WHERE mag_Id=@id", "@id", value)) Then
                        Throw New Exception("Brak magazynu o identyfikatorze " & value.ToString & ".")
                    End If
                End Using
                mSesja.MagazynId = value
            End Set
        End Property

        ''' <summary>Ends the session (the stand-in holds no connection open between calls).</summary>
        Public Sub Zakoncz()
        End Sub
    End Class

End Namespace
