' Computes moist-air properties and flow figures for the plate heat exchanger. It converts between
' vapour pressure, humidity ratio, enthalpy, saturation pressure and density, gives
' temperature-dependent specific heat, conductivity and viscosity, and builds Reynolds and Prandtl
' numbers from them. It also maps a pressure difference through per-channel fitted curves and
' rates effectiveness in six classes. No state is shared: each member works only on its arguments,
' and AirFysData returns its results through ByRef parameters, so callers chain the calls, e.g.
' WaterPressure into AirDensity, or AirFysData outputs into Prandtlnumber. Untyped parameters
' arrive as Object and are converted at run time in the arithmetic.
Partial Public Class PlateHeatExchanger

    ''' <summary>
    ''' Returns a curve value minus 1. Each channel uses a cubic below its own breakpoint and a
    ''' straight line above it. Only channels 1.9, 2, 2.5, 3, 4, 5 and 6 match; any other channel
    ''' returns 0 because c keeps its Double default.
    ''' </summary>
    Public Function Diffpressure(ByVal diff, ByVal channel)

        Dim b As Double
        Dim c As Double
        Dim a0, a1, a2, a3 As Double
        If channel = 2 Or channel = 1.9 Then

            If diff < 706 Then

                a0 = 0.99861723
                a1 = 0.00018111703
                a2 = 1.945844E-07
                a3 = 1.7492055E-10
                c = a0 + a1 * diff + a2 * diff ^ 2 + a3 * diff ^ 3 - 1

            Else

                c = 0.590315 + 0.000982 * diff - 1

            End If
        End If
        ' Channel 2.5 takes the mean of the channel 2 and channel 3 curves, switching both to
        ' their linear forms from 704.
        If channel = 2.5 Then

            If diff < 704 Then

                a0 = 0.99861723
                a1 = 0.00018111703
                a2 = 1.945844E-07
                a3 = 1.7492055E-10
                c = a0 + a1 * diff + a2 * diff ^ 2 + a3 * diff ^ 3 - 1

                a0 = 1.0005904
                a1 = 0.00014119459
                a2 = -9.0722193E-08
                a3 = 1.7332919E-10
                b = a0 + a1 * diff + a2 * diff ^ 2 + a3 * diff ^ 3 - 1

                c = (c + b) / 2

            Else

                c = 0.590315 + 0.000982 * diff - 1
                b = 0.851329 + 0.000375 * diff - 1
                c = (c + b) / 2

            End If
        End If

        If channel = 3 Then

            If diff < 703 Then

                a0 = 1.0005904
                a1 = 0.00014119459
                a2 = -9.0722193E-08
                a3 = 1.7332919E-10
                c = a0 + a1 * diff + a2 * diff ^ 2 + a3 * diff ^ 3 - 1

            Else

                ' Example: diff 703 gives 0.851329 + 0.263625 - 1 = 0.114954.
                c = 0.851329 + 0.000375 * diff - 1

            End If
        End If

        If channel = 4 Then

            If diff < 697 Then

                a0 = 0.99518631
                a1 = 0.00052287798
                a2 = -8.6887046E-07
                a3 = 5.6874315E-10
                c = a0 + a1 * diff + a2 * diff ^ 2 + a3 * diff ^ 3 - 1

            Else

                c = 1.049919 + 0.000113 * diff - 1

            End If
        End If

        If channel = 5 Then

            If diff < 701 Then

                a0 = 0.99984459
                a1 = 0.00024085
                a2 = -3.2940964E-07
                a3 = 2.6288979E-10
                c = a0 + a1 * diff + a2 * diff ^ 2 + a3 * diff ^ 3 - 1

            Else

                c = 1.074418 + 0.00003 * diff - 1

            End If
        End If

        If channel = 6 Then

            If diff < 895 Then

                a0 = 0.99943842
                a1 = 0.00013064418
                a2 = -1.4250594E-07
                a3 = 1.0166635E-10
                c = a0 + a1 * diff + a2 * diff ^ 2 + a3 * diff ^ 3 - 1

            Else

                c = 1.033178 + 0.0000467 * diff - 1

            End If
        End If
        Diffpressure = c
    End Function

    Public Function EffectivenessClass(ByVal ECCflowExhaust, ByVal ECCTempExhaustIn, ByVal effectivness, ByVal SupplyPressuredrop, ByVal ExhaustPressuredrop, ByVal Transferredheatsupply, ByVal totpressure)
        Dim p As Double
        ' Scales the hourly exhaust flow to 293.15 K and 101325 Pa, converts it to a per-second
        ' value, multiplies by the summed pressure drops and divides by 0.6.
        p = CDbl(ECCflowExhaust * (293.15 / (273.15 + ECCTempExhaustIn)) * (totpressure / 101325)) / 3600 * (SupplyPressuredrop + ExhaustPressuredrop) / 0.6
        Dim p2 As Double
        p2 = (Transferredheatsupply * 1000) / p
        Dim EETVV As Double
        ' Example: effectivness 0.8 and p2 10 give 0.8 * 0.9 * 100 = 72, which is class 1.
        EETVV = effectivness * (1 - (1 / p2)) * 100
        Dim EnergyClass As Double
        ' The bands run as follows: 71 and above is 1, 64 to 71 is 2, 55 to 64 is 3, 45 to 55 is
        ' 4, 36 to 45 is 5, and below 36 is 6. A NaN matches no band and returns 0.
        If EETVV >= 71 Then
            EnergyClass = 1
        End If
        If EETVV < 71 And EETVV >= 64 Then
            EnergyClass = 2
        End If
        If EETVV < 64 And EETVV >= 55 Then
            EnergyClass = 3
        End If
        If EETVV < 55 And EETVV >= 45 Then
            EnergyClass = 4
        End If
        If EETVV < 45 And EETVV >= 36 Then
            EnergyClass = 5
        End If
        If EETVV < 36 Then
            EnergyClass = 6
        End If
        EffectivenessClass = EnergyClass

    End Function


    Public Function Omega(ByVal WaterPressure, ByVal TotalPressure)
        ' Humidity ratio from vapour pressure. Example: 1000 Pa at 101325 Pa total gives 0.622 *
        ' 1000 / 100325 ≈ 0.0062.
        Omega = (WaterPressure / (TotalPressure - WaterPressure)) * 0.622
    End Function

    Public Function Entalpi(ByVal Temperature, ByVal Omega)
        ' Moist-air enthalpy per unit of dry air: a sensible dry-air term plus vapour latent and
        ' sensible heat weighted by Omega.
        Entalpi = 1.005 * Temperature + Omega * (2500 + 1.86 * Temperature)
    End Function

    Public Function SaturationPressure(ByVal Temperature)

        ' Temperature is ByVal, so converting it to kelvin here leaves the caller's value
        ' unchanged.
        Temperature = Temperature + 273.15

        ' The intermediate is Single, which limits the result to about seven significant digits.
        Dim sngPSat As Single
        sngPSat = -2892.3693 / Temperature + 19.3011421 - 1.2563 * Math.Log(Temperature)
        sngPSat = sngPSat - 0.0049369728 * Temperature + 0.000005606905 * Temperature ^ 2
        sngPSat = sngPSat - 0.000000004645869 * Temperature ^ 3 + 0.0000000000037874 * Temperature ^ 4
        ' Multiplying by ln 10 turns the base-10 polynomial into a power of 10. The factor 133.322
        ' then converts mmHg to Pa.
        sngPSat = Math.Exp(sngPSat * 2.30258509299)


        SaturationPressure = 133.322 * sngPSat

    End Function

    Public Function Tsat(ByVal Pressure)

        Dim z As Double
        ' Fits the saturation temperature as a polynomial in the fourth root of the pressure.
        z = Math.Sqrt(Math.Sqrt(Pressure))
        Tsat = -79.177 + 23.52 * z - 2.2562 * z ^ 2 + 0.18915 * z ^ 3 - 0.009901699 * z ^ 4 + 0.00028865 * z ^ 5 - 0.000003565 * z ^ 6

    End Function

    Public Function AirDensity(ByVal TotalPressure, ByVal WaterPressure, ByVal Temperature)
        ' Sums the ideal-gas densities of the dry-air part and the vapour part, using their
        ' separate gas constants.
        AirDensity = (TotalPressure - WaterPressure) / (287 * (273.15 + Temperature)) + WaterPressure / (462 * (273.15 + Temperature))
    End Function

    Public Function WaterPressure(ByVal Omega, ByVal TotalPressure)

        ' Inverse of Omega, so WaterPressure(Omega(p, P), P) returns p.
        WaterPressure = Omega * TotalPressure / (0.622 + Omega)
    End Function

    Public Sub AirFysData(ByVal Temperature, ByRef SpecHeat, ByRef Conductivity, ByRef Viscosity)

        If Temperature < 300 Then
            SpecHeat = 1006.2319 + 0.025455503 * Temperature + 0.00035995677 * Temperature ^ 2

        Else

            SpecHeat = 1006.058 + 0.00638515 * Temperature + 0.00058940014 * Temperature ^ 2 - 6.0646171E-07 * Temperature ^ 3 + 1.8934637E-10 * Temperature ^ 4
        End If

        Conductivity = (24.164396 + 0.082026179 * Temperature - 0.00002897809 * Temperature ^ 2) * 0.001
        Viscosity = (17.211325 + 0.043632063 * Temperature - 1.3399228000000002E-05 * Temperature ^ 2) * 0.000001

        ' Below 300, the three outputs keep the values set here. From 300 up, SpecHeat comes from
        ' the quartic and the other two from the formulas above.
        If Temperature < 300 Then
            SpecHeat = 1006.23 + 0.0254454 * Temperature + 0.000359999 * Temperature ^ 2
            Conductivity = (24.5036 + 0.0739522 * Temperature - 0.000009037729 * Temperature ^ 2) * 0.001
            Viscosity = (17.0476 + 0.0474544 * Temperature - 0.0000231323 * Temperature ^ 2) * 0.000001
        End If

    End Sub

    Public Function Reynoldsnumber(ByVal speed, ByVal Hydralicdiameter, ByVal Density, ByVal viscosity)
        ' Inputs must be in consistent units for the result to be dimensionless.
        Reynoldsnumber = speed * Hydralicdiameter * Density / viscosity
    End Function

    Public Function Prandtlnumber(ByVal SpecHeat, ByVal viscosity, ByVal conductivity)
        Prandtlnumber = viscosity * SpecHeat / conductivity
    End Function

End Class
