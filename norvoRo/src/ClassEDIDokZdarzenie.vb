' Asks the user, after a document is saved, whether to send it to EDI, and starts the send if they
' agree. Inicjuj must run first to store the document and the application. PoZapisieObiektu then
' checks the document type, the contractor and a contractor feature id read from a configuration
' table, and fills the four document fields. ZwolnijZasoby later reads those fields, shows a
' Yes/No box and passes a command string to ProceduryWspolne.StartEDI. The fields are the only
' state shared between the two handlers, and every other event handler just returns OK.
Option Explicit On
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports InsERT

''' <summary>
''' With no class interface generated, COM callers reach this object only through the three
''' interfaces it implements.
''' </summary>
<ClassInterface(ClassInterfaceType.None)>
Public Class ClassEDIDokZdarzenie
    Implements KomponentInfo
    Implements Zdarzenia
    Implements ObiektZdarzenia

    ''' <summary>
    ''' Set by Inicjuj and read by PoZapisieObiektu for type, id, contractor and number.
    ''' </summary>
    Private oDok As SuDokument      'referencja do  dokumentu
    ''' <summary>
    ''' Supplies the ADO.NET connection used by every query and is passed on to StartEDI.
    ''' </summary>
    Private oNav As Navireo   'referencja do otwartego programu Navireo

    ''' <summary>
    ''' A value of -1 means nothing to send, because ZwolnijZasoby acts only when this is above
    ''' zero.
    ''' </summary>
    Private DokId As Integer = -1
    ''' <summary>
    ''' Holds only 2 or 6, since the type filter in PoZapisieObiektu sets it only for those types,
    ''' and picks the command switch in ZwolnijZasoby.
    ''' </summary>
    Private DokTyp As Integer = -1
    Private DokNrPelny As String = ""
    ''' <summary>
    ''' The 1900 default falls below the 2000 threshold used in both handlers, so it means no
    ''' earlier send was found.
    ''' </summary>
    Private DtWyslanyEdi As Date = New Date(1900, 1, 1)

    Public ReadOnly Property Licencja() As InsERT.Licencja Implements InsERT.KomponentInfo.Licencja
        Get
            ' Each read returns a new Licencja with default contents.
            Dim Lic As New InsERT.Licencja
            Licencja = Lic
        End Get
    End Property

    Public ReadOnly Property Nazwa() As String Implements InsERT.KomponentInfo.Nazwa
        Get
            Return "Wysyłka dokumentu FS/KFS do EDI (automatycznie po zapisie)"
        End Get
    End Property

    Public ReadOnly Property Obiekt() As InsERT.NavireoObiektEnum Implements InsERT.KomponentInfo.Obiekt
        Get
            Return InsERT.NavireoObiektEnum.gtaNavireoObiektSuDokument
        End Get
    End Property

    Public ReadOnly Property Opis() As String Implements InsERT.KomponentInfo.Opis
        Get
            Return "Rozszerzenie automatycznie wysyła do EDI FS/KFS po zapisie dokumentów, dla kontrahentów z odpowiednią cechą"
        End Get
    End Property

    Public ReadOnly Property ProducentAdres() As String Implements InsERT.KomponentInfo.ProducentAdres
        Get
            Return "ul. Przykładowa 1, Miasto"
        End Get
    End Property

    Public ReadOnly Property ProducentEmail() As String Implements InsERT.KomponentInfo.ProducentEmail
        Get
            Return "biuro@producent.example"
        End Get
    End Property

    Public ReadOnly Property ProducentFaks() As String Implements InsERT.KomponentInfo.ProducentFaks
        Get
            Return "brak"
        End Get
    End Property

    Public ReadOnly Property ProducentNazwa() As String Implements InsERT.KomponentInfo.ProducentNazwa
        Get
            Return "Przykładowy Producent"
        End Get
    End Property

    Public ReadOnly Property ProducentTelefon1() As String Implements InsERT.KomponentInfo.ProducentTelefon1
        Get
            Return "12-000-00-00"
        End Get
    End Property

    Public ReadOnly Property ProducentTelefon2() As String Implements InsERT.KomponentInfo.ProducentTelefon2
        Get
            Return "600-00-00-00"
        End Get
    End Property

    Public ReadOnly Property ProducentWWW() As String Implements InsERT.KomponentInfo.ProducentWWW
        Get
            Return "www.producent.example"
        End Get
    End Property

    Public ReadOnly Property Wersja() As String Implements InsERT.KomponentInfo.Wersja
        Get
            Return "1.0"
        End Get
    End Property

    Function Inicjuj(ByVal pVal As Object) As LicencjaStatusEnum Implements Zdarzenia.Inicjuj
        ' DirectCast throws if the host passes anything other than a SuDokument; the application
        ' object is reached through the document.
        Me.oDok = DirectCast(pVal, SuDokument)
        oNav = DirectCast(Me.oDok.Aplikacja, Navireo)
        ' Licence status is always reported OK, without any check.
        Inicjuj = InsERT.LicencjaStatusEnum.gtaLicencjaStatusOK
    End Function

    Function Operacje() As Object Implements Zdarzenia.Operacje
        ' Returns the instance itself, so the host calls the handlers on this same object.
        Operacje = Me
    End Function

    Function PoKliknieciuPrzycisku(ByVal eTyp As TypPrzyciskuEnum) As StatusZdarzeniaEnum Implements ObiektZdarzenia.PoKliknieciuPrzycisku
        PoKliknieciuPrzycisku = StatusZdarzeniaEnum.gtaStatusZdarzeniaOK
    End Function

    Function PoUkryciuInterfejsu() As StatusZdarzeniaEnum Implements ObiektZdarzenia.PoUkryciuInterfejsu
        PoUkryciuInterfejsu = StatusZdarzeniaEnum.gtaStatusZdarzeniaOK
    End Function

    Function PoUsunieciuObiektu() As StatusZdarzeniaEnum Implements ObiektZdarzenia.PoUsunieciuObiektu
        PoUsunieciuObiektu = StatusZdarzeniaEnum.gtaStatusZdarzeniaOK
    End Function

    Function PoWczytaniuObiektu() As StatusZdarzeniaEnum Implements ObiektZdarzenia.PoWczytaniuObiektu
        PoWczytaniuObiektu = StatusZdarzeniaEnum.gtaStatusZdarzeniaOK
    End Function

    Function PoWycofaniuTransakcjiUsuniecia() As StatusZdarzeniaEnum Implements ObiektZdarzenia.PoWycofaniuTransakcjiUsuniecia
        PoWycofaniuTransakcjiUsuniecia = StatusZdarzeniaEnum.gtaStatusZdarzeniaOK
    End Function

    Function PoWycofaniuTransakcjiZapisu() As StatusZdarzeniaEnum Implements ObiektZdarzenia.PoWycofaniuTransakcjiZapisu
        PoWycofaniuTransakcjiZapisu = StatusZdarzeniaEnum.gtaStatusZdarzeniaOK
    End Function

    Function PoWykonaniuTransakcjiUsuniecia() As StatusZdarzeniaEnum Implements ObiektZdarzenia.PoWykonaniuTransakcjiUsuniecia
        PoWykonaniuTransakcjiUsuniecia = StatusZdarzeniaEnum.gtaStatusZdarzeniaOK
    End Function

    Function PoWykonaniuTransakcjiZapisu() As StatusZdarzeniaEnum Implements ObiektZdarzenia.PoWykonaniuTransakcjiZapisu
        PoWykonaniuTransakcjiZapisu = StatusZdarzeniaEnum.gtaStatusZdarzeniaOK
    End Function

    Function PoZainicjowaniuObiektu() As StatusZdarzeniaEnum Implements ObiektZdarzenia.PoZainicjowaniuObiektu
        PoZainicjowaniuObiektu = StatusZdarzeniaEnum.gtaStatusZdarzeniaOK
    End Function

    Function PoZaladowaniuInterfejsu() As StatusZdarzeniaEnum Implements ObiektZdarzenia.PoZaladowaniuInterfejsu
        PoZaladowaniuInterfejsu = StatusZdarzeniaEnum.gtaStatusZdarzeniaOK
    End Function

    Function PoZamknieciuInterfejsu() As StatusZdarzeniaEnum Implements ObiektZdarzenia.PoZamknieciuInterfejsu
        PoZamknieciuInterfejsu = StatusZdarzeniaEnum.gtaStatusZdarzeniaOK
    End Function

    ''' <summary>
    ''' Only gathers data; the user is asked later in ZwolnijZasoby. DokId, DokTyp and DokNrPelny
    ''' are set only when all of these hold: the type/subtype pair passes the filter, the document
    ''' and contractor ids are positive, exactly one positive feature id is configured, and the
    ''' contractor has that feature. The save is reported OK whatever happens here.
    ''' </summary>
    Function PoZapisieObiektu() As StatusZdarzeniaEnum Implements ObiektZdarzenia.PoZapisieObiektu
        Dim DA As New System.Data.DataTable
        Try
            'tylko fs->fs + nfs->nfs
            If (oDok.Typ = 2 AndAlso (oDok.Podtyp = 0 OrElse oDok.Podtyp = 1 OrElse oDok.Podtyp = 2)) OrElse (oDok.Typ = 6 AndAlso (oDok.Podtyp = 0 OrElse oDok.Podtyp = 1)) Then
                ' Each id is tested for DBNull, for Nothing and for being above zero; AndAlso
                ' stops at the first failure, so the comparison never runs on a null.
                If Not (IsDBNull(oDok.Identyfikator)) AndAlso (oDok.Identyfikator IsNot Nothing) AndAlso (oDok.Identyfikator > 0) AndAlso Not (IsDBNull(oDok.KontrahentId)) AndAlso (oDok.KontrahentId IsNot Nothing) AndAlso (oDok.KontrahentId > 0) Then
                    'jest kontrahent
                    Dim idkh As Integer = oDok.KontrahentId

                    ' The same DataTable DA is reused for all three queries, and each result is
                    ' read from DA.Rows only after sql_Select returns True.
                    If ProceduryWspolne.sql_Select(oNav.Baza.PolaczenieAdoNet4_0(), True, DA, "SELECT konf_int2 FROM dbo.ralsaza_konfiguracja WHERE konf_prgId=4 AND konf_KonfId=3", Nothing, Nothing, 1500, Nothing) Then
                        ' Zero rows or several rows in the configuration query both skip the send,
                        ' as does a null or non-positive id.
                        If (DA.Rows.Count = 1) AndAlso Not (IsDBNull(DA.Rows(0)("konf_int2"))) AndAlso (DA.Rows(0)("konf_int2") > 0) Then
                            'mamy identyfikator cechy z konfiguracji
                            If ProceduryWspolne.sql_Select(oNav.Baza.PolaczenieAdoNet4_0(), True, DA, "SELECT ck_IdKhnt FROM dbo.kh_CechaKh WHERE ck_IdCecha=" & DA.Rows(0)("konf_int2").ToString & " AND ck_IdKhnt=" & idkh.ToString, Nothing, Nothing, 1500, Nothing) Then
                                ' The feature id in the query string above was read from DA before
                                ' that call refilled it. Any returned row now means the contractor
                                ' carries the feature.
                                If DA.Rows.Count > 0 Then
                                    'kontrahent ma ta cechę
                                    DokId = oDok.Identyfikator
                                    DokTyp = oDok.Typ
                                    ' A null number becomes an empty string, and ZwolnijZasoby
                                    ' then shows nothing.
                                    DokNrPelny = CStr(If(IsDBNull(oDok.NumerPelny) OrElse oDok.NumerPelny Is Nothing, "", oDok.NumerPelny))
                                    'sprawdzenie czy już nie dodawano
                                    If ProceduryWspolne.sql_Select(oNav.Baza.PolaczenieAdoNet4_0(), True, DA, "SELECT TOP 1 glg_DateTime FROM dbo.ralsaza_LogEcodZKFS WHERE glg_PrgId=4 AND glg_Rodzaj IN (102,106) AND glg_Status=0 AND glg_DokId=" & DokId.ToString & " ORDER BY glg_DateTime DESC", Nothing, Nothing, 1500, Nothing) Then
                                        ' Only the newest matching log row counts, and only when
                                        ' its date is after 2000-01-01; otherwise DtWyslanyEdi
                                        ' keeps the 1900 default.
                                        If (DA.Rows.Count > 0) AndAlso Not (IsDBNull(DA.Rows(0)("glg_DateTime"))) AndAlso (DA.Rows(0)("glg_DateTime") > New Date(2000, 1, 1)) Then
                                            'był już dodany
                                            DtWyslanyEdi = DA.Rows(0)("glg_DateTime")
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Else
                ' Types outside the filter reset DokId, so an earlier eligible save on this
                ' instance cannot trigger a prompt.
                DokId = -1
            End If
        Catch ex As Exception
            ' Any failure in the casts or queries clears DokId, so no prompt follows, and the save
            ' still returns OK.
            DokId = -1
        End Try

        PoZapisieObiektu = StatusZdarzeniaEnum.gtaStatusZdarzeniaOK
    End Function

    Function PrzedOtwarciemInterfejsu() As StatusZdarzeniaEnum Implements ObiektZdarzenia.PrzedOtwarciemInterfejsu
        PrzedOtwarciemInterfejsu = StatusZdarzeniaEnum.gtaStatusZdarzeniaOK
    End Function

    Function PrzedOtwarciemTransakcjiUsuniecia() As StatusZdarzeniaEnum Implements ObiektZdarzenia.PrzedOtwarciemTransakcjiUsuniecia
        PrzedOtwarciemTransakcjiUsuniecia = StatusZdarzeniaEnum.gtaStatusZdarzeniaOK
    End Function

    Function PrzedOtwarciemTransakcjiZapisu() As StatusZdarzeniaEnum Implements ObiektZdarzenia.PrzedOtwarciemTransakcjiZapisu
        PrzedOtwarciemTransakcjiZapisu = StatusZdarzeniaEnum.gtaStatusZdarzeniaOK
    End Function

    Function PrzedWczytaniemObiektu(ByVal vId As Object) As StatusZdarzeniaEnum Implements ObiektZdarzenia.PrzedWczytaniemObiektu
        PrzedWczytaniemObiektu = StatusZdarzeniaEnum.gtaStatusZdarzeniaOK
    End Function

    Function PrzedWydrukowaniemObiektu() As StatusZdarzeniaEnum Implements ObiektZdarzenia.PrzedWydrukowaniemObiektu
        PrzedWydrukowaniemObiektu = StatusZdarzeniaEnum.gtaStatusZdarzeniaOK
    End Function

    Sub ZwolnijZasoby() Implements Zdarzenia.ZwolnijZasoby
        ' Both conditions must hold: a positive id, which only PoZapisieObiektu sets, and a
        ' non-empty full number.
        If DokId > 0 AndAlso Not (String.IsNullOrEmpty(DokNrPelny)) Then
            'jesli jest co wysłać
            Dim MesTxt As String = "<c>Czy wysłać dokument: " & DokNrPelny & " do EDI ?"
            ' With DtWyslanyEdi = 2024-03-05, for example, the warning appends "2024-03-05"; the
            ' 1900 default adds no warning.
            If DtWyslanyEdi > New Date(2000, 1, 1) Then
                MesTxt = MesTxt & "<cr><cr><b>UWAGA !!!<cr>Dokument był już wysłany do EDI w dniu: " & DtWyslanyEdi.ToString("yyyy-MM-dd") & "</b>"
            End If
            ' The default button is Button1, which is Yes, so pressing Enter starts the send.
            Dim r As DialogResult = JR.Utils.GUI.Forms.FlexibleMessageBox.Show(MesTxt, "Wysyłka do EDI", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)

            If r = DialogResult.Yes Then
                'start EDI
                Dim Mand As String
                ' DokTyp is always 2 or 6 here, so one case always assigns Mand.
                Select Case DokTyp
                    Case 2
                        Mand = "/NFS"
                    Case 6
                        Mand = "/NKS"
                End Select

                ' For example, DokTyp 2 and DokId 1234 give "/NFS TzNV1234:", and DokTyp 6 with
                ' the same id gives "/NKS TzNV1234:".
                Mand = Mand & " TzNV" & DokId.ToString & ":"

                ' Runs only after the user answers Yes; a No answer leaves the fields set but
                ' sends nothing.
                ProceduryWspolne.StartEDI(oNav, Mand)
            End If
        End If
    End Sub

    Function NaTylkoDoOdczytu(ByVal bVal As Boolean) As StatusZdarzeniaEnum Implements ObiektZdarzenia.NaTylkoDoOdczytu
        NaTylkoDoOdczytu = StatusZdarzeniaEnum.gtaStatusZdarzeniaOK
    End Function

    Function PrzedWyswietleniemOknaWydruku() As StatusZdarzeniaEnum Implements ObiektZdarzenia.PrzedWyswietleniemOknaWydruku
        PrzedWyswietleniemOknaWydruku = StatusZdarzeniaEnum.gtaStatusZdarzeniaOK
    End Function

    Function PoPokazaniuInterfejsu() As StatusZdarzeniaEnum Implements ObiektZdarzenia.PoPokazaniuInterfejsu
        PoPokazaniuInterfejsu = StatusZdarzeniaEnum.gtaStatusZdarzeniaOK
    End Function
End Class
