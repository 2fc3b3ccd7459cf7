' Rates a cross-flow plate heat exchanger for one of fourteen plate sizes and seven channel
' widths. It reads flows, temperatures, humidities, length, bypass code and pressures from VIN,
' and writes outlet states, duty, condensate, effectiveness, pressure drops and a status code to
' VOUT. An outer pass builds the geometry, and an inner bypass loop repeats the thermal and
' pressure-drop solution until the bypass width settles. Inside that, a humidity loop solves the
' outlet temperatures iteratively and, when condensation occurs, reruns the solve dry and applies
' a wet-effectiveness correction. A second outer pass, flagged by Ch, repeats the work at fixed
' inlets with zero humidity and no bypass to fill the reference outputs.
Imports System.Math

Partial Public Class PlateHeatExchanger

    Public Sub CrossH2(ByRef VIN() As Double, ByVal Size As Double, ByVal Exhaustchannel As Double, ByRef VOUT() As Double)
        Dim ExhaustchannelIn As Double = Exhaustchannel
        Dim ErrorCode As Integer
        Dim Ch As Boolean
        Dim RefNr As Integer
        Dim Turbulator As String = vbNullString
        Dim FlowDir As Integer
        Dim HH, Beta, eps2s, eps As Double
        Dim bs As Integer
        Dim Zm, Zc, Dex, FinWidth1, FinWidth2, Roughness, Pitch, EdgeWidth As Double
        Dim Flow1, Flow2, Temp1In, Temp2In, RH1, RH2, RH1Start, L, BypassCode, Modules, AtmPressure As Double
        Dim Passes, EffInput As Integer
        Dim BypassWidth, OldBypassWidth, NewBypassWidth As Double
        Dim RW As Boolean
        Dim ActiveLength As Double
        Dim Rows As Integer
        Dim Rcm1, Rcm2, FreeArea1, FreeArea2, K, Fin1, Fin2, Dh1, Dh2 As Double
        Dim Open1, Open2, OpenArea1, OpenArea2 As Double
        Dim N1 As Integer
        Dim Pc1, Pc2, Tsat1, Omega1, Omega2, EnthalpyCond, Enthalpy1In, Enthalpy2In As Double
        Dim Velocity1, Velocity2, Rho1, Rho2, HeatArea, MassFlow1, MassFlow2 As Double
        Dim CondFactor, CondFactorNew, OldT2Out, T1Out, T2Out, Balance As Double
        Dim Iterations As Integer
        Dim CondOn As Boolean
        Dim TempWall, TempMoisture, UnevenFactor As Double
        Dim TAvg1, TAvg2, Cp1, K1, Visc1, Cp2, K2, Visc2 As Double
        Dim Speed1, Speed2, Dens1, Dens2, Re1, Re2, Pr1, Pr2, Nu1, Nu2, Alpha1, Alpha2, HEff1, HEff2 As Double
        Dim Texts(150) As String
        Dim Pass As Integer
        Dim U, C1, C2 As Single
        Dim NTU1, NTU2, Eff1Pass, Eff2Pass, Eff1, Eff2, CminCmax As Double
        Dim CrossflowResult As Integer
        Dim E0, E1, E2, E3, E4, EffCorrection As Double
        Dim Psat1Out, Pv1Out, Omega1Out, Enthalpy1Out, Enthalpy2Out, DeltaH1, DeltaH2, Q1Heat, Q2Heat, Condensate, CondHeat As Double
        Dim Eff2Dry, Omega1Dry, Pv1Dry, X1, Psat2, X2, DeltaX, CoefA, CoefB, Eff2Wet As Double
        Dim A0, A1, A2, B0, B1, EffDrop, HumFactor As Double
        Dim DewPoint, QSensible, QLatent, HOut As Double
        Dim P0, P1, P2, P3, P4, PressureBar, R0, R1, R2, R3, R4 As Double
        Dim Pdrop1, Pdrop2, PlateFrac, PlattkorrPct, Plattkorr, Pdrop1Std, Pdrop2Std As Double
        Dim Flow1Save, Temp1Save, Omega1OutFinal, Omega2Out As Double
        Dim Index As Integer

        ' Only these exact plate sizes are accepted; any other size sets code 1100 and returns
        ' before any other output is written.
        If (Size <> 500) And (Size <> 600) And (Size <> 700) And (Size <> 750) And (Size <> 850) _
        And (Size <> 1000) And (Size <> 1200) And (Size <> 1400) And (Size <> 1500) And (Size <> 1700) _
        And (Size <> 2000) And (Size <> 2250) And (Size <> 2550) And (Size <> 3000) Then
            VOUT(0) = 1100
            Exit Sub
        End If

        ' The channel width is compared exactly as a Double in millimetres, because it is scaled
        ' by 0.001 further down; any other value sets code 1101.
        If (Exhaustchannel <> 1.9) And (Exhaustchannel <> 2) And (Exhaustchannel <> 2.5) And (Exhaustchannel <> 3) And (Exhaustchannel <> 4) And (Exhaustchannel <> 5) And (Exhaustchannel <> 6) Then
            VOUT(0) = 1101
            Exit Sub
        End If

        ' Ch is False on the pass that uses the real inputs and True on the reference pass that
        ' follows it.
        Ch = False
        Do
            ' Because refvalue is fixed at 5, FlowDir is always 0 and eps is doubled below. RefNr
            ' 1 selects the Rcm table and the Hmultifactor case that handles both sides.
            Dim refvalue As Integer = 5
            RefNr = 1
            HH = 180
            Turbulator = "E"
            Beta = 20
            eps2s = 0.13
            ' bs grows by one per size band, so Zm = (1200 - 20) / 1000 = 1.18 m for size 1200.
            If Size <= 1000 Then bs = 1
            If Size > 1000 And Size <= 2000 Then bs = 2
            If Size > 2000 And Size <= 3000 Then bs = 3

            Zm = (Size - bs * 10) / 1000
            Zc = Zm
            Dex = Exhaustchannel

            FinWidth2 = 40
            FinWidth1 = 40
            Roughness = 0.0005
            Pitch = 2.75
            EdgeWidth = 20

            'Input values, temp, press, flow etc.
            Flow1 = VIN(1)
            Temp1In = VIN(3)
            If Ch = False Then
                RH1 = VIN(4)
            Else
                RH1 = 0
                ' On the reference pass Exhaustchannel is already in metres from the first pass,
                ' so it is scaled back to millimetres before the 0.001 conversion below.
                Exhaustchannel = Exhaustchannel * 1000
                Temp1In = 25
            End If
            Flow2 = VIN(5)
            Temp2In = VIN(7)
            If Ch = False Then
                RH2 = VIN(8)
            Else
                RH2 = 0
                Dex = Dex * 1000
                Temp2In = 5
            End If
            ' The length input is multiplied by 1000, so L is in millimetres in the module and
            ' active-length formulas.
            L = VIN(9) * 1000
            Passes = CInt(VIN(10))
            BypassCode = VIN(11)
            Modules = 1
            AtmPressure = VIN(13)
            EffInput = CInt(VIN(15))
            VVXName = "H" & Size

            'Unit conversion
            Flow1 = (0.986923267 * Flow1 * 3600) / AirDensity(AtmPressure, 0, Temp1In)
            Flow2 = (0.986923267 * Flow2 * 3600) / AirDensity(AtmPressure, 0, Temp2In)
            ' The humidity inputs pass through WaterPressure and are then expressed as a
            ' percentage of saturation pressure at the inlet temperature.
            RH1 = WaterPressure(RH1, AtmPressure) / SaturationPressure(Temp1In) * 100
            RH2 = WaterPressure(RH2, AtmPressure) / SaturationPressure(Temp2In) * 100
            ' RH1Start keeps the inlet humidity, because the humidity loop sets RH1 to 0 for its
            ' dry run.
            RH1Start = RH1
            Exhaustchannel = 0.001 * Exhaustchannel
            Dex = 0.001 * Dex
            eps2s = 0.001 * eps2s
            FinWidth1 = 0.001 * FinWidth1
            FinWidth2 = 0.001 * FinWidth2
            ' Beta becomes radians, for example 20 degrees gives about 0.349.
            Beta = Beta / 180 * 3.14159

            'Flow direction
            If refvalue = 1 Then FlowDir = 0
            If refvalue = 2 Then FlowDir = 1 : RefNr = 1
            If refvalue = 3 Then FlowDir = 2 : RefNr = 1
            If refvalue = 4 Then FlowDir = 0
            If refvalue = 5 Then FlowDir = 0
            'Surfacefactor
            If refvalue = 1 Then eps = 2 * eps2s Else eps = eps2s
            If refvalue = 5 Then eps = 2 * eps2s
            ' The bypass width is only zeroed on the first pass. The reference pass therefore
            ' keeps the settled width in ActiveLength even though BypassCode is 0.
            If Ch = False Then
                BypassWidth = 0
                OldBypassWidth = 0
            End If

            ' The bypass loop repeats the full solution whenever the computed bypass width changes
            ' enough to alter ActiveLength.
            Do
                'Number of modules.
                If Size = 500 Then
                    ' L = 2500 mm gives Ceiling(2.5) = 3 modules for size 500 and Ceiling(2.08) =
                    ' 3 for other sizes. The double-module codes then make it 6.
                    Modules = Ceiling(L / 1000)
                Else
                    Modules = Ceiling(L / 1200)
                End If

                If BypassCode = 11 Or BypassCode = 111 Or BypassCode = 1011 Or BypassCode = 1111 Then
                    Modules = Modules * 2
                End If
                'Length of heat performing area.
                ActiveLength = L / 1000 - 2 * Modules * EdgeWidth * 0.001 - BypassWidth / 1000

                'Number of rows.
                Dex = Exhaustchannel
                ' With ActiveLength 2.38 m and 4 mm channels, 2.38 / (0.004 + 0.004 + 0.00026) =
                ' 288.1, so 288 rows, truncated by Int.
                Rows = CInt(Int(ActiveLength / (Exhaustchannel + Dex + 2 * eps2s)))

                Dex = Exhaustchannel

                Rcm1 = 0 : Rcm2 = 0
                ' The thresholds are tested from large to small, so the smallest one that Zc is
                ' under sets the values. Zc = 1.18 gives 0.035 and 0.05.
                If RefNr = 1 Then
                    If Zc < 3 Then Rcm1 = 0.05 : Rcm2 = 0.075
                    If Zc < 2 Then Rcm1 = 0.035 : Rcm2 = 0.05
                    If Zc < 1 Then Rcm1 = 0.017 : Rcm2 = 0.025
                    If Zc < 0.85 Then Rcm1 = 0.017 : Rcm2 = 0.025
                    If Zc < 0.45 Then Rcm1 = 0.01 : Rcm2 = 0.017
                End If

                FreeArea1 = Rows * (Zm - Rcm2) * Exhaustchannel
                FreeArea2 = Rows * (Zc - Rcm2) * Dex

                K = 0.1
                Fin1 = 0
                Fin2 = 0

                Call Hyddiameter(1, Exhaustchannel, FinWidth1, Fin1, Dh1)
                Call Hyddiameter(1, Dex, FinWidth2, Fin2, Dh2)
                ' K = 0.1 leaves 90 percent of each free area open to flow.
                Open1 = 1 - K
                Open2 = 1 - K
                OpenArea1 = FreeArea1 * Open1
                OpenArea2 = FreeArea2 * Open2

                'Loop for calculating plate temperatures on both sides of the heatexchanger.
                N1 = 0
                ' N1 = 0 solves at the inlet humidity. N1 = 1 reruns with RH1 = 0. N1 = 2 reruns
                ' with the humidity restored. The loop leaves through Exit Do, which applies the
                ' wet correction, or by jumping to Results.
                Do
                    If N1 = 1 Then RH1 = 0
                    If N1 = 2 Then RH1 = RH1Start

                    Pc1 = (0.01 * RH1) * SaturationPressure(Temp1In)
                    Tsat1 = Tsat(Pc1)
                    Pc2 = (0.01 * RH2) * SaturationPressure(Temp2In)

                    Omega1 = Omega(Pc1, AtmPressure)
                    Omega2 = Omega(Pc2, AtmPressure)
                    EnthalpyCond = Entalpi(Temp1In, Omega1)
                    Enthalpy1In = Entalpi(Temp1In, Omega1)
                    Enthalpy2In = Entalpi(Temp2In, Omega2)
                    ' Velocities are hourly volume flows divided by 3600 and by the open
                    ' cross-section.
                    Velocity1 = Flow1 / (3600 * FreeArea1 * Open1)
                    Velocity2 = Flow2 / (3600 * FreeArea2 * Open1)
                    Rho1 = AirDensity(AtmPressure, 0, Temp1In)
                    Rho2 = AirDensity(AtmPressure, 0, Temp2In)
                    ' The heat transfer area counts both faces of every row over the plate area
                    ' reduced by Rcm1 in each direction.
                    HeatArea = 2 * Rows * (Zc - Rcm1) * (Zm - Rcm1) * 1
                    MassFlow1 = Rho1 * Velocity1 * OpenArea1
                    MassFlow2 = Rho2 * Velocity2 * OpenArea2

                    ' T2Out starts at 200 so that the first convergence test sees a large change,
                    ' and T1Out starts at the inlet temperature.
                    CondFactor = 1
                    CondFactorNew = 0
                    OldT2Out = 0
                    T2Out = 200
                    T1Out = Temp1In
                    Iterations = 0
                    Balance = 0

                    ' The solve stops once more than four iterations have run and either T2Out
                    ' moved less than 0.001, the balance lies strictly between 99 and 101, or 400
                    ' iterations are reached.
                    While Not ((Abs(OldT2Out - T2Out) < 0.001 Or Balance > 99 And Balance < 101 Or Iterations = 400) And Iterations > 4)
                        Iterations += 1
                        OldT2Out = T2Out
                        CondOn = True

                        ' Below the dew point the condensation factor is relaxed, with only 1
                        ' percent of each new value taken, to keep the iteration stable.
                        If T1Out < Tsat1 And CondOn Then
                            Call condensationfactor(Temp1In, Temp2In, EnthalpyCond, T1Out, Omega1, Tsat1, TempMoisture, AtmPressure, CondFactorNew)
                            CondFactor = (0.99 * CondFactor) + (0.01 * CondFactorNew)
                        End If

                        TAvg1 = (T1Out + Temp1In) / 2
                        TAvg2 = (T2Out + Temp2In) / 2
                        Call AirFysData(TAvg1, Cp1, K1, Visc1)
                        Call AirFysData(TAvg2, Cp2, K2, Visc2)
                        Speed1 = Velocity1 * (TAvg1 + 273.15) / (Temp1In + 273.15) * CondFactor
                        Speed2 = Velocity2 * (TAvg2 + 273.15) / (Temp2In + 273.15)
                        Dens1 = AirDensity(AtmPressure, 0, TAvg1)
                        Dens2 = AirDensity(AtmPressure, 0, TAvg2)
                        Re1 = Reynoldsnumber(Speed1, Dh1, Dens1, Visc1)
                        Re2 = Reynoldsnumber(Speed2, Dh1, Dens2, Visc2)
                        Pr1 = Prandtlnumber(Cp1, Visc1, K1)
                        Pr2 = Prandtlnumber(Cp2, Visc2, K2)

                        Call HTUBE(Re1, Pr1, Dh1, Zc, Roughness, Pitch, Turbulator, Texts, Nu1, Exhaustchannel, Size)
                        Call HTUBE(Re2, Pr2, Dh2, Zm, Roughness, Pitch, Turbulator, Texts, Nu2, Exhaustchannel, Size)

                        Alpha1 = K1 * Nu1 / Dh1
                        Alpha2 = K2 * Nu2 / Dh2

                        For Pass = 1 To 2
                            Select Case RefNr
                                Case Is < 0
                                    Call Hmultifactor(Alpha1, eps, Fin1, FinWidth1, HEff1, HH)
                                Case 0
                                    Call Hmultifactor(Alpha2, eps, Fin2, FinWidth2, HEff2, HH)
                                Case Is > 0
                                    Call Hmultifactor(Alpha1, eps, Fin1, FinWidth1, HEff1, HH)
                                    Call Hmultifactor(Alpha2, eps, Fin2, FinWidth2, HEff2, HH)
                            End Select
                            ' U combines the two effective coefficients in series, 1/U = 1/HEff1 +
                            ' 1/HEff2, so 40 and 40 give 20.
                            U = HEff1 * HEff2 / (HEff1 + HEff2)
                            C1 = MassFlow1 * Cp1 * CondFactor
                            C2 = MassFlow2 * Cp2
                            NTU1 = HeatArea * U / (MassFlow1 * Cp1)
                            NTU2 = HeatArea * U / (MassFlow2 * Cp2)
                        Next Pass

                        ' The NTU values used afterwards come from these lines, where C1 includes
                        ' the condensation factor.
                        U = HEff1 * HEff2 / (HEff1 + HEff2)
                        NTU1 = HeatArea * U / C1
                        NTU2 = HeatArea * U / C2

                        ' A Crossflow result of 200 sets code 1200 and jumps to Level2, which
                        ' skips all outputs except VOUT(0).
                        Call Crossflow(Eff1Pass, Eff2Pass, NTU1, NTU2, CrossflowResult)
                        If CrossflowResult = 200 Then
                            ErrorCode = 1200
                            GoTo Level2
                        End If

                        E0 = 1.871398E-14
                        E1 = 0.012670983
                        E2 = -0.00328201
                        E3 = 4.5088167E-05
                        E4 = -8.071E-07
                        EffCorrection = 0
                        ' When EffInput is positive, a quartic in EffInput gives a percentage
                        ' change. It is applied directly to the smaller pass effectiveness and to
                        ' the larger one weighted by their ratio.
                        If EffInput > 0 Then
                            EffCorrection = -(E0 + E1 * EffInput + E2 * EffInput ^ 2 + E3 * EffInput ^ 3 + E4 * EffInput ^ 4)
                            If Eff1Pass <= Eff2Pass Then
                                Eff1Pass = (1 - EffCorrection * 0.01) * Eff1Pass
                                Eff2Pass *= 1 - EffCorrection * 0.01 * Eff2Pass / Eff1Pass
                            Else
                                Eff2Pass = (1 - EffCorrection * 0.01) * Eff2Pass
                                Eff1Pass *= 1 - EffCorrection * 0.01 * Eff1Pass / Eff2Pass
                            End If
                        End If

                        ' The capacity ratio is taken with the side of lower pass effectiveness as
                        ' numerator, and it is snapped to exactly 1 when within 0.001.
                        If Eff1Pass > Eff2Pass Then
                            CminCmax = C1 / C2
                        Else
                            CminCmax = C2 / C1
                        End If
                        If Abs(CminCmax - 1) < 0.001 Then CminCmax = 1

                        Call Crossflowmultitempeff(Passes, Eff1Pass, Eff2Pass, Temp1In, Temp2In, CminCmax, UnevenFactor, Eff1, Eff2, T1Out, T2Out, TempWall, TempMoisture)

                        Psat1Out = SaturationPressure(T1Out)
                        ' The outlet vapour pressure cannot exceed saturation at T1Out; the excess
                        ' becomes condensate.
                        If Psat1Out < Pc1 Then Pv1Out = Psat1Out Else Pv1Out = Pc1
                        Omega1Out = Omega(Pv1Out, AtmPressure)
                        Enthalpy1Out = Entalpi(T1Out, Omega1Out)
                        Enthalpy2Out = Entalpi(0.5 * (OldT2Out + T2Out), Omega2)
                        DeltaH1 = Enthalpy1In - Enthalpy1Out
                        DeltaH2 = Enthalpy2Out - Enthalpy2In
                        Q2Heat = MassFlow2 * DeltaH2
                        Q1Heat = MassFlow1 * DeltaH1
                        Condensate = MassFlow1 * 3600 * (Omega1 - Omega1Out)
                        CondHeat = Condensate * 4190 * TempWall / 3600 / 1000
                        ' Balance is 100 when side 1 heat plus condensation heat equals side 2
                        ' heat; 9.8 + 0.2 against 10 gives 100.
                        Balance = 100 - Abs(Q1Heat + CondHeat - Q2Heat) / Q2Heat * 100
                    End While

                    ' The loop continues only when there is condensate and inlet humidity above
                    ' 10.3 g/kg, or right after the dry run (N1 = 1). Otherwise outputs are
                    ' computed from the current solution.
                    If Not (Condensate <> 0 And Omega1 * 1000 > 10.3 Or N1 = 1) Then GoTo Results

                    N1 += 1
                    ' Before the dry run, the effectiveness and humidity of the humid solve are
                    ' stored, along with the humidity-ratio difference between the side 1 inlet
                    ' and saturated side 2 and the fit coefficients built from it.
                    If N1 = 1 Then
                        Eff2Dry = Eff2
                        Omega1Dry = Omega1
                        Pv1Dry = RH1 * SaturationPressure(Temp1In) / 100
                        X1 = Pv1Dry / (AtmPressure - Pv1Dry) * 0.622
                        Psat2 = SaturationPressure(Temp2In)
                        X2 = Psat2 / (AtmPressure - Psat2) * 0.622
                        DeltaX = X1 - X2
                        CoefA = 13.06 - 1944.7 * DeltaX + 83716 * DeltaX ^ 2
                        CoefB = -0.0131 + 16.46 * DeltaX + 5250 * DeltaX ^ 2
                    Else
                        ' A third pass through here (N1 = 3) goes straight to Results, so the wet
                        ' correction is attempted only once.
                        If N1 <> 2 Then GoTo Results
                        ' Size 600 with 4 mm channels uses the exponential fit in the dry-run
                        ' effectiveness; all other combinations use the drop-and-humidity fit.
                        If ExhaustchannelIn = 4 And Size = 600 Then
                            Eff2Wet = CoefA * (1 - Exp(-CoefB * Eff2))
                        Else
                            A0 = 38.637676
                            A1 = -0.22801807
                            A2 = -84162.756
                            B0 = -4.2916667
                            B1 = 0.41666667
                            ' Above 0.775 the effectiveness drop is held at 7 percentage points,
                            ' and above 0.0127 humidity the humidity factor is held at 1.
                            If Eff2 > 0.775 Then
                                EffDrop = 7
                            Else
                                EffDrop = A0 + A1 * (Eff2 * 100) + A2 / (Eff2 * 100) ^ 2
                            End If
                            If Omega1Dry > 0.0127 Then
                                HumFactor = 1
                            Else
                                HumFactor = B0 + B1 * (Omega1Dry * 1000)
                            End If
                            Eff2Wet = Eff2Dry - EffDrop * HumFactor / 100
                            If Exhaustchannel = 0.0025 And Size = 700 Then
                                Eff2Wet -= 0.008
                            End If
                        End If
                        ' The wet effectiveness is never allowed below the dry-run value.
                        If Eff2Wet < Eff2 Then Eff2Wet = Eff2
                        ' The correction is accepted, by leaving the loop, only when it lies below
                        ' the stored value and the dry-run effectiveness exceeds 0.58, or in the
                        ' 600/4 mm case with DeltaX above 0.005. Otherwise the loop solves again
                        ' with restored humidity.
                        If Eff2Wet < Eff2Dry And Eff2 > 0.58 Or Eff2Wet < Eff2Dry And DeltaX > 0.005 And ExhaustchannelIn = 4 And Size = 600 Then
                            Exit Do
                        End If
                    End If
                Loop

                ' This point is reached only through Exit Do. Eff2Wet drives T2Out, and side 1 is
                ' rebuilt from an energy balance through the dew point.
                Eff2 = Eff2Wet
                ' For example, 0.7 × (25 - 5) + 5 gives 19.
                T2Out = Eff2Wet * (Temp1In - Temp2In) + Temp2In
                Q2Heat = MassFlow2 * Cp2 * (T2Out - Temp2In) / 1000
                DewPoint = Tsat(Pv1Dry)
                X1 = SaturationPressure(DewPoint) / (AtmPressure - SaturationPressure(DewPoint)) * 0.622
                QSensible = MassFlow1 * Cp1 * (Temp1In - DewPoint) / 1000
                ' The latent part is whatever side 2 gains beyond cooling side 1 down to its dew
                ' point.
                QLatent = Q2Heat - QSensible
                HOut = Entalpi(DewPoint, X1) - QLatent / MassFlow1
                P0 = -5.7396715
                P1 = 0.63816295
                P2 = -0.0040155004
                P3 = 1.4229817E-05
                P4 = -1.9586542E-08
                ' The outlet temperature comes from fitted curves in HOut. Below 274 the
                ' pressure-dependent rational fit replaces the quartic whenever PressureBar is
                ' under its limit.
                If HOut < 274 Then
                    T1Out = P0 + P1 * HOut + P2 * HOut ^ 2 + P3 * HOut ^ 3 + P4 * HOut ^ 4
                    PressureBar = VIN(13) / 10000
                    If PressureBar < 10.1325 Then
                        R0 = -7.922198
                        R1 = 0.3534645
                        R2 = 0.4498953
                        R3 = 0.00482834
                        R4 = -0.04260213
                        T1Out = (R0 + R1 * HOut + R2 * PressureBar) / (1 + R3 * HOut + R4 * PressureBar)
                    End If
                Else
                    P0 = 12.219782
                    P1 = 171.73384
                    P2 = 100.44834
                    P3 = 0.86634636
                    T1Out = (P0 * P1 + P2 * HOut ^ P3) / (P1 + HOut ^ P3)
                End If
                Eff1 = (Temp1In - T1Out) / (Temp1In - Temp2In)
                ' This inverts the moist-air enthalpy relation h = 1.005·T + ω·(2500 + 1.86·T) for
                ' ω at the new outlet temperature.
                Omega1Out = (HOut - 1.005 * T1Out) / (2500 + 1.86 * T1Out)
                Condensate = MassFlow1 * 3600 * (Omega1Dry - Omega1Out)
                ' The inlet states are recomputed from RH1Start because the dry run left them at
                ' zero humidity.
                Pc1 = (0.01 * RH1Start) * SaturationPressure(Temp1In)
                Tsat1 = Tsat(Pc1)
                Omega1 = Omega(Pc1, AtmPressure)
                Enthalpy1In = Entalpi(Temp1In, Omega1)
