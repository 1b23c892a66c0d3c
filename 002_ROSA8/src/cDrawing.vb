Option Strict Off
Option Explicit On

''' <summary>
''' Each routine adds plain controls to the panel and leaves layout values in members for the
''' routines after it, so the call order in DrawSystem matters.
''' </summary>
Public Class cDrawing
    Private m_nStages(2) As Short
    Private nTop As Short
    Private nLeft As Short
    Private nStageWidth As Short
    Private nStageHeight As Short
    Private sCurrentStageID As String
    ''' <summary>
    ''' Top of each pass's permeate line, set by AddFinalPermeateStream or AddTwoPassPermeateStream
    ''' and read by the later drops, the blend loop and the split stream.
    ''' </summary>
    Private sngTopOfP1Permeate As Single
    Private sngTopOfP2Permeate As Single
    Private sngLeftOfP2Permeate As Single
    Private Const MaxStages As Integer = 10
    Private Const StreamWidth As Integer = 4
    Private nTop1 As Short
    Private nLeft1 As Short

    Private nWidth1 As Short
    Private nHeight1 As Short
    '****** declare this as a member so easily access it when adding conc streams
    Private oFeedStream As cSmartStream
    Private sngPassOffset As Single
    ''' <summary>
    ''' Stage size as a fraction of the panel, indexed by stage count minus one, so more stages give
    ''' smaller boxes. Only 1 to MaxStages stages fit; a count of 0 or above 10 indexes outside the
    ''' array and drawing stops in the error handler. With 3 stages on an 800-pixel-wide panel each
    ''' stage is 800 * 0.12 = 96 pixels wide.
    ''' </summary>
    Private Dimensions() As Single = New Single(MaxStages - 1) {0.16, 0.14, 0.12, 0.1, 0.08, 0.07, 0.06, 0.05, 0.04, 0.03}
    Private FeedLabel As System.Windows.Forms.Label
    ''' <summary>
    ''' Top of the last drawn final-concentrate riser; after a two-pass drawing it holds pass 2's.
    ''' </summary>
    Private pFinalConcStream As System.Drawing.Point
    Private pP2BlendOrigin As System.Drawing.Point
    Private pP2ChemPos As System.Drawing.Point
    Private sngP2ChemLine As Single
    Private sngP2FeedX As Single
    Private bBlending As Boolean
    Private dtStartTime As Date
    Private tsElapsedTime As TimeSpan
    Private sngSideStream As Single

    Public Sub DrawSystem(ByVal P As System.Windows.Forms.Panel, ByVal oProject As cROSAProjItem)
        'This pieces the whole system together...
        'DEPENDS ON all other procedures...not much else here
        'MAKE LESS DEPENDENT
        ' - each procedure should have all required variables passed as parms (ByVal)
        '   -this will mean some variables declared within DrawSystem() will be passed
        '   to more than one procedure
        ' - each procedure should be able to run independently of others

        On Error GoTo ErrHandler

        ' The pass and stage collections are indexed from 1.
        m_nStages(0) = oProject.RO_System.Passes.Item(1).Stages.Count

        ' m_nStages(1) is updated only for two passes; otherwise it keeps its value from an
        ' earlier call.
        If cState.nPasses > 1 Then
            m_nStages(1) = oProject.RO_System.Passes.Item(2).Stages.Count
        End If

        Dim nTotalStages As Short
        Dim nStage As Short                     'loop index

        'Don't start drawing until everything is initialized
        nTotalStages = m_nStages(0)
        P.Controls.Clear()

        'UPGRADE_WARNING: Couldn't resolve default property of object oProject.RO_System.BlendPermeateFlow.Value. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        'UPGRADE_WARNING: Couldn't resolve default property of object oProject.bBlendPermeate. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        If oProject.RO_System.BlendPermeateFlow.Value > 0 And oProject.RO_System.bBlendPermeate Then
            bBlending = True
        Else
            bBlending = False
        End If

        'UPGRADE_WARNING: Couldn't resolve default property of object oProject.RO_System.Passes().SideStream. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        If CDbl(oProject.RO_System.Passes.Item(1).SideStream) > 0 Then
            sngSideStream = oProject.RO_System.Passes.Item(1).SideStream
        Else
            sngSideStream = 0
        End If

        'UPGRADE_WARNING: Couldn't resolve default property of object cState.nPasses. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        If cState.nPasses = 2 Then
            ' Two passes share the panel height, so stage height and top margin are scaled by 0.7,
            ' or by 0.6 when the blend loop also needs room.
            sngPassOffset = 0.7
            'UPGRADE_WARNING: Couldn't resolve default property of object bBlending. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            If bBlending Then
                sngPassOffset = 0.6
            End If
        Else
            sngPassOffset = 1
        End If

        'UPGRADE_WARNING: Couldn't resolve default property of object Dimensions(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        nStageWidth = (P.Width * Dimensions(nTotalStages - 1))
        ' Example: an 800 x 600 panel with 2 pass-1 stages and two passes without blending gives a
        ' width of 800 * 0.14 = 112 and a height of 600 * 0.14 * 0.7 = 58.8, stored as 59.
        nStageHeight = (P.Height * Dimensions(nTotalStages - 1) * sngPassOffset)
        ' Continuing the example: (300 - 29.5) * 0.7 = 189.35, stored as 189.
        nTop = ((P.Height / 2) - (nStageHeight / 2)) * sngPassOffset
        ' Continuing the example: 800 / 2.5 - (112 / 4) * 2 = 320 - 56 = 264.
        nLeft = (P.Width / 2.5) - ((nStageWidth / 4) * nTotalStages)

        ' Top grows downward in panel coordinates, so this adds 3 pixels per stage to the top
        ' offset; 2 stages add 6, giving 195 in the example.
        nTop = nTop + (nTotalStages * 3)    'move = 3 pixels up for each stage

        'Draw the first pass
        Dim oP1Stage As cSmartStage
        ' The feed stream below is placed from the P1S1 box recorded by this call, so the stages
        ' must be drawn first.
        oP1Stage = DrawStages(P, nTop, nLeft, nStageWidth, nStageHeight, 1, nTotalStages, oProject.RO_System.Passes.Item(1))
        'DrawStages will set nTop1, nHeight1, nWidth1, and nLeft1 to the appropriate values

        Dim Top, Left As Single
        Dim Width, Height As Single

        'Draw the feed stream
        Left = 0
        ' The feed line ends 8 pixels before the first stage.
        Width = nLeft1 - (8)
        ' Centres the 4-pixel feed line on P1S1. In the example 195 + 29.5 - 2 = 222.5, drawn at
        ' 222.
        Top = nTop1 + (nHeight1 / 2) - 2
        Height = Top + 4
        ' This call creates oFeedStream and FeedLabel, which AddP1Chem, AddFinalConcentrateStream
        ' and DrawBlending position against, so it must stay ahead of them.
        DrawFeedStream(P, Left, Top, Width, Height, oProject.RO_System.feed_stream.Flow.Value, oProject.RO_System.feed_stream.Flow.Unit, oProject.RO_System.feed_stream.pH)

        'Draw the final concentrate stream
        AddFinalConcentrateStream(oP1Stage, P, oProject.RO_System.Passes.Item(1))

        'UPGRADE_WARNING: Couldn't resolve default property of object cState.nPasses. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        If cState.nPasses = 2 Then
            ' Pass 1's final concentrate must already be drawn. This call draws pass 2's final
            ' concentrate, which overwrites pFinalConcStream, so DrawP2C2P2F below starts from the
            ' pass-2 riser. It also sets pP2BlendOrigin and sngTopOfP2Permeate, which DrawBlending
            ' reads.
            AddTwoPassPermeateStream(oP1Stage, P, oProject)
        End If

        'UPGRADE_WARNING: Couldn't resolve default property of object bBlending. Click for more: 'ms-help://MS.VSCC.v90/dv_behavior_10/vbup1037.htm'
        If bBlending Then
            'UPGRADE_WARNING: Couldn't resolve default property of object oProject.RO_System.BlendPermeateFlow.Value. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            'UPGRADE_WARNING: Couldn't resolve default property of object oProject.RO_System.feed_stream.Flow.Unit. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            DrawBlending(P, oProject.RO_System.BlendPermeateFlow.Value, oProject.RO_System.feed_stream.Flow.Unit)
        End If

        'Part III: if 2 passes, draw the pass 2 recirculation
        'UPGRADE_WARNING: Couldn't resolve default property of object cState.nPasses. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        If cState.nPasses > 1 Then
            'UPGRADE_WARNING: Couldn't resolve default property of object cState.bP2C_P2F. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            If cState.bP2C_P2F Then
                DrawP2C2P2F(P, oProject.RO_System.Passes.Item(2).Stages.Item(1).RecircleStream.Flow.Value, oProject.RO_System.Passes.Item(2).Stages.Item(1).RecircleStream.Flow.Unit)
            End If
        End If

        'draw the chemical and placeholder at the beginning of pass 1
        If oProject.ScalingType = 1 Then
            'UPGRADE_WARNING: Couldn't resolve default property of object oProject.Fed_Adjusted.pH. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            AddP1Chem(P, oProject.Dosing_Chem.RName, oProject.Fed_Adjusted.pH)
        End If

        'draw the permeate split stream
        'UPGRADE_WARNING: Couldn't resolve default property of object cState.bPermeateSplit. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        If cState.bPermeateSplit Then
            Top = nTop1 + nHeight1
            ' Runs last because it reads sngTopOfP2Permeate and sngLeftOfP2Permeate, which exist
            ' only after pass 2 is drawn. nLeft is the left edge of P1S1 and Top is that stage's
            ' bottom.
            AddPermeateSplitStream(CInt(nLeft), CInt(Top), P, oProject.RO_System.Passes.Item(1))
        End If

        Exit Sub
' On any error the routine is logged and drawing stops; controls already added stay on the panel.
ErrHandler:
        EH.LogError(Err(), "cDrawing:DrawSystem")
    End Sub

    ''' <summary>
    ''' Chemical label two label heights above the feed label, with a 1-pixel connector down to the
    ''' feed line; it needs FeedLabel and oFeedStream.
    ''' </summary>
    Private Sub AddP1Chem(ByVal P As System.Windows.Forms.Panel, ByVal sChem As String, ByVal sngPh As Single)
        On Error GoTo ErrHandler
        Dim oLabel As cSmartLabel
        Dim oStream As cSmartStream

        Dim Left, Width, Top, Height As Single

        'Draw the chemical label
        Left = FeedLabel.Width * 0.5
        Top = FeedLabel.Top - (FeedLabel.Height * 2)
        oLabel = New cSmartLabel(sChem, Left, Top, "Adjusts to pH " & sngPh)
        'UPGRADE_WARNING: Couldn't resolve default property of object cState.nColorScheme. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        If cState.nColorScheme = 0 Then oLabel.ForeColor = System.Drawing.Color.Black
        P.Controls.Add(oLabel)

        'Draw the connecting stream
        Left = oLabel.Left + (oLabel.Width / 2)
        Top = oLabel.Top + oLabel.Height
        Width = 1
        Height = oFeedStream.Top - Top
        oStream = New cSmartStream("", Left, Top, Width, Height, False)
        oStream.BackColor = System.Drawing.Color.Black
        P.Controls.Add(oStream)
        Exit Sub
ErrHandler:
        EH.LogError(Err(), "cDrawing:AddP1Chem")
    End Sub
    ''' <summary>
    ''' Returns the label width so a degassifier can be placed after it, or 0 when an error is
    ''' logged.
    ''' </summary>
    Private Function AddP2Chem(ByVal P As System.Windows.Forms.Panel, ByVal sChem As String, ByVal dPh As Double) As Integer
        On Error GoTo ErrHandler
        Dim oLabel As cSmartLabel
        Dim oStream As cSmartStream

        Dim Left, Width, Top, Height As Single

        'Draw the chemical label
        Left = pP2ChemPos.X
        Top = pP2ChemPos.Y
        oLabel = New cSmartLabel(sChem, CShort(Left), CShort(Top), "Adjusts to pH " & CStr(dPh))
        'UPGRADE_WARNING: Couldn't resolve default property of object cState.nColorScheme. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        If cState.nColorScheme = 0 Then oLabel.ForeColor = System.Drawing.Color.Black
        P.Controls.Add(oLabel)

        'Draw the connecting stream
        Left = oLabel.Left + (oLabel.Width / 2)
        Top = oLabel.Top + oLabel.Height
        Width = 1
        ' Label top plus label height plus this height equals label top plus one pass-1 stage
        ' height, which is the pass-2 feed line.
        Height = sngP2ChemLine - oLabel.Height
        oStream = New cSmartStream("", CShort(Left), CShort(Top), CShort(Width), CShort(Height), False)
        oStream.BackColor = System.Drawing.Color.Black
        P.Controls.Add(oStream)

        AddP2Chem = oLabel.Width
        Exit Function
ErrHandler:
        EH.LogError(Err(), "cDrawing:AddP2Chem")
        AddP2Chem = Nothing
    End Function

    ''' <summary>
    ''' Pass-2 concentrate back to the pass-2 feed: a left-pointing line at the top of the pass-2
    ''' concentrate riser, starting 10 pixels right of the pass-2 feed drop. It needs
    ''' pFinalConcStream and sngP2FeedX from the pass-2 drawing.
    ''' </summary>
    Private Sub DrawP2C2P2F(ByVal P As System.Windows.Forms.Panel, ByVal sngFlow As Single, ByVal sUnit As String)
        On Error GoTo ErrHandler
        Dim oStream As cSmartStream
        Dim sStreamLabel As String
        Dim arw As cArrowhead

        Dim Left, Width, Top, Height As Single

        'UPGRADE_WARNING: Couldn't resolve default property of object sUnit. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        sStreamLabel = "Recirculation flow=" & sngFlow & " " & sUnit

        'Draw horizontal stream
        Left = sngP2FeedX + 10
        Top = pFinalConcStream.Y
        Width = pFinalConcStream.X - Left
        Height = StreamWidth
        oStream = New cSmartStream(sStreamLabel, CShort(Left), CShort(Top), CShort(Width), CShort(Height), False)
        'UPGRADE_WARNING: Couldn't resolve default property of object oStream.BackColor. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        'UPGRADE_WARNING: Couldn't resolve default property of object cState.rgbConcStreamColor. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        oStream.BackColor = cState.rgbConcStreamColor
        P.Controls.Add(oStream)

        'Draw arrows
        arw = New cArrowhead(oStream, "L")
        arw.AddArrowhead()
        P.Controls.Add(arw)

        Exit Sub
