' Models a rotor unit as four parts (a rotor, a drive unit, a casing and an accessory), each
' exposed as a replaceable property, and combines them into totals. Weight and type string are
' built by asking the rotor, casing and drive unit in turn, while price also includes the
' accessory and a second drive-unit price. Price and currency both rely on the shared
' pCurrentList, which is reopened only when a different file name is asked for. The type-key
' constructor parses a key string into freshly built parts and swaps them in at the end, so a key
' that fails validation throws before any of the four properties is reassigned.
Imports Torvotor.Blackbox_NGR.Casing
Imports Torvotor.Blackbox_NGR.Rotor
Imports Torvotor.Blackbox_NGR.Driveunit
Public Class RotorUnit

    'Nested units:
    Private clsRotor As New Rotor
    Private clsDriveunit As New Driveunit
    Private clsCasing As New Casing
    Private clsAccessory As New Accessory

    'Blackbox properties:
    Public Property Accessory As Accessory
        Get
            Return clsAccessory
        End Get
        Set(value As Accessory)
            clsAccessory = value
        End Set
    End Property

    Public Property Rotor() As Rotor
        Get
            Return clsRotor
        End Get
        Set(ByVal value As Rotor)
            clsRotor = value
        End Set
    End Property

    Public Property Driveunit() As Driveunit
        Get
            Return clsDriveunit
        End Get
        Set(ByVal value As Driveunit)
            clsDriveunit = value
        End Set
    End Property

    Public Property Casing() As Casing
        Get
            Return clsCasing
        End Get
        Set(ByVal value As Casing)
            clsCasing = value
        End Set
    End Property

    ''' <summary>
    ''' Sums the casing, rotor and drive-unit weights; the accessory does not contribute. The casing
    ''' call passes Nothing as its argument.
    ''' </summary>
    Public Function getWeight() As Double
        Dim dblWeight, dblRotorweight, dblDriveweight As Double
        dblWeight = clsCasing.getWeight(Nothing)
        dblRotorweight = clsRotor.getWeight()
        dblDriveweight = clsDriveunit.getWeight()
        getWeight = dblWeight + dblRotorweight + dblDriveweight
    End Function


    ''' <summary>
    ''' Adds up five prices from the named price list: rotor, casing, accessory, drive unit and the
    ''' drive unit's BNP price. The value 999999 acts as a failure marker. A list that cannot be
    ''' opened returns it at once, and once any part returns it the total is pinned at 999999 and
    ''' later parts are not added. For example, rotor 1200 and casing 999999 give 999999 even if the
    ''' remaining parts price normally.
    ''' </summary>
    Public Function getPrice(ByVal FileName As String) As Double
        'Returns system price from pricelist
        'Get price from units:
        'Check for filename:

        'Return 999999 if Pricelist cannot be opened
        If pCurrentList.FileName <> FileName AndAlso Not pCurrentList.openFile(FileName, True) Then
            Return 999999
        End If

        ' Starting at zero means the first check against 999999 can only trip on the rotor's own
        ' price.
        Dim dblPrice As Double = 0
        Dim dblUnitPrice As Double
        dblUnitPrice = clsRotor.getPrice(FileName)
        'Return 999999 if units cannot be priced (priceline does not exist)
        If dblUnitPrice = 999999 Or dblPrice = 999999 Then
            dblPrice = 999999
        Else
            dblPrice += dblUnitPrice
        End If

        dblUnitPrice = clsCasing.getPrice(FileName)
        If dblUnitPrice = 999999 Or dblPrice = 999999 Then
            dblPrice = 999999
        Else
            dblPrice += dblUnitPrice
        End If

        dblUnitPrice = clsAccessory.getPrice(FileName)
        If dblUnitPrice = 999999 Or dblPrice = 999999 Then
            dblPrice = 999999
        Else
            dblPrice += dblUnitPrice
        End If

        dblUnitPrice = clsDriveunit.getPrice(FileName)
        If dblUnitPrice = 999999 Or dblPrice = 999999 Then
            dblPrice = 999999
        Else
            dblPrice += dblUnitPrice
        End If

        ' The drive unit is priced twice, once for its own price line and once for a separate BNP
        ' price line, and both go into the total.
        dblUnitPrice = clsDriveunit.getBNPPrice(FileName)
        If dblUnitPrice = 999999 Or dblPrice = 999999 Then
            dblPrice = 999999
        Else
            dblPrice += dblUnitPrice
        End If

        getPrice = dblPrice
    End Function

    'Returns pricelist currency if required pricelist is opened
    Public Function getPriceListCurrency(ByVal FileName As String) As String
        ' Returns an empty string when the requested list cannot be opened; otherwise it returns
        ' the currency of whichever list is now current.
        If pCurrentList.FileName <> FileName AndAlso Not pCurrentList.openFile(FileName, True) Then
            Return ""
        End If
        getPriceListCurrency = pCurrentList.getCurrency()
    End Function


    ''' <summary>
    ''' The three strings are joined with no separators, and the accessory is not included. The
    ''' rotor is passed the fixed text "TORVOTOR".
    ''' </summary>
    Public Function typeString() As String
        'Returns type string, composed of Rotor-Casing-Driveunit
        Return clsRotor.typeString("TORVOTOR") & clsCasing.typeString(Nothing) & clsDriveunit.typeString(Nothing)
    End Function

    Public Function getVersion() As String
        Dim assVersion As Version
        ' Reports the version of the assembly containing RotorUnit, formatted by Version.ToString.
        assVersion = GetType(RotorUnit).Assembly.GetName.Version
        Return assVersion.ToString
    End Function

    ''' <summary>
    ''' Parses a type key into new rotor, drive-unit, casing and accessory objects. The key is
    ''' upper-cased and split at its first comma. Before the comma is the main line of
    ''' dash-separated segments; after it come an optional casing-size block and accessory text.
    ''' Every validation failure raises ArgumentException.
    ''' </summary>
    Private Sub SetRotorUnitTypeKey(ByVal Key As String)
        'Test key string
        If String.IsNullOrEmpty(Key) OrElse Key.IndexOf(" "c) > -1 Then
            Throw New ArgumentException("Invalid type key")
        End If

        Dim strUpperKey, TypeKeyLine1, TypeKeyLine2, KeyLine2Text As String
        Dim intSeparator As Integer

        strUpperKey = Key.ToUpper
        TypeKeyLine1 = strUpperKey
        KeyLine2Text = ""
        TypeKeyLine2 = ""

        'Test whether the key has accessories
        intSeparator = TypeKeyLine1.IndexOf(","c)
        If intSeparator > -1 Then
            TypeKeyLine1 = strUpperKey.Substring(0, intSeparator)
            TypeKeyLine2 = strUpperKey.Substring(intSeparator + 1)

            If TypeKeyLine2.Length > 0 Then
                'test second line if the first char is 'W'
                Dim intTest As Integer
                intTest = TypeKeyLine2.IndexOf(","c)
                ' The size block is recognised only when the text after the first comma starts
                ' with W and the character right after its next comma is H. If there is no further
                ' comma, intTest is -1, so the check reads the W itself and the block is not
                ' taken.
                If TypeKeyLine2.Chars(0) = "W"c AndAlso intTest + 1 < TypeKeyLine2.Length AndAlso TypeKeyLine2.Chars(intTest + 1) = "H"c Then
                    intSeparator = TypeKeyLine2.IndexOf(","c, intTest + 1)
                    If intSeparator = -1 Then
                        intSeparator = TypeKeyLine2.Length
                    End If
                    KeyLine2Text = TypeKeyLine2.Substring(0, intSeparator)
                    ' The block must be exactly 11 characters, e.g. "W1200,H1500": W, four digits,
                    ' comma, H, four digits. Whatever follows it, minus a leading comma, stays in
                    ' TypeKeyLine2 for the accessory.
                    If KeyLine2Text.Length <> 11 Then
                        Throw New ArgumentException("Invalid type key (second key line, Wnnnn,Hnnnn)")
                    End If
                    'remove the casing string from the casing key
                    TypeKeyLine2 = TypeKeyLine2.Remove(0, intSeparator)
                    If TypeKeyLine2.Length >= 1 AndAlso TypeKeyLine2.Chars(0) = ","c Then
                        'Remove the first separator as well
                        TypeKeyLine2 = TypeKeyLine2.Remove(0, 1)
                    End If
                End If
            End If
        End If

        'Remove trailing dashes from TypeKeyLine1:
        Do While TypeKeyLine1.EndsWith("-")
            ' Trailing dashes are dropped so a key ending in "-" does not yield empty final
            ' segments that would change the segment count.
            TypeKeyLine1 = TypeKeyLine1.Remove(TypeKeyLine1.Length - 1)
        Loop

        'Accessory can be passed as part of the type key when a compact casing is used in order to make it compatible with the standard NGR2 typekey.
        Dim TypeKeyLine1Segments() As String = TypeKeyLine1.Split("-"c)

        Dim strRotorType, strRotorEdge, strDepthEdge, strStyleEdge, strHorEdge As String
        Dim strCasingType, strDucting, strPurgeSector As String
        Dim intCasingHeight, intCasingLength As Integer

        Dim strRotorDia As String
        Dim intRotorDia As Integer
        ' The main line needs at least four segments: rotor type, two two-character edge codes and
        ' an integer diameter. For example, "R-AB-CD-1500" gives rotor type R, edge letters A, B,
        ' C and D, and diameter 1500.
        If TypeKeyLine1Segments.Length >= 4 Then
            If TypeKeyLine1Segments(1).Length <> 2 Then
                Throw New ArgumentException("Invalid type key (first key line, Bb)")
            End If

            If TypeKeyLine1Segments(2).Length <> 2 Then
                Throw New ArgumentException("Invalid type key (first key line, Cc)")
            End If

            strRotorType = TypeKeyLine1Segments(0)
            strRotorEdge = TypeKeyLine1Segments(1).Substring(0, 1)
            strDepthEdge = TypeKeyLine1Segments(1).Substring(1, 1)
            strStyleEdge = TypeKeyLine1Segments(2).Substring(0, 1)
            strHorEdge = TypeKeyLine1Segments(2).Substring(1, 1)

            strRotorDia = TypeKeyLine1Segments(3)
            If Not Int32.TryParse(strRotorDia, intRotorDia) Then
                Throw New ArgumentException("Invalid rotor diameter key " & strRotorDia)
            End If

            ' The segment count chooses the casing. With 4 or 5 segments there is no casing ("NC",
            ' with no ducting or purge sector). With 8 or 9, the casing type comes from segment 4,
            ' ducting from 5 and purge sector from 7; segment 6 and any ninth segment are not
            ' read. Any other count is rejected.
            If TypeKeyLine1Segments.Length = 4 Or TypeKeyLine1Segments.Length = 5 Then
                strCasingType = "NC"
                strDucting = ""
                strPurgeSector = ""
            ElseIf TypeKeyLine1Segments.Length = 8 Or TypeKeyLine1Segments.Length = 9 Then
                'The type string is usable with or without analysis part.
                strCasingType = TypeKeyLine1Segments(4)
                ' In the 8- or 9-segment form, the casing code must resolve to a real casing for
                ' this diameter.
                If GetCasingType(strCasingType, intRotorDia) = eCasingType.NoCasing Then
                    Throw New ArgumentException("Invalid type key (casing key expected)")
                End If
                strDucting = TypeKeyLine1Segments(5)
                strPurgeSector = TypeKeyLine1Segments(7)
            Else
                Throw New ArgumentException("Invalid type key (first key line)")
            End If
        Else
            Throw New ArgumentException("Invalid type key (first key line)")
        End If

        'Set Rotor properites:
        Dim intNRPM As Integer
        intNRPM = clsRotor.GetNominalRPM(strRotorType)
        Dim dblWellheight As Double = GetRotorWellHeight(strRotorEdge)
        Dim intRotorDepth As Integer = GetRotorDepth(strDepthEdge)
        Dim styleRotorStyle As Rotor.RotorStyle = GetRotorStyle(strStyleEdge)
        Dim styleRotorFoil As Rotor.RotorFoil = clsRotor.GetRotorFoil(strRotorType)
        Dim blnRotorHorizontal As Boolean = GetRotorHorizontal(strHorEdge)
        Dim styleRotorPurgeSector As ePurgeAngle = GetRotorPurgeSector(strPurgeSector)
        ' Parts are built as new locals and assigned to the properties only at the end, so an
        ' exception anywhere above leaves the existing parts attached.
        Dim rotorThisRotor As New Rotor
        rotorThisRotor.setRotorDataLeak(strRotorType, intNRPM, intRotorDia, dblWellheight, intRotorDepth, styleRotorPurgeSector, 0, strCasingType, styleRotorStyle, styleRotorFoil, blnRotorHorizontal)

        'Set drive-unit
        Dim driveMotorDrive As Driveunit.Drives
        Dim driveMotorVoltage As Driveunit.Voltage
        Dim driveMotorFrequency As Driveunit.Freq
        ' Drive type, voltage and frequency all come from the ducting segment, which is empty when
        ' there is no casing.
        Call GetDriveType(strDucting, driveMotorDrive, driveMotorVoltage, driveMotorFrequency)
        Dim driveThisDriveUnit As New Driveunit
        driveThisDriveUnit.Drivetype = driveMotorDrive
        driveThisDriveUnit.SetMotorVoltage(driveMotorVoltage)
        driveThisDriveUnit.SetMotorFreq(driveMotorFrequency)
        driveThisDriveUnit.Diameter = rotorThisRotor.Diameter
        driveThisDriveUnit.RotorType = rotorThisRotor.RotorType

        'Set casing: 
        Dim intCasingDepth As Integer
        ' Without a casing, height, length and depth stay at Integer's default of 0, and any size
        ' block in the key is ignored.
        If GetCasingType(strCasingType, rotorThisRotor.Diameter) <> eCasingType.NoCasing Then
            ' Casing dimensions start from the smallest casing that the diameter, depth type and
            ' drive unit allow.
            Call clsCasing.SmallestPossibleCasing(rotorThisRotor.Diameter, strCasingType, rotorThisRotor.DepthType, driveThisDriveUnit, intCasingHeight, intCasingLength, intCasingDepth)

            'Override type key dimensions
            If KeyLine2Text <> "" Then
                ' A size block overrides length and height but not depth. Characters 1 to 4 give
                ' the length and characters 7 to 10 give the height, e.g. 1200 and 1500 from
                ' "W1200,H1500".
                If Not Int32.TryParse(KeyLine2Text.Substring(1, 4), intCasingLength) Then
                    Throw New ArgumentException("Invalid casing width " & KeyLine2Text)
                End If

                If Not Int32.TryParse(KeyLine2Text.Substring(7, 4), intCasingHeight) Then
                    Throw New ArgumentException("Invalid casing height " & KeyLine2Text)
                End If
            End If
        End If

        Dim csThisCasing As New Casing
        csThisCasing.CasingType = strCasingType
        csThisCasing.Height = intCasingHeight
        csThisCasing.Length = intCasingLength
        csThisCasing.Depth = intCasingDepth
        ' Insulation, duct connection plates and open length are fixed defaults that the key does
        ' not set.
        csThisCasing.Insulated = Casing.Insulation.i0
        csThisCasing.ConnectionPlates = Casing.eDuctconnections.dcNone
        csThisCasing.OpenLength = 0
        csThisCasing.HorizontalInstallation = rotorThisRotor.Horizontal
        csThisCasing.Style = rotorThisRotor.Style
        csThisCasing.Diameter = rotorThisRotor.Diameter

        ' The accessory parses the text remaining after the first comma, and its closed-side-panel
        ' setting is copied onto the casing.
        Dim asyThisAccessory As New Accessory(TypeKeyLine2)
        asyThisAccessory.RotorDiameter = rotorThisRotor.Diameter
        asyThisAccessory.CasingType = strCasingType
        csThisCasing.ClosedSidePanels = asyThisAccessory.ClosedSidePanels

        Me.Rotor = rotorThisRotor
        Me.Casing = csThisCasing
        Me.Driveunit = driveThisDriveUnit
        Me.Accessory = asyThisAccessory
    End Sub

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Builds the unit from a type key; an invalid key throws ArgumentException from the parser.
    ''' </summary>
    Public Sub New(ByVal TypeKey As String)
        SetRotorUnitTypeKey(TypeKey)
    End Sub
End Class
