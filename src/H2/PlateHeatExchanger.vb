' Exposes two COM-callable routines that decode a 32-character product code and fill a
' caller-supplied OUT array. Get_Standards slices the code at fixed positions into size, spacing,
' material, frame, width, bypass and coating fields, maps them to numeric codes, packs them into
' an input array for Get_Price, and reports the price with the maximum length and dimensions.
' Get_Calculation reads width, size and spacing from the same layout, merges them with the
' caller's VIN values, hands them to CrossH2 and copies selected results back. Both exit early
' with a code from 1001 to 1014 in OUT(0) when parsing fails, though the same number names
' different fields in each method.
Imports System.Math
Imports Microsoft.VisualBasic

<ComClass(PlateHeatExchanger.ClassId, PlateHeatExchanger.InterfaceId, PlateHeatExchanger.EventsId)>
Partial Public Class PlateHeatExchanger

#Region "COM GUIDs"
    ''' <summary>
    ''' The ComClass attribute uses these three GUIDs as the class, interface and events identity
    ''' that COM clients register against, so changing any of them breaks existing registrations.
    ''' </summary>
    Public Const ClassId As String = "3e1e05e8-770f-36e4-aafa-addd8d1eaf5d"
    Public Const InterfaceId As String = "64c272f2-ecf9-3b06-91f7-f0629541f9d7"
    Public Const EventsId As String = "0ebaa813-a22b-469a-8998-dec57717993d"
