' Computes heat-transfer and flow quantities for plate channels: a Nusselt number, a hydraulic
' diameter, a fin-corrected heat transfer coefficient, a channel pressure drop and a rounded
' bypass width. Each routine returns its result through a ByRef parameter and shares no fields
' with the others. HTUBE and Pdrop both divide by a hydraulic diameter of the kind Hyddiameter
' yields, so that value must be nonzero before they are called. With Option Strict Off, the Object
' parameters are converted at run time.
Option Strict Off
Option Explicit On

Imports System
Imports Microsoft.VisualBasic
Imports System.Math

Partial Public Class PlateHeatExchanger

    ''' <summary>
    ''' Blends a developing-laminar term A with a turbulent term F, takes the larger, forces A below
    ''' Re 2300, then multiplies by a roughness or turbulator factor Z; ReA keeps the unscaled
    ''' Reynolds number for the turbulator branches.
    ''' </summary>
    Public Sub HTUBE(ByVal Re As Object, ByVal Pr As Object, ByVal Diameter As Object,
  ByVal Length As Object, ByVal Skrovlighet As Object, ByVal Delning As Object,
  ByVal Turbulator As Object, ByVal text As Object, ByRef NU As Object, ByVal channel As Object, ByVal size As Object)


        Dim L As Double
        Dim A As Double
        Dim B As Double
        Dim F As Double
        Dim H As Double
        Dim C As Double
        Dim Z As Double
        Dim ReA As Double = CDbl(Re)

        'nya C12

        'innan de nya utvecklade modellerna

        ' turbulent rodgering
        'below limits
        If channel < 0.0032 Then
            If Re > Poly5(channel) Then
                Re = Re * UserSelectablePolyfunctional_model(channel)
            End If
        ElseIf (Re > Poly5(channel)) And (Re < 2300) Then
            Re = Re * UserSelectablePolyfunctional_model(channel)
        End If
        L = 6.2407
        B = 432.08
        A = L + Sqrt(2 * Re * Pr * Diameter / (Length * (1 + 22 * Pr)))
        A = (B + A * Re * Pr * Diameter / Length) ^ (1.0 / 3.0)

        ' Friction factor from ln Re; at Re 1000 the base is about 3.82, so Z is about 0.0685.
        Z = (0.7904 * Log(Re) - 1.64) ^ -2
        ' The (Re - 1000) factor makes F negative below Re 1000, so A is chosen there.
        F = (Re - 1000) * Pr / (1 + 12.7 * Sqrt(Z / 8) * (Pr ^ (2 / 3) - 1))
        F = Z / 8 * F * (1 + (Diameter / Length) ^ (2 / 3))


        H = 1
        If F > A Then
            NU = F
        Else
            NU = A
        End If

        If Re < 2300 Then
            NU = A
        End If
        'hithru
        C = 1
        ' C is 1, so C^0.29 drops out; the seventh-power sum and seventh root blend 1 with the
        ' roughness term, so Z stays at least 1.
        Z = (1 + ((2.64 * Re ^ 0.036 * (Skrovlighet / Diameter) ^ 0.212 * ((0.001 * Delning / Diameter) ^ -0.21) * C ^ 0.29 * Pr ^ -0.024) ^ 7)) ^ (1 / 7)
        'kopplingarrr channel -->skrovlightet?
        'wrong channel extra data should be row so both are .09 gives same results.
        'for small channels

        If Turbulator = "E" Then

            'BELOW Re 1000
            If C <> 1 Then
                Z = Z
                'FROM Re 1000 without turbulators
            ElseIf channel < 0.0025 Then
                z = 1
                Z = H * (1 + Z) / 2

                'FROM Re 1000 with turbulators in small channels
            ElseIf ReA <= 1700 And ReA >= 1500 And channel = 0.0025 And size = 700 Then
                z = 1
                Z = H * (1 + Z) / 2


                ' Below REg 2300 and above 0.0032 ; falls back from 3200 through linear dip ex...
            ElseIf ReA < 2300 And channel >= 0.0032 Or channel >= 0.0025 And channel < 0.0032 Then
                z = 1
                Z = (H * (1 + ((Diameter / 0.0484) ^ 0.7)) + Z) / 2


                'FROM REG 2300 WITH TURBULATORS  in Large channels
            ElseIf ReA >= 2300 And channel >= 0.0032 Then
                Z = (H * (1 + ((Diameter / 0.0484) ^ 0.7)) + Z) / 2
                ' The earlier rescaling only acts below 2300, so Re still equals ReA when
                ' ShiftedPower is evaluated here.
                Z = ShiftedPower(Re) / 100 * Z

            End If
        End If

        NU = NU * Z
        ' Re is passed ByVal, so restoring it affects only this routine.
        Re = ReA

    End Sub

    Public Sub Hyddiameter(ByVal TYP As Object, ByVal Hojd As Object,
        ByVal Bredd As Object, ByVal Fena As Object, ByRef Diameter As Object)

        Select Case TYP
            Case 1
                ' Rectangle: 2·h·w/(h+w); for Hojd 0.002 and Bredd 0.01 this gives 0.00004/0.012 ≈
                ' 0.00333. Other TYP values leave Diameter unchanged.
                Diameter = 4 * Hojd * Bredd / (2 * (Bredd + Hojd))
            Case 2
                Diameter = 2 * (Bredd * Sqrt((2 * Fena) ^ 2 - (Bredd / 2) ^ 2)) / ((Bredd + 4 * Fena))
        End Select


    End Sub

    ''' <summary>
    ''' Th is tanh(mL)/(mL), written with exponentials, where m = sqrt(2·Hin/(M·HFENA)); Hut adds
    ''' the fin share 2·Th·LFENA/DFENA to Hin, so LFENA 0 gives Hut = Hin.
    ''' </summary>
    Public Sub Hmultifactor(ByVal Hin As Object, ByVal HFENA As Object,
    ByVal LFENA As Object, ByVal DFENA As Object, ByRef Hut As Object, ByVal Conduct As Object)

        Dim Th As Object
        Dim L As Object
        Dim M As Object


        If LFENA = 0.0 Then
            Th = 1.0
        Else
            ' Conduct 16.2 gives M 1.62; the floor of 1 keeps M positive for the square root.
            M = Conduct / 10 'Lambda varnd i W/m K
            'Phenta för metall kongström 16.2 W/m K
            If M < 1 Then
                M = 1
            End If
            L = Sqrt(Hin * 2 / (M * HFENA))
            Th = Exp(2 * L * LFENA) - 1
            Th = Th / ((Exp(2 * L * LFENA) + 1) * L * LFENA)
        End If
        Hut = Hin * (1 + 2 * Th * LFENA / DFENA)

    End Sub

    Public Sub Pdrop(ByVal Passes As Object, ByVal Re As Object, ByVal density As Object,
     ByVal velocity As Object, ByVal Diameter As Object, ByVal viscosity As Object,
     ByVal Widthch As Object, ByVal Widthoch As Object, ByVal Wall As Object, ByVal l As Object,
     ByVal Beta As Object, ByVal Delning As Object, ByVal Refla As Object,
     ByVal Turbulator As Object, ByVal text As Object, ByVal Stagtyp As Object, ByRef Pdrop As Object)


        ' Re is recomputed from density, velocity, diameter and viscosity, so the value passed in
        ' is ignored.
        Re = density * velocity * Diameter / viscosity
        Dim EntranceLoss As Double
        Dim Contpdrop As Double
        Dim f As Double
        Dim turbmult As Double


        Dim Porosity As Double
        ' Widthch 0.002, Widthoch 0.002 and Wall 0.0005 give 0.002/0.005 = 0.4, so (1 - 0.4)^2
        ' adds 0.36, and the laminar loss becomes 1.36.
        Porosity = Widthch / (Widthch + Widthoch + 2 * Wall)

        If Re <= 2100 Then
            EntranceLoss = 0.75
            EntranceLoss = EntranceLoss + 0.25
        Else
            'Basic modell
            EntranceLoss = 0.496786 - 0.266609 * Porosity - 0.222676 * Porosity ^ 2 'R2=0.927
        End If

        EntranceLoss = (1 - Porosity) ^ 2 + EntranceLoss
        'dry fric modell
        f = 24 / Re
        ' turbulent modell
        If Re >= 2100 Then f = 0.125 / Re ^ 0.32 + 0.0014


        Dim tilldiff As Double
        Dim Extra_DP As Double
        Dim Houghtonmultfriction As Double
        Dim Reynoldsx As Double
        Dim Semidry_friction As Double
        Dim dpstartconst As Double
        If Delning = 0 Then
            tilldiff = 1    'default friction in open channels with no spacer
        Else
            '   TURBULATED FIRST APPR.
            turbmult = 1
            Reynoldsx = 29.1 * Re ^ (0.67 - 0.00006 * Delning / Diameter - 0.49 * turbmult) 'seems ok for homogen channels H & R 364
            Houghtonmultfriction = (0.001 * Delning / Diameter) ^ (-0.00000166 * Re - 0.33 * turbmult)
            ' Porosity is reused for Refla/Diameter; the entrance loss was already fixed above.
            Porosity = Refla / Diameter
            dpstartconst = 1.37 - 0.000157 * Delning / Diameter ' linear interpolation from compact to large channel - high porosity #5.51h
            If dpstartconst < 0 Then dpstartconst = 0
            Semidry_friction = Porosity ^ dpstartconst   'turbulator...brus. ctye
            Extra_DP = turbmult ^ (4.59 + 0.00000411 * Re - 0.00015 * Delning / Diameter)
            ' CInt rounds the model value to a whole percent before /100; since turbmult is 1,
            ' Extra_DP is 1.
            tilldiff = CInt(ExtremeValueB_Offset_model(Widthch * 1000, Re)) / 100 * (1 + (Reynoldsx * Houghtonmultfriction * Semidry_friction * Extra_DP * 1 * Sin(Beta)) ^ (15 / 16)) ^ (16 / 15)
        End If


        ' When Delning is 0, turbmult keeps its default 0, so "E" takes the tilldiff·f branch with
        ' tilldiff 1 and f is unchanged; "S" and other letters also leave f unchanged.
        Select Case UCase(Mid(Turbulator, 1, 1))
            Case "D"
                f = tilldiff * f
            Case "E"
                If turbmult = 1 Then
                    f = (1 + tilldiff) * f / 2
                Else
                    f = tilldiff * f
                End If
            Case "S"
                f = f
        End Select

        If Stagtyp > 1.5 Then f = f * (1 + (Diameter / Delning) ^ 0.7)

        Contpdrop = (f * l * 4 / Diameter + EntranceLoss)
        ' Pressure drop is Passes·(4fL/D + K)·ρv²/2.
        Pdrop = (Passes * Contpdrop * density * velocity ^ 2) / 2

    End Sub

    Public Sub PdropBypass(ByVal Volumeflowrate As Object, ByVal Pressuredrop As Object,
                   ByVal density As Object, ByVal Height As Object,
                   ByRef Width As Object, ByRef BPSCode As Object)
        Dim bypasscoeff As Double
        Dim BypassVelocity As Double
        Dim BypassArea As Double

        ' Densities below 0.1 are replaced by 1.2 before the velocity is computed.
        If density < 0.1 Then density = 1.2

        If BPSCode >= 1101 Then bypasscoeff = 2
        If BPSCode = 1011 Or BPSCode = 1001 Then bypasscoeff = 1.4

        If BPSCode = 1 Or BPSCode = 11 Then bypasscoeff = 2
        If BPSCode = 101 Or BPSCode = 111 Then bypasscoeff = 4

        ' For codes 1001 and above, listed heights are mapped to the table values; Height is
        ' ByVal, so the caller's value is untouched.
        If BPSCode >= 1001 Then
            Select Case Height
                Case 0.49
                    Height = 0.352
                Case 0.59
                    Height = 0.437
                Case 0.74
                    Height = 0.522
                Case 0.84
                    Height = 0.607
                Case 0.99
                    Height = 0.777
                Case 1.18
                    Height = 0.947
                Case 1.48
                    Height = 1.202
                Case 1.68
                    Height = 1.372
                Case 1.98
                    Height = 1.627
                Case 2.22
                    Height = 1.566
                Case 2.52
                    Height = 1.821
                Case 2.97
                    Height = 2.331
            End Select
        End If

        ' Velocity comes from Pressuredrop = bypasscoeff·ρv²/2.
        BypassVelocity = Sqrt(2 * Pressuredrop / (density * bypasscoeff))
        BypassArea = Volumeflowrate / BypassVelocity

        If BPSCode >= 1001 Then
            Width = (BypassArea / Height) + 0.04
        Else
            Width = BypassArea / Height
        End If


        Width = Width * 1000
        ' Converts to millimetres and rounds to the nearest 10 from the truncated integer: 0.0234
        ' m → 23 → Int(2.8)=2 → 20; 0.0256 m → 25 → 3 → 30.
        Width = 10 * Int(Int(Width) / 10 + 0.5)
        Width = System.Math.Round(Width, 0)

    End Sub


End Class
