' Renders a two-pass flow diagram into a reused 600 by 300 bitmap and saves it as a GIF. DrawP2
' copies its option flags into fields and then calls P2 first. P2 sets the box positions nXpos1,
' nYpos1, nXpos2 and nYpos2 that every Add method reads, and it draws the base feed, interstage,
' permeate and concentrate lines. Each optional stream is then layered on in a fixed order by an
' Add method. The flags, the scaling type, the dosing chemical text and cState.bPermeateSplit
' decide which Add methods run. All methods share the graphics object g, the scratch coordinates
' nX1 to nY2 and pen4, whose end cap some methods change.
Imports System.Drawing.Text
Imports System.Drawing
Imports System.Drawing.Drawing2D

Public Class c2PD

    ''' <summary>
    ''' pen3 outlines the pass boxes. pen4 draws flow lines with an arrow at the end point, and
    ''' AddSplitStream briefly switches it to a square cap and back.
    ''' </summary>
    Dim pen3, pen4 As New Pen(Color.Black, 3)
    Dim br As New SolidBrush(Color.Blue)
    Dim bbr As New SolidBrush(Color.Black)
    Dim bigF As New Font("Arial", 18)
    Dim stdF As New Font("Arial", 10)
    Const nFeedLen As Integer = 100
    Const nPermLen As Integer = 100
    Const nConcLen As Integer = 50
    Const nShadow As Integer = 3
    Const nWidth As Integer = 90
    Const nHeight As Integer = 50
    ''' <summary>
    ''' Top-left corners of the Pass 1 and Pass 2 boxes, set by P2. With the 600 by 300 bitmap they
    ''' come to (150, 125) and (360, 125).
    ''' </summary>
    Dim nXpos1, nYpos1, nXpos2, nYpos2 As Integer
    ''' <summary>
    ''' Scratch end points that each drawing step overwrites. Every method sets them before use, so
    ''' no method relies on values left by another.
    ''' </summary>
    Dim nX1, nY1, nX2, nY2 As Integer
    Dim g As Graphics
    Dim nXoffset As Integer = 10
    Dim bBlend As Boolean
    Dim bP1C_P1F, bP2C_P1F, bP2C_P2F As Boolean
    Dim bP1PhAdj As Boolean
    Dim bP2PhAdj As Boolean
    ''' <summary>
    ''' Kept for the life of the object. DrawP2 clears it to white on each call rather than
    ''' allocating a new one.
    ''' </summary>
    Dim bm As New Bitmap(600, 300)

    ''' <summary>
    ''' The flags are stored in fields before P2 runs because P2 reads bBlend and bP2C_P1F to choose
    ''' which markers to place on the feed and interstage lines.
    ''' </summary>
    Public Sub DrawP2(bB As Boolean, bP1CP1F As Boolean, _
                      bP2CP1F As Boolean, bP2CP2F As Boolean, _
                      nScalingType As Integer, sDosingChem As String, _
                      sP2DosingChem As String)
        ' Errors come back here from the Add methods that have no handler of their own, and from
        ' P2 before its handler is set. They show a dialog and skip the save.
        On Error GoTo L0
        g = Graphics.FromImage(bm)
        g.Clear(Color.White)
        bBlend = bB
        bP1C_P1F = bP1CP1F
        bP2C_P1F = bP2CP1F
        bP2C_P2F = bP2CP2F
        P2()
        If bBlend Then
            AddP2Blend()
        End If
        If bP1C_P1F Then
            AddP1C_P1F()
        End If
        ' Only scaling type 1 adds the first-pass dosing arrow, and an empty second-pass chemical
        ' name adds none.
        If nScalingType = 1 Then
            AddP1PH(sDosingChem)
            bP1PhAdj = True
        End If
        If bP2C_P1F Then
            AddP2C_P1F()
        End If
        If sP2DosingChem <> "" Then
            AddP2PH(sP2DosingChem)
            bP2PhAdj = True
        End If
        If bP2C_P2F Then
            AddP2C_P2F()
        End If
        If cState.bPermeateSplit Then
            AddSplitStream()
        End If
        ' Each call overwrites img.gif in the current output folder.
        ' Bitmap.Save writes outside the managed file layer: GetFullPath gives the system's separators.
        bm.Save(System.IO.Path.GetFullPath(System.IO.Path.Combine(cState.sCurrentTargetOutputFolder, "img.gif")), System.Drawing.Imaging.ImageFormat.Gif)
        ' The graphics object is released on both the success and error paths, but the bitmap
        ' stays alive for the next call.
        g.Dispose()
        Exit Sub