#End Region

    ''' <summary>
    ''' Created in the constructor, so every instance owns its own server object.
    ''' </summary>
    Private _norvotecServer As NorvotecServer
    Private VVXName As String

    Public Sub New()
        MyBase.New()
        _norvotecServer = New NorvotecServer()
    End Sub

    ''' <summary>
    ''' Results come back through OUT, which must hold at least indexes 0 to 11. OUT(2) gets the
    ''' maximum length for the spacing, OUT(3) the price, OUT(4) the width in millimetres, and
    ''' OUT(5) and OUT(6) both get the size.
    ''' </summary>
    Public Sub Get_Standards(ByVal s1 As Integer, ByVal s2 As Integer, ByVal Code As String, ByVal z1 As Integer, ByVal z2 As Integer, ByRef OUT() As Double)
        Dim maxLength As Double
        Dim errorCode As Integer
        Dim materialCode As Double
        Dim framePaint As Double
        Dim productCode As String = Nothing
        Dim price As Double
        Dim sizeText, plateWidthText, spacingText, coatingText, frameText, bypassText, widthText As String
        Dim size As Integer
        Dim norvotecType As String
        Dim frameCode, bypassCode, multiplier, isDB, isDA, isDC, widthMeters, width, bypassWidth As Double
        Dim priceIn(), priceOut() As Double

        Try
            ' A leading "2x" sets the multiplier sent to Get_Price and is removed so the remaining
            ' fields line up. A code shorter than two characters makes Substring throw, which
            ' returns 1013.
            If Code.Substring(0, 2) = "2x" Then
                multiplier = 2
                Code = Right(Code, Code.Length - 2)
            Else
                multiplier = 1
            End If
        Catch ex As Exception
            OUT(0) = 1013 : Exit Sub
        End Try

        ' All later Substring offsets assume exactly 32 characters once the prefix is removed.
        If Len(Code) <> 32 Then OUT(0) = 1014 : Exit Sub

        ' Fixed layout: characters 3–6 hold the size, 8–11 the plate width, 13–15 the spacing,
        ' 17–20 the coating, 22 the frame, 26 the bypass and 28–31 the overall width in
        ' millimetres.
        sizeText = Code.Substring(3, 4)
        plateWidthText = Code.Substring(8, 4)
        spacingText = Code.Substring(13, 3)
        coatingText = Code.Substring(17, 4)
        frameText = Code.Substring(22, 1)
        bypassText = Code.Substring(26, 1)
        widthText = Code.Substring(28, 4)

        Try
            size = CInt(sizeText)
        Catch ex As Exception
            OUT(0) = 1001 : Exit Sub
        End Try

        Try
            ' A spacing outside the six listed values leaves maxLength at 0 instead of raising an
            ' error; for example, "025" gives 2000.
            Select Case spacingText
                Case "020"
                    maxLength = 1800
                Case "025"
                    maxLength = 2000
                Case "030"
                    maxLength = 2300
                Case "040"
                    maxLength = 3000
                Case "050"
                    maxLength = 3000
                Case "060"
                    maxLength = 3000
            End Select
        Catch ex As Exception
            OUT(0) = 1002 : Exit Sub
        End Try

        Try
            ' The type string joins the first two characters, the size and the last two spacing
            ' digits; for example, a spacing of "025" contributes "/2.5".
            norvotecType = Code.Substring(0, 2) & Code.Substring(3, 4) & "/" & Code.Substring(14, 1) & "." & Code.Substring(15, 1)
        Catch ex As Exception
            OUT(0) = 1003 : Exit Sub
        End Try

        Try
            ' Any other material letter leaves materialCode at its default of 0, the same as "A".
            Select Case Code.Substring(2, 1)
                Case "A"
                    materialCode = 0
                Case "E"
                    materialCode = 1
                Case "S"
                    materialCode = 4
            End Select
        Catch ex As Exception
            OUT(0) = 1004 : Exit Sub
        End Try

        Try
            ' Case Else maps unknown frame characters to 1, the same code as "6".
            Select Case frameText
                Case "2"
                    frameCode = 2
                Case "6"
                    frameCode = 1
                Case "7"
                    frameCode = 4
                Case Else
                    frameCode = 1
            End Select
        Catch ex As Exception
            OUT(0) = 1005 : Exit Sub
        End Try

        Try
            width = CDbl(widthText)
            widthMeters = width / 1000
        Catch ex As Exception
            OUT(0) = 1007 : Exit Sub
        End Try

        Try
            ' The bypass width is the overall width minus the plate width, e.g. 1200 - 1000 = 200
            ' mm; it is passed on in metres like the overall width.
            ' It is computed for every bypass character except "0", including characters that map
            ' to bypassCode 0 below.
            If bypassText <> "0" Then
                bypassWidth = CInt(widthText) - CInt(plateWidthText)
            Else
                bypassWidth = 0
            End If
        Catch ex As Exception
            OUT(0) = 1008 : Exit Sub
        End Try

        Try
            ' Characters 1–4, 7 and A give code 1, and 5, 6, 9 and B give 11. Anything else,
            ' including "8", falls to 0.
            Select Case bypassText
                Case "0"
                    bypassCode = 0
                Case "1"
                    bypassCode = 1
                Case "2"
                    bypassCode = 1
                Case "3"
                    bypassCode = 1
                Case "4"
                    bypassCode = 1
                Case "5"
                    bypassCode = 11
                Case "6"
                    bypassCode = 11
                Case "7"
                    bypassCode = 1
                Case "9"
                    bypassCode = 11
                Case "A"
                    bypassCode = 1
                Case "B"
                    bypassCode = 11
                Case Else
                    bypassCode = 0
            End Select
        Catch ex As Exception
            OUT(0) = 1009 : Exit Sub
        End Try

        Try
            ' Only the last two coating characters are compared, so at most one of the DB, DA and
            ' DC flags is set.
            If Right(coatingText, 2) = "DB" Then
                isDB = 1
            Else
                isDB = 0
            End If
        Catch ex As Exception
            OUT(0) = 1010 : Exit Sub
        End Try

        Try
            If Right(coatingText, 2) = "DA" Then
                isDA = 1
            Else
                isDA = 0
            End If
        Catch ex As Exception
            OUT(0) = 1011 : Exit Sub
        End Try

        Try
            If Right(coatingText, 2) = "DC" Then
                isDC = 1
            Else
                isDC = 0
            End If
        Catch ex As Exception
            OUT(0) = 1012 : Exit Sub
        End Try

        ' Index 0 of priceIn is left at 0. Millimetre values are divided by 1000, so a bypass
        ' width of 200 becomes 0.2.
        priceIn = New Double(15) {}
        priceOut = New Double(30) {}
        priceIn(1) = materialCode
        priceIn(2) = frameCode
        priceIn(3) = framePaint
        priceIn(4) = widthMeters
        priceIn(5) = bypassWidth / 1000
        priceIn(6) = bypassCode
        priceIn(7) = 0
        priceIn(8) = 0
        priceIn(9) = 0
        priceIn(10) = multiplier
        priceIn(11) = isDB
        priceIn(12) = isDA
        priceIn(13) = isDC
        priceIn(14) = 0

        Get_Price(priceIn, priceOut, norvotecType, productCode)
        ' Only slot 21 of the Get_Price output is used as the price.
        price = priceOut(21)

        OUT(0) = errorCode
        ' OUT(1) is set to the fixed value 999999, and OUT(7) to OUT(11) are cleared.
        OUT(1) = 999999
        OUT(2) = maxLength
        OUT(3) = price
        OUT(4) = width
        OUT(5) = size
        OUT(6) = size
        OUT(7) = 0
        OUT(8) = 0
        OUT(9) = 0
        OUT(10) = 0
        OUT(11) = 0

        If errorCode > 0 Then OUT(0) = errorCode

    End Sub

    ''' <summary>
    ''' Fills OUT indexes 10 to 21, so OUT needs at least 22 elements, and reads VIN indexes 0 to 9.
    ''' OUT(0) is written only on an error and otherwise keeps the caller's value. Unlike
    ''' Get_Standards, the "2x" prefix is stripped without passing on a multiplier.
    ''' </summary>
    Public Sub Get_Calculation(ByVal s1 As Integer, ByVal s2 As Integer, ByRef VIN() As Double, ByVal KEY As String, ByVal z1 As Integer, ByVal z2 As Integer, ByRef OUT() As Double)
        Dim size, spacing As Double
        Dim errorCode As Integer
        Dim width As Double
        Dim calcIn(21) As Double
        Dim calcOut(51) As Double

        Try
            If KEY.Substring(0, 2) = "2x" Then
                KEY = Right(KEY, KEY.Length - 2)
            End If
        Catch ex As Exception
            OUT(0) = 1013 : Exit Sub
        End Try

        If Len(KEY) <> 32 Then OUT(0) = 1014 : Exit Sub

        ' VIN(1) to VIN(8) are passed straight through to the same calcIn positions.
        calcIn(1) = VIN(1)
        calcIn(2) = VIN(2)
        calcIn(3) = VIN(3)
        calcIn(4) = VIN(4)
        calcIn(5) = VIN(5)
        calcIn(6) = VIN(6)
        calcIn(7) = VIN(7)
        calcIn(8) = VIN(8)

        Try
            ' Here error 1001 means the width field failed to parse, not the size as in
            ' Get_Standards; a width of "1200" becomes 1.2.
            width = CDbl(KEY.Substring(28, 4)) / 1000
            calcIn(9) = width
        Catch ex As Exception
            OUT(0) = 1001 : Exit Sub
        End Try

        ' A VIN(0) of exactly 1 selects 2 for calcIn(10), and any other value selects 1. VIN(9) is
        ' then reduced to a 0/1 flag in calcIn(11).
        If VIN(0) = 1 Then
            calcIn(10) = 2
        Else
            calcIn(10) = 1
        End If

        If VIN(9) = 0 Then
            calcIn(11) = 0
        Else
            calcIn(11) = 1
        End If

        calcIn(13) = 101323
        calcIn(14) = 0
        calcIn(15) = 0

        Try
            size = CDbl(KEY.Substring(3, 4))
        Catch ex As Exception
            OUT(0) = 1002 : Exit Sub
        End Try

        Try
            ' The three spacing digits are read as tenths, so "025" gives 2.5. Non-numeric text
            ' makes CInt throw, which returns 1003.
            spacing = CInt(KEY.Substring(13, 3)) / 10
        Catch ex As Exception
            OUT(0) = 1003 : Exit Sub
        End Try

        CrossH2(calcIn, size, spacing, calcOut)

        ' A positive status from CrossH2 in calcOut(0) is copied to OUT(0), but the output mapping
        ' below still runs.
        If calcOut(0) > 0 Then OUT(0) = calcOut(0)

        OUT(10) = calcOut(21)
        OUT(11) = calcOut(22)
        OUT(12) = calcOut(23)
        OUT(13) = calcOut(24)
        OUT(14) = calcOut(25)
        OUT(15) = calcOut(26)
        OUT(16) = calcOut(27)
        OUT(17) = calcOut(28)
        ' calcOut(29) is divided by 1000 on the way out, and OUT(19) is always 0.
        OUT(18) = calcOut(29) / 1000
        OUT(19) = 0
        OUT(20) = calcOut(31)

        ' OUT(21) takes the larger of calcOut(41) and calcOut(42); on a tie, calcOut(41) is used.
        If calcOut(42) > calcOut(41) Then
            OUT(21) = calcOut(42)
        Else
            OUT(21) = calcOut(41)
        End If

        If errorCode > 0 Then OUT(0) = errorCode

    End Sub
End Class
