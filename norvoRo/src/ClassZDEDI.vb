' Adds a button to the module named by gtaNavireoModulZamowieniaDoDostawcow that runs the shared
' EDI routine with code 6. The host calls Inicjuj first, which stores the module and the
' application reached through it. Wyslij_Dokument_do_EDI passes both with the code to
' ProceduryWspolne.WyslijDoEdi. The remaining members only describe the component, as in the FZ
' and KFZ classes.
Option Explicit On
Imports System.Runtime.InteropServices
Imports InsERT
''' <summary>
''' With no class interface generated, COM callers use only the implemented interfaces.
''' </summary>
<ClassInterface(ClassInterfaceType.None)>
Public Class ClassZDEDI
    Implements IWysylkaEDIDOK
    Implements KomponentInfo
    Implements Zdarzenia

    'Nazwa: Wysyłka ZD do EDI
    'Obiekty: ModulZamowieniaDoDostawcow W przyciski paska narzędzi lub menu kontekstowe

    Private oModul As InsERT.Modul    'referencja do modułu
    Private oNav As InsERT.Navireo   'referencja do otwartego programu Navireo

    ''' <summary>
    ''' Relies on Inicjuj having set oModul and oNav; code 6 selects this module's case in the
    ''' shared routine.
    ''' </summary>
    Public Sub Wyslij_Dokument_do_EDI() Implements IWysylkaEDIDOK.Wyslij_Dokument_do_EDI      'wyslij dokument do EDI
        'tresc makra

        ProceduryWspolne.WyslijDoEdi(Me.oModul, Me.oNav, 6)

    End Sub

    Public ReadOnly Property Nazwa() As String Implements InsERT.KomponentInfo.Nazwa
        Get
            Nazwa = "Wysyłka ZD do EDI"
        End Get
    End Property
    Public ReadOnly Property Opis() As String Implements InsERT.KomponentInfo.Opis
        Get
            Opis = "Wysyłka dokumentow ZD do EDI"
        End Get
    End Property
    Public ReadOnly Property Wersja() As String Implements InsERT.KomponentInfo.Wersja
        Get
            Wersja = "1.0"
        End Get
    End Property
    Public ReadOnly Property Licencja() As InsERT.Licencja Implements InsERT.KomponentInfo.Licencja
        Get
            ' A new licence with empty text is built on each read.
            Licencja = New InsERT.Licencja With {.TekstLicencji = ""}
        End Get
    End Property
    Public ReadOnly Property ProducentNazwa() As String Implements InsERT.KomponentInfo.ProducentNazwa
        Get
            ProducentNazwa = "Przykładowy Producent"
        End Get
    End Property
    Public ReadOnly Property ProducentAdres() As String Implements InsERT.KomponentInfo.ProducentAdres
        Get
            ProducentAdres = "Miasto, ul. Przykładowa 1"
        End Get
    End Property
    Public ReadOnly Property ProducentTelefon1() As String Implements InsERT.KomponentInfo.ProducentTelefon1
        Get
            ProducentTelefon1 = "12-000-00-00"
        End Get
    End Property
    Public ReadOnly Property ProducentTelefon2() As String Implements InsERT.KomponentInfo.ProducentTelefon2
        Get
            ProducentTelefon2 = "600000000"
        End Get
    End Property
    Public ReadOnly Property ProducentFaks() As String Implements InsERT.KomponentInfo.ProducentFaks
        Get
            ProducentFaks = "brak"
        End Get
    End Property
    Public ReadOnly Property ProducentEmail() As String Implements InsERT.KomponentInfo.ProducentEmail
        Get
            ProducentEmail = "biuro@producent.example"
        End Get
    End Property
    Public ReadOnly Property ProducentWWW() As String Implements InsERT.KomponentInfo.ProducentWWW
        Get
            ProducentWWW = "www.producent.example"
        End Get
    End Property
    Public Function Inicjuj(ByVal pVal As Object) As InsERT.LicencjaStatusEnum Implements InsERT.Zdarzenia.Inicjuj
        ' DirectCast throws unless the host passes a Modul; the application is taken from that
        ' module.
        Me.oModul = DirectCast(pVal, Modul)
        oNav = DirectCast(Me.oModul.Aplikacja, Navireo)
        ' Always reports the licence as OK.
        Inicjuj = InsERT.LicencjaStatusEnum.gtaLicencjaStatusOK
    End Function
    Public Function Operacje() As Object Implements InsERT.Zdarzenia.Operacje
        ' Hands the host this same instance as the button handler.
        Operacje = Me
    End Function
    ''' <summary>
    ''' Nothing to release here.
    ''' </summary>
    Public Sub ZwolnijZasoby() Implements InsERT.Zdarzenia.ZwolnijZasoby
        'tresc metody = Null

    End Sub

    Public ReadOnly Property Obiekt() As InsERT.NavireoObiektEnum Implements InsERT.KomponentInfo.Obiekt
        Get
            ' The button is registered only for this module.
            Obiekt = InsERT.NavireoObiektEnum.gtaNavireoModulZamowieniaDoDostawcow
        End Get
    End Property

End Class
