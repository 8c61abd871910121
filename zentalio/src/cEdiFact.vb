''' <summary>
''' Reads an EDIFACT interchange file, cuts it into segments and turns each UNH..UNT message into a
''' parsed document with header, parties, line items and tax summary. WczytajPlik drives the flow.
''' WczytajPlikDoListy chooses a character set from the UNB syntax identifier and splits the text at
''' unescaped apostrophes. Each message span then goes to a new cEdiDocument, whose WczytajDokument
''' checks section order and control counts before WczytajNaglowek, WczytajPozycje and
''' WczytajPodsumowanie fill its fields. All segment parsing goes through the shared
''' WczytajKomunikat and PodzielElementy, which handle the ? release character, and each load clears
''' the state left by the previous one.
''' </summary>
Public Class cEdiFact
    ''' <summary>
    ''' Result of the last WczytajPlik call; it stays False until a load gets through every check
    ''' without setting an error message.
    ''' </summary>
    Private _Poprawny As Boolean = False
    ''' <summary>
    ''' Assigned at the very end of WczytajPlik, whether the load succeeded or failed, so it names
    ''' the last file attempted.
    ''' </summary>
    Private _NazwaPliku As String = ""
    ''' <summary>
    ''' Every segment of the loaded file with the apostrophe terminator removed but release
    ''' characters still in place; Nothing before the first load and an empty list when the file
    ''' does not exist.
    ''' </summary>
    Private _DokEdiFact As List(Of String) = Nothing
    ''' <summary>
    ''' Messages that parsed without error, in file order; WczytajPlik clears this same list
    ''' instance at the start of each load rather than replacing it.
    ''' </summary>
    Private _EdiDocuments As New List(Of cEdiDocument)
    ''' <summary>
    ''' Interchange reference taken from the fifth data element of UNB; the UNZ trailer must repeat
    ''' it exactly or the load fails.
    ''' </summary>
    Private _EDIFileNumber As String = ""
    ''' <summary>
    ''' Parsed UNB header, or Nothing when the file has no UNB or the parsed UNB failed its tag
    ''' check.
    ''' </summary>
    Private _UNB As cKomunikat = Nothing
    ''' <summary>
    ''' Polish message describing why the last load stopped; reset to empty at the start of each
    ''' WczytajPlik.
    ''' </summary>
    Private _WynikBleduWczytania As String = ""

    Public ReadOnly Property Poprawny() As Boolean
        Get
            Return _Poprawny
        End Get
    End Property

    Public ReadOnly Property NazwaPliku() As String
        Get
            Return _NazwaPliku
        End Get
    End Property

    ''' <summary>
    ''' Returns the internal list itself, so callers see the segments of whichever file was loaded
    ''' most recently.
    ''' </summary>
    Public ReadOnly Property DokEdiFact() As List(Of String)
        Get
            Return _DokEdiFact
        End Get
    End Property

    ''' <summary>
    ''' Hands out the live list, so a reference kept by a caller is emptied and refilled by the next
    ''' WczytajPlik.
    ''' </summary>
    Public ReadOnly Property EdiDocuments() As List(Of cEdiDocument)
        Get
            Return _EdiDocuments
        End Get
    End Property

    Public ReadOnly Property EDIFileNumber() As String
        Get
            Return _EDIFileNumber
        End Get
    End Property

    Public ReadOnly Property UNB() As cKomunikat
        Get
            Return _UNB
        End Get
    End Property

    Public ReadOnly Property WynikBleduWczytania() As String
        Get
            Return _WynikBleduWczytania
        End Get
    End Property

    ''' <summary>
    ''' Builds the segment list in two reads: the first read only locates the UNB line to choose an
    ''' encoding, and the second read decodes the whole file with that encoding and splits it at
    ''' apostrophes that are not preceded by the ? release character.
    ''' </summary>
    Private Function WczytajPlikDoListy(NazwaPliku As String) As List(Of String)
        Dim Wynik As New List(Of String)
        ' ISO-8859-2 is kept when no UNB line is found or its syntax identifier matches none of
        ' the cases below.
        Dim EncodingEDI As System.Text.Encoding = System.Text.Encoding.GetEncoding("ISO-8859-2")

        ' A missing file yields an empty list, which WczytajPlik reports as an empty document
        ' rather than throwing.
        If IO.File.Exists(NazwaPliku) Then
            For Each l As String In IO.File.ReadAllLines(NazwaPliku, EncodingEDI)
                ' Only a line that starts exactly with "UNB+" is inspected; when UNB shares a line
                ' with an earlier segment, the default encoding stays.
                If StrComp(Left(l, 4), "UNB+") = 0 Then
                    ' The UNB text is cut at the first apostrophe so that following segments on
                    ' the same line do not become extra data elements; an apostrophe at position 0
                    ' or none at all keeps the whole line.
                    Dim UNB As cKomunikat = cEdiDocument.WczytajKomunikat(l.Substring(0, If(l.IndexOf("'") > 0, l.IndexOf("'"), l.Length)), "UNB")
                    If UNB.Poprawny AndAlso UNB.Elementy.Count > 0 AndAlso UNB.Elementy(0).Opcje.Count > 0 Then
                        ' The syntax identifier is the first component of the first data element,
                        ' so "UNB+UNOC:3+..." yields "UNOC" and selects ISO-8859-1 for the second
                        ' read.
                        Select Case UNB.Elementy(0).Opcje(0).ToUpper.Trim
                            Case "UNOA"
                                EncodingEDI = System.Text.Encoding.GetEncoding("ISO-8859-1")
                            Case "UNOB"
                                EncodingEDI = System.Text.Encoding.GetEncoding("ISO-8859-1")
                            Case "UNOC"
                                EncodingEDI = System.Text.Encoding.GetEncoding("ISO-8859-1")
                            Case "UNOD"
                                EncodingEDI = System.Text.Encoding.GetEncoding("ISO-8859-2")
                            Case "UNOE"
                                EncodingEDI = System.Text.Encoding.GetEncoding("ISO-8859-5")
                            Case "UNOF"
                                EncodingEDI = System.Text.Encoding.GetEncoding("ISO-8859-7")
                            Case "UNOG"
                                EncodingEDI = System.Text.Encoding.GetEncoding("ISO-8859-3")
                            Case "UNOH"
                                EncodingEDI = System.Text.Encoding.GetEncoding("ISO-8859-4")
                            Case "UNOK"
                                EncodingEDI = System.Text.Encoding.GetEncoding("ISO-8859-9")
                        End Select
                    End If
                    ' The search stops at the first UNB line whether or not its identifier matched
                    ' a case.
                    Exit For
                End If
            Next
            ' The file is read again in full so that accented characters are decoded with the
            ' chosen encoding instead of the default used for the search.
            Dim Wszystko() As String = IO.File.ReadAllLines(NazwaPliku, EncodingEDI)
            Dim Dok As String = ""
            ' Spec holds the previous character only to detect a pending ? release; ChrW(0) means
            ' no escape is pending.
            Dim Spec As Char = ChrW(0)
            For Each l As String In Wszystko
                For i As Integer = 0 To l.Length - 1
                    ' An apostrophe normally ends a segment, but after an unconsumed ? it is data:
                    ' "O?'N" becomes "O'N" inside the current segment.
                    If CStr(l(i)) = "'" Then
                        If CStr(Spec) = "?" Then
                            Dok = Left(Dok, Dok.Length - 1)
                            Dok += l(i)
                            Spec = ChrW(0)
                        Else
                            ' An unescaped apostrophe closes the segment; two apostrophes in a row
                            ' add an empty string, which WczytajPlik later skips because it
                            ' matches no tag.
                            Wynik.Add(Dok)
                            Dok = ""
                            Spec = ChrW(0)
                            ' Dok is not cleared at a line break, so a segment spread over several
                            ' lines is joined back with no separator between the parts.
                        End If
                    Else
                        ' A pair "??" is kept as two characters but clears the pending escape, so
                        ' in "??'" the apostrophe still terminates the segment; PodzielElementy
                        ' later reduces the pair to one ?.
                        If CStr(l(i)) = "?" Then
                            If CStr(Spec) = "?" Then
                                Spec = ChrW(0)
                            Else
                                Spec = "?"
                            End If
                            Dok += l(i)
                        Else
                            Dok += l(i)
                            ' Any other character cancels a pending escape, so a ? only affects
                            ' the character right after it.
                            Spec = l(i)
                        End If
                    End If
                Next
            Next
        End If
        ' Text after the last unescaped apostrophe is never added, so a final segment without its
        ' terminator is dropped.
        Return Wynik
    End Function

    ''' <summary>
    ''' Loads a file and splits it into messages: every UNH..UNT span becomes a cEdiDocument, and
    ''' the UNA, UNB and UNZ service segments are checked along the way. It returns False and fills
    ''' WynikBleduWczytania at the first problem, leaving the documents already parsed in
    ''' EdiDocuments.
    ''' </summary>
    Public Function WczytajPlik(NazwaPliku As String) As Boolean
        Dim Wynik As Boolean = True
        ' All results are cleared first, so a failed load never leaves data from an earlier file
        ' behind.
        _WynikBleduWczytania = ""
        _EDIFileNumber = ""
        _UNB = Nothing
        _EdiDocuments.Clear()
        _Poprawny = False
        _DokEdiFact = WczytajPlikDoListy(NazwaPliku)
        ' An empty list comes from a missing file or from text with no apostrophe terminator at
        ' all.
        If DokEdiFact.Count > 0 Then
            Dim lnUNH As Integer = -1
            For i As Integer = 0 To DokEdiFact.Count - 1
                Dim l As String = DokEdiFact(i)
                ' A plain split on "+" is enough here because only the tag in el(0) is used; full
                ' parsing with escapes happens in WczytajKomunikat.
                Dim el() As String = l.Split("+")
                If el.Length > 0 Then
                    Select Case el(0).ToUpper.Trim
                        ' The UNA segment has no "+" before its own service characters, so its tag
                        ' arrives as "UNA:". Only the exact default string "UNA:+.? " is accepted
                        ' because all splitting in this class uses '+', ':' and '?' directly. A
                        ' file without UNA is not checked here.
                        Case "UNA:"
                            If StrComp(l, "UNA:+.? ") <> 0 Then
                                _WynikBleduWczytania = "Nieobsługiowany format danych. Musi być: UNA:+.? , a jest: " & l : Wynik = False : Exit For
                            End If
                        Case "UNB"
                            ' The UNB segment is parsed with full element and component splitting,
                            ' and the result is stored on the instance for the UNB property.
                            _UNB = cEdiDocument.WczytajKomunikat(l, "UNB")
                            If UNB.Poprawny Then
                                ' Index 4 is the fifth data element after the tag, so
                                ' "UNB+UNOC:3+S:14+R:14+D:T+REF1" gives EDIFileNumber "REF1"; a
                                ' shorter UNB leaves it empty, which later makes any UNZ fail.
                                If UNB.Elementy.Count > 4 AndAlso UNB.Elementy(4).Opcje.Count > 0 Then
                                    _EDIFileNumber = UNB.Elementy(4).Opcje(0)
                                Else
                                    _EDIFileNumber = ""
                                End If
                            Else
                                _UNB = Nothing
                                _EDIFileNumber = ""
                            End If
                        Case "UNH"
                            ' A positive lnUNH means an earlier UNH has not yet been closed by
                            ' UNT, so the load stops with an error.
                            If lnUNH > 0 Then
                                _WynikBleduWczytania = "Początek kolejnego dokumentu (UNH) bez zakończenia poprzedniego (UNT)" : Wynik = False : Exit For
                            End If
                            ' Records where the message starts; together with the UNT index it
                            ' gives the inclusive span copied into the document.
                            lnUNH = i
                        Case "UNT"
                            ' Because AndAlso short-circuits, a UNT without an open UNH never
                            ' calls WczytajDokument, and the error then contains only the generic
                            ' prefix with an empty detail.
                            Dim EDIDoc As New cEdiDocument
                            If lnUNH >= 0 AndAlso EDIDoc.WczytajDokument(DokEdiFact, lnUNH, i) Then
                                EdiDocuments.Add(EDIDoc)
                                ' Resetting the start index allows the next UNH to begin a new
                                ' message.
                                lnUNH = -1
                            Else
                                ' The document number is included only when BGM was read before
                                ' the failure, which helps locate the broken message in a
                                ' multi-message file.
                                _WynikBleduWczytania = "Błąd wczytania dokumentu: " + If(String.IsNullOrEmpty(EDIDoc.NumerDokumentu), "", " Dokument: " + EDIDoc.NumerDokumentu + " Błąd: ") + EDIDoc.WynikBleduWczytania : Wynik = False : Exit For
                            End If
                        Case "UNZ"
                            ' UNZ can only be matched against UNB when UNB supplied a reference,
                            ' so a missing or short UNB fails here.
                            If Not String.IsNullOrEmpty(EDIFileNumber) Then
                                Dim UNZ As cKomunikat = cEdiDocument.WczytajKomunikat(l, "UNZ")
                                If UNZ.Poprawny AndAlso UNZ.Elementy.Count >= 2 AndAlso
                                UNZ.Elementy(0).Opcje.Count >= 1 AndAlso UNZ.Elementy(1).Opcje.Count >= 1 Then
                                    ' The first UNZ value must equal the number of messages parsed
                                    ' and the second must equal the UNB reference: "UNZ+2+REF1"
                                    ' passes after two documents under reference REF1, while
                                    ' "UNZ+3+REF1" fails.
                                    Dim sCntMsg As String = UNZ.Elementy(0).Opcje(0)
                                    Dim sInter As String = UNZ.Elementy(1).Opcje(0)
                                    Dim lMsgCnt As Integer = -1
                                    ' A count that is not a number becomes -1 and can never equal
                                    ' a list count, so it always fails the comparison.
                                    If Not Integer.TryParse(sCntMsg, lMsgCnt) Then lMsgCnt = -1
                                    If lMsgCnt <> EdiDocuments.Count OrElse String.Compare(sInter, EDIFileNumber) <> 0 Then
                                        _WynikBleduWczytania = "Komunikat zakończenia dokumentu (UNZ) nie jest powiązany z komunikatem rozpoczęcia dokumentu (UNB). Błedny numer pliku lub ilość dokumentów" : Wynik = False : Exit For
                                    End If
                                    lnUNH = -1
                                End If
                                ' Scanning ends at UNZ either way, so segments after it are
                                ' ignored; a UNZ missing either value skips the comparison but
                                ' still ends the scan.
                                Exit For
                            Else
                                _WynikBleduWczytania = "Komunikat zakończenia dokumentu (UNZ) nie jest powiązany z komunikatem rozpoczęcia dokumentu (UNB). Brak numeru pliku w nagłówku wiadomości (UNB)" : Wynik = False : Exit For
                            End If
                    End Select
                End If
            Next
            ' After the loop, a message opened by UNH and never closed by UNT is reported as an
            ' error, unless an earlier error already stopped the load.
            If Wynik AndAlso lnUNH > 0 Then
                _WynikBleduWczytania = "Brak komunikatu zakończenia dokumentu (UNT)" : Wynik = False
            End If
        Else
            _WynikBleduWczytania = "Pusty dokument"
            Wynik = False
        End If

        ' Both fields are set on success and on failure, so Poprawny reflects this load and
        ' NazwaPliku names its file.
        _Poprawny = Wynik
        _NazwaPliku = NazwaPliku
        Return Wynik
    End Function

    ''' <summary>
    ''' With a file name the load runs immediately and never throws for bad content; callers must
    ''' check Poprawny and WynikBleduWczytania. Without a name the object stays empty and DokEdiFact
    ''' is Nothing.
    ''' </summary>
    Public Sub New(Optional NazwaPliku As String = "")
        If Not String.IsNullOrEmpty(NazwaPliku) Then WczytajPlik(NazwaPliku)
    End Sub

    ''' <summary>
    ''' One party built by WczytajFirme from a NAD segment. VATID, BuyerItemCode, NumerKonta and
    ''' Bank are filled only later, by RFF and FII segments that follow that NAD in the header.
    ''' </summary>
    Public Class cKontrahent
        '--- GLN ---
        Public GLN As String = ""
        Public Nazwa As String = ""
        Public Adres As String = ""
        Public KodP As String = ""
        Public Miasto As String = ""
        Public Wojewodztwo As String = ""
        ''' <summary>
        ''' Stays -1 unless the Form1 region lookup returns an id above zero; KrajGTID follows the
        ''' same rule for the country.
        ''' </summary>
        Public WojewodztwoGTID As Integer = -1
        Public VATID As String = ""
        Public KrajISO As String = ""
        Public KrajGTID As Integer = -1
        Public KrajNazwa As String = ""
        Public NumerKonta As String = ""
        Public Bank As String = ""
        Public BuyerItemCode As String = ""
    End Class

    ''' <summary>
    ''' One item line gathered in WczytajPozycje from a LIN segment and the segments that follow it
    ''' up to the next LIN.
    ''' </summary>
    Public Class cPozycjaDok
        Public Lp As Integer = 0
        Public Nazwa As String = ""
        Public SymbolSup As String = ""
        Public SymbolBuy As String = ""
        Public EAN As String = ""
        ''' <summary>
        ''' -999 means no usable VAT data was met; WczytajPozycje stores the rounded rate for
        ''' category S, -5 for AE and -1 for E.
        ''' </summary>
        Public StawkaVAT As Integer = -999
        Public CenaNetto As Decimal = 0
        Public CenaNettoBezRab As Decimal = 0
        Public RabatKwotaDoCeny As Decimal = 0
        ''' <summary>
        ''' Signed percentage from PCD: qualifiers 1 and 3 store the value as given, qualifier 2
        ''' stores it negated.
        ''' </summary>
        Public Rabat As Decimal = 0
        Public WartoscNetto As Decimal = 0
        Public WartoscVAT As Decimal = 0
        Public KodPKWiU As String = ""
        Public KodCN As String = ""
        Public RodzajTowaru As String = ""
        ''' <summary>
        ''' Filled from QTY qualifier 47; IloscZK is filled from qualifier 21, and negative or
        ''' unparsable quantities leave the zero default.
        ''' </summary>
        Public IloscFS As Decimal = 0
        Public IloscZK As Decimal = 0
        Public JMiary As String = ""
        Public OpisPozycji As String = ""
        Public NumerSeryjny As String = ""
    End Class

    ''' <summary>
    ''' One tax group from the summary section, opened by a TAX segment and filled by the MOA
    ''' segments that follow it.
    ''' </summary>
    Public Class cTAXDok
        Public SymbolVAT As String = ""
        ''' <summary>
        ''' Keeps -999 when the TAX segment is not a VAT code-7 entry or its category is not S, AE
        ''' or E.
        ''' </summary>
        Public StawkaVAT As Decimal = -999
        Public WartoscNetto As Decimal = 0
        Public WartoscVAT As Decimal = 0
        Public WartoscBrutto As Decimal = 0
    End Class

    ''' <summary>
    ''' A segment split into data elements: Elementy excludes the tag, and Poprawny only records
    ''' that the line began with the expected tag, not that any elements exist.
    ''' </summary>
    Public Class cKomunikat
        Public Linia As String = ""
        Public KodKomunikatu As String = ""
        Public Elementy As New List(Of cOpcje)
        Public Poprawny As Boolean = False
    End Class

    ''' <summary>
    ''' One data element: Opcje holds its components with release characters resolved, while Linia
    ''' keeps the raw element text before the component split.
    ''' </summary>
    Public Class cOpcje
        Public Opcje As New List(Of String)
        Public Linia As String = ""
    End Class

    ''' <summary>
    ''' One UNH..UNT message. WczytajDokument copies its segments, checks their order and counts,
    ''' and then calls the three private readers, which share the ln* boundary indexes and the party
    ''' fields. The shared helpers DecodeDate, WczytajKomunikat and PodzielElementy are also used by
    ''' cEdiFact.
    ''' </summary>
    Public Class cEdiDocument
        Private _Poprawny As Boolean = False
        Private _WynikBleduWczytania As String = ""
        Private _TypKomunikatu As String = ""

        ''' <summary>
        ''' The indexes below point into this document's own _DokEdiFact copy, so UNH sits at 0; -1
        ''' means the segment has not been met.
        ''' </summary>
        Private _lnDokNaglowekUNH As Integer = -1
        Private _lnBGM As Integer = -1
        ''' <summary>
        ''' First NAD seen before any LIN; WczytajNaglowek refuses to read the header unless it lies
        ''' after the UNH.
        ''' </summary>
        Private _lnDokFirmy As Integer = -1
        ''' <summary>
        ''' First LIN, which marks the end of the header for WczytajNaglowek and the start of the
        ''' items for WczytajPozycje.
        ''' </summary>
        Private _lnDokPozycje As Integer = -1
        ''' <summary>
        ''' The UNS+S segment, which ends the items and starts the summary read by
        ''' WczytajPodsumowanie.
        ''' </summary>
        Private _lnDokKontrolKoncowa As Integer = -1
        Private _TypDokumentu As Integer = 0
        ''' <summary>
        ''' Incremented once for each item line added to DokPoz, so after a successful load it
        ''' equals DokPoz.Count.
        ''' </summary>
        Private _LiczbaPozycjiDokumetnu As Integer = 0
        Private _FunkcjaDokumOrgKopia As Integer = 0
        Private _NumerDokumentu As String = ""
        Private _NumerKomunikatu As String = ""
        Private _NumerDokZKdoFSBuyer As String = ""
        Private _NumerDokZKdoFSSeller As String = ""
        Private _NumerKorygowanegoDokumentu As String = ""
        ''' <summary>
        ''' The 1900 default marks a date as unset; the readers compare dates against a 1950
        ''' threshold to decide whether a date may still be filled.
        ''' </summary>
        Private _DataZKdoFS As Date = New Date(1900, 1, 1)
        Private _NumerDokWZdoFS As String = ""
        Private _DataWZdoFS As Date = New Date(1900, 1, 1)

        Private _DokEdiFact As List(Of String)

        Private _DataDokumentu As Date = New Date(1900, 1, 1)
        Private _DataKorygowanegoDokumentu As Date = New Date(1900, 1, 1)
        Private _DataSprzedazy As Date = New Date(1900, 1, 1)
        Private _DataDuplikatu As Date = New Date(1900, 1, 1)
        Private _DataDostawy As Date = New Date(1900, 1, 1)
        Private _DataDostawyOkresOd As Date = New Date(1900, 1, 1)
        Private _DataDostawyOkresDo As Date = New Date(1900, 1, 1)
        Private _DataDostawyNajwczesniejsza As Date = New Date(1900, 1, 1)
        Private _DataDostawyOstateczna As Date = New Date(1900, 1, 1)
        Private _DataOdbioru As Date = New Date(1900, 1, 1)

        ''' <summary>
        ''' Party slots are reset to empty objects by WczytajDokument and replaced by WczytajFirme
        ''' when a NAD with the matching qualifier is read.
        ''' </summary>
        Private _KhDostawcaSU As cKontrahent = Nothing
        Private _KhBuyerBY As cKontrahent = Nothing
        Private _KhSiedzibaSCO As cKontrahent = Nothing
        Private _KhDostawaDP As cKontrahent = Nothing
        Private _KhOdbiorcaFaktIV As cKontrahent = Nothing

        Private _Waluta As String = ""
        Private _WalutaDataKursu As Date = New Date(1900, 1, 1)
        ''' <summary>
        ''' -1 until a CUX segment supplies a parsable exchange rate against PLN.
        ''' </summary>
        Private _WalutaKurs As Decimal = -1
        ''' <summary>
        ''' -1 until a PAI segment is read; after that it holds the parsed code or 42.
        ''' </summary>
        Private _PlatnoscForma As Integer = -1
        Private _PlatnoscTermin As Date = New Date(1900, 1, 1)

        ''' <summary>
        ''' Document-level totals come only from summary MOA segments that precede the first TAX
        ''' segment; MOA after a TAX belongs to that tax group.
        ''' </summary>
        Private _WartoscDokDoZaplaty As Decimal = 0
        Private _WartoscDokNetto As Decimal = 0
        Private _WartoscDokVAT As Decimal = 0
        Private _MPP As Boolean = False '--- Mechanizm Podzielonej Płatności ---
        ''' <summary>
        ''' Set by an FTX REG segment in Polish with the exact reverse-charge wording, in either the
        ''' header or the items.
        ''' </summary>
        Private _OdwrotneObciazenie As Boolean = False
        ''' <summary>
        ''' Accumulates the text of header FTX PMT and PMD segments, separated by single spaces.
        ''' </summary>
        Private _Uwagi As String = ""
        Private _DokPoz As New List(Of cPozycjaDok)
        Private _DokTAX As New List(Of cTAXDok)