Results:
                ' After the wet correction the recomputed T2Out is kept; otherwise the last two
                ' iterates are averaged.
                If N1 = 2 Then T2Out = T2Out Else T2Out = 0.5 * (OldT2Out + T2Out)

                Psat1Out = SaturationPressure(T1Out)
                If Psat1Out < Pc1 Then Pv1Out = Psat1Out Else Pv1Out = Pc1
                Omega1Out = Omega(Pv1Out, AtmPressure)
                Enthalpy1Out = Entalpi(T1Out, Omega1Out)
                Enthalpy2Out = Entalpi(T2Out, Omega2)
                DeltaH1 = Enthalpy1In - Enthalpy1Out
                DeltaH2 = Enthalpy2Out - Enthalpy2In
                Q2Heat = MassFlow2 * DeltaH2
                Q1Heat = MassFlow1 * DeltaH1
                Condensate = MassFlow1 * 3600 * (Omega1 - Omega1Out)
                CondHeat = Condensate * 4190 * TempWall / 3600 / 1000
                ' Here Balance is the percentage mismatch, so 0 means balanced, unlike the
                ' iteration test above.
                Balance = Abs(Q1Heat + CondHeat - Q2Heat) / Q2Heat * 100
                Speed1 /= CondFactor

                '*** Pressure drop calculation.
                Call Pdrop(Passes, Re1, Dens1, Speed1, Dh1, Visc1, Exhaustchannel, Dex, eps2s, Zc, Beta, Pitch, Roughness, Turbulator, Texts, FlowDir, Pdrop1)
                ' Side 2 passes Dex for both channel widths.
                Call Pdrop(Passes, Re2, Dens2, Speed2, Dh2, Visc2, Dex, Dex, eps2s, Zm, Beta, Pitch, Roughness, Turbulator, Texts, FlowDir, Pdrop2)

                ' These fixed 2 Pa additions apply only to the two listed size and channel
                ' combinations and the given pressure-drop ranges.
                If Size = 850 And Exhaustchannel = 0.002 Then
                    If (Pdrop1 > 80 Or Pdrop2 > 80) And (Pdrop1 < 210 Or Pdrop2 < 210) Then
                        Pdrop1 = Pdrop1 + 2
                        Pdrop2 = Pdrop2 + 2
                    End If
                End If
                If Size = 700 And Exhaustchannel = 0.0025 Then
                    If Pdrop1 > 250 Then Pdrop1 += 2
                    If Pdrop2 > 250 Then Pdrop2 += 2
                End If
                Pdrop1 = (0 + 0 * Passes) * Dens1 * Speed1 ^ 2 / 2 + Pdrop1
                Pdrop2 = (0 + 0 * Passes) * Dens2 * Speed2 ^ 2 / 2 + Pdrop2

                ' EffInput 50 gives 46 × 0.25 - 0.1 = 11.4 percent, so both drops are multiplied
                ' by 1.114.
                If EffInput > 0 Then
                    PlateFrac = EffInput / 100
                    PlattkorrPct = 46 * PlateFrac ^ 2 - 0.2 * PlateFrac
                    Plattkorr = 1 + PlattkorrPct / 100
                Else
                    Plattkorr = 1
                End If
                Pdrop1 *= Plattkorr
                Pdrop2 *= Plattkorr

                NewBypassWidth = 0
                ' The standard-density drops scale each side by its mean density over 1.2.
                Pdrop1Std = Pdrop1 * (Dens1 / 1.2)
                Pdrop2Std = Pdrop2 * (Dens2 / 1.2)

                NewBypassWidth = 0
                If RW = False Then
                    Call PdropBypass(Flow2 / 3600, Pdrop2, Rho2, Zc, NewBypassWidth, BypassCode)
                End If

                ' Only bypass codes with a final digit of 1 keep iterating; all others, including
                ' the reference pass with code 0, go to Eqend.
                If Not ((BypassCode = 1 Or BypassCode = 11 Or BypassCode = 101 Or BypassCode = 111 Or BypassCode = 1001 Or BypassCode = 1011 Or BypassCode = 1101 Or BypassCode = 1111) And Not RW) Then
                    GoTo Eqend
                End If

                ' The loop stops when the width changes by at most 4 percent of the active length
                ' in mm; 2380 mm allows 95.2 mm.
                If Not (Abs(BypassWidth - NewBypassWidth) / (ActiveLength * 1000) > 0.04) Then Exit Do
                ' Double-module codes use the raw width with a 100 mm floor; other codes add 20 mm
                ' and use a 120 mm floor. An unchanged width also stops the loop.
                If BypassCode = 11 Or BypassCode = 111 Or BypassCode = 1011 Or BypassCode = 1111 Then
                    BypassWidth = NewBypassWidth
                    If OldBypassWidth = BypassWidth Then Exit Do
                    OldBypassWidth = BypassWidth
                    If BypassWidth <= 100 Then BypassWidth = 100 : RW = True
                Else
                    BypassWidth = NewBypassWidth + 20
                    If OldBypassWidth = BypassWidth Then Exit Do
                    OldBypassWidth = BypassWidth
                    If BypassWidth <= 120 Then BypassWidth = 120 : RW = True
                End If
                ' Humidity is restored because the humidity loop may have left RH1 at 0.
                RH1 = RH1Start
            Loop
            ' This runs only after Exit Do from the bypass loop, not when Eqend is reached by the
            ' jump.
            NewBypassWidth = BypassWidth