ErrHandler:
        EH.LogError(Err(), "cDrawing:DrawP2C2P2F")
    End Sub
    ''' <summary>
    ''' x2 is used as the width and y2 is not read; the height is always StreamWidth.
    ''' </summary>
    Private Sub DrawFeedStream(ByVal P As System.Windows.Forms.Panel, ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single, ByVal sngFlow As Single, ByVal sUnit As String, ByVal sngPh As Single)
        On Error GoTo ErrHandler
        Dim sLabel, sTemp As String
        Dim arw As cArrowhead
        Dim tmpLabel As System.Windows.Forms.Label


        ' Flows under 10 show two decimals and others one, so 7.5 reads "7.50" and 12.34 reads
        ' "12.3". Formatting follows the current culture. The other flow labels use the same rule.
        If sngFlow < 10 Then

            sTemp = "Flow=" & sngFlow.ToString("0.00") & " " & sUnit

        Else

            sTemp = "Flow=" & sngFlow.ToString("0.0") & " " & sUnit

        End If

        sTemp = sTemp & vbNewLine

        sTemp = sTemp & "pH=" & sngPh

        'Draw horizontal stream
        oFeedStream = New cSmartStream(sTemp, CShort(x1), CShort(y1), CShort(x2), StreamWidth, False)
        'UPGRADE_WARNING: Couldn't resolve default property of object oFeedStream.BackColor. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        'UPGRADE_WARNING: Couldn't resolve default property of object cState.rgbFeedStreamColor. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        oFeedStream.BackColor = cState.rgbFeedStreamColor
        P.Controls.Add(oFeedStream)

        'Draw arrows
        arw = New cArrowhead(oFeedStream, "R")
        arw.AddArrowhead()
        P.Controls.Add(arw)

        'Draw label
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            sLabel = rm.GetString("Feed")
        Else
            sLabel = ("Feed")
        End If


        tmpLabel = New System.Windows.Forms.Label
        tmpLabel.AutoSize = True
        ' Centres the label on the feed line's top edge using a default Label height. This
        ' overwrites the member nTop; DrawSystem reads nTop1 and nLeft after this, not nTop.
        nTop = oFeedStream.Top - (tmpLabel.Height / 2)
        'UPGRADE_WARNING: Couldn't resolve default property of object oFeedStream.BackColor. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        FeedLabel = New cSmartLabel(sLabel, CShort(0), nTop, sTemp)
        'UPGRADE_WARNING: Couldn't resolve default property of object cState.nColorScheme. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        If cState.nColorScheme = 0 Then FeedLabel.ForeColor = System.Drawing.Color.Black
        P.Controls.Add(FeedLabel)

        Exit Sub
ErrHandler:
        EH.LogError(Err(), "cDrawing:DrawFeedStream")
    End Sub
    Private Function DrawStages(ByVal P As System.Windows.Forms.Panel, ByVal nTop As Short, ByVal nLeft As Short, ByVal nWidth As Short, ByVal nHeight As Short, ByVal nPassNum As Short, ByVal nStages As Short, ByVal oPASS As cSystemPass) As cSmartStage
        'Draw the proper number of stages
        'but no pumps for now.

        On Error GoTo ErrHandler
        Dim oStage As cSmartStage = Nothing
        Dim i As Short
        Dim sStageName As String
        Dim sLabel As String
        Dim pump As cSmartPump
        Dim nTotalPumps As Short

        nTotalPumps = 0

        'Draw the stages not including the final concentrate and permeate
        For i = 1 To nStages

            ' Names of the form "P<pass>S<n>" are matched later: for the active stage, the P1S1
            ' test, the "P1" and "P2" prefixes, and lookups by control name. The format must stay
            ' in step with them.
            sStageName = "P" & nPassNum & "S" & i

            oStage = New cSmartStage(sStageName, nTop, nLeft, nWidth, nHeight, oPASS.Stages.Item(i).PressureVessels.Item(1).Elements.Item(1).ProdName,
             oPASS.Stages.Item(i).PressureVessels.Item(1).Elements.Item(1).sBaseProduct,
             oPASS.Stages.Item(i).PressureVessels.Item(1).Elements.Count, oPASS.Stages.Item(i).Num_PVs, oPASS.Stages.Item(i).BoosterPump.Pressure.Value,
             oPASS.Stages.Item(i).BackPressure.Value, oPASS.Stages.Item(i).BackPressure.Unit, oPASS.Stages.Item(i).bHybrid)

            P.Controls.Add(oStage)

            'UPGRADE_WARNING: Couldn't resolve default property of object oStage.Name. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            If oStage.Name = cState.sCurrentActiveStage Then
                'UPGRADE_WARNING: Couldn't resolve default property of object oStage.Name. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                'UPGRADE_WARNING: Couldn't resolve default property of object rgbActiveColor. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                oStage.BackColor = cState.rgbActiveColor
                'UPGRADE_WARNING: Couldn't resolve default property of object oStage.bActive. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                oStage.bActive = True
            End If

            ' Tested by name rather than by i, so only pass 1 stage 1 records the feed anchor. In
            ' a single-pass design its final permeate is drawn here, before stages 2 to n, because
            ' AddPermeateStream needs the sngTopOfP1Permeate it sets.
            If sStageName = "P1S1" Then
                nTop1 = nTop
                nLeft1 = nLeft
                nWidth1 = nWidth
                nHeight1 = nHeight
                'UPGRADE_WARNING: Couldn't resolve default property of object cState.nPasses. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                If cState.nPasses = 1 Then AddFinalPermeateStream(oStage, P, oPASS)
            End If

            ' The link from the previous stage's concentrate is drawn with the later stage, so
            ' stage 1 gets none. In two-pass designs the permeate drops are added afterwards by
            ' AddTwoPassPermeateStream.
            If i > 1 Then       'we don't need a conc stream for 1st stage
                AddConcentrateStream(oStage, P)
                'UPGRADE_WARNING: Couldn't resolve default property of object cState.nPasses. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                If cState.nPasses = 1 Then AddPermeateStream(oStage, P)
            End If


            If oStage.sngPumpPressure > 0 Then

                sLabel = "Feed pressure of " & oStage.sngPumpPressure & " " & oStage.sUnit
                pump = New cSmartPump(oStage, sLabel)

                P.Controls.Add(pump)
            End If


            'Reset start point, but increase it
            'so the next stage is next to the current stage
            nTop = nTop - nHeight
            ' Each next stage sits one stage height higher and directly to the right, so the
            ' stages climb like steps. AddConcentrateStream and the permeate drops depend on
            ' exactly this offset.
            nLeft = nLeft + nWidth
        Next

        ' Returns the last stage drawn, or Nothing when nStages is 0 or an error was logged.
        DrawStages = oStage

        Exit Function

ErrHandler:
        EH.LogError(Err(), "cDrawing:DrawStages")
    End Function
    ''' <summary>
    ''' Routes the split from below P1S1 around the panel's left edge into pass 2's permeate line,
    ''' using sngTopOfP2Permeate and sngLeftOfP2Permeate set for P2S1.
    ''' </summary>
    Private Sub AddPermeateSplitStream(ByVal x As Integer, ByVal y As Integer, ByVal P As System.Windows.Forms.Panel, ByVal oPASS As cSystemPass)
        On Error GoTo ErrHandler
        Dim oPermSplitStream As cSmartStream
        Dim s As String

        Dim Left, Top, Height, Width As Single


        If oPASS.PermeateSplitFlow.Value < 10 Then

            s = "Permeate Split=" & oPASS.PermeateSplitFlow.Value.ToString("0.00") & " " & oPASS.permeate_stream.Flow.Unit

        Else

            s = "Permeate Split=" & oPASS.PermeateSplitFlow.Value.ToString("0.0") & " " & oPASS.permeate_stream.Flow.Unit

        End If

        'Draw the permeate split stream
        Left = x + StreamWidth
        ' A StreamWidth square just right of x at the bottom of P1S1.
        Top = y
        Width = StreamWidth
        Height = StreamWidth

        oPermSplitStream = New cSmartStream(s, CShort(Left), CShort(Top), CShort(Width), CShort(Height), False)
        'UPGRADE_WARNING: Couldn't resolve default property of object oPermSplitStream.BackColor. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        'UPGRADE_WARNING: Couldn't resolve default property of object cState.rgbPermSplitStreamColor. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        oPermSplitStream.BackColor = cState.rgbPermSplitStreamColor
        P.Controls.Add(oPermSplitStream)

        'Draw the bottom horizontal part
        Width = Left
        ' The horizontal runs from x = 4 to the right edge of that square, since Width holds the
        ' old Left.
        Left = StreamWidth
        Top = Top + Height
        Height = StreamWidth

        oPermSplitStream = New cSmartStream(s, CShort(Left), CShort(Top), CShort(Width), CShort(Height), False)
        'UPGRADE_WARNING: Couldn't resolve default property of object oPermSplitStream.BackColor. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        'UPGRADE_WARNING: Couldn't resolve default property of object cState.rgbPermSplitStreamColor. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        oPermSplitStream.BackColor = cState.rgbPermSplitStreamColor
        P.Controls.Add(oPermSplitStream)


        'Draw the part that goes up to the 2nd pass
        Width = StreamWidth
        ' Down to the top of the pass-2 permeate line.
        Height = sngTopOfP2Permeate - Top

        oPermSplitStream = New cSmartStream(s, CShort(Left), CShort(Top), CShort(Width), CShort(Height), False)
        'UPGRADE_WARNING: Couldn't resolve default property of object oPermSplitStream.BackColor. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        'UPGRADE_WARNING: Couldn't resolve default property of object cState.rgbPermSplitStreamColor. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        oPermSplitStream.BackColor = cState.rgbPermSplitStreamColor
        P.Controls.Add(oPermSplitStream)

        'Draw the permeate stream going INTO pass 2
        Top = Top + Height
        ' Starts at x = 4, so it ends at sngLeftOfP2Permeate + 4, on the pass-2 first-stage drop.
        Width = sngLeftOfP2Permeate
        Height = StreamWidth

        oPermSplitStream = New cSmartStream(s, CShort(Left), CShort(Top), CShort(Width), CShort(Height), True)
        P.Controls.Add(oPermSplitStream)

        Exit Sub
ErrHandler:
        EH.LogError(Err(), "cDrawing:AddPermeateSplitStream")
    End Sub
    ''' <summary>
    ''' Draws the riser out of a pass's last stage, the concentrate line to the right, then the
    ''' optional recirculation lines. It reads FeedLabel and oFeedStream, so the feed must be drawn
    ''' first. It records pFinalConcStream, which the later call for pass 2 overwrites.
    ''' </summary>
    Private Sub AddFinalConcentrateStream(ByVal oStage As cSmartStage, ByVal P As System.Windows.Forms.Panel, ByVal oPASS As cSystemPass)
        On Error GoTo ErrHandler
        Dim sLabel As String
        Dim sStream As String
        Dim c As cSmartLabel
        Dim oStream As cSmartStream
        Dim arw As cArrowhead
        Dim tmp As System.Windows.Forms.Label
        Dim Left, Width, Top, Height As Single
        Dim ConcFlow As Double

        'Draw to the top of the blend, then blend stream will handle
        tmp = New System.Windows.Forms.Label
        tmp.Text = "C"
        tmp.AutoSize = True

        Left = oStage.Left + (oStage.Width / 3)
        Width = StreamWidth
        ' The riser top is one text line above the stage, plus 8 pixels for P2S1 and 4 otherwise.
        ' The "C" label is only measured, never shown.
        Top = oStage.Top - tmp.Height
        If oStage.Name = "P2S1" Then
            Top = Top - 8
        Else
            Top = Top - 4
        End If

        Height = oStage.Top - Top

        pFinalConcStream.X = Left
        pFinalConcStream.Y = Top

        'UPGRADE_WARNING: Couldn't resolve default property of object oPASS.Concentrate_Stream.Flow. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        ConcFlow = oPASS.Concentrate_Stream.Flow.Value
        If ConcFlow < 10 Then

            'UPGRADE_WARNING: Couldn't resolve default property of object oPASS.Concentrate_Stream.Flow.Unit. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            sLabel = "Concentrate flow=" & ConcFlow.ToString("0.00") & " " & oPASS.Concentrate_Stream.Flow.Unit

        Else

            'UPGRADE_WARNING: Couldn't resolve default property of object oPASS.Concentrate_Stream.Flow.Unit. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            sLabel = "Concentrate flow=" & ConcFlow.ToString("0.0") & " " & oPASS.Concentrate_Stream.Flow.Unit

        End If

        oStream = New cSmartStream(sLabel, CShort(Left), CShort(Top), CShort(Width), CShort(Height), False)
        'UPGRADE_WARNING: Couldn't resolve default property of object oStream.BackColor. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        'UPGRADE_WARNING: Couldn't resolve default property of object cState.rgbConcStreamColor. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        oStream.BackColor = cState.rgbConcStreamColor
        P.Controls.Add(oStream)

        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            sStream = rm.GetString("Concentrate")
        Else
            sStream = "Concentrate"
        End If

        If oStage.Name.StartsWith("P2") Then sStream = sStream & " #2"

        c = New cSmartLabel(sStream, CShort(Left + StreamWidth), CShort(Top + StreamWidth), sLabel)
        'UPGRADE_WARNING: Couldn't resolve default property of object cState.nColorScheme. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        If cState.nColorScheme = 0 Then c.ForeColor = System.Drawing.Color.Black

        P.Controls.Add(c)

        ' The line stops 8 pixels short of the right edge. For pass 1, when pass-2 concentrate
        ' returns to the pass-1 feed, it is cut by 10%, e.g. from 300 to 270, so it stops clear of
        ' the pass-2 riser drawn at that edge.
        Width = P.Width - Left - (2 * StreamWidth)
        If oPASS.PassNum = 1 And cState.bP2C_P1F Then
            Width = Width - (Width * 0.1)
        End If

        Height = StreamWidth

        'Draw the horizontal part of the final conc. stream
        oStream = New cSmartStream(sLabel, CShort(Left), CShort(Top), CShort(Width), CShort(Height), False)
        'UPGRADE_WARNING: Couldn't resolve default property of object oStream.BackColor. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        'UPGRADE_WARNING: Couldn't resolve default property of object cState.rgbConcStreamColor. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        oStream.BackColor = cState.rgbConcStreamColor
        P.Controls.Add(oStream)

        ' Pass-2 concentrate side stream back to the pass-1 feed: up the right edge to the top of
        ' the panel, left along the top, then down onto the feed line.
        If oPASS.PassNum = 2 And sngSideStream > 0 And cState.bP2C_P1F Then

            'Add the side stream for Pass 2
            'Draw a stream up to the top
            Left = Left + Width
            ' Height is the old Top and the riser starts at StreamWidth, so it ends at the bottom
            ' of the concentrate line.
            Height = Top
            Top = StreamWidth
            Width = StreamWidth

            sLabel = "Recirculation flow=" & sngSideStream & " " & oPASS.feed_stream.Flow.Unit
            oStream = New cSmartStream(sLabel, CShort(Left), CShort(Top), CShort(Width), CShort(Height), False)
            'UPGRADE_WARNING: Couldn't resolve default property of object oStream.BackColor. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            'UPGRADE_WARNING: Couldn't resolve default property of object cState.rgbConcStreamColor. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            oStream.BackColor = cState.rgbConcStreamColor
            P.Controls.Add(oStream)

            'Draw a stream to the left along the top
            Width = Left + Width
            ' Width first held the riser's right edge and now becomes the span up to it. The
            ' side-stream drop sits at 1.2 FeedLabel widths and the pass-1 recirculation drop at
            ' 1.8, e.g. 48 and 72 for a 40-pixel label, so the two do not overlap.
            Left = FeedLabel.Left + (FeedLabel.Width * 1.2)
            Width = Width - Left
            Top = 4
            Height = 4

            oStream = New cSmartStream(sLabel, CShort(Left), CShort(Top), CShort(Width), CShort(Height), False)
            'UPGRADE_WARNING: Couldn't resolve default property of object oStream.BackColor. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            'UPGRADE_WARNING: Couldn't resolve default property of object cState.rgbConcStreamColor. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            oStream.BackColor = cState.rgbConcStreamColor
            P.Controls.Add(oStream)

            'Draw a stream down to the feed
            Height = oFeedStream.Top - Top - 10
            ' The height above stops the drop 10 pixels above the feed line.
            Width = 4

            oStream = New cSmartStream(sLabel, CShort(Left), CShort(Top), CShort(Width), CShort(Height), False)
            'UPGRADE_WARNING: Couldn't resolve default property of object oStream.BackColor. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            'UPGRADE_WARNING: Couldn't resolve default property of object cState.rgbConcStreamColor. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            oStream.BackColor = cState.rgbConcStreamColor
            P.Controls.Add(oStream)

            'Put an arrowhead on it
            arw = New cArrowhead(oStream, "D")
            arw.AddArrowhead()

            P.Controls.Add(arw)

        Else

            'use only the width
            'UPGRADE_WARNING: Couldn't resolve default property of object oStream. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            arw = New cArrowhead(oStream, "R")
            arw.AddArrowhead()

            P.Controls.Add(arw)

        End If

        ' Pass-1 concentrate recirculation runs from pass 1's riser top, just stored in
        ' pFinalConcStream, back to the feed.
        If oPASS.PassNum = 1 And oPASS.Stages.Item(1).RecircleStream.Flow.Value > 0 And cState.bP1C_P1F Then

            'add the p1c->p1f stream if necessary
            sLabel = "Recirc flow=" & oPASS.Stages.Item(1).RecircleStream.Flow.Value
            'UPGRADE_WARNING: Couldn't resolve default property of object oPASS.Stages().RecircleStream.Flow.Unit. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            sLabel = sLabel & " " & oPASS.Stages.Item(1).RecircleStream.Flow.Unit

            Left = FeedLabel.Left + (FeedLabel.Width * 1.8)
            Top = pFinalConcStream.Y
            Width = pFinalConcStream.X - Left
            Height = StreamWidth

            oStream = New cSmartStream(sLabel, CShort(Left), CShort(Top), CShort(Width), CShort(Height), False)
            'UPGRADE_WARNING: Couldn't resolve default property of object oStream.BackColor. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            'UPGRADE_WARNING: Couldn't resolve default property of object cState.rgbConcStreamColor. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            oStream.BackColor = cState.rgbConcStreamColor
            P.Controls.Add(oStream)

            Height = oFeedStream.Top - Top - 10
            Width = StreamWidth

            oStream = New cSmartStream(sLabel, CShort(Left), CShort(Top), CShort(Width), CShort(Height), False)
            'UPGRADE_WARNING: Couldn't resolve default property of object oStream.BackColor. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            'UPGRADE_WARNING: Couldn't resolve default property of object cState.rgbConcStreamColor. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            oStream.BackColor = cState.rgbConcStreamColor
            P.Controls.Add(oStream)

            'Put an arrowhead on it
            arw = New cArrowhead(oStream, "D")
            arw.AddArrowhead()

            P.Controls.Add(arw)

        End If

        Exit Sub
