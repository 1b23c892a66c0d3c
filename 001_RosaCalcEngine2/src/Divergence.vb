''' <summary>
''' Splits Feed into OutFlow1 and OutFlow2 of the feed's composition, temperature, pH and
''' pressure: OutFlow2 gets FixedFlow and OutFlow1 the rest.
''' </summary>
Public Class Divergence
    Private mvarID As String
    Private mvarFeed As Stream
    Private mvarOutFlow1 As Stream
    Private mvarOutFlow2 As Stream
    Private mvarFixedFlow As Double
    Private mvarCalcFlag As Integer = 0

    ''' <summary>
    ''' A negative FixedFlow counts as 0. When the feed carries less than FixedFlow, all of it goes
    ''' to OutFlow2, OutFlow1 gets none and ERRORCODE_INSUFFICIENT_FLOW_THROUGH_DIVERGENCE is
    ''' returned.
    ''' </summary>
    Public Function perform_calculations() As Short
        On Error GoTo ErrHandler
        Dim dFixed As Double = mvarFixedFlow
        If dFixed < 0 Then dFixed = 0
        mvarOutFlow1.copy_from(mvarFeed, "Divergence.perform_calcs")
        mvarOutFlow2.copy_from(mvarFeed, "Divergence.perform_calcs")
        If mvarFeed.flow < dFixed Then
            mvarOutFlow1.flow = 0
            perform_calculations = ERRORCODE_INSUFFICIENT_FLOW_THROUGH_DIVERGENCE
        Else
            mvarOutFlow2.flow = dFixed
            mvarOutFlow1.flow = mvarFeed.flow - dFixed
            perform_calculations = ERRORCODE_NONE
        End If
        Exit Function
ErrHandler:
        EH.colMsg.Add("*Exception in Divergence:perform_calculations: " & Err.Description)
    End Function

    Public Property ID() As String
        Get
            ID = mvarID
        End Get
        Set(ByVal Value As String)
            mvarID = Value
        End Set
    End Property

    Public Property Feed() As Stream
        Get
            Feed = mvarFeed
        End Get
        Set(ByVal Value As Stream)
            mvarFeed = Value
        End Set
    End Property

    Public Property OutFlow1() As Stream
        Get
            OutFlow1 = mvarOutFlow1
        End Get
        Set(ByVal Value As Stream)
            mvarOutFlow1 = Value
        End Set
    End Property

    Public Property OutFlow2() As Stream
        Get
            OutFlow2 = mvarOutFlow2
        End Get
        Set(ByVal Value As Stream)
            mvarOutFlow2 = Value
        End Set
    End Property

    Public Property FixedFlow() As Double
        Get
            FixedFlow = mvarFixedFlow
        End Get
        Set(ByVal Value As Double)
            mvarFixedFlow = Value
        End Set
    End Property

    Public Property CalcFlag() As Integer
        Get
            CalcFlag = mvarCalcFlag
        End Get
        Set(ByVal Value As Integer)
            mvarCalcFlag = Value
        End Set
    End Property
End Class
