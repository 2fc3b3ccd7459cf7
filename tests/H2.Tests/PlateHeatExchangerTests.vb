''' <summary>
''' Tests the exchanger's public entry points: Get_Standards parsing and error codes,
''' Get_Calculation, and the CrossH2 and Plate models. The Get_Price test checks that the product
''' code it returns goes back through Get_Standards to the same price and sizes. Each test builds
''' its own exchanger and arrays, so no state is shared between tests.
''' </summary>
Public Class PlateHeatExchangerTests

    ''' <summary>
    ''' Read at Get_Standards' positions: size 0600, plate width 1000, spacing 025, coating DB,
    ''' frame 6, bypass 1 and overall width 1200. That gives a bypass width of 1200 - 1000 = 200 mm.
    ''' </summary>
    Private Const ValidCode As String = "H2A0600-1000-025-00DB-6---1-1200"

    ''' <summary>
    ''' A new array is built on each call, so a test can change one copy without affecting the
    ''' others.
    ''' </summary>
    Private Shared Function Inlet() As Double()
        ' CrossH2 and Plate layout: warm side in 1 to 4, cold side in 5 to 8, width in metres,
        ' passes, bypass code and pressure.
        Dim VIN(20) As Double
        VIN(1) = 1.5 : VIN(2) = 101325 : VIN(3) = 22 : VIN(4) = 0.005
        VIN(5) = 1.5 : VIN(6) = 101325 : VIN(7) = -5 : VIN(8) = 0.002
        VIN(9) = 1.2 : VIN(10) = 1 : VIN(13) = 101325
        Return VIN
    End Function

    <Fact>
    Public Sub GetStandardsPricesAValidCode()
        Dim OUT(11) As Double
        Call New PlateHeatExchanger().Get_Standards(0, 0, ValidCode, 0, 0, OUT)

        Assert.Equal(0, OUT(0))
        ' Spacing "025" maps to a maximum length of 2000.
        Assert.Equal(2000, OUT(2))
        Assert.True(OUT(3) > 0)
        ' OUT(4) is the width in millimetres, while the price input gets it in metres.
        Assert.Equal(1200, OUT(4))
        Assert.Equal(600, OUT(5))
    End Sub

    ''' <summary>
    ''' "H" makes Substring(0, 2) throw, a 31-character code fails the length check, and "X600"
    ''' fails CInt for the size.
    ''' </summary>
    <Theory>
    <InlineData("H", 1013)>
    <InlineData("H2A0600-1000-025-00DB-6---1-120", 1014)>
    <InlineData("H2AX600-1000-025-00DB-6---1-1200", 1001)>
    Public Sub GetStandardsRefusesABadCode(code As String, expected As Integer)
        Dim OUT(11) As Double
        Call New PlateHeatExchanger().Get_Standards(0, 0, code, 0, 0, OUT)

        Assert.Equal(expected, OUT(0))
    End Sub

    <Fact>
    Public Sub GetCalculationGivesOutletTemperaturesAndRefusesAWrongLength()
        ' VIN(0) = 0 makes calcIn(10) = 1 and VIN(9) = 1 sets the flag. OUT(0) stays 0 only
        ' because the new array starts at 0, since Get_Calculation does not write it on success.
        Dim VIN() As Double = {0, 1.5, 101325, 22, 0.005, 1.5, 101325, -5, 0.002, 1}
        Dim OUT(21) As Double
        Dim exchanger As New PlateHeatExchanger
        exchanger.Get_Calculation(0, 0, VIN, ValidCode, 0, 0, OUT)

        Assert.Equal(0, OUT(0))
        Assert.InRange(OUT(12), -5, 22)
        Assert.InRange(OUT(16), -5, 22)

        ' The reused OUT array has OUT(0) overwritten by the length error.
        exchanger.Get_Calculation(0, 0, VIN, "H2A0600", 0, 0, OUT)
        Assert.Equal(1014, OUT(0))
    End Sub

    <Fact>
    Public Sub GetPricePricesTheDamperAndReturnsAProductCodeThatGetStandardsReads()
        Dim pricein(14), priceout(30) As Double
        ' Frame 1 writes "6", bypass 1 writes "1", multiplier 1 adds no prefix and no coating flag
        ' gives "0000", which together produce the code expected below.
        pricein(2) = 1 : pricein(4) = 1.2 : pricein(5) = 0.2 : pricein(6) = 1
        pricein(7) = 0.5 : pricein(8) = 9 : pricein(10) = 1 : pricein(14) = 10
        Dim productCode As String = Nothing
        Dim exchanger As New PlateHeatExchanger
        exchanger.Get_Price(pricein, priceout, "H20600/2.5", productCode)

        Assert.True(priceout(21) > 0)
        Assert.True(priceout(23) > 0)
        Assert.InRange(priceout(26), priceout(23) * 0.9 - 1, priceout(23) * 0.9 + 1)
        Assert.Equal("H2A0600-1000-025-0000-6---1-1200", productCode)

        Dim OUT(11) As Double
        ' Get_Standards rebuilds "H2" & "0600" & "/2.5" as the type. It sets slots 7, 8 and 14 to
        ' 0, so equal prices require that priceout(21) ignores them.
        exchanger.Get_Standards(0, 0, productCode, 0, 0, OUT)
        Assert.Equal(0, OUT(0))
        Assert.Equal(priceout(21), OUT(3))
        Assert.Equal(600, OUT(5))
        Assert.Equal(1200, OUT(4))
    End Sub

    <Fact>
    Public Sub CrossH2ReturnsABypassWidthAndRefusesSizeAndChannel()
        Dim VIN() As Double = Inlet()
        ' This is the slot that Get_Calculation fills with its 0-or-1 flag from VIN(9).
        VIN(11) = 1
        Dim VOUT(50) As Double
        Dim exchanger As New PlateHeatExchanger
        exchanger.CrossH2(VIN, 600, 2.5, VOUT)

        Assert.Equal(0, VOUT(0))
        Assert.True(VOUT(35) > 0)
        Assert.InRange(VOUT(23), -5, 22)
        ' The condensate is in kg/h: the warm flow times the drop in moisture content.
        Assert.InRange(VOUT(31) / (VIN(1) * 3600 * (VIN(4) - VOUT(24))), 0.95, 1.05)

        ' VOUT is reused, and each refusal overwrites VOUT(0): 1100 for size 650 and 1101 for
        ' spacing 2.2.
        exchanger.CrossH2(VIN, 650, 2.5, VOUT)
        Assert.Equal(1100, VOUT(0))
        exchanger.CrossH2(VIN, 600, 2.2, VOUT)
        Assert.Equal(1101, VOUT(0))
    End Sub

    <Fact>
    Public Sub PlateGivesOutletTemperaturesAndRefusesASize()
        Dim VOUT(50) As Double
        Dim exchanger As New PlateHeatExchanger
        exchanger.Plate(Inlet(), 600, 2.5, VOUT)

        Assert.Equal(0, VOUT(0))
        Assert.InRange(VOUT(23), -5, 22)
        Assert.InRange(VOUT(27), -5, 22)

        exchanger.Plate(Inlet(), 650, 2.5, VOUT)
        Assert.Equal(1100, VOUT(0))

        ' Humid warm air takes the effectiveness correction, and the bypass passes after it
        ' still condense, in kg/h.
        Dim humid() As Double = Inlet()
        ' This raises the warm inlet to 25 degrees and 0.012 moisture and sets the same flag slot
        ' as in the CrossH2 test.
        humid(3) = 25 : humid(4) = 0.012 : humid(11) = 1
        exchanger.Plate(humid, 600, 2.5, VOUT)
        Assert.InRange(VOUT(34), 16, 18)
        Assert.InRange(VOUT(31) / (humid(1) * 3600 * (humid(4) - VOUT(24))), 0.95, 1.05)
    End Sub

End Class
