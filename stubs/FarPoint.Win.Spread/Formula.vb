' Stand-in for the FarPoint Spread formula engine, written for this project.
' Evaluates A1 formulas without the leading "=": numbers, cell references (B20, B$18, $B$18),
' + - * /, brackets, unary minus/plus and PV(rate, nper, pmt).
' Errors come back as Excel-like strings (#DIV/0!, #VALUE!, #REF!, #NAME?).
Imports System.Globalization

''' <summary>A formula error carrying its Excel-like code.</summary>
Friend Class FormulaError
    Inherits Exception
    Public Sub New(ByVal code As String)
        MyBase.New(code)
    End Sub
End Class

''' <summary>Recursive-descent evaluator over one formula text; references are read from the sheet.</summary>
Friend Class FormulaEvaluator
    Private ReadOnly mSheet As SheetView
    Private ReadOnly mText As String
    Private mPos As Integer

    Private Sub New(ByVal sheet As SheetView, ByVal text As String)
        mSheet = sheet
        mText = text
    End Sub

    ''' <summary>Result of the formula: a Double, or an error string such as "#DIV/0!".</summary>
    Friend Shared Function Evaluate(ByVal sheet As SheetView, ByVal formula As String) As Object
        Try
            Dim ev As New FormulaEvaluator(sheet, formula.TrimStart("="c))
            Dim v As Double = ev.ParseExpression()
            ev.SkipSpaces()
            If ev.mPos < ev.mText.Length Then Throw New FormulaError("#NAME?")
            If Double.IsNaN(v) OrElse Double.IsInfinity(v) Then Return "#NUM!"
            Return v
        Catch ex As FormulaError
            Return ex.Message
        End Try
    End Function

    Private Sub SkipSpaces()
        While mPos < mText.Length AndAlso mText(mPos) = " "c
            mPos += 1
        End While
    End Sub

    Private Function Peek() As Char
        SkipSpaces()
        If mPos < mText.Length Then Return mText(mPos)
        Return ChrW(0)
    End Function

    Private Sub Expect(ByVal c As Char)
        If Peek() <> c Then Throw New FormulaError("#NAME?")
        mPos += 1
    End Sub

    ' expression := term (("+" | "-") term)*
    Private Function ParseExpression() As Double
        Dim v As Double = ParseTerm()
        Do
            Dim c As Char = Peek()
            If c = "+"c Then
                mPos += 1 : v += ParseTerm()
            ElseIf c = "-"c Then
                mPos += 1 : v -= ParseTerm()
            Else
                Return v
            End If
        Loop
    End Function

    ' term := unary (("*" | "/") unary)*
    Private Function ParseTerm() As Double
        Dim v As Double = ParseUnary()
        Do
            Dim c As Char = Peek()
            If c = "*"c Then
                mPos += 1 : v *= ParseUnary()
            ElseIf c = "/"c Then
                mPos += 1
                Dim d As Double = ParseUnary()
                If d = 0 Then Throw New FormulaError("#DIV/0!")
                v /= d
            Else
                Return v
            End If
        Loop
    End Function

    ' unary := ("-" | "+") unary | primary
    Private Function ParseUnary() As Double
        Dim c As Char = Peek()
        If c = "-"c Then mPos += 1 : Return -ParseUnary()
        If c = "+"c Then mPos += 1 : Return ParseUnary()
        Return ParsePrimary()
    End Function

    ' primary := number | "(" expression ")" | reference | name "(" arguments ")"
    Private Function ParsePrimary() As Double
        Dim c As Char = Peek()
        If c = "("c Then
            mPos += 1
            Dim v As Double = ParseExpression()
            Expect(")"c)
            Return v
        End If
        Dim start As Integer = mPos
        If Char.IsDigit(c) OrElse c = "."c Then
            While mPos < mText.Length AndAlso (Char.IsDigit(mText(mPos)) OrElse mText(mPos) = "."c)
                mPos += 1
            End While
            If mPos < mText.Length AndAlso (mText(mPos) = "E"c OrElse mText(mPos) = "e"c) Then
                mPos += 1
                If mPos < mText.Length AndAlso (mText(mPos) = "+"c OrElse mText(mPos) = "-"c) Then mPos += 1
                While mPos < mText.Length AndAlso Char.IsDigit(mText(mPos))
                    mPos += 1
                End While
            End If
            Dim d As Double
            If Not Double.TryParse(mText.Substring(start, mPos - start), NumberStyles.Float, CultureInfo.InvariantCulture, d) Then Throw New FormulaError("#NAME?")
            Return d
        End If
        ' A reference ($)letters($)digits or a function name letters "(".
        Dim word As New System.Text.StringBuilder
        While mPos < mText.Length AndAlso (Char.IsLetterOrDigit(mText(mPos)) OrElse mText(mPos) = "$"c)
            word.Append(mText(mPos))
            mPos += 1
        End While
        Dim name As String = word.ToString().ToUpperInvariant()
        If name = "" Then Throw New FormulaError("#NAME?")
        If Peek() = "("c Then
            mPos += 1
            Dim args As New List(Of Double)
            If Peek() <> ")"c Then
                args.Add(ParseExpression())
                While Peek() = ","c
                    mPos += 1
                    args.Add(ParseExpression())
                End While
            End If
            Expect(")"c)
            Return CallFunction(name, args)
        End If
        Return ReadReference(name)
    End Function

    ''' <summary>PV(rate, nper, pmt) as Excel defines it; other names give #NAME?.</summary>
    Private Shared Function CallFunction(ByVal name As String, ByVal a As List(Of Double)) As Double
        If name <> "PV" OrElse a.Count <> 3 Then Throw New FormulaError("#NAME?")
        Dim rate As Double = a(0), nper As Double = a(1), pmt As Double = a(2)
        If rate = 0 Then Return -pmt * nper
        Return -pmt * (1 - Math.Pow(1 + rate, -nper)) / rate
    End Function

    ''' <summary>Number held by the cell named in A1 style (B20, B$18, $B$18).</summary>
    Private Function ReadReference(ByVal name As String) As Double
        Dim m = System.Text.RegularExpressions.Regex.Match(name, "^\$?([A-Z]{1,3})\$?([0-9]+)$")
        If Not m.Success Then Throw New FormulaError("#NAME?")
        Dim col As Integer = 0
        For Each ch As Char In m.Groups(1).Value
            col = col * 26 + (AscW(ch) - AscW("A"c) + 1)
        Next
        Dim row As Integer = Integer.Parse(m.Groups(2).Value, CultureInfo.InvariantCulture)
        If row < 1 Then Throw New FormulaError("#REF!")
        Return mSheet.NumberAt(row - 1, col - 1)
    End Function
End Class
