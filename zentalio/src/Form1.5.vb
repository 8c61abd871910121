' Configures the DGVdane grid for two document views, routes the bt_dodaj button to the routine
' picked by the radio buttons, and unpacks ZIP archives entry by entry. Both grid routines bind
' DTdokumenty, hide every column, and then show, label, order and size a fixed set of named
' columns. Those names must already exist in DTdokumenty when the column-count check passes. The
' ZIP routine extracts each entry to its own temporary file and passes it to DodajFZ_XML or
' DodajFZ_EDIFACT by extension. It then edits the shared LSkasujPlikiXML list so that the archive,
' not the temporary file, stays queued. Errors go to blad and end the routine rather than being
' thrown further.
Option Explicit On

Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.IO
Imports System.Xml
Imports ADODB
Imports ICSharpCode.SharpZipLib.Zip
Imports System.Runtime.CompilerServices


Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sets up the grid with only two user-editable columns: do_NrZam and do_DataWystZM. Unlike
    ''' ustaw_dane_ZD, it keeps whatever rows DTdokumenty already holds.
    ''' </summary>
    Private Sub ustaw_dane_potw_zamowienie()
        DGVdane.DataSource = DTdokumenty
        dt2picker = False
        ' Hiding and locking every bound column first means that only the columns named below are
        ' shown. Only those explicitly set back to ReadOnly = False can be edited.
        For Each k As DataColumn In DTdokumenty.Columns
            DGVdane.Columns(k.ColumnName).Visible = False
            DGVdane.Columns(k.ColumnName).ReadOnly = True
        Next
        ' The grid itself must not be read-only, or the per-column ReadOnly = False settings on
        ' do_NrZam and do_DataWystZM would have no effect. EditOnKeystroke starts editing as soon
        ' as the user types in a cell.
        DGVdane.ReadOnly = False
        DGVdane.EditMode = DataGridViewEditMode.EditOnKeystroke
        DGVdane.ShowEditingIcon = True

        ' With fewer than four columns the bound table has no usable schema yet, so all column
        ' setup is skipped and the grid keeps every column hidden.
        If DGVdane.ColumnCount >= 4 Then
            DGVdane.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            DGVdane.Columns("do_DataWyst").Visible = True
            DGVdane.Columns("do_DataWyst").HeaderText = "Data wyst."
            DGVdane.Columns("do_DataWyst").DisplayIndex = 0
            DGVdane.Columns("do_DataWyst").DefaultCellStyle.Format = "yyyy-MM-dd"
            DGVdane.Columns("do_DataWyst").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            ' Columns with AutoSizeMode None keep their fixed pixel Width under Fill mode. Only
            ' the FillWeight columns share the remaining width.
            DGVdane.Columns("do_DataWyst").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            DGVdane.Columns("do_DataWyst").Resizable = DataGridViewTriState.NotSet
            DGVdane.Columns("do_DataWyst").Width = 80
            DGVdane.Columns("do_finazwa").Visible = True
            DGVdane.Columns("do_finazwa").HeaderText = "Firma"
            ' The fill columns split the spare width in proportion to their weights, 150 : 90 :
            ' 90. With 660 px left, "Firma" gets 300 px and each order-number column gets 180 px.
            DGVdane.Columns("do_finazwa").FillWeight = 150
            DGVdane.Columns("do_finazwa").DisplayIndex = 1
            DGVdane.Columns("do_NrOryg").Visible = True
            DGVdane.Columns("do_NrOryg").HeaderText = "Numer zam. Subiekt"
            DGVdane.Columns("do_NrOryg").FillWeight = 90
            DGVdane.Columns("do_NrOryg").DisplayIndex = 2
            DGVdane.Columns("do_DataDuplikat").Visible = True
            DGVdane.Columns("do_DataDuplikat").DisplayIndex = 3
            ' The delivery date is displayed but stays locked. Only the customer order number and
            ' the order date are left editable.
            DGVdane.Columns("do_DataDuplikat").ReadOnly = True
            DGVdane.Columns("do_DataDuplikat").HeaderText = "Data dostawy"
            DGVdane.Columns("do_DataDuplikat").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            DGVdane.Columns("do_DataDuplikat").DefaultCellStyle.Format = "yyyy-MM-dd"
            DGVdane.Columns("do_DataDuplikat").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            DGVdane.Columns("do_DataDuplikat").Resizable = DataGridViewTriState.NotSet
            DGVdane.Columns("do_DataDuplikat").Width = 90
            DGVdane.Columns("do_NrZam").Visible = True
            DGVdane.Columns("do_NrZam").HeaderText = "Numer zam. klienta"
            DGVdane.Columns("do_NrZam").FillWeight = 90
            DGVdane.Columns("do_NrZam").DisplayIndex = 4
            DGVdane.Columns("do_NrZam").ReadOnly = False  'umożliwiamy edycję
            DGVdane.Columns("do_DataWystZM").Visible = True
            DGVdane.Columns("do_DataWystZM").HeaderText = "Data zam."
            DGVdane.Columns("do_DataWystZM").DisplayIndex = 5
            DGVdane.Columns("do_DataWystZM").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            DGVdane.Columns("do_DataWystZM").DefaultCellStyle.Format = "yyyy-MM-dd"
            DGVdane.Columns("do_DataWystZM").ReadOnly = False      'umożliwiamy edycję
            DGVdane.Columns("do_DataWystZM").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            DGVdane.Columns("do_DataWystZM").Resizable = DataGridViewTriState.NotSet
            DGVdane.Columns("do_DataWystZM").Width = 85
            DGVdane.Columns("do_WartBrutto").Visible = True
            DGVdane.Columns("do_WartBrutto").HeaderText = "Wart. brutto"
            DGVdane.Columns("do_WartBrutto").DisplayIndex = 6
            DGVdane.Columns("do_WartBrutto").ReadOnly = True
            ' Groups digits by thousands and always shows two decimals. Under a culture with comma
            ' grouping, 1234567.5 shows as 1,234,567.50 and 0 shows as 0.00.
            DGVdane.Columns("do_WartBrutto").DefaultCellStyle.Format = "###,###,###,##0.00"
            DGVdane.Columns("do_WartBrutto").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            DGVdane.Columns("do_WartBrutto").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            DGVdane.Columns("do_WartBrutto").Resizable = DataGridViewTriState.NotSet
            DGVdane.Columns("do_WartBrutto").Width = 110
            ' Sorting happens after the columns are configured, so rows appear in ascending
            ' issue-date order each time this view is set up.
            DGVdane.Sort(DGVdane.Columns("do_DataWyst"), System.ComponentModel.ListSortDirection.Ascending)

            DGVdane.Columns("do_NrKoryg").Visible = False
            DGVdane.Columns("do_DataWystKoryg").Visible = False

            DGVdane.Columns("do_DataWyst").ReadOnly = True
            DGVdane.Columns("do_finazwa").ReadOnly = True
            DGVdane.Columns("do_WartNetto").ReadOnly = True
            DGVdane.Columns("do_Uwagi").ReadOnly = True


            ' Hides the lower panel and extra group box. The grid panel gets padding of 8 on the
            ' left and bottom only (left, top, right, bottom order).
            PanelDown.Visible = False
            PanelGrid.Padding = New Padding(8, 0, 0, 8)
            gr_dodatkowe.Visible = False


        End If
    End Sub

    ''' <summary>
    ''' Unlike ustaw_dane_potw_zamowienie, this empties both DTdokumenty and DTpozycje before
    ''' binding, so the view always starts with no rows. The whole grid is read-only.
    ''' </summary>
    Private Sub ustaw_dane_ZD()
        Me.lb_GenEPP.Visible = False
        dt2picker = False
        DTdokumenty.Clear()
        DTpozycje.Clear()
        DGVdane.DataSource = DTdokumenty
        For Each k As DataColumn In DTdokumenty.Columns
            DGVdane.Columns(k.ColumnName).Visible = False
        Next

        ' Setting the grid read-only locks every cell, so the per-column ReadOnly lines further
        ' down change nothing extra.
        DGVdane.ReadOnly = True

        If DGVdane.ColumnCount >= 4 Then
            DGVdane.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            DGVdane.Columns("do_DataWyst").Visible = True
            DGVdane.Columns("do_DataWyst").HeaderText = "Data zam."
            DGVdane.Columns("do_DataWyst").DisplayIndex = 0

            DGVdane.Columns("do_DataWyst").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            DGVdane.Columns("do_DataWyst").DefaultCellStyle.Format = "yyyy-MM-dd"
            DGVdane.Columns("do_DataWyst").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            DGVdane.Columns("do_DataWyst").Resizable = DataGridViewTriState.NotSet
            DGVdane.Columns("do_DataWyst").Width = 80

            DGVdane.Columns("do_TerminReal").Visible = True
            DGVdane.Columns("do_TerminReal").DefaultCellStyle.Format = "yyyy-MM-dd"
            DGVdane.Columns("do_TerminReal").HeaderText = "Termin real."
            DGVdane.Columns("do_TerminReal").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            DGVdane.Columns("do_TerminReal").DisplayIndex = 1
            DGVdane.Columns("do_TerminReal").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            DGVdane.Columns("do_TerminReal").Resizable = DataGridViewTriState.NotSet
            DGVdane.Columns("do_TerminReal").Width = 80

            DGVdane.Columns("do_finazwa").Visible = True
            DGVdane.Columns("do_finazwa").HeaderText = "Firma"
            ' The three fill columns share the spare width as 150 : 90 : 100 (Firma, order number,
            ' Uwagi). The date and value columns keep fixed widths of 80 and 105 px.
            DGVdane.Columns("do_finazwa").FillWeight = 150
            DGVdane.Columns("do_finazwa").DisplayIndex = 2
            DGVdane.Columns("do_NrOryg").Visible = True
            DGVdane.Columns("do_NrOryg").HeaderText = "Numer zamówienia"
            DGVdane.Columns("do_NrOryg").FillWeight = 90
            DGVdane.Columns("do_NrOryg").DisplayIndex = 3
            DGVdane.Columns("do_WartNetto").Visible = True
            DGVdane.Columns("do_WartNetto").HeaderText = "Wart. netto"
            DGVdane.Columns("do_WartNetto").DisplayIndex = 4
            DGVdane.Columns("do_WartNetto").DefaultCellStyle.Format = "###,###,###,##0.00"
            DGVdane.Columns("do_WartNetto").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            DGVdane.Columns("do_WartNetto").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            DGVdane.Columns("do_WartNetto").Resizable = DataGridViewTriState.NotSet
            DGVdane.Columns("do_WartNetto").Width = 105
            DGVdane.Columns("do_WartBrutto").Visible = True
            DGVdane.Columns("do_WartBrutto").HeaderText = "Wart. brutto"
            DGVdane.Columns("do_WartBrutto").DisplayIndex = 5
            DGVdane.Columns("do_WartBrutto").DefaultCellStyle.Format = "###,###,###,##0.00"
            DGVdane.Columns("do_WartBrutto").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            DGVdane.Columns("do_WartBrutto").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            DGVdane.Columns("do_WartBrutto").Resizable = DataGridViewTriState.NotSet
            DGVdane.Columns("do_WartBrutto").Width = 105
            DGVdane.Columns("do_Uwagi").Visible = True
            DGVdane.Columns("do_Uwagi").HeaderText = "Uwagi"
            DGVdane.Columns("do_Uwagi").FillWeight = 100
            DGVdane.Columns("do_Uwagi").DisplayIndex = 6
            DGVdane.Columns("do_Uwagi").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft

            DGVdane.Sort(DGVdane.Columns("do_DataWyst"), System.ComponentModel.ListSortDirection.Ascending)

            DGVdane.Columns("do_NrKoryg").Visible = False
            DGVdane.Columns("do_DataWystKoryg").Visible = False

            DGVdane.Columns("do_DataWyst").ReadOnly = True
            DGVdane.Columns("do_finazwa").ReadOnly = True
            DGVdane.Columns("do_WartNetto").ReadOnly = True
            DGVdane.Columns("do_Uwagi").ReadOnly = True

            PanelDown.Visible = False
            PanelGrid.Padding = New Padding(8, 0, 0, 8)
        End If
    End Sub

    Private Sub bt_dodaj_Click(sender As Object, e As EventArgs) Handles bt_dodaj.Click
        ' Nothing is added until the GLN codes are configured. The message box tells the user
        ' which setting is missing.
        If Not ILNustawione Then
            MsgBox("Program ECOD GT nie jest prawidłowo ustawiony - Kody GLN Nabywcy i Sprzedawcy", MsgBoxStyle.Critical, Reg_Proj)
            Return
        End If

        ' Each radio button is tested in its own If, so the order of these blocks is the order in
        ' which handlers would run. Every handler except DodajZK is followed by
        ' OSF.SetActiveWindowsSfera(False, Me).
        If RB_ZK_IN.Checked Then
            DodajZK()
        End If

        If RB_ZK_POTW_OUT.Checked Then
            DodajZKPotwZam_DT(Nothing)
            OSF.SetActiveWindowsSfera(False, Me)
        End If

        If RB_FS_OUT.Checked Then
            DodajFSWZ_DT(False, False, Nothing)        'dodajemy fakturę sprzedaży w BD
            OSF.SetActiveWindowsSfera(False, Me)
        End If

        If RB_AW_Wysylka.Checked Then
            ' Takes the same path as a sales invoice, but with the second argument True. The first
            ' argument is True only when RB_Awizo_WZ is checked.
            DodajFSWZ_DT(IIf(RB_Awizo_WZ.Checked, True, False), True, Nothing)
            OSF.SetActiveWindowsSfera(False, Me)
        End If

        If RB_KFS_OUT.Checked Then        'dodajemy fakturę korygującą sprzedaży w BD
            DodajKFS_DT(Nothing)
            OSF.SetActiveWindowsSfera(False, Me)
        End If
        If RB_ZD_OUT.Checked Then
            DodajZD_DT(Nothing)
            OSF.SetActiveWindowsSfera(False, Me)
        End If

        If RB_FZ_IN.Checked Then
            DodajFZ(False)
            OSF.SetActiveWindowsSfera(False, Me)
        End If

        ' DodajFZ is shared by both incoming branches; the Boolean argument is True only for the
        ' correction variant.
        If RB_KFZ_IN.Checked Then
            DodajFZ(True)
            OSF.SetActiveWindowsSfera(False, Me)
        End If

    End Sub

    ''' <summary>
    ''' Extracts every entry of the archive at plik in stream order. Each entry is written to a
    ''' fresh temporary file, imported, and then deleted. CzyKorekta is passed through unchanged to
    ''' the per-entry importer.
    ''' </summary>
    Private Sub DodajFZ_ZIP(plik As String, CzyKorekta As Boolean)
        ' A VB array bound of 2048 gives 2049 bytes. Reads and writes use only the first 2048.
        Dim buffer(2048) As Byte          'Buffer
        Dim ilosc As UInteger             'ile bajtów wczytano
        Dim instream As ZipInputStream    'otwierany plik wejściowy
        Dim archiwum As ZipFile
        Dim wpis As ZipEntry              'wpis w pliku ZIP
        Dim outstream As FileStream = Nothing       'plik tymczasowy do rozpakowania

        Try
            ' ZipFile is opened only to confirm that plik is a readable archive. The entries
            ' themselves are read sequentially through ZipInputStream.
            archiwum = New ZipFile(plik)
            instream = New ZipInputStream(File.OpenRead(plik))        'odczyt pliku zip jako strumienia
        Catch ex As Exception
            blad("Błąd otwarcia pliku ZIP", ex, Nothing, Nothing)
            Return
        End Try

        archiwum.Close()         'od razu zamknę plik, bo potrzebowalem jedynie sprawdzić czy to jest archiwum ZIP


        Try        'pobieramy pierwszy wpis
            wpis = instream.GetNextEntry()
        Catch ex As Exception
            blad("Błąd otwarcia pliku ZIP", ex, Nothing, Nothing)
            instream.Close()
            Return
        End Try

        Dim plik_tymczasowy As String = Nothing

        While wpis IsNot Nothing

            ' Resetting the count to a non-zero value makes the copy loop below run again for each
            ' new entry.
            ilosc = 1

            Try
                ' GetTempFileName creates a new empty file with a unique name. File.Create then
                ' overwrites it, so entries never share a temporary file.
                plik_tymczasowy = Path.GetTempFileName()       'generujemy nazwę tymczasową
                outstream = File.Create(plik_tymczasowy, 2048)   'wypakowujemy do naszego pliku tymczasowego

                ' ZipInputStream.Read returns 0 at the end of the current entry's data, so this
                ' loop copies exactly one entry. A 5000-byte entry is written as 2048, 2048 and
                ' then 904 bytes.
                Do While Not ilosc = 0
                    ilosc = instream.Read(buffer, 0, 2048)        'czytamy z pliku wejściowego 2048 bajtów
                    If Not ilosc = 0 Then
                        outstream.Write(buffer, 0, ilosc)         'jeżeli cos przeczytaliśmy to zapisujemy
                    End If
                Loop
                outstream.Close()         'domykamy bufory wypakowania
            Catch ex As Exception
                blad("Błąd wypakowania pliku zip", ex, Nothing, Nothing)
                If outstream IsNot Nothing Then outstream.Close()
                Try
                    If plik_tymczasowy IsNot Nothing Then File.Delete(plik_tymczasowy)
                Catch
                End Try
                ' An extraction error stops the whole archive. Entries after the failed one are
                ' not imported.
                Exit While          'wyskakujemy z pentli gdyż nie ma sensu już czytanie
            End Try

            ' The extension is compared in upper case, so "a.xml" and "A.XML" both take the XML
            ' path. Any other extension goes to DodajFZ_EDIFACT.
            If Path.GetExtension(wpis.Name).ToUpper() = ".XML" Then
                DodajFZ_XML(plik_tymczasowy, CzyKorekta)
            Else
                DodajFZ_EDIFACT(plik_tymczasowy, CzyKorekta)
            End If
            ' The .zip, not the temporary file of its entry, is queued for deletion or archiving.
            If LSkasujPlikiXML.Remove(Path.GetFullPath(plik_tymczasowy)) AndAlso Not LSkasujPlikiXML.Contains(Path.GetFullPath(plik)) Then LSkasujPlikiXML.Add(Path.GetFullPath(plik))

            Try       'jeżeli mamy otwarty buffor na wypakowanie pliku, to możne sie nie dać skasować
                ' Deletion failures are ignored, so a locked temporary file is left behind and the
                ' remaining entries are still processed.
                File.Delete(plik_tymczasowy)        'kasujemy bo już go nie potrzebujemy.
            Catch ex As Exception

            End Try

            ' Moves to the next entry. The loop ends when GetNextEntry returns Nothing, after
            ' which the input stream is closed.
            wpis = instream.GetNextEntry()         'idziemy dalej
        End While
        instream.Close()

    End Sub

    ''' <summary>
    ''' Receives the temporary file of each non-XML entry from DodajFZ_ZIP, along with the same
    ''' correction flag.
    ''' </summary>
    Private Sub DodajFZ_EDIFACT(plik As String, CzyKorekta As Boolean)
        blad("Funkcja jeszcze nie zaimplementowana", Nothing, Nothing, Nothing)

    End Sub


End Class
