Imports System.Data.SqlClient
Imports fenrerex

Namespace GT_BAZY_DANYCH
    ''' <summary>
    ''' The program's log table in the ERP database (e.g. dbo.ralsaza_LogEcodZKFS), created when
    ''' missing. Each record: glg_Id (identity), glg_PrgId (program number), glg_Rodzaj (kind of
    ''' record), glg_DokId, glg_Status, glg_KhId, glg_Info, glg_iParam1..3, glg_sParam1..3,
    ''' glg_DateTime. Quantities are kept in the int columns multiplied by 10000.
    ''' </summary>
    Public Class GTLogDB

        Private conn As SqlConnection
        Private ProgramNumer As Integer
        Private Tabela As String
        Private _LogInited As Boolean = False

        ''' <summary>
        ''' Creates the table when it does not exist; LogInited tells whether it is ready.
        ''' </summary>
        Public Sub New(ByVal SqlConn As SqlConnection, ByVal ProgramNumer As Integer, ByVal NazwaTabeli As String)
            conn = SqlConn
            Me.ProgramNumer = ProgramNumer
            Tabela = NazwaTabeli

            Dim komenda As String
            komenda = "If Not exists (Select * from sysobjects where id = object_id('[dbo].[" & Tabela & "]') and xtype = 'U') " & Wspolne_RALSAZA.NewLine
            komenda &= "CREATE TABLE [dbo].[" & Tabela & "] (" &
                "[glg_Id] [int] IDENTITY(1,1) NOT NULL PRIMARY KEY, " &
                "[glg_PrgId] [int] NOT NULL, " &
                "[glg_Rodzaj] [int] NOT NULL, " &
                "[glg_DokId] [int] NOT NULL, " &
                "[glg_Status] [int] NULL, " &
                "[glg_KhId] [int] NULL, " &
                "[glg_Info] [varchar] (1000) COLLATE Polish_CI_AS NULL, " &
                "[glg_iParam1] [int] NULL, " &
                "[glg_iParam2] [int] NULL, " &
                "[glg_iParam3] [int] NULL, " &
                "[glg_sParam1] [varchar] (255) COLLATE Polish_CI_AS NULL, " &
                "[glg_sParam2] [varchar] (255) COLLATE Polish_CI_AS NULL, " &
                "[glg_sParam3] [varchar] (255) COLLATE Polish_CI_AS NULL, " &
                "[glg_DateTime] [datetime] NULL) ON [PRIMARY]"
            _LogInited = Wspolne_RALSAZA.sql_Exec(conn, True, komenda, "Błąd tworzenia/sprawdzania tabeli logu " & Tabela)
        End Sub

        Public ReadOnly Property LogInited As Boolean
            Get
                Return _LogInited
            End Get
        End Property

        ''' <summary>The table's name as it goes into SQL text, e.g. dbo.ralsaza_LogEcodZKFS.</summary>
        Public ReadOnly Property LogTableName As String
            Get
                Return "dbo." & Tabela
            End Get
        End Property

        ''' <summary>
        ''' Adds a record (glg_PrgId is the program number given at creation) and returns its
        ''' glg_Id; a negative value after an error (shown through blad).
        ''' </summary>
        Public Function DodajZapisLog(ByVal Rodzaj As Integer, ByVal DokId As Integer, ByVal Status As Integer, ByVal KhId As Integer, ByVal Info As String,
                                      ByVal iParam1 As Integer, ByVal iParam2 As Integer, ByVal iParam3 As Integer,
                                      ByVal sParam1 As String, ByVal sParam2 As String, ByVal sParam3 As String,
                                      ByVal DataCzas As Date, Optional ByVal Trans As SqlTransaction = Nothing) As Integer
            Try
                Using cmd As New SqlCommand("INSERT INTO " & LogTableName & " (glg_PrgId, glg_Rodzaj, glg_DokId, glg_Status, glg_KhId, glg_Info, glg_iParam1, glg_iParam2, glg_iParam3, glg_sParam1, glg_sParam2, glg_sParam3, glg_DateTime) " &
                                            "VALUES (@glg_PrgId, @glg_Rodzaj, @glg_DokId, @glg_Status, @glg_KhId, @glg_Info, @glg_iParam1, @glg_iParam2, @glg_iParam3, @glg_sParam1, @glg_sParam2, @glg_sParam3, @glg_DateTime); " &
                                            "SELECT CAST(SCOPE_IDENTITY() AS int) AS glg_Id", conn, Trans)
                    cmd.Parameters.AddWithValue("@glg_PrgId", ProgramNumer)
                    cmd.Parameters.AddWithValue("@glg_Rodzaj", Rodzaj)
                    cmd.Parameters.AddWithValue("@glg_DokId", DokId)
                    cmd.Parameters.AddWithValue("@glg_Status", Status)
                    cmd.Parameters.AddWithValue("@glg_KhId", KhId)
                    cmd.Parameters.AddWithValue("@glg_Info", If(Info, ""))
                    cmd.Parameters.AddWithValue("@glg_iParam1", iParam1)
                    cmd.Parameters.AddWithValue("@glg_iParam2", iParam2)
                    cmd.Parameters.AddWithValue("@glg_iParam3", iParam3)
                    cmd.Parameters.AddWithValue("@glg_sParam1", If(sParam1, ""))
                    cmd.Parameters.AddWithValue("@glg_sParam2", If(sParam2, ""))
                    cmd.Parameters.AddWithValue("@glg_sParam3", If(sParam3, ""))
                    cmd.Parameters.AddWithValue("@glg_DateTime", DataCzas)
                    Return Convert.ToInt32(cmd.ExecuteScalar())
                End Using
            Catch ex As Exception
                Wspolne_RALSAZA.blad("Błąd zapisu do tabeli logu " & Tabela, ex, conn, Nothing)
                Return -1
            End Try
        End Function

    End Class
End Namespace
