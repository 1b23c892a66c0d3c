''' <summary>
''' Chains its elements in series. Element 1 takes the vessel feed, and each later element takes the
''' concentrate of the one before. The vessel permeate is the merge of every element's permeate.
''' </summary>
Public Class Pressure_Vessel

    Private mvarElement As New colElements

    Private mvarFeed_Stream As New Stream("Pressure_Vessel.Feed")
    Private mvarPermeate_Stream As New Stream("Pressure_Vessel.Permeate")
    Private mvarConcentrate_Stream As New Stream("Pressure_Vessel.Concentrate")
    Private mvarPermeatePressure As Double
    Private mvarStage As Integer

    Public ReadOnly Property Element() As colElements
        Get
            Element = mvarElement
        End Get
    End Property

    Public Property Feed_Stream() As Stream
        Get
            Feed_Stream = mvarFeed_Stream
        End Get

        Set(ByVal value As Stream)
            mvarFeed_Stream = value
        End Set
    End Property

    Public ReadOnly Property Permeate_Stream() As Stream
        Get
            Permeate_Stream = mvarPermeate_Stream
        End Get
    End Property

    Public Property Concentrate_Stream() As Stream
        Get
            Concentrate_Stream = mvarConcentrate_Stream
        End Get
        Set(ByVal value As Stream)
            mvarConcentrate_Stream = value
        End Set
    End Property

    Public Property PermeatePressure() As Double
        Get
            PermeatePressure = mvarPermeatePressure
        End Get
        Set(ByVal value As Double)
            mvarPermeatePressure = value
        End Set
    End Property

    Public WriteOnly Property StageNumber() As Integer
        Set(ByVal value As Integer)
            mvarStage = value
        End Set
    End Property


    ''' <summary>
    ''' Scales the split element's area and path length by the split fraction. With
    ''' dElementSplitPercent = 0.3, the "P1 S1" pass sees 30% of the element and the "P1 S2" pass
    ''' sees 70% of element 1, so the two passes add up to the whole element.
    ''' </summary>
    Private Sub ModifyConstructionData()

        'Temporarily change the construction data of the front element to account for the split flow.
        '   Call ResetConstructionData() to regain the original data.
        Dim CurET As ElementType

        If sCurrentStage = "P1 S1" Then
            ' Originals are saved on each pass from the element that pass modifies, so
            ' ResetConstructionData writes back that element's own values.
            dOriginalPathLength = mvarElement.Item(nElementWhichSplitOccurs).ElementType.Path_Length
            dOriginalEffSurfaceArea = mvarElement.Item(nElementWhichSplitOccurs).ElementType.Effective_Surface_Area

            'change the Effective Surface Area of the 1st Element
            '   ESA1e = ESA1e*Pe
            CurET = mvarElement.Item(nElementWhichSplitOccurs).ElementType
            CurET.Effective_Surface_Area = CurET.Effective_Surface_Area * dElementSplitPercent

            'change the PathLength of the 1st Element
            '   PL1e = PL1e*Pe
            CurET = mvarElement.Item(nElementWhichSplitOccurs).ElementType
            CurET.Path_Length = CurET.Path_Length * dElementSplitPercent
            bModifyP1S1 = True
        End If
        If sCurrentStage = "P1 S2" Then
            dOriginalPathLength = mvarElement.Item(1).ElementType.Path_Length
            dOriginalEffSurfaceArea = mvarElement.Item(1).ElementType.Effective_Surface_Area

            'change the Effective Surface Area of the 1st Element
            '   ESA1e = ESA1e*(1-Pe)
            CurET = mvarElement.Item(1).ElementType
            CurET.Effective_Surface_Area = CurET.Effective_Surface_Area * (1 - dElementSplitPercent)

            'change the PathLength of the 1st Element
            '   PL1e = PL1e*(1-Pe)
            CurET = mvarElement.Item(1).ElementType
            CurET.Path_Length = CurET.Path_Length * (1 - dElementSplitPercent)
            bModifyP1S2 = True
        End If

    End Sub
    ''' <summary>
    ''' Writes the values saved by ModifyConstructionData into element i's type. It must run after
    ''' each element calculation that used the scaled data, before the next element is calculated.
    ''' </summary>
    Private Sub ResetConstructionData(ByVal i As Integer)
        mvarElement.Item(i).ElementType.Path_Length = dOriginalPathLength
        mvarElement.Item(i).ElementType.Effective_Surface_Area = dOriginalEffSurfaceArea
    End Sub

    ''' <summary>
    ''' Returns 0 when every element is calculated. A nonzero code from element 1 stops the vessel.
    ''' From later elements, codes 3 and 4 are passed over and the remaining elements are still
    ''' calculated, while any other code is returned at once.
    ''' </summary>
    Public Function perform_calculations(ByRef ComplexCalc As Boolean) As Short

        Dim curElement As Short        ' Loop counter
        Dim Err2 As Short
        Dim ReturnError As Short
        Dim InitialStreamPressure As Double
        Dim LastCalculatedStreamPressure As Double
        Dim IsNegativeFlowCase As Boolean

        On Error GoTo HandlePerformCalculationsException

        nCurrentElement = 1
        mvarElement.Item(1).Feed_Stream = mvarFeed_Stream

        'Set initial total permeate pressure to the initial pressure at
        '   the inlet interconnector (similar to the feed block)
        InitialStreamPressure = mvarPermeate_Stream.Pressure
        LastCalculatedStreamPressure = InitialStreamPressure
        ' Even stage numbers accumulate interconnector pressures from element 1 forward; odd ones
        ' go from the last element backward. The DPconnector and DPFlow used here are the ones
        ' CalcPWTPressureDrops stored on the previous call, so the first call uses whatever the
        ' elements held before.
        IsNegativeFlowCase = (mvarStage Mod 2 = 0)

        'Calculate the pressure at each inlet interconnector and
        '   store that value in the permeate stream pressure of each element.
        If IsNegativeFlowCase Then
            For curElement = 1 To mvarElement.Count
                ' Each pressure is the previous one plus this element's connector drop, half its
                ' own tube drop and half its neighbour's. Example: start 10, each DPconnector 0.2,
                ' each DPFlow 1.0. Element 1 gets 10 + 0.2 + 0.5 = 10.7, and element 2 gets 10.7 +
                ' 0.2 + 0.5 + 0.5 = 11.9.
                mvarElement.Item(curElement).Permeate_Stream.Pressure = LastCalculatedStreamPressure + mvarElement.Item(curElement).DPconnector + mvarElement.Item(curElement).DPFlow / 2
                If curElement > 1 Then
                    mvarElement.Item(curElement).Permeate_Stream.Pressure = mvarElement.Item(curElement).Permeate_Stream.Pressure + mvarElement.Item(curElement - 1).DPFlow / 2
                End If
                LastCalculatedStreamPressure = mvarElement.Item(curElement).Permeate_Stream.Pressure
            Next
        Else
            For curElement = mvarElement.Count To 1 Step -1
                ' Same rule mirrored: the neighbour is the next element, and the last element,
                ' where accumulation starts, adds no neighbour half.
                mvarElement.Item(curElement).Permeate_Stream.Pressure = LastCalculatedStreamPressure + mvarElement.Item(curElement).DPconnector + mvarElement.Item(curElement).DPFlow / 2
                If curElement < mvarElement.Count Then
                    mvarElement.Item(curElement).Permeate_Stream.Pressure = mvarElement.Item(curElement).Permeate_Stream.Pressure + mvarElement.Item(curElement + 1).DPFlow / 2
                End If

                LastCalculatedStreamPressure = mvarElement.Item(curElement).Permeate_Stream.Pressure
            Next
        End If

        'Temporarily change the construction data of the front element to account for the split flow.
        '   Call ResetConstructionData() to regain the original data.
        If bPermeateSplit And nElementWhichSplitOccurs = 1 And sCurrentStage = "P1 S1" Then ModifyConstructionData()
        If bPermeateSplit And sCurrentStage = "P1 S2" Then ModifyConstructionData()

        ' Element 1 is run apart from the loop because its feed is the vessel feed, and because
        ' codes 3 and 4 from it end the vessel calculation with all flow sent to one side.
        ReturnError = mvarElement.Item(1).perform_calculations(ComplexCalc)

        'Reset Pressure Vessel Data so it is unaffected.
        If bPermeateSplit And nElementWhichSplitOccurs = 1 And sCurrentStage = "P1 S1" Then ResetConstructionData(1)
        'reset data modified in ModifyConstructionData()
        If bPermeateSplit And sCurrentStage = "P1 S2" Then ResetConstructionData(1)

        'Check for delta crossfow, flowrate, and concentration convergence
        If ReturnError <> ERRORCODE_NONE Then
            ' Code 3: nothing permeates and the whole feed leaves as concentrate. Code 4: the
            ' whole feed is counted as permeate and concentrate is zero.
            If ReturnError = ERRORCODE_NO_PERMEATE_STREAM Then
                'delta crossflow limit reached
                mvarPermeate_Stream.flow = 0
                mvarConcentrate_Stream.flow = mvarFeed_Stream.flow
            ElseIf ReturnError = ERRORCODE_NO_CONCENTRATE_STREAM Then
                'Cp pressure limit reached break out of PermCalc loop
                mvarPermeate_Stream.flow = mvarFeed_Stream.flow
                mvarConcentrate_Stream.flow = 0
            End If
            perform_calculations = ReturnError
            Exit Function
        End If

        'This line must happen before CalcPWTPressureDrops is called,
        '   as specific knowledge in the permeate is required in pressure drop calculations.
        mvarPermeate_Stream.copy_from(mvarElement.Item(1).Permeate_Stream, "PV.perform_calcs")

        'Calculate the pressure drops associated with the permeate flowing through
        '   the AR, PWT and inter/outter connector for the first element.
        curElement = 1
        ' In the even-stage case element 1 sits at the end where accumulation started, so it takes
        ' the adapter loss; otherwise the last element does, as set in the loop below.
        Call CalcPWTPressureDrops(mvarElement.Item(curElement), mvarPermeate_Stream, IsNegativeFlowCase)

        'Process the rest of the elements in the stage or pressure vessel
        For curElement = 2 To mvarElement.Count
            nCurrentElement = curElement
            ' Must be set before the element runs, which is why elements are calculated strictly
            ' in order.
            mvarElement.Item(curElement).Feed_Stream = mvarElement.Item(curElement - 1).Concentrate_Stream
            'Temporarily change the construction data of the specified element
            '   to account for the split flow. Call ResetConstructionData() to
            '   regain the original data.
            If bPermeateSplit And nElementWhichSplitOccurs = curElement And sCurrentStage = "P1 S1" Then ModifyConstructionData()

            ReturnError = mvarElement.Item(curElement).perform_calculations(ComplexCalc)

            'Reset Pressure Vessel Data so it is unaffected.
            If bPermeateSplit And nElementWhichSplitOccurs = curElement And sCurrentStage = "P1 S1" Then ResetConstructionData(curElement)

            'Check for delta crossfow, flowrate, and concentration convergence
            If Not ReturnError = ERRORCODE_NONE And Not ReturnError = ERRORCODE_NO_PERMEATE_STREAM And Not ReturnError = ERRORCODE_NO_CONCENTRATE_STREAM Then
                Err2 = ReturnError

                'errors 3 and 4 are not returned here
                If Not ReturnError = ERRORCODE_NO_PERMEATE_STREAM And Not ReturnError = ERRORCODE_NO_CONCENTRATE_STREAM Then
                    perform_calculations = Err2
                    Exit Function
                End If
            End If

            'Adds the permeate coming out of the newly calculated element (curElement) to the total permeate
            '   out of the stage or pressure vessel.
            mvarPermeate_Stream.merge_streams(mvarPermeate_Stream, mvarElement.Item(curElement).Permeate_Stream)

            'Calculate the pressure drops associated with each element
            Call CalcPWTPressureDrops(mvarElement.Item(curElement), mvarPermeate_Stream, (curElement = mvarElement.Count And Not IsNegativeFlowCase))

        Next curElement

        ' copy_from took element 1's accumulated pressure. Restoring the inlet value makes the
        ' next call start its accumulation from the same base rather than from an element's
        ' pressure.
        mvarPermeate_Stream.Pressure = InitialStreamPressure

        'The final concentrate for the stage or pressure vessel comes from Concentrate of the final element
        mvarConcentrate_Stream = mvarElement.Item(Element.Count).Concentrate_Stream

        perform_calculations = ERRORCODE_NONE   'converge
        Exit Function