ErrHandler:
        EH.LogError(Err(), "cDrawing:AddFinalConcentrateStream")
    End Sub
    ''' <summary>
    ''' Draws the concentrate link between stage i-1 and stage i of one pass, relying on the step
    ''' offset used in DrawStages.
    ''' </summary>
    Private Sub AddConcentrateStream(ByVal oStage As cSmartStage, ByVal P As System.Windows.Forms.Panel)
        On Error GoTo ErrHandler
        Dim oStream As cSmartStream
        Dim Left, Width, Top, Height As Single

        'This is for between stages in the same pass

        Left = oStage.Left - (oStage.Width / 3) * 2

        ' The start 2/3 of a width left of this stage is the 1/3 point of the previous stage; the
        ' bar runs at this stage's mid-height.
        Top = oStage.Top + (oStage.Height / 2) - StreamWidth / 2
        Width = (oStage.Width / 3) * 2
        Height = StreamWidth

        oStream = New cSmartStream("", CShort(Left), CShort(Top), CShort(Width), CShort(Height), False)
        'UPGRADE_WARNING: Couldn't resolve default property of object oStream.BackColor. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        'UPGRADE_WARNING: Couldn't resolve default property of object cState.rgbConcStreamColor. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        oStream.BackColor = cState.rgbConcStreamColor
        P.Controls.Add(oStream)

        'top of vertical part
        Width = StreamWidth
        Height = (oStage.Height / 2) + (StreamWidth / 2)

        'Add a line down to just above the next stage
        Height = Height + (StreamWidth / 2)
        ' Example with a stage height of 60: the bar starts 28 below this stage's top and is 30 +
        ' 2 + 2 = 34 tall. It ends 62 below, 2 pixels past the top of the previous stage, which
        ' sits 60 lower.
        oStream = New cSmartStream("", CShort(Left), CShort(Top), CShort(Width), CShort(Height), False)
        'UPGRADE_WARNING: Couldn't resolve default property of object oStream.BackColor. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        'UPGRADE_WARNING: Couldn't resolve default property of object cState.rgbConcStreamColor. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        oStream.BackColor = cState.rgbConcStreamColor
        P.Controls.Add(oStream)

        Exit Sub