Eqend:
            ' A pressure drop below the band minimum for the size (120, 80 or 50) sets code 1102
            ' without stopping the calculation.
            If Size >= 1200 AndAlso (Pdrop1 < 120 Or Pdrop2 < 120) Then ErrorCode = 1102
            If Size > 500 And Size < 1200 AndAlso (Pdrop1 < 80 Or Pdrop2 < 80) Then ErrorCode = 1102
            If Size <= 500 AndAlso (Pdrop1 < 50 Or Pdrop2 < 50) Then ErrorCode = 1102

            ' When VIN(14) is 1, the side with the lower inlet pressure in VIN(2) or VIN(6) gets
            ' its drop raised by the Diffpressure fraction, and the other side gets it lowered.
            If VIN(14) = 1 Then
                If VIN(2) < VIN(6) Then
                    Pdrop1 = (1 + Diffpressure(Abs(VIN(6) - VIN(2)), Exhaustchannel * 1000)) * Pdrop1
                    Pdrop2 = (1 - Diffpressure(Abs(VIN(6) - VIN(2)), Exhaustchannel * 1000)) * Pdrop2
                    Pdrop1Std = Pdrop1 * (Dens1 / 1.2)
                    Pdrop2Std = Pdrop2 * (Dens2 / 1.2)
                Else
                    Pdrop1 = (1 - Diffpressure(Abs(VIN(2) - VIN(6)), Exhaustchannel * 1000)) * Pdrop1
                    Pdrop2 = (1 + Diffpressure(Abs(VIN(2) - VIN(6)), Exhaustchannel * 1000)) * Pdrop2
                    Pdrop1Std = Pdrop1 * (Dens1 / 1.2)
                    Pdrop2Std = Pdrop2 * (Dens2 / 1.2)
                End If
            End If

            'Output values
            If Ch = False Then
                ' Face velocities are the volume flow per second over plate width in metres times
                ' active length.
                VOUT(39) = Flow1 / (CDbl(Mid(VVXName, 2)) / 1000 * ActiveLength * 3600)
                VOUT(40) = Flow2 / (CDbl(Mid(VVXName, 2)) / 1000 * ActiveLength * 3600)
                Flow1Save = Flow1
                Temp1Save = Temp1In
                ' The reciprocal factor and the multiplication by density return the flows to the
                ' units of VIN(1) and VIN(5).
                Flow1 = 1.0132499997084372 * (Flow1 / 3600) * AirDensity(AtmPressure, 0, Temp1In)
                Flow2 = 1.0132499997084372 * (Flow2 / 3600) * AirDensity(AtmPressure, 0, Temp2In)

                ' Dividing and multiplying by the same saturation pressure leaves the vapour
                ' pressure itself as the argument.
                Omega1OutFinal = Omega(Pv1Out / SaturationPressure(T1Out) * SaturationPressure(T1Out), AtmPressure)
                Omega2Out = Omega(Pc2 / SaturationPressure(T2Out) * SaturationPressure(T2Out), AtmPressure)

                ' Inputs 1 to 19 are echoed, and outlet pressures are the inlet pressures minus
                ' the drops.
                For Index = 1 To 19
                    VOUT(Index) = VIN(Index)
                Next
                VOUT(21) = Flow1
                VOUT(22) = VIN(2) - Pdrop1
                VOUT(23) = T1Out
                VOUT(24) = Omega1OutFinal
                VOUT(25) = Flow2
                VOUT(26) = VIN(6) - Pdrop2
                VOUT(27) = T2Out
                VOUT(28) = Omega2Out
                VOUT(29) = Q2Heat * 1000
                VOUT(31) = Condensate
                VOUT(32) = Eff1
                VOUT(33) = Eff2
                VOUT(34) = Round(Tsat1, 2)
                VOUT(35) = BypassWidth / 1000
                VOUT(37) = Velocity1
                VOUT(38) = Velocity2
                VOUT(43) = VIN(2) - Pdrop1Std
                VOUT(44) = VIN(6) - Pdrop2Std
            Else
                ' The reference effectiveness is stored only if the first pass produced
                ' condensate.
                If VOUT(31) <> 0 Then
                    VOUT(41) = Eff1
                    VOUT(42) = Eff2
                End If

                ' The effectiveness class is computed only when the first-pass output flows agree
                ' to three decimals. It uses the saved first-pass flow and temperature with this
                ' pass's efficiency and drops.
                If FormatNumber(VOUT(21), 3) = FormatNumber(VOUT(25), 3) Then VOUT(45) = EffectivenessClass(Flow1Save, Temp1Save, Eff1, Pdrop2, Pdrop1, Q2Heat, VIN(13))
            End If
            ' A reference pass follows only when the first pass had condensate or the
            ' balanced-flow case applies; it runs with Ch set and bypass disabled.
            If Not (Condensate <> 0 Or FormatNumber(VOUT(21), 3) = FormatNumber(VOUT(25), 3) And Not Ch) Then Exit Do
            Ch = True
            BypassCode = 0
        Loop

        'Control of output values
        If Truncate(CalculationHelper.KgToRH(VOUT(23), VOUT(24), VIN(13))) > 100 Then
            VOUT(0) = 51 'Relative humidity is higher than 100%.
            Exit Sub
        End If
        ' Truncate drops the fraction, so 100.9 percent passes and only 101 or more sets code 51.
        ' On these returns VOUT(0) is 51 and ErrorCode is not written.
        If Truncate(CalculationHelper.KgToRH(VOUT(27), VOUT(28), VIN(13))) > 100 Then
            VOUT(0) = 51 'Relative humidity is higher than 100%.
            Exit Sub
        End If
Level2:
        ' ErrorCode is 0 unless 1102 or 1200 was set; the 1200 case arrives here directly from the
        ' Crossflow check.
        VOUT(0) = ErrorCode

    End Sub

End Class
