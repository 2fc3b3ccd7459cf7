''' <summary>
''' The casing around the rotor. Its type comes from the key's casing code; its size is the
''' smallest that holds the rotor and drive unit unless the key gives it.
''' </summary>
Public Class Casing

    Public Enum eCasingType
        NoCasing
        Standard
        Compact
    End Enum

    Public Enum Insulation
        i0
    End Enum

    Public Enum eDuctconnections
        dcNone
    End Enum

    ''' <summary>
    ''' The key's casing code, such as "CS", "CC" or "NC".
    ''' </summary>
    Public Property CasingType As String = ""
    Public Property Height As Integer
    Public Property Length As Integer
    Public Property Depth As Integer
    Public Property Insulated As Insulation
    Public Property ConnectionPlates As eDuctconnections
    Public Property OpenLength As Integer
    Public Property HorizontalInstallation As Boolean
    Public Property Style As Rotor.RotorStyle
    Public Property Diameter As Integer
    Public Property ClosedSidePanels As Boolean

    ''' <summary>
    ''' "CS" is the standard casing and "CC" the compact one, which holds rotors up to 2500 mm.
    ''' Any other code, "NC" included, is no casing.
    ''' </summary>
    Public Shared Function GetCasingType(ByVal Code As String, ByVal Diameter As Integer) As eCasingType
        Select Case Code
            Case "CS"
                Return eCasingType.Standard
            Case "CC"
                If Diameter <= 2500 Then Return eCasingType.Compact
        End Select
        Return eCasingType.NoCasing
    End Function

    ''' <summary>
    ''' Height and depth add a margin of 100 mm (standard) or 50 mm (compact) to the rotor; the
    ''' length adds 100 mm more for the motor when there is a drive.
    ''' </summary>
    Public Sub SmallestPossibleCasing(ByVal Diameter As Integer, ByVal CasingType As String, ByVal DepthType As Integer, ByVal Driveunit As Driveunit, ByRef Height As Integer, ByRef Length As Integer, ByRef Depth As Integer)
        Dim intMargin As Integer
        Select Case GetCasingType(CasingType, Diameter)
            Case eCasingType.Standard
                intMargin = 100
            Case eCasingType.Compact
                intMargin = 50
        End Select
        Height = Diameter + intMargin
        Length = Height
        If Driveunit.Drivetype <> Driveunit.Drives.driveNone Then Length += 100
        Depth = DepthType + intMargin
    End Sub

    ''' <summary>
    ''' Weight in kg of 1.5 mm steel: front and back plates less the rotor opening, plus the side
    ''' panels when they are closed.
    ''' </summary>
    Public Function getWeight(Optional C As Casing = Nothing) As Double
        If C Is Nothing Then C = Me
        If GetCasingType(C.CasingType, C.Diameter) = eCasingType.NoCasing Then Return 0
        Dim dblArea As Double = 2 * (C.Height / 1000 * C.Length / 1000 - Math.PI / 4 * (C.Diameter / 1000) ^ 2)
        If C.ClosedSidePanels Then dblArea += 2 * (C.Height + C.Length) / 1000 * C.Depth / 1000
        Return 7850 * 0.0015 * dblArea
    End Function

    Public Function getPrice(ByVal FileName As String) As Double
        If GetCasingType(CasingType, Diameter) = eCasingType.NoCasing Then Return 0
        If pCurrentList.FileName <> FileName AndAlso Not pCurrentList.openFile(FileName, True) Then Return 999999
        Return pCurrentList.getPrice("CASING", CasingType, Height)
    End Function

    ''' <summary>
    ''' Returns a suffix for the given casing, or for this one when C is omitted, such as
    ''' " - CS1400x1300" (code, length, height); "" without a casing.
    ''' </summary>
    Public Function typeString(Optional C As Casing = Nothing) As String
        If C Is Nothing Then C = Me
        If GetCasingType(C.CasingType, C.Diameter) = eCasingType.NoCasing Then Return ""
        Return " - " & C.CasingType & C.Length & "x" & C.Height
    End Function

End Class
