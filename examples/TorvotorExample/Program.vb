''' <summary>
''' Builds a RotorUnit from a type key and prints its type string, weight, price and version.
''' </summary>
Module Program

    Function Main(args As String()) As Integer
        If args.Length < 1 Or args.Length > 2 Then
            Console.WriteLine("usage: TorvotorExample <type key> [price list]")
            Return 1
        End If

        ' The same path goes to both getPrice and getPriceListCurrency below, so the price and its
        ' currency come from one list.
        Dim priceList As String = IO.Path.Combine(AppContext.BaseDirectory, "PriceList.csv")
        If args.Length = 2 Then priceList = args(1)

        Dim unit As RotorUnit
        ' Only an ArgumentException from the constructor is reported and gives exit code 1; any
        ' other exception propagates out of Main.
        Try
            unit = New RotorUnit(args(0))
        Catch ex As ArgumentException
            Console.WriteLine(ex.Message)
            Return 1
        End Try

        Console.WriteLine("Type:    " & unit.typeString())
        ' The rounding changes only the printed values.
        Console.WriteLine("Weight:  " & Math.Round(unit.getWeight(), 1) & " kg")
        Console.WriteLine("Price:   " & Math.Round(unit.getPrice(priceList), 2) & " " & unit.getPriceListCurrency(priceList))
        Console.WriteLine("Version: " & unit.getVersion())
        Return 0
    End Function

End Module
