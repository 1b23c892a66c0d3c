Imports System.Drawing.Drawing2D
Imports System.IO

Public Class c1PD

    ''' <summary>
    ''' P1 gives pen4 an arrowhead end cap, and the pen keeps it for later draws, so every line
    ''' drawn with it points from its first point to its second.
    ''' </summary>
    Dim pen3 As New System.Drawing.Pen(System.Drawing.Color.Black, 3)
    Dim pen4 As New System.Drawing.Pen(System.Drawing.Color.Black, 3)

    Dim br As New System.Drawing.SolidBrush(System.Drawing.Color.Blue)
    Dim bbr As New System.Drawing.SolidBrush(System.Drawing.Color.Black)

    Dim bigF As New System.Drawing.Font("Arial", 18)
    Dim stdF As New System.Drawing.Font("Arial", 10)

    Const nFeed1Len As Integer = 50
    Const nFeed2Len As Integer = 100
    Const nPermLen As Integer = 100
    Const nConcLen As Integer = 50

    Const nWidth As Integer = 90
    Const nHeight As Integer = 50

    Dim nXpos As Integer
    Dim nYpos As Integer
    Dim nX1 As Integer
    Dim nY1 As Integer
    Dim nX2 As Integer
    Dim nY2 As Integer
    Dim g As Graphics
    Dim nXoffset As Integer = 10

    Dim bBlend As Boolean
    Dim bRecirc As Boolean
    Dim bPhAdj As Boolean

    Dim bm As New Bitmap(600, 300)

    Public Sub DrawP1(ByVal bB As Boolean, ByVal bR As Boolean, ByVal nScalingType As Integer, ByVal sDosingChem As String)

        On Error GoTo L0
        g = Graphics.FromImage(bm)
        g.Clear(Color.White)
        bBlend = bB
        bRecirc = bR

        ' bPhAdj is set here from the scaling type on every call.
        bPhAdj = (nScalingType = 1)

        P1()

        ' AddP1Recirc and AddP1PH have no handler of their own, so their errors land in L0 here
        ' and the image is not saved.
        If bBlend Then AddP1Blend()
        If bRecirc Then AddP1Recirc()
        If bPhAdj Then AddP1PH(sDosingChem)

        ' The bitmap is reused and cleared on each call, and the file name is fixed, so each draw
        ' replaces the previous img.gif.
        ' Bitmap.Save writes outside the managed file layer: GetFullPath gives the system's separators.
        bm.Save(Path.GetFullPath(Path.Combine(cState.sCurrentTargetOutputFolder, "img.gif")), System.Drawing.Imaging.ImageFormat.Gif)
        g.Dispose()

        Exit Sub
L0:
        RosaMain.EH.LogError(Err, "c1PD.DrawP1")
        If g IsNot Nothing Then g.Dispose()

    End Sub
    Private Sub P1()

        Dim b1 As String
        Dim sSize As SizeF


        ' This runs before P1's handler is set, so a failure here goes to DrawP1's handler
        ' instead.
        sSize = g.MeasureString("Pass 1", bigF)

        On Error GoTo L0
        ' On the 600x300 bitmap the box sits at (255,125), which centres it at (300,150); 45 and
        ' 25 are half of nWidth and nHeight.
        nXpos = CInt(bm.Width / 2 - 45)
        nYpos = CInt(bm.Height / 2 - 25)

        g.FillRectangle(br, nXpos, nYpos, nWidth, nHeight)
        g.DrawRectangle(pen3, nXpos, nYpos, nWidth, nHeight)
        g.DrawLine(pen3, nXpos, nYpos, nXpos + nWidth, nYpos + nHeight)
        'Arrow feed 1
        nX1 = CInt(nXpos + 45 - sSize.Width / 2)
        nY1 = CInt(nYpos + 25 - sSize.Height / 2)

        Dim p1label As String = ""

        ' Only en-US, zh-CN and es set a label; any other language draws an empty string.
        b1 = clsAppRegistry.GetReportLanguage()
        If b1 = "en-US" Then
            p1label = "Pass 1"
        End If
        If b1 = "zh-CN" Then
            ' The UI culture is switched to zh-CN only for the resource lookup and then restored.
            Dim sName As String = System.Threading.Thread.CurrentThread.CurrentUICulture.Name
            System.Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo(b1)
            p1label = RosaMain.rm.GetString("Pass1")

            System.Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo(sName)
        End If
        If b1 = "es" Then
            p1label = "Paso 1"
        End If
    

        g.DrawString(p1label, bigF, bbr, CSng(nX1), CSng(nY1))

        pen4.EndCap = LineCap.ArrowAnchor
        nX1 = nXpos + nWidth
        nY1 = CInt(nYpos + nHeight / 2)
        nX2 = nX1 + nFeed2Len
        g.DrawLine(pen4, nX1, nY1, nX2, nY1)
        Marker("7", nX1 + nXoffset, nYpos, g)


        'Arrow feed 2
        nX1 = CInt(nXpos + 0.5 * nWidth)
        nY1 = nYpos + nHeight
        nX2 = nX1
        nY2 = nY1 + nFeed2Len \ 2
        g.DrawLine(pen4, nX1, nY1, nX2, nY2)
        Marker("5", nX1 + nXoffset, nY1 + 10, g)


        'Arrow for recirculate
        nX1 = nXpos - nPermLen
        nY1 = CInt(nYpos + nHeight / 2)
        nX2 = nXpos
        nY2 = nY1

        g.DrawLine(pen4, nX1, nY1, nX2, nY2)

        ' With blend, markers 2 and 3 sit 20 and 80 px along this segment; recirculation alone
        ' keeps 3 at 80 px, clear of the recirculation inlet at x 209; otherwise 3 sits at 10 px.
        If bBlend Then
            Marker("2", nX1 + nXoffset * 2, nYpos, g)
            Marker("3", nX1 + nXoffset * 8, nYpos, g)
        ElseIf bRecirc And Not bBlend Then
            Marker("3", nX1 + nXoffset * 8, nYpos, g)
        ElseIf bRecirc And bBlend Then
            Marker("2", nX1 + nXoffset * 2, nYpos, g)
            Marker("3", nX1 + nXoffset * 8, nYpos, g)
        Else
            Marker("3", nX1 + nXoffset, nYpos, g)
        End If

        'Arrow for Feed
        nX2 = nX1
        nX1 = nX1 - nFeed1Len
        g.DrawLine(pen4, nX1, nY1, nX2, nY2)
        Marker("1", nX1 + nXoffset, nYpos, g)

        Exit Sub