L0:
        MessageBox.Show(Err.Description, "DrawP2", _
                        MessageBoxButtons.OK, MessageBoxIcon.Error)
        If g IsNot Nothing Then g.Dispose()
    End Sub

    Private Sub P2()
        ' The width of "Pass 1" in the large font centres both box labels, whatever text the
        ' language choice yields.
        Dim s As SizeF = g.MeasureString("Pass 1", bigF)
        On Error GoTo L0
        nXpos1 = bm.Width / 4
        nYpos1 = bm.Height / 2 - 25
        nXpos2 = nXpos1 * 2.4
        nYpos2 = 125
        Dim lang As String
        lang = clsAppRegistry.GetReportLanguage
        Dim pass1 As String = ""
        Dim pass2 As String = ""

        ' Only en-US, zh-CN and es set the labels. Any other language leaves both empty, so the
        ' boxes are drawn unlabelled.
        If lang = "en-US" Then
            pass1 = "Pass 1"
            pass2 = "Pass 2"
        End If

        If lang = "zh-CN" Then
            Dim strCurrentCulture As String = System.Globalization.CultureInfo.CurrentUICulture.Name
            ' The UI culture is switched only for the two resource lookups, then restored to the
            ' culture saved just before.
            System.Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo(lang)
            pass1 = RosaMain.rm.GetString("Pass1")
            pass2 = RosaMain.rm.GetString("Pass2")
            System.Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo(strCurrentCulture)
        End If

        If lang = "es" Then
            pass1 = "Paso 1"
            pass2 = "Paso 2"
        End If

        ' Each box is filled, outlined and crossed by a diagonal from its top-left to its
        ' bottom-right corner.
        g.FillRectangle(br, nXpos1, nYpos1, nWidth, nHeight)
        g.DrawRectangle(pen3, nXpos1, nYpos1, nWidth, nHeight)
        g.DrawLine(pen3, nXpos1, nYpos1, nXpos1 + nWidth, nYpos1 + nHeight)
        ' The centre of a 90 by 50 box is 45 across and 25 down, so the label's top-left is that
        ' centre minus half the measured text size.
        nX1 = nXpos1 + 45 - s.Width / 2
        nY1 = nYpos1 + 25 - s.Height / 2
        g.DrawString(pass1, bigF, bbr, nX1, nY1)

        g.FillRectangle(br, nXpos2, nYpos2, nWidth, nHeight)
        g.DrawRectangle(pen3, nXpos2, nYpos2, nWidth, nHeight)
        g.DrawLine(pen3, nXpos2, nYpos2, nXpos2 + nWidth, nYpos2 + nHeight)
        nX1 = nXpos2 + 45 - s.Width / 2
        nY1 = nYpos2 + 25 - s.Height / 2
        g.DrawString(pass2, bigF, bbr, nX1, nY1)

        ' The feed arrow runs 100 pixels into the left side of Pass 1 at mid-height, from x 50 to
        ' 150 at y 150. Marker 2 appears at x 95, between markers 1 and 3, only when the
        ' second-pass concentrate returns to this feed.
        nX1 = nXpos1 - nFeedLen
        nX2 = nXpos1
        nY1 = nYpos1 + 25
        nY2 = nY1
        pen4.EndCap = LineCap.ArrowAnchor
        g.DrawLine(pen4, nX1, nY1, nX2, nY2)
        If bP2C_P1F Then
            Marker("1", nX1 + nXoffset, nYpos1, g)
            Marker("2", nX1 + nXoffset * 4.5, nYpos1, g)
            Marker("3", nX1 + nXoffset * 8, nYpos1, g)
        Else
            Marker("1", nX1 + nXoffset, nYpos1, g)
            Marker("3", nX1 + nXoffset * 8, nYpos1, g)
        End If

        ' The interstage arrow reuses y 150 from the feed line and spans x 240 to 360. Marker 2A
        ' appears only when the blend line is drawn.
        nX1 = nXpos1 + nWidth
        nX2 = nXpos2
        pen4.EndCap = LineCap.ArrowAnchor
        g.DrawLine(pen4, nX1, nY1, nX2, nY2)
        Marker("7 or 1A", nX1 + 7, nYpos1, g)
        If bBlend Then
            Marker("2A", nX1 + nXoffset * 6.8, nYpos1, g)
        End If

        Marker("3A", nX1 + nXoffset * 9.4, nYpos1, g)

        nX1 = nXpos2 + nWidth
        nX2 = nX1 + nPermLen
        pen4.EndCap = LineCap.ArrowAnchor
        g.DrawLine(pen4, nX1, nY1, nX2, nY2)
        Marker("7A", nX1 + nXoffset, nYpos1, g)

        ' Concentrate lines drop from each box's bottom centre: 50 pixels under Pass 1 (x 195, y
        ' 175 to 225) and 100 pixels under Pass 2 (x 405, y 175 to 275). They end where the
        ' recycle methods start.
        nX1 = nXpos1 + 45
        nX2 = nX1
        nY1 = nYpos1 + 50
        nY2 = nY1 + nConcLen
        g.DrawLine(pen4, nX1, nY1, nX2, nY2)
        Marker("5", nX1 + nXoffset, nY1 + 10, g)

        nX1 = nXpos2 + 45
        nX2 = nX1
        nY1 = nYpos1 + 50
        nY2 = nY1 + nPermLen
        g.DrawLine(pen4, nX1, nY1, nX2, nY2)
        Marker("5A", nX1 + nXoffset, nY1 + 10, g)

        Exit Sub
L0:
        MessageBox.Show(Err.Description, "P2", _
                        MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    ''' <summary>
    ''' Draws a label inside a one-pixel box sized to its measured text, truncated to whole pixels,
    ''' with both at the same top-left point. The pen and brush are local and disposed here, and
    ''' each caller passes the field g as the g parameter.
    ''' </summary>
    Private Sub Marker(s As String, x As Integer, y As Integer, g As Graphics)
        Dim p As New Pen(Color.Black, 1)
        Dim br As New SolidBrush(Color.Black)
        Dim si As SizeF = g.MeasureString(s, stdF)
        g.DrawRectangle(p, x, y, Int(si.Width), Int(si.Height))
        g.DrawString(s, stdF, br, x, y)
        p.Dispose()
        br.Dispose()
    End Sub

    Private Sub AddP2Blend()
        '1A blends with 2A
        'feed to P2 (1A) turns left at 8; 8 ~ N
        On Error GoTo L0
        ' Starts at the midpoint of the interstage gap, (240+360)/2 = 300, and climbs 50 pixels
        ' above Pass 2's mid-height to y 100. It then runs right to x 520 and drops back to y 150
        ' on the permeate line, next to marker 8 at x 550.
        nX1 = nXpos1 + nWidth + (nXpos2 - (nXpos1 + nWidth)) / 2
        nX2 = nX1
        nY1 = nYpos2 + 25
        nY2 = nY1 - 50
        g.DrawLine(pen4, nX1, nY1, nX2, nY2)
        nY1 = nY2
        nX2 = nX1 + 220
        g.DrawLine(pen4, nX1, nY1, nX2, nY2)
        nX1 = nX2
        nY2 = nY1 + 50
        g.DrawLine(pen4, nX1, nY1, nX2, nY2)
        Marker("B", nXpos2 + 45, nYpos2 - 50, g)
        Dim s As SizeF = g.MeasureString("8", stdF)
        Marker("8", nXpos2 + nWidth + 100, nYpos2 + 25 - s.Height / 2, g)
        Exit Sub
L0:
        MessageBox.Show(Err.Description, "AddP2Blend", _
                        MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    Private Sub AddP1C_P1F()

        ' Pass 1 concentrate recycle: a stub to marker 6 at x 225, then a line at y 225 from x 195
        ' left to x 117, then an arrow up into the feed line at y 150.
        nX1 = nXpos1 + 45
        nX2 = nX1 + 30
        nY1 = nYpos1 + 50 + nConcLen
        nY2 = nY1
        g.DrawLine(pen4, nX1, nY1, nX2, nY2)
        Dim si As SizeF = g.MeasureString("6", stdF)
        Marker("6", nX2, nY1 - si.Height / 2, g)

        nX2 = nXpos1 - 33
        g.DrawLine(pen4, nX1, nY1, nX2, nY2)
        nX1 = nX2
        nX2 = nX1
        nY2 = nYpos1 + 25
        g.DrawLine(pen4, nX1, nY1, nX2, nY2)

        nY1 = nYpos1 + 50 + 10
        Marker("4", nX2 + nXoffset, nY1, g)

    End Sub
    Private Sub AddP1PH(s As String)
        ' The first-pass dosing arrow drops at x 80 from y 75 to y 150, meeting the feed line. The
        ' chemical name is centred above its start.
        nX1 = nXpos1 - 70
        nY1 = nYpos1 - 50
        nX2 = nX1
        nY2 = nY1 + 75
        g.DrawLine(pen4, nX1, nY1, nX2, nY2)
        Dim si As SizeF = g.MeasureString(s, stdF)
        Marker(s, nX1 - si.Width / 2, nY1 - si.Height, g)
    End Sub
    
    Private Sub AddP2PH(s As String)
        ' The second-pass dosing arrow rises at x 267 from y 195 to the interstage line at y 150.
        ' The name is centred just below its start.
        nX1 = nXpos1 + 117
        nY1 = nYpos1 + 70
        nX2 = nX1
        nY2 = nYpos1 + 25
        g.DrawLine(pen4, nX1, nY1, nX2, nY2)
        Dim si As SizeF = g.MeasureString(s, stdF)
        Marker(s, nX1 - si.Width / 2, nY1, g)
    End Sub

    Private Sub AddP2C_P1F()

        ' Pass 2 concentrate returns to the Pass 1 feed: from x 405 at y 275 left to x 84, then up
        ' to y 150. This keeps it apart from the Pass 1 recycle path at x 117 and y 225.
        nX1 = nXpos2 + 45
        nX2 = nX1 + 30
        nY1 = nYpos1 + 50 + nPermLen
        nY2 = nY1
        g.DrawLine(pen4, nX1, nY1, nX2, nY2)
        Dim si As SizeF = g.MeasureString("6A", stdF)
        Marker("6A", nX2, nY1 - si.Height / 2, g)

        nX2 = nXpos1 - 66
        g.DrawLine(pen4, nX1, nY1, nX2, nY2)
        nX1 = nX2
        nX2 = nX1
        nY2 = nYpos1 + 25
        g.DrawLine(pen4, nX1, nY1, nX2, nY2)

        nX1 = nXpos1 - nFeedLen + nXoffset
        nY1 = nYpos1 + 50 + 10
        Marker("R", nX1, nY1, g)
    End Sub
    Private Sub AddP2C_P2F()

        ' Pass 2 concentrate recycle to its own feed: left from x 405 at y 225 to x 333, then up
        ' into the interstage line at y 150. The 6A stub below repeats the one AddP2C_P1F draws.
        nX1 = nXpos2 + 45
        nY1 = nYpos2 + 50 + 50
        nX2 = nX1 - 72
        nY2 = nY1
        g.DrawLine(pen4, nX1, nY1, nX2, nY2)
        nX1 = nX2
        nX2 = nX1
        nY2 = nYpos2 + 25
        g.DrawLine(pen4, nX1, nY1, nX2, nY2)
        nY1 = nYpos2 + 50 + 10
        Marker("4A", nX1 + nXoffset, nY1, g)


        'blend Permeate with second stage concentrate
        nX1 = nXpos2 + 45
        nX2 = nX1 + 30
        nY1 = nYpos1 + 50 + nPermLen
        nY2 = nY1
        g.DrawLine(pen4, nX1, nY1, nX2, nY2)
        Dim si As SizeF = g.MeasureString("6A", stdF)
        Marker("6A", nX2, nY1 - si.Height / 2, g)


    End Sub
    Private Sub AddSplitStream()

        'S to S2 labels S
        On Error GoTo L0
        ' Split permeate: a square-capped rise from the top of Pass 1 at x 210 to y 100, then
        ' across to x 525. With the arrow cap restored, a final line drops to the permeate line at
        ' y 150, and S2 labels that drop.
        nX1 = nXpos1 + 60
        nX2 = nX1
        nY1 = nYpos1
        nY2 = nY1 - 25
        pen4.EndCap = LineCap.Square
        g.DrawLine(pen4, nX1, nY1, nX2, nY2)
        nY1 = nY2
        nX2 = nX1 + 315
        g.DrawLine(pen4, nX1, nY1, nX2, nY2)
        Marker("S", nX1 + 4, nY1 + 4, g)
        pen4.EndCap = LineCap.ArrowAnchor
        nX1 = nX2
        nY1 = nY2
        nY2 = nY2 + 50
        g.DrawLine(pen4, nX1, nY1, nX2, nY2)

        Dim si As SizeF = g.MeasureString("S2", stdF)
        Marker("S2", nX2 + 5, nYpos1, g)
        Exit Sub
L0:
        MessageBox.Show(Err.Description, "AddSplitStream", _
                        MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub
End Class
