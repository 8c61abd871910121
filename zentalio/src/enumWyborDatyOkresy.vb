''' <summary>
''' Numbers date-range choices starting from -1, and the codes are not grouped by kind, so
''' Ostatnie60Dni (11) comes after DowolnyOkres (10).
''' </summary>
Public Enum enumWyborDatyOkresy
    BrakWyboru = -1
    Nieokreslony = 0
    BiezacyDzien = 1
    BiezacyTydzien = 2
    BiezacyMiesiac = 3
    BiezacyKwartal = 4
    BiezacyRok = 5
    Ostatnie7Dni = 6
    Ostatnie30Dni = 7
    DowolnyMiesiac = 8
    DowolnyRok = 9
    DowolnyOkres = 10
    Ostatnie60Dni = 11
    PoprzedniMiesiac = 12
    DowolnyDzien = 13
End Enum
