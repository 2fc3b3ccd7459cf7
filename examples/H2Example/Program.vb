''' <summary>
''' Does a COM host's part for the H2 library: Get_Standards on a product code and, with input
''' values, Get_Calculation and Plate, printing the slots they return.
''' </summary>
Module Program

    Function Main(args As String()) As Integer
        If args.Length <> 1 And args.Length <> 11 Then
            Console.WriteLine("usage: H2Example <product code> [VIN(0) .. VIN(9) of Get_Calculation]")
            Return 1
        End If

        Dim exchanger As New PlateHeatExchanger
        Dim code As String = args(0)
        Dim standardsOut(11) As Double
        exchanger.Get_Standards(0, 0, code, 0, 0, standardsOut)
        PrintSlots("Get_Standards OUT", standardsOut)
        If standardsOut(0) <> 0 Then Return 1
        If args.Length = 1 Then Return 0

        Dim VIN(9) As Double
        For i As Integer = 0 To 9
            VIN(i) = Val(args(i + 1))
        Next
        Dim calculationOut(21) As Double
        exchanger.Get_Calculation(0, 0, VIN, code, 0, 0, calculationOut)
        PrintSlots("Get_Calculation OUT", calculationOut)

        ' Plate takes the CrossH2 layout: inlet values in 1 to 8, width in metres, passes, bypass
        ' and pressure, with size and channel apart.
        Dim plateIn(20), plateOut(50) As Double
        For i As Integer = 1 To 8
            plateIn(i) = VIN(i)
        Next
        plateIn(9) = standardsOut(4) / 1000
        plateIn(10) = 1
        plateIn(11) = VIN(9)
        plateIn(13) = 101325
        exchanger.Plate(plateIn, standardsOut(5), Val(Right(code, 32).Substring(13, 3)) / 10, plateOut)
        PrintSlots("Plate VOUT", plateOut)
        Return 0
    End Function

    Private Sub PrintSlots(title As String, values() As Double)
        Console.WriteLine(title)
        For i As Integer = 0 To values.Length - 1
            If i = 0 Or values(i) <> 0 Then Console.WriteLine("  " & i & ": " & values(i))
        Next
    End Sub

End Module
