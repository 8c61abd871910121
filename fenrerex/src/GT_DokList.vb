Imports System.Data.SqlClient
Imports fenrerex

Namespace GT_OTWARTE_DOKUMENTY
    ''' <summary>
    ''' Picker of ERP documents (dok__Dokument) of given types for a chosen period: a modal dialog
    ''' with the period above a searchable grid.
    ''' </summary>
    Public Class GT_DokList

        ''' <summary>How GTDokListInit reads its array of document types.</summary>
        Public Enum RodzajWyboruDokumentowEnum
            ''' <summary>Each value is type * 65536 + subtype (dok_Typ, dok_Podtyp): only those subtypes are listed.</summary>
            PodtypyDokumentow = 0
            ''' <summary>Each value is a type (dok_Typ): documents of every subtype of it are listed.</summary>
            GlownyTypDokumentuZaladujPodtypy = 1
        End Enum

        Public Structure StrDokResult
            Public DokId As Integer
        End Structure

        ' The periods, numbered as the program's enumWyborDatyOkresy.
        Private Shared ReadOnly NazwyOkresow() As String = {"Nieokreślony", "Bieżący dzień", "Bieżący tydzień", "Bieżący miesiąc",
            "Bieżący kwartał", "Bieżący rok", "Ostatnie 7 dni", "Ostatnie 30 dni", "Dowolny miesiąc", "Dowolny rok", "Dowolny okres",
            "Ostatnie 60 dni", "Poprzedni miesiąc", "Dowolny dzień"}

        Private Const KluczUstawien As String = "Software\RALSAZA\GT_DokList\"

        ''' <summary>
        ''' Shows the documents over fm and returns the chosen ones (an empty list when cancelled).
        ''' Typy are read as Rodzaj says. WyborWielu: several documents can be ticked. With
        ''' TylkoZMagazynu only documents of warehouse MagazynId are listed. The Pokaz* flags add the
        ''' columns original number, payer, recipient, net and gross value and delivery date
        ''' (dok_TerminRealizacji) to number and date. Szukaj is the starting text of the search box.
        ''' Okres is the period shown first (numbered as enumWyborDatyOkresy: 0 any date, 1 today ...);
        ''' with ZapamietajOkres the period chosen last time under the name NazwaUstawien is shown
        ''' instead, and the chosen one is kept for next time.
        ''' </summary>
        Public Shared Function GTDokListInit(ByVal fm As Form, ByVal conn As SqlConnection, ByVal Typy() As Integer, ByVal Rodzaj As RodzajWyboruDokumentowEnum,
                                             ByVal WyborWielu As Boolean, ByVal MagazynId As Integer, ByVal TylkoZMagazynu As Boolean,
                                             ByVal NazwaUstawien As String,
                                             ByVal PokazNumerOryginalny As Boolean, ByVal PokazPlatnika As Boolean, ByVal PokazOdbiorce As Boolean,
                                             ByVal PokazWartosc As Boolean, ByVal PokazTerminRealizacji As Boolean,
                                             ByVal Szukaj As String, ByVal Okres As Integer, ByVal ZapamietajOkres As Boolean) As List(Of StrDokResult)
            Dim wynik As New List(Of StrDokResult)

            Dim kol As New List(Of KeyValuePair(Of String, String))
            kol.Add(New KeyValuePair(Of String, String)("dok_NrPelny", "Numer"))
            kol.Add(New KeyValuePair(Of String, String)("dok_DataWyst", "Data wystawienia"))
            If PokazNumerOryginalny Then kol.Add(New KeyValuePair(Of String, String)("dok_NrPelnyOryg", "Numer oryginalny"))
            If PokazPlatnika Then kol.Add(New KeyValuePair(Of String, String)("Platnik", "Płatnik"))
            If PokazOdbiorce Then kol.Add(New KeyValuePair(Of String, String)("Odbiorca", "Odbiorca"))
            If PokazWartosc Then
                kol.Add(New KeyValuePair(Of String, String)("dok_WartNetto", "Wartość netto"))
                kol.Add(New KeyValuePair(Of String, String)("dok_WartBrutto", "Wartość brutto"))
            End If
            If PokazTerminRealizacji Then kol.Add(New KeyValuePair(Of String, String)("dok_TerminRealizacji", "Termin realizacji"))

            Dim DataOd As Date = Date.Today
            Dim DataDo As Date = Date.Today
            If ZapamietajOkres AndAlso Not String.IsNullOrEmpty(NazwaUstawien) Then CzytajUstawienia(NazwaUstawien, Okres, DataOd, DataDo)
            If Okres < 0 OrElse Okres >= NazwyOkresow.Length Then Okres = 0

            Using fmL As New GT_ListaWyboru("Wybór dokumentów", WyborWielu)
                Dim cmbOkres As New ComboBox
                cmbOkres.DropDownStyle = ComboBoxStyle.DropDownList
                cmbOkres.Width = 160
                cmbOkres.Items.AddRange(NazwyOkresow)
                Dim dtpOd As New DateTimePicker
                dtpOd.Format = DateTimePickerFormat.Short
                dtpOd.Width = 110
                dtpOd.Value = DataOd
                Dim dtpDo As New DateTimePicker
                dtpDo.Format = DateTimePickerFormat.Short
                dtpDo.Width = 110
                dtpDo.Value = DataDo
                Dim lbOkres As New Label
                lbOkres.Text = "Okres:"
                lbOkres.AutoSize = True
                lbOkres.Margin = New Padding(8, 8, 3, 0)
                Dim lbDo As New Label
                lbDo.Text = "-"
                lbDo.AutoSize = True
                lbDo.Margin = New Padding(3, 8, 3, 0)
                fmL.pnGora.Controls.AddRange(New Control() {lbOkres, cmbOkres, dtpOd, lbDo, dtpDo})

                Dim Wczytaj As Action = Sub()
                                            Dim wybrany As Integer = Math.Max(0, cmbOkres.SelectedIndex)
                                            dtpOd.Enabled = (wybrany = 8 OrElse wybrany = 9 OrElse wybrany = 10 OrElse wybrany = 13)
                                            dtpDo.Enabled = (wybrany = 10)
                                            Dim dt As DataTable = CzytajDokumenty(conn, Typy, Rodzaj, If(TylkoZMagazynu, MagazynId, -1), wybrany, dtpOd.Value, dtpDo.Value)
                                            If dt IsNot Nothing Then fmL.UstawDane(dt, "dok_Id", kol)
                                        End Sub
                cmbOkres.SelectedIndex = Okres
                Wczytaj()
                AddHandler cmbOkres.SelectedIndexChanged, Sub() Wczytaj()
                AddHandler dtpOd.ValueChanged, Sub() Wczytaj()
                AddHandler dtpDo.ValueChanged, Sub() Wczytaj()
                fmL.Szukaj = Szukaj

                If fmL.ShowDialog(fm) = DialogResult.OK Then
                    For Each id As Integer In fmL.WybraneId()
                        Dim r As New StrDokResult
                        r.DokId = id
                        wynik.Add(r)
                    Next
                    If ZapamietajOkres AndAlso Not String.IsNullOrEmpty(NazwaUstawien) Then ZapiszUstawienia(NazwaUstawien, cmbOkres.SelectedIndex, dtpOd.Value, dtpDo.Value)
                End If
            End Using
            Return wynik
        End Function

        ''' <summary>
        ''' The documents of the types, the warehouse (when MagazynId > 0) and the period; Nothing
        ''' after a read error (reported).
        ''' </summary>
        Private Shared Function CzytajDokumenty(ByVal conn As SqlConnection, ByVal Typy() As Integer, ByVal Rodzaj As RodzajWyboruDokumentowEnum,
                                                ByVal MagazynId As Integer, ByVal Okres As Integer, ByVal DataOd As Date, ByVal DataDo As Date) As DataTable
            Dim par As New List(Of SqlParameter)
            Dim warunki As New List(Of String)
            For i As Integer = 0 To Typy.Length - 1
                If Rodzaj = RodzajWyboruDokumentowEnum.PodtypyDokumentow Then
                    warunki.Add("(D.dok_Typ=@t" & i & " AND D.dok_Podtyp=@p" & i & ")")
                    par.Add(New SqlParameter("@t" & i, Typy(i) \ 65536))
                    par.Add(New SqlParameter("@p" & i, Typy(i) Mod 65536))
                Else
                    warunki.Add("D.dok_Typ=@t" & i)
                    par.Add(New SqlParameter("@t" & i, Typy(i)))
                End If
            Next
            Dim sql As String = "SELECT D.dok_Id, D.dok_NrPelny, D.dok_DataWyst, D.dok_NrPelnyOryg, ISNULL(P.adr_Nazwa,'') AS Platnik, ISNULL(O.adr_Nazwa,'') AS Odbiorca, " &
                "D.dok_WartNetto, D.dok_WartBrutto, D.dok_TerminRealizacji " &
                "FROM dbo.dok__Dokument D LEFT JOIN dbo.adr__Ewid P ON P.adr_IdObiektu=D.dok_PlatnikId AND P.adr_TypAdresu=1 " &
                "LEFT JOIN dbo.adr__Ewid O ON O.adr_IdObiektu=D.dok_OdbiorcaId AND O.adr_TypAdresu=1 " &
                "WHERE (" & If(warunki.Count = 0, "1=0", String.Join(" OR ", warunki)) & ")"
            If MagazynId > 0 Then
                sql &= " AND D.dok_MagId=@mag"
                par.Add(New SqlParameter("@mag", MagazynId))
            End If
            Dim od, doWyl As Date
            If PodajOkres(Okres, DataOd, DataDo, od, doWyl) Then
                sql &= " AND D.dok_DataWyst>=@od AND D.dok_DataWyst<@do"
                par.Add(New SqlParameter("@od", SqlDbType.DateTime) With {.Value = od})
                par.Add(New SqlParameter("@do", SqlDbType.DateTime) With {.Value = doWyl})
            End If
            sql &= " ORDER BY D.dok_DataWyst DESC, D.dok_Id DESC"

            Return GT_BAZY_DANYCH.CzytajTabele(conn, sql, "Błąd odczytu listy dokumentów.", Nothing, par)
        End Function

        ''' <summary>
        ''' The dates [od, doWyl) of the period (doWyl excluded); False for "Nieokreślony" (any date).
        ''' The "Dowolny" periods take their day, month or year from DataOd, "Dowolny okres" runs from
        ''' DataOd to DataDo.
        ''' </summary>
        Private Shared Function PodajOkres(ByVal Okres As Integer, ByVal DataOd As Date, ByVal DataDo As Date, ByRef od As Date, ByRef doWyl As Date) As Boolean
            Dim dzis As Date = Date.Today
            Select Case Okres
                Case 1 ' bieżący dzień
                    od = dzis : doWyl = dzis.AddDays(1)
                Case 2 ' bieżący tydzień, od poniedziałku
                    od = dzis.AddDays(-((CInt(dzis.DayOfWeek) + 6) Mod 7)) : doWyl = od.AddDays(7)
                Case 3 ' bieżący miesiąc
                    od = New Date(dzis.Year, dzis.Month, 1) : doWyl = od.AddMonths(1)
                Case 4 ' bieżący kwartał
                    od = New Date(dzis.Year, ((dzis.Month - 1) \ 3) * 3 + 1, 1) : doWyl = od.AddMonths(3)
                Case 5 ' bieżący rok
                    od = New Date(dzis.Year, 1, 1) : doWyl = od.AddYears(1)
                Case 6 ' ostatnie 7 dni
                    od = dzis.AddDays(-6) : doWyl = dzis.AddDays(1)
                Case 7 ' ostatnie 30 dni
                    od = dzis.AddDays(-29) : doWyl = dzis.AddDays(1)
                Case 8 ' dowolny miesiąc
                    od = New Date(DataOd.Year, DataOd.Month, 1) : doWyl = od.AddMonths(1)
                Case 9 ' dowolny rok
                    od = New Date(DataOd.Year, 1, 1) : doWyl = od.AddYears(1)
                Case 10 ' dowolny okres
                    od = DataOd.Date : doWyl = DataDo.Date.AddDays(1)
                Case 11 ' ostatnie 60 dni
                    od = dzis.AddDays(-59) : doWyl = dzis.AddDays(1)
                Case 12 ' poprzedni miesiąc
                    doWyl = New Date(dzis.Year, dzis.Month, 1) : od = doWyl.AddMonths(-1)
                Case 13 ' dowolny dzień
                    od = DataOd.Date : doWyl = od.AddDays(1)
                Case Else
                    Return False
            End Select
            Return True
        End Function

        Private Shared Sub CzytajUstawienia(ByVal Nazwa As String, ByRef Okres As Integer, ByRef DataOd As Date, ByRef DataDo As Date)
            Try
                Using k As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(KluczUstawien & Nazwa)
                    If k Is Nothing Then Exit Sub
                    Okres = CInt(k.GetValue("Okres", Okres))
                    DataOd = Date.ParseExact(CStr(k.GetValue("DataOd", DataOd.ToString("yyyy-MM-dd"))), "yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
                    DataDo = Date.ParseExact(CStr(k.GetValue("DataDo", DataDo.ToString("yyyy-MM-dd"))), "yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
                End Using
            Catch ex As Exception
                ' Settings that can't be read leave the defaults of the caller.
            End Try
        End Sub

        Private Shared Sub ZapiszUstawienia(ByVal Nazwa As String, ByVal Okres As Integer, ByVal DataOd As Date, ByVal DataDo As Date)
            Try
                Using k As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(KluczUstawien & Nazwa)
                    k.SetValue("Okres", Okres)
                    k.SetValue("DataOd", DataOd.ToString("yyyy-MM-dd"))
                    k.SetValue("DataDo", DataDo.ToString("yyyy-MM-dd"))
                End Using
            Catch ex As Exception
                ' Not keeping the period only costs choosing it again next time.
            End Try
        End Sub
    End Class
End Namespace
