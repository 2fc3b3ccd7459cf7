''' <summary>
''' Builds the 32-character plate product code that Get_Standards reads back, for example
''' "H2A0600-1000-025-00DB-6---1-1200", with a leading "2x" for two units.
''' </summary>
Public Class ProductCodeCreator

    ''' <summary>
    ''' Both numbers are read back from norvotecType, and spacing is used only at the end to build
    ''' the spacing field.
    ''' </summary>
    Public Sub BuildPlateProductCode(ByRef pricein() As Double, ByRef priceout() As Double, ByRef norvotecType As String, ByRef productCode As String)
        Dim plate As New PlateHeatExchanger
        Dim spacing, plateLength As Double
        Dim coatingText, frameText, bypassText As String

        plate.ExtractNumbers(norvotecType, spacing, plateLength)

        ' The coating flags are checked in the order DB, DA, DC, so DB wins when more than one is
        ' set. Get_Standards reads back only the last two characters.
        If pricein(11) = 1 Then
            coatingText = "00DB"
        ElseIf pricein(12) = 1 Then
            coatingText = "00DA"
        ElseIf pricein(13) = 1 Then
            coatingText = "00DC"
        Else
            coatingText = "0000"
        End If

        ' This reverses Get_Standards' frame mapping. Codes 2 and 4 become "2" and "7", and
        ' everything else becomes "6", which reads back as 1.
        Select Case pricein(2)
            Case 2
                frameText = "2"
            Case 4
                frameText = "7"
            Case Else
                frameText = "6"
        End Select

        ' Bypass codes 1 and 11 are written as "1" and "5", two of the characters Get_Standards
        ' maps back to those codes.
        Select Case pricein(6)
            Case 1
                bypassText = "1"
            Case 11
                bypassText = "5"
            Case Else
                bypassText = "0"
        End Select

        ' The plate width is the overall width minus the bypass width. For example, 1.2 and 0.2
        ' give "1000", spacing 2.5 gives "025", and the overall width gives "1200".
        productCode = norvotecType.Substring(0, 2) & plate.material(pricein(1)) & norvotecType.Substring(2, 4) & "-" &
            Format(Math.Round((pricein(4) - pricein(5)) * 1000), "0000") & "-" & Format(Math.Round(spacing * 10), "000") & "-" &
            coatingText & "-" & frameText & "---" & bypassText & "-" & Format(Math.Round(pricein(4) * 1000), "0000")

        ' Get_Standards strips this prefix again and turns it back into a multiplier of 2.
        If pricein(10) = 2 Then productCode = "2x" & productCode
    End Sub

End Class
