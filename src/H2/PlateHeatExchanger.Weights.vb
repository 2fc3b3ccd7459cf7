' Computes weights of two plate heat exchanger parts from plate dimensions. Weight_Bypass adds two
' steel sheet layers to a share of Weight_GableC, and Weight_Lim scales a profile length,
' shortened via BreddModule, by a factor picked per plate length group; unmatched codes or lengths
' yield 0.
Option Strict Off
Option Explicit On

Imports System.ServiceModel

Partial Public Class PlateHeatExchanger
    Function Weight_Bypass(ByVal Bredd, ByVal Langd, ByVal BypassCode)
        Dim Thick As Double
        ' Lengths 500, 600 and 1200 take 1 mm sheet; every other length takes 1.5 mm.
        If Langd = 500 Or Langd = 600 Or Langd = 1200 Then
            Thick = 0.001
        Else
            Thick = 0.0015
        End If
        Dim density As Double
        density = 7800
        'density of material is needed. However, placeholder is used (mild steel)

        If BypassCode = 1 Then 'Ogeno bottom
            Weight_Bypass = 2 * Thick * density * (((Bredd + 0.017) * (Langd - 4)) / 1000 + 2 * (Bredd + 0.017) * 0.035) + Weight_GableC(Langd) / 2
        ElseIf BypassCode = 11 Then 'Ogeno top
            ' Code 11 widens the margin from 0.017 to 0.034 and adds the full gable weight instead
            ' of half.
            Weight_Bypass = 2 * Thick * density * (((Bredd + 0.034) * (Langd - 4)) / 1000 + 2 * (Bredd + 0.034) * 0.035) + Weight_GableC(Langd)
        Else  'the code is not equal to 1 or 11
            Weight_Bypass = 0
        End If
    End Function
    Function Weight_Lim(ByVal ProfilLength, ByVal PlateLangd) 'vikt för listan

        Dim Thick As Double
        Thick = 0.0225
        Dim density As Double
        density = 1500
        Weight_Lim = 0

        ' Factors 4, 16 and 36 rise with length group; any length outside these lists keeps the 0
        ' set above.
        If PlateLangd = 500 Or PlateLangd = 600 Or PlateLangd = 700 Or PlateLangd = 750 Or PlateLangd = 850 Or PlateLangd = 1000 Then
            Weight_Lim = 4 * (ProfilLength - 0.04 * BreddModule(PlateLangd, ProfilLength)) * (0.01 * Thick) * density
        ElseIf PlateLangd = 1200 Or PlateLangd = 1400 Or PlateLangd = 1500 Or PlateLangd = 1700 Or PlateLangd = 2000 Then
            Weight_Lim = 16 * (ProfilLength - 0.04 * BreddModule(PlateLangd, ProfilLength)) * (0.01 * Thick) * density
        ElseIf PlateLangd = 2250 Or PlateLangd = 2550 Or PlateLangd = 3000 Then
            Weight_Lim = 36 * (ProfilLength - 0.04 * BreddModule(PlateLangd, ProfilLength)) * (0.01 * Thick) * density
        End If
    End Function

End Class