ErrHandler:
        EH.LogError(Err(), "cDrawing:AddConcentrateStream")

    End Sub
    ''' <summary>
    ''' Draws the permeate drop from a pass's first stage and the permeate line along the bottom,
    ''' and records that line's Top. It must run before AddPermeateStream for the same pass.
    ''' </summary>
    Private Sub AddFinalPermeateStream(ByVal oStage As cSmartStage, ByVal P As System.Windows.Forms.Panel, ByVal oPass As cSystemPass)
        'Permeate stream only goes down 1/2 of the stage
        On Error GoTo ErrHandler
        Dim sStream As String
        Dim sTemp As String
        Dim arw As cArrowhead
        Dim c As cSmartLabel
        Dim oStream As cSmartStream
        Dim tmp As System.Windows.Forms.Label
        Dim Left, Top, Width, Height As Single
        Dim dPermeateFlow As Double

        dPermeateFlow = oPass.permeate_stream.Flow.Value
        If dPermeateFlow < 10 Then

            'UPGRADE_WARNING: Couldn't resolve default property of object oPass.permeate_stream.Flow.Unit. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            sTemp = "Permeate flow=" & dPermeateFlow.ToString("0.00") & " " & oPass.permeate_stream.Flow.Unit

        Else

            'UPGRADE_WARNING: Couldn't resolve default property of object oPass.permeate_stream.Flow.Unit. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            sTemp = "Permeate flow=" & dPermeateFlow.ToString("0.0") & " " & oPass.permeate_stream.Flow.Unit

        End If


        'Draw the horizontal permeate stream
        Left = oStage.Left + ((oStage.Width / 3) * 2)
        ' The drop leaves the stage bottom at 2/3 of its width and falls half a stage height.
        Top = oStage.Top + oStage.Height
        Width = StreamWidth
        Height = oStage.Height / 2

        oStream = New cSmartStream(sTemp, CShort(Left), CShort(Top), CShort(Width), CShort(Height), False)
        'UPGRADE_WARNING: Couldn't resolve default property of object oStream.BackColor. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        'UPGRADE_WARNING: Couldn't resolve default property of object cState.rgbPermStreamColor. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        oStream.BackColor = cState.rgbPermStreamColor
        P.Controls.Add(oStream)

        Dim oValve As cSmartValve

        If oStage.sngBackPressure > 0 Then

            sStream = "Back pressure of " & oStage.sngBackPressure & " " & oStage.sUnit

            oValve = New cSmartValve(oStream, sStream, oStage.Name)
            P.Controls.Add(oValve)
        End If

        ' Minus 1 overlaps the line with the drop by one pixel so no gap shows.
        Top = (Top + Height) - 1
        ' The line runs to 2 * StreamWidth, 8 pixels, short of the panel's right edge.
        Width = P.Width - Left - (2 * StreamWidth)
        Height = StreamWidth

        ' Drops from stages 2 to n end on this line. For pass 2 the left edge is also kept for the
        ' permeate split stream.
        If oStage.Name.StartsWith("P1") Then sngTopOfP1Permeate = Top
        If oStage.Name.StartsWith("P2") Then
            sngTopOfP2Permeate = Top
            sngLeftOfP2Permeate = Left
        End If

        oStream = New cSmartStream(sTemp, CShort(Left), CShort(Top), CShort(Width), CShort(Height), False)
        'UPGRADE_WARNING: Couldn't resolve default property of object oStream.BackColor. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        'UPGRADE_WARNING: Couldn't resolve default property of object cState.rgbPermStreamColor. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        oStream.BackColor = cState.rgbPermStreamColor
        P.Controls.Add(oStream)

        'Add the arrow
        arw = New cArrowhead(oStream, "R")
        arw.AddArrowhead()

        P.Controls.Add(arw)

        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            sStream = rm.GetString("Permeate")
        Else
            sStream = ("Permeate")
        End If


        'Add the label
        tmp = New System.Windows.Forms.Label
        tmp.Text = sStream
        tmp.AutoSize = True
        ' The label is right-aligned to the end of the line, one text height above it. The
        ' auto-sized Label only measures the text and is not added to the panel.
        c = New cSmartLabel(sStream, CShort(Left + Width - tmp.Width), _
            CShort(Top - tmp.Height), sTemp)
        'UPGRADE_WARNING: Couldn't resolve default property of object cState.nColorScheme. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        If cState.nColorScheme = 0 Then c.ForeColor = System.Drawing.Color.Black
        P.Controls.Add(c)

        Exit Sub
