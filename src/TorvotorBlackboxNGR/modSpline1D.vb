''' <summary>
''' Provides piecewise-linear interpolation of one-dimensional data. Spline1DBuildLinear copies and
''' sorts the sample points by X, then fills a Spline1DInterpolant with the knots and four
''' polynomial coefficients per interval, of which only the constant and the slope are nonzero.
''' Spline1DCalc takes that structure, finds the interval for a query by binary search and evaluates
''' that interval's cubic in Horner form. HeapSortPoints keeps each Y paired with its X while
''' sorting.
''' </summary>
Friend Module modSpline1D

    Public Structure Spline1DInterpolant
        Dim N As Integer
        Dim K As Integer
        Dim X() As Double
        Dim Coefficients() As Double
    End Structure

    ''' <summary>
    ''' Inputs are cloned, so the caller's arrays keep their order. N must be at least 2 for any
    ''' interval to exist. Example: X = {2, 0} and Y = {5, 1} are reversed to {0, 2} and {1, 5},
    ''' giving coefficients {1, 2, 0, 0}.
    ''' </summary>
    Public Sub Spline1DBuildLinear(ByRef x_() As Double, ByRef Y_() As Double, _
                 ByVal N As Integer, _
                 ByRef c As modSpline1D.Spline1DInterpolant)
        Dim I As Integer

        'allocation
        Dim X() As Double = CType(x_.Clone, Double())
        Dim Y() As Double = CType(Y_.Clone, Double())

        Call HeapSortPoints(X, Y, N)

        c.N = N
        c.K = 3

        'allocation
        ReDim c.X(0 To N - 1)
        ReDim c.Coefficients(0 To 4 * (N - 1) - 1)

        For I = 0 To N - 1
            c.X(I) = X(I)
        Next I
        For I = 0 To N - 2
            c.Coefficients(4 * I) = Y(I)
            ' Equal neighbouring X values make this a division by zero, which yields an infinite
            ' or NaN double rather than an exception.
            c.Coefficients(4 * I + 1) = (Y(I + 1) - Y(I)) / (X(I + 1) - X(I))
            c.Coefficients(4 * I + 2) = 0.0
            c.Coefficients(4 * I + 3) = 0.0
        Next I
    End Sub

    Public Function Spline1DCalc(ByRef c As modSpline1D.Spline1DInterpolant, _
              ByVal X As Double) As Double
        Dim Result As Double
        Dim a As Integer
        Dim b As Integer
        Dim m As Integer
        Dim IntervalIndex As Integer
        Dim p As Integer

        '
        ' Binary search in the [ x[0], ..., x[n-2] ] (x[n-1] is not included)
        '
        a = 0
        ' Invariant: the answer lies in [a, b). The loop ends with a as the last knot below X, or
        ' 0, so queries outside the knot range extrapolate the first or last segment.
        b = c.N - 2 + 1

        While b <> a + 1
            m = (a + b) \ 2
            If c.X(m) >= X Then
                b = m
            Else
                a = m
            End If
        End While
        IntervalIndex = a
        X = X - c.X(IntervalIndex)
        p = 4 * IntervalIndex
        ' Continuing the example, X = 1.5 selects interval 0 with offset 1.5, and the result is 1
        ' + 2 * 1.5 = 4.
        Result = c.Coefficients(p + 0) + X * (c.Coefficients(p + 1) + X * (c.Coefficients(p + 2) + X * c.Coefficients(p + 3)))
        Return Result

    End Function

    Private Sub HeapSortPoints(ByRef X() As Double, _
             ByRef Y() As Double, _
             ByVal N As Integer)
        Dim I As Integer
        Dim K As Integer
        Dim t As Integer
        Dim Tmp As Double
        Dim asc As Boolean
        Dim DESC As Boolean

        '
        ' Test for already sorted X
        '
        asc = True
        DESC = True
        For I = 1 To N - 1
            asc = asc And X(I) > X(I - 1)
            DESC = DESC And X(I) < X(I - 1)
        Next I
        ' Strictly ascending input is left untouched and strictly descending input is reversed in
        ' place; repeated X values fall through to the heap sort.
        If asc Then
            Exit Sub
        End If
        If DESC Then

            '
            ' Special case: decreasing order
            '
            For I = 0 To N - 1
                t = N - 1 - I
                If t <= I Then
                    Exit For
                End If
                Tmp = X(I)
                X(I) = X(t)
                X(t) = Tmp
                Tmp = Y(I)
                Y(I) = Y(t)
                Y(t) = Tmp
            Next I
            Exit Sub
        End If

        '
        ' General case
        '
        If N = 1 Then
            Exit Sub
        End If
        For I = 2 To N
            t = I
            While t <> 1
                K = t \ 2
                If X(K - 1) >= X(t - 1) Then
                    t = 1
                Else
                    Tmp = X(K - 1)
                    X(K - 1) = X(t - 1)
                    X(t - 1) = Tmp
                    Tmp = Y(K - 1)
                    Y(K - 1) = Y(t - 1)
                    Y(t - 1) = Tmp
                    t = K
                End If
            End While
        Next I
        For I = N - 1 To 1 Step -1
            Tmp = X(I)
            X(I) = X(0)
            X(0) = Tmp
            Tmp = Y(I)
            Y(I) = Y(0)
            Y(0) = Tmp
            t = 1
            While t <> 0
                K = 2 * t
                If K > I Then
                    t = 0
                Else
                    If K < I Then
                        If X(K) > X(K - 1) Then
                            K = K + 1
                        End If
                    End If
                    If X(t - 1) >= X(K - 1) Then
                        t = 0
                    Else
                        Tmp = X(K - 1)
                        X(K - 1) = X(t - 1)
                        X(t - 1) = Tmp
                        Tmp = Y(K - 1)
                        Y(K - 1) = Y(t - 1)
                        Y(t - 1) = Tmp
                        t = K
                    End If
                End If
            End While
        Next I
    End Sub

End Module
