' Sizes one plate heat-exchanger case. Plate checks the plate size and channel height against
' fixed lists, converts the VIN inputs, then finds outlet temperatures, condensate, pressure drops
' and bypass width and writes them into VOUT. Control runs through three nested loops: an outer
' loop resizes the bypass until its width settles, a middle loop may rerun the thermal solution
' with a dry hot inlet and then correct it for condensation, and an inner loop iterates the outlet
' temperatures to convergence. Helpers from the rest of the partial class supply air properties,
' psychrometrics, heat-transfer and pressure-drop correlations. The class field VVXName is set
' here and read back to recover the size for the face-velocity outputs, and VOUT(0) carries the
' design code on every exit.
Partial Public Class PlateHeatExchanger
    ''' <summary>
    ''' VIN is read by index: flows, pressures, temperatures and humidities for both sides, width,
    ''' passes, bypass code, total pressure, a pressure-difference flag and an unevenness value.
    ''' VOUT is filled by index. Size is the plate size and Exhaustchannel the channel height, later
    ''' scaled by 0.001.
    ''' </summary>
    Public Sub Plate(ByVal VIN() As Double, ByVal Size As Double, ByVal Exhaustchannel As Double, ByVal VOUT() As Double)
        '************** Design Code *****************
        '1100   Wrong input on Size
        '1101   Wrong input on channelheigt
        '1102   Pressure is to low
        '1200   Program does not work correct
        ' ***** Declaration dimension *****
        Dim Fault As Integer
        Dim i As Integer
        'performs input check
        If Size <> 500 And Size <> 600 And Size <> 700 And Size <> 750 And Size <> 850 And Size <> 1000 And Size <> 1200 And Size <> 1400 And Size <> 1500 And Size <> 1700 And Size <> 2000 And Size <> 2250 And Size <> 2550 And Size <> 3000 Then
            Fault = 1100
        ElseIf Exhaustchannel <> 2 And Exhaustchannel <> 2.5 And Exhaustchannel <> 3 And Exhaustchannel <> 4 And Exhaustchannel <> 5 And Exhaustchannel <> 6 Then
            Fault = 1101
        Else
            ' Valid input jumps past the early return to the design code label.
            GoTo 1
        End If

        ' On invalid input only VOUT(0) is written, and every other VOUT entry keeps what the
        ' caller put there.
        VOUT(0) = Fault
        Return
