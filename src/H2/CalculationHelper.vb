Public Class CalculationHelper


#Region "Constructor"


    Private Sub New()

    End Sub

#End Region

#Region "Public Shared"

    Public Shared Function KgToRH(ByVal Temp As Double, ByVal H2O As Double, ByVal lPressure As Double) As Double
        '*********************************************************************************
        'Arbeitsblatt: Psycho_1 in Modul Psycho
        '*********************************************************************************
        '
        '*** Beschreibung: ********************************************
        '
        '   Name     : KgToRH
        '   Typ      : Funktion
        '   Art      : Public
        '
        '   Rückgabe : RH-Wert [%]
        '   Übergabe : Temp = Temperature [C]
        '              H2O = Kgwasserdampf/kg Traockenluft [-]
        '              lPressure = Druck [Pa]
        '
        '*** Deklarationen:********************************************
        '
        Dim T As Double     ' Absolute Temperatur [K]
        Dim A As Double     ' Relative Luftfeuchte [%]
        Dim B As Double     ' Sättigungsdampfdruck [bar]
        Dim E As Double     ' Partialdruck des Wasserdampfes [bar]

        '*** Ausrechnung: *********************************************
        '
        E = ((H2O * lPressure) / (100000) / (0.622 + H2O))

        T = Temp + 273.15
        B = -2892.37 / T + 19.3011 - 1.2563 * Math.Log(T)
        B = B - 0.00493697 * T + 5.6069 * (10 ^ -6) * (T ^ 2)
        B = B - 4.64587 * (10 ^ -9) * (T ^ 3) + 3.7874 * (10 ^ -12) * (T ^ 4)
        ' Multiplying by ln 10 (2.30258) makes this 10^B.
        B = Math.Exp(B * 2.30258)
        ' 133.322 converts mmHg to Pa; the near-1e-5 factor gives bar, matching E.
        B = 133.322 * B * (9.999999 * (10 ^ -6))

        ' Not clamped; supersaturated input returns more than 100.
        A = E / B * 100
        Return A
    End Function


#End Region

End Class
