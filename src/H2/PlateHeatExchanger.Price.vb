' Works out the price and weight of a plate heat exchanger from a numeric input array and writes
' them into fixed slots of an output array. Get_Price takes spacing and plate length from the type
' string and other model values from ModelValues, picks the area basis by pricein(1), and adds the
' add-on prices. It scales the sum by markup factors and by length group, then writes totals,
' bypass share, discounted figures and weight. Damper pricing and the product code come last, so
' they see the priceout values already filled in.
Imports System.ServiceModel
Partial Public Class PlateHeatExchanger

#Region "Declarations"

    Public Sub Get_Price(ByRef pricein() As Double, ByRef priceout() As Double, ByRef sNorvotecType As String, ByRef productCode As String)

        Dim plateLength As Double
        Dim spacing As Double
        ExtractNumbers(sNorvotecType, spacing, plateLength)

        Dim plateThickness, priceFactor, basePrice, aluminiumArea, aluminiumMass, epoxyArea, areaPrice, epoxyPrice, epoxyMass As Double
        Dim materialFactor As Double = 1.1
        Dim yttreFaktor As Double = 0.55
        Dim netWidth As Double
        ModelValues(sNorvotecType, pricein(4), pricein(5), spacing, plateThickness,
                    priceFactor, aluminiumArea, epoxyArea, areaPrice, epoxyPrice,
                    basePrice, aluminiumMass, epoxyMass, plateLength, netWidth)


        'fixa värdena i q:n
        Dim plateArea As Double
        ' Any pricein(1) other than 0, 1 or 4 leaves plateArea at 0, so areaPrice adds
        ' nothing to the price.
        Select Case (pricein(1))
            Case Is = 0 ' kopparlod
                plateArea = aluminiumArea
                epoxyPrice = 0
            Case Is = 1 ' gasket
                plateArea = epoxyArea
            ' Type 4 zeroes both area and epoxy price, so only platePrice and basePrice carry into
            ' the total.
            Case Is = 4 ' svelad/pressad
                areaPrice = 0
                epoxyPrice = 0
        End Select

        'Plate width
        Dim bypassWidth As Double = pricein(5)
        ' Net plate width is the total width minus the bypass width, e.g. 1200 - 200 = 1000.
        Dim plateWidth As Double = pricein(4) - bypassWidth

        priceout(28) = BreddModule(plateLength, plateWidth)

        Dim leakageTestPrice As Double = Math.Round(LeakageTest(pricein(12), plateLength, plateWidth), 1)
        Dim closedPlatePrice As Double = Math.Round(ClosedPlate(pricein(13), sNorvotecType, spacing, plateLength, plateWidth), 1)
        Dim bypassCost As Double = Math.Round(ByPassPrice(pricein(6), pricein(5), sNorvotecType, spacing, plateLength), 1)
        Dim painting As Double
        ' Framework painting is priced only for type 1.
        If pricein(1) = 1 Then
            painting = Math.Round(PaintedFramework(pricein(11), pricein(5), pricein(4), sNorvotecType, spacing, plateLength), 1)
        Else
            painting = 0
        End If

        Dim bypassPainting As Double
        ' Outside the first branch, bypassPainting keeps its default of 0, so the ElseIf changes
        ' nothing.
        If (pricein(1) = 1 And (pricein(6) = 1 Or pricein(6) = 11)) Then
            bypassPainting = Math.Round(PaintedBypass(pricein(11), pricein(6), bypassWidth, sNorvotecType, spacing, plateLength), 1)
        ElseIf (pricein(1) = 0 Or pricein(6) = 0) Then
            bypassPainting = 0
        End If

        Dim platePrice As Double = leakageTestPrice + bypassCost + closedPlatePrice + painting + bypassPainting

        Dim damper As Double = 0
        ' The 1x, 4x and 9x area groups match the 1, 4 and 9 module multipliers in the weight
        ' below. Only the smallest sizes get a damper cost, and any other plateLength leaves the
        ' area unscaled.
        If (plateLength = 500 Or plateLength = 600 Or plateLength = 700 Or plateLength = 750 Or plateLength = 850 Or plateLength = 1000) Then
            ' For the small sizes the damper is a fixed amount times priceFactor, e.g. priceFactor
            ' 1 gives 72.4 * 11.2 = 810.88, rounded to 811.
            damper = Math.Round((72.4 * priceFactor * 11.2), 0)
        ElseIf (plateLength = 1200 Or plateLength = 1400 Or plateLength = 1500 Or plateLength = 1700 Or plateLength = 2000) Then
            plateArea = 4 * plateArea
        ElseIf (plateLength = 2250 Or plateLength = 2550 Or plateLength = 3000) Then
            plateArea = 9 * plateArea
        End If

        Dim totalPrice As Double
        Dim totalByPass As Double

        If pricein(10) = 1 Then ' CaseHack Heaters
            ' The markup is 1 / (1 - 0.55) = 2.22 times 1.1, about 2.44 times priceFactor. The
            ' bypass part is priced again with the same factors and taken out, so totalPrice
            ' excludes it and it is reported alone in priceout(22). A pricein(10) of 2 doubles
            ' both, and any value other than 1 or 2 leaves both at 0.
            totalPrice = priceFactor * (1 / (1 - yttreFaktor)) * materialFactor * (areaPrice * plateArea + epoxyPrice + platePrice + basePrice)
            totalByPass = (ByPassPrice(pricein(6), pricein(5), sNorvotecType, spacing, plateLength) + bypassPainting) * priceFactor * (1 / (1 - yttreFaktor)) * materialFactor
            totalPrice = totalPrice - totalByPass
        ElseIf pricein(10) = 2 Then
            totalPrice = 2 * (priceFactor * (1 / (1 - yttreFaktor)) * materialFactor * (areaPrice * plateArea + epoxyPrice + platePrice + basePrice))
            totalByPass = 2 * (ByPassPrice(pricein(6), pricein(5), sNorvotecType, spacing, plateLength) + bypassPainting) * priceFactor * (1 / (1 - yttreFaktor)) * materialFactor
            totalPrice = totalPrice - totalByPass
        End If


        ' Lengths of 1200 and above get 3.5% off.
        If plateLength >= 1200 Then
            totalPrice *= 0.965
            totalByPass *= 0.965
        End If

        'TotalPrice
        If pricein(2) = 7 Then
            totalPrice *= 1.07
            totalByPass *= 1.07
        End If

        ' The damper is added after the 0.965 and 1.07 factors, so they don't scale it. Slots 24
        ' and 25 repeat 21 and 22 with pricein(14) taken as a percent discount, e.g. 10 gives a
        ' factor of 0.9.
        priceout(21) = Math.Round(totalPrice + damper, 0) 'Itotal
        priceout(22) = Math.Round(totalByPass, 0) 'Ibypass

        '2020-01-14 rabatt på svetsade plattor
        priceout(24) = Math.Round((totalPrice + damper) * (1 - pricein(14) / 100), 0) 'Itotal 
        priceout(25) = Math.Round(totalByPass * (1 - pricein(14) / 100), 0) 'Ibypass
        priceout(27) = bypassWidth

        Dim Vikt As Double = 0


        If (plateLength = 500 Or plateLength = 600 Or plateLength = 700 Or plateLength = 750 Or plateLength = 850 Or plateLength = 1000) Then
            ' Each length group adds 1, 4 or 9 times the module count. Any length outside the
            ' lists leaves Vikt at 0.
            Vikt = epoxyMass + Weight_Bypass(bypassWidth, plateLength, pricein(6)) + Weight_Gable(plateLength) * BreddModule(plateLength, netWidth) + Weight_Profil(plateWidth, plateLength) + Weight_Lim(plateWidth, plateLength) + 1 * BreddModule(plateLength, netWidth)
        ElseIf (plateLength = 1200 Or plateLength = 1400 Or plateLength = 1500 Or plateLength = 1700 Or plateLength = 2000) Then
            Vikt = epoxyMass + Weight_Bypass(bypassWidth, plateLength, pricein(6)) + Weight_Gable(plateLength) * BreddModule(plateLength, netWidth) + Weight_Profil(plateWidth, plateLength) + Weight_Lim(plateWidth, plateLength) + 4 * BreddModule(plateLength, netWidth)
        ElseIf (plateLength = 2250 Or plateLength = 2550 Or plateLength = 3000) Then
            Vikt = epoxyMass + Weight_Bypass(bypassWidth, plateLength, pricein(6)) + Weight_Gable(plateLength) * BreddModule(plateLength, netWidth) + Weight_Profil(plateWidth, plateLength) + Weight_Lim(plateWidth, plateLength) + 9 * BreddModule(plateLength, netWidth)
        End If


        ' The weight is scaled by the unit count in pricein(10) and then rounded up to a whole
        ' kilogram.
        Vikt *= pricein(10) ' CaseHack Heaters
        priceout(29) = Math.Ceiling(Vikt)
        '2019-07-29 */2020-02-14 Weight included 2 meter of perforated plate
        If (pricein(8) <> 0) Then
            Dim perforatedPlateWeight As Double
            ' G is the four characters from index 2 of the type string, and 500 is treated as 490.
            Dim G As Double = Convert.ToDouble(sNorvotecType.Substring(2, 4))
            If G = 500 Then
                G = 490
            End If
            Dim meterIn100mm As Double = pricein(7) * 1000

            ' Example: G = 600 and pricein(7) = 2 give 9 + 3.3 + 3.6 + 0.5 = 16.4 kg. This is
            ' added after the ceiling, so priceout(29) can be fractional.
            perforatedPlateWeight = 0.0000075 * G * meterIn100mm + 0.0055 * G + 0.0018 * meterIn100mm + 0.5 'kg 
            priceout(29) += perforatedPlateWeight
        End If

        '2019-07-11 Calculate Damper */2020-02-14
        If pricein(8) <> 0 Then
            ' The damper is priced under the same pricein(8) condition as the perforated plate,
            ' using the full arrays.
            Dim myDamper As New Damper
            myDamper.GetDamperPrice(pricein, priceout, sNorvotecType)
        End If

        'Product Code
        Call Get_PlateProductCode(pricein, priceout, sNorvotecType, productCode)

    End Sub

    ''' <summary>
    ''' Wraps the same Damper call that Get_Price makes inline.
    ''' </summary>
    Private Sub Get_DamperPrice(ByRef pricein() As Double, ByRef priceout() As Double, norvotecType As String)
        Dim myDamper As New Damper
        myDamper.GetDamperPrice(pricein, priceout, norvotecType)
    End Sub

    ''' <summary>
    ''' The product code is built from the arrays after Get_Price has filled its priceout slots, and
    ''' it is returned through productCode.
    ''' </summary>
    Sub Get_PlateProductCode(ByRef pricein() As Double, ByRef priceout() As Double, ByRef norvotecType As String, ByRef productCode As String)
        Dim PPC As New ProductCodeCreator
        PPC.BuildPlateProductCode(pricein, priceout, norvotecType, productCode)
    End Sub 'Get_PlateProductCode

#End Region

End Class
