''' <summary>
''' The accessories of a unit: the comma-separated codes that follow the type key's first line,
''' such as "CSP" for closed side panels.
''' </summary>
Public Class Accessory

    Private sCodes() As String = {}

    Public Property RotorDiameter As Integer
    Public Property CasingType As String = ""

    Public ReadOnly Property ClosedSidePanels As Boolean
        Get
            Return sCodes.Contains("CSP")
        End Get
    End Property

    Public Sub New()

    End Sub

    Public Sub New(ByVal Key As String)
        sCodes = Key.Split(","c, StringSplitOptions.RemoveEmptyEntries)
    End Sub

    ''' <summary>
    ''' Each code is priced by the rotor diameter; 999999 when any of them cannot be priced.
    ''' </summary>
    Public Function getPrice(ByVal FileName As String) As Double
        If sCodes.Length = 0 Then Return 0
        If pCurrentList.FileName <> FileName AndAlso Not pCurrentList.openFile(FileName, True) Then Return 999999
        Dim dblPrice As Double = 0
        For Each strCode As String In sCodes
            Dim dblCodePrice As Double = pCurrentList.getPrice("ACCESSORY", strCode, RotorDiameter)
            If dblCodePrice = 999999 Then Return 999999
            dblPrice += dblCodePrice
        Next
        Return dblPrice
    End Function

End Class
