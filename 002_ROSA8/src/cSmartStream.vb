' Builds the small Windows Forms controls that draw a system diagram: stream bars, stages, pumps,
' valves, degasifiers, labels and arrowheads. Arrowheads, degasifiers, pumps and valves size and
' place themselves from the bounds of a stream or stage control, so that target must already be
' positioned. Stages carry their design data for tooltips. When a stage is clicked, it pushes the
' selection into shared cState fields and into the pass and stage controls on the enclosing tab
' page. Pens and brushes are created and disposed within each paint event.
Option Strict On
Option Explicit On

Imports System.Drawing.Drawing2D

''' <summary>
''' A triangular marker on a 10 by 10 control placed against one edge of a stream. The constructor
''' records where it goes, and AddArrowhead must then run to size, place and shape it.
''' </summary>
Public Class cArrowhead
    Inherits Control


    ''' <summary>
    ''' nTargetCenter is the coordinate of the stream's midline across the arrow's direction.
    ''' nEndpoint is the coordinate of the stream edge the arrow touches.
    ''' </summary>
    Private nTargetCenter As Short
    Private nEndpoint As Short
    Private sDirection As String 'Valid values R,D, and L for the three possible directions.

    Public Sub New(ByVal s As cSmartStream, ByVal sDir As String)
        sDirection = sDir
        'Save center and endpoints based on target's location and direction vector
        Select Case sDir
            Case "R"
                ' This divides as Double and then applies CShort, which rounds half to even: Top
                ' 100 and Height 7 give 103.5, stored as 104. Sums beyond the Short range raise an
                ' overflow.
                nTargetCenter = CShort(s.Top + (s.Height / 2))
                nEndpoint = CShort(s.Left + s.Width)

            Case "D"
                nTargetCenter = CShort(s.Left + (s.Width / 2))
                nEndpoint = CShort(s.Top + s.Height)

            Case "L"
                nTargetCenter = CShort(s.Top + (s.Height / 2))
                nEndpoint = CShort(s.Left)

        End Select

        ' Takes the stream's colour, so the clipped triangle reads as the stream's tip.
        BackColor = s.BackColor


    End Sub
    Public Sub AddArrowhead()

        Dim myPath As GraphicsPath
        Dim P1, P2, P3, P4 As System.Drawing.Point
        ' A bound of 4 gives five elements, but only four are assigned. The fifth stays at (0,0)
        ' and is passed to AddPolygon as well.
        Dim myPoints(4) As System.Drawing.Point

        ' With a direction other than R, D or L, none of the branches below run, so every point
        ' stays at (0,0) and the position is left unchanged.
        Width = 10
        Height = 10
        'Define triangle points (Based on direction vector)
        If sDirection = "R" Then
            ' The tip sits at the right middle and the base on the left edge. P4 repeats P1 to
            ' close the outline.
            P1 = New System.Drawing.Point(10, 5)
            P2 = New System.Drawing.Point(0, 0)
            P3 = New System.Drawing.Point(0, 10)
            P4 = New System.Drawing.Point(10, 5)

            Left = nEndpoint
            ' Centres the arrow across the stream: a centre of 105 and a Height of 10 give Top
            ' 100.
            Top = CInt(nTargetCenter - (Height / 2))
        End If
        If sDirection = "D" Then
            P1 = New System.Drawing.Point(0, 0)
            P2 = New System.Drawing.Point(5, 10)
            P3 = New System.Drawing.Point(10, 0)
            P4 = New System.Drawing.Point(0, 0)

            Top = nEndpoint
            Left = CInt(nTargetCenter - (Width / 2))
        End If
        If sDirection = "L" Then
            P1 = New System.Drawing.Point(0, 5)
            P2 = New System.Drawing.Point(10, 10)
            P3 = New System.Drawing.Point(10, 0)
            P4 = New System.Drawing.Point(0, 5)

            ' Places the arrow wholly left of the stream's left edge, so its base touches the
            ' stream and its tip at x 0 points away.
            Left = nEndpoint - Width
            Top = CInt(nTargetCenter - (Height / 2))
        End If

        myPoints(0) = P1
        myPoints(1) = P2
        myPoints(2) = P3
        myPoints(3) = P4

        myPath = New GraphicsPath(FillMode.Alternate)
        myPath.AddPolygon(myPoints)
        ' The region limits both drawing and mouse hits to the triangle.
        Region = New Region(myPath)

    End Sub
End Class

Public Class cSmartDegas
    Inherits Control

    Private myTT As New ToolTip


    Public Sub New(ByVal S As cSmartStream, ByVal nLeft As Short)
        Dim sTT As String

        ' Sized from the stream's height and centred vertically on it: Height 5 and Top 100 give a
        ' 20 by 15 control at Top 95.
        Width = S.Height * 4
        Height = S.Height * 3
        Top = CInt(S.Top + (S.Height / 2) - (Height / 2))
        Left = nLeft
        Name = "Degasifier"

        sTT = "Degasifier reduces CO2 levels in water."
        myTT.SetToolTip(Me, sTT)
        BackColor = Color.OrangeRed
    End Sub
