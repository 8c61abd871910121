Imports System.Data.SqlClient
Imports fenrerex

Namespace GT_BAZY_DANYCH
    ''' <summary>
    ''' Opening and closing the connection to the ERP database, reading the rows of a query (for the
    ''' library's pickers), and the program's session record.
    ''' </summary>
    Public Module PolaczenieSQL

        ''' <summary>
        ''' Builds the connection string from Myconn's server, database and login (SqlSrv,
        ''' SqlBaza, WinAuth, SqlLogin, SqlHaslo), opens Myconn.SqlConn and reads the ERP database
        ''' version into Myconn.GTWersja and its edition into Myconn.Navireo (dbo.ins_wersja,
        ''' wer_Program 'Navireo'). Shows the error and returns False when the database can't be
        ''' opened.
        ''' </summary>
        Public Function UstawSQL(ByRef Myconn As Wspolne_RALSAZA.StructBazaSQL_NonCOM, ByVal Reg_Proj As String, ByVal Okno As Form) As Boolean
            Myconn.ConnectionString = PolaczenieString(Myconn)

            Dim Kursor As Cursor = Nothing
            If Okno IsNot Nothing Then
                Kursor = Okno.Cursor
                Okno.Cursor = Cursors.WaitCursor
            End If
            Try
                Myconn.SqlConn = New SqlConnection(Myconn.ConnectionString)
                Myconn.SqlConn.Open()
                Using cmd As New SqlCommand("SELECT ISNULL(MAX(wer_Wersja),0) AS wer_Wersja FROM dbo.ins_wersja", Myconn.SqlConn)
                    Myconn.GTWersja = Convert.ToInt32(cmd.ExecuteScalar())
                End Using
                Using cmd As New SqlCommand("SELECT COUNT(*) FROM dbo.ins_wersja WHERE wer_Program=@Program", Myconn.SqlConn)
                    cmd.Parameters.AddWithValue("@Program", "Navireo")
                    Myconn.Navireo = Convert.ToInt32(cmd.ExecuteScalar()) > 0
                End Using
            Catch ex As Exception
                Wspolne_RALSAZA.blad(If(String.IsNullOrEmpty(Reg_Proj), "", Reg_Proj & ": ") & "Błąd połączenia z bazą danych " & Myconn.SqlBaza & " na serwerze " & Myconn.SqlSrv, ex)
                Return False
            Finally
                If Okno IsNot Nothing Then Okno.Cursor = Kursor
            End Try
            Return True
        End Function

        ''' <summary>
        ''' The connection string of Myconn's server, database and login (SQL login or Windows
        ''' authentication, as WinAuth says).
        ''' </summary>
        Friend Function PolaczenieString(ByVal Myconn As Wspolne_RALSAZA.StructBazaSQL_NonCOM) As String
            Dim csb As New SqlConnectionStringBuilder
            csb.DataSource = If(Myconn.SqlSrv, "")
            csb.InitialCatalog = If(Myconn.SqlBaza, "")
            If Myconn.WinAuth Then
                csb.IntegratedSecurity = True
            Else
                csb.UserID = If(Myconn.SqlLogin, "")
                csb.Password = If(Myconn.SqlHaslo, "")
            End If
            Return csb.ConnectionString
        End Function

        ''' <summary>
        ''' The rows the query returns on conn (trans: the transaction open on it, if any); Nothing
        ''' after a read error, which is shown through blad with BladOpis.
        ''' </summary>
        Friend Function CzytajTabele(ByVal conn As SqlConnection, ByVal sql As String, ByVal BladOpis As String,
                                     Optional ByVal trans As SqlTransaction = Nothing, Optional ByVal Parametry As IEnumerable(Of SqlParameter) = Nothing) As DataTable
            Dim dt As New DataTable
            Try
                Using cmd As New SqlCommand(sql, conn, trans)
                    If Parametry IsNot Nothing Then cmd.Parameters.AddRange(Parametry.ToArray)
                    Using da As New SqlDataAdapter(cmd)
                        da.Fill(dt)
                    End Using
                End Using
            Catch ex As Exception
                Wspolne_RALSAZA.blad(BladOpis, ex, conn, Nothing)
                Return Nothing
            End Try
            Return dt
        End Function

        ''' <summary>
        ''' Closes the connection when it is open; Nothing is allowed.
        ''' </summary>
        Public Sub ZamknijSQL(ByVal SqlConn As SqlConnection)
            Try
                If SqlConn IsNot Nothing AndAlso SqlConn.State <> ConnectionState.Closed Then SqlConn.Close()
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Records the program's session of the operator in the ERP's session table (dbo.pd_Sesja,
        ''' id from dbo.ins_ident). Returns False when it can't be written.
        ''' </summary>
        Public Function SetInsertGT_pd_Sesja(ByVal UzytkownikId As Integer, ByVal Aplikacja As Wspolne_RALSAZA.pdSesjaApplicationId, ByVal SqlConn As SqlConnection) As Boolean
            Dim SesjaId As Integer = Wspolne_RALSAZA.tbl_insIdent_max_id(SqlConn, "pd_Sesja", 1, Nothing)
            If SesjaId < 0 Then Return False
            Try
                Using cmd As New SqlCommand("INSERT INTO dbo.pd_Sesja (ses_Id, ses_IdUzytkownika, ses_IdAplikacji, ses_Stanowisko, ses_Poczatek, ses_Aktywnosc) VALUES (@ses_Id, @ses_IdUzytkownika, @ses_IdAplikacji, @ses_Stanowisko, @ses_Poczatek, @ses_Aktywnosc)", SqlConn)
                    Dim Teraz As Date = Now
                    cmd.Parameters.AddWithValue("@ses_Id", SesjaId)
                    cmd.Parameters.AddWithValue("@ses_IdUzytkownika", UzytkownikId)
                    cmd.Parameters.AddWithValue("@ses_IdAplikacji", CInt(Aplikacja))
                    cmd.Parameters.AddWithValue("@ses_Stanowisko", Environment.MachineName)
                    cmd.Parameters.AddWithValue("@ses_Poczatek", Teraz)
                    cmd.Parameters.AddWithValue("@ses_Aktywnosc", Teraz)
                    cmd.ExecuteNonQuery()
                End Using
            Catch ex As Exception
                Return False
            End Try
            Return True
        End Function

    End Module
End Namespace
