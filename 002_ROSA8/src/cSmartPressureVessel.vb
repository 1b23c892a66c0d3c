Option Strict Off
Option Explicit On
''' <summary>
''' Drawing control of a pressure vessel, beside cSmartStage and the other drawing controls.
''' </summary>
Public Class cSmartPressureVessel
    Inherits Control
End Class
