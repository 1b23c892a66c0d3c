' Holds a salt's name, three KSP coefficients and a safety factor.
Option Strict On
Option Explicit On 
Public Class cSpareSalt
    Public SaltName As String
    Public A_KSP As Double
    Public B_KSP As Double
    Public C_KSP As Double
    Public SafetyFactor As Double
End Class
