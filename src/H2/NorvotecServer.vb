''' <summary>
''' Stand-in for the Norvotec server connection that PlateHeatExchanger opens when it is created.
''' No server is reached here and nothing calls into it; it only lets the class be built.
''' </summary>
Public Class NorvotecServer

End Class
