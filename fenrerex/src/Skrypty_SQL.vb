' Loads a table of SQL script versions from a compressed container read through CompressedFile,
' then returns the script batches for a script id and version. Init_Skrypty_SQL_Tabele reads two
' sections into the public tables: DEKLARACJA_SKRYPTOW with rows id,name and
' DEKLARACJA_SKRYPTOW_POZYCJA with rows id,min,max,add section,restore section.
' znajdz_wersje_skryptu picks a section name from the second table, and ReadSqlScripts reads that
' section split into GO batches. The program version also serves as the CompressedFile program
' number, so it has to equal the number in the file header.
Namespace fenrerex
Public Class Skrypty_SQL
    Public Structure wlasne_skrypty
        Public Id As Short
        Public ScriptName As String
    End Structure

    Public Structure wlasne_skrypty_poz
        Public Id As Short
        Public min_ver As Integer
        Public max_ver As Integer
        Public nazwa_funkcji_SQL_w_pliku_dodaj As String
        Public nazwa_funkcji_SQL_w_pliku_przywroc As String
    End Structure

    Private Pinitialized As Boolean

    Private Pfilename As String
    Private Pwersja_programu As Integer = -1
    Public tbl_wlasne_skrypty_poz(-1) As wlasne_skrypty_poz
    Public tbl_wlasne_skrypty(-1) As wlasne_skrypty

    Public ReadOnly Property tbl_initialized As Boolean
        Get
            Return Pinitialized
        End Get
    End Property

    ''' <summary>
    ''' Loads only when a name is given and the version is above 0; otherwise
    ''' Init_Skrypty_SQL_Tabele has to be called later.
    ''' </summary>
    Public Sub New(Optional ByVal nazwa_pliku As String = Nothing, Optional ByVal wersja_programu As Short = -1)
        If nazwa_pliku IsNot Nothing And wersja_programu > 0 Then
            Init_Skrypty_SQL_Tabele(nazwa_pliku, wersja_programu)

        End If
    End Sub
    ''' <summary>
    ''' A missing file returns False and leaves the earlier tables and state as they were. When the
    ''' version differs from the file's header number, BladNr is nonzero after the first section
    ''' read and nothing is parsed.
    ''' </summary>
    Public Function Init_Skrypty_SQL_Tabele(ByVal nazwa_pliku As String, ByVal wersja_programu As Byte) As Boolean
        Dim res As Boolean = False
        Dim dodaj_lista_skryptow, dodaj_lista_skryptow_pozycje As Boolean
        dodaj_lista_skryptow = False
        dodaj_lista_skryptow_pozycje = False
        If (IO.File.Exists(nazwa_pliku)) Then
            Pinitialized = False
            ReDim Me.tbl_wlasne_skrypty_poz(-1)
            ReDim Me.tbl_wlasne_skrypty(-1)
            Pfilename = nazwa_pliku
            Dim my_dekoder As New CompressedFile(nazwa_pliku, wersja_programu)
            Dim temp_str As String

            temp_str = my_dekoder.CzytajSekcjeDanych("DEKLARACJA_SKRYPTOW")
            If my_dekoder.BladNr = 0 Then
                dodaj_lista_skryptow = Init_Deklaracja_Skryptow(temp_str)
                ' Each section read decompresses the file again from the start.
                temp_str = my_dekoder.CzytajSekcjeDanych("DEKLARACJA_SKRYPTOW_POZYCJA")
                If my_dekoder.BladNr = 0 Then
                    dodaj_lista_skryptow_pozycje = Init_Deklaracja_Skryptow_Pozycje(temp_str)

                End If
            End If

            ' The tables are cleared above, so rows from a failed call stay only until the next
            ' call, and the tables are not marked initialized.
            If dodaj_lista_skryptow And dodaj_lista_skryptow_pozycje Then
                res = True
                Pinitialized = True
                Pwersja_programu = wersja_programu
            End If
        End If

        Return res
    End Function

    Private Function Init_Deklaracja_Skryptow_Pozycje(ByVal tmpstr As String) As Boolean
        Dim res As Boolean = True
        ' Only rows with exactly five comma-separated fields are kept; blank or other lines are
        ' skipped silently. Val takes the leading number of a field, so text that is not a number
        ' becomes 0. A failing row shows a message and makes the result False, but later rows
        ' still load.
        Dim Linia_Tabeli() As String = tmpstr.Split(vbCrLf)
        For Each linia As String In Linia_Tabeli
            Dim tmp_s() As String = linia.Split(",")
            If tmp_s.Length = 5 Then
                Try
                    Dim indx As Integer = Me.tbl_wlasne_skrypty_poz.Length
                    ReDim Preserve Me.tbl_wlasne_skrypty_poz(indx)
                    Me.tbl_wlasne_skrypty_poz(indx).Id = CDbl(Val(tmp_s(0)))
                    Me.tbl_wlasne_skrypty_poz(indx).min_ver = CDbl(Val(tmp_s(1)))
                    Me.tbl_wlasne_skrypty_poz(indx).max_ver = CDbl(Val(tmp_s(2)))
                    Me.tbl_wlasne_skrypty_poz(indx).nazwa_funkcji_SQL_w_pliku_dodaj = tmp_s(3)
                    Me.tbl_wlasne_skrypty_poz(indx).nazwa_funkcji_SQL_w_pliku_przywroc = tmp_s(4)
                Catch ex As Exception
                    res = False
                    MsgBox("Błąd czytania skryptów pozycji. Linia: " + linia)
                End Try
            End If
        Next

        Return res
    End Function

    Private Function Init_Deklaracja_Skryptow(ByVal tmpstr As String) As Boolean
        Dim res As Boolean = True
        Dim Linia_Tabeli() As String = tmpstr.Split(vbCrLf)
        For Each linia As String In Linia_Tabeli
            Try
                Dim tmp_s() As String = linia.Split(",")
                ' A name containing a comma gives more than two fields, so that row is skipped.
                If tmp_s.Length = 2 Then
                    Dim indx As Integer = Me.tbl_wlasne_skrypty.Length
                    ReDim Preserve Me.tbl_wlasne_skrypty(indx)
                    Me.tbl_wlasne_skrypty(indx).ScriptName = tmp_s(1)
                    Me.tbl_wlasne_skrypty(indx).Id = CDbl(Val(tmp_s(0)))
                End If
            Catch ex As Exception
                res = False
                MsgBox("Bład dekodowania Deklaracji Skryptów, linia: " + linia)
            End Try
        Next

        Return res
    End Function

    ''' <summary>
    ''' Matches the id and an inclusive min to max range. The loop does not stop at a match, so the
    ''' last matching row wins. Example: rows 5,1,10,A,R and 5,8,20,B,S with version 9 both match
    ''' and give B, or S when oryginalna is True. Returns "" when the tables are not initialized or
    ''' nothing matches.
    ''' </summary>
    Public Function znajdz_wersje_skryptu(ByVal oryginalna As Boolean, ByVal wersja_gt As Integer, ByVal id_skryptu As Short) As String
        Dim nazwa_skryptu As String = ""
        If Pinitialized Then
            For indx As Short = 0 To Me.tbl_wlasne_skrypty_poz.Length - 1
                If Me.tbl_wlasne_skrypty_poz(indx).Id = id_skryptu And wersja_gt >= Me.tbl_wlasne_skrypty_poz(indx).min_ver And wersja_gt <= Me.tbl_wlasne_skrypty_poz(indx).max_ver Then
                    If oryginalna Then
                        nazwa_skryptu = Me.tbl_wlasne_skrypty_poz(indx).nazwa_funkcji_SQL_w_pliku_przywroc
                    Else
                        nazwa_skryptu = Me.tbl_wlasne_skrypty_poz(indx).nazwa_funkcji_SQL_w_pliku_dodaj
                    End If
                End If

            Next
        End If

        Return nazwa_skryptu
    End Function

    ''' <summary>
    ''' Each call opens a fresh CompressedFile that reads from the start. Returns an empty array
    ''' when the tables are not initialized or the file is gone; a missing section gives one empty
    ''' string instead.
    ''' </summary>
    Public Function ReadSqlScripts(ByVal skrypt_nazwa As String) As String()
        Dim myDeCrypto As CompressedFile = Nothing
        Dim skrypt(-1) As String

        If Pinitialized Then
            myDeCrypto = New CompressedFile(Pfilename, Pwersja_programu)

            If myDeCrypto.BladNr = 0 Then
                skrypt = myDeCrypto.ReadSqlScript(skrypt_nazwa)
            End If
        End If

        Return skrypt
    End Function
End Class
End Namespace