HandlePerformCalculationsException:
        EH.colMsg.Add("*Exception in Pressure_Vessel:perform_calculations: " & Err.Description)
        perform_calculations = -1

    End Function
    'These pressure drops are for the permeate stream and only need to be calculated after the permeate stream
    '   for the element is combined with the permeate streams from previous elements, which occurs within the
    '   PV:perform_calculations call (not within an element), hence the need for a separate function.
    Private Sub CalcPWTPressureDrops(ByRef CurElement As Element, ByRef CurPermeate As Stream, ByRef IsLastElement As Boolean)
        'SUB-PURPOSE: This function calculates the pressure drop in the AR, PWT, and
        '   inter-connector for the permeate for an individual element. It is called
        '   after the Permeate from that element has been merged with other elements
        '   within the same stage or pressure vessel.

        Dim dPWTDiam As Double, dPWTLength As Double
        Dim dInterConnDiam As Double, dInterConnLength As Double
        Dim dAdapterDiam As Double, dAdapterLength As Double
        Dim dOutletDiam As Double, dLengthFactor As Double
        Dim dPermFlow As Double, dElementFlow As Double
        Dim dVelocity As Double, dReynolds As Double, dFrictionFactor As Double
        Dim dFrictionLoss As Double, dUpstreamVelocity As Double, dAddedVelocity As Double
        Dim dVelocityHead As Double

        ' A zero diameter or a negative flow yields Infinity or NaN rather than an error, since
        ' Double division and Math.Log do not raise. Such values are stored in DPFlow and
        ' DPconnector, not caught here.
        On Error GoTo HandleErrorCalcPWTPressureDrops

        'If the length factor is zero, the pressure drops are zero.
        If CurElement.ElementType.AvgLengthFactor = 0 Then
            ' Both results are cleared so values from an earlier call are not reused.
            CurElement.DPFlow = 0  'total pressure drop
            CurElement.DPconnector = 0     'total connector drop
            Exit Sub
        End If

        'Element dimensions in inches
        dPWTDiam = CurElement.ElementType.PWTID
        dPWTLength = CurElement.ElementType.PWTLength
        dInterConnDiam = CurElement.ElementType.InterConnID
        dInterConnLength = CurElement.ElementType.InterConnLength
        dAdapterDiam = CurElement.ElementType.AdapterID
        dAdapterLength = CurElement.ElementType.AdapterLength
        dOutletDiam = CurElement.ElementType.PermOutletID
        dLengthFactor = CurElement.ElementType.AvgLengthFactor

        'Convert flows from gpd
        dPermFlow = CurPermeate.flow / 448.83114
        dElementFlow = CurElement.Permeate_Stream.flow / 448.83114

        'Friction loss along the permeate water tube
        dVelocity = dLengthFactor * (2 * dPermFlow - dElementFlow) / (0.7853981633974475 * (dPWTDiam / 12) ^ 2)
        dReynolds = dVelocity * 62.4 * (dPWTDiam / 12) / 0.00067197
        ' Math.Log(x) / Math.Log(10) is log10. At zero flow log10 is negative infinity and the
        ' friction factor comes out 0, not an error.
        dFrictionFactor = 1 / (1.82 * (Math.Log(dReynolds) / Math.Log(10)) - 1.64) ^ 2
        dFrictionLoss = 31.2 * dVelocity ^ 2 * dFrictionFactor * (dPWTLength / 12) / (dPWTDiam / 12) / 4651.2
        CurElement.DPFlow = dFrictionLoss

        'Momentum loss from the permeate added along the tube
        dUpstreamVelocity = (dPermFlow - dElementFlow) / (0.7853981633974475 * (dPWTDiam / 12) ^ 2)
        dAddedVelocity = dElementFlow / (0.7853981633974475 * (dPWTDiam / 12) ^ 2)
        ' Momentum term for permeate joining along the tube; it is zero when the element adds no
        ' permeate.
        dFrictionLoss = 124.8 * (dUpstreamVelocity * dAddedVelocity + dAddedVelocity * dAddedVelocity / 2) / 4651.2
        CurElement.DPFlow = CurElement.DPFlow + dFrictionLoss

        'Connector loss: through the adapter for the last element, the interconnector otherwise
        If IsLastElement Then
            ' Connector velocity uses the full merged permeate flow, not the averaged tube flow.
            dVelocity = dPermFlow / (0.7853981633974475 * (dAdapterDiam / 12) ^ 2)
            dReynolds = dVelocity * 62.4 * (dAdapterDiam / 12) / 0.00067197
        Else
            dVelocity = dPermFlow / (0.7853981633974475 * (dInterConnDiam / 12) ^ 2)
            dReynolds = dVelocity * 62.4 * (dInterConnDiam / 12) / 0.00067197
        End If
        dFrictionFactor = 1 / (1.82 * (Math.Log(dReynolds) / Math.Log(10)) - 1.64) ^ 2
        dVelocityHead = 31.2 * dVelocity ^ 2 / 4651.2
        If IsLastElement Then
            ' The adapter term ends with an expansion to the outlet diameter. The interconnector
            ' uses the tube diameter on both sides, so its last term repeats the contraction
            ' ratio.
            dFrictionLoss = dVelocityHead * (dFrictionFactor * dAdapterLength / dAdapterDiam + 0.5 * (1 - (dAdapterDiam / dPWTDiam) ^ 2) + (1 - (dAdapterDiam / dOutletDiam) ^ 2) ^ 2)
        Else
            dFrictionLoss = dVelocityHead * (dFrictionFactor * dInterConnLength / dInterConnDiam + 0.5 * (1 - (dInterConnDiam / dPWTDiam) ^ 2) + (1 - (dInterConnDiam / dPWTDiam) ^ 2) ^ 2)
        End If

        'Set the total connector drop
        CurElement.DPconnector = dFrictionLoss

        Exit Sub

HandleErrorCalcPWTPressureDrops:
        EH.colMsg.Add("*Exception in Pressure_Vessel:CalcPWTPressureDrops: " & Err.Description)
    End Sub
End Class
