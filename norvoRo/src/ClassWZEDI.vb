Imports System.Runtime.InteropServices
''' <summary>
''' COM-exposed add-in with one operation. It passes the same code 5 as the advice method of
''' ClassFSEDI, so both build an /NAW argument from the selected rows.
''' </summary>
<ClassInterface(ClassInterfaceType.None)> _
Public Class ClassWZEDI : Implements IWysylkaEDIAwizo, InsERT.KomponentInfo, InsERT.Zdarzenia
    ''' <summary>
    ''' Filled by Inicjuj. WyslijDoEdi needs it to enumerate the selected rows and read their dok_id
    ''' values.
    ''' </summary>
    Private oModul As InsERT.Modul
    Private oNav As InsERT.Navireo

    ''' <summary>
    ''' Builds the /NAW switch plus the selected document ids, each followed by a colon. Nothing
    ''' starts when no rows are selected.
    ''' </summary>
    Public Sub Wyslij_Awizo_Wysylki_do_EDI() Implements IWysylkaEDIAwizo.Wyslij_Awizo_Wysylki_do_EDI
        ProceduryWspolne.WyslijDoEdi(oModul, oNav, 5)
    End Sub
    Public ReadOnly Property Nazwa() As String Implements InsERT.KomponentInfo.Nazwa
        Get
            Return "Wysyłka WZ do EDI (Awizo wysyłki)"
        End Get
    End Property
    Public ReadOnly Property Opis() As String Implements InsERT.KomponentInfo.Opis
        Get
            Return "Wysyłka dokumentow WZ do EDI (Awizo wysyłki)"
        End Get
    End Property
    Public ReadOnly Property Wersja() As String Implements InsERT.KomponentInfo.Wersja
        Get
            Return "1.0"
        End Get
    End Property
    Public ReadOnly Property Licencja() As InsERT.Licencja Implements InsERT.KomponentInfo.Licencja
        Get
            Return New InsERT.Licencja With {.TekstLicencji = ""}
        End Get
    End Property

    Public ReadOnly Property ProducentNazwa As String Implements InsERT.KomponentInfo.ProducentNazwa
        Get
            Return "Example Soft Jan Kowalski"
        End Get
    End Property

    Public ReadOnly Property ProducentAdres As String Implements InsERT.KomponentInfo.ProducentAdres
        Get
            Return "Miasto, ul. Przykładowa 1"
        End Get
    End Property

    Public ReadOnly Property ProducentTelefon1 As String Implements InsERT.KomponentInfo.ProducentTelefon1
        Get
            Return "00-000-00-00"
        End Get
    End Property

    Public ReadOnly Property ProducentTelefon2 As String Implements InsERT.KomponentInfo.ProducentTelefon2
        Get
            Return "000000000"
        End Get
    End Property

    Public ReadOnly Property ProducentFaks As String Implements InsERT.KomponentInfo.ProducentFaks
        Get
            Return "brak"
        End Get
    End Property

    Public ReadOnly Property ProducentEmail As String Implements InsERT.KomponentInfo.ProducentEmail
        Get
            Return "biuro@example-soft.example"
        End Get
    End Property

    Public ReadOnly Property ProducentWWW As String Implements InsERT.KomponentInfo.ProducentWWW
        Get
            Return "www.example-soft.example"
        End Get
    End Property

    ''' <summary>
    ''' Must run before the send method. It assigns the incoming object to an InsERT.Modul field,
    ''' reads Aplikacja from it, and returns the OK licence status unconditionally.
    ''' </summary>
    Public Function Inicjuj(pVal As Object) As InsERT.LicencjaStatusEnum Implements InsERT.Zdarzenia.Inicjuj
        oModul = pVal
        oNav = oModul.Aplikacja
        Return InsERT.LicencjaStatusEnum.gtaLicencjaStatusOK
    End Function

    ''' <summary>
    ''' Hands the host this instance, so the operation sees the stored oModul and oNav.
    ''' </summary>
    Public Function Operacje() As Object Implements InsERT.Zdarzenia.Operacje
        Operacje = Me
    End Function

    ''' <summary>
    ''' Left empty; neither field is cleared.
    ''' </summary>
    Public Sub ZwolnijZasoby() Implements InsERT.Zdarzenia.ZwolnijZasoby

    End Sub

    ''' <summary>
    ''' Ties the component to the host module identified by this enum member.
    ''' </summary>
    Public ReadOnly Property Obiekt As InsERT.NavireoObiektEnum Implements InsERT.KomponentInfo.Obiekt
        Get
            Obiekt = InsERT.NavireoObiektEnum.gtaNavireoModulWydaniaMagazynowe
        End Get
    End Property
End Class
