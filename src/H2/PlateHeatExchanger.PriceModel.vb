' Price-model helpers for a plate heat exchanger. ModelValues turns a type string and widths into
' plate count, aluminium and epoxy areas and masses, and the kal, kep and BasePrice figures, all
' returned through ByRef parameters. The option functions (bypass, painted frame and bypass,
' leakage test, closed plates) each return a price for one option code, and give 0 when the option
' is off. Most of them pass the type string through ExtractNumbers first to get plate spacing and
' length. BreddModule and PlateModule sort widths and lengths into modules that scale counts,
' prices and the Weight results.
Partial Public Class PlateHeatExchanger
#Region "Private Value Objects"

    ''' <summary>
    ''' ExtractNumbers must run first, since everything after it reads Platavstand and PlateLangd.
    ''' Example: PlateLangd 600, Platavstand 4, PlateBreddVal 1.0, BypassBreddVal 0 gives Bredd 1.0
    ''' and PlateCount Round(0.96/0.00413+0.5) = Round(232.95) = 233. That is odd, so Plates = 234,
    ''' AtotAl = 234*0.36 = 84.24 and MassAl = 84.24*0.00013*2700 ≈ 29.57.
    ''' </summary>
    Sub ModelValues(ByRef sNorvotecType As String, ByRef PlateBreddVal As Double, ByRef BypassBreddVal As Double, ByRef Platavstand As Double, ByRef thick As Double, ByRef PriceFactor As Double, ByRef AtotAl As Double, ByRef AtotEpoxy As Double, ByRef kal As Double, ByRef kep As Double, ByRef BasePrice As Double, ByRef MassAl As Double, ByRef MassEpoxy As Double, ByRef PlateLangd As Double, ByRef Bredd As Double)
        ExtractNumbers(sNorvotecType, Platavstand, PlateLangd)
        ' The same factor is used as a divisor in LeakageTest and ClosedPlate.
        PriceFactor = 0.105263
        Dim PlateLangdM = PlateLangd / 1000
        Bredd = PlateBreddVal - BypassBreddVal
        Dim PlatavstandM = Platavstand / 1000

        thick = 0.00013000000000000002
        ' Exact Double equality works for the listed lengths, because a length divided by 1000
        ' (for example 600/1000) gives the same Double as the literal 0.6.
        If PlateLangdM = 0.5 Then
            kal = 52.11
            BasePrice = 400
        ElseIf PlateLangdM = 0.6 Then
            kal = 42.28
            BasePrice = 697
        ElseIf PlateLangdM = 0.7 Then
            kal = 37.05
            BasePrice = 634
        ElseIf PlateLangdM = 0.75 Then
            kal = 37.05
            BasePrice = 634
        ElseIf PlateLangdM = 0.85 Then
            kal = 37.95
            BasePrice = 1039
        ElseIf PlateLangdM = 1 Then
            kal = 35.63
            BasePrice = 651
        ElseIf PlateLangdM = 1.2 Then
            kal = 39.66
            BasePrice = 1236
        ElseIf PlateLangdM = 1.4 Then
            kal = 42.67
            BasePrice = 4784
        ElseIf PlateLangdM = 1.5 Then
            kal = 42.67
            BasePrice = 4784
        ElseIf PlateLangdM = 1.7 Then
            kal = 40.1
            BasePrice = 8416
        ElseIf PlateLangdM = 2 Then
            kal = 41.91
            BasePrice = 5010
        ElseIf PlateLangdM = 2.25 Then
            kal = 42.67
            BasePrice = 9864
        ElseIf PlateLangdM = 2.55 Then
            kal = 40.1
            BasePrice = 17637
        ElseIf PlateLangdM = 3 Then
            kal = 41.91
            BasePrice = 10459
        Else
            ' Any length not in this list leaves the routine here, so kal, BasePrice, AtotAl,
            ' AtotEpoxy, MassAl, MassEpoxy and kep keep whatever the caller passed in. Bredd, thick
            ' and PriceFactor are already set.
            Exit Sub
        End If

        ' The test is on the unscaled spacing. Above 4, kal rises by 5000 per metre of extra
        ' spacing. For example, Platavstand 6 gives PlatavstandM 0.006 and adds 5*0.002*1000 = 10.
        If Platavstand > 4 Then
            kal = kal + ((5 * (PlatavstandM - 0.004)) * 1000)
        End If

        ' The width per module, less 0.04, is divided by the pitch (spacing plus thickness).
        ' Adding 0.5 before Math.Round rounds up, but exact .5 ties use banker's rounding to the
        ' even value.
        Dim PlateCount = Math.Round((CDbl(Bredd / BreddModule(PlateLangd, Bredd)) - (0.04)) / (PlatavstandM + thick) + 0.5)
        Dim Plates As Double
        ' Odd counts go up to the next even number before being multiplied by the module count.
        If (PlateCount Mod 2) = 1.0 Then
            Plates = PlateCount + 1
        Else
            Plates = PlateCount
        End If
        Plates = Plates * BreddModule(PlateLangd, Bredd)
        ' The outputs are reset here so that earlier values from the caller never leak into the
        ' sums below.
        AtotAl = 0
        AtotEpoxy = 0
        MassAl = 0
        MassEpoxy = 0
        Dim densitet As Double = 2700
        ' Each length group squares a sub-plate side: the full length, half of it, or a third. The
        ' 4 and 9 mass factors bring MassAl back to Plates*L², but the epoxy side has 0.006 added
        ' per sub-plate, so MassEpoxy grows with the group.
        If PlateLangd = 500 Or PlateLangd = 600 Or PlateLangd = 700 Or PlateLangd = 750 Or PlateLangd = 850 Or PlateLangd = 1000 Then
            AtotAl = Plates * (PlateLangdM ^ 2)
            AtotEpoxy = Plates * ((PlateLangdM + 0.006) ^ 2)
            MassAl = AtotAl * thick * densitet
            MassEpoxy = AtotEpoxy * thick * densitet
        ElseIf PlateLangd = 1200 Or PlateLangd = 1400 Or PlateLangd = 1500 Or PlateLangd = 1700 Or PlateLangd = 2000 Then
            AtotAl = Plates * ((PlateLangdM / 2) ^ 2)
            AtotEpoxy = Plates * (((PlateLangdM / 2) + 0.006) ^ 2)
            MassAl = 4 * AtotAl * thick * densitet
            MassEpoxy = 4 * AtotEpoxy * thick * densitet
        ElseIf PlateLangd = 2250 Or PlateLangd = 2550 Or PlateLangd = 3000 Then
            AtotAl = Plates * ((PlateLangdM / 3) ^ 2)
            AtotEpoxy = Plates * (((PlateLangdM / 3) + 0.006) ^ 2)
            MassAl = 9 * AtotAl * thick * densitet
            MassEpoxy = 9 * AtotEpoxy * thick * densitet
        End If

        kep = MassEpoxy * 15.399999999999999 * 2

    End Sub

    ''' <summary>
    ''' Codes 0, 1 and 4 map to letters. Any other code assigns the number 0 to the String result,
    ''' so the caller gets "0".
    ''' </summary>
    Function material(ByVal MaterialCode As Object) As String
        If MaterialCode = 0 Then
            material = "A"
        ElseIf MaterialCode = 1 Then
            material = "E"
        ElseIf MaterialCode = 4 Then
            material = "S"
        Else
            material = 0
        End If
    End Function

    ''' <summary>
    ''' Counts the width modules needed. Length 500 uses a module width of 1, other lengths 1.2.
    ''' Widths at or below that limit give 1. For example, Bredden 2.5 at length 1200 gives
    ''' Ceiling(2.5/1.2) = 3.
    ''' </summary>
    Function BreddModule(ByVal PlateLangd As Object, ByVal Bredden As Object) As Object
        BreddModule = 0
        If PlateLangd = 500 Then
            If Bredden <= 1 Then
                BreddModule = 1
            ElseIf Bredden > 1 Then
                BreddModule = Math.Ceiling(Bredden / 1)
            End If
        Else
            If Bredden <= 1.2 Then
                BreddModule = 1
            ElseIf Bredden > 1.2 Then
                BreddModule = Math.Ceiling(Bredden / 1.2)
            End If
        End If

    End Function


#End Region

    ''' <summary>
    ''' Groups lengths as 1, 2 or 3, matching the groups in ModelValues and the Weight functions.
    ''' Any other length returns 0, which ClosedPlate prices at 0.
    ''' </summary>
    Function PlateModule(ByVal PlateLangd As Object) As Object
        PlateModule = 0
        ' determine plate module
        If PlateLangd = 500 Or PlateLangd = 600 Or PlateLangd = 700 Or PlateLangd = 750 Or PlateLangd = 850 Or PlateLangd = 1000 Then
            PlateModule = 1
        ElseIf PlateLangd = 1200 Or PlateLangd = 1400 Or PlateLangd = 1500 Or PlateLangd = 1700 Or PlateLangd = 2000 Then
            PlateModule = 2
        ElseIf PlateLangd = 2250 Or PlateLangd = 2550 Or PlateLangd = 3000 Then
            PlateModule = 3
        End If
    End Function

    ''' <summary>
    ''' Unknown codes assign 0 to the String result, so they give "0", the same as code 0.
    ''' </summary>
    Function ByPassType(ByVal CodeByPass As Double) As String

        If CodeByPass = 0 Then
            ByPassType = "0"
        ElseIf CodeByPass = 1 Then

            ByPassType = "1"
        ElseIf CodeByPass = 11 Then

            ByPassType = "11"
        Else
            ByPassType = 0
        End If
    End Function

    ''' <summary>
    ''' Example: code 1, PlateLangd 1000 (NL 1), W 0.5 gives 2*(155 + 221 + 120) = 992. Code 11 only
    ''' doubles the L2 coefficient, to 442. A zero W gives 0 for every code.
    ''' </summary>
    Function ByPassPrice(ByVal CodeByPass As Double, ByVal W As Double, ByVal sNorvotecType As String, ByVal Platavstand As Double, ByVal PlateLangd As Double) As Double
        ExtractNumbers(sNorvotecType, Platavstand, PlateLangd)

        Dim NL = PlateLangd / 1000
        Dim L2 = NL ^ 2
        If CodeByPass = 0 Or W = 0 Then
            ByPassPrice = 0
        ElseIf CodeByPass = 1 Then
            ByPassPrice = 2 * (155 + ((221 * L2) + (240 * NL * W)))

        ElseIf CodeByPass = 11 Then
            ByPassPrice = 2 * (155 + ((442 * L2) + (240 * NL * W)))

        Else
            ByPassPrice = 0
        End If
    End Function

    Function PaintedFramework(ByVal FramePaint As Double, ByVal BypassBreddVal As Double, ByVal TotalBreddVal As Double, ByVal sNorvotecType As String, ByVal Platavstand As Double, ByVal PlateLangd As Double) As Object
        ExtractNumbers(sNorvotecType, Platavstand, PlateLangd)

        Dim BreddBypass = BypassBreddVal
        ' The frame width is the total less 0.04 and less the bypass width. That width also sets
        ' the module count that scales MassProfil.
        Dim BreddGavel = TotalBreddVal - 0.04 - BreddBypass
        Dim ProfilLength = 0.08
        Dim MassProfil As Double = 4 * BreddModule(PlateLangd, BreddGavel) * (((PlateLangd / 1000) + (ProfilLength)) ^ 2)
        ' Example: PlateLangd 600, total 1.24, bypass 0 gives BreddGavel 1.2, one module and
        ' MassProfil 4*0.68² = 1.8496. Paint code 1 then gives 2*(184.96 + 48) = 465.92.
        Select Case FramePaint
            Case 0
                PaintedFramework = 0
            Case 1
                PaintedFramework = 2 * ((100 * MassProfil) + (10 * BreddGavel * 4))
            Case Else
                PaintedFramework = 0
        End Select
    End Function

    Function PaintedBypass(ByVal FramePaint As Double, ByVal BypassCode As Double, ByVal BypassBreddVal As Double, ByVal sNorvotecType As String, ByVal Platavstand As Double, ByVal PlateLangd As Double) As Object
        ExtractNumbers(sNorvotecType, Platavstand, PlateLangd)

        Dim BreddGavel = BypassBreddVal
        Dim ProfilLength = 0.08
        Dim MassProfil = 2 * (((PlateLangd / 1000) + (ProfilLength)) ^ 2)
        ' Code 11 doubles the MassProfil term. When the bypass code is neither 1 nor 11, the
        ' result is the empty string, not 0.
        If BypassCode = 1 Or BypassCode = 11 Then
            If FramePaint = 0 Then
                PaintedBypass = 0
            ElseIf FramePaint = 1 And BypassCode = 1 Then
                PaintedBypass = 2 * ((100 * MassProfil) + (10 * BreddGavel * 4))
            ElseIf FramePaint = 1 And BypassCode = 11 Then
                PaintedBypass = (2 * ((100 * MassProfil * 2) + (10 * BreddGavel * 4)))
            Else
                PaintedBypass = 0
            End If
        Else
            PaintedBypass = ""
        End If
    End Function

    Function LeakageTest(ByVal TestLeakage As Double, ByVal PlateLangd As Double, ByVal Bredden As Double) As Object
        Dim PriceFactor = 0.105263
        If TestLeakage = 1 Then
            ' The price of 24 is divided by PriceFactor (about 228) and charged once per width
            ' module. For example, two modules cost about 456.
            LeakageTest = (24 / PriceFactor) * BreddModule(PlateLangd, Bredden)
        ElseIf TestLeakage = 0 Then
            LeakageTest = 0
        Else
            LeakageTest = 0
        End If
    End Function

    Function ClosedPlate(ByVal ClosedPlateCuttingEdges As Double, ByVal sNorvotecType As String, ByVal Platavstand As Double, ByVal PlateLangd As Double, ByVal Bredd As Double) As Object
        Dim PriceFactor = 0.105263
        Dim PlateHight As Double
        ExtractNumbers(sNorvotecType, Platavstand, PlateLangd)

        ' The divisors sit just above the module widths so that a width exactly at a module
        ' boundary counts as full modules. For example, 1.2/1.201 + 0.5 ≈ 1.499 rounds to 1,
        ' whereas 1.2/1.2 + 0.5 = 1.5 would round to 2.
        If PlateLangd = 500 Then
            PlateHight = Bredd / 1.001
        Else
            PlateHight = Bredd / 1.201
        End If


        Dim NumberOfPlates = Math.Round(PlateHight + 0.5)

        ' The per-plate price depends on the length group from PlateModule and is divided by
        ' PriceFactor. For example, width 2.0 at length 1200 gives 2 plates at 309/PriceFactor
        ' each.
        If ClosedPlateCuttingEdges = 0 Then
            ClosedPlate = 0
        ElseIf PlateModule(PlateLangd) = 1 Then
            ClosedPlate = (116 / PriceFactor) * (NumberOfPlates)
        ElseIf PlateModule(PlateLangd) = 2 Then
            ClosedPlate = (309 / PriceFactor) * (NumberOfPlates)
        ElseIf PlateModule(PlateLangd) = 3 Then
            ClosedPlate = (694 / PriceFactor) * (NumberOfPlates)
        Else
            ClosedPlate = 0
        End If

    End Function

    Function Weight_Gable(ByVal PlateLangd As Object) As Object
        Dim Density As Double = 7800 'kg/m3
        Dim ThicknessBalk As Double
        ' Lengths 500, 600 and 1200 use 0.001 thickness, all others 0.0015. Lengths outside the
        ' three groups return 0.
        If PlateLangd = 500 Or PlateLangd = 600 Or PlateLangd = 1200 Then

            ThicknessBalk = 0.001
        Else
            ThicknessBalk = 0.0015
        End If
        Dim OvergaveVolume As Double = 0
        Weight_Gable = 0

        ' Each group sizes one sub-gable of side L/n and scales the result by 2n² (2, 8 or 18).
        ' For example, length 1000 gives 4*(0.02 + 0.0147) + 1 = 1.1388, and 2*1.1388*0.0015*7800
        ' ≈ 26.65.
        If PlateLangd = 500 Or PlateLangd = 600 Or PlateLangd = 700 Or PlateLangd = 750 Or PlateLangd = 850 Or PlateLangd = 1000 Then
            OvergaveVolume = 4 * ((0.02 * PlateLangd / 1000) + (0.015 * ((PlateLangd / 1000) - (0.02)))) + ((PlateLangd / 1000) ^ 2)
            Weight_Gable = 2 * (OvergaveVolume) * ThicknessBalk * Density
        ElseIf PlateLangd = 1200 Or PlateLangd = 1400 Or PlateLangd = 1500 Or PlateLangd = 1700 Or PlateLangd = 2000 Then
            OvergaveVolume = 4 * ((0.02 * PlateLangd / 2000) + (0.015 * ((PlateLangd / 2000) - (0.02)))) + ((PlateLangd / 2000) ^ 2)
            Weight_Gable = 8 * (OvergaveVolume) * ThicknessBalk * Density
        ElseIf PlateLangd = 2250 Or PlateLangd = 2550 Or PlateLangd = 3000 Then
            OvergaveVolume = 4 * ((0.02 * PlateLangd / 3000) + (0.015 * ((PlateLangd / 3000) - (0.02)))) + ((PlateLangd / 3000) ^ 2)
            Weight_Gable = 18 * (OvergaveVolume) * ThicknessBalk * Density
        End If


    End Function

    Function Weight_GableC(ByVal PlateLangd As Object) As Object
        Dim Density As Double = 7800 'kg/m3
        Dim ThicknessBalk As Double
        If PlateLangd = 500 Or PlateLangd = 600 Or PlateLangd = 1200 Then

            ThicknessBalk = 0.001
        Else
            ThicknessBalk = 0.0015
        End If
        Dim OvergaveVolume As Double = 0
        Weight_GableC = 0

        ' This matches Weight_Gable except that the edge term is 0.08 times the sub-gable side.
        If PlateLangd = 500 Or PlateLangd = 600 Or PlateLangd = 700 Or PlateLangd = 750 Or PlateLangd = 850 Or PlateLangd = 1000 Then
            OvergaveVolume = (0.08 * PlateLangd / 1000) + ((PlateLangd / 1000) ^ 2)
            Weight_GableC = 2 * (OvergaveVolume) * ThicknessBalk * Density
        ElseIf PlateLangd = 1200 Or PlateLangd = 1400 Or PlateLangd = 1500 Or PlateLangd = 1700 Or PlateLangd = 2000 Then

            OvergaveVolume = (0.08 * PlateLangd / 2000) + ((PlateLangd / 2000) ^ 2)
            Weight_GableC = 8 * (OvergaveVolume) * ThicknessBalk * Density
        ElseIf PlateLangd = 2250 Or PlateLangd = 2550 Or PlateLangd = 3000 Then

            OvergaveVolume = (0.08 * PlateLangd / 3000) + ((PlateLangd / 3000) ^ 2)
            Weight_GableC = 18 * (OvergaveVolume) * ThicknessBalk * Density
        End If


    End Function
    ''' <summary>
    ''' ProfilLength also serves as the width for BreddModule, adding 0.04 per module. The factor
    ''' rises 4, 16, 36 across the groups. For example, length 1.0 at PlateLangd 600 gives
    ''' 4*0.000289*1.04*2700 ≈ 3.25.
    ''' </summary>
    Function Weight_Profil(ByVal ProfilLength As Object, ByVal PlateLangd As Object) As Object
        Dim Density As Double = 2700 'kg/m3
        Dim ProfilStreck = 0.000289 'Kg/m
        Weight_Profil = 0
        If PlateLangd = 500 Or PlateLangd = 600 Or PlateLangd = 700 Or PlateLangd = 750 Or PlateLangd = 850 Or PlateLangd = 1000 Then

            Weight_Profil = 4 * ProfilStreck * (ProfilLength + 0.04 * BreddModule(PlateLangd, ProfilLength)) * Density
        ElseIf PlateLangd = 1200 Or PlateLangd = 1400 Or PlateLangd = 1500 Or PlateLangd = 1700 Or PlateLangd = 2000 Then
            Weight_Profil = 16 * ProfilStreck * (ProfilLength + 0.04 * BreddModule(PlateLangd, ProfilLength)) * Density
        ElseIf PlateLangd = 2250 Or PlateLangd = 2550 Or PlateLangd = 3000 Then
            Weight_Profil = 36 * ProfilStreck * (ProfilLength + 0.04 * BreddModule(PlateLangd, ProfilLength)) * Density
        End If
    End Function


End Class