End Class

Public Class cSmartLabel
    Inherits Label

    Private myTT As New ToolTip

    Public Sub New(ByVal s As String, ByVal nLeft As Short, ByVal nTop As Short, ByVal sTT As String)
        Top = nTop
        Left = nLeft
        Text = s
        myTT.SetToolTip(Me, sTT)
        AutoSize = True
    End Sub
End Class

Public Class cSmartPump
    Inherits Control

    Private myTT As New ToolTip
    Private sngDiameter As Single = 12.0
    Private sStage As String

    Public Sub New(ByVal S As cSmartStage, ByVal str As String)
        Dim myPath As GraphicsPath

        BackColor = Color.Green
        ' Places the pump two diameters left of the stage, which leaves a 12-pixel gap: a stage
        ' Left of 200 gives a pump Left of 176, spanning 176 to 188.
        Left = CInt(S.Left - (sngDiameter * 2))
        Width = CInt(sngDiameter)
        Height = CInt(sngDiameter)
        Top = CInt(S.Top + (S.Height / 2) - (sngDiameter / 2))

        myPath = New GraphicsPath(FillMode.Alternate)
        myPath.AddEllipse(0, 0, sngDiameter, sngDiameter)
        ' Clips the square control to the circle, so the green shows only inside it.
        Region = New Region(myPath)

        myTT.SetToolTip(Me, str)
        sStage = S.Name
    End Sub
End Class

