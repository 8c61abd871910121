' Stands in for the ERP's API (namespace InsERT, reached by the program, the library and the
' plug-in): not the vendor's code. This file holds what the stand-in's objects share: the
' connection to the ERP database (the SQL Server stand-in) and the operator and warehouse of
' the session. New ids are given by raising ins_ident (never below the table's MAX(id)).
Namespace InsERT

    Friend Class Sesja
        Friend ReadOnly PolaczenieStr As String
        Friend ReadOnly OperatorId As Integer
        Friend ReadOnly OperatorNazwa As String
        Friend MagazynId As Integer
        ''' <summary>The Navireo object of a plug-in's session; Nothing in a session of GT.Uruchom.</summary>
        Friend Aplikacja As Navireo

        Friend Sub New(ByVal PolaczenieStr As String, ByVal OperatorId As Integer, ByVal OperatorNazwa As String, ByVal MagazynId As Integer)
            Me.PolaczenieStr = PolaczenieStr
            Me.OperatorId = OperatorId
            Me.OperatorNazwa = OperatorNazwa
            Me.MagazynId = MagazynId
        End Sub

        Friend Function Polacz() As SqlConnection
            Dim c As New SqlConnection(PolaczenieStr)
            c.Open()
            Return c
        End Function

        Friend Shared Function Polecenie(ByVal c As SqlConnection, ByVal t As SqlTransaction, ByVal Sql As String, ByVal ParamArray Parametry() As Object) As SqlCommand
            ' Parametry: name, value, name, value ...; Nothing becomes NULL.
            Dim cmd As New SqlCommand(Sql, c, t)
            For i As Integer = 0 To Parametry.Length - 2 Step 2
                cmd.Parameters.AddWithValue(CStr(Parametry(i)), If(Parametry(i + 1) Is Nothing, DBNull.Value, Parametry(i + 1)))
            Next
            Return cmd
        End Function

        Friend Shared Function Tabela(ByVal c As SqlConnection, ByVal t As SqlTransaction, ByVal Sql As String, ByVal ParamArray Parametry() As Object) As DataTable
            Dim dt As New DataTable
            Using cmd As SqlCommand = Polecenie(c, t, Sql, Parametry)
                Using da As New SqlDataAdapter(cmd)
                    da.Fill(dt)
                End Using
            End Using
            Return dt
        End Function

        Friend Function Tabela(ByVal Sql As String, ByVal ParamArray Parametry() As Object) As DataTable
            Using c As SqlConnection = Polacz()
                Return Tabela(c, Nothing, Sql, Parametry)
            End Using
        End Function

        Friend Shared Function Wykonaj(ByVal c As SqlConnection, ByVal t As SqlTransaction, ByVal Sql As String, ByVal ParamArray Parametry() As Object) As Integer
            Using cmd As SqlCommand = Polecenie(c, t, Sql, Parametry)
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        Friend Shared Function Wartosc(ByVal c As SqlConnection, ByVal t As SqlTransaction, ByVal Sql As String, ByVal ParamArray Parametry() As Object) As Object
            Using cmd As SqlCommand = Polecenie(c, t, Sql, Parametry)
                Dim w As Object = cmd.ExecuteScalar()
                Return If(w Is Nothing, DBNull.Value, w)
            End Using
        End Function

        ''' <summary>
        ''' The condition naming a record (in the parameter @k) by its symbol when it is a string
        ''' (column Prefiks & "Symbol"), else by its id (Prefiks & "Id"); Prefiks is e.g. "kh_".
        ''' </summary>
        Friend Shared Function WarunekIdLubSymbol(ByVal Prefiks As String, ByVal IdLubSymbol As Object) As String
            If TypeOf IdLubSymbol Is String Then Return Prefiks & "Symbol=@k"
            Return Prefiks & "Id=@k"
        End Function

        ''' <summary>True when Tabela holds the record named by its id or symbol (see WarunekIdLubSymbol).</summary>
        Friend Function Istnieje(ByVal Tabela As String, ByVal Prefiks As String, ByVal IdLubSymbol As Object) As Boolean
            If IdLubSymbol Is Nothing OrElse IsDBNull(IdLubSymbol) Then Return False
            Using c As SqlConnection = Polacz()
                Return Not IsDBNull(Wartosc(c, Nothing, "SELECT " & Prefiks & "Id FROM dbo." & Tabela & " WHERE " & WarunekIdLubSymbol(Prefiks, IdLubSymbol), "@k", IdLubSymbol))
            End Using
        End Function

        ''' <summary>
        ''' Gives Ile new ids for Tabela (id column Kolumna) and returns the first one.
        ''' </summary>
        Friend Shared Function NoweId(ByVal c As SqlConnection, ByVal t As SqlTransaction, ByVal Tabela As String, ByVal Kolumna As String, Optional ByVal Ile As Integer = 1) As Integer
            Dim Ostatni As Object = Wartosc(c, t, "SELECT ido_Wartosc FROM dbo.ins_ident WHERE ido_Nazwa=@n", "@n", Tabela)
            Dim Max As Object = Wartosc(c, t, "SELECT MAX(" & Kolumna & ") FROM dbo." & Tabela)
            Dim Od As Integer = Math.Max(If(IsDBNull(Ostatni), 0, CInt(Ostatni)), If(IsDBNull(Max), 0, CInt(Max)))
            If IsDBNull(Ostatni) Then
                Wykonaj(c, t, "INSERT INTO dbo.ins_ident (ido_Nazwa, ido_Wartosc) VALUES (@n, @w)", "@n", Tabela, "@w", Od + Ile)
            Else
                Wykonaj(c, t, "UPDATE dbo.ins_ident SET ido_Wartosc=@w WHERE ido_Nazwa=@n", "@n", Tabela, "@w", Od + Ile)
            End If
            Return Od + 1
        End Function

        ''' <summary>Nothing and DBNull become DBNull, anything else the integer it holds.</summary>
        Friend Shared Function IdLubNull(ByVal v As Object) As Object
            If v Is Nothing OrElse IsDBNull(v) Then Return DBNull.Value
            Return CInt(v)
        End Function

        Friend Shared Function DataLubNull(ByVal v As Object) As Object
            If v Is Nothing OrElse IsDBNull(v) Then Return DBNull.Value
            Return CDate(v)
        End Function

        Friend Shared Function TekstLubNull(ByVal v As Object) As Object
            If v Is Nothing OrElse IsDBNull(v) Then Return DBNull.Value
            Return CStr(v)
        End Function

        Friend Shared Function Tekst(ByVal v As Object) As String
            If v Is Nothing OrElse IsDBNull(v) Then Return ""
            Return CStr(v)
        End Function

        Friend Shared Function Kwota(ByVal v As Object) As Decimal
            If v Is Nothing OrElse IsDBNull(v) Then Return 0D
            Return CDec(v)
        End Function
    End Class

End Namespace
