''' <summary>
''' Tests RotorUnit built from dash-separated type keys, with an optional comma list of overrides
''' and accessory codes. It checks the parsed rotor, casing and drive values, the refusal of bad
''' keys, weights summed from the parts, and prices read from a temporary price-list file.
''' </summary>
Public Class RotorUnitTests

    ''' <summary>
    ''' B gives a well height of 1.8, 2 a depth of 200, S a solid style, H horizontal, 1200 the
    ''' diameter and CS the standard casing.
    ''' </summary>
    Private Const CasedKey As String = "ST1-B2-SH-1200-CS-K3-0-0"

    <Fact>
    Public Sub FourSegmentKeyBuildsARotorWithoutCasingOrDrive()
        ' A gives a well height of 1.5, 5 a depth of 250, G a segmented style and V vertical.
        Dim unit As New RotorUnit("SE1-A5-GV-800")

        Assert.Equal("TORVOTOR SE1-800", unit.typeString())
        Assert.Equal(250, unit.Rotor.DepthType)
        Assert.Equal(Rotor.RotorStyle.Segmented, unit.Rotor.Style)
        Assert.False(unit.Rotor.Horizontal)
        Assert.Equal(0, unit.Casing.Height)
        Assert.Equal(Driveunit.Drives.driveNone, unit.Driveunit.Drivetype)
    End Sub

    <Fact>
    Public Sub EightSegmentKeyBuildsTheSmallestCasingAndTheDrive()
        Dim unit As New RotorUnit(CasedKey)

        Assert.Equal("TORVOTOR ST1-1200 - CS1400x1300 - K", unit.typeString())
        ' The standard margin is 100, so height is 1200 + 100 = 1300, length is 1300 + 100 for the
        ' drive = 1400, and depth is 200 + 100 = 300.
        Assert.Equal(1300, unit.Casing.Height)
        Assert.Equal(1400, unit.Casing.Length)
        Assert.Equal(300, unit.Casing.Depth)
        Assert.Equal("N63-3", unit.Driveunit.DriveName)
    End Sub

    <Fact>
    Public Sub SecondKeyLineOverridesTheCasingSizeAndClosesTheSidePanels()
        Dim unit As New RotorUnit(CasedKey & ",W1500,H1400,CSP")
        Dim open As New RotorUnit(CasedKey & ",W1500,H1400")

        Assert.Equal(1500, unit.Casing.Length)
        Assert.Equal(1400, unit.Casing.Height)
        Assert.True(unit.Casing.ClosedSidePanels)
        Assert.False(open.Casing.ClosedSidePanels)
        ' Closed panels add 2 * (1.4 + 1.5) * 0.3 m² of steel.
        Assert.True(unit.Casing.getWeight() > open.Casing.getWeight())
    End Sub

    ''' <summary>
    ''' X is not a well height that GetRotorWellHeight accepts, and XX1 is not a rotor type that
    ''' GetRotorFoil accepts.
    ''' </summary>
    <Theory>
    <InlineData("ST1-B2-SH 1200")>
    <InlineData("ST1-B2X-SH-1200")>
    <InlineData("ST1-B2-SH-12X0")>
    <InlineData("ST1-B2-SH-1200-NC-K3-0-0")>
    <InlineData("ST1-B2-SH-1200-CS-ZZ-0-0")>
    <InlineData("ST1-X2-SH-1200")>
    <InlineData("XX1-B2-SH-1200")>
    Public Sub InvalidKeysAreRefused(key As String)
        Assert.Throws(Of ArgumentException)(Function() New RotorUnit(key))
    End Sub

    <Fact>
    Public Sub WeightIsTheSumOfItsParts()
        Dim unit As New RotorUnit(CasedKey)

        ' Rotor: pi/4 * 1.2^2 * 0.2 * 2700 * 0.00007 * 2.2 / 0.0018
        Assert.Equal(52.25, unit.Rotor.getWeight(), 2)
        Assert.Equal(unit.Casing.getWeight() + unit.Rotor.getWeight() + unit.Driveunit.getWeight(), unit.getWeight(), 6)
        ' With open side panels this is 2 * (1.3 * 1.4 - pi/4 * 1.2^2) = 1.378 m², which times
        ' 7850 * 0.0015 comes to about 16.2 kg.
        Assert.True(unit.Casing.getWeight() > 0)
        Assert.Equal(5.4, unit.Driveunit.getWeight())
    End Sub

    <Fact>
    Public Sub PriceIsReadFromThePriceList()
        Dim file As String = IO.Path.GetTempFileName()
        IO.File.WriteAllLines(file, {"CURRENCY;SEK", "ROTOR;ST1;1000;1000", "ROTOR;ST1;2000;2000",
                                     "CASING;CS;1300;500", "MOTOR;N63-3;;300", "BNP;;1200;50"})
        Try
            ' Rotor 1200 interpolated between 1000 and 2000, casing, motor and BNP.
            Assert.Equal(2050, New RotorUnit(CasedKey).getPrice(file), 6)
            Assert.Equal("SEK", New RotorUnit(CasedKey).getPriceListCurrency(file))
            ' There is no ROTOR row for SE1, so its price is 999999.
            Assert.Equal(999999, New RotorUnit("SE1-A5-GV-800").getPrice(file))
        Finally
            IO.File.Delete(file)
        End Try

        Dim missing As String = IO.Path.Combine(IO.Path.GetTempPath(), "no-such-price-list.csv")
        ' A failed openFile leaves no list open, so the price is 999999.
        Assert.Equal(999999, New RotorUnit(CasedKey).getPrice(missing))
        Assert.Equal("", New RotorUnit(CasedKey).getPriceListCurrency(missing))
    End Sub

    <Fact>
    Public Sub DriveunitChoosesTheMotorByRotorTypeAndDiameterBand()
        ' The same diameter gets a different motor for ST1 and ST3, so the rotor type takes part
        ' in the choice.
        Assert.Equal("N71-3", New RotorUnit("ST1-B2-SH-1700-CS-K3-0-0").Driveunit.DriveName)
        Assert.Equal("N63-3", New RotorUnit("ST3-B2-SH-1700-CS-K3-0-0").Driveunit.DriveName)
    End Sub

End Class