ErrHandler:
        EH.LogError(Err(), "cDrawing:AddFinalPermeateStream")
    End Sub
    Private Sub AddTwoPassPermeateStream(ByVal oP1Stage As cSmartStage, ByVal P As System.Windows.Forms.Panel, ByVal oProject As cROSAProjItem)

        'First - draw the stream LEAVING the last stage of PASS #1 to a point which is:
        '(Midpoint in x) - (1.5 * nStages * Le) - 2Le
        'Next - add degassifier and/or chem feed as necessary
        'Then add 2nd stage, elements, etc. for PASS #2
        'Then add the conc. and perm. streams for PASS #2
        'Then draw the stream going back up to the last stage of PASS #1
        'Then add all permeate streams for PASS #1
        'This returns the permeate stream being pulled from PASS2 and making it a continuous part of PASS1 permeate

        Dim sngLeft, sngTop, sngWidth, sngHeight, sngTotalElLength As Single
        Dim i, j, IntNumPVs, IntNumEls, nTotalStages As Short
        Dim oP2FStage As cSmartStage
        Dim oStage As cSmartStage = Nothing
        Dim oVessel As cSmartPressureVessel
        Dim oStream As cSmartStream
        Dim arw As cArrowhead
        Dim sTemp As String
        Dim Label As cSmartLabel
        Dim dPressureVal As Double
        Dim sngStageHeight As Single
        Dim bDegas As Boolean = False
        'UPGRADE_WARNING: Couldn't resolve default property of object oProject.RO_System.Passes().SideFeed.Dosing_Chem.RName. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        Dim sngP2Chem As String = oProject.RO_System.Passes.Item(2).SideFeed.Dosing_Chem.RName
        'UPGRADE_WARNING: Couldn't resolve default property of object oProject.RO_System.Passes().SideFeed.PH. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        Dim sngP2pH As Double = oProject.RO_System.Passes.Item(2).SideFeed.PH

        ' The initializers above read pass 2's side-feed data before this handler is active, so an
        ' error there reaches DrawSystem's handler instead.
        On Error GoTo ErrHandler

        'UPGRADE_WARNING: Couldn't resolve default property of object oProject.RO_System.Passes().SideFeed.DegasData. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        If oProject.RO_System.Passes.Item(2).SideFeed.DegasData > 0 And oProject.RO_System.Passes.Item(2).SideFeed.DegasOption > 0 Then
            bDegas = True
        End If


        'if two passes, draw stages for pass 2
        If m_nStages(1) = 0 Then
            ' A pass 2 with no stages is still drawn with one, so Dimensions is indexed with 0,
            ' not -1.
            m_nStages(1) = 1    'if none specified, make it 1
        End If
        nTotalStages = m_nStages(1)


        'Draw stream from last stage; then add degassifier, or chem feed - whichever is needed
        Dim tmpPass As cSystemPass
        'is this permeate flow the total flow from pass1?
        '******BEWARE!!!!!!!! THIS IS WRONG*******Feed Flow
        Dim Temp As Single
        ' The pass-2 feed label is pass-1 permeate less the split flow, always with one decimal:
        ' 100 with a split of 20 reads "Permeate flow=80.0".
        sTemp = "Pass 1 permeate becomes pass 2 feed."
        'UPGRADE_WARNING: Couldn't resolve default property of object oProject.RO_System.Passes().permeate_stream.Flow. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        Temp = oProject.RO_System.Passes.Item(1).permeate_stream.Flow.Value
        'UPGRADE_WARNING: Couldn't resolve default property of object cState.bPermeateSplit. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        If cState.bPermeateSplit Then
            'UPGRADE_WARNING: Couldn't resolve default property of object oProject.RO_System.Passes().PermeateSplitFlow.Value. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            Temp = Temp - oProject.RO_System.Passes.Item(1).PermeateSplitFlow.Value
        End If
        'UPGRADE_WARNING: Couldn't resolve default property of object oProject.RO_System.Passes().permeate_stream.Flow.Unit. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        Dim sPermLabel As String = "Permeate flow=" & Temp.ToString("0.0") & " " & oProject.RO_System.Passes.Item(1).permeate_stream.Flow.Unit

        'UPGRADE_WARNING: Couldn't resolve default property of object oP1Stage.Left. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        sngLeft = oP1Stage.Left + ((oP1Stage.Width / 3) * 2)
        'UPGRADE_WARNING: Couldn't resolve default property of object oP1Stage.Top. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        sngTop = oP1Stage.Top + oP1Stage.Height
        sngWidth = StreamWidth
        'UPGRADE_WARNING: Couldn't resolve default property of object oP1Stage.Height. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        sngHeight = (oP1Stage.Height * m_nStages(0)) - (oP1Stage.Height / 2)
        ' The drop must pass every lower pass-1 stage, so it is n stage heights less a half. Three
        ' stages of 60 give 150, ending half a stage below P1S1.
        oStream = New cSmartStream(sPermLabel, CShort(sngLeft), CShort(sngTop), CShort(sngWidth), CShort(sngHeight), False)
        'UPGRADE_WARNING: Couldn't resolve default property of object oStream.BackColor. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        'UPGRADE_WARNING: Couldn't resolve default property of object cState.rgbPermStreamColor. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        oStream.BackColor = cState.rgbPermStreamColor
        P.Controls.Add(oStream)

        'draw valve if needed

        'UPGRADE_WARNING: Couldn't resolve default property of object oP1Stage.sngBackPressure. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        If oP1Stage.sngBackPressure > 0 Then
            'UPGRADE_WARNING: Couldn't resolve default property of object oP1Stage.sngBackPressure. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            sTemp = "Back pressure of " & oP1Stage.sngBackPressure & " " & oP1Stage.sUnit
            Dim oValve As New cSmartValve(oStream, sTemp, oP1Stage.Name)
            P.Controls.Add(oValve)
        End If

        'Draw stream back and left a little bit
        sngWidth = sngLeft + 4
        ' Example: an 800-pixel panel with 2 pass-2 stages gives 100 - 6 = 94.
        sngLeft = (P.Width / 8) - (3 * nTotalStages)
        sngWidth = sngWidth - sngLeft

        sngTop = sngTop + sngHeight - 1
        sngHeight = 4
        ' In two passes this line, not AddFinalPermeateStream, is the pass-1 permeate line that
        ' the remaining pass-1 drops end on.
        sngTopOfP1Permeate = sngTop

        'UPGRADE_WARNING: Couldn't resolve default property of object oStream. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        oStream = New cSmartStream(sPermLabel, CShort(sngLeft), CShort(sngTop), CShort(sngWidth), CShort(sngHeight), False)
        'UPGRADE_WARNING: Couldn't resolve default property of object oStream.BackColor. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        'UPGRADE_WARNING: Couldn't resolve default property of object cState.rgbPermStreamColor. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        oStream.BackColor = cState.rgbPermStreamColor
        P.Controls.Add(oStream)

        'Draw stream going down to P2S1
        sngStageHeight = P.Height * Dimensions(nTotalStages - 1) * sngPassOffset           'stage height for last pass
        'with only 1 hz stream, it only needs to overlap a little bit
        sngWidth = 4

        'UPGRADE_WARNING: Couldn't resolve default property of object oStream.Top. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        'UPGRADE_WARNING: Couldn't resolve default property of object oStream. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        sngHeight = P.Height - sngTop - (sngStageHeight * 1.5)
        ' The pass-2 stage height uses the pass-2 stage count with the pass-1 formula. The drop
        ' leaves 1.5 stage heights below its end. With blending it is cut to 90%, which lifts pass
        ' 2 and leaves room below for the blend loop. Example: panel height 600, top 300, stage
        ' height 59 give 600 - 300 - 88.5 = 211.5, or 190.35 with blending.
        If bBlending Then
            sngHeight = sngHeight * 0.9
        End If
        ' Half a stream width more so the drop overlaps the feed line below it.
        sngHeight = sngHeight + StreamWidth * 0.5

        sngP2FeedX = sngLeft + sngWidth
        'UPGRADE_WARNING: Couldn't resolve default property of object oStream. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        oStream = New cSmartStream(sPermLabel, CShort(sngLeft), CShort(sngTop), CShort(sngWidth), CShort(sngHeight), False)
        'UPGRADE_WARNING: Couldn't resolve default property of object oStream.BackColor. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        'UPGRADE_WARNING: Couldn't resolve default property of object cState.rgbPermStreamColor. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        oStream.BackColor = cState.rgbPermStreamColor

        ' The drop's bottom corner, where DrawBlending starts its loop in two-pass designs. It is
        ' captured here because oStream is reused for the next line.
        pP2BlendOrigin.X = oStream.Left
        pP2BlendOrigin.Y = oStream.Top + oStream.Height
        P.Controls.Add(oStream)

        sngTop = sngTop + sngHeight

        'Draw horizontal stream
        sngWidth = oP1Stage.Width
        sngHeight = StreamWidth
        Dim nX As Short
        ' Position for the degassifier or chemical label, 8 pixels into the pass-2 feed line.
        nX = sngLeft + 8

        ' The pass-2 chemical label sits one pass-1 stage height above the feed line. AddP2Chem
        ' makes its connector that height less the label height, so it ends on the line.
        pP2ChemPos.Y = sngTop - oP1Stage.Height

        sngP2ChemLine = oP1Stage.Height

        'UPGRADE_WARNING: Couldn't resolve default property of object oStream. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        oStream = New cSmartStream(sPermLabel, CShort(sngLeft), CShort(sngTop), CShort(sngWidth), CShort(sngHeight), False)
        'UPGRADE_WARNING: Couldn't resolve default property of object oStream.BackColor. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        'UPGRADE_WARNING: Couldn't resolve default property of object cState.rgbPermStreamColor. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        oStream.BackColor = cState.rgbPermStreamColor
        P.Controls.Add(oStream)

        'Add degassifier, chem feed, or none

        Dim dg As cSmartDegas

        ' Degassifier only.
        If bDegas And sngP2Chem = "" Then
            dg = New cSmartDegas(oStream, nX)
            P.Controls.Add(dg)
        End If

        Dim dgWidth As Integer

        ' Both present: with NaOH the degassifier comes first and the label sits at its right. Any
        ' other chemical comes first, and the degassifier starts 70% of the label width from nX.
        If bDegas And sngP2Chem <> "" Then
            If sngP2Chem = "NaOH" Then
                'degas
                dg = New cSmartDegas(oStream, nX)
                pP2ChemPos.X = nX + dg.Width
                AddP2Chem(P, sngP2Chem, sngP2pH)
            Else
                pP2ChemPos.X = nX
                dgWidth = AddP2Chem(P, sngP2Chem, sngP2pH)
                dg = New cSmartDegas(oStream, CShort(nX + (dgWidth * 0.7)))
            End If

            P.Controls.Add(dg)
        End If

        ' Chemical only.
        If Not bDegas And sngP2Chem <> "" Then
            pP2ChemPos.X = nX
            AddP2Chem(P, sngP2Chem, sngP2pH)
        End If

        'Add the arrow
        arw = New cArrowhead(oStream, "R")
        arw.AddArrowhead()

        P.Controls.Add(arw)

        ' Pass 2 starts after the line and its arrowhead. The stage's vertical centre lines up
        ' with the centre of the 4-pixel line.
        sngLeft = oStream.Left + oStream.Width + arw.Width
        sngTop = oStream.Top + (StreamWidth / 2) - (sngStageHeight / 2)
        ' Only the height is scaled by sngPassOffset; the width uses the bare fraction.
        sngWidth = P.Width * Dimensions(nTotalStages - 1)
        sngHeight = sngStageHeight


        ' DrawStages draws no pass-2 permeate in a two-pass design; the drops follow below.
        oP2FStage = DrawStages(P, CShort(sngTop), CShort(sngLeft), CShort(sngWidth), CShort(sngHeight), 2, nTotalStages, oProject.RO_System.Passes.Item(2))

        'Add permeate from the first stage of pass 2
        For i = 0 To P.Controls.Count - 1
            'UPGRADE_WARNING: Couldn't resolve default property of object P.Controls().Name. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            If P.Controls.Item(i).Name = "P2S1" Then
                ' DrawStages returns only the last stage, so earlier stages are found again by
                ' control name, and the first match wins. If none matches, oStage stays Nothing
                ' and the call below ends in its own error handler.
                oStage = P.Controls.Item(i)
                Exit For
            End If
        Next

        ' Must come before the drops of stages 2 to n, since it records sngTopOfP2Permeate.
        AddFinalPermeateStream(oStage, P, oProject.RO_System.Passes.Item(2))

        'Add permeate for the remaining stages (2 to n in pass 2)
        If nTotalStages > 1 Then
            For i = 2 To nTotalStages
                sTemp = "P2S" & i
                For j = 0 To P.Controls.Count - 1
                    'UPGRADE_WARNING: Couldn't resolve default property of object P.Controls().Name. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    If P.Controls.Item(j).Name = sTemp Then
                        oStage = P.Controls.Item(j)
                        AddPermeateStream(oStage, P)
                        Exit For
                    End If
                Next
            Next
        End If

        'Draw final concentrate, bring it across over P2S1 stage
        AddFinalConcentrateStream(oP2FStage, P, oProject.RO_System.Passes.Item(2))
        'Now draw the remaining permeate streams for the rest of the stages in pass 1 (1 to n-1)
        If m_nStages(0) > 1 Then
            ' The last pass-1 stage already has its drop: the long one drawn at the start of this
            ' routine.
            For i = 1 To m_nStages(0) - 1
                sTemp = "P1S" & i
                For j = 0 To P.Controls.Count - 1
                    'UPGRADE_WARNING: Couldn't resolve default property of object P.Controls().Name. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    If P.Controls.Item(j).Name = sTemp Then
                        oStage = P.Controls.Item(j)
                        AddPermeateStream(oStage, P)
                        Exit For
                    End If
                Next
            Next
        End If

        Exit Sub
