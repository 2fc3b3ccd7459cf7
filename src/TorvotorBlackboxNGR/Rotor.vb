''' <summary>
''' The rotor of a unit: type, diameter, foil well height, depth, style and orientation, as read from
''' the type key. The shared functions turn the key's one-character codes into these values.
''' </summary>
Public Class Rotor

    Public Enum RotorStyle
        Solid
        Segmented
    End Enum

    Public Enum RotorFoil
        Aluminium
        Coated
        Epoxy
        Hygroscopic
        Sorption
    End Enum

    Public Enum ePurgeAngle
        paNone = 0
        pa5 = 5
        pa10 = 10
    End Enum

    Public Property RotorType As String = ""
    Public Property Diameter As Integer
    ''' <summary>
    ''' The rotor depth in mm.
    ''' </summary>
    Public Property DepthType As Integer
    Public Property Horizontal As Boolean
    Public Property Style As RotorStyle

    Private iNominalRPM As Integer
    Private dblWellHeight As Double
    Private udtPurgeAngle As ePurgeAngle
    Private dblLeakage As Double
    Private sCasingType As String = ""
    Private udtFoil As RotorFoil

    Public Sub setRotorDataLeak(ByVal RotorType As String, ByVal NominalRPM As Integer, ByVal Diameter As Integer, ByVal WellHeight As Double, ByVal Depth As Integer, ByVal PurgeAngle As ePurgeAngle, ByVal Leakage As Double, ByVal CasingType As String, ByVal Style As RotorStyle, ByVal Foil As RotorFoil, ByVal Horizontal As Boolean)
        Me.RotorType = RotorType
        iNominalRPM = NominalRPM
        Me.Diameter = Diameter
        dblWellHeight = WellHeight
        DepthType = Depth
        udtPurgeAngle = PurgeAngle
        dblLeakage = Leakage
        sCasingType = CasingType
        Me.Style = Style
        udtFoil = Foil
        Me.Horizontal = Horizontal
    End Sub

    ''' <summary>
    ''' 20 rpm for the sorption (HM) rotors, 10 for the others; an unknown type throws in
    ''' GetRotorFoil.
    ''' </summary>
    Public Function GetNominalRPM(ByVal RotorType As String) As Integer
        If GetRotorFoil(RotorType) = RotorFoil.Sorption Then Return 20
        Return 10
    End Function

    Public Function GetRotorFoil(ByVal RotorType As String) As RotorFoil
        Select Case RotorType
            Case "ST1", "ST2", "ST3"
                Return RotorFoil.Aluminium
            Case "SC1"
                Return RotorFoil.Coated
            Case "SE1", "SE3"
                Return RotorFoil.Epoxy
            Case "SH1", "SH3"
                Return RotorFoil.Hygroscopic
            Case "HM1", "HM3"
                Return RotorFoil.Sorption
            Case Else
                Throw New ArgumentException("Invalid rotor type key " & RotorType)
        End Select
    End Function

    ''' <summary>
    ''' The foil well height in mm.
    ''' </summary>
    Public Shared Function GetRotorWellHeight(ByVal Code As String) As Double
        Select Case Code
            Case "A"
                Return 1.5
            Case "B"
                Return 1.8
            Case "C"
                Return 2.0
            Case "D"
                Return 2.5
            Case Else
                Throw New ArgumentException("Invalid well height key " & Code)
        End Select
    End Function

    ''' <summary>
    ''' The rotor depth in mm.
    ''' </summary>
    Public Shared Function GetRotorDepth(ByVal Code As String) As Integer
        Select Case Code
            Case "2"
                Return 200
            Case "5"
                Return 250
            Case Else
                Throw New ArgumentException("Invalid rotor depth key " & Code)
        End Select
    End Function

    Public Shared Function GetRotorStyle(ByVal Code As String) As RotorStyle
        Select Case Code
            Case "S"
                Return RotorStyle.Solid
            Case "G"
                Return RotorStyle.Segmented
            Case Else
                Throw New ArgumentException("Invalid rotor style key " & Code)
        End Select
    End Function

    Public Shared Function GetRotorHorizontal(ByVal Code As String) As Boolean
        Select Case Code
            Case "H"
                Return True
            Case "V"
                Return False
            Case Else
                Throw New ArgumentException("Invalid rotor orientation key " & Code)
        End Select
    End Function

    Public Shared Function GetRotorPurgeSector(ByVal Code As String) As ePurgeAngle
        Select Case Code
            Case "", "0"
                Return ePurgeAngle.paNone
            Case "5"
                Return ePurgeAngle.pa5
            Case "10"
                Return ePurgeAngle.pa10
            Case Else
                Throw New ArgumentException("Invalid purge sector key " & Code)
        End Select
    End Function

    ''' <summary>
    ''' Weight in kg of the aluminium foil, 0.07 mm thick, flat and corrugated: the foil volume of
    ''' the rotor disc grows as the well height shrinks.
    ''' </summary>
    Public Function getWeight() As Double
        Return Math.PI / 4 * (Diameter / 1000) ^ 2 * (DepthType / 1000) * 2700 * 0.00007 * 2.2 / (dblWellHeight / 1000)
    End Function

    Public Function getPrice(ByVal FileName As String) As Double
        If pCurrentList.FileName <> FileName AndAlso Not pCurrentList.openFile(FileName, True) Then Return 999999
        Return pCurrentList.getPrice("ROTOR", RotorType, Diameter)
    End Function

    Public Function typeString(ByVal Prefix As String) As String
        Return Prefix & " " & RotorType & "-" & Diameter
    End Function

End Class