1:          'execute design code

        ' With EccMode False the inputs come from VIN; the Else branches below and the EccMode
        ' output branch at the end apply only when it is True.
        Dim EccMode As Boolean
        Dim FlowType As Integer
        Dim K As Integer = 0
        Dim Turbulator As String = Nothing
        Dim WallConductivity, Beta, Wall As Double
        Dim Modules As Integer
        Dim LengthHot, LengthCold, ChannelCold, FinWidthHot, FinWidthCold, Roughness, Pitch, FrameWidth As Double
        Dim FlowHot, FlowCold, TempHotIn, TempColdIn, HumidityHot, HumidityCold As Double
        Dim Width, Frames, TotalPressure, BypassCode As Double
        Dim Passes, Uneven As Integer
        Dim StagType As Integer
        Dim FinThickness As Double
        Dim BypassWidth, BypassWidthOld, BypassWidthNew As Double
        Dim BypassFixed As Boolean
        Dim NetWidth As Double
        Dim Channels As Integer
        Dim EdgeHeat, EdgeFlow As Double
        Dim AreaHot, AreaCold, FinShare, FinHot, FinCold As Double
        Dim DiameterHot, DiameterCold As Double
        Dim FreeShareHot, FreeShareCold, FreeAreaHot, FreeAreaCold As Double
        Dim CorrectionStep As Integer
        Dim HumidityHotSaved As Double
        Dim VaporPressureHot, DewPointHot, VaporPressureCold As Double
        Dim OmegaHot, OmegaCold As Double
        Dim EnthalpyHotIn, EnthalpyHot, EnthalpyColdIn As Double
        Dim VelocityHot, VelocityCold As Double
        Dim DensityHotIn, DensityColdIn As Double
        Dim HeatArea, MassFlowHot, MassFlowCold As Double
        Dim CondFactor, CondFactorNew As Double
        Dim TempColdOutOld, TempColdOut, TempHotOut As Double
        Dim iteration As Integer
        Dim Balance As Double
        Dim Condensation As Boolean
        Dim TempWall, TempMoister, RedFactorUneven As Double
        Dim TempHotMean, TempColdMean As Double
        Dim SpecHeatHot, ConductivityHot, ViscosityHot As Double
        Dim SpecHeatCold, ConductivityCold, ViscosityCold As Double
        Dim SpeedHot, SpeedCold, DensityHot, DensityCold As Double
        Dim ReHot, ReCold, PrHot, PrCold As Double
        Dim NuHot, NuCold, AlfaHot, AlfaCold, AlfaFinHot, AlfaFinCold As Double
        Dim Repeat As Integer
        Dim KValue, CapacityHot, CapacityCold As Single
        Dim NtuHot, NtuCold, EffPassHot, EffPassCold As Double
        Dim CrossflowFault As Integer
        Dim UnevenA, UnevenB, UnevenC, UnevenD, UnevenE, UnevenLoss As Double
        Dim CapacityRatio As Double
        Dim EffectivenessHot, EffectivenessCold As Double
        Dim SatPressureHotOut, VaporPressureHotOut, OmegaHotOut, EnthalpyHotOut, EnthalpyColdOut As Double
        Dim DeltaEnthalpyHot, DeltaEnthalpyCold, PowerHot, PowerCold As Double
        Dim Condensate, CondensatePower As Double
        Dim EffectivenessColdDry, OmegaHotDry, VaporPressureHotDry, OmegaSat, SatPressureCold, OmegaSatCold, OmegaDiff, FactorA, FactorB As Double
        Dim EffectivenessColdNew, DewPoint, PowerDry, PowerLatent, EnthalpyHotOutNew As Double
        Dim CoefA, CoefB, CoefC, CoefD, CoefE As Double
        Dim CorrA, CorrB, CorrC, OmegaA, OmegaB, Reduction, OmegaFactor As Double
        Dim PressureDropHot, PressureDropCold, PressureDropHotStd, PressureDropColdStd As Double
        Dim UnevenShare, UnevenIncrease, UnevenFactor As Double
        Dim FlowHotIn, TempHotInSaved As Double
        Dim OmegaHotOutFinal, OmegaColdOut As Double
        Dim Texts(150) As String

        EccMode = False
        ' FlowType 5 selects StagType 0 and a fin thickness of twice the wall in the chains below,
        ' and K = 1 makes the fin-factor step treat both sides.
        FlowType = 5
        K = 1
        WallConductivity = 180
        Turbulator = "E"
        Beta = 20
        Wall = 0.13
        ' The module count sets how much length the module joints take. Size 1200 gives 2 modules
        ' and a plate length of (1200 - 20) / 1000 = 1.18 m, used for both flow directions.
        If Size <= 1000 Then
            Modules = 1
        End If
        If Size > 1000 And Size <= 2000 Then
            Modules = 2
        End If
        If Size > 2000 And Size <= 3000 Then
            Modules = 3
        End If
        LengthCold = (Size - Modules * 10) / 1000
        LengthHot = LengthCold
        ChannelCold = Exhaustchannel
        FinWidthCold = 40
        FinWidthHot = 40
        Roughness = 0.0005
        Pitch = 2.75
        FrameWidth = 20
        ' In EccMode the channel heights are multiplied by 1000 so the later 0.001 scaling leaves
        ' them as given, and the inlet temperatures and humidities take fixed values.
        FlowHot = VIN(1)
        TempHotIn = VIN(3)
        If Not EccMode Then
            HumidityHot = VIN(4)
        Else
            HumidityHot = 0
            Exhaustchannel = Exhaustchannel * 1000
            TempHotIn = 25
        End If
        FlowCold = VIN(5)
        TempColdIn = VIN(7)
        If Not EccMode Then
            HumidityCold = VIN(8)
        Else
            HumidityCold = 0
            ChannelCold = ChannelCold * 1000
            TempColdIn = 5
        End If
        ' Width arrives in metres and is held in millimetres for the frame count and bypass sums.
        Width = VIN(9) * 1000
        Passes = CInt(VIN(10))
        BypassCode = VIN(11)
        Frames = 1
        TotalPressure = VIN(13)
        Uneven = CInt(VIN(15))
        '************* VVX name ************
        VVXName = "H" & CStr(Size)
        ' Divides by dry-air density at inlet temperature and multiplies by 3600, giving per-hour
        ' volume flows, which the velocity step later divides by 3600 and an area. The leading
        ' factor is reversed near the end by 1.01325, since the two multiply to about 1.
        FlowHot = 0.986923267 * FlowHot * 3600 / AirDensity(TotalPressure, 0, TempHotIn)
        FlowCold = 0.986923267 * FlowCold * 3600 / AirDensity(TotalPressure, 0, TempColdIn)
        ' Re-expresses each humidity input as relative humidity in percent, vapour pressure over
        ' saturation pressure times 100. The middle loop multiplies by 0.01 and the saturation
        ' pressure again to get the vapour pressure back.
        HumidityHot = WaterPressure(HumidityHot, TotalPressure) / SaturationPressure(TempHotIn) * 100
        HumidityCold = WaterPressure(HumidityCold, TotalPressure) / SaturationPressure(TempColdIn) * 100
        ' Converts channel heights, wall and fin widths to metres. A 2 mm channel and the 0.13 mm
        ' wall become 0.002 and 0.00013.
        Exhaustchannel = 0.001 * Exhaustchannel
        ChannelCold = 0.001 * ChannelCold
        Wall = 0.001 * Wall
        FinWidthHot = 0.001 * FinWidthHot
        FinWidthCold = 0.001 * FinWidthCold
        ' Converts the angle from degrees to radians for Pdrop, so 20 becomes about 0.349.
        Beta = Beta / 180 * 3.14159
        If FlowType = 1 Then
            StagType = 0
        End If
        If FlowType = 2 Then
            StagType = 1
            K = 1
        End If
        If FlowType = 3 Then
            StagType = 2
            K = 1
        End If
        If FlowType = 4 Then
            StagType = 0
        End If
        If FlowType = 5 Then
            StagType = 0
        End If
        If FlowType = 1 Then
            FinThickness = 2 * Wall
        Else
            FinThickness = Wall
        End If
        ' Runs after the general check, so FlowType 5 ends with twice the wall thickness, as
        ' FlowType 1 does.
        If FlowType = 5 Then
            FinThickness = 2 * Wall
        End If
        ' The bypass width is in millimetres and starts at 0. BypassWidthOld lets the outer loop
        ' stop when two successive widths are equal.
        BypassWidth = 0
        BypassWidthOld = 0
        ' Outer loop: each pass sizes the core for the current bypass width, solves heat transfer
        ' and pressure drop, then asks PdropBypass for a new width.
        Do
            ' One frame per started 1000 mm of width for size 500 and per 1200 mm otherwise. A
            ' 1500 mm width gives 2 frames, doubled to 4 for the bypass codes ending in 11.
            If Size = 500 Then
                Frames = Math.Ceiling(Width / 1000)
            Else
                Frames = Math.Ceiling(Width / 1200)
            End If
            If BypassCode = 11 Or BypassCode = 111 Or BypassCode = 1011 Or BypassCode = 1111 Then
                Frames = Frames * 2
            End If
            ' Net width in metres after the frame strips and the bypass. 1500 mm with 2 frames and
            ' no bypass gives 1.5 - 0.08 = 1.42 m.
            NetWidth = Width / 1000 - 2 * Frames * FrameWidth * 0.001 - BypassWidth / 1000
            ' The cold channel takes the hot channel's height on every pass, so both sides have
            ' equal height.
            ChannelCold = Exhaustchannel
            ' Each pair is one hot and one cold channel plus two walls, and Int drops the
            ' fraction. For example, 1.42 / (0.002 + 0.002 + 0.00026) = 333.3 gives 333 pairs.
            Channels = CInt(Int(NetWidth / (Exhaustchannel + ChannelCold + 2 * Wall)))
            EdgeHeat = 0
            EdgeFlow = 0
            ' Later checks overwrite earlier ones, so the shortest matching band wins. A 1.18 m
            ' length is under 2 but not under 1, giving 0.035 and 0.05.
            If LengthHot < 3 Then
                EdgeHeat = 0.05
                EdgeFlow = 0.075
            End If
            If LengthHot < 2 Then
                EdgeHeat = 0.035
                EdgeFlow = 0.05
            End If
            If LengthHot < 1 Then
                EdgeHeat = 0.017
                EdgeFlow = 0.025
            End If
            If LengthHot < 0.85 Then
                EdgeHeat = 0.017
                EdgeFlow = 0.025
            End If
            If LengthHot < 0.45 Then
                EdgeHeat = 0.01
                EdgeFlow = 0.017
            End If
            ' Frontal area per side is pairs times length less the flow edge times channel height.
            ' The free areas below remove the 10% fin share.
            AreaHot = Channels * (LengthCold - EdgeFlow) * Exhaustchannel
            AreaCold = Channels * (LengthHot - EdgeFlow) * ChannelCold
            FinShare = 0.1
            FinHot = 0
            FinCold = 0
            ' The fin values are zeroed first and passed in with the channel height and fin width.
            ' The hydraulic diameters come back in DiameterHot and DiameterCold.
            Hyddiameter(1, Exhaustchannel, FinWidthHot, FinHot, DiameterHot)
            Hyddiameter(1, ChannelCold, FinWidthCold, FinCold, DiameterCold)
            FreeShareHot = 1 - FinShare
            FreeShareCold = 1 - FinShare
            FreeAreaHot = AreaHot * FreeShareHot
            FreeAreaCold = AreaCold * FreeShareCold
            ' Middle loop: pass 0 is the normal humid solve. A condensation correction may set
            ' step 1 to rerun it with the hot inlet dry, then step 2 to restore humidity and
            ' correct the result. Any pass without Continue Do leaves through the Exit Do at its
            ' end, so there are at most three passes.
            CorrectionStep = 0
            Do
                ' Step 1 keeps the real hot humidity in HumidityHotSaved before zeroing it, and
                ' step 2 puts it back, so the dry rerun never loses the input.
                If CorrectionStep = 1 Then
                    HumidityHotSaved = HumidityHot
                    HumidityHot = 0
                End If
                If CorrectionStep = 2 Then
                    HumidityHot = HumidityHotSaved
                End If
                ' The inlet vapour pressures, dew point, humidity ratios and enthalpies follow
                ' from the current humidity, so they are rebuilt on every middle-loop pass.
                VaporPressureHot = 0.01 * HumidityHot * SaturationPressure(TempHotIn)
                DewPointHot = Tsat(VaporPressureHot)
                VaporPressureCold = 0.01 * HumidityCold * SaturationPressure(TempColdIn)
                OmegaHot = Omega(VaporPressureHot, TotalPressure)
                OmegaCold = Omega(VaporPressureCold, TotalPressure)
                EnthalpyHotIn = Entalpi(TempHotIn, OmegaHot)
                ' EnthalpyHot starts equal to EnthalpyHotIn, but it is the one used in the hot
                ' enthalpy difference and the one reset after a correction.
                EnthalpyHot = Entalpi(TempHotIn, OmegaHot)
                EnthalpyColdIn = Entalpi(TempColdIn, OmegaCold)
                VelocityHot = FlowHot / (3600 * AreaHot * FreeShareHot)
                VelocityCold = FlowCold / (3600 * AreaCold * FreeShareHot)
                DensityHotIn = AirDensity(TotalPressure, 0, TempHotIn)
                DensityColdIn = AirDensity(TotalPressure, 0, TempColdIn)
                ' Counts both faces of each pair over the length less the heat edge in both
                ' directions: 2 × 333 × 1.145 × 1.145 ≈ 873.
                HeatArea = 2 * Channels * (LengthHot - EdgeHeat) * (LengthCold - EdgeHeat) * 1
                ' Mass flows use dry-air density at inlet temperature times velocity times free
                ' area.
                MassFlowHot = DensityHotIn * VelocityHot * FreeAreaHot
                MassFlowCold = DensityColdIn * VelocityCold * FreeAreaCold
                ' The cold outlet starts 200 away from its previous value, so the first iterations
                ' cannot stop on the change test. The hot outlet starts at the inlet, so the first
                ' dew-point test uses the inlet temperature.
                CondFactor = 1
                CondFactorNew = 0
                TempColdOutOld = 0
                TempColdOut = 200
                TempHotOut = TempHotIn
                iteration = 0
                Balance = 0
                ' And binds tighter than Or. The loop stops once the cold outlet changes by less
                ' than 0.001, the balance lies between 99 and 101, or 400 iterations are reached,
                ' and in each case only after at least 5 iterations.
                Do Until (Math.Abs(TempColdOutOld - TempColdOut) < 0.001 Or Balance > 99 And Balance < 101 Or iteration = 400) And iteration > 4
                    iteration = iteration + 1
                    TempColdOutOld = TempColdOut
                    Condensation = True
                    ' Condensation is True on every pass, so the factor updates whenever the hot
                    ' outlet is below the hot dew point. The 0.99/0.01 blend moves CondFactor only
                    ' 1% of the gap to the new value per iteration.
                    If TempHotOut < DewPointHot And Condensation Then
                        condensationfactor(TempHotIn, TempColdIn, EnthalpyHotIn, TempHotOut, OmegaHot, DewPointHot, TempMoister, TotalPressure, CondFactorNew)
                        CondFactor = 0.99 * CondFactor + 0.01 * CondFactorNew
                    End If
                    ' Properties are taken at the mean of inlet and current outlet, so they change
                    ' as the outlets converge.
                    TempHotMean = (TempHotOut + TempHotIn) / 2
                    TempColdMean = (TempColdOut + TempColdIn) / 2
                    AirFysData(TempHotMean, SpecHeatHot, ConductivityHot, ViscosityHot)
                    AirFysData(TempColdMean, SpecHeatCold, ConductivityCold, ViscosityCold)
                    ' Velocities scale with absolute temperature relative to the inlet. The hot
                    ' one is also multiplied by CondFactor, which is divided out again before the
                    ' pressure drop.
                    SpeedHot = VelocityHot * (TempHotMean + 273.15) / (TempHotIn + 273.15) * CondFactor
                    SpeedCold = VelocityCold * (TempColdMean + 273.15) / (TempColdIn + 273.15)
                    DensityHot = AirDensity(TotalPressure, 0, TempHotMean)
                    DensityCold = AirDensity(TotalPressure, 0, TempColdMean)
                    ReHot = Reynoldsnumber(SpeedHot, DiameterHot, DensityHot, ViscosityHot)
                    ReCold = Reynoldsnumber(SpeedCold, DiameterHot, DensityCold, ViscosityCold)
                    PrHot = Prandtlnumber(SpecHeatHot, ViscosityHot, ConductivityHot)
                    PrCold = Prandtlnumber(SpecHeatCold, ViscosityCold, ConductivityCold)
                    ' HTUBE returns the Nusselt numbers, and each film coefficient is conductivity
                    ' times Nusselt over hydraulic diameter.
                    HTUBE(ReHot, PrHot, DiameterHot, LengthHot, Roughness, Pitch, Turbulator, Texts, NuHot, Exhaustchannel, Size)
                    HTUBE(ReCold, PrCold, DiameterCold, LengthCold, Roughness, Pitch, Turbulator, Texts, NuCold, Exhaustchannel, Size)
                    AlfaHot = ConductivityHot * NuHot / DiameterHot
                    AlfaCold = ConductivityCold * NuCold / DiameterCold
                    ' A K above 0 fin-corrects both sides, below 0 only the hot side, and 0 only
                    ' the cold side.
                    For Repeat = 1 To 2
                        Select Case K
                            Case Is < 0
                                Hmultifactor(AlfaHot, FinThickness, FinHot, FinWidthHot, AlfaFinHot, WallConductivity)
                            Case 0
                                Hmultifactor(AlfaCold, FinThickness, FinCold, FinWidthCold, AlfaFinCold, WallConductivity)
                            Case Is > 0
                                Hmultifactor(AlfaHot, FinThickness, FinHot, FinWidthHot, AlfaFinHot, WallConductivity)
                                Hmultifactor(AlfaCold, FinThickness, FinCold, FinWidthCold, AlfaFinCold, WallConductivity)
                        End Select
                        ' The overall coefficient treats the two film coefficients in series: 50
                        ' and 50 give 50 × 50 / 100 = 25.
                        KValue = CSng(AlfaFinHot * AlfaFinCold / (AlfaFinHot + AlfaFinCold))
                        ' The hot capacity includes CondFactor, so condensation raises it. The NTU
                        ' values passed to Crossflow use these capacities.
                        CapacityHot = CSng(MassFlowHot * SpecHeatHot * CondFactor)
                        CapacityCold = CSng(MassFlowCold * SpecHeatCold)
                        NtuHot = HeatArea * KValue / (MassFlowHot * SpecHeatHot)
                        NtuCold = HeatArea * KValue / (MassFlowCold * SpecHeatCold)
                    Next
                    KValue = CSng(AlfaFinHot * AlfaFinCold / (AlfaFinHot + AlfaFinCold))
                    NtuHot = HeatArea * KValue / CapacityHot
                    NtuCold = HeatArea * KValue / CapacityCold
                    ' Crossflow gives each side's single-pass effectiveness. Its fault 200 ends
                    ' the run with design code 1200 and no other outputs.
                    Crossflow(EffPassHot, EffPassCold, NtuHot, NtuCold, CrossflowFault)
                    If CrossflowFault = 200 Then
                        Fault = 1200
                        VOUT(0) = Fault
                        Return
                    End If
                    UnevenA = 1.871398E-14
                    UnevenB = 0.012670983
                    UnevenC = -0.00328201
                    UnevenD = 4.5088167E-05
                    UnevenE = -8.071E-07
                    UnevenLoss = 0
                    ' Unevenness lowers the smaller pass effectiveness by the polynomial loss in
                    ' percent and the other by the loss scaled with their ratio. Uneven 10 gives a
                    ' loss of about 0.164%, so that effectiveness is multiplied by about 0.998.
                    If Uneven > 0 Then
                        UnevenLoss = -(UnevenA + UnevenB * Uneven + UnevenC * Uneven ^ 2 + UnevenD * Uneven ^ 3 + UnevenE * Uneven ^ 4)
                        If EffPassHot <= EffPassCold Then
                            EffPassHot = (1 - UnevenLoss * 0.01) * EffPassHot
                            EffPassCold = EffPassCold * (1 - UnevenLoss * 0.01 * EffPassCold / EffPassHot)
                        Else
                            EffPassCold = (1 - UnevenLoss * 0.01) * EffPassCold
                            EffPassHot = EffPassHot * (1 - UnevenLoss * 0.01 * EffPassHot / EffPassCold)
                        End If
                    End If
                    ' The ratio is oriented by the side with the larger pass effectiveness. Values
                    ' within 0.001 of 1, such as 1.0004, are set to exactly 1.
                    If EffPassHot > EffPassCold Then
                        CapacityRatio = CapacityHot / CapacityCold
                    Else
                        CapacityRatio = CapacityCold / CapacityHot
                    End If
                    If Math.Abs(CapacityRatio - 1) < 0.001 Then
                        CapacityRatio = 1
                    End If
                    ' Combines the passes and returns overall effectivenesses, both outlet
                    ' temperatures, and the wall and moisture temperatures that the condensation
                    ' factor uses next iteration.
                    Crossflowmultitempeff(Passes, EffPassHot, EffPassCold, TempHotIn, TempColdIn, CapacityRatio, RedFactorUneven, EffectivenessHot, EffectivenessCold, TempHotOut, TempColdOut, TempWall, TempMoister)
                    ' The outlet vapour pressure is capped at saturation at the hot outlet
                    ' temperature, so any excess shows up as condensate.
                    SatPressureHotOut = SaturationPressure(TempHotOut)
                    If SatPressureHotOut < VaporPressureHot Then
                        VaporPressureHotOut = SatPressureHotOut
                    Else
                        VaporPressureHotOut = VaporPressureHot
                    End If
                    OmegaHotOut = Omega(VaporPressureHotOut, TotalPressure)
                    EnthalpyHotOut = Entalpi(TempHotOut, OmegaHotOut)
                    ' Uses the mean of the last two cold outlet iterates, which softens swings
                    ' between iterations.
                    EnthalpyColdOut = Entalpi(0.5 * (TempColdOutOld + TempColdOut), OmegaCold)
                    DeltaEnthalpyHot = EnthalpyHot - EnthalpyHotOut
                    DeltaEnthalpyCold = EnthalpyColdOut - EnthalpyColdIn
                    PowerCold = MassFlowCold * DeltaEnthalpyCold
                    PowerHot = MassFlowHot * DeltaEnthalpyHot
                    ' Condensate per hour is hot mass flow times 3600 times the humidity-ratio
                    ' drop. Its heat is added to the hot side in the balance.
                    Condensate = MassFlowHot * 3600 * (OmegaHot - OmegaHotOut)
                    CondensatePower = Condensate * 4190 * TempWall / 3600 / 1000
                    ' Balance is 100 minus the percentage mismatch. Hot 10, condensate 0.2 and
                    ' cold 10 give 100 - 2 = 98, which is outside the 99 to 101 stop band.
                    Balance = 100 - Math.Abs(PowerHot + CondensatePower - PowerCold) / PowerCold * 100
                Loop

                ' Used only for size 850 with a 2 mm channel. It starts when the humid pass gives
                ' condensate and is re-entered after the dry rerun because the step is then 1.
                If Size = 850 And Exhaustchannel = 0.002 AndAlso (Condensate <> 0 Or CorrectionStep = 1) Then
                    CorrectionStep = CorrectionStep + 1
                    If CorrectionStep = 1 Then
                        ' EffectivenessColdDry holds the cold effectiveness of the first, humid
                        ' pass. The real inlet vapour pressure is saved here, before the next pass
                        ' zeroes the humidity.
                        EffectivenessColdDry = EffectivenessCold
                        OmegaHotDry = OmegaHot
                        VaporPressureHotDry = HumidityHot * SaturationPressure(TempHotIn) / 100
                        OmegaSat = VaporPressureHotDry / (TotalPressure - VaporPressureHotDry) * 0.622
                        SatPressureCold = SaturationPressure(TempColdIn)
                        OmegaSatCold = SatPressureCold / (TotalPressure - SatPressureCold) * 0.622
                        OmegaDiff = OmegaSat - OmegaSatCold
                        ' FactorA and FactorB are fits in the gap between the hot inlet humidity
                        ' ratio and that of saturated air at the cold inlet temperature.
                        FactorA = 13.06 - 1944.7 * OmegaDiff + 83716 * OmegaDiff ^ 2
                        FactorB = -0.0131 + 16.46 * OmegaDiff + 5250 * OmegaDiff ^ 2
                        Continue Do
                    End If
                    If CorrectionStep = 2 Then
                        ' Applies the exponential fit to the dry-run effectiveness and never goes
                        ' below it.
                        EffectivenessColdNew = FactorA * (1 - Math.Exp(-FactorB * EffectivenessCold))
                        If EffectivenessColdNew < EffectivenessCold Then
                            EffectivenessColdNew = EffectivenessCold
                        End If
                        ' Unless the corrected value is below the humid-pass value and OmegaDiff
                        ' exceeds 0.005, the middle loop reruns with humidity restored. The step
                        ' then moves to 3 or stays at 2, neither branch matches, and the plain
                        ' humid result stands.
                        If Not (EffectivenessColdNew < EffectivenessColdDry And OmegaDiff > 0.005) Then
                            Continue Do
                        End If
                        EffectivenessCold = EffectivenessColdNew
                        ' Once accepted, the cold outlet follows from the corrected effectiveness.
                        ' The hot side is rebuilt from the dew point: the sensible part cools the
                        ' hot air to the dew point, and the rest of the cold power comes off as
                        ' latent enthalpy.
                        TempColdOut = EffectivenessColdNew * (TempHotIn - TempColdIn) + TempColdIn
                        PowerCold = MassFlowCold * SpecHeatCold * (TempColdOut - TempColdIn) / 1000
                        DewPoint = Tsat(VaporPressureHotDry)
                        OmegaSat = SaturationPressure(DewPoint) / (TotalPressure - SaturationPressure(DewPoint)) * 0.622
                        PowerDry = MassFlowHot * SpecHeatHot * (TempHotIn - DewPoint) / 1000
                        PowerLatent = PowerCold - PowerDry
                        EnthalpyHotOutNew = Entalpi(DewPoint, OmegaSat) - PowerLatent / MassFlowHot
                        CoefA = -5.7396715
                        CoefB = 0.63816295
                        CoefC = -0.0040155004
                        CoefD = 1.4229817E-05
                        CoefE = -1.9586542E-08
                        ' Fitted temperature from enthalpy: a quartic below 274 and a rational
                        ' form above. The coefficient names are reused.
                        If EnthalpyHotOutNew < 274 Then
                            TempHotOut = CoefA + CoefB * EnthalpyHotOutNew + CoefC * EnthalpyHotOutNew ^ 2 + CoefD * EnthalpyHotOutNew ^ 3 + CoefE * EnthalpyHotOutNew ^ 4
                        Else
                            CoefA = 12.219782
                            CoefB = 171.73384
                            CoefC = 100.44834
                            CoefD = 0.86634636
                            TempHotOut = (CoefA * CoefB + CoefC * EnthalpyHotOutNew ^ CoefD) / (CoefB + EnthalpyHotOutNew ^ CoefD)
                        End If
                        EffectivenessHot = (TempHotIn - TempHotOut) / (TempHotIn - TempColdIn)
                        ' Inverts the moist-air relation h = 1.005 T + ω (2500 + 1.86 T) for the
                        ' outlet humidity ratio.
                        OmegaHotOut = (EnthalpyHotOutNew - 1.005 * TempHotOut) / (2500 + 1.86 * TempHotOut)
                        ' Condensate is measured from the saved inlet humidity ratio. The hot
                        ' inlet state is then restored, so the code after the middle loop sees the
                        ' real humidity.
                        Condensate = MassFlowHot * 3600 * (OmegaHotDry - OmegaHotOut)
                        HumidityHot = HumidityHotSaved
                        VaporPressureHot = 0.01 * HumidityHotSaved * SaturationPressure(TempHotIn)
                        DewPointHot = Tsat(VaporPressureHot)
                        OmegaHot = Omega(VaporPressureHot, TotalPressure)
                        EnthalpyHot = Entalpi(TempHotIn, OmegaHot)
                    End If
                End If

                ' General correction for all other size and channel pairs. It starts only with
                ' condensate and OmegaHot × 1000 above 10.3, and is re-entered after the dry rerun
                ' because the step is then 1.
                If (Size <> 850 Or Exhaustchannel <> 0.002) AndAlso (Condensate <> 0 And OmegaHot * 1000 > 10.3 Or CorrectionStep = 1) Then
                    CorrectionStep = CorrectionStep + 1
                    If CorrectionStep = 1 Then
                        EffectivenessColdDry = EffectivenessCold
                        OmegaHotDry = OmegaHot
                        VaporPressureHotDry = HumidityHot * SaturationPressure(TempHotIn) / 100
                        OmegaSat = VaporPressureHotDry / (TotalPressure - VaporPressureHotDry) * 0.622
                        Continue Do
                    ElseIf CorrectionStep = 2 Then
                        CorrA = 38.637676
                        CorrB = -0.22801807
                        CorrC = -84162.756
                        OmegaA = -4.2916667
                        OmegaB = 0.41666667
                        ' The reduction, in percentage points, comes from the dry-run cold
                        ' effectiveness. Above 0.775 it is 7; otherwise a fit in percent applies,
                        ' where 0.70 gives 38.64 - 15.96 - 84162.756 / 4900 ≈ 5.50.
                        If EffectivenessCold > 0.775 Then
                            Reduction = 7
                        Else
                            Reduction = CorrA + CorrB * (EffectivenessCold * 100) + CorrC / (EffectivenessCold * 100) ^ 2
                        End If
                        ' Rises with humidity, reaches 1 at 0.0127, and is held at 1 above that.
                        ' For 0.012 it gives -4.2917 + 0.41667 × 12 ≈ 0.708, so a 5.50 reduction
                        ' takes about 0.039 off.
                        If OmegaHotDry > 0.0127 Then
                            OmegaFactor = 1
                        Else
                            OmegaFactor = OmegaA + OmegaB * (OmegaHotDry * 1000)
                        End If
                        ' Subtracted from the humid-pass value, with an extra 0.008 for size 700
                        ' with a 2.5 mm channel, then floored at the dry-run effectiveness.
                        EffectivenessColdNew = EffectivenessColdDry - Reduction * OmegaFactor / 100
                        If Exhaustchannel = 0.0025 And Size = 700 Then
                            EffectivenessColdNew = EffectivenessColdNew - 0.008
                        End If
                        If EffectivenessColdNew < EffectivenessCold Then
                            EffectivenessColdNew = EffectivenessCold
                        End If
                        ' Applied when it lowers the value below the humid-pass one or the dry-run
                        ' effectiveness exceeds 0.58. Otherwise the middle loop reruns with
                        ' humidity restored, and the plain humid result stands.
                        If Not (EffectivenessColdNew < EffectivenessColdDry Or EffectivenessCold > 0.58) Then
                            Continue Do
                        End If
                        EffectivenessCold = EffectivenessColdNew
                        ' Rebuilds both outlets and the condensate from the corrected
                        ' effectiveness and the dew point, as the size 850 correction does.
                        TempColdOut = EffectivenessColdNew * (TempHotIn - TempColdIn) + TempColdIn
                        PowerCold = MassFlowCold * SpecHeatCold * (TempColdOut - TempColdIn) / 1000
                        DewPoint = Tsat(VaporPressureHotDry)
                        OmegaSat = SaturationPressure(DewPoint) / (TotalPressure - SaturationPressure(DewPoint)) * 0.622
                        PowerDry = MassFlowHot * SpecHeatHot * (TempHotIn - DewPoint) / 1000
                        PowerLatent = PowerCold - PowerDry
                        EnthalpyHotOutNew = Entalpi(DewPoint, OmegaSat) - PowerLatent / MassFlowHot
                        CoefA = -5.7396715
                        CoefB = 0.63816295
                        CoefC = -0.0040155004
                        CoefD = 1.4229817E-05
                        CoefE = -1.9586542E-08
                        If EnthalpyHotOutNew < 274 Then
                            TempHotOut = CoefA + CoefB * EnthalpyHotOutNew + CoefC * EnthalpyHotOutNew ^ 2 + CoefD * EnthalpyHotOutNew ^ 3 + CoefE * EnthalpyHotOutNew ^ 4
                        Else
                            CoefA = 12.219782
                            CoefB = 171.73384
                            CoefC = 100.44834
                            CoefD = 0.86634636
                            TempHotOut = (CoefA * CoefB + CoefC * EnthalpyHotOutNew ^ CoefD) / (CoefB + EnthalpyHotOutNew ^ CoefD)
                        End If
                        EffectivenessHot = (TempHotIn - TempHotOut) / (TempHotIn - TempColdIn)
                        OmegaHotOut = (EnthalpyHotOutNew - 1.005 * TempHotOut) / (2500 + 1.86 * TempHotOut)
                        Condensate = MassFlowHot * 3600 * (OmegaHotDry - OmegaHotOut)
                        HumidityHot = HumidityHotSaved
                        VaporPressureHot = 0.01 * HumidityHotSaved * SaturationPressure(TempHotIn)
                        DewPointHot = Tsat(VaporPressureHot)
                        OmegaHot = Omega(VaporPressureHot, TotalPressure)
                        EnthalpyHot = Entalpi(TempHotIn, OmegaHot)
                    End If
                End If
                ' Reached by every pass that did not continue.
                Exit Do
            Loop

            ' When the step ends at 2, as after an accepted correction, the cold outlet is kept as
            ' set. Otherwise the last two iterates are averaged, matching the enthalpy used in the
            ' balance.
            If CorrectionStep <> 2 Then
                TempColdOut = 0.5 * (TempColdOutOld + TempColdOut)
            End If
            ' The outlet humidity ratio, cold power and condensate are recomputed from the settled
            ' temperatures. This cold power is the one reported.
            SatPressureHotOut = SaturationPressure(TempHotOut)
            If SatPressureHotOut < VaporPressureHot Then
                VaporPressureHotOut = SatPressureHotOut
            Else
                VaporPressureHotOut = VaporPressureHot
            End If
            OmegaHotOut = Omega(VaporPressureHotOut, TotalPressure)
            EnthalpyColdOut = Entalpi(TempColdOut, OmegaCold)
            DeltaEnthalpyCold = EnthalpyColdOut - EnthalpyColdIn
            PowerCold = MassFlowCold * DeltaEnthalpyCold
            Condensate = MassFlowHot * 3600 * (OmegaHot - OmegaHotOut)
            ' Removes the condensation factor, so the hot pressure drop uses only the
            ' temperature-scaled velocity.
            SpeedHot = SpeedHot / CondFactor
            ' Pdrop returns each side's drop from its Reynolds number, density, velocity and
            ' geometry. Both calls pass the same Passes and StagType.
            Pdrop(Passes, ReHot, DensityHot, SpeedHot, DiameterHot, ViscosityHot, Exhaustchannel, ChannelCold, Wall, LengthHot, Beta, Pitch, Roughness, Turbulator, Texts, StagType, PressureDropHot)
            Pdrop(Passes, ReCold, DensityCold, SpeedCold, DiameterCold, ViscosityCold, ChannelCold, ChannelCold, Wall, LengthCold, Beta, Pitch, Roughness, Turbulator, Texts, StagType, PressureDropCold)
            ' Fixed additions of 2 for two size and channel pairs. For 850 with 2 mm they apply
            ' when either drop exceeds 80 and either is below 210.
            If Size = 850 And Exhaustchannel = 0.002 AndAlso ((PressureDropHot > 80 Or PressureDropCold > 80) And (PressureDropHot < 210 Or PressureDropCold < 210)) Then
                PressureDropHot = PressureDropHot + 2
                PressureDropCold = PressureDropCold + 2
            End If
            If Size = 700 And Exhaustchannel = 0.0025 Then
                If PressureDropHot > 250 Then
                    PressureDropHot = PressureDropHot + 2
                End If
                If PressureDropCold > 250 Then
                    PressureDropCold = PressureDropCold + 2
                End If
            End If
            ' The leading factor is zero for any Passes, so the dynamic-pressure term adds nothing
            ' and each drop keeps the Pdrop value plus the additions above.
            PressureDropHot = (0 + 0 * Passes) * DensityHot * SpeedHot ^ 2 / 2 + PressureDropHot
            PressureDropCold = (0 + 0 * Passes) * DensityCold * SpeedCold ^ 2 / 2 + PressureDropCold
            ' Uneven 20 gives a share of 0.2, an increase of 46 × 0.04 - 0.04 = 1.8 percent, and a
            ' factor of 1.018 on both drops.
            If Uneven > 0 Then
                UnevenShare = Uneven / 100
                UnevenIncrease = 46 * UnevenShare ^ 2 - 0.2 * UnevenShare
                UnevenFactor = 1 + UnevenIncrease / 100
            Else
                UnevenFactor = 1
            End If
            PressureDropHot = PressureDropHot * UnevenFactor
            PressureDropCold = PressureDropCold * UnevenFactor
            ' Standard-density drops scale by density over 1.2, so air denser than 1.2 gives a
            ' larger value.
            PressureDropHotStd = PressureDropHot * (DensityHot / 1.2)
            PressureDropColdStd = PressureDropCold * (DensityCold / 1.2)
            ' Once BypassFixed is set, PdropBypass is skipped and the next test leaves the loop,
            ' so a fixed width gets exactly one more pass.
            BypassWidthNew = 0
            If Not BypassFixed Then
                PdropBypass(FlowCold / 3600, PressureDropCold, DensityColdIn, LengthHot, BypassWidthNew, BypassCode)
            End If
            If Not ((BypassCode = 1 Or BypassCode = 11 Or BypassCode = 101 Or BypassCode = 111 Or BypassCode = 1001 Or BypassCode = 1011 Or BypassCode = 1101 Or BypassCode = 1111) And Not BypassFixed) Then
                Exit Do
            End If
            ' Stops when the width change is at most 4% of the net width in millimetres. With 1420
            ' mm, a change from 0 to 150 is 10.6%, so the loop repeats.
            If Not (Math.Abs(BypassWidth - BypassWidthNew) / (NetWidth * 1000) > 0.04) Then
                Exit Do
            End If
            ' The codes ending in 11 use the new width as is with a 100 mm minimum; the others add
            ' 20 mm and have a 120 mm minimum. Reaching the minimum fixes the width, and a repeat
            ' of the previous width ends the loop.
            If BypassCode = 11 Or BypassCode = 111 Or BypassCode = 1011 Or BypassCode = 1111 Then
                BypassWidth = BypassWidthNew
                If BypassWidthOld = BypassWidth Then
                    Exit Do
                End If
                BypassWidthOld = BypassWidth
                If BypassWidth <= 100 Then
                    BypassWidth = 100
                    BypassFixed = True
                End If
            Else
                BypassWidth = BypassWidthNew + 20
                If BypassWidthOld = BypassWidth Then
                    Exit Do
                End If
                BypassWidthOld = BypassWidth
                If BypassWidth <= 120 Then
                    BypassWidth = 120
                    BypassFixed = True
                End If
            End If
        Loop

        ' Limits depend on size: 120 from 1200 up, 80 above 500 and below 1200, and 50 at 500 or
        ' less. Either side below its limit sets 1102, but outputs are still written.
        If Size >= 1200 AndAlso (PressureDropHot < 120 Or PressureDropCold < 120) Then
            Fault = 1102
        End If
        If Size > 500 And Size < 1200 AndAlso (PressureDropHot < 80 Or PressureDropCold < 80) Then
            Fault = 1102
        End If
        If Size <= 500 AndAlso (PressureDropHot < 50 Or PressureDropCold < 50) Then
            Fault = 1102
        End If
        ' With VIN(14) = 1, the side with the lower VIN pressure has its drop raised and the other
        ' has its drop lowered, both by the Diffpressure fraction of the absolute difference. The
        ' standard-density drops are then recomputed.
        If VIN(14) = 1 Then
            If VIN(2) < VIN(6) Then
                PressureDropHot = (1 + Diffpressure(Math.Abs(VIN(6) - VIN(2)), Exhaustchannel * 1000)) * PressureDropHot
                PressureDropCold = (1 - Diffpressure(Math.Abs(VIN(6) - VIN(2)), Exhaustchannel * 1000)) * PressureDropCold
                PressureDropHotStd = PressureDropHot * (DensityHot / 1.2)
                PressureDropColdStd = PressureDropCold * (DensityCold / 1.2)
            Else
                PressureDropHot = (1 - Diffpressure(Math.Abs(VIN(2) - VIN(6)), Exhaustchannel * 1000)) * PressureDropHot
                PressureDropCold = (1 + Diffpressure(Math.Abs(VIN(2) - VIN(6)), Exhaustchannel * 1000)) * PressureDropCold
                PressureDropHotStd = PressureDropHot * (DensityHot / 1.2)
                PressureDropColdStd = PressureDropCold * (DensityCold / 1.2)
            End If
        End If
        If Not EccMode Then
            ' Face velocity: the digits of VVXName give the size, so "H1200" gives 1.2 m. Times
            ' the net width this is the face area, and the per-hour flow over 3600 and that area
            ' gives the velocity.
            VOUT(39) = FlowHot / (CDbl(Mid(VVXName, 2)) / 1000 * NetWidth * 3600)
            VOUT(40) = FlowCold / (CDbl(Mid(VVXName, 2)) / 1000 * NetWidth * 3600)
            ' Inlet flow and temperature are kept for EffectivenessClass. The flows are then
            ' turned back into mass flows with the factor that reverses the input conversion.
            FlowHotIn = FlowHot
            TempHotInSaved = TempHotIn
            FlowHot = 1.0132499997084372 * (FlowHot / 3600) * AirDensity(TotalPressure, 0, TempHotIn)
            FlowCold = 1.0132499997084372 * (FlowCold / 3600) * AirDensity(TotalPressure, 0, TempColdIn)
            OmegaHotOutFinal = Omega(VaporPressureHotOut / SaturationPressure(TempHotOut) * SaturationPressure(TempHotOut), TotalPressure)
            OmegaColdOut = Omega(VaporPressureCold / SaturationPressure(TempColdOut) * SaturationPressure(TempColdOut), TotalPressure)
            ' VOUT 1 to 19 echo the inputs. Entries 20, 30, 36, 41, 42 and 45 are not written in
            ' this branch.
            For i = 1 To 19
                VOUT(i) = VIN(i)
            Next
            VOUT(21) = FlowHot
            ' Outlet pressures are the VIN inlet pressures plus the drops.
            VOUT(22) = VIN(2) + PressureDropHot
            VOUT(23) = TempHotOut
            VOUT(24) = OmegaHotOutFinal
            VOUT(25) = FlowCold
            VOUT(26) = VIN(6) + PressureDropCold
            VOUT(27) = TempColdOut
            VOUT(28) = OmegaColdOut
            VOUT(29) = PowerCold * 1000
            VOUT(31) = Condensate
            VOUT(32) = EffectivenessHot
            VOUT(33) = EffectivenessCold
            VOUT(34) = Math.Round(DewPointHot, 2)
            VOUT(35) = BypassWidth / 1000
            VOUT(37) = VelocityHot
            VOUT(38) = VelocityCold
            VOUT(43) = VIN(2) + PressureDropHotStd
            VOUT(44) = VIN(6) + PressureDropColdStd
        Else
            VOUT(41) = EffectivenessHot
            VOUT(42) = EffectivenessCold
            ' This branch writes neither VOUT(21) nor VOUT(25), so the comparison uses values VOUT
            ' held on entry. EffectivenessClass runs only when those agree to three decimals.
            If FormatNumber(VOUT(21), 3) = FormatNumber(VOUT(25), 3) Then
                VOUT(45) = EffectivenessClass(FlowHotIn, TempHotInSaved, EffectivenessHot, PressureDropCold, PressureDropHot, PowerCold, VIN(13))
            End If
        End If

        ' Reached on every path except the two early returns, which write their own code. Fault is
        ' 1102 if the pressure check set it and 0 otherwise.
        VOUT(0) = Fault
    End Sub
End Class