L0:
        RosaMain.EH.LogError(Err, "c1PD.P1")
    End Sub
    ''' <summary>
    ''' Draws a 1px box sized to the measured text, with the size truncated, then draws the text at
    ''' its top-left corner.
    ''' </summary>
    Private Sub Marker(ByVal s As String, ByVal x As Integer, ByVal y As Integer, ByVal g As Graphics)

        Dim pen As New System.Drawing.Pen(System.Drawing.Color.Black, 1)
        Dim br As New System.Drawing.SolidBrush(System.Drawing.Color.Black)
        Dim sSize As SizeF

        sSize = g.MeasureString(s, stdF)
        g.DrawRectangle(pen, x, y, Int(sSize.Width), Int(sSize.Height))
        g.DrawString(s, stdF, br, x, y)
        pen.Dispose()
        br.Dispose()
    End Sub

    Private Sub AddP1Blend()

        'Adjust settings for blend stream.

        On Error GoTo L0

        ' The blend path rises from (155,150) to (155,100), runs across to (415,100), then drops
        ' onto the concentrate arrow at (415,150).
        nX1 = nXpos - 100
        nX2 = nX1
        nY1 = CInt(nYpos + 25)
        nY2 = nY1 - 50
        g.DrawLine(pen4, nX1, nY1, nX2, nY2)

        nY1 = nY2
        nX2 = nX1 + 260
        g.DrawLine(pen4, nX1, nY1, nX2, nY2)

        nX1 = nX2
        nY2 = nY1 + 50
        g.DrawLine(pen4, nX1, nY1, nX2, nY2)

        Marker("B", CInt(nXpos + 45), nYpos - 50, g)

        Dim t As SizeF
        t = g.MeasureString("8", stdF)
        ' Marker 8 sits at x 445, the tip of the concentrate arrow, centred vertically on y 150.
        Marker("8", nXpos + nWidth + 100, CInt(nYpos + 25 - t.Height / 2), g)

        Exit Sub
L0:
        RosaMain.EH.LogError(Err, "c1PD.AddP1Blend")

    End Sub
    Private Sub AddP1Recirc()


        ' Recirculation rises from (209,225) to the inlet line at (209,150).
        nX1 = CInt(nXpos - 50 + 4)
        nX2 = nX1
        nY1 = nYpos + 50 + 50
        nY2 = CInt(nY1 - 50 - 25)
        g.DrawLine(pen4, nX1, nY1, nX2, nY2)

        Dim t As SizeF
        t = g.MeasureString("8", stdF)

        nY1 = nYpos + 25
        ' The horizontal line runs at y 225 from x 209 to 329 and passes the tip of the lower
        ' arrow at x 300.
        nY2 = CInt(nY1 + 25 + nPermLen / 2)
        Marker("4", nX1 + nXoffset, CInt(nY2 - t.Height * 1.5), g)

        nX2 = nX1 + 120
        nY1 = nY2
        g.DrawLine(pen4, nX1, nY1, nX2, nY2)
        Marker("6", nX2, CInt(nY2 - t.Height / 2), g)

    End Sub
    Private Sub AddP1PH(ByVal s As String)

        Dim t As SizeF
        ' The dosing line drops from (135,75) onto the feed segment at (135,150), and the chemical
        ' name is centred above its top.
        nX1 = CInt(nXpos - 50 - nPermLen + 30)
        nY1 = nYpos - 50
        nX2 = nX1
        nY2 = CInt(nY1 + 75)
        g.DrawLine(pen4, nX1, nY1, nX2, nY2)

        t = g.MeasureString(s, stdF)
        Marker(s, CInt(nX1 - t.Width / 2), CInt(nY1 - t.Height), g)

    End Sub

End Class
