''' <summary>
''' The price list that is open, shared by all parts of all units.
''' </summary>
Friend Module modPriceList
    Friend pCurrentList As New PriceList
End Module

''' <summary>
''' A price-list file, one row a line, fields split by ";": "CURRENCY;code" and
''' "KIND;name;size;price" with KIND one of ROTOR, CASING, ACCESSORY, MOTOR and BNP. The rows of
''' one kind and name are interpolated over size.
''' </summary>
Friend Class PriceList

    Private sFileName As String = ""
    Private sCurrency As String = ""
    Private lstRows As New List(Of String())

    ''' <summary>
    ''' "" until a file is open.
    ''' </summary>
    Public ReadOnly Property FileName As String
        Get
            Return sFileName
        End Get
    End Property

    ''' <summary>
    ''' Reads the file anew (the callers always pass Reload True); False when it cannot be read,
    ''' and then no list is open.
    ''' </summary>
    Public Function openFile(ByVal FileName As String, ByVal Reload As Boolean) As Boolean
        sFileName = ""
        sCurrency = ""
        lstRows.Clear()
        Try
            For Each strLine As String In IO.File.ReadAllLines(FileName)
                Dim strFields() As String = strLine.Split(";"c)
                If strFields(0) = "CURRENCY" And strFields.Length >= 2 Then
                    sCurrency = strFields(1)
                ElseIf strFields.Length >= 4 Then
                    lstRows.Add(strFields)
                End If
            Next
        Catch ex As Exception
            Return False
        End Try
        sFileName = FileName
        Return True
    End Function

    Public Function getCurrency() As String
        Return sCurrency
    End Function

    Public Function getMotorPrice(ByVal PriceName As String) As Double
        Return getPrice("MOTOR", PriceName, 0)
    End Function

    Public Function getBNPPrice(ByVal Diameter As Integer) As Double
        Return getPrice("BNP", "", Diameter)
    End Function

    ''' <summary>
    ''' One row gives its price, several are interpolated linearly over size (and extended past
    ''' their ends), none gives 999999.
    ''' </summary>
    Public Function getPrice(ByVal Kind As String, ByVal Name As String, ByVal Size As Double) As Double
        Dim lstPoints As List(Of String()) = lstRows.Where(Function(r) r(0) = Kind AndAlso r(1) = Name).ToList
        Select Case lstPoints.Count
            Case 0
                Return 999999
            Case 1
                Return Val(lstPoints(0)(3))
        End Select
        Dim X() As Double = lstPoints.Select(Function(r) Val(r(2))).ToArray
        Dim Y() As Double = lstPoints.Select(Function(r) Val(r(3))).ToArray
        Dim c As New Spline1DInterpolant
        Spline1DBuildLinear(X, Y, X.Length, c)
        Return Spline1DCalc(c, Size)
    End Function

End Class