ErrHandler:
        EH.LogError(Err(), "cDrawing:AddTwoPassPermeateStream")
    End Sub
    ''' <summary>
    ''' Drop from stage 2 or later down to its pass's permeate line, which must already be recorded.
    ''' With no handler of its own, an error here ends the calling routine through the caller's
    ''' handler.
    ''' </summary>
    Private Sub AddPermeateStream(ByVal oStage As cSmartStage, ByVal P As System.Windows.Forms.Panel)
        'Permeate stream only goes down 1/2 of the stage
        Dim sStream As String
        Dim oStream As cSmartStream

        Dim Left, Top, Width, Height As Single
        'Draw the horizontal permeate stream
        sStream = "permeate"
        Left = oStage.Left + ((oStage.Width / 3) * 2)
        Top = oStage.Top + oStage.Height
        Width = StreamWidth

        If oStage.Name.StartsWith("P1") Then
            ' The extra 2 overlaps the line. Example: a stage bottom at 150 and a line top at 240
            ' give a drop of 92 pixels.
            Height = sngTopOfP1Permeate - Top + 2
        Else
            Height = sngTopOfP2Permeate - Top + 2
        End If

        oStream = New cSmartStream(sStream, CShort(Left), CShort(Top), CShort(Width), CShort(Height), False)
        'UPGRADE_WARNING: Couldn't resolve default property of object oStream.BackColor. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        'UPGRADE_WARNING: Couldn't resolve default property of object cState.rgbPermStreamColor. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        oStream.BackColor = cState.rgbPermStreamColor
        P.Controls.Add(oStream)

        If oStage.sngBackPressure > 0 Then
            sStream = "Back pressure of " & oStage.sngBackPressure & " " & oStage.sUnit
            Dim oValve As New cSmartValve(oStream, sStream, oStage.Name)
            P.Controls.Add(oValve)
        End If


    End Sub
    ''' <summary>
    ''' Needs FeedLabel, oFeedStream and the last pass's permeate line, plus pP2BlendOrigin for two
    ''' passes, so DrawSystem calls it after the passes are drawn.
    ''' </summary>
    Private Sub DrawBlending(ByVal P As System.Windows.Forms.Panel, ByVal dFlow As Double, ByVal sUnit As String)
        'Edit this to put the label in a different position...
        'Draw a horizontal line to the right
        'Where's the 1 pass sytem, or the 2 pass system
        'with blending...the streams tend to bunch up,
        'particularly with large systems.
        'one way to get around this would be to draw
        'the blended stream just below the 1st stream,
        'dogleg it to the right, then and down and blend
        'into the second stream

        'Draw blend stream coming out from P#1 permeate (below initial feed label)
        'this will be similar to final permeate stream except neither in nor out
        'flows will be altered and labels will be placed to the left of the line
        Dim sTemp As String
        Dim sLabel As String
        Dim c As cSmartLabel
        Dim oStream As cSmartStream
        Dim tmp As Double
        Dim Left, Width, Top, Height As Single
        If dFlow < 10 Then

            sTemp = "Blend flow=" & dFlow.ToString("0.00") & " " & sUnit

        Else

            sTemp = "Blend flow=" & dFlow.ToString("0.0") & " " & sUnit

        End If

        'UPGRADE_WARNING: Couldn't resolve default property of object cState.nPasses. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        If (cState.nPasses = 1) Then

            'come out from under the last label
            Left = FeedLabel.Left + (FeedLabel.Width * 2)

            'the "oFeedStream" needed for placing the blend stream
            Top = oFeedStream.Top + oFeedStream.Height
            ' The line ends 8 below the permeate line's top, leaving a 4-pixel gap under that
            ' 4-pixel line.
            Height = sngTopOfP1Permeate - Top + 8       'come out 8 from P1 Top of Perm
            'stream

        Else        'two passes - need to place blend stream just before pass 2 begins

            'come out from under the last label
            Left = pP2BlendOrigin.X
            Top = pP2BlendOrigin.Y
            Height = sngTopOfP2Permeate - Top + 8
        End If
        Width = StreamWidth

        'at this point, if blend flow > 0 with 1 pass, then left should
        'be set to the default position and have the height extended.
        'for the two pass system, it should stay where it was placed
        'UPGRADE_WARNING: Couldn't resolve default property of object rgbPermStreamColor. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        oStream = New cSmartStream(sTemp, CShort(Left), CShort(Top), CShort(Width), CShort(Height), False)
        oStream.BackColor = cState.rgbPermStreamColor
        P.Controls.Add(oStream)

        Dim tmpLabel As System.Windows.Forms.Label
        Dim ptLabel As Point
        tmpLabel = New System.Windows.Forms.Label
        ptLabel.X = Left + Width
        ' The label's bottom sits 0.2 label heights below the end of the vertical.
        ptLabel.Y = Top + Height - (tmpLabel.Height * 0.8)
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            sLabel = rm.GetString("Blend")
        Else
            sLabel = ("Blend")
        End If


        c = New cSmartLabel(sLabel, CShort(ptLabel.X), CShort(ptLabel.Y), sLabel)
        'UPGRADE_WARNING: Couldn't resolve default property of object cState.nColorScheme. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        If cState.nColorScheme = 0 Then c.ForeColor = System.Drawing.Color.Black

        P.Controls.Add(c)

        'now draw the horizontal 
        Top = Top + Height
        ' The line ends as far from the right edge as it starts from the left: a left of 80 on an
        ' 800 panel gives a width of 640, ending at 720.
        Width = P.Width - (Left * 2)
        Height = StreamWidth
        oStream = New cSmartStream(sTemp, CShort(Left), CShort(Top), CShort(Width), CShort(Height), False)
        oStream.BackColor = cState.rgbPermStreamColor
        P.Controls.Add(oStream)

        'now draw the up stream to reconnect to the top
        Left = Left + Width
        'UPGRADE_WARNING: Couldn't resolve default property of object cState.nPasses. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        If (cState.nPasses = 1) Then       'if one pass - connect w/ permeate
            Top = sngTopOfP1Permeate
        Else
            Top = sngTopOfP2Permeate
        End If
        Width = StreamWidth
        ' 12 is the 8-pixel gap plus StreamWidth, so the riser spans from the top of the permeate
        ' line to the bottom of the blend line.
        Height = 12                       'hz overlap

        oStream = New cSmartStream(sTemp, CShort(Left), CShort(Top), CShort(Width), CShort(Height), False)
        oStream.BackColor = cState.rgbPermStreamColor
        P.Controls.Add(oStream)

    End Sub
End Class
