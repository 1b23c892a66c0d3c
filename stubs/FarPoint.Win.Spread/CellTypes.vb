' Stand-in for the FarPoint Spread cell types (FarPoint.Win.Spread.CellType), written for this project.
' A cell type turns a cell's value into its display text and parses typed text back into a value.
' One instance is shared by many cells, so the settings are read at format/parse time.
Imports System.Globalization

Namespace CellType

    ''' <summary>Number cell: the value is a Double shown with DecimalPlaces decimals, no thousands separator.</summary>
    Public Class NumberCellType
        Public Property DecimalPlaces As Integer = 2

        ''' <summary>Display text of a numeric value.</summary>
        Friend Overridable Function Format(ByVal value As Double) As String
            Return value.ToString("F" & DecimalPlaces, CultureInfo.CurrentCulture)
        End Function

        ''' <summary>Parses typed text (current culture); Nothing when the text is no number.</summary>
        Friend Overridable Function Parse(ByVal text As String) As Object
            Return ParseNumber(text, "")
        End Function

        ''' <summary>The matching Excel number format (for SaveExcel).</summary>
        Friend Overridable Function ExcelFormat() As String
            Return "0" & Decimals()
        End Function

        Friend Function Decimals() As String
            Return If(DecimalPlaces > 0, "." & New String("0"c, DecimalPlaces), "")
        End Function

        ''' <summary>Reads a number after removing the given symbol, spaces and group separators.</summary>
        Friend Shared Function ParseNumber(ByVal text As String, ByVal symbol As String) As Object
            If text Is Nothing Then Return Nothing
            Dim s As String = text.Trim()
            If symbol <> "" Then s = s.Replace(symbol, "")
            Dim d As Double
            If s <> "" AndAlso Double.TryParse(s, NumberStyles.Float Or NumberStyles.AllowThousands Or NumberStyles.AllowParentheses,
                                               CultureInfo.CurrentCulture, d) Then Return d
            Return Nothing
        End Function
    End Class

    ''' <summary>Currency cell: "$1,234.56", negative "-$1,234.56"; typed text may carry the symbol and separators.</summary>
    Public Class CurrencyCellType
        Inherits NumberCellType
        Public Property CurrencySymbol As String = "$"

        Friend Overrides Function Format(ByVal value As Double) As String
            Dim s As String = CurrencySymbol & Math.Abs(value).ToString("N" & DecimalPlaces, CultureInfo.CurrentCulture)
            If value < 0 AndAlso Math.Round(value, DecimalPlaces) <> 0 Then s = "-" & s
            Return s
        End Function

        Friend Overrides Function Parse(ByVal text As String) As Object
            Return ParseNumber(text, CurrencySymbol)
        End Function

        Friend Overrides Function ExcelFormat() As String
            Return """" & CurrencySymbol & """#,##0" & Decimals()
        End Function
    End Class

    ''' <summary>Percent cell: the value is the fraction (0.85 shows "85%"); typing 85 or 85% stores 0.85.</summary>
    Public Class PercentCellType
        Inherits NumberCellType

        Public Sub New()
            DecimalPlaces = 0
        End Sub

        Friend Overrides Function Format(ByVal value As Double) As String
            Return (value * 100).ToString("F" & DecimalPlaces, CultureInfo.CurrentCulture) & "%"
        End Function

        Friend Overrides Function Parse(ByVal text As String) As Object
            Dim v As Object = ParseNumber(text, "%")
            If v Is Nothing Then Return Nothing
            Return CDbl(v) / 100
        End Function

        Friend Overrides Function ExcelFormat() As String
            Return "0" & Decimals() & "%"
        End Function
    End Class

End Namespace
