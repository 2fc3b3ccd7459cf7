' Engineering correlations and calculations for the plate heat exchanger: fitted curves that clamp
' their inputs or outputs to fixed ranges, a series solution for crossflow effectiveness, a
' multipass step that turns per-pass effectiveness into outlet, wall and moisture temperatures, a
' condensation factor built from enthalpies, and a parser that reads two dimensions from a type
' string. Crossflow sums terms produced by Subsum, and condensationfactor calls
' SaturationPressure, Omega and Entalpi, which are defined elsewhere in the class. With Option
' Strict Off, the Object parameters are late bound.
Option Strict Off
Option Explicit On

Partial Public Class PlateHeatExchanger

	''' <summary>
	''' Clamps x to 2..6 and evaluates a scaled product of two Gumbel-shaped factors. A
	''' piecewise-linear floor then replaces the result wherever it falls below that floor. The
	''' floor is continuous: 30.36 at x=2, 18.49 at 3, 33.99 at 4, 51.87 at 5 and 58.69 at 6.
	''' </summary>
	Private Function ExtremeValueB_Offset_model(ByVal x_in As Object, ByVal y_in As Object) As Object
		'Calculates ExtremeValueB_Offset_model

		Dim dTML As Double
		Dim ExtremeValueB As Double

		dTML = 0
		ExtremeValueB = 0

		If x_in < 2 Then
			x_in = 2
		End If

		If x_in > 6 Then
			x_in = 6
		End If

		dTML = -6.22692082503738E+52 * System.Math.Exp(-Math.Exp(-(x_in - 2098.0790406942288) / 435.64683945370507) - (x_in - 2098.0790406942288) / 435.64683945370507 + 1) * Math.Exp(-Math.Exp(-(y_in - 300.197035628908) / 1098.8102257878381) - (y_in - 300.197035628908) / 1098.8102257878381 + 1) + 114.13220056850929

		If 2 <= x_in And x_in < 3 Then
			ExtremeValueB = (x_in - 2) * -11.870000000000001 + 30.36
			' This applies only when x is exactly 2 and y is above 1500. The added term -150+0.1y
			' ramps from 0 at y=1500 to 3 at y=1530, then stays at +3, so there is no step.
			If x_in = 2 And y_in > 1500 Then
				If y_in < 1530 Then
					dTML = dTML - 150 + 0.1 * y_in
				Else
					dTML = dTML + 3
				End If
			End If
			If dTML < ExtremeValueB Then
				dTML = ExtremeValueB
			End If
		End If

		If 3 <= x_in And x_in < 4 Then
			ExtremeValueB = (x_in - 3) * 15.500000000000004 + 18.49
			If dTML < ExtremeValueB Then
				dTML = ExtremeValueB
			End If
		End If

		If 4 <= x_in And x_in < 5 Then
			ExtremeValueB = (x_in - 4) * 17.879999999999995 + 33.99
			If dTML < ExtremeValueB Then
				dTML = ExtremeValueB
			End If
		End If

		If 5 <= x_in And x_in <= 6 Then
			ExtremeValueB = (x_in - 5) * 6.82 + 51.87
			If dTML < ExtremeValueB Then
				dTML = ExtremeValueB
			End If
		End If

		ExtremeValueB_Offset_model = dTML

	End Function

	''' <summary>
	''' Returns 100 up to Re=4000 and 95 above 10000, with a power law in between. That law gives
	''' about 99.9 just above 4000, about 96.96 at 5000 and about 94.9 at 10000, so the joins are
	''' nearly continuous.
	''' </summary>
	Private Function ShiftedPower(ByVal Re As Object) As Object

		Dim n0 As Double

		'Calculates ShiftedPower

		n0 = 100
		If Re <= 4000 Then
			n0 = 100
		End If
		If Re > 4000 Then
			n0 = 105.6196062264478 * (Re - 3907.318432424022) ^ -0.01222546115320642
		End If
		If Re > 10000 Then
			n0 = 95
		End If

		ShiftedPower = n0

	End Function

	''' <summary>
	''' The input is scaled by 1000 before the quintic is evaluated. Results below h=2 are replaced
	''' by 1000 and results at or above h=5 by 2300. For example, 0.003 gives h=3 and uses the
	''' polynomial.
	''' </summary>
	Private Function Poly5(ByVal h As Object) As Object
		h = h * 1000
		Dim dPoly As Double = 21119.03924 + (-32029.668045 * h) + (19373.436462 * h ^ 2) + (-5544.627844 * h ^ 3) + (762.098238 * h ^ 4) + (-40.396662 * h ^ 5)
		If h >= 5 Then
			dPoly = 2300
		End If
		If h < 2 Then
			dPoly = 1000
		End If
		Poly5 = dPoly
	End Function

	Private Function UserSelectablePolyfunctional_model(ByVal x_in As Object) As Object
		'Calculates UserSelectablePolyfunctional_model

		Dim y_PolyfunctionalB As Double

		y_PolyfunctionalB = 0

		' The override checks below test the scaled value. They also replace the non-finite
		' results that Sqrt and Log give for zero or negative input: 2.3 at or below 2.3, and 1 at
		' or above 5.
		x_in = x_in * 1000

		y_PolyfunctionalB = y_PolyfunctionalB + -242.1994784771399 * x_in ^ 0.5
		y_PolyfunctionalB = y_PolyfunctionalB + -40.06309555921465 * x_in
		y_PolyfunctionalB = y_PolyfunctionalB + 144.3959118340034 * Math.Log(x_in) ^ 2
		y_PolyfunctionalB = y_PolyfunctionalB + 368.89597606163994 * Math.Tanh(x_in)

		If x_in <= 2.3 Then
			y_PolyfunctionalB = 2.3
		End If

		If x_in >= 5 Then
			y_PolyfunctionalB = 1
		End If

		UserSelectablePolyfunctional_model = y_PolyfunctionalB

	End Function

	Public Sub condensationfactor(ByVal Temperaturehotin As Object, ByVal Temperaturecoldin As Object, ByVal Entapli3 As Object, ByVal Temperaturehotout As Object, ByVal moisterhotin As Object, ByVal Temperaturecond As Object, ByVal Temperaturemoister As Object, ByVal TotPressure As Object, ByRef Condfactor As Object)
		Dim psaturation As Single
		Dim X2temp As Single
		Dim omega1 As Single
		Dim omega2 As Single
		Dim omegamoister As Single
		Dim cflquotient As Single
		Dim hinlet As Single
		Dim houtblet As Single
		Dim flquotient As Single

		' cflquotient is the hot-side temperature drop per unit of moisture change down to omega1.
		' flquotient is the same ratio along the saturation values over a 1-degree step above the
		' outlet temperature.
		psaturation = SaturationPressure(Temperaturehotout)
		omega1 = Omega(psaturation, TotPressure)

		cflquotient = ((Temperaturehotin - Temperaturehotout) / (moisterhotin - omega1))

		X2temp = (Temperaturehotout + 1)
		psaturation = SaturationPressure(X2temp)
		omega2 = Omega(psaturation, TotPressure)

		psaturation = SaturationPressure(Temperaturemoister)
		omegamoister = Omega(psaturation, TotPressure)

		flquotient = ((X2temp - Temperaturehotout) / (omega2 - omega1))

		' The clamp comes after both quotients, so only the enthalpy branch sees it. The parameter
		' is ByVal, so the caller's value is unchanged.
		If Temperaturehotout > Temperaturecond Then
			Temperaturehotout = Temperaturecond
		End If

		If cflquotient > flquotient Then
			hinlet = Entalpi(Temperaturemoister, moisterhotin)
			houtblet = Entalpi(Temperaturemoister, omegamoister)
		Else
			hinlet = Entalpi(Temperaturehotout, moisterhotin)
			' Caps the outlet moisture at the inlet moisture, so the enthalpy difference cannot
			' come from gaining moisture.
			If omega1 > moisterhotin Then
				omega1 = moisterhotin
			End If
			houtblet = Entalpi(Temperaturehotout, omega1)
		End If

		' Compares enthalpy differences measured from Entapli3, the outlet one over the inlet one.
		Condfactor = (Entapli3 - houtblet) / (Entapli3 - hinlet)

	End Sub

	''' <summary>
	''' Sums the series one term at a time, with Subsum(m,NTU1)*Subsum(m,NTU2) for each m, starting
	''' from the m=0 term. It stops once the scaled sum changes by less than 1e-6. On return, m
	''' holds the number of terms added.
	''' </summary>
	Public Sub Crossflow(ByRef E1 As Object, ByRef E2 As Object, ByVal NTU1 As Object, ByVal NTU2 As Object, ByRef m As Object)

		Dim E1temp As Double
		Dim bdel As Double
		Dim edel As Double

		bdel = (1 - Math.Exp(-NTU1)) * (1 - Math.Exp(-NTU2))
		edel = bdel / (NTU1 * NTU2)
		m = 0
		Do
			E1temp = edel
			m = m + 1
			bdel = bdel + Subsum(m, NTU1) * Subsum(m, NTU2)
			edel = bdel / (NTU1 * NTU2)
			' If 200 terms are reached, the sub returns with m=200 and leaves E1 and E2 as the
			' caller passed them.
			If m = 200 Then
				Exit Sub
			End If
		Loop Until Math.Abs(edel - E1temp) < 0.000001
		' E1temp is the sum from before the last term added.
		E1 = NTU1 * E1temp
		E2 = NTU2 * E1temp


	End Sub

	''' <summary>
	''' For each side, the per-pass effectiveness is combined over Passes, then reduced by
	''' redfactoruneven percent, e.g. 5 multiplies it by 0.95. The outlet temperatures follow from
	''' the overall temperature difference. The wall temperature is a fraction of the remaining
	''' difference above the cold inlet, and the moisture temperature averages the hot outlet and
	''' wall temperatures.
	''' </summary>
	Public Sub Crossflowmultitempeff(ByVal Passes As Object, ByVal effectivenesspasshot As Object, ByVal effectivenesspasscold As Object, ByVal Temperaturehotin As Object, ByVal Temperaturecoldin As Object, ByVal CminCmax As Object, ByVal redfactoruneven As Object, ByRef effectivenesshot As Object, ByRef effectivenesscold As Object, ByRef Temperaturehotout As Object, ByRef Temperaturecoldout As Object, ByRef Temperaturewall As Object, ByRef Temperaturemoister As Object)
		Dim kvot As Double
		Dim factor As Double
		If CminCmax = 1 Then
			' With balanced capacities, 2 passes at 0.5 give 2*0.5/(1+0.5), about 0.667.
			effectivenesshot = ((Passes * effectivenesspasshot) / (1 + (Passes - 1) * effectivenesspasshot)) * (1 - redfactoruneven * 0.01)
			effectivenesscold = effectivenesshot
			Temperaturehotout = Temperaturehotin - effectivenesshot * (Temperaturehotin - Temperaturecoldin)
			Temperaturecoldout = Temperaturecoldin + effectivenesscold * (Temperaturehotin - Temperaturecoldin)
			Temperaturewall = 0.5 * (1 - effectivenesshot) * (Temperaturehotin - Temperaturecoldin) + Temperaturecoldin
			Temperaturemoister = (Temperaturehotout + Temperaturewall) / 2

			Exit Sub
		ElseIf effectivenesspasshot > effectivenesspasscold Then
			' The side with the higher per-pass effectiveness is combined with the kvot formula.
			' The other side's effectiveness is that result times CminCmax.
			kvot = ((1 - effectivenesspasshot * CminCmax) / (1 - effectivenesspasshot)) ^ Passes
			effectivenesshot = ((kvot - 1) / (kvot - CminCmax)) * (1 - redfactoruneven * 0.01)
			effectivenesscold = effectivenesshot * CminCmax
			Temperaturehotout = Temperaturehotin - effectivenesshot * (Temperaturehotin - Temperaturecoldin)
			Temperaturecoldout = Temperaturecoldin + effectivenesscold * (Temperaturehotin - Temperaturecoldin)
			' At CminCmax=0.5, factor is sqrt(0.125+0.0225), about 0.384. The cold-led branch uses
			' 1 minus this, about 0.616.
			factor = Math.Sqrt(0.25 * CminCmax + 0.08999999 * CminCmax * (1 - CminCmax))
			Temperaturewall = factor * (1 - effectivenesshot) * (Temperaturehotin - Temperaturecoldin) + Temperaturecoldin
			Temperaturemoister = (Temperaturehotout + Temperaturewall) / 2
		Else
			kvot = ((1 - effectivenesspasscold * CminCmax) / (1 - effectivenesspasscold)) ^ Passes
			effectivenesscold = ((kvot - 1) / (kvot - CminCmax)) * (1 - redfactoruneven * 0.01)
			effectivenesshot = effectivenesscold * CminCmax
			Temperaturehotout = Temperaturehotin - effectivenesshot * (Temperaturehotin - Temperaturecoldin)
			Temperaturecoldout = Temperaturecoldin + effectivenesscold * (Temperaturehotin - Temperaturecoldin)
			factor = 1 - Math.Sqrt(0.25 * CminCmax + 0.08999999 * CminCmax * (1 - CminCmax))
			Temperaturewall = factor * (1 - effectivenesshot) * (Temperaturehotin - Temperaturecoldin) + Temperaturecoldin
			Temperaturemoister = (Temperaturehotout + Temperaturewall) / 2
		End If
	End Sub

	''' <summary>
	''' Returns 1 - e^-w times the sum of w^k/k! for k from 0 to m, built with a running factorial.
	''' With m=0 this is 1-e^-w, and with m=1 and w=1 it is about 0.264.
	''' </summary>
	Public Function Subsum(ByVal m As Object, ByVal w As Object) As Object
		Dim Summa As Double
		Dim fakultet As Double
		Dim i As Double

		Summa = 1
		fakultet = 1

		For i = 1 To m
			fakultet = fakultet * i
			Summa = Summa + (w ^ i) / fakultet
		Next i

		Subsum = 1 - (Math.Exp(-w)) * Summa
	End Function

	''' <summary>
	''' Reads fixed zero-based positions, so the string needs at least 10 characters or Chars
	''' throws. Under Option Strict Off, assigning 0 stores the string "0", so parts start as "0"
	''' plus digits.
	''' </summary>
	Public Sub ExtractNumbers(ByVal sNorvotecType As String, ByRef Platavstand As Double, ByRef PlateLangd As Double)
		Dim sFirstpart As String
		Dim sSecondpart As String
		Dim sChar As Char
		Dim i As Integer
		Dim sThirdpart As String
		Dim iMainnumber As Double
		Dim iDecimalnumber As Double

		sFirstpart = 0
		sSecondpart = 0
		sThirdpart = 0

		' PlateLangd is updated after every digit. After a non-digit it keeps the last value while
		' the part restarts at "0".
		For i = 2 To 6
			sChar = sNorvotecType.Chars(i)
			If System.Char.IsNumber(sChar) = True Then
				sFirstpart = sFirstpart & sChar.ToString
				PlateLangd = System.Convert.ToDouble(sFirstpart)
			Else
				sFirstpart = 0
			End If
		Next i

		' Position 6 is read both here and in the first loop.
		For i = 6 To 7
			sChar = sNorvotecType.Chars(i)
			If System.Char.IsNumber(sChar) = True Then
				sSecondpart = sSecondpart & sChar.ToString
			Else
				sSecondpart = 0
			End If
		Next i

		For i = 8 To 9
			sChar = sNorvotecType.Chars(i)
			If System.Char.IsNumber(sChar) = True Then
				sThirdpart = sThirdpart & sChar.ToString
			Else
				sThirdpart = 0
			End If
		Next

		' If positions 6 to 9 are "1","2","0","5", the parts are "012" and "005", giving 12 + 5/10
		' = 12.5.
		iMainnumber = System.Convert.ToDouble(sSecondpart)
		iDecimalnumber = System.Convert.ToDouble(sThirdpart) / 10

		Platavstand = iMainnumber + iDecimalnumber
	End Sub


End Class