''' <summary>
''' One stage box, holding its element and pressure data in public fields. When clicked, it makes
''' itself the current stage in cState and on the form.
''' </summary>
Public Class cSmartStage
    Inherits Control
    Public bActive As Boolean
    Public sngBackPressure As Single
    Public sngPumpPressure As Single
    Public nElements As Integer
    Public nPVs As Integer
    Public sElement As String
    Public sBaseProduct As String
    Public sUnit As String

    Private myTT As New ToolTip
    Public bHybrid As Boolean

    ''' <summary>
    ''' Starts in the inactive colour with the layout tooltip. UpdateContents can later replace that
    ''' tooltip with pressure details.
    ''' </summary>
    Public Sub New(ByVal s As String, ByVal nTop As Short, ByVal nLeft As Short, _
        ByVal nWidth As Short, ByVal nHeight As Short, ByVal sE As String, ByVal sBaseProd As String, _
        ByVal nE As Short, ByVal nPV As Short, ByVal sngPP As Single, ByVal sngBP As Single, ByVal sPUnit As String, _
        ByVal bHyb As Boolean)

        Width = nWidth
        Height = nHeight
        Top = nTop
        Left = nLeft
        Name = s
        sElement = sE
        sBaseProduct = sBaseProd
        nElements = nE
        nPVs = nPV
        sngBackPressure = sngBP
        sngPumpPressure = sngPP
        sUnit = sPUnit
        bHybrid = bHyb
        BackColor = cState.rgbInActiveColor
        BuildTooltipInfo()
    End Sub

    ''' <summary>
    ''' Reads the public fields at call time, so set them before calling.
    ''' </summary>
    Public Sub UpdateContents()
        Dim sTT As String
        sTT = "Element: " & sElement & vbCrLf
        sTT = sTT & "Count=" & nElements & " PV=" & nPVs & vbCrLf
        sTT = sTT & "Back Pressure=" & sngBackPressure & " " & sUnit & vbCrLf
        sTT = sTT & "Pump Pressure=" & sngPumpPressure & " " & sUnit
        myTT.SetToolTip(Me, sTT)
    End Sub

    ''' <summary>
    ''' Example: nElements 6 and nPVs 3 give "contains 18 elements, distributed among 3 parallel
    ''' vessels." If nPVs is 0, or nPVs is 1 with nElements 0, no case matches and the text begins
    ''' with a line break before the element line.
    ''' </summary>
    Public Sub BuildTooltipInfo()
        Dim sTT As String
        sTT = ""

        If Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            If nElements = 1 And nPVs = 1 Then
                sTT = Name & " - " & rm.GetString("containsSingle")
            End If
            If nElements > 1 And nPVs = 1 Then
                sTT = Name & " - " & rm.GetString("contains") & " " & nElements
            End If
            If nPVs > 1 Then
                sTT = Name & " - " & rm.GetString("contains") & " " & nElements * nPVs & " " & rm.GetString("elementsDist")
            End If
            sTT = sTT & vbCrLf & rm.GetString("Element") & sElement
        Else
            If nElements = 1 And nPVs = 1 Then
                sTT = Name & " - contains a single element."
            End If
            If nElements > 1 And nPVs = 1 Then
                sTT = Name & " - contains " & nElements & " elements in a single vessel."
            End If
            If nPVs > 1 Then
                sTT = Name & " - contains " & nElements * nPVs & " elements, distributed among " & nPVs & " parallel vessels."
            End If
            sTT = sTT & vbCrLf & "Element=" & sElement
        End If

        If bHybrid Then sTT = sTT & vbCrLf & "Internally Staged Design."
        myTT.SetToolTip(Me, sTT)
    End Sub

    ''' <summary>
    ''' Pass and stage come from the name. With a name such as P1S2, the P1 prefix gives pass 1 and
    ''' the text from the fourth character gives stage 2. The combo index uses the name's last
    ''' character. Any error along the way jumps to Err_Catcher and is logged.
    ''' </summary>
    Private Sub cSmartStage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click
        Dim c As Control
        Dim cbo As ComboBox
        Dim gbA As GroupBox
        Dim V As Integer, Z As Short
        Dim rbx As RadioButton
        Dim T As TabPage
        Dim i As Integer
        Dim s As String
        s = ""
        'Okay, now we have two questions:
        '1.  Are we slecting the Stage on the current pass button?
        '2.  If not do we also a select, update the current pass button on grpCP.

        On Error GoTo Err_Catcher

        ' Recolours every sibling whose name starts with P1 or P2, including this stage, before
        ' this one is set to the active colour.
        For Each c In Parent.Controls
            'Change all of the other stage images on screen to InActiveColor
            If c.Name.StartsWith("P1") Or c.Name.StartsWith("P2") Then
                c.BackColor = cState.rgbInActiveColor
            End If
        Next

        BackColor = cState.rgbActiveColor
        bActive = True

        cState.sCurrentActiveStage = Name

        cState.bOkPassUpdate = True

        Focus()
        'Save the State information about the current Pass.
        If Name.StartsWith("P1") Then cState.nCurrentPass = 1 Else cState.nCurrentPass = 2


        'Save the Stage
        s = Name
        ' Substring(3) takes everything after the third character. A name shorter than three
        ' characters raises an error that is handled below.
        If IsNumeric(s.Substring(3)) Then
            cState.nCurrentStage = CShort(s.Substring(3))
        End If
        rbx = Nothing
        gbA = Nothing
        T = Nothing

        If Me.Parent Is Nothing Then Exit Sub


        ' Expects the stage to sit three levels below a TabPage. Any other container makes the
        ' cast fail and jumps to Err_Catcher.
        T = CType(Me.Parent.Parent.Parent, TabPage)
        
        For i = 0 To T.Controls.Count - 1
            If T.Controls(i).Name = "grpCP" Then
                gbA = CType(T.Controls(i), GroupBox)

                'Notice that we MUST change the underlying data structures
                'besides just changing the form controls
                Select Case cState.nCurrentPass
                    Case 1
                        For V = 0 To gbA.Controls.Count - 1
                            If gbA.Controls(V).Name = "rbCurrentPass1" Then
                                rbx = CType(gbA.Controls(V), RadioButton)
                                rbx.Checked = True
                                Exit For
                            End If
                        Next V
                    Case 2
                        For V = 0 To gbA.Controls.Count - 1
                            If gbA.Controls(V).Name = "rbCurrentPass2" Then
                                rbx = CType(gbA.Controls(V), RadioButton)
                                rbx.Checked = True
                                Exit For
                            End If
                        Next V

                End Select
                Exit For 'I would assume that the first GroupBox you find with this name is the one we want...

            End If
        Next i

        'Update the Stage In Current Pass combo box accordingly..
        'Done this way, our status may switch to "Redesign" in this procedure
        For i = 0 To T.Controls.Count - 1
            'Okay, now we know the GroupBox in which the Stage in Pass combo exists
            If T.Controls(i).Name = "grpStageConfig" Then
                gbA = CType(T.Controls(i), GroupBox)
                For V = 0 To gbA.Controls.Count - 1
                    If gbA.Controls(V).Name = "cboStageInPass" Then
                        cbo = CType(gbA.Controls(V), ComboBox)
                        'We have to set the current stage to something
                        Z = CShort(Val(Mid(Name, Len(Name))))
                        ' For a name ending in 2, Z is 2 and index 1 is selected. A non-digit
                        ' ending gives Z 0, which passes this test and sets index -1, clearing the
                        ' selection.
                        If cbo.Items.Count >= Z Then
                            cbo.SelectedIndex = Z - 1
                        End If
                        Exit For
                    End If 'It's our combo box
                Next V
            End If 'It's the Config GroupBox
        Next i

        'Update the element selected for this stage.  This also fixes a bug
        'that prevents the best results from being displayed...
        For V = 0 To gbA.Controls.Count - 1
            ' gbA here is grpStageConfig when that box was found, otherwise the grpCP box from the
            ' first loop. If neither exists, gbA is Nothing and the error goes to Err_Catcher.
            If gbA.Controls(V).Name = "cboElements" Then
                cbo = CType(gbA.Controls(V), ComboBox)
                ' FindStringExact returns -1 when no item matches, which clears the selection.
                cbo.SelectedIndex = cbo.FindStringExact(Me.sElement)
                Exit For
            End If
        Next V


        Exit Sub

Err_Catcher:

        EH.LogError(Err, "cSmartStage:Click")

    End Sub


    Private Sub cSmartStage_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Dim objGraphics As Graphics
        Dim pn As Pen, pn1 As Pen, pnD As Pen
        pnD = New Pen(Color.Blue, 2)
        pnD.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot
        pn1 = New Pen(Color.Black, 1)
        pn = New Pen(Color.Black, 2)
        objGraphics = e.Graphics

        ' Ordinary stages get a solid 2-pixel black border and internally staged ones a dotted
        ' blue border. Both then get a thin diagonal from bottom-left to top-right.
        If Not bHybrid Then
            objGraphics.DrawRectangle(pn, 0, 0, CInt(Me.Width - 1), CInt(Me.Height - 1))
        Else
            objGraphics.DrawRectangle(pnD, 0, 0, CInt(Me.Width - 1), CInt(Me.Height - 1))
        End If
        objGraphics.DrawLine(pn1, 0, CInt(Me.Height - 2), CInt(Me.Width), 0)
        pn1.Dispose()
        pn.Dispose()
        pnD.Dispose()
    End Sub

End Class
''' <summary>
''' A stream segment whose tooltip is its name. Only when built with bG True does it paint a
''' gradient; otherwise it keeps its plain background.
''' </summary>
Public Class cSmartStream
    Inherits Control

    Private bGradientOn As Boolean
    Private myTT As New ToolTip

    Public Sub New(ByVal s As String, ByVal nLeft As Short, ByVal nTop As Short, _
        ByVal nWidth As Short, ByVal nHeight As Short, ByVal bG As Boolean)
        Width = nWidth
        Height = nHeight
        Top = nTop
        Left = nLeft
        Name = s
        myTT.SetToolTip(Me, Name)
        bGradientOn = bG
    End Sub

    Private Sub cSmartStream_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        If bGradientOn Then
            Dim lngbrush As LinearGradientBrush
            Dim re As RectangleF
            Dim intFactors() As Single
            Dim intPositions() As Single
            re = New RectangleF(0, 0, CSng(Width), CSng(Height))
            lngbrush = New LinearGradientBrush(re, cState.rgbPermSplitStreamColor, cState.rgbPermStreamColor, LinearGradientMode.Horizontal)
            intFactors = New Single() {0.0, 0.5, 1.0}
            ' Factor 0.5 at position 0.8 puts the halfway colour 80% of the way across. The first
            ' four fifths therefore move only halfway from the split colour, and the last fifth
            ' completes the change to the permeate colour.
            intPositions = New Single() {0.0, 0.8, 1.0}
            Dim myBlend As New Blend
            myBlend.Factors = intFactors
            myBlend.Positions = intPositions
            lngbrush.Blend = myBlend
            e.Graphics.FillRectangle(lngbrush, re)
            lngbrush.Dispose()

        End If
    End Sub

End Class

Public Class cSmartValve
    Inherits Control

    Private Const Vsize As Integer = 6 'Vheight
    Private MyTT As New ToolTip

    Public Sub New(ByVal S As cSmartStream, ByVal sTT As String, ByVal sStageName As String)


        BackColor = Color.Blue
        ' Four times the stream's width and centred on it: a stream Left of 100 and Width of 4
        ' give Width 16 at Left 94. Top sits 2 pixels below the stream's top.
        Width = S.Width * 4
        Left = CInt(S.Left + (S.Width / 2) - (Width / 2))
        Height = Vsize
        Top = CInt(S.Top + 3 - 1)
        Name = sStageName & " Backpressure Valve"

        MyTT.SetToolTip(Me, sTT)
    End Sub

    Private Sub cSmartValve_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Dim objGraphics As Graphics
        Dim pn As Pen
        pn = New Pen(Color.Black, 1)
        objGraphics = e.Graphics
        ' The outline plus both diagonals draws an X inside the box.
        objGraphics.DrawRectangle(pn, 0, 0, CInt(Width - 1), CInt(Height - 1))
        objGraphics.DrawLine(pn, 0, CInt(Height - 2), Me.Width, 0)
        objGraphics.DrawLine(pn, 0, 0, Me.Width, CInt(Me.Height - 1))
        pn.Dispose()
    End Sub
End Class
