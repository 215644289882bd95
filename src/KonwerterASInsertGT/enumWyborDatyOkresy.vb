''' <summary>
''' The periods that GT_WyborDaty offers; Init accepts the fixed ranges and Nieokreslony as its start.
''' </summary>
Public Enum enumWyborDatyOkresy
    BrakWyboru = 0
    Nieokreslony = 1
    BiezacyDzien = 2
    BiezacyTydzien = 3
    BiezacyMiesiac = 4
    BiezacyKwartal = 5
    BiezacyRok = 6
    Ostatnie7Dni = 7
    Ostatnie30Dni = 8
End Enum
