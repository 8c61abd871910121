' Stands in for the ERP's API (namespace InsERT): the interfaces a plug-in component implements
' for the ERP host (KomponentInfo: what it is and where it attaches; Zdarzenia: start, its
' operations, release; ObiektZdarzenia: the events of an ERP object such as a document being
' saved), their enums, and _GTA, the base interface of the ERP's COM objects that the program's
' own InsERT/_Obiekt.vb builds on.
Namespace InsERT

    Public Interface _GTA
    End Interface

    Public Enum LicencjaStatusEnum
        gtaLicencjaStatusOK
    End Enum

    Public Enum StatusZdarzeniaEnum
        gtaStatusZdarzeniaOK
    End Enum

    ''' <summary>Where a component attaches: a kind of ERP object or a module window.</summary>
    Public Enum NavireoObiektEnum
        gtaNavireoObiektSuDokument
        gtaNavireoModulZamowieniaOdKlientow
        gtaNavireoModulFakturySprzedazy
        gtaNavireoModulKorektySprzedazy
        gtaNavireoModulWydaniaMagazynowe
        gtaNavireoModulZamowieniaDoDostawcow
        gtaNavireoModulFakturyZakupu
        gtaNavireoModulKorektyZakupu
    End Enum

    ''' <summary>The button the user pressed in an object's window (no caller tells them apart).</summary>
    Public Enum TypPrzyciskuEnum
        gtaTypPrzyciskuNieznany
    End Enum

    Public Interface KomponentInfo
        ReadOnly Property Nazwa As String
        ReadOnly Property Opis As String
        ReadOnly Property Wersja As String
        ReadOnly Property Licencja As Licencja
        ReadOnly Property ProducentNazwa As String
        ReadOnly Property ProducentAdres As String
        ReadOnly Property ProducentTelefon1 As String
        ReadOnly Property ProducentTelefon2 As String
        ReadOnly Property ProducentFaks As String
        ReadOnly Property ProducentEmail As String
        ReadOnly Property ProducentWWW As String
        ReadOnly Property Obiekt As NavireoObiektEnum
    End Interface

    Public Interface Zdarzenia
        ''' <summary>pVal: the Modul (module components) or the SuDokument (document components).</summary>
        Function Inicjuj(ByVal pVal As Object) As LicencjaStatusEnum
        ''' <summary>The object whose methods the host offers as the component's operations.</summary>
        Function Operacje() As Object
        Sub ZwolnijZasoby()
    End Interface

    Public Interface ObiektZdarzenia
        Function PoKliknieciuPrzycisku(ByVal eTyp As TypPrzyciskuEnum) As StatusZdarzeniaEnum
        Function PoUkryciuInterfejsu() As StatusZdarzeniaEnum
        Function PoUsunieciuObiektu() As StatusZdarzeniaEnum
        Function PoWczytaniuObiektu() As StatusZdarzeniaEnum
        Function PoWycofaniuTransakcjiUsuniecia() As StatusZdarzeniaEnum
        Function PoWycofaniuTransakcjiZapisu() As StatusZdarzeniaEnum
        Function PoWykonaniuTransakcjiUsuniecia() As StatusZdarzeniaEnum
        Function PoWykonaniuTransakcjiZapisu() As StatusZdarzeniaEnum
        Function PoZainicjowaniuObiektu() As StatusZdarzeniaEnum
        Function PoZaladowaniuInterfejsu() As StatusZdarzeniaEnum
        Function PoZamknieciuInterfejsu() As StatusZdarzeniaEnum
        Function PoZapisieObiektu() As StatusZdarzeniaEnum
        Function PrzedOtwarciemInterfejsu() As StatusZdarzeniaEnum
        Function PrzedOtwarciemTransakcjiUsuniecia() As StatusZdarzeniaEnum
        Function PrzedOtwarciemTransakcjiZapisu() As StatusZdarzeniaEnum
        Function PrzedWczytaniemObiektu(ByVal vId As Object) As StatusZdarzeniaEnum
        Function PrzedWydrukowaniemObiektu() As StatusZdarzeniaEnum
        Function NaTylkoDoOdczytu(ByVal bVal As Boolean) As StatusZdarzeniaEnum
        Function PrzedWyswietleniemOknaWydruku() As StatusZdarzeniaEnum
        Function PoPokazaniuInterfejsu() As StatusZdarzeniaEnum
    End Interface

End Namespace
