''' <summary>
''' Prices a damper assembly for an exchanger and returns a purchase price and a sell price. The
''' array-based GetDamperPrice reads the widths, type code, flags and discount from fixed indexes of
''' pricein. It derives a four-character exchanger number from the type string and picks the
''' component helpers by damper type. It then sums the component prices, applies the flag
''' surcharges, the discount and a price lift, and rounds the results into priceout. Each helper
''' looks up a table keyed on the exchanger number and returns its price through a ByRef parameter,
''' so no state is kept between calls.
''' </summary>
Public Class Damper

    ''' <summary>
    ''' Inputs are read by index: 4 is total width, 5 is bypass width, 7 is damper width, 8 is the
    ''' type code, 9 and 11 are flags tested against 1, and 14 is a discount percent. Only
    ''' priceout(23) and priceout(26) are written, so priceout needs at least 27 slots. The
    ''' four-argument GetDamperPrice calls inside resolve by argument types to the overload further
    ''' down, not to this sub.
    ''' </summary>
    Public Sub GetDamperPrice(ByVal pricein() As Double, ByRef priceout() As Double, ByVal sNorvotecType As String)


        'Calculates damper price in SEK

        'Returns PurchasePrice in pricout(23)
        'Returns SellPrice in pricout(26)

        'DamperTypes
        ' 1    |   2     |  Bypassdamper 50%
        ' 3            |  Tredje spjällåda
        ' 4            |  99/1-fördelning Damperprincip
        ' 7   |   8     |  Cirkulerdamper &  Bypassdamper 95%
        ' 9   |   14    |  Cirkulerdamper
        ' 10  |   17    |  Bypassboxdamper 10%
        ' 12  |   42    |  Tvåspjällåda Damperprincip
        ' 13  |   43    |  Integreradspjällåda
        ' 15            |  Dubbel integreradspjällåda
        ' 32            |  Enkel Maskinhusdamper integreradespjällåda
        ' 33            |  Radiatorspjäll & 99/1-fördelning
        ' 34  |   38    |  Cirkulerdamper & 10% bypassdamper
        ' 35            |  Motorhusdamper integreradespjällåda
        ' 37  |   44    |  Tvåspjällåda medradiatorspjäll Damperprincip
        ' 39  |   40    |  Cirkulerdamper & 5% bypassdamper
        '   41          |  Bypassboxdamper 5%


        Dim DamperMarg, DamperBypass, DamperBypass5, DamperBypass10, DamperEngineShelf As Double
        Dim DamperLinkage, DamperDamperCirculate, DamperDamper3Factor As Double
        Dim DamperType As Integer
        Dim SellPrice As Double
        Dim TotalWidth, BypassWidth As Double
        Dim DamperWidth, ExchangerWidth As Double
        Dim DamperNo As String

        ' Widths are scaled by 1000 to match the scale the helpers interpolate over, where 200
        ' maps to the table minimum and 900 to the maximum; 1.4 becomes 1400.
        TotalWidth = pricein(4) * 1000
        BypassWidth = pricein(5) * 1000
        DamperWidth = pricein(7) * 1000
        ' CInt rounds a fractional code to the nearest integer, so 8.6 selects the case for 9.
        DamperType = CInt(pricein(8))

        ' This is the width left for the exchanger part once the bypass is taken off. For example
        ' 1400 - 400 = 1000.
        ExchangerWidth = TotalWidth - BypassWidth

        ' Every helper keys its table on this four-character number, and a number missing from a
        ' table yields 0 or leaves the passed-in value unchanged.
        DamperNo = GetExchangerNumber(sNorvotecType)

        ' A type code that matches no Case leaves DamperBypass at 0, so only the +5 flag surcharge
        ' can make the prices nonzero.
        Select Case DamperType
            'artno		        name
            'A114		cirkulerspjäll
            '		        rörlänkage
            Case 9, 14
                ' One bypass-style damper priced over the full damper width.
                Call GetDamperForBypassPrice(DamperNo, DamperWidth, DamperBypass)

            ' Same as 9 and 14, plus an engine shelf sized by the total width.
            Case 35
                Call GetDamperForBypassPrice(DamperNo, DamperWidth, DamperBypass)
                Call GetEngineShelfPrice(DamperNo, TotalWidth, DamperEngineShelf)
                DamperBypass = DamperBypass + DamperEngineShelf


            ' The damper is priced over DamperWidth, while its width-step surcharge is based on
            ' ExchangerWidth.
            Case Is = 1, 2
                'A100		bypassspjäll 50%
                'A104		cirkulerspjäll
                '		        rörlänkage		
                Call GetDamperPrice(DamperNo, DamperWidth, ExchangerWidth, DamperBypass)

            ' Same as types 1 and 2, plus an engine shelf.
            Case Is = 32
                'A100		bypassspjäll 50%
                'A104		cirkulerspjäll
                'A110		ramstag		
                '		        rörlänkage
                Call GetDamperPrice(DamperNo, DamperWidth, ExchangerWidth, DamperBypass)
                Call GetEngineShelfPrice(DamperNo, TotalWidth, DamperEngineShelf)
                DamperBypass = DamperBypass + DamperEngineShelf

            ' The exchanger part and the bypass part each get their own bypass-style damper, and
            ' one linkage priced over the total width is added.
            Case Is = 13, 43
                'A100		bypassspjäll 50%
                'A112		2st spjäll maskinhus	Heights=4
                Call GetDamperForBypassPrice(DamperNo, (ExchangerWidth), DamperBypass)
                'A100		bypassspjäll 50%
                Call GetDamperForBypassPrice(DamperNo, (BypassWidth), DamperBypass5)
                'A110		ramstag		
                '		2x rörlänkage
                Call GetLinkagePrice(DamperNo, TotalWidth, DamperLinkage)
                DamperBypass = DamperBypass + DamperBypass5 + DamperLinkage

            ' The exchanger width is halved. One half is priced as a bypass-style damper and the
            ' other half plus the bypass goes to the overload. With total 1400 and bypass 400,
            ' this is a 500-wide damper and a 900-wide one, whose step term is Int(900/1001)=0.
            Case Is = 4
                'A100		bypassspjäll 50%
                Call GetDamperForBypassPrice(DamperNo, (ExchangerWidth / 2), DamperBypass)
                'A103		1/3-delning
                Call GetDamperPrice(DamperNo, ((ExchangerWidth / 2)) + BypassWidth, ((ExchangerWidth / 2)) + BypassWidth, DamperMarg)
                DamperBypass = DamperBypass + DamperMarg

            Case Is = 15
                'A100		bypassspjäll 50%
                Call GetDamperForBypassPrice(DamperNo, ExchangerWidth / 2, DamperBypass)
                ' Doubled because both exchanger halves get a damper of the same width.
                DamperBypass = 2 * DamperBypass
                'A100		bypassspjäll 50%
                Call GetDamperForBypassPrice(DamperNo, (BypassWidth), DamperBypass5)
                'A110		ramstag		
                '		2x rörlänkage
                Call GetLinkagePrice(DamperNo, TotalWidth, DamperLinkage)
                ' Doubled to match the two halves, each with its own linkage.
                DamperLinkage = 2 * DamperLinkage
                DamperBypass = DamperBypass + DamperBypass5 + DamperLinkage

            ' Priced like type 4, plus an engine shelf.
            Case Is = 33
                'A100		bypassspjäll 50%
                Call GetDamperForBypassPrice(DamperNo, (ExchangerWidth / 2), DamperBypass)
                'A103		1/3-delning
                Call GetDamperPrice(DamperNo, (ExchangerWidth / 2) + BypassWidth, (ExchangerWidth / 2) + BypassWidth, DamperMarg)
                Call GetEngineShelfPrice(DamperNo, TotalWidth, DamperEngineShelf)
                DamperBypass = DamperBypass + DamperMarg + DamperEngineShelf

            Case Is = 3
                ' The bypass-width damper price is scaled by the factor. Exchanger numbers the
                ' factor table does not list give a factor of 0, so the price for type 3 becomes
                ' 0.
                Call GetDamperForBypassPrice(DamperNo, (BypassWidth), DamperBypass)
                Call GetDamper3Factor(DamperNo, DamperDamper3Factor)
                ' Type 3 is priced as the bypass-width damper times a size-dependent factor.
                DamperBypass = DamperBypass * DamperDamper3Factor

            ' A single bypass-style damper over the bypass width only.
            Case 10, 17, 41
                Call GetDamperForBypassPrice(DamperNo, BypassWidth, DamperBypass)
            ' A circulating damper over the damper width plus a bypass damper over the bypass
            ' width. All four codes share this pricing.
            Case Is = 7, 8, 39, 40
                Call GetDamperPrice(DamperNo, DamperWidth, ExchangerWidth, DamperDamperCirculate)
                Call GetDamperForBypassPrice(DamperNo, (BypassWidth), DamperBypass5)
                DamperBypass = DamperDamperCirculate + DamperBypass5

            ' Same as 7, 8, 39 and 40, plus an engine shelf.
            Case Is = 34, 38
                Call GetDamperPrice(DamperNo, DamperWidth, ExchangerWidth, DamperDamperCirculate)
                Call GetDamperForBypassPrice(DamperNo, (BypassWidth), DamperBypass10)
                Call GetEngineShelfPrice(DamperNo, TotalWidth, DamperEngineShelf)
                DamperBypass = DamperDamperCirculate + DamperBypass10 + DamperEngineShelf

            ' Priced like type 4, plus an extra bypass-style damper over the bypass width.
            Case Is = 12, 42
                Call GetDamperForBypassPrice(DamperNo, (ExchangerWidth / 2), DamperBypass)
                Call GetDamperPrice(DamperNo, (ExchangerWidth / 2) + BypassWidth, (ExchangerWidth / 2) + BypassWidth, DamperMarg)
                Call GetDamperForBypassPrice(DamperNo, (BypassWidth), DamperBypass5)
                DamperBypass = DamperBypass + DamperMarg + DamperBypass5

            ' Same as 12 and 42, plus an engine shelf.
            Case Is = 37, 44
                Call GetDamperForBypassPrice(DamperNo, (ExchangerWidth / 2), DamperBypass)
                Call GetDamperPrice(DamperNo, (ExchangerWidth / 2) + BypassWidth, (ExchangerWidth / 2) + BypassWidth, DamperMarg)
                Call GetDamperForBypassPrice(DamperNo, (BypassWidth), DamperBypass5)
                Call GetEngineShelfPrice(DamperNo, TotalWidth, DamperEngineShelf)
                DamperBypass = DamperBypass + DamperMarg + DamperBypass5 + DamperEngineShelf

        End Select

        ' The 20% surcharge comes before the fixed +5, so the +5 is not scaled: 100 becomes 120,
        ' then 125.
        If pricein(11) = 1 Then DamperBypass = DamperBypass * 1.2

        If pricein(9) = 1 Then
            DamperBypass = DamperBypass + 5
        End If
        ' The sell price starts from the surcharged purchase price minus the percent at index 14.
        ' For example, 125 with 10 gives 112.5. Both prices then get the same lift, so their ratio
        ' stays 1 - discount/100.
        SellPrice = DamperBypass * (1 - pricein(14) / 100) 'Discount

        Dim PriceLift As Double
        ' The lift depends only on whether the type string starts with "P".
        If Left(sNorvotecType, 1) = "P" Then
            PriceLift = 1.10657232
        Else
            PriceLift = 1.1563680744
        End If

        DamperBypass = DamperBypass * PriceLift
        SellPrice = SellPrice * PriceLift

        ' The Format pattern rounds to a whole number with no separators, and Val turns the digits
        ' back into a Double.
        priceout(23) = Val(Format(DamperBypass, "#######"))
        priceout(26) = Val(Format(SellPrice, "#######"))

    End Sub

    ''' <summary>
    ''' No As clause on the return, so the String comes back typed as Object. A "/" at position 7
    ''' means characters 3-6 are taken, otherwise characters 2-5: "AB1200/Z" and "A1200-Z" both give
    ''' "1200".
    ''' </summary>
    Private Function GetExchangerNumber(ByVal sNorvotecType As String)
        'Defines exchangerNumber from type
        Dim exchangerNumber As String

        If Mid(sNorvotecType, 7, 1) = "/" Then
            exchangerNumber = Mid(sNorvotecType, 3, 4)
        Else
            exchangerNumber = Mid(sNorvotecType, 2, 4)
        End If

        Return exchangerNumber

    End Function

    ''' <summary>
    ''' Linear interpolation from the minimum at width 200 to the maximum at 900, extrapolated
    ''' outside that range. Then the step value is added once for each full 1001 of width. For
    ''' "1000" at width 1400: 174 + 99*1200/700 = 343.71, plus 59*Int(1400/1001) = 59, giving
    ''' 402.71.
    ''' </summary>
    Private Sub GetDamperForBypassPrice(ByVal exchangerNumber As String, ByVal damperWidth As Double, ByRef damperPrice As Double)

        Dim A100Min As Double
        Dim A100Max As Double
        Dim A100Diff As Double

        Select Case exchangerNumber
            Case "0200"
                A100Min = 97
                A100Max = 125
                A100Diff = 7
            Case "0300"
                A100Min = 107
                A100Max = 143
                A100Diff = 14
            Case "0415"
                A100Min = 116
                A100Max = 162
                A100Diff = 20
            Case "0425"
                A100Min = 116
                A100Max = 162
                A100Diff = 20
            Case "0490"
                A100Min = 126
                A100Max = 181
                A100Diff = 27
            Case "0500"
                A100Min = 126
                A100Max = 181
                A100Diff = 27
            Case "0600"
                A100Min = 136
                A100Max = 199
                A100Diff = 33
            Case "0700"
                A100Min = 146
                A100Max = 219
                A100Diff = 39
            Case "0750"
                A100Min = 146
                A100Max = 219
                A100Diff = 39
            Case "0800"
                A100Min = 155
                A100Max = 236
                A100Diff = 46
            Case "0850"
                A100Min = 155
                A100Max = 236
                A100Diff = 46
            Case "1000"
                A100Min = 174
                A100Max = 273
                A100Diff = 59

            Case "1200"
                A100Min = 193
                A100Max = 310
                A100Diff = 71


            Case "1400"
                A100Min = 243
                A100Max = 387
                A100Diff = 90

            Case "1500"
                A100Min = 243
                A100Max = 387
                A100Diff = 90


            Case "1700"
                A100Min = 272
                A100Max = 432
                A100Diff = 102

            Case "2000"
                A100Min = 325
                A100Max = 513
                A100Diff = 122

            Case "2250"
                A100Min = 374
                A100Max = 589
                A100Diff = 141


            Case "2400"
                A100Min = 390
                A100Max = 615
                A100Diff = 148

            Case "2550"
                A100Min = 390
                A100Max = 615
                A100Diff = 148


            Case "3000"
                A100Min = 488
                A100Max = 766
                A100Diff = 185
            ' Unknown numbers zero all three values, so the result is 0 at any width.
            Case Else
                A100Min = 0
                A100Max = 0
                A100Diff = 0
        End Select


        ' Below width 200 the interpolation falls under the table minimum and can go negative.
        damperPrice = A100Min + (A100Max - A100Min) * ((damperWidth - 200) / 700)
        damperPrice = damperPrice + A100Diff * Int(damperWidth / 1001)

    End Sub


    ''' <summary>
    ''' A flat shelf price per size group. With no Case Else, numbers such as "0200", "0300" and
    ''' "0415" keep the caller's value, which is the still-zero local in the main sub.
    ''' </summary>
    Public Sub GetEngineShelfPrice(ByVal exchangerNumber As String, ByVal totalWidth As Double, ByRef motorShelfPrice As Double)

        Select Case exchangerNumber
            Case "0425", "0490", "0500", "0600"
                motorShelfPrice = 116
            Case "0700", "0750", "0800", "0850", "1000", "1200"
                motorShelfPrice = 148
            Case "1400", "1500", "1700", "2000"
                motorShelfPrice = 185
            Case "2250", "2400", "2550", "3000"
                motorShelfPrice = 370
        End Select

        ' Multiplied by one plus the count of full 2501 steps: a total of 2400 gives ×1, and 2600
        ' gives ×2.
        motorShelfPrice = motorShelfPrice * (1 + Int(totalWidth / 2501))
    End Sub

    ''' <summary>
    ''' The same interpolation as the bypass table, with higher prices, but the step surcharge
    ''' counts steps of the exchangerWidth argument instead of the damper width. For "1000" with
    ''' damper 900 and exchanger 1000: 232 + 100 = 332, and Int(1000/1001)=0 adds nothing.
    ''' </summary>
    Public Sub GetDamperPrice(ByVal exchangerNumber As String, ByVal damperWidth As Double, ByVal exchangerWidth As Double, ByRef damperPrice As Double)

        Dim Min As Double
        Dim Max As Double
        Dim DiffMin As Double

        Select Case exchangerNumber
            Case "0200"
                Min = 104
                Max = 132
                DiffMin = 7
            Case "0300"
                Min = 120
                Max = 157
                DiffMin = 14
            Case "0415"
                Min = 136
                Max = 182
                DiffMin = 20
            Case "0425"
                Min = 136
                Max = 182
                DiffMin = 20
            Case "0490"
                Min = 153
                Max = 207
                DiffMin = 27
            Case "0500"
                Min = 153
                Max = 207
                DiffMin = 27
            Case "0600"
                Min = 169
                Max = 232
                DiffMin = 33
            Case "0700"
                Min = 185
                Max = 257
                DiffMin = 39
            Case "0750"
                Min = 185
                Max = 257
                DiffMin = 39
            Case "0800"
                Min = 201
                Max = 282
                DiffMin = 46
            Case "0850"
                Min = 201
                Max = 282
                DiffMin = 46
            Case "1000"
                Min = 232
                Max = 332
                DiffMin = 59

            Case "1200"
                Min = 264
                Max = 381
                DiffMin = 71
            Case "1400"
                Min = 333
                Max = 477
                DiffMin = 90
            Case "1500"
                Min = 333
                Max = 477
                DiffMin = 90
            Case "1700"
                Min = 377
                Max = 541
                DiffMin = 102
            Case "2000"
                Min = 446
                Max = 635
                DiffMin = 122
            Case "2250"
                Min = 515
                Max = 730
                DiffMin = 141
            Case "2400"
                Min = 537
                Max = 762
                DiffMin = 148
            Case "2550"
                Min = 537
                Max = 762
                DiffMin = 148
            Case "3000"
                Min = 673
                Max = 952
                DiffMin = 185
            Case Else
                Min = 0
                Max = 0
                DiffMin = 0
        End Select

        ' Multiplication binds before division here, so this gives the same value as the
        ' parenthesized form in the bypass table.
        damperPrice = Min + (Max - Min) * (damperWidth - 200) / 700
        damperPrice = damperPrice + DiffMin * Int(exchangerWidth / 1001)

    End Sub


    ''' <summary>
    ''' The first three groups all give 70 and the largest gives 140. Unlisted numbers keep the
    ''' value passed in, which is 0 from the main sub.
    ''' </summary>
    Public Sub GetLinkagePrice(ByVal exchangerNumber As String, ByVal totalWidth As Double, ByRef linkagePrice As Double)

        Select Case exchangerNumber
            Case "0425", "0490", "0500", "0600", "0750"
                linkagePrice = 70
            Case "0700", "0800", "0850", "1000", "1200"
                linkagePrice = 70
            Case "1400", "1500", "1700", "2000"
                linkagePrice = 70
            Case "2250", "2400", "2550", "3000"
                linkagePrice = 140
        End Select
        ' Uses the same 2501 step rule as the engine shelf, so a total width of 2501 or more
        ' doubles the linkage.
        linkagePrice = linkagePrice * (1 + Int(totalWidth / 2501))


    End Sub

    ''' <summary>
    ''' Only type 3 uses this factor, and it multiplies that type's bypass damper price directly.
    ''' </summary>
    Public Sub GetDamper3Factor(ByVal exchangerNumber As String, ByRef factor As Double)

        Select Case exchangerNumber
            Case "0425"
                factor = 1.3
            Case "0490", "0500"
                factor = 1.4
            Case "0600", "0700", "0750", "0800"
                factor = 1.5
            Case "0850", "1000", "1200"
                factor = 1.4
            Case "1400", "1500", "1700", "2000", "2250", "2400", "2550", "3000"
                factor = 1.15
            ' A zero factor wipes out the type 3 damper price for any number not listed above,
            ' including "0200", "0300" and "0415".
            Case Else
                factor = 0
        End Select

    End Sub


End Class
