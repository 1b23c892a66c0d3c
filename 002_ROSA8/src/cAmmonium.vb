''' <summary>
''' Splits total ammonium by pH and temperature: pKaN is a quadratic fit in temperature, and NH4Ion
''' returns the ionized part and leaves the remainder in shared FreeNH3, so read FreeNH3 right after
''' NH4Ion.
''' </summary>
Public Class cAmmonium
    '***********************************************************************
    '* Module: cAmmonium.cls
    '* Comments: Ammonium species in water
    '***********************************************************************

    ' PUBLIC VARIABLES

    Public Shared FreeNH3 As Double

    ' PUBLIC FUNCTIONS
 
    Public Shared Function pKaN(ByVal dTemp As Double)

        pKaN = 0.00010473 * dTemp ^ 2 - 0.036192 * dTemp + 10.086

    End Function

    Public Shared Function NH4Ion(ByVal dpH As Double, ByVal dNH4 As Double, ByVal dTemp As Double)

        NH4Ion = (dNH4) / (1 + 10 ^ (dpH - pKaN(dTemp)))
        FreeNH3 = NH4Ion * (10 ^ (dpH - pKaN(dTemp)))

    End Function

End Class
