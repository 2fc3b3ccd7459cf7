''' <summary>
''' Picks a motor drive, and for variable-speed drives its control unit, from the drive family, the
''' motor voltage and frequency, the rotor diameter and the rotor type. It then reports the drive's
''' ratings, weight, price and a two-character key. Callers set Drivetype, Diameter and RotorType,
''' plus the motor voltage and frequency for constant-speed drives. Every read of a rating property,
''' getWeight, DriveKey or getPrice reruns the private lookup getDriveunit against the current
''' settings. Nothing is cached, so the settings can be made in any order, as long as they are all
''' made before reading. Prices come from the shared pCurrentList, which is reopened only when a
''' different file name is passed, and GetDriveType turns a stored key back into drive, voltage and
''' frequency settings.
''' </summary>
Public Class Driveunit

    ''' <summary>
    ''' One lookup result. All text fields are shown as they stand. PriceName is used only as the
    ''' key into the price list, Vikt is what getWeight returns, and DriveKey is the code that
    ''' GetDriveType reads back.
    ''' </summary>
    Private Structure DriveSpec
        Dim DriveName As String
        Dim DrivePower As String
        Dim DriveTorque As String
        Dim DriveVoltage As String
        Dim DriveFrequency As String
        Dim DriveCurrent As String
        Dim ControlUnit As String
        Dim ControlVoltage As String
        Dim ControlFrequency As String
        Dim PriceName As String
        Dim Vikt As Double
        Dim DriveKey As String
    End Structure

    ''' <summary>
    ''' driveNone is 0 and is the default. getDriveunit fills nothing for it, and getPrice and
    ''' getBNPPrice return 0 for it without touching the price list. typeString marks driveConstT
    ''' with " - K" and the other three families with " - V".
    ''' </summary>
    Public Enum Drives
        driveNone = 0
        driveConstT = 1
        driveMicroMax = 2
        driveVarimax = 3
        driveOJ = 4
    End Enum

    ''' <summary>
    ''' Only the driveConstT branch of getDriveunit reads this value. Volt1x230, Volt3x230 and
    ''' Volt3x400 each lead to their own table. vNone, or a voltage paired with an unsupported
    ''' frequency, leaves the key at "WO" and every field empty.
    ''' </summary>
    Public Enum Voltage
        vNone = 0
        Volt1x230 = 1
        Volt3x230 = 2
        Volt3x400 = 3
    End Enum

    ''' <summary>
    ''' The frequency is read only for driveConstT. Hz60 has a table only together with Volt3x400,
    ''' and the other drive families ignore the frequency entirely.
    ''' </summary>
    Public Enum Freq
        fNone = 0
        Hz50 = 1
        Hz60 = 2
    End Enum

    ''' <summary>
    ''' These five fields are the whole input of getDriveunit. Their defaults make a new object
    ''' describe no drive: empty strings, weight 0 and key "WO".
    ''' </summary>
    Private udtDrivetype As Drives = Drives.driveNone
    Private udtMotorVoltage As Voltage = Voltage.vNone
    Private udtMotorFreq As Freq = Freq.fNone
    ''' <summary>
    ''' Compared against ascending upper limits in getDriveunit and passed unchanged to getBNPPrice.
    ''' Zero or a negative value falls into the smallest size of each table, because every first
    ''' case is an open "Is &lt;=" test.
    ''' </summary>
    Private iDiameter As Integer = 0
    ''' <summary>
    ''' Matched exactly against fixed codes such as "ST1" or "ST3". A code that a branch does not
    ''' list leaves that branch's fields empty, although the branch's DriveKey has already been set.
    ''' </summary>
    Private sRotorTyp As String = ""

    ''' <summary>
    ''' Each rating property runs getDriveunit again and returns one field, so reading several
    ''' properties repeats the whole lookup each time. A field that the chosen branch does not fill
    ''' comes back as "".
    ''' </summary>
    Public ReadOnly Property DriveName() As String
        Get
            DriveName = Me.getDriveunit.DriveName
        End Get
    End Property
    ''' <summary>
    ''' Filled only by the driveConstT and driveMicroMax branches. Varimax and OJ drives return ""
    ''' here and give DriveTorque instead.
    ''' </summary>
    Public ReadOnly Property DrivePower() As String
        Get
            DrivePower = Me.getDriveunit.DrivePower
        End Get
    End Property
    ''' <summary>
    ''' Assigned only in the Varimax and OJ branches. getDriveunit never sets it at the start, so
    ''' for constant-speed and MicroMax drives, and when no row matches, it returns Nothing rather
    ''' than "".
    ''' </summary>
    Public ReadOnly Property DriveTorque() As String
        Get
            DriveTorque = Me.getDriveunit.DriveTorque
        End Get
    End Property
    Public ReadOnly Property DriveVoltage() As String
        Get
            DriveVoltage = Me.getDriveunit.DriveVoltage
        End Get
    End Property
    ''' <summary>
    ''' Empty for Varimax and OJ drives, which give only ControlFrequency.
    ''' </summary>
    Public ReadOnly Property DriveFrequency() As String
        Get
            DriveFrequency = Me.getDriveunit.DriveFrequency
        End Get
    End Property
    Public ReadOnly Property DriveCurrent() As String
        Get
            DriveCurrent = Me.getDriveunit.DriveCurrent
        End Get
    End Property
    ''' <summary>
    ''' The driveConstT branches never set the three control fields, so for constant-speed drives
    ''' ControlUnit, ControlVoltage and ControlFrequency stay "".
    ''' </summary>
    Public ReadOnly Property ControlUnit() As String
        Get
            ControlUnit = Me.getDriveunit.ControlUnit
        End Get
    End Property
    Public ReadOnly Property ControlVoltage() As String
        Get
            ControlVoltage = Me.getDriveunit.ControlVoltage
        End Get
    End Property
    Public ReadOnly Property ControlFrequency() As String
        Get
            ControlFrequency = Me.getDriveunit.ControlFrequency
        End Get
    End Property
    ''' <summary>
    ''' The key is set once the drive family is chosen (and, for driveConstT, the voltage/frequency
    ''' pair), before rotor type and diameter are checked. A key can therefore come with an
    ''' otherwise empty spec: driveConstT at Volt1x230/Hz50 with diameter 1200 gives "K1" and no
    ''' drive name.
    ''' </summary>
    Friend ReadOnly Property DriveKey As String
        Get
            Return getDriveunit.DriveKey
        End Get
    End Property


    ''' <summary>
    ''' Stored without any check. A diameter above the last limit of the chosen table (5000 in most
    ''' tables, 4200 or 3600 in the OJ tables) gives empty fields, weight 0 and an empty PriceName.
    ''' </summary>
    Public Property Diameter() As Integer
        Get
            Diameter = iDiameter
        End Get
        Set(ByVal Value As Integer)
            iDiameter = Value
        End Set
    End Property

    Public Property RotorType() As String
        Get
            RotorType = Me.sRotorTyp
        End Get
        Set(ByVal Value As String)
            sRotorTyp = Value
        End Set
    End Property

    ''' <summary>
    ''' Chooses the outer branch of getDriveunit. It also decides whether getPrice and getBNPPrice
    ''' consult the price list at all.
    ''' </summary>
    Public Property Drivetype() As Drives
        Get
            Drivetype = udtDrivetype
        End Get
        Set(ByVal Value As Drives)
            udtDrivetype = Value
        End Set
    End Property

    ''' <summary>
    ''' Only the driveConstT lookup depends on this value; MicroMax, Varimax and OJ results are the
    ''' same whatever voltage is set.
    ''' </summary>
    Public Sub SetMotorVoltage(ByVal MotorVoltage As Voltage)
        udtMotorVoltage = MotorVoltage
    End Sub
    ''' <summary>
    ''' Returns the stored setting, not the voltage text of the chosen drive, which DriveVoltage
    ''' gives.
    ''' </summary>
    Friend Function GetMotorVoltage() As Voltage
        Return udtMotorVoltage
    End Function

    ''' <summary>
    ''' Used only for driveConstT, where Hz60 is supported just with Volt3x400.
    ''' </summary>
    Public Sub SetMotorFreq(ByVal MotorFreq As Freq)
        udtMotorFreq = MotorFreq
    End Sub
    Friend Function GetMotorFreq() As Freq
        Return udtMotorFreq
    End Function

    ''' <summary>
    ''' Runs a fresh lookup and returns Vikt, which stays 0.0 when no table row matches or when
    ''' Drivetype is driveNone.
    ''' </summary>
    Public Function getWeight() As Double
        getWeight = getDriveunit.Vikt
    End Function

    ''' <summary>
    ''' Builds a blank spec and then narrows it in four steps: drive family, then (for driveConstT
    ''' only) the voltage/frequency pair, then the rotor-type group, then the diameter. Each
    ''' diameter Select takes the first "Is &lt;=" limit that the diameter does not exceed, so the
    ''' limits must stay in ascending order. If a larger limit were placed before a smaller one, the
    ''' later case would never be reached.
    ''' </summary>
    Private Function getDriveunit() As DriveSpec
        Dim DU As New DriveSpec
        DU.DriveName = ""
        DU.DrivePower = ""
        DU.DriveVoltage = ""
        DU.DriveFrequency = ""
        DU.DriveCurrent = ""
        DU.ControlUnit = ""
        DU.ControlVoltage = ""
        DU.ControlFrequency = ""
        DU.PriceName = ""
        DU.Vikt = 0.0R
        ' "WO" survives when Drivetype is driveNone or when a driveConstT voltage/frequency pair
        ' has no table. GetDriveType maps "WO" back to driveNone.
        DU.DriveKey = "WO"

        ' There is no Case Else, so driveNone and any value outside the enum return the blank spec
        ' built above.
        Select Case udtDrivetype

            Case Drives.driveConstT
                ' The supported driveConstT pairs are 1x230/50 (key "K1"), 3x400/50 ("K3"),
                ' 3x400/60 ("K5") and 3x230/50 ("V0"). Any other pair, such as Volt1x230 with Hz60
                ' or anything with fNone, keeps "WO" and empty fields.
                If udtMotorVoltage = Voltage.Volt1x230 And udtMotorFreq = Freq.Hz50 Then
                    DU.DriveKey = "K1"
                    ' The single-phase table has one size, for diameters up to 1000 inclusive,
                    ' while the three-phase tables change size after 999. A larger diameter keeps
                    ' key "K1" but gets empty fields.
                    Select Case iDiameter
                        Case Is <= 1000
                            ' enfas 230V, 50Hz, KONST T
                            DU.DriveName = "SPG40-1K"
                            DU.DrivePower = "0.04kW"
                            DU.PriceName = "SPG40-1"
                            DU.DriveVoltage = "1x220-240V"
                            DU.DriveFrequency = "50Hz"
                            DU.DriveCurrent = "0.37A"
                            DU.Vikt = 3.1
                    End Select
                ElseIf udtMotorVoltage = Voltage.Volt3x400 And udtMotorFreq = Freq.Hz50 Then
                    DU.DriveKey = "K3"
                    ' The nine codes listed here share one set of diameter limits, and "ST3" has
                    ' its own. Any other rotor code keeps key "K3" with empty fields.
                    If Me.sRotorTyp = "ST1" Or Me.sRotorTyp = "ST2" Or Me.sRotorTyp = "SC1" Or Me.sRotorTyp = "SE3" Or
                                Me.sRotorTyp = "SH1" Or Me.sRotorTyp = "HM1" Or
                             Me.sRotorTyp = "SE1" Or Me.sRotorTyp = "SH3" Or Me.sRotorTyp = "HM3" Then
                        ' Worked example: a diameter of 1500 is not <= 999 and not <= 1199, but is
                        ' <= 1699, so it gets N63-3 at 0.18kW with Vikt 5.4. A diameter of 5001
                        ' matches no case.
                        Select Case iDiameter
                            Case Is <= 999
                                ' trefas 400V, 50Hz, KONST T
                                DU.DriveName = "SPG40-3K"
                                DU.DrivePower = "0.04kW"
                                DU.PriceName = "SPG40"
                                DU.DriveVoltage = "3x400V"
                                DU.DriveFrequency = "50Hz"
                                DU.DriveCurrent = "0.21A"
                                DU.Vikt = 3.4
                            Case Is <= 1199
                                ' trefas 400-415V, 50Hz, KONST T
                                DU.DriveName = "N56-3"
                                DU.DrivePower = "0.09kW"
                                DU.PriceName = "N56-3"
                                DU.DriveVoltage = "3x400-415V"
                                DU.DriveFrequency = "50Hz"
                                DU.DriveCurrent = "0.40A"
                                DU.Vikt = 4.5
                            Case Is <= 1699
                                ' trefas 400-415V, 50Hz, KONST T
                                DU.DriveName = "N63-3"
                                DU.DrivePower = "0.18kW"
                                DU.PriceName = "N63-3"
                                DU.DriveVoltage = "3x400-415V"
                                DU.DriveFrequency = "50Hz"
                                DU.DriveCurrent = "0.57A"
                                DU.Vikt = 5.4
                            Case Is <= 2649
                                ' trefas 400-415V, 50Hz, KONST T
                                DU.DriveName = "N71-3"
                                DU.DrivePower = "0.37kW"
                                DU.PriceName = "N71-3"
                                DU.DriveVoltage = "3x400-415V"
                                DU.DriveFrequency = "50Hz"
                                DU.DriveCurrent = "0.95A"
                                DU.Vikt = 8.6
                            Case Is <= 5000
                                ' trefas 400-415V, 50Hz, KONST T
                                DU.DriveName = "N80-3"
                                DU.DrivePower = "0.75kW"
                                DU.PriceName = "N80-3"
                                DU.DriveVoltage = "3x400-415V"
                                DU.DriveFrequency = "50Hz"
                                DU.DriveCurrent = "1.90A"
                                DU.Vikt = 14.3
                        End Select
                    ElseIf Me.sRotorTyp = "ST3" Then
                        ' ST3 differs from the other rotor group at two steps: 1799 instead of
                        ' 1699, and 2749 instead of 2649. A diameter of 1750 therefore gets N63-3
                        ' for ST3 but N71-3 for ST1.
                        Select Case iDiameter
                            Case Is <= 999
                                ' trefas 400V, 50Hz, KONST T
                                DU.DriveName = "SPG40-3K"
                                DU.DrivePower = "0.04kW"
                                DU.PriceName = "SPG40"
                                DU.DriveVoltage = "3x400V"
                                DU.DriveFrequency = "50Hz"
                                DU.DriveCurrent = "0.21A"
                                DU.Vikt = 3.4
                            Case Is <= 1199
                                ' trefas 400-415V, 50Hz, KONST T
                                DU.DriveName = "N56-3"
                                DU.DrivePower = "0.09kW"
                                DU.PriceName = "N56-3"
                                DU.DriveVoltage = "3x400-415V"
                                DU.DriveFrequency = "50Hz"
                                DU.DriveCurrent = "0.40A"
                                DU.Vikt = 4.5
                            Case Is <= 1799
                                ' trefas 400-415V, 50Hz, KONST T
                                DU.DriveName = "N63-3"
                                DU.DrivePower = "0.18kW"
                                DU.PriceName = "N63-3"
                                DU.DriveVoltage = "3x400-415V"
                                DU.DriveFrequency = "50Hz"
                                DU.DriveCurrent = "0.57A"
                                DU.Vikt = 5.4
                            Case Is <= 2749
                                ' trefas 400-415V, 50Hz, KONST T
                                DU.DriveName = "N71-3"
                                DU.DrivePower = "0.37kW"
                                DU.PriceName = "N71-3"
                                DU.DriveVoltage = "3x400-415V"
                                DU.DriveFrequency = "50Hz"
                                DU.DriveCurrent = "0.95A"
                                DU.Vikt = 8.6
                            Case Is <= 5000
                                ' trefas 400-415V, 50Hz, KONST T
                                DU.DriveName = "N80-3"
                                DU.DrivePower = "0.75kW"
                                DU.PriceName = "N80-3"
                                DU.DriveVoltage = "3x400-415V"
                                DU.DriveFrequency = "50Hz"
                                DU.DriveCurrent = "1.90A"
                                DU.Vikt = 14.3
                        End Select

                    End If
                ElseIf udtMotorVoltage = Voltage.Volt3x400 And udtMotorFreq = Freq.Hz60 Then
                    ' The 60Hz table uses the same limits as the 50Hz 3x400V table. From N56
                    ' upward the drive name and PriceName carry "-60", so these drives are priced
                    ' under separate names, while the smallest size keeps "SPG40" at both
                    ' frequencies. Currents from N63 upward differ from the 50Hz values.
                    DU.DriveKey = "K5"
                    If Me.sRotorTyp = "ST1" Or Me.sRotorTyp = "ST2" Or Me.sRotorTyp = "SC1" Or
                            Me.sRotorTyp = "SE3" Or Me.sRotorTyp = "SH1" Or Me.sRotorTyp = "HM1" Or Me.sRotorTyp = "SE1" Or
                              Me.sRotorTyp = "SH3" Or Me.sRotorTyp = "HM3" Then
                        Select Case iDiameter
                            Case Is <= 999
                                ' trefas 400V, 60Hz, KONST T
                                DU.DriveName = "SPG40-3K"
                                DU.DrivePower = "0.04kW"
                                DU.PriceName = "SPG40"
                                DU.DriveVoltage = "3x400V"
                                DU.DriveFrequency = "60Hz"
                                DU.DriveCurrent = "0.21A"
                                DU.Vikt = 3.4
                            Case Is <= 1199
                                ' trefas 400V, 60Hz, KONST T
                                DU.DriveName = "N56-3-60"
                                DU.DrivePower = "0.09kW"
                                DU.PriceName = "N56-3-60"
                                DU.DriveVoltage = "3x400V"
                                DU.DriveFrequency = "60Hz"
                                DU.DriveCurrent = "0.4A"
                                DU.Vikt = 4.5
                            Case Is <= 1699
                                ' trefas 400V, 60Hz, KONST T
                                DU.DriveName = "N63-3-60"
                                DU.DrivePower = "0.18kW"
                                DU.PriceName = "N63-3-60"
                                DU.DriveVoltage = "3x400V"
                                DU.DriveFrequency = "60Hz"
                                DU.DriveCurrent = "0.66A"
                                DU.Vikt = 5.4
                            Case Is <= 2649
                                ' trefas 400V, 60Hz, KONST T
                                DU.DriveName = "N71-3-60"
                                DU.DrivePower = "0.37kW"
                                DU.PriceName = "N71-3-60"
                                DU.DriveVoltage = "3x400V"
                                DU.DriveFrequency = "60Hz"
                                DU.DriveCurrent = "1.0A"
                                DU.Vikt = 8.6
                            Case Is <= 5000
                                ' trefas 400V, 60Hz, KONST T
                                DU.DriveName = "N80-3-60"
                                DU.DrivePower = "0.75kW"
                                DU.PriceName = "N80-3-60"
                                DU.DriveVoltage = "3x400V"
                                DU.DriveFrequency = "60Hz"
                                DU.DriveCurrent = "2.0A"
                                DU.Vikt = 14.3
                        End Select
                    ElseIf Me.sRotorTyp = "ST3" Then
                        Select Case iDiameter
                            Case Is <= 999
                                ' trefas 400V, 60Hz, KONST T
                                DU.DriveName = "SPG40-3K"
                                DU.DrivePower = "0.04kW"
                                DU.PriceName = "SPG40"
                                DU.DriveVoltage = "3x400V"
                                DU.DriveFrequency = "60Hz"
                                DU.DriveCurrent = "0.21A"
                                DU.Vikt = 3.4
                            Case Is <= 1199
                                ' trefas 400V, 60Hz, KONST T
                                DU.DriveName = "N56-3-60"
                                DU.DrivePower = "0.09kW"
                                DU.PriceName = "N56-3-60"
                                DU.DriveVoltage = "3x400V"
                                DU.DriveFrequency = "60Hz"
                                DU.DriveCurrent = "0.4A"
                                DU.Vikt = 4.5
                            Case Is <= 1799
                                ' trefas 400V, 60Hz, KONST T
                                DU.DriveName = "N63-3-60"
                                DU.DrivePower = "0.18kW"
                                DU.PriceName = "N63-3-60"
                                DU.DriveVoltage = "3x400V"
                                DU.DriveFrequency = "60Hz"
                                DU.DriveCurrent = "0.66A"
                                DU.Vikt = 5.4
                            Case Is <= 2749
                                ' trefas 400V, 60Hz, KONST T
                                DU.DriveName = "N71-3-60"
                                DU.DrivePower = "0.37kW"
                                DU.PriceName = "N71-3-60"
                                DU.DriveVoltage = "3x400V"
                                DU.DriveFrequency = "60Hz"
                                DU.DriveCurrent = "1.0A"
                                DU.Vikt = 8.6
                            Case Is <= 5000
                                ' trefas 400V, 60Hz, KONST T
                                DU.DriveName = "N80-3-60"
                                DU.DrivePower = "0.75kW"
                                DU.PriceName = "N80-3-60"
                                DU.DriveVoltage = "3x400V"
                                DU.DriveFrequency = "60Hz"
                                DU.DriveCurrent = "2.0A"
                                DU.Vikt = 14.3
                        End Select
                    End If
                ElseIf udtMotorVoltage = Voltage.Volt3x230 And udtMotorFreq = Freq.Hz50 Then
                    ' This three-phase 230V constant-speed table gets the key "V0", which
                    ' GetDriveType maps back to driveConstT, Volt3x230 and Hz50.
                    DU.DriveKey = "V0"
                    If Me.sRotorTyp = "ST1" Or Me.sRotorTyp = "ST2" Or Me.sRotorTyp = "SC1" Or
                           Me.sRotorTyp = "SE3" Or Me.sRotorTyp = "SH1" Or Me.sRotorTyp = "HM1" Or
                             Me.sRotorTyp = "SE1" Or Me.sRotorTyp = "SH3" Or Me.sRotorTyp = "HM3" Then
                        ' Same diameter limits as the 3x400V tables for this rotor group. The
                        ' smallest size is the SPG40-3V at "3x220V". The larger sizes list a dual
                        ' voltage and a dual current in a single string.
                        Select Case iDiameter
                            Case Is <= 999
                                ' trefas 230V, 50Hz, KONST T
                                DU.DriveName = "SPG40-3V"
                                DU.DrivePower = "0.04kW"
                                DU.PriceName = "SPG40"
                                DU.DriveVoltage = "3x220V"
                                DU.DriveFrequency = "50Hz"
                                DU.DriveCurrent = "0.39A"
                                DU.Vikt = 3.4
                            Case Is <= 1199
                                ' trefas 230/400V, 50Hz, KONST T
                                DU.DriveName = "N56-3"
                                DU.DrivePower = "0.09kW"
                                DU.PriceName = "N56-3"
                                DU.DriveVoltage = "3~230/400V"
                                DU.DriveFrequency = "50Hz"
                                ' The dual current is held as one text such as "0.70/0.40A". Its
                                ' second value equals the current listed for the same motor in the
                                ' 3x400V 50Hz table.
                                DU.DriveCurrent = "0.70/0.40A"
                                DU.Vikt = 4.5
                            Case Is <= 1699
                                ' trefas 230/400V, 50Hz, KONST T
                                DU.DriveName = "N63-3"
                                DU.DrivePower = "0.18kW"
                                DU.PriceName = "N63-3"
                                DU.DriveVoltage = "3~230/400V"
                                DU.DriveFrequency = "50Hz"
                                DU.DriveCurrent = "1.00/0.57A"
                                DU.Vikt = 5.4
                            Case Is <= 2649
                                ' trefas 230/400V, 50Hz, KONST T
                                DU.DriveName = "N71-3"
                                DU.DrivePower = "0.37kW"
                                DU.PriceName = "N71-3"
                                DU.DriveVoltage = "3~230/400V"
                                DU.DriveFrequency = "50Hz"
                                DU.DriveCurrent = "1.60/0.95A"
                                DU.Vikt = 8.6
                            Case Is <= 5000
                                ' trefas 230/400V, 50Hz, KONST T
                                DU.DriveName = "N80-3"
                                DU.DrivePower = "0.75kW"
                                DU.PriceName = "N80-3"
                                DU.DriveVoltage = "3~230/400V"
                                DU.DriveFrequency = "50Hz"
                                DU.DriveCurrent = "3.30/1.90A"
                                DU.Vikt = 14.3
                        End Select
                    ElseIf Me.sRotorTyp = "ST3" Then
                        ' ST3 again switches at 1799 and 2749, as in the other ST3 constant-speed
                        ' tables.
                        Select Case iDiameter
                            Case Is <= 999
                                ' trefas 230V, 50Hz, KONST T
                                DU.DriveName = "SPG40-3V"
                                DU.DrivePower = "0.04kW"
                                DU.PriceName = "SPG40"
                                DU.DriveVoltage = "3x220V"
                                DU.DriveFrequency = "50Hz"
                                DU.DriveCurrent = "0.39A"
                                DU.Vikt = 3.4
                            Case Is <= 1199
                                ' trefas 230/400V, 50Hz, KONST T
                                DU.DriveName = "N56-3"
                                DU.DrivePower = "0.09kW"
                                DU.PriceName = "N56-3"
                                DU.DriveVoltage = "3~230/400V"
                                DU.DriveFrequency = "50Hz"
                                DU.DriveCurrent = "0.70/0.40A"
                                DU.Vikt = 4.5
                            Case Is <= 1799
                                ' trefas 230/400V, 50Hz, KONST T
                                DU.DriveName = "N63-3"
                                DU.DrivePower = "0.18kW"
                                DU.PriceName = "N63-3"
                                DU.DriveVoltage = "3~230/400V"
                                DU.DriveFrequency = "50Hz"
                                DU.DriveCurrent = "1.00/0.57A"
                                DU.Vikt = 5.4
                            Case Is <= 2749
                                ' trefas 230/400V, 50Hz, KONST T
                                DU.DriveName = "N71-3"
                                DU.DrivePower = "0.37kW"
                                DU.PriceName = "N71-3"
                                DU.DriveVoltage = "3~230/400V"
                                DU.DriveFrequency = "50Hz"
                                DU.DriveCurrent = "1.60/0.95A"
                                DU.Vikt = 8.6
                            Case Is <= 5000
                                ' trefas 230/400V, 50Hz, KONST T
                                DU.DriveName = "N80-3"
                                DU.DrivePower = "0.75kW"
                                DU.PriceName = "N80-3"
                                DU.DriveVoltage = "3~230/400V"
                                DU.DriveFrequency = "50Hz"
                                DU.DriveCurrent = "3.30/1.90A"
                                DU.Vikt = 14.3
                        End Select
                    End If
                End If

            ' MicroMax sets key "V1" whatever motor voltage and frequency are stored. GetDriveType
            ' turns "V1" back into Volt1x230 and fNone. Price names carry the suffix "MM", so they
            ' differ from the constant-speed price names for the same motor.
            Case Drives.driveMicroMax
                DU.DriveKey = "V1"
                If Me.sRotorTyp = "ST1" Or Me.sRotorTyp = "ST2" Or Me.sRotorTyp = "SC1" Or Me.sRotorTyp = "SE3" Or
                Me.sRotorTyp = "SH1" Or Me.sRotorTyp = "HM1" Or Me.sRotorTyp = "SE1" Or Me.sRotorTyp = "SH3" Or Me.sRotorTyp = "HM3" Then
                    ' Same diameter limits as the constant-speed tables for this rotor group. The
                    ' control unit grows with the motor: MicroMax 180 up to N63-3, 370 for N71-3
                    ' and 750 for N80-3. A diameter of 2000 gives N71-3 with MicroMax 370.
                    Select Case iDiameter
                        Case Is <= 999
                            DU.DriveName = "SPG40-3V"
                            DU.DrivePower = "0.04kW"
                            DU.PriceName = "SPG40MM"
                            DU.DriveVoltage = "3x230V"
                            DU.DriveFrequency = "50Hz"
                            DU.DriveCurrent = "0.39A"
                            DU.Vikt = 3.4
                            DU.ControlVoltage = "1x230V"
                            DU.ControlFrequency = "50/60Hz"
                            DU.ControlUnit = "MicroMax 180"
                        Case Is <= 1199
                            ' trefas 230V, 50Hz
                            DU.DriveName = "N56-3"
                            DU.DrivePower = "0.09kW"
                            DU.PriceName = "N56-3MM"
                            DU.DriveVoltage = "3x230V"
                            DU.DriveFrequency = "50Hz"
                            DU.DriveCurrent = "0.70A"
                            DU.Vikt = 4.5
                            DU.ControlVoltage = "1x230V"
                            DU.ControlFrequency = "50/60Hz"
                            DU.ControlUnit = "MicroMax 180"
                            ' trefas 230V, 50Hz
                        Case Is <= 1699
                            DU.DriveName = "N63-3"
                            DU.DrivePower = "0.18kW"
                            DU.PriceName = "N63-3MM"
                            DU.DriveVoltage = "3x230V"
                            DU.DriveFrequency = "50Hz"
                            DU.DriveCurrent = "1.00A"
                            DU.Vikt = 5.4
                            DU.ControlVoltage = "1x230V"
                            DU.ControlFrequency = "50/60Hz"
                            DU.ControlUnit = "MicroMax 180"
                        Case Is <= 2649
                            DU.DriveName = "N71-3"
                            DU.DrivePower = "0.37kW"
                            DU.PriceName = "N71-3MM"
                            DU.DriveVoltage = "3x230V"
                            DU.DriveFrequency = "50Hz"
                            DU.DriveCurrent = "1.60A"
                            DU.Vikt = 8.6
                            DU.ControlVoltage = "1x230V"
                            DU.ControlFrequency = "50/60Hz"
                            DU.ControlUnit = "MicroMax 370"
                        Case Is <= 5000
                            DU.DriveName = "N80-3"
                            DU.DrivePower = "0.75kW"
                            DU.PriceName = "N80-3MM"
                            DU.DriveVoltage = "3x230V"
                            DU.DriveFrequency = "50Hz"
                            DU.DriveCurrent = "3.30A"
                            DU.Vikt = 14.3
                            DU.ControlVoltage = "1x230V"
                            DU.ControlFrequency = "50/60Hz"
                            DU.ControlUnit = "MicroMax 750"
                    End Select
                ElseIf Me.sRotorTyp = "ST3" Then
                    ' ST3 uses the 1799 and 2749 limits here too, so a diameter of 1750 stays on
                    ' N63-3 with MicroMax 180.
                    Select Case iDiameter
                        Case Is <= 999
                            DU.DriveName = "SPG40-3V"
                            DU.DrivePower = "0.04kW"
                            DU.PriceName = "SPG40MM"
                            DU.DriveVoltage = "3x230V"
                            DU.DriveFrequency = "50Hz"
                            DU.DriveCurrent = "0.39A"
                            DU.Vikt = 3.4
                            DU.ControlVoltage = "1x230V"
                            DU.ControlFrequency = "50/60Hz"
                            DU.ControlUnit = "MicroMax 180"
                        Case Is <= 1199
                            ' trefas 230V, 50Hz
                            DU.DriveName = "N56-3"
                            DU.DrivePower = "0.09kW"
                            DU.PriceName = "N56-3MM"
                            DU.DriveVoltage = "3x230V"
                            DU.DriveFrequency = "50Hz"
                            DU.DriveCurrent = "0.70A"
                            DU.Vikt = 4.5
                            DU.ControlVoltage = "1x230V"
                            DU.ControlFrequency = "50/60Hz"
                            DU.ControlUnit = "MicroMax 180"
                            ' trefas 230V, 50Hz
                        Case Is <= 1799
                            DU.DriveName = "N63-3"
                            DU.DrivePower = "0.18kW"
                            DU.PriceName = "N63-3MM"
                            DU.DriveVoltage = "3x230V"
                            DU.DriveFrequency = "50Hz"
                            DU.DriveCurrent = "1.00A"
                            DU.Vikt = 5.4
                            DU.ControlVoltage = "1x230V"
                            DU.ControlFrequency = "50/60Hz"
                            DU.ControlUnit = "MicroMax 180"
                        Case Is <= 2749
                            DU.DriveName = "N71-3"
                            DU.DrivePower = "0.37kW"
                            DU.PriceName = "N71-3MM"
                            DU.DriveVoltage = "3x230V"
                            DU.DriveFrequency = "50Hz"
                            DU.DriveCurrent = "1.60A"
                            DU.Vikt = 8.6
                            DU.ControlVoltage = "1x230V"
                            DU.ControlFrequency = "50/60Hz"
                            DU.ControlUnit = "MicroMax 370"
                        Case Is <= 5000
                            DU.DriveName = "N80-3"
                            DU.DrivePower = "0.75kW"
                            DU.PriceName = "N80-3MM"
                            DU.DriveVoltage = "3x230V"
                            DU.DriveFrequency = "50Hz"
                            DU.DriveCurrent = "3.30A"
                            DU.Vikt = 14.3
                            DU.ControlVoltage = "1x230V"
                            DU.ControlFrequency = "50/60Hz"
                            DU.ControlUnit = "MicroMax 750"
                    End Select
                End If

            ' Unlike the constant-speed and MicroMax branches, Varimax splits the rotor types into
            ' three groups and puts SH1, HM1, SH3 and HM3 in a group of their own. It fills
            ' DriveTorque instead of DrivePower and leaves DriveFrequency empty.
            Case Drives.driveVarimax
                DU.DriveKey = "V6"
                If Me.sRotorTyp = "ST1" Or Me.sRotorTyp = "ST2" Or
                    Me.sRotorTyp = "SC1" Or Me.sRotorTyp = "SE3" Or Me.sRotorTyp = "SE1" Then
                    ' The cases up to 499 and up to 1199 give identical VM25 values, as do the
                    ' cases up to 3900 and up to 5000 for VM100. In effect VM25 covers diameters
                    ' up to 1199, VM50 up to 2299 and VM100 up to 5000, so a diameter of 2300 gets
                    ' VM100.
                    Select Case iDiameter
                        Case Is <= 499
                            DU.DriveName = "VM25"
                            DU.DriveTorque = "2Nm"
                            DU.PriceName = "VM25"
                            DU.DriveVoltage = "1x230-240V"
                            DU.DriveCurrent = "0.8A"
                            DU.Vikt = 3.1
                            DU.ControlVoltage = "1x230-240V"
                            DU.ControlFrequency = "50/60Hz"
                            DU.ControlUnit = "VariMax25NG"
                        Case Is <= 1199
                            DU.DriveName = "VM25"
                            DU.DriveTorque = "2Nm"
                            DU.PriceName = "VM25"
                            DU.DriveVoltage = "1x230-240V"
                            DU.DriveCurrent = "0.8A"
                            DU.Vikt = 3.1
                            DU.ControlVoltage = "1x230-240V"
                            DU.ControlFrequency = "50/60Hz"
                            DU.ControlUnit = "VariMax25NG"
                        Case Is <= 2299
                            DU.DriveName = "VM50"
                            DU.DriveTorque = "4Nm"
                            DU.PriceName = "VM50"
                            DU.DriveVoltage = "1x230-240V"
                            DU.DriveCurrent = "1.7A"
                            DU.Vikt = 15.2
                            DU.ControlVoltage = "1x230-240V"
                            DU.ControlFrequency = "50/60Hz"
                            DU.ControlUnit = "VariMax50NG"
                        Case Is <= 3900
                            DU.DriveName = "VM100"
                            DU.DriveTorque = "10Nm"
                            DU.PriceName = "VM100"
                            DU.DriveVoltage = "1x230-240V"
                            DU.DriveCurrent = "3.2A"
                            DU.Vikt = 21.6
                            DU.ControlVoltage = "1x230-240V"
                            DU.ControlFrequency = "50/60Hz"
                            DU.ControlUnit = "VariMax100"
                        Case Is <= 5000
                            DU.DriveName = "VM100"
                            DU.DriveTorque = "10Nm"
                            DU.PriceName = "VM100"
                            DU.DriveVoltage = "1x230-240V"
                            DU.DriveCurrent = "3.2A"
                            DU.Vikt = 21.6
                            DU.ControlVoltage = "1x230-240V"
                            DU.ControlFrequency = "50/60Hz"
                            DU.ControlUnit = "VariMax100"
                    End Select
                ElseIf Me.sRotorTyp = "ST3" Then
                    ' For ST3 the steps are VM25 up to 1299, VM50 up to 1999 and VM100 up to 5000.
                    ' A diameter of 2100 gets VM100 here but VM50 in the ST1 group.
                    Select Case iDiameter
                        Case Is <= 499
                            DU.DriveName = "VM25"
                            DU.DriveTorque = "2Nm"
                            DU.PriceName = "VM25"
                            DU.DriveVoltage = "1x230-240V"
                            DU.DriveCurrent = "0.8A"
                            DU.Vikt = 3.1
                            DU.ControlVoltage = "1x230-240V"
                            DU.ControlFrequency = "50/60Hz"
                            DU.ControlUnit = "VariMax25NG"
                        Case Is <= 1299
                            DU.DriveName = "VM25"
                            DU.DriveTorque = "2Nm"
                            DU.PriceName = "VM25"
                            DU.DriveVoltage = "1x230-240V"
                            DU.DriveCurrent = "0.8A"
                            DU.Vikt = 3.1
                            DU.ControlVoltage = "1x230-240V"
                            DU.ControlFrequency = "50/60Hz"
                            DU.ControlUnit = "VariMax25NG"
                        Case Is <= 1999
                            DU.DriveName = "VM50"
                            DU.DriveTorque = "4Nm"
                            DU.PriceName = "VM50"
                            DU.DriveVoltage = "1x230-240V"
                            DU.DriveCurrent = "1.7A"
                            DU.Vikt = 15.2
                            DU.ControlVoltage = "1x230-240V"
                            DU.ControlFrequency = "50/60Hz"
                            DU.ControlUnit = "VariMax50NG"
                        Case Is <= 3400
                            DU.DriveName = "VM100"
                            DU.DriveTorque = "10Nm"
                            DU.PriceName = "VM100"
                            DU.DriveVoltage = "1x230-240V"
                            DU.DriveCurrent = "3.2A"
                            DU.Vikt = 21.6
                            DU.ControlVoltage = "1x230-240V"
                            DU.ControlFrequency = "50/60Hz"
                            DU.ControlUnit = "VariMax100"
                        Case Is <= 5000
                            DU.DriveName = "VM100"
                            DU.DriveTorque = "10Nm"
                            DU.PriceName = "VM100"
                            DU.DriveVoltage = "1x230-240V"
                            DU.DriveCurrent = "3.2A"
                            DU.Vikt = 21.6
                            DU.ControlVoltage = "1x230-240V"
                            DU.ControlFrequency = "50/60Hz"
                            DU.ControlUnit = "VariMax100"
                    End Select

                ElseIf Me.sRotorTyp = "SH1" Or Me.sRotorTyp = "HM1" Or Me.sRotorTyp = "SH3" Or Me.sRotorTyp = "HM3" Then
                    ' For SH1, HM1, SH3 and HM3 the steps are lower: VM25 up to 1199, VM50 up to
                    ' 1799 and VM100 from 1800 to 5000.
                    Select Case iDiameter
                        Case Is <= 499
                            DU.DriveName = "VM25"
                            DU.DriveTorque = "2Nm"
                            DU.PriceName = "VM25"
                            DU.DriveVoltage = "1x230-240V"
                            DU.DriveCurrent = "0.8A"
                            DU.Vikt = 3.1
                            DU.ControlVoltage = "1x230-240V"
                            DU.ControlFrequency = "50/60Hz"
                            DU.ControlUnit = "VariMax25NG"
                        Case Is <= 1199
                            DU.DriveName = "VM25"
                            DU.DriveTorque = "2Nm"
                            DU.PriceName = "VM25"
                            DU.DriveVoltage = "1x230-240V"
                            DU.DriveCurrent = "0.8A"
                            DU.Vikt = 3.1
                            DU.ControlVoltage = "1x230-240V"
                            DU.ControlFrequency = "50/60Hz"
                            DU.ControlUnit = "VariMax25NG"
                        Case Is <= 1799
                            DU.DriveName = "VM50"
                            DU.DriveTorque = "4Nm"
                            DU.PriceName = "VM50"
                            DU.DriveVoltage = "1x230-240V"
                            DU.DriveCurrent = "1.7A"
                            DU.Vikt = 15.2
                            DU.ControlVoltage = "1x230-240V"
                            DU.ControlFrequency = "50/60Hz"
                            DU.ControlUnit = "VariMax50NG"
                        Case Is <= 3000
                            DU.DriveName = "VM100"
                            DU.DriveTorque = "10Nm"
                            DU.PriceName = "VM100"
                            DU.DriveVoltage = "1x230-240V"
                            DU.DriveCurrent = "3.2A"
                            DU.Vikt = 21.6
                            DU.ControlVoltage = "1x230-240V"
                            DU.ControlFrequency = "50/60Hz"
                            DU.ControlUnit = "VariMax100"
                        Case Is <= 5000
                            DU.DriveName = "VM100"
                            DU.DriveTorque = "10Nm"
                            DU.PriceName = "VM100"
                            DU.DriveVoltage = "1x230-240V"
                            DU.DriveCurrent = "3.2A"
                            DU.Vikt = 21.6
                            DU.ControlVoltage = "1x230-240V"
                            DU.ControlFrequency = "50/60Hz"
                            DU.ControlUnit = "VariMax100"
                    End Select
                End If

            ' OJ sets key "V7" and, like Varimax, fills DriveTorque and leaves DrivePower and
            ' DriveFrequency empty. Its tables stop earlier than the others: at 4200 for the first
            ' two rotor groups and at 3600 for the SH/HM group. A larger diameter keeps "V7" but
            ' gets empty fields and an empty PriceName.
            Case Drives.driveOJ
                DU.DriveKey = "V7"
                If Me.sRotorTyp = "ST1" Or Me.sRotorTyp = "ST2" Or
                Me.sRotorTyp = "SC1" Or Me.sRotorTyp = "SE3" Or Me.sRotorTyp = "SE1" Then
                    ' Torque rises from 2 to 4, 8 and 14 Nm at the limits 1199, 2299, 3399 and
                    ' 4200. The 4Nm and 8Nm drives share the DRHX-1220 control unit and the same
                    ' 2.4A current, and the first two cases give identical values.
                    Select Case iDiameter
                        Case Is <= 499
                            DU.DriveName = "MRHX-02N"
                            DU.DriveTorque = "2Nm"
                            DU.PriceName = "OJE2"
                            DU.DriveVoltage = "1x230V"
                            DU.DriveCurrent = "0.6A"
                            DU.Vikt = 3.3
                            DU.ControlVoltage = "1x230V"
                            DU.ControlFrequency = "50/60Hz"
                            DU.ControlUnit = "DRHX-1055"
                        Case Is <= 1199
                            DU.DriveName = "MRHX-02N"
                            DU.DriveTorque = "2Nm"
                            DU.PriceName = "OJE2"
                            DU.DriveVoltage = "1x230V"
                            DU.DriveCurrent = "0.6A"
                            DU.Vikt = 3.3
                            DU.ControlVoltage = "1x230V"
                            DU.ControlFrequency = "50/60Hz"
                            DU.ControlUnit = "DRHX-1055"
                        Case Is <= 2299
                            DU.DriveName = "MRHX-04N"
                            DU.DriveTorque = "4Nm"
                            DU.PriceName = "OJE4"
                            DU.DriveVoltage = "1x230V"
                            DU.DriveCurrent = "2.4A"
                            DU.Vikt = 4.4
                            DU.ControlVoltage = "1x230V"
                            DU.ControlFrequency = "50/60Hz"
                            DU.ControlUnit = "DRHX-1220"
                        Case Is <= 3399
                            DU.DriveName = "MRHX-08N"
                            DU.DriveTorque = "8Nm"
                            DU.PriceName = "OJE8"
                            DU.DriveVoltage = "1x230V"
                            DU.DriveCurrent = "2.4A"
                            DU.Vikt = 5.9
                            DU.ControlVoltage = "1x230V"
                            DU.ControlFrequency = "50/60Hz"
                            DU.ControlUnit = "DRHX-1220"
                        Case Is <= 4200
                            DU.DriveName = "MRHX-14N"
                            DU.DriveTorque = "14Nm"
                            DU.PriceName = "OJE14"
                            DU.DriveVoltage = "1x230V"
                            DU.DriveCurrent = "4.4A"
                            DU.Vikt = 15.2
                            DU.ControlVoltage = "1x230V"
                            DU.ControlFrequency = "50/60Hz"
                            DU.ControlUnit = "DRHX-1790"
                    End Select
                ElseIf Me.sRotorTyp = "ST3" Then
                    ' ST3 uses the limits 1099, 1979, 2649 and 4200. A diameter of 2000 therefore
                    ' gets the 8Nm drive here but the 4Nm drive in the ST1 group.
                    Select Case iDiameter
                        Case Is <= 499
                            DU.DriveName = "MRHX-02N"
                            DU.DriveTorque = "2Nm"
                            DU.PriceName = "OJE2"
                            DU.DriveVoltage = "1x230V"
                            DU.DriveCurrent = "0.6A"
                            DU.Vikt = 3.3
                            DU.ControlVoltage = "1x230V"
                            DU.ControlFrequency = "50/60Hz"
                            DU.ControlUnit = "DRHX-1055"
                        Case Is <= 1099
                            DU.DriveName = "MRHX-02N"
                            DU.DriveTorque = "2Nm"
                            DU.PriceName = "OJE2"
                            DU.DriveVoltage = "1x230V"
                            DU.DriveCurrent = "0.6A"
                            DU.Vikt = 3.3
                            DU.ControlVoltage = "1x230V"
                            DU.ControlFrequency = "50/60Hz"
                            DU.ControlUnit = "DRHX-1055"
                        Case Is <= 1979
                            DU.DriveName = "MRHX-04N"
                            DU.DriveTorque = "4Nm"
                            DU.PriceName = "OJE4"
                            DU.DriveVoltage = "1x230V"
                            DU.DriveCurrent = "2.4A"
                            DU.Vikt = 4.4
                            DU.ControlVoltage = "1x230V"
                            DU.ControlFrequency = "50/60Hz"
                            DU.ControlUnit = "DRHX-1220"
                        Case Is <= 2649
                            DU.DriveName = "MRHX-08N"
                            DU.DriveTorque = "8Nm"
                            DU.PriceName = "OJE8"
                            DU.DriveVoltage = "1x230V"
                            DU.DriveCurrent = "2.4A"
                            DU.Vikt = 5.9
                            DU.ControlVoltage = "1x230V"
                            DU.ControlFrequency = "50/60Hz"
                            DU.ControlUnit = "DRHX-1220"
                        Case Is <= 4200
                            DU.DriveName = "MRHX-14N"
                            DU.DriveTorque = "14Nm"
                            DU.PriceName = "OJE14"
                            DU.DriveVoltage = "1x230V"
                            DU.DriveCurrent = "4.4A"
                            DU.Vikt = 15.2
                            DU.ControlVoltage = "1x230V"
                            DU.ControlFrequency = "50/60Hz"
                            DU.ControlUnit = "DRHX-1790"
                    End Select
                ElseIf Me.sRotorTyp = "SH1" Or Me.sRotorTyp = "HM1" Or
                Me.sRotorTyp = "SH3" Or Me.sRotorTyp = "HM3" Then
                    ' The SH/HM limits are 999, 1799, 2649 and 3600, so a diameter of 3700 matches
                    ' no case.
                    Select Case iDiameter
                        Case Is <= 499
                            DU.DriveName = "MRHX-02N"
                            DU.DriveTorque = "2Nm"
                            DU.PriceName = "OJE2"
                            DU.DriveVoltage = "1x230V"
                            DU.DriveCurrent = "0.6A"
                            DU.Vikt = 3.3
                            DU.ControlVoltage = "1x230V"
                            DU.ControlFrequency = "50/60Hz"
                            DU.ControlUnit = "DRHX-1055"
                        Case Is <= 999
                            DU.DriveName = "MRHX-02N"
                            DU.DriveTorque = "2Nm"
                            DU.PriceName = "OJE2"
                            DU.DriveVoltage = "1x230V"
                            DU.DriveCurrent = "0.6A"
                            DU.Vikt = 3.3
                            DU.ControlVoltage = "1x230V"
                            DU.ControlFrequency = "50/60Hz"
                            DU.ControlUnit = "DRHX-1055"
                        Case Is <= 1799
                            DU.DriveName = "MRHX-04N"
                            DU.DriveTorque = "4Nm"
                            DU.PriceName = "OJE4"
                            DU.DriveVoltage = "1x230V"
                            DU.DriveCurrent = "2.4A"
                            DU.Vikt = 4.4
                            DU.ControlVoltage = "1x230V"
                            DU.ControlFrequency = "50/60Hz"
                            DU.ControlUnit = "DRHX-1220"
                        Case Is <= 2649
                            DU.DriveName = "MRHX-08N"
                            DU.DriveTorque = "8Nm"
                            DU.PriceName = "OJE8"
                            DU.DriveVoltage = "1x230V"
                            DU.DriveCurrent = "2.4A"
                            DU.Vikt = 5.9
                            DU.ControlVoltage = "1x230V"
                            DU.ControlFrequency = "50/60Hz"
                            DU.ControlUnit = "DRHX-1220"
                        Case Is <= 3600
                            DU.DriveName = "MRHX-14N"
                            DU.DriveTorque = "14Nm"
                            DU.PriceName = "OJE14"
                            DU.DriveVoltage = "1x230V"
                            DU.DriveCurrent = "4.4A"
                            DU.Vikt = 15.2
                            DU.ControlVoltage = "1x230V"
                            DU.ControlFrequency = "50/60Hz"
                            DU.ControlUnit = "DRHX-1790"
                    End Select
                End If

        End Select
        ' DriveSpec is a Structure, so the caller receives its own copy. Changing that copy does
        ' not alter this object's settings.
        getDriveunit = DU

    End Function

    ''' <summary>
    ''' Returns 0 for driveNone without opening any file. Otherwise it looks up the price under the
    ''' PriceName of the current spec. If the price file cannot be opened, it returns 999999, a
    ''' value that marks the failure only by its size.
    ''' </summary>
    Public Function getPrice(FileName As String) As Double
        If udtDrivetype = Drives.driveNone Then
            Return 0
        End If
        Dim sPrisnamn As String = Me.getDriveunit.PriceName
        ' Comparing against pCurrentList.FileName avoids reopening the same file on every call.
        ' The open list stays in place for later getPrice and getBNPPrice calls.
        If pCurrentList.FileName <> FileName Then
            If Not pCurrentList.openFile(FileName, True) Then Return 999999
        End If
        ' The lookup is keyed by PriceName. So two drives with the same DriveName but different
        ' price names, such as "N56-3" and "N56-3MM", can have different prices.
        Return pCurrentList.getMotorPrice(sPrisnamn)
    End Function

    ''' <summary>
    ''' Uses the same driveNone check, file reuse and 999999 failure value as getPrice. Apart from
    ''' the driveNone check, the price depends only on iDiameter, not on the drive family, rotor
    ''' type or voltage.
    ''' </summary>
    Public Function getBNPPrice(FileName As String) As Double
        If udtDrivetype = Drives.driveNone Then
            Return 0
        ElseIf pCurrentList.FileName <> FileName Then
            If Not pCurrentList.openFile(FileName, True) Then Return 999999
        End If
        Return pCurrentList.getBNPPrice(iDiameter)
    End Function

    ''' <summary>
    ''' Gives the suffix " - K" for constant-speed drives, " - V" for the three variable drive
    ''' families and "" otherwise. The optional argument lets a caller ask about another Driveunit,
    ''' and Nothing means this instance.
    ''' </summary>
    Friend Function typeString(Optional D As Driveunit = Nothing) As String
        If D Is Nothing Then D = Me
        Select Case D.Drivetype
            Case Driveunit.Drives.driveConstT
                Return " - K"
            Case Driveunit.Drives.driveMicroMax, Driveunit.Drives.driveOJ, Driveunit.Drives.driveVarimax
                Return " - V"
            Case Else
                Return ""
        End Select

    End Function

    ''' <summary>
    ''' Reverses the keys that getDriveunit produces and writes the results into the three ByRef
    ''' arguments. To restore a unit from a key, pass the results to Drivetype, SetMotorVoltage and
    ''' SetMotorFreq. For "V1", "V6" and "V7" the voltage always comes back as Volt1x230 and the
    ''' frequency as fNone, whatever the unit held when the key was made; those branches ignore both
    ''' values, so the lookup result is the same.
    ''' </summary>
    Friend Shared Sub GetDriveType(DriveKey As String, ByRef Drive As Drives, ByRef Voltage As Voltage, ByRef Freq As Freq)
        Select Case DriveKey
            Case "V0"
                Drive = Drives.driveConstT
                Voltage = Voltage.Volt3x230
                Freq = Freq.Hz50
            Case "V1"
                Drive = Drives.driveMicroMax
                Voltage = Voltage.Volt1x230
                Freq = Freq.fNone
            Case "V6"
                Drive = Drives.driveVarimax
                Voltage = Voltage.Volt1x230
                Freq = Freq.fNone
            Case "V7"
                Drive = Drives.driveOJ
                Voltage = Voltage.Volt1x230
                Freq = Freq.fNone
            Case "K1"
                Drive = Drives.driveConstT
                Voltage = Voltage.Volt1x230
                Freq = Freq.Hz50
            Case "K3"
                Drive = Drives.driveConstT
                Voltage = Voltage.Volt3x400
                Freq = Freq.Hz50
            Case "K5"
                Drive = Drives.driveConstT
                Voltage = Voltage.Volt3x400
                Freq = Freq.Hz60
            ' For "" and "WO" only Drive is written, so Voltage and Freq keep whatever values the
            ' caller passed in.
            Case "", "WO"
                Drive = Drives.driveNone
            Case Else
                ' Any key not listed above throws an ArgumentException whose message includes the
                ' key.
                Throw New ArgumentException("Invalid drive type key " & DriveKey)
        End Select
    End Sub

End Class
