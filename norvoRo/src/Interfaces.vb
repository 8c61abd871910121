''' <summary>
''' Declares contracts made only of parameterless Subs, each tagged with a DescriptionAttribute text
''' that can be read through reflection. Implementers receive no input and return nothing.
''' </summary>
Public Interface IWczytajKFZ
    <System.ComponentModel.Description("Wczytaj KFZ z EDI")> Sub Wczytaj_KFZ_z_EDI()
End Interface
Public Interface IWczytajFZ
    <System.ComponentModel.Description("Wczytaj FZ z EDI")> Sub Wczytaj_FZ_z_EDI()
End Interface
Public Interface IWysylkaEDIDOK
    <System.ComponentModel.Description("Wyślij dokument do EDI")> Sub Wyslij_Dokument_do_EDI()
End Interface
''' <summary>
''' Repeats members of IWysylkaEDIDOK and IWysylkaEDIAwizo without inheriting them, so implementers
''' are not of those types unless they list them too, in which case one method can satisfy both in
''' one Implements clause.
''' </summary>
Public Interface IWysylkaEDIDOKAW
    <System.ComponentModel.Description("Wyślij dokument do EDI")> Sub Wyslij_Dokument_do_EDI()
    <System.ComponentModel.Description("Wyślij Awizo Wysyłki do EDI")> Sub Wyslij_Awizo_Wysylki_do_EDI()
End Interface
Public Interface IWysylkaEDIDOKZK
    <System.ComponentModel.Description("Wczytaj zamowienia z EDI")> Sub Wczytaj_Zamowienia_z_EDI()
    <System.ComponentModel.Description("Wyślij Potwierdzenie Zamówienia do EDI")> Sub Wyslij_Potwierdzenie_Zamowienia_Do_EDI()
End Interface
Public Interface IWysylkaEDIAwizo
    <System.ComponentModel.Description("Wyślij Awizo Wysyłki do EDI")> Sub Wyslij_Awizo_Wysylki_do_EDI()

End Interface