#Region "Properties"
        Public ReadOnly Property Poprawny() As Boolean
            Get
                Return _Poprawny
            End Get
        End Property
        Public ReadOnly Property WynikBleduWczytania() As String
            Get
                Return _WynikBleduWczytania
            End Get
        End Property
        Public ReadOnly Property TypKomunikatu() As String
            Get
                Return _TypKomunikatu
            End Get
        End Property
        ''' <summary>
        ''' Index of UNH within this document's list, so 0 after a successful read; the other ln*
        ''' properties follow the same convention.
        ''' </summary>
        Public ReadOnly Property lnDokNaglowekUNH() As Integer
            Get
                Return _lnDokNaglowekUNH
            End Get
        End Property
        Public ReadOnly Property lnBGM() As Integer
            Get
                Return _lnBGM
            End Get
        End Property
        Public ReadOnly Property lnDokFirmy() As Integer
            Get
                Return _lnDokFirmy
            End Get
        End Property
        Public ReadOnly Property lnDokPozycje() As Integer
            Get
                Return _lnDokPozycje
            End Get
        End Property
        Public ReadOnly Property lnDokKontrolKoncowa() As Integer
            Get
                Return _lnDokKontrolKoncowa
            End Get
        End Property
        Public ReadOnly Property TypDokumentu() As Integer
            Get
                Return _TypDokumentu
            End Get
        End Property
        Public ReadOnly Property LiczbaPozycjiDokumetnu() As Integer
            Get
                Return _LiczbaPozycjiDokumetnu
            End Get
        End Property
        Public ReadOnly Property FunkcjaDokumOrgKopia() As Integer
            Get
                Return _FunkcjaDokumOrgKopia
            End Get
        End Property
        Public ReadOnly Property NumerDokumentu() As String
            Get
                Return _NumerDokumentu
            End Get
        End Property
        Public ReadOnly Property NumerKomunikatu() As String
            Get
                Return _NumerKomunikatu
            End Get
        End Property
        Public ReadOnly Property NumerDokZKdoFSBuyer() As String
            Get
                Return _NumerDokZKdoFSBuyer
            End Get
        End Property
        Public ReadOnly Property NumerDokZKdoFSSeller() As String
            Get
                Return _NumerDokZKdoFSSeller
            End Get
        End Property
        Public ReadOnly Property NumerKorygowanegoDokumentu() As String
            Get
                Return _NumerKorygowanegoDokumentu
            End Get
        End Property
        Public ReadOnly Property DataZKdoFS() As Date
            Get
                Return _DataZKdoFS
            End Get
        End Property
        Public ReadOnly Property NumerDokWZdoFS() As String
            Get
                Return _NumerDokWZdoFS
            End Get
        End Property
        Public ReadOnly Property DataWZdoFS() As Date
            Get
                Return _DataWZdoFS
            End Get
        End Property
        Public ReadOnly Property DokEdiFact() As List(Of String)
            Get
                Return _DokEdiFact
            End Get
        End Property
        Public ReadOnly Property DataDokumentu() As Date
            Get
                Return _DataDokumentu
            End Get
        End Property
        Public ReadOnly Property DataKorygowanegoDokumentu() As Date
            Get
                Return _DataKorygowanegoDokumentu
            End Get
        End Property
        Public ReadOnly Property DataSprzedazy() As Date
            Get
                Return _DataSprzedazy
            End Get
        End Property
        Public ReadOnly Property DataDuplikatu() As Date
            Get
                Return _DataDuplikatu
            End Get
        End Property
        Public ReadOnly Property DataDostawy() As Date
            Get
                Return _DataDostawy
            End Get
        End Property
        Public ReadOnly Property DataDostawyOkresOd() As Date
            Get
                Return _DataDostawyOkresOd
            End Get
        End Property
        Public ReadOnly Property DataDostawyOkresDo() As Date
            Get
                Return _DataDostawyOkresDo
            End Get
        End Property
        Public ReadOnly Property DataDostawyNajwczesniejsza() As Date
            Get
                Return _DataDostawyNajwczesniejsza
            End Get
        End Property
        Public ReadOnly Property DataDostawyOstateczna() As Date
            Get
                Return _DataDostawyOstateczna
            End Get
        End Property
        Public ReadOnly Property DataOdbioru() As Date
            Get
                Return _DataOdbioru
            End Get
        End Property
        Public ReadOnly Property KhDostawcaSU() As cKontrahent
            Get
                Return _KhDostawcaSU
            End Get
        End Property
        Public ReadOnly Property KhBuyerBY() As cKontrahent
            Get
                Return _KhBuyerBY
            End Get
        End Property
        Public ReadOnly Property KhSiedzibaSCO() As cKontrahent
            Get
                Return _KhSiedzibaSCO
            End Get
        End Property
        Public ReadOnly Property KhDostawaDP() As cKontrahent
            Get
                Return _KhDostawaDP
            End Get
        End Property
        Public ReadOnly Property KhOdbiorcaFaktIV() As cKontrahent
            Get
                Return _KhOdbiorcaFaktIV
            End Get
        End Property
        Public ReadOnly Property Waluta() As String
            Get
                Return _Waluta
            End Get
        End Property
        Public ReadOnly Property WalutaDataKursu() As Date
            Get
                Return _WalutaDataKursu
            End Get
        End Property
        Public ReadOnly Property WalutaKurs() As Decimal
            Get
                Return _WalutaKurs
            End Get
        End Property
        Public ReadOnly Property PlatnoscForma() As Integer
            Get
                Return _PlatnoscForma
            End Get
        End Property
        Public ReadOnly Property PlatnoscTermin() As Date
            Get
                Return _PlatnoscTermin
            End Get
        End Property
        Public ReadOnly Property WartoscDokDoZaplaty() As Decimal
            Get
                Return _WartoscDokDoZaplaty
            End Get
        End Property
        Public ReadOnly Property WartoscDokNetto() As Decimal
            Get
                Return _WartoscDokNetto
            End Get
        End Property
        Public ReadOnly Property WartoscDokVAT() As Decimal
            Get
                Return _WartoscDokVAT
            End Get
        End Property
        Public ReadOnly Property MPP() As Boolean
            Get
                Return _MPP
            End Get
        End Property
        Public ReadOnly Property OdwrotneObciazenie() As Boolean
            Get
                Return _OdwrotneObciazenie
            End Get
        End Property
        Public ReadOnly Property Uwagi() As String
            Get
                Return _Uwagi
            End Get
        End Property
        ''' <summary>
        ''' Returns the internal list, so callers can read the item lines directly.
        ''' </summary>
        Public ReadOnly Property DokPoz() As List(Of cPozycjaDok)
            Get
                Return _DokPoz
            End Get
        End Property
        Public ReadOnly Property DokTAX() As List(Of cTAXDok)
            Get
                Return _DokTAX
            End Get
        End Property
#End Region
        ''' <summary>
        ''' Decodes a DTM segment of the form qualifier:value:format into a Date. The format code
        ''' chooses the layout, and for range formats CzyDataZakonczenia chooses whether the start
        ''' or the end of the range is returned.
        ''' </summary>
        Public Shared Function DecodeDate(Linia As String, Optional CzyDataZakonczenia As Boolean = True) As Date
            Dim Odp As Date
            Dim DataStartu As New Date(1900, 1, 1)
            Dim DataZakonczenia As New Date(1900, 1, 1)
            ' The tag is fixed to "DTM", so any other segment comes back with Poprawny False and
            ' falls through to the default result.
            Dim CDK As cKomunikat = WczytajKomunikat(Linia, "DTM")

            ' Exactly one data element with exactly three components is required; anything else
            ' returns Odp's default value, Date.MinValue, which callers treat as unset because it
            ' is below their 1950 threshold.
            If CDK.Poprawny AndAlso CDK.Elementy.Count = 1 AndAlso CDK.Elementy(0).Opcje.Count = 3 Then
                Dim sDat As String = CDK.Elementy(0).Opcje(1)
                ' The third component picks the layout; an unknown format code leaves the 1900
                ' default in both variables, and that default is returned.
                Select Case CDK.Elementy(0).Opcje(2).Trim
                    Case "2"
                        DataStartu = Wspolne_RALSAZA.Str2Date(sDat, Wspolne_RALSAZA.Str2DateEnum.ddmmyy)
                        DataZakonczenia = DataStartu
                    Case "3"
                        DataStartu = Wspolne_RALSAZA.Str2Date(sDat, Wspolne_RALSAZA.Str2DateEnum.mmddyy)
                        DataZakonczenia = DataStartu
                    Case "101"
                        DataStartu = Wspolne_RALSAZA.Str2Date(sDat, Wspolne_RALSAZA.Str2DateEnum.yymmdd)
                        DataZakonczenia = DataStartu
                    Case "102"
                        DataStartu = Wspolne_RALSAZA.Str2Date(sDat, Wspolne_RALSAZA.Str2DateEnum.yyyymmdd)
                        DataZakonczenia = DataStartu
                    Case "201", "202"
                        ' Formats 201 and 202 carry a time after the date, so only the first six
                        ' characters of yymmddhhmm are parsed; 203 and 204 do the same with eight
                        ' characters of yyyymmdd.
                        DataStartu = Wspolne_RALSAZA.Str2Date(Left(sDat, 6), Wspolne_RALSAZA.Str2DateEnum.yymmdd)
                        DataZakonczenia = DataStartu
                    Case "203", "204"
                        DataStartu = Wspolne_RALSAZA.Str2Date(Left(sDat, 8), Wspolne_RALSAZA.Str2DateEnum.yyyymmdd)
                        DataZakonczenia = DataStartu
                    Case "717"
                        ' Range formats hold "start-end"; a value that does not split into exactly
                        ' two parts leaves both dates at the 1900 default.
                        Dim RO() As String = sDat.Split("-")
                        If RO.Length = 2 Then
                            sDat = RO(0)
                            Dim sdo As String = RO(1)
                            DataStartu = Wspolne_RALSAZA.Str2Date(sDat, Wspolne_RALSAZA.Str2DateEnum.yymmdd)
                            DataZakonczenia = Wspolne_RALSAZA.Str2Date(sdo, Wspolne_RALSAZA.Str2DateEnum.yymmdd)
                        End If
                    Case "718"
                        Dim RO() As String = sDat.Split("-")
                        If RO.Length = 2 Then
                            sDat = RO(0)
                            Dim sdo As String = RO(1)
                            DataStartu = Wspolne_RALSAZA.Str2Date(sDat, Wspolne_RALSAZA.Str2DateEnum.yyyymmdd)
                            DataZakonczenia = Wspolne_RALSAZA.Str2Date(sdo, Wspolne_RALSAZA.Str2DateEnum.yyyymmdd)
                        End If
                End Select
                ' For single-date formats start and end are equal, so the flag changes the result
                ' only for the range formats 717 and 718.
                If CzyDataZakonczenia Then Odp = DataZakonczenia Else Odp = DataStartu
            End If
            Return Odp
        End Function

        ''' <summary>
        ''' Parses one segment into a cKomunikat: it checks the tag, splits the remainder at '+'
        ''' into data elements and each element at ':' into components. For example "DTM+137:V:102"
        ''' yields one element whose components are "137", "V" and "102".
        ''' </summary>
        Public Shared Function WczytajKomunikat(Linia As String, NazwaKomunikatu As String) As cKomunikat
            Dim Odp As New cKomunikat
            Odp.Linia = Linia
            ' The tag check is case-sensitive and matches only a prefix, so a segment whose tag
            ' merely begins with the requested name also passes.
            If String.Compare(Left(Linia, NazwaKomunikatu.Trim.Length), NazwaKomunikatu.Trim) = 0 Then
                Dim suEl As String
                Dim OEl As cOpcje
                ' The element split runs without final decoding so "??" survives for the component
                ' split. The text after the tag begins with '+', so item 0 is the empty string
                ' before it, and the loop starts at 1 to skip that item.
                Dim Elementy As List(Of String) = PodzielElementy(Linia.Substring(NazwaKomunikatu.Trim.Length), "+", False)
                For i As Integer = 1 To Elementy.Count - 1
                    suEl = Elementy(i)
                    OEl = New cOpcje
                    ' Components are split with final decoding, so "?:" becomes a literal colon
                    ' and "??" a single question mark in the stored values.
                    OEl.Opcje = PodzielElementy(suEl, ":", True)
                    OEl.Linia = suEl
                    Odp.Elementy.Add(OEl)
                Next
                ' Poprawny only confirms the tag; callers still check element and component counts
                ' before indexing.
                Odp.Poprawny = True
            Else
                Odp.Poprawny = False
            End If
            Return Odp
        End Function

        ''' <summary>
        ''' Splits text at ZnakPodzialu, honouring ? as a release character. When
        ''' OstateczneDekodowanie is False, escape pairs are kept so that a later split at a
        ''' different separator still sees them; when True, they are reduced to plain characters.
        ''' </summary>
        Public Shared Function PodzielElementy(Linia As String, ZnakPodzialu As Char, OstateczneDekodowanie As Boolean) As List(Of String)
            Dim Opcje As New List(Of String)
            Dim Opcja As String = ""
            Dim Spec As Char = ChrW(0)
            If Linia IsNot Nothing Then
                Dim lDl As Integer = Linia.Length
                For i As Integer = 0 To Linia.Length - 1
                    ' A separator right after an unconsumed ? is data: the ? is removed and the
                    ' separator is kept, so "a?+b" split at '+' gives the single value "a+b".
                    If Linia(i) = ZnakPodzialu Then
                        If CStr(Spec) = "?" Then
                            Opcja = Left(Opcja, Opcja.Length - 1)
                            Opcja += Linia(i)
                            Spec = ChrW(0)
                        Else
                            ' An unescaped separator closes the current value even when it is
                            ' empty, so "a::b" gives "a", "" and "b".
                            Opcje.Add(Opcja)
                            Opcja = ""
                            Spec = ChrW(0)
                        End If
                    Else
                        If CStr(Linia(i)) = "?" Then
                            If CStr(Spec) = "?" Then
                                ' The second ? of a pair is dropped only on final decoding, so
                                ' "x??y" stays "x??y" at element level and becomes "x?y" at
                                ' component level.
                                If Not OstateczneDekodowanie Then Opcja += Linia(i)
                                Spec = ChrW(0)
                            Else
                                Opcja += Linia(i)
                                ' A lone ? is kept for now and marks an escape for the next
                                ' character; if that character is a separator, the ? is removed
                                ' above.
                                Spec = Linia(i)
                            End If
                        Else
                            Opcja += Linia(i)
                            Spec = Linia(i)
                        End If
                    End If
                Next
                ' A trailing empty value is not added, so "a:b:" gives two values, and empty or
                ' Nothing input gives an empty list.
                If Not String.IsNullOrEmpty(Opcja) Then Opcje.Add(Opcja)
            End If
            Return Opcje
        End Function

        ''' <summary>
        ''' Copies segments LiniaOd..LiniaDo inclusive, then checks them in one pass: section order
        ''' UNH, BGM, NAD, LIN, UNS+S, CNT, UNT, the LIN count against CNT, and the segment count
        ''' and reference against UNT. Only when all of this holds does it run the header, item and
        ''' summary readers in that order.
        ''' </summary>
        Public Function WczytajDokument(EDIDaneDokumentu As List(Of String), LiniaOd As Integer, LiniaDo As Integer) As Boolean
            Dim Odp As Boolean = True
            _Poprawny = False
            _WynikBleduWczytania = ""
            _DokEdiFact = Nothing
            ' Bad bounds are rejected before any copying, so index errors cannot occur in the
            ' loop; in that case _Poprawny stays False and _DokEdiFact stays Nothing.
            If EDIDaneDokumentu Is Nothing OrElse LiniaOd < 0 OrElse LiniaDo < 0 OrElse LiniaOd > LiniaDo OrElse
            EDIDaneDokumentu.Count = 0 OrElse LiniaOd > EDIDaneDokumentu.Count - 1 OrElse LiniaDo > EDIDaneDokumentu.Count - 1 Then
                _WynikBleduWczytania = "Błędne dane do wczytania dokumentu"
                Odp = False
            Else
                ' The document keeps its own copy, so the ln* indexes it records are relative to
                ' this list and not to the file-wide list.
                _DokEdiFact = New List(Of String)
                For i As Integer = LiniaOd To LiniaDo
                    _DokEdiFact.Add(EDIDaneDokumentu(i))
                Next
                If DokEdiFact.Count > 0 Then
                    ' Sekcja tracks the position in the message: 0 before UNH, 1 in the header, 2
                    ' from the first LIN, 3 from UNS+S. Segments out of place abort the pass, and
                    ' segments not listed in the Select are accepted in any section.
                    Dim Sekcja As Integer = 0
                    _TypKomunikatu = ""
                    _lnBGM = 0
                    _TypDokumentu = 0
                    _LiczbaPozycjiDokumetnu = 0
                    _FunkcjaDokumOrgKopia = 0
                    _NumerDokumentu = ""
                    _NumerKorygowanegoDokumentu = ""
                    _NumerKomunikatu = ""
                    _NumerDokZKdoFSBuyer = ""
                    _NumerDokZKdoFSSeller = ""
                    _DataZKdoFS = New Date(1900, 1, 1)
                    _NumerDokWZdoFS = ""
                    _DataWZdoFS = New Date(1900, 1, 1)
                    _lnDokNaglowekUNH = -1
                    _lnDokFirmy = -1
                    _lnDokPozycje = -1
                    _lnDokKontrolKoncowa = -1
                    _DataDokumentu = New Date(1900, 1, 1)
                    _DataKorygowanegoDokumentu = New Date(1900, 1, 1)
                    _DataSprzedazy = New Date(1900, 1, 1)
                    _DataDuplikatu = New Date(1900, 1, 1)
                    _DataDostawy = New Date(1900, 1, 1)
                    _DataDostawyOkresOd = New Date(1900, 1, 1)
                    _DataDostawyOkresDo = New Date(1900, 1, 1)
                    _DataDostawyNajwczesniejsza = New Date(1900, 1, 1)
                    _DataDostawyOstateczna = New Date(1900, 1, 1)
                    _KhDostawcaSU = New cKontrahent
                    _KhBuyerBY = New cKontrahent
                    _KhSiedzibaSCO = New cKontrahent
                    _KhDostawaDP = New cKontrahent
                    _KhOdbiorcaFaktIV = New cKontrahent
                    _Waluta = ""
                    _PlatnoscForma = -1
                    _PlatnoscTermin = New Date(1900, 1, 1)
                    _WartoscDokNetto = 0
                    _WartoscDokVAT = 0
                    _MPP = False
                    _Uwagi = ""
                    _DokPoz = New List(Of cPozycjaDok)
                    _DokTAX = New List(Of cTAXDok)
                    ' Despite its name, this counts every segment from UNH through UNT inclusive,
                    ' and UNT must state that total.
                    Dim LIN As Integer = 0
                    ' Counts LIN segments, the number CNT qualifier 2 must confirm.
                    Dim licmBGM As Integer = 0
                    Dim Wynik9 As Boolean = False
                    Dim Wynikmntdp As Boolean = False
                    For i As Integer = 0 To DokEdiFact.Count - 1
                        Dim l As String = DokEdiFact(i)
                        Dim el() As String = l.Split("+")
                        ' The counter is incremented before the Select, so the UNT segment counts
                        ' itself just as the UNT total expects.
                        LIN += 1
                        If el.Length > 0 Then
                            Select Case el(0).ToUpper.Trim
                                Case "UNH"
                                    ' UNH is accepted only as the first structural segment; a
                                    ' second UNH inside the span ends the pass with an error.
                                    If Sekcja = 0 Then
                                        Dim km As cKomunikat = WczytajKomunikat(l, "UNH")
                                        ' At least five components are needed in the message
                                        ' identifier, version "D" is required, and the release
                                        ' must be 96A or 01B. For example
                                        ' "UNH+1+INVOIC:D:96A:UN:EAN008" gives NumerKomunikatu "1"
                                        ' and TypKomunikatu "INVOIC".
                                        If km.Poprawny AndAlso km.Elementy.Count >= 2 AndAlso km.Elementy(0).Opcje.Count > 0 AndAlso
                                        km.Elementy(1).Opcje.Count >= 5 AndAlso StrComp(km.Elementy(1).Opcje(1).ToUpper.Trim, "D") = 0 Then
                                            If StrComp(km.Elementy(1).Opcje(2).ToUpper.Trim, "96A") = 0 OrElse StrComp(km.Elementy(1).Opcje(2).ToUpper.Trim, "01B") = 0 Then
                                                _NumerKomunikatu = km.Elementy(0).Opcje(0)
                                                _TypKomunikatu = km.Elementy(1).Opcje(0)
                                                _lnDokNaglowekUNH = i
                                                Sekcja = 1
                                            Else
                                                _WynikBleduWczytania = "Błędny nagłówek dokumentu (UNH) lub nieobsługiwany format D.96A" : Odp = False : Exit For
                                            End If
                                        Else
                                            _WynikBleduWczytania = "Błędny nagłówek dokumentu (UNH) lub nieobsługiwany format D.96A" : Odp = False : Exit For
                                        End If
                                    Else
                                        _WynikBleduWczytania = "Nagłówek dokumentu (UNH) po kolejnych dokumentach" : Odp = False : Exit For '--- Błędna sekcja ---
                                    End If
                                Case "BGM"
                                    ' BGM is valid only in the header; a repeated BGM overwrites
                                    ' the earlier values.
                                    If Sekcja = 1 Then
                                        Dim km As cKomunikat = WczytajKomunikat(l, "BGM")
                                        If km.Poprawny AndAlso km.Elementy.Count >= 2 AndAlso km.Elementy(0).Opcje.Count > 0 AndAlso km.Elementy(1).Opcje.Count > 0 Then
                                            Dim DD As Integer = -1
                                            ' A document code that is not a number is stored as -1
                                            ' instead of aborting.
                                            If Not Integer.TryParse(km.Elementy(0).Opcje(0), DD) Then DD = -1
                                            _TypDokumentu = DD
                                            _NumerDokumentu = km.Elementy(1).Opcje(0)
                                            ' The function code is read only when BGM has exactly
                                            ' three data elements; with more it stays 0.
                                            ' WczytajNaglowek later compares it with 7 for DTM
                                            ' 137.
                                            If km.Elementy.Count = 3 AndAlso km.Elementy(2).Opcje.Count > 0 Then
                                                DD = -1
                                                If Not Integer.TryParse(km.Elementy(2).Opcje(0), DD) Then DD = -1
                                                _FunkcjaDokumOrgKopia = DD
                                            End If
                                            Wynik9 = True 'BGM - OK
                                            _lnBGM = i
                                        Else
                                            _WynikBleduWczytania = "Błędny komunikat z danymi nagłówka dokumentu (BGM)" : Odp = False : Exit For '--- Błędna sekcja ---
                                        End If
                                    Else
                                        _WynikBleduWczytania = "Komunikat BGM w błędnym numerze sekcji" : Odp = False : Exit For '--- Błędna sekcja ---
                                    End If
                                Case "NAD"
                                    ' NAD may appear in the header and among the items, but only
                                    ' the first header NAD is recorded, as the check
                                    ' WczytajNaglowek needs.
                                    If Sekcja = 1 Or Sekcja = 2 Then
                                        If Sekcja = 1 And lnDokFirmy < 0 Then _lnDokFirmy = i
                                    Else
                                        _WynikBleduWczytania = "Komunikat NAD w błędnym numerze sekcji" : Odp = False : Exit For '--- Błędna sekcja ---
                                    End If
                                Case "LIN"
                                    If Sekcja = 1 Or Sekcja = 2 Then
                                        ' The first LIN moves the pass from the header to the
                                        ' items and marks the boundary both readers use.
                                        If Sekcja = 1 Then
                                            Sekcja = 2
                                            _lnDokPozycje = i
                                        End If
                                        licmBGM += 1
                                    Else
                                        _WynikBleduWczytania = "Komunikat LIN w błędnym numerze sekcji" : Odp = False : Exit For '--- Błędna sekcja ---
                                    End If
                                Case "UNS"
                                    If Sekcja = 2 Then
                                        ' The whole segment must read exactly "UNS+S" after
                                        ' trimming and upper-casing, so any other section
                                        ' identifier aborts the pass.
                                        If String.Compare(l.ToUpper.Trim, "UNS+S") = 0 Then
                                            Sekcja = 3
                                            _lnDokKontrolKoncowa = i
                                        Else
                                            _WynikBleduWczytania = "Błędny komunikat rozpoczęcia sekcji podsumowania" : Odp = False : Exit For '--- Błędna sekcja ---
                                        End If
                                    Else
                                        _WynikBleduWczytania = "Komunikat UNS w błędnym numerze sekcji" : Odp = False : Exit For '--- Błędna sekcja ---
                                    End If


                                Case "CNT"
                                    ' CNT must use qualifier 2 and state the LIN count: three LIN
                                    ' segments followed by "CNT+2:3" pass, and a non-numeric count
                                    ' becomes -1 and fails.
                                    If Sekcja = 3 Then
                                        Dim km As cKomunikat = WczytajKomunikat(l, "CNT")
                                        If km.Poprawny AndAlso km.Elementy.Count >= 1 AndAlso km.Elementy(0).Opcje.Count >= 2 Then
                                            If StrComp(km.Elementy(0).Opcje(0).Trim, "2") = 0 Then
                                                Dim lcmCNT As Integer = -1
                                                If Not Integer.TryParse(km.Elementy(0).Opcje(1), lcmCNT) Then lcmCNT = -1
                                                If licmBGM <> lcmCNT Then
                                                    _WynikBleduWczytania = "Błędna liczba odczytanych linii pozycji dokumentu w stosunku do komunikatu kontrolnego (CNT)" : Odp = False : Exit For
                                                End If
                                            Else
                                                _WynikBleduWczytania = "Błędny komunikat CNT kontroli ilości pozycji" : Odp = False : Exit For
                                            End If
                                        Else
                                            _WynikBleduWczytania = "Błędny komunikat CNT kontroli ilości pozycji" : Odp = False : Exit For
                                        End If
                                    Else
                                        _WynikBleduWczytania = "Komunikat CNT w błędnym numerze sekcji" : Odp = False : Exit For '--- Błędna sekcja ---
                                    End If
                                Case "UNT"
                                    ' UNT must close the summary section, carry NumerKomunikatu
                                    ' from UNH as its second value, and state the segment total.
                                    ' For UNH, BGM, NAD, LIN, QTY, UNS, CNT and UNT, that total is
                                    ' "UNT+8+1" when the UNH reference is 1.
                                    If Sekcja = 3 Then
                                        Dim km As cKomunikat = WczytajKomunikat(l, "UNT")
                                        If km.Poprawny AndAlso km.Elementy.Count >= 2 AndAlso km.Elementy(0).Opcje.Count > 0 AndAlso km.Elementy(1).Opcje.Count > 0 Then
                                            If String.Compare(km.Elementy(1).Opcje(0), NumerKomunikatu) = 0 Then
                                                Dim lcmUNT As Integer = -1
                                                If Not Integer.TryParse(km.Elementy(0).Opcje(0), lcmUNT) Then lcmUNT = -1
                                                If lcmUNT = LIN Then
                                                    Wynikmntdp = True
                                                Else
                                                    _WynikBleduWczytania = "Nieprawidłowa liczba linii dokumentów w stosunku do komunikatu kontrolnego (UNT)" : Odp = False : Exit For
                                                End If
                                            Else
                                                _WynikBleduWczytania = "Komunikat końca dokumentu (UNT) nie powiązany z nagłówkiem dokumentu (BGM). Inne numery" : Odp = False : Exit For '--- Nie powiązany z BGM ---
                                            End If
                                        Else
                                            _WynikBleduWczytania = "Błędny komunikat końca dokumentu (UNT)" : Odp = False : Exit For '--- Nie powiązany z BGM ---
                                        End If
                                    Else
                                        _WynikBleduWczytania = "Komunikat końca dokumentu (UNT) w błędnym numerze sekcji lub brak wymaganych sekcji" : Odp = False : Exit For
                                    End If
                            End Select
                        End If
                    Next
                    ' All three flags are required: the summary section was reached, BGM was read,
                    ' and UNT matched; only then are the fields filled.
                    If Odp AndAlso Sekcja = 3 AndAlso Wynik9 <> False AndAlso Wynikmntdp <> False Then
                        ' The readers run in order because each uses boundaries found above: the
                        ' header spans UNH up to the first LIN, the items span the first LIN up to
                        ' UNS, and the summary runs from UNS to the end.
                        If WczytajNaglowek() Then
                            If WczytajPozycje() Then
                                If WczytajPodsumowanie() Then
                                    Odp = True
                                Else
                                    ' The fixed prefix is combined with any detail a reader left
                                    ' in WynikBleduWczytania.
                                    _WynikBleduWczytania = "Bład wczytania podsumowania" + If(WynikBleduWczytania.Length > 0, ", " & WynikBleduWczytania, "") : Odp = False
                                End If
                            Else
                                _WynikBleduWczytania = "Błąd wczytania pozycji dokumentu" + If(WynikBleduWczytania.Length > 0, ", " & WynikBleduWczytania, "") : Odp = False
                            End If
                        End If
                    Else
                        ' Reached when the structural pass stopped early or a required section,
                        ' BGM or a matching UNT was missing; the detail from the pass is appended
                        ' after the prefix.
                        _WynikBleduWczytania = "Błąd wczytania nagłowka dokumentu" + If(WynikBleduWczytania.Length > 0, ", " & WynikBleduWczytania, "")
                        Odp = False
                    End If
                Else
                    _WynikBleduWczytania = "Brak wszystkich wymaganych sekcji w dokumencie" + If(WynikBleduWczytania.Length > 0, ", " & WynikBleduWczytania, "")
                    Odp = False
                End If
                ' Set only in this branch; input rejected by the bounds check leaves the False
                ' assigned at the start.
                _Poprawny = Odp
            End If
            Return Odp
        End Function

        ''' <summary>
        ''' Reads the header segments, from UNH up to the first LIN, into dates, references,
        ''' parties, currency, payment terms and notes. A Sekcja value holds the context of the
        ''' segment just read, so a following DTM 171, RFF or FII attaches to the right reference or
        ''' party.
        ''' </summary>
        Private Function WczytajNaglowek() As Boolean
            Dim Odp As Boolean = True
            ' The header is read only when a NAD was seen after UNH; otherwise no header field is
            ' filled, and the method still returns True.
            If lnDokNaglowekUNH >= 0 AndAlso lnDokFirmy > lnDokNaglowekUNH Then
                ' Context codes: 1 for ON, 2 for VN, 3 for IV, 4 for DQ, 5 for AAK and 6 for AAB
                ' references, 7 after a CUX with an exchange rate, 11 to 15 after a party NAD, and
                ' -1 for no context.
                Dim Sekcja As Integer = -1
                ' Dates below this threshold count as unset; that covers both the 1900 field
                ' defaults and Date.MinValue from DecodeDate.
                Dim dNowa As Date = New Date(1950, 1, 1)
                For i As Integer = lnDokNaglowekUNH To lnDokPozycje - 1
                    Dim l As String = DokEdiFact(i)
                    Dim el() As String = l.Split("+")
                    If el.Length > 0 Then
                        ' The tag is taken from the segment itself, so the tag check passes; the
                        ' element count check skips segments without any data element.
                        Dim cKom As cKomunikat = WczytajKomunikat(l, el(0))
                        If cKom.Poprawny AndAlso cKom.Elementy.Count > 0 Then
                            Select Case el(0)
                                ' These segments end any open context, so a later DTM or RFF
                                ' cannot be attached to an earlier party or reference.
                                Case "UNH", "BGM", "TAX", "MOA", "PCD", "ALC", "LIN", "TDT", "TOD", "CTA", "COM"
                                    Sekcja = -1
                                Case "DTM"
                                    Dim Linia As String = l '"DTM+11:20201001:102" "DTM+72:500:205" "DTM+137:201201205827:203"

                                    ' The date qualifier is the first component, and DecodeDate is
                                    ' asked for the end of a range, so a 718 range fills the field
                                    ' with its end date.
                                    If cKom.Elementy(0).Opcje.Count >= 3 Then
                                        Dim d As Date = DecodeDate(Linia, True)
                                        Select Case cKom.Elementy(0).Opcje(0)
                                            Case "2" : _DataDostawy = d
                                            Case "3" : _DataDokumentu = d
                                            Case "11" : _DataDostawy = d
                                            Case "13" : _PlatnoscTermin = d
                                            ' Several qualifiers share DataDostawy, so the last
                                            ' matching DTM in the header wins.
                                            Case "35", "74", "75", "76", "67", "69", "71", "72" : _DataDostawy = d
                                            Case "63" : _DataDostawyOstateczna = d
                                            Case "64" : _DataDostawyNajwczesniejsza = d
                                            Case "95E" : _DataSprzedazy = d   'Data faktycznej sprzedaży
                                            Case "134"
                                                ' The rate date is kept only directly after a CUX
                                                ' that produced an exchange rate, in context 7.
                                                If Sekcja = 7 Then _WalutaDataKursu = d
                                            Case "137"
                                                ' When BGM marked the message with function code 7,
                                                ' DTM 137 fills DataDuplikatu instead of the
                                                ' document date.
                                                If FunkcjaDokumOrgKopia = 7 Then
                                                    _DataDuplikatu = d
                                                Else
                                                    _DataDokumentu = d
                                                End If
                                            ' DTM 171 dates the reference just read. For example
                                            ' RFF+ON:ZAM1 followed by DTM+171 fills DataZKdoFS,
                                            ' and after RFF+IV it fills DataKorygowanegoDokumentu;
                                            ' in context 6 the date is taken only while DataZKdoFS
                                            ' is still unset.
                                            Case "171"
                                                Select Case Sekcja
                                                    Case 1 : _DataZKdoFS = d
                                                    Case 2 : _DataZKdoFS = d
                                                    Case 3 : _DataKorygowanegoDokumentu = d
                                                    Case 4 : _DataWZdoFS = d
                                                    Case 5 : _DataWZdoFS = d
                                                    Case 6 : If DataZKdoFS < dNowa Then _DataZKdoFS = d
                                                End Select
                                            Case "356" : _DataSprzedazy = d
                                        End Select
                                    End If
                                Case "RFF"
                                    If cKom.Elementy(0).Opcje.Count > 1 Then
                                        Dim idRef As String = cKom.Elementy(0).Opcje(1)
                                        Select Case cKom.Elementy(0).Opcje(0).Trim.ToUpper
                                            ' API, VA and FC attach to the current party and keep
                                            ' its context, so several RFF segments may follow one
                                            ' NAD.
                                            Case "API"
                                                Select Case Sekcja
                                                    Case 11 : If Not KhDostawcaSU Is Nothing Then KhDostawcaSU.BuyerItemCode = idRef
                                                    Case 12 : If Not KhBuyerBY Is Nothing Then KhBuyerBY.BuyerItemCode = idRef
                                                    Case 13 : If Not KhDostawaDP Is Nothing Then KhDostawaDP.BuyerItemCode = idRef
                                                    Case 14 : If Not KhOdbiorcaFaktIV Is Nothing Then KhOdbiorcaFaktIV.BuyerItemCode = idRef
                                                    Case 15 : If Not KhSiedzibaSCO Is Nothing Then KhSiedzibaSCO.BuyerItemCode = idRef
                                                End Select
                                            ' ON and VN overwrite any earlier number and open
                                            ' contexts 1 and 2 for a following DTM 171.
                                            Case "ON"
                                                _NumerDokZKdoFSBuyer = idRef
                                                Sekcja = 1 '--- 1 oznacza wstawienie tego numeru w przypadku kolejnego numeru pozycji ---
                                            Case "VN"
                                                _NumerDokZKdoFSSeller = idRef
                                                Sekcja = 2 '--- 2 oznacza wstawienie tego numeru w przypadku kolejnego numeru pozycji ---
                                            Case "VA"
                                                Select Case Sekcja
                                                    Case 11 : If Not KhDostawcaSU Is Nothing Then KhDostawcaSU.VATID = idRef
                                                    Case 12 : If Not KhBuyerBY Is Nothing Then KhBuyerBY.VATID = idRef
                                                    Case 13 : If Not KhDostawaDP Is Nothing Then KhDostawaDP.VATID = idRef
                                                    Case 14 : If Not KhOdbiorcaFaktIV Is Nothing Then KhOdbiorcaFaktIV.VATID = idRef
                                                    Case 15 : If Not KhSiedzibaSCO Is Nothing Then KhSiedzibaSCO.VATID = idRef
                                                End Select
                                            ' IV stores the number of the corrected document and
                                            ' opens context 3 for its date.
                                            Case "IV"
                                                Sekcja = 3
                                                _NumerKorygowanegoDokumentu = idRef
                                            ' AAB fills the seller order number only while it is
                                            ' still empty; otherwise the context is cleared so its
                                            ' DTM 171 is ignored.
                                            Case "AAB" '--- Numer zlecenia dostawy ---
                                                If String.IsNullOrEmpty(NumerDokZKdoFSSeller) Then
                                                    _NumerDokZKdoFSSeller = idRef
                                                    Sekcja = 6
                                                Else
                                                    Sekcja = -1
                                                End If
                                            Case "DQ"
                                                If String.IsNullOrEmpty(NumerDokWZdoFS) Then
                                                    _NumerDokWZdoFS = idRef
                                                    Sekcja = 4
                                                Else
                                                    Sekcja = -1
                                                End If
                                            ' AAK overwrites the delivery note number even when a
                                            ' DQ reference already set it.
                                            Case "AAK"
                                                Sekcja = 5
                                                _NumerDokWZdoFS = idRef
                                            ' FC fills VATID only when it is empty, so a VA
                                            ' reference for the same party wins whatever the order
                                            ' of the two.
                                            Case "FC"
                                                Select Case Sekcja
                                                    Case 11 : If Not KhDostawcaSU Is Nothing AndAlso String.IsNullOrEmpty(KhDostawcaSU.VATID) Then KhDostawcaSU.VATID = idRef
                                                    Case 12 : If Not KhBuyerBY Is Nothing AndAlso String.IsNullOrEmpty(KhBuyerBY.VATID) Then KhBuyerBY.VATID = idRef
                                                    Case 13 : If Not KhDostawaDP Is Nothing AndAlso String.IsNullOrEmpty(KhDostawaDP.VATID) Then KhDostawaDP.VATID = idRef
                                                    Case 14 : If Not KhOdbiorcaFaktIV Is Nothing AndAlso String.IsNullOrEmpty(KhOdbiorcaFaktIV.VATID) Then KhOdbiorcaFaktIV.VATID = idRef
                                                    Case 15 : If Not KhSiedzibaSCO Is Nothing AndAlso String.IsNullOrEmpty(KhSiedzibaSCO.VATID) Then KhSiedzibaSCO.VATID = idRef
                                                End Select
                                            ' Any other reference qualifier clears the context so
                                            ' its date is not misattributed.
                                            Case Else
                                                Sekcja = -1
                                        End Select
                                    End If
                                Case "FTX"
                                    ' Free text needs a qualifier and a fourth data element. Its
                                    ' components are joined with single spaces, and the fifth
                                    ' element gives the language: "FTX+PMT+++Mechanizm:podzielonej
                                    ' płatności+PL" yields that two-word phrase in PL and sets
                                    ' MPP.
                                    If cKom.Elementy.Count > 3 AndAlso cKom.Elementy(0).Opcje.Count > 0 AndAlso cKom.Elementy(3).Opcje.Count > 0 Then
                                        Dim CF As String = cKom.Elementy(0).Opcje(0).Trim.ToUpper
                                        Dim KL As String = ""
                                        For Each s As String In cKom.Elementy(3).Opcje
                                            KL += If(KL.Length > 0 AndAlso Not String.IsNullOrEmpty(s), " ", "") & s
                                        Next
                                        Dim PL As String = ""
                                        If cKom.Elementy.Count > 4 AndAlso cKom.Elementy(4).Opcje.Count > 0 Then
                                            PL = cKom.Elementy(4).Opcje(0).Trim.ToUpper
                                        Else
                                            PL = ""
                                        End If
                                        Select Case CF
                                            Case "AAI" '-- Informacja ogólna --
                                            Case "PMT", "PMD" 'Payment information
                                                ' The flag needs language PL and an exact match of
                                                ' the whole upper-cased text; any extra wording
                                                ' leaves MPP False.
                                                If StrComp(PL, "PL") = 0 AndAlso StrComp(KL.Trim.ToUpper, "MECHANIZM PODZIELONEJ PŁATNOŚCI") = 0 Then
                                                    _MPP = True
                                                End If
                                                ' PMT and PMD text goes into Uwagi whether or not it
                                                ' set the flag, with one space between successive
                                                ' notes.
                                                _Uwagi += If(_Uwagi.Length > 0 AndAlso Not String.IsNullOrEmpty(KL.Trim), " ", "") + KL.Trim
                                            Case "ADU", "AAB", "PUR", "ZZZ"
                                                '--- pomijamy obecnie te wartości ---
                                            Case "REG" 'Reason for unit price change
                                                If StrComp(PL, "PL") = 0 AndAlso StrComp(KL.Trim.ToUpper, "ODWROTNE OBCIĄŻENIE") = 0 Then
                                                    _OdwrotneObciazenie = True
                                                End If
                                            Case Else
                                        End Select
                                    End If
                                    ' FTX always ends the current context, whatever its qualifier.
                                    Sekcja = -1
                                Case "NAD"
                                    ' WczytajFirme replaces the party slot named by the qualifier
                                    ' and returns its context code, or -1 for an unknown
                                    ' qualifier.
                                    Sekcja = WczytajFirme(cKom)
                                Case "PAI"
                                    ' With at least two components the payment form becomes the
                                    ' third component when it is an integer: "PAI+::10" gives 10,
                                    ' while "PAI+:1" or a non-numeric value gives 42.
                                    If cKom.Elementy(0).Opcje.Count > 1 Then
                                        _PlatnoscForma = 42
                                        If cKom.Elementy(0).Opcje.Count < 3 OrElse Not Integer.TryParse(cKom.Elementy(0).Opcje(2), _PlatnoscForma) Then _PlatnoscForma = 42
                                    End If
                                    Sekcja = -1
                                Case "CUX"
                                    ' Only qualifier 2 sets the currency code. A rate is read only
                                    ' when the second element reads 3:PLN and a third element
                                    ' exists: "CUX+2:EUR+3:PLN+4.25" stores EUR with rate 4.25 and
                                    ' opens context 7.
                                    If cKom.Elementy.Count > 0 AndAlso cKom.Elementy(0).Opcje.Count > 1 AndAlso Not String.IsNullOrEmpty(cKom.Elementy(0).Opcje(1).Trim) Then
                                        If StrComp(cKom.Elementy(0).Opcje(0), "2") = 0 Then 'Symbol waluty wg PLN
                                            _Waluta = cKom.Elementy(0).Opcje(1).Trim.ToUpper
                                            If cKom.Elementy.Count > 2 AndAlso cKom.Elementy(1).Opcje.Count > 1 AndAlso cKom.Elementy(2).Opcje.Count > 0 AndAlso
                                            Not String.IsNullOrEmpty(cKom.Elementy(1).Opcje(1)) AndAlso Not String.IsNullOrEmpty(cKom.Elementy(2).Opcje(0)) AndAlso
                                            StrComp(cKom.Elementy(1).Opcje(0), "3") = 0 AndAlso StrComp(cKom.Elementy(1).Opcje(1).Trim.ToUpper, "PLN") = 0 Then
                                                Sekcja = 7
                                                ' The dot is replaced with a comma before
                                                ' Decimal.TryParse, which parses with the current
                                                ' culture settings.
                                                Dim sLab As String = cKom.Elementy(2).Opcje(0).Replace(".", ",")
                                                _WalutaKurs = -1
                                                If Not Decimal.TryParse(sLab, _WalutaKurs) Then
                                                    _WalutaKurs = -1
                                                    ' A rate that does not parse resets to -1 and clears
                                                    ' the context, so a following DTM 134 is ignored.
                                                    Sekcja = -1
                                                End If
                                            End If
                                        End If
                                    End If
                                Case "PAT"
                                    ' Only PAT type 1 with a period element whose first component
                                    ' is 5 and which has at least four components is considered,
                                    ' for example "PAT+1++5:3:D:30".
                                    If cKom.Elementy.Count > 2 AndAlso cKom.Elementy(0).Opcje.Count > 0 AndAlso cKom.Elementy(2).Opcje.Count > 3 AndAlso StrComp(cKom.Elementy(0).Opcje(0), "1") = 0 AndAlso StrComp(cKom.Elementy(2).Opcje(0), "5") = 0 Then
                                        ' The due date is computed only when no DTM 13 has set it
                                        ' yet and a document date has already been read, so DTM 3
                                        ' or 137 must come before PAT.
                                        If Not String.IsNullOrEmpty(cKom.Elementy(2).Opcje(3)) AndAlso PlatnoscTermin < dNowa AndAlso DataDokumentu > dNowa Then
                                            Dim sTyp As String = cKom.Elementy(2).Opcje(1)
                                            Dim sJM As String = cKom.Elementy(2).Opcje(2).Trim.ToUpper
                                            Dim sLI As String = cKom.Elementy(2).Opcje(3)
                                            Dim lcmLi As Integer = -1
                                            If Not Integer.TryParse(sLI, lcmLi) Then lcmLi = -1
                                            ' Reference types 1 and 3 and units D and M are
                                            ' handled, and the count must be a non-negative
                                            ' integer; other combinations leave the due date
                                            ' unset.
                                            If lcmLi >= 0 AndAlso (StrComp(sTyp, "1") = 0 OrElse StrComp(sTyp, "3") = 0) AndAlso (StrComp(sJM, "D") = 0 OrElse StrComp(sJM, "M") = 0) Then
                                                _PlatnoscTermin = DataDokumentu
                                                ' Type 3 starts one day after the document date, so
                                                ' "5:3:D:30" gives the document date plus 31 days
                                                ' and "5:1:M:2" gives two months after it.
                                                If StrComp(sTyp, "3") = 0 Then _PlatnoscTermin = PlatnoscTermin.AddDays(+1)
                                                If StrComp(sJM, "D") = 0 Then _PlatnoscTermin = PlatnoscTermin.AddDays(lcmLi)
                                                If StrComp(sJM, "M") = 0 Then _PlatnoscTermin = PlatnoscTermin.AddMonths(lcmLi)
                                            End If
                                        End If
                                    End If
                                    Sekcja = -1
                                ' Only RB bank details are read; the account is the first
                                ' component of the second element, and the details attach to the
                                ' party in the current context.
                                Case "FII"
                                    If cKom.Elementy.Count > 1 AndAlso cKom.Elementy(0).Opcje.Count > 0 AndAlso cKom.Elementy(1).Opcje.Count > 0 AndAlso StrComp(cKom.Elementy(0).Opcje(0).Trim.ToUpper, "RB") = 0 Then
                                        Dim sBank As String
                                        ' The bank name is the seventh component of the third
                                        ' element when present; otherwise the literal "Bank" is
                                        ' stored.
                                        If cKom.Elementy.Count > 2 AndAlso cKom.Elementy(2).Opcje.Count > 6 Then sBank = cKom.Elementy(2).Opcje(6) Else sBank = "Bank"
                                        Dim sKon As String = cKom.Elementy(1).Opcje(0)
                                        ' Without a party context the account details are dropped,
                                        ' so FII must follow its NAD and any RFF between them.
                                        Select Case Sekcja
                                            Case 11
                                                If Not KhDostawcaSU Is Nothing Then
                                                    KhDostawcaSU.NumerKonta = sKon
                                                    KhDostawcaSU.Bank = sBank
                                                End If
                                            Case 12
                                                If Not KhBuyerBY Is Nothing Then
                                                    KhBuyerBY.NumerKonta = sKon
                                                    KhBuyerBY.Bank = sBank
                                                End If
                                            Case 13
                                                If Not KhDostawaDP Is Nothing Then
                                                    KhDostawaDP.NumerKonta = sKon
                                                    KhDostawaDP.Bank = sBank
                                                End If
                                            Case 14
                                                If Not KhOdbiorcaFaktIV Is Nothing Then
                                                    KhOdbiorcaFaktIV.NumerKonta = sKon
                                                    KhOdbiorcaFaktIV.Bank = sBank
                                                End If
                                            Case 15
                                                If Not KhSiedzibaSCO Is Nothing Then
                                                    KhSiedzibaSCO.NumerKonta = sKon
                                                    KhSiedzibaSCO.Bank = sBank
                                                End If
                                        End Select
                                    End If
                            End Select
                        End If
                    End If
                Next
            End If
            Return Odp
        End Function

        ''' <summary>
        ''' Builds a cKontrahent from a NAD segment, stores it in the slot matching the party
        ''' qualifier and returns that slot's context code for the header reader. Element positions:
        ''' 0 qualifier, 1 id, 2 and 3 name parts, 4 street, 5 city, 6 region, 7 postal code, 8
        ''' country.
        ''' </summary>
        Private Function WczytajFirme(cKom As cKomunikat) As Integer
            Dim Odp As Integer = -1
            ' A NAD without a qualifier or an id returns -1 and leaves every party slot untouched.
            If cKom.Elementy.Count > 1 AndAlso cKom.Elementy(0).Opcje.Count > 0 AndAlso cKom.Elementy(1).Opcje.Count > 0 Then
                Dim FunKod As String = cKom.Elementy(0).Opcje(0)
                Dim Kh As New cKontrahent
                Kh.GLN = cKom.Elementy(1).Opcje(0)
                If cKom.Elementy.Count > 2 AndAlso cKom.Elementy(2).Opcje.Count > 0 Then
                    Dim sN As String = ""
                    ' At most the first five components of the third element are joined with
                    ' single spaces to form the initial name.
                    For i As Integer = 0 To If(cKom.Elementy(2).Opcje.Count > 5, 5, cKom.Elementy(2).Opcje.Count) - 1
                        sN += If(sN.Length > 0 AndAlso Not String.IsNullOrEmpty(cKom.Elementy(2).Opcje(i)), " ", "") + cKom.Elementy(2).Opcje(i)
                    Next
                    If String.IsNullOrEmpty(Kh.Nazwa) AndAlso Not String.IsNullOrEmpty(sN) Then Kh.Nazwa = sN
                End If
                If cKom.Elementy.Count > 3 AndAlso cKom.Elementy(3).Opcje.Count > 0 Then
                    Dim sN As String = ""
                    ' Components of the fourth element are appended to the name built so far, so
                    ' parts "A:B" and "C" give the name "A B C".
                    For i As Integer = 0 To If(cKom.Elementy(3).Opcje.Count > 5, 5, cKom.Elementy(3).Opcje.Count) - 1
                        Kh.Nazwa += If(Kh.Nazwa.Length > 0 AndAlso Not String.IsNullOrEmpty(cKom.Elementy(3).Opcje(i)), " ", "") + cKom.Elementy(3).Opcje(i)
                    Next
                    If String.IsNullOrEmpty(Kh.Nazwa) AndAlso Not String.IsNullOrEmpty(sN) Then Kh.Nazwa = sN
                End If
                If cKom.Elementy.Count > 4 AndAlso cKom.Elementy(4).Opcje.Count > 0 Then
                    ' Every component of the street element is joined into Adres, with a space
                    ' only before non-empty parts.
                    For i As Integer = 0 To cKom.Elementy(4).Opcje.Count - 1
                        Kh.Adres += If(Kh.Adres.Length > 0 AndAlso Not String.IsNullOrEmpty(cKom.Elementy(4).Opcje(i)), " ", "") & cKom.Elementy(4).Opcje(i)
                    Next
                End If
                If cKom.Elementy.Count > 5 AndAlso cKom.Elementy(5).Opcje.Count > 0 Then Kh.Miasto = cKom.Elementy(5).Opcje(0).Trim
                If cKom.Elementy.Count > 6 AndAlso cKom.Elementy(6).Opcje.Count > 0 AndAlso Not String.IsNullOrEmpty(cKom.Elementy(6).Opcje(0).Trim) Then
                    Kh.Wojewodztwo = cKom.Elementy(6).Opcje(0).Trim
                    ' Region and country names are resolved through Form1 helpers, and an id is
                    ' stored only when it is above zero, so failed lookups leave -1.
                    Dim cPan As Form1.cPanstwo = Form1.PodajDaneWojewodztwa(Kh.Wojewodztwo)
                    If cPan.Id > 0 Then Kh.WojewodztwoGTID = cPan.Id
                End If
                If cKom.Elementy.Count > 7 AndAlso cKom.Elementy(7).Opcje.Count > 0 Then Kh.KodP = cKom.Elementy(7).Opcje(0).Trim
                If cKom.Elementy.Count > 8 AndAlso cKom.Elementy(8).Opcje.Count > 0 AndAlso Not String.IsNullOrEmpty(cKom.Elementy(8).Opcje(0).Trim) Then
                    Kh.KrajISO = cKom.Elementy(8).Opcje(0).Trim
                    Dim cPan As Form1.cPanstwo = Form1.PodajDanePanstwaWgISO(Kh.KrajISO)
                    If cPan.Id > 0 Then
                        Kh.KrajGTID = cPan.Id
                        Kh.KrajNazwa = cPan.Nazwa
                    End If
                End If
                ' The qualifier picks the slot and context code: SU 11, BY 12, DP 13, IV 14, SCO
                ' 15. An unknown qualifier discards the object, and a second NAD with the same
                ' qualifier replaces the first party.
                Select Case FunKod.ToUpper.Trim
                    Case "BY"
                        _KhBuyerBY = Kh
                        Odp = 12
                    Case "SCO"
                        _KhSiedzibaSCO = Kh
                        Odp = 15
                    Case "IV"
                        _KhOdbiorcaFaktIV = Kh
                        Odp = 14
                    Case "SU"
                        _KhDostawcaSU = Kh
                        Odp = 11
                    Case "DP"
                        _KhDostawaDP = Kh
                        Odp = 13
                    Case Else
                        Odp = -1
                End Select
            End If
            Return Odp
        End Function

        ''' <summary>
        ''' Reads the item section, from the first LIN up to UNS, into DokPoz. Each LIN starts a new
        ''' cPozycjaDok in NLP, following segments fill it, and the line is added when the next LIN
        ''' arrives or the loop ends.
        ''' </summary>
        Private Function WczytajPozycje() As Boolean
            Dim Odp As Boolean = True
            Dim Sekcja As Integer
            Dim l As String
            Dim el() As String
            Dim cKom As cKomunikat
            Dim NLP As cPozycjaDok = Nothing

            ' The range starts at a LIN, so NLP is created before any PIA, IMD, QTY or other
            ' segment writes to it.
            If lnDokPozycje >= 0 AndAlso lnDokPozycje < lnDokKontrolKoncowa Then
                Sekcja = -1
                Dim ZN As String
                Dim LI As String
                Dim TY As String
                Dim dNowa As Date = New Date(1950, 1, 1)
                For i As Integer = lnDokPozycje To lnDokKontrolKoncowa - 1
                    l = DokEdiFact(i)
                    el = l.Split("+")
                    If el.Length > 0 Then
                        cKom = WczytajKomunikat(l, el(0))
                        If cKom.Poprawny AndAlso cKom.Elementy.Count > 0 Then
                            Select Case el(0)
                                Case "LIN"
                                    ' The previous line is added only when the next LIN begins it,
                                    ' so each line receives all segments between two LIN segments.
                                    If NLP IsNot Nothing Then
                                        DokPoz.Add(NLP)
                                        _LiczbaPozycjiDokumetnu += 1
                                    End If
                                    NLP = New cPozycjaDok
                                    If cKom.Elementy.Count > 0 AndAlso cKom.Elementy(0).Opcje.Count > 0 Then
                                        LI = cKom.Elementy(0).Opcje(0)
                                        Dim lcmLp As Integer = -1
                                        ' The line number is the first value of LIN; a non-numeric
                                        ' value is stored as -1.
                                        If Not Integer.TryParse(LI, lcmLp) Then lcmLp = -1
                                        NLP.Lp = lcmLp
                                    End If
                                    ' For "LIN+1++1234567890123:EN" the third element gives EAN
                                    ' "1234567890123".
                                    If cKom.Elementy.Count > 2 AndAlso cKom.Elementy(2).Opcje.Count > 0 Then
                                        NLP.EAN = cKom.Elementy(2).Opcje(0)
                                    End If
                                Case "PIA"
                                    ' Only PIA with function 1 is read; each later element carries
                                    ' id:type. SA and SS fill the supplier symbol, IN and BP the
                                    ' buyer symbol, and the item-id types fill EAN only when LIN
                                    ' left it empty.
                                    If cKom.Elementy.Count > 1 AndAlso cKom.Elementy(0).Opcje.Count > 0 AndAlso StrComp(cKom.Elementy(0).Opcje(0), "1") = 0 Then
                                        '--- Idetyfikacja pozycji ---
                                        For k As Integer = 1 To cKom.Elementy.Count - 1
                                            If cKom.Elementy(k).Opcje.Count > 1 Then
                                                LI = cKom.Elementy(k).Opcje(0)
                                                TY = cKom.Elementy(k).Opcje(1).Trim.ToUpper
                                                Select Case TY
                                                    Case "IN" : NLP.SymbolBuy = LI
                                                    Case "BP" : NLP.SymbolBuy = LI
                                                    Case "SA" : NLP.SymbolSup = LI
                                                    Case "SS" : NLP.SymbolSup = LI
                                                    Case "SRV" : If String.IsNullOrEmpty(NLP.EAN) Then NLP.EAN = LI '--- No finding ---
                                                    Case "EN" : If String.IsNullOrEmpty(NLP.EAN) Then NLP.EAN = LI '--- Sztuki ---
                                                    Case "IB" : If String.IsNullOrEmpty(NLP.EAN) Then NLP.EAN = LI '--- Klient ---
                                                    Case "IS" : If String.IsNullOrEmpty(NLP.EAN) Then NLP.EAN = LI '--- Dostawca ---
                                                    Case "SN" : NLP.NumerSeryjny = LI
                                                    Case "GN" : NLP.KodPKWiU = LI
                                                    Case "TSP", "HS" : NLP.KodCN = LI
                                                End Select
                                            End If
                                        Next
                                    End If
                                Case "DTM"
                                    Dim Linia As String = l '"DTM+11:20201001:102" "DTM+72:500:205" "DTM+137:201201205827:203"
                                    ' Item dates fill a document date only while it is still
                                    ' unset, so a value from the header always wins over item
                                    ' DTMs.
                                    If cKom.Elementy(0).Opcje.Count >= 3 Then
                                        Dim d As Date = DecodeDate(Linia, True)
                                        Select Case cKom.Elementy(0).Opcje(0)
                                            Case "10", "11", "35"
                                                If DataDostawy < dNowa Then _DataDostawy = d
                                            Case "63"
                                                If DataDostawyOstateczna < dNowa Then _DataDostawyOstateczna = d
                                            Case "64"
                                                If DataDostawyNajwczesniejsza < dNowa Then _DataDostawyNajwczesniejsza = d
                                            Case "95E" : If DataSprzedazy < dNowa Then _DataSprzedazy = d   'Data faktycznej sprzedaży
                                            Case "356" : If DataSprzedazy < dNowa Then _DataSprzedazy = d
                                            Case "171"
                                                Select Case Sekcja
                                                    ' The context comes from item RFF segments below; a
                                                    ' DTM 171 after a reference that was already set, in
                                                    ' context -1, is ignored.
                                                    Case "1", "2" : If DataZKdoFS < dNowa Then _DataZKdoFS = d
                                                    Case "4", "5" : If DataWZdoFS < dNowa Then _DataWZdoFS = d
                                                    Case "6" : If DataZKdoFS < dNowa Then _DataZKdoFS = d
                                                End Select
                                        End Select
                                    End If
                                Case "IMD"
                                    ' The description is in the third element: "IMD+F++:::Part
                                    ' one:Part two" gives Nazwa "Part one Part two", and several
                                    ' IMD segments keep appending to the same name.
                                    If cKom.Elementy.Count > 2 AndAlso cKom.Elementy(2).Opcje.Count > 0 Then
                                        NLP.RodzajTowaru = cKom.Elementy(2).Opcje(0).Trim
                                        If cKom.Elementy(2).Opcje.Count > 3 Then
                                            NLP.Nazwa += If(NLP.Nazwa.Length > 0 AndAlso Not String.IsNullOrEmpty(cKom.Elementy(2).Opcje(3)), " ", "") & cKom.Elementy(2).Opcje(3)
                                            If cKom.Elementy(2).Opcje.Count > 4 Then
                                                NLP.Nazwa += If(NLP.Nazwa.Length > 0, " ", "") & cKom.Elementy(2).Opcje(4)
                                            End If
                                        End If
                                    End If
                                Case "QTY"
                                    If cKom.Elementy.Count > 0 AndAlso cKom.Elementy(0).Opcje.Count > 1 Then
                                        ' For "QTY+47:10.5:PCE" the quantity 10.5 goes to IloscFS
                                        ' and PCE to JMiary; qualifier 21 fills IloscZK instead,
                                        ' and the unit is overwritten by every QTY with a third
                                        ' component.
                                        ZN = cKom.Elementy(0).Opcje(0)
                                        Dim sli As String = cKom.Elementy(0).Opcje(1).Replace(".", ",")
                                        If cKom.Elementy(0).Opcje.Count > 2 Then NLP.JMiary = cKom.Elementy(0).Opcje(2)
                                        Dim dLi As Decimal = -1
                                        If Not Decimal.TryParse(sli, dLi) Then dLi = -1
                                        If StrComp(ZN, "47") = 0 AndAlso dLi >= 0 Then NLP.IloscFS = dLi
                                        If StrComp(ZN, "21") = 0 AndAlso dLi >= 0 Then NLP.IloscZK = dLi
                                    End If
                                Case "MOA"
                                    If cKom.Elementy.Count > 0 AndAlso cKom.Elementy(0).Opcje.Count > 1 Then
                                        ZN = cKom.Elementy(0).Opcje(0)
                                        Dim sli As String = cKom.Elementy(0).Opcje(1).Replace(".", ",")
                                        ' The currency from the first MOA or PRI that names one is
                                        ' kept; later currency codes are ignored.
                                        If cKom.Elementy(0).Opcje.Count > 2 AndAlso Not String.IsNullOrEmpty(cKom.Elementy(0).Opcje(2)) AndAlso String.IsNullOrEmpty(Waluta) Then _Waluta = cKom.Elementy(0).Opcje(2)
                                        Dim dLi As Decimal = -1
                                        If Not Decimal.TryParse(sli, dLi) Then dLi = -1
                                        ' Qualifiers 66 and 203 give the line net value, and 124
                                        ' and 204 its VAT; negative or unparsable amounts leave
                                        ' the previous value.
                                        Select Case ZN.Trim.ToUpper
                                            Case "66", "203"
                                                If dLi >= 0 Then NLP.WartoscNetto = dLi
                                            Case "124"
                                                If dLi >= 0 Then NLP.WartoscVAT = dLi
                                            Case "204"
                                                If dLi >= 0 Then NLP.WartoscVAT = dLi '- Suma stawek nalezności w walucie rozliczeniowej --
                                            Case Else
                                                '--- pomijam obecnie ---
                                        End Select
                                    End If
                                Case "PCD"
                                    If cKom.Elementy.Count > 0 AndAlso cKom.Elementy(0).Opcje.Count > 1 Then
                                        ZN = cKom.Elementy(0).Opcje(0)
                                        Dim sli As String = cKom.Elementy(0).Opcje(1).Replace(".", ",")
                                        Dim dLi As Decimal = 0
                                        ' An unparsable percentage counts as zero, so the discount
                                        ' is then reset to 0.
                                        If Not Decimal.TryParse(sli, dLi) Then dLi = 0
                                        Select Case ZN.Trim.ToUpper
                                            Case "1" 'Rabat
                                                '--- x% ---
                                                NLP.Rabat = dLi
                                            Case "2" 'Dopłata
                                                '--- x% ---
                                                NLP.Rabat = -dLi
                                            Case "3" 'Rabat
                                                '--- Wartość 1 kg brutto Cena jednostkowa w złotówkach -> x zł/kg ---
                                                NLP.Rabat = dLi
                                            Case Else
                                        End Select
                                    End If
                                Case "PRI"
                                    If cKom.Elementy.Count > 0 AndAlso cKom.Elementy(0).Opcje.Count > 1 Then
                                        ZN = cKom.Elementy(0).Opcje(0)
                                        Dim sCe As String = cKom.Elementy(0).Opcje(1).Replace(".", ",")
                                        If cKom.Elementy(0).Opcje.Count > 2 AndAlso Not String.IsNullOrEmpty(cKom.Elementy(0).Opcje(2)) AndAlso String.IsNullOrEmpty(Waluta) Then _Waluta = cKom.Elementy(0).Opcje(2)
                                        Dim dCe As Decimal = -1
                                        If Not Decimal.TryParse(sCe, dCe) Then dCe = -1
                                        ' AAA and DEP give the net unit price, and AAB the price
                                        ' before discount; a negative or unparsable price is
                                        ' ignored.
                                        Select Case ZN.Trim.ToUpper
                                            Case "AAA" , "DEP"
                                                If dCe >= 0 Then NLP.CenaNetto = dCe
                                            Case "AAB"
                                                If dCe >= 0 Then NLP.CenaNettoBezRab = dCe
                                        End Select
                                    End If

                                Case "TAX"
                                    ' Only VAT with duty function 7 is read, for example
                                    ' "TAX+7+VAT+++:::23+S". The rate is the fourth component of
                                    ' the fifth element and the category the sixth element.
                                    If cKom.Elementy.Count > 4 AndAlso cKom.Elementy(0).Opcje.Count > 0 AndAlso cKom.Elementy(1).Opcje.Count > 0 AndAlso
                                    StrComp(cKom.Elementy(1).Opcje(0).Trim.ToUpper, "VAT") = 0 AndAlso StrComp(cKom.Elementy(0).Opcje(0), "7") = 0 Then '7 - Kod VAT
                                        Dim TS As String = ""
                                        Dim dS As Decimal = -999
                                        If cKom.Elementy.Count > 5 AndAlso cKom.Elementy(5).Opcje.Count > 0 Then TS = cKom.Elementy(5).Opcje(0)
                                        If cKom.Elementy(4).Opcje.Count > 3 Then '7 - kod kategori 7154-02
                                            Dim sli As String = cKom.Elementy(4).Opcje(3).Replace(".", ",")
                                            If Not Decimal.TryParse(sli, dS) Then dS = -1
                                        End If
                                        ' A parsable rate without a category is treated as
                                        ' category S.
                                        If dS >= 0 AndAlso String.IsNullOrEmpty(TS) Then TS = "S"
                                        Select Case TS
                                            Case "S"
                                                ' Convert.ToInt32 rounds the decimal rate to the
                                                ' nearest integer, so "23" gives 23; a rate with too
                                                ' few components leaves -999 even for category S.
                                                NLP.StawkaVAT = Convert.ToInt32(dS)
                                            Case "AE"
                                                NLP.StawkaVAT = -5 '- "oo" -
                                            Case "E"
                                                NLP.StawkaVAT = -1 '- 0% -
                                            Case Else 'Wszeole co nie są definiowane jako "Standardowa stawka" to "Zw"
                                        End Select
                                    End If
                                Case "NAD"
                                    ' Only a delivery-party NAD is read here, and only while the
                                    ' delivery slot holds Nothing; the returned context then
                                    ' applies to item references.
                                    If cKom.Elementy.Count > 0 AndAlso cKom.Elementy(0).Opcje.Count > 1 AndAlso StrComp(cKom.Elementy(0).Opcje(0), "DP") = 0 Then
                                        If KhDostawaDP Is Nothing Then
                                            Sekcja = WczytajFirme(cKom)
                                        End If
                                    End If
                                Case "RFF" '--- 763 - Oznaczenie popżednich dokumentów ---
                                    If cKom.Elementy(0).Opcje.Count > 1 Then
                                        Dim idRef As String = cKom.Elementy(0).Opcje(1)
                                        TY = cKom.Elementy(0).Opcje(0).Trim.ToUpper
                                        Select Case TY
                                            ' Item references keep the first value seen: ON, ABO,
                                            ' VN and DQ fill their field only when empty, while
                                            ' AAK overwrites like in the header.
                                            Case "ON", "ABO"
                                                If String.IsNullOrEmpty(_NumerDokZKdoFSBuyer) Then
                                                    _NumerDokZKdoFSBuyer = idRef
                                                    Sekcja = 1 '--- 1 oznacza wstawienie tego numeru w przypadku kolejnego numeru pozycji ---
                                                Else
                                                    Sekcja = -1
                                                End If
                                            Case "VN"
                                                If String.IsNullOrEmpty(_NumerDokZKdoFSSeller) Then
                                                    _NumerDokZKdoFSSeller = idRef
                                                    Sekcja = 2 '--- 2 oznacza wstawienie tego numeru w przypadku kolejnego numeru pozycji ---
                                                Else
                                                    Sekcja = -1
                                                End If
                                            Case "DQ"
                                                If String.IsNullOrEmpty(NumerDokWZdoFS) Then
                                                    _NumerDokWZdoFS = idRef
                                                    Sekcja = 4
                                                Else
                                                    Sekcja = -1
                                                End If
                                            Case "AAK"
                                                Sekcja = 5
                                                _NumerDokWZdoFS = idRef
                                            Case Else
                                                Sekcja = -1
                                        End Select
                                    End If
                                Case "FTX"
                                    If cKom.Elementy.Count > 3 AndAlso cKom.Elementy(0).Opcje.Count > 0 AndAlso cKom.Elementy(3).Opcje.Count > 0 Then
                                        Dim CF As String = cKom.Elementy(0).Opcje(0).Trim.ToUpper
                                        Dim KL As String = ""
                                        For Each s As String In cKom.Elementy(3).Opcje
                                            KL += If(KL.Length > 0 AndAlso Not String.IsNullOrEmpty(s), " ", "") & s
                                        Next
                                        Dim PL As String
                                        If cKom.Elementy.Count > 4 AndAlso cKom.Elementy(4).Opcje.Count > 0 Then
                                            PL = cKom.Elementy(4).Opcje(0).Trim.ToUpper
                                        Else
                                            PL = ""
                                        End If
                                        Select Case CF
                                            Case "AAI" '-- Informacja ogólna --
                                            Case "PMT", "PMD" 'Payment information
                                                If StrComp(PL, "PL") = 0 AndAlso StrComp(KL.Trim.ToUpper, "MECHANIZM PODZIELONEJ PŁATNOŚCI") = 0 Then
                                                    _MPP = True
                                                End If
                                                ' Item PMT and PMD text goes to the line's
                                                ' OpisPozycji, while the MPP and reverse-charge
                                                ' flags apply to the whole document.
                                                NLP.OpisPozycji += If(NLP.OpisPozycji.Length > 0 AndAlso Not String.IsNullOrEmpty(KL.Trim), " ", "") & KL.Trim
                                            Case "ADU", "AAB", "PUR", "ZZZ"
                                                '--- pomijamy obecnie te wartości ---
                                            Case "REG" 'Reason for unit price change
                                                If StrComp(PL, "PL") = 0 AndAlso StrComp(KL.Trim.ToUpper, "ODWROTNE OBCIĄŻENIE") = 0 Then
                                                    _OdwrotneObciazenie = True
                                                End If
                                            Case Else
                                        End Select
                                    End If
                                Case Else
                            End Select
                        End If
                    End If
                Next

                ' The last line has no following LIN to add it, so it is added here.
                If NLP IsNot Nothing Then
                    DokPoz.Add(NLP)
                    _LiczbaPozycjiDokumetnu += 1
                End If
            End If
            Return Odp
        End Function

        ''' <summary>
        ''' Reads the summary from UNS to the end into document totals and tax groups. MOA segments
        ''' before the first TAX set the document totals, and each TAX then starts a group that
        ''' later MOA segments fill. For example "MOA+77:123", "TAX+7+VAT+++:::23+S", "MOA+125:100"
        ''' and "MOA+124:23" give a total of 123 and one 23% group with net 100 and VAT 23.
        ''' </summary>
        Private Function WczytajPodsumowanie() As Boolean
            Dim Odp As Boolean = True
            Dim l As String
            Dim el() As String
            Dim cKom As cKomunikat
            Dim NTAX As cTAXDok = Nothing

            ' The range runs to the end of the list, so CNT and UNT are included but match no
            ' case.
            If lnDokKontrolKoncowa >= 0 AndAlso DokEdiFact.Count > lnDokKontrolKoncowa Then
                Dim ty As String
                For i As Integer = lnDokKontrolKoncowa To DokEdiFact.Count - 1
                    l = DokEdiFact(i)
                    el = l.Split("+")
                    If el.Length > 0 Then
                        cKom = WczytajKomunikat(l, el(0))
                        If cKom.Poprawny AndAlso cKom.Elementy.Count > 0 Then
                            Select Case el(0)
                                Case "TAX"
                                    ' A TAX segment always opens a new group, even when it is not
                                    ' a VAT code-7 entry; such a group keeps StawkaVAT -999 and an
                                    ' empty symbol.
                                    If NTAX IsNot Nothing Then DokTAX.Add(NTAX)
                                    NTAX = New cTAXDok
                                    If cKom.Elementy.Count > 4 AndAlso cKom.Elementy(0).Opcje.Count > 0 AndAlso cKom.Elementy(1).Opcje.Count > 0 AndAlso
                                        StrComp(cKom.Elementy(1).Opcje(0).Trim.ToUpper, "VAT") = 0 AndAlso StrComp(cKom.Elementy(0).Opcje(0), "7") = 0 Then
                                        '------ Funkcja kodu --> Prawadopodobnie 7-29- ----
                                        Dim TS As String = ""
                                        Dim dS As Decimal = -999
                                        If cKom.Elementy.Count > 5 AndAlso cKom.Elementy(5).Opcje.Count > 0 Then TS = cKom.Elementy(5).Opcje(0)
                                        '------ 7154-02 - Qualifier for Duty/Tax/Fee Rate ----
                                        '--- Sembol stawki wg. opłat/podatku=VAT; zawiera: 7154-02-8=0-00+VAT ---
                                        If cKom.Elementy(4).Opcje.Count > 3 Then
                                            Dim sli As String = cKom.Elementy(4).Opcje(3).Replace(".", ",")
                                            If Not Decimal.TryParse(sli, dS) Then dS = -1
                                        End If
                                        If dS >= 0 AndAlso String.IsNullOrEmpty(TS) Then TS = "S"
                                        '------ Standardowy znacznik 5153-02 -----
                                        '--- żródło informacji="oznaczenie" ---
                                        Select Case TS
                                            Case "S"
                                                NTAX.StawkaVAT = dS
                                                ' The symbol keeps the raw rate text as written in
                                                ' the segment, before the dot is replaced, so "8.00"
                                                ' stays "8.00" while StawkaVAT holds 8.
                                                NTAX.SymbolVAT = If(cKom.Elementy(4).Opcje.Count > 3, cKom.Elementy(4).Opcje(3), dS.ToString)
                                            Case "AE"
                                                NTAX.StawkaVAT = -5   '- "oo" -
                                                NTAX.SymbolVAT = "oo"
                                            Case "E"
                                                NTAX.StawkaVAT = -1   '- 0% -
                                                NTAX.SymbolVAT = "zw"
                                            Case Else     'Wszeole co nie są definiowane jako "Standardowa stawka" to "Zw"
                                        End Select
                                    End If
                                Case "MOA"
                                    If cKom.Elementy.Count > 0 AndAlso cKom.Elementy(0).Opcje.Count > 1 Then
                                        ty = cKom.Elementy(0).Opcje(0)
                                        Dim sli As String = cKom.Elementy(0).Opcje(1).Replace(".", ",")
                                        If cKom.Elementy(0).Opcje.Count > 2 AndAlso Not String.IsNullOrEmpty(cKom.Elementy(0).Opcje(2)) AndAlso String.IsNullOrEmpty(Waluta) Then _Waluta = cKom.Elementy(0).Opcje(2)
                                        Dim dLi As Decimal = -1
                                        If Not Decimal.TryParse(sli, dLi) Then dLi = -1
                                        Select Case ty.Trim.ToUpper
                                            ' Qualifiers 77, 128 and 289 give the gross or payable
                                            ' amount, 79 and 125 the net amount, and 124 the VAT;
                                            ' negative or unparsable amounts are ignored.
                                            Case "77", "128", "289"
                                                ' Before any TAX, the amount sets the document
                                                ' total; after one, it goes to the most recent tax
                                                ' group, so document totals must precede the first
                                                ' TAX.
                                                If NTAX Is Nothing Then
                                                    If dLi >= 0 Then _WartoscDokDoZaplaty = dLi
                                                Else
                                                    If dLi >= 0 Then NTAX.WartoscBrutto = dLi
                                                End If
                                            Case "79", "125"
                                                If NTAX Is Nothing Then
                                                    If dLi >= 0 Then _WartoscDokNetto = dLi
                                                Else
                                                    If dLi >= 0 Then NTAX.WartoscNetto = dLi
                                                End If
                                            Case "124"
                                                If NTAX Is Nothing Then
                                                    If dLi >= 0 Then _WartoscDokVAT = dLi
                                                Else
                                                    If dLi >= 0 Then NTAX.WartoscVAT = dLi
                                                End If
                                            Case Else
                                                '--- pomijam obecnie ---
                                        End Select
                                    End If
                                Case Else
                            End Select
                        End If
                    End If
                Next

                ' The last group has no following TAX to add it, so it is added here.
                If NTAX IsNot Nothing Then DokTAX.Add(NTAX)
            End If
            Return Odp
        End Function

    End Class

End Class
