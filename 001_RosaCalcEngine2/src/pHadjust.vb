Option Strict On
Option Explicit On
Friend Class pHadjust
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''
    ''' Class: pHadjust
    ''' =================
    '''
    ''' PURPOSE
    ''' Simulates a chemical dosing point where pH is adjusted
    ''' BRIEF DESCRIPTION
    ''' 1. User optionally sets the working feed stream
    ''' 2, User sends flow to the Calc sub
    '''
    ''' INPUT
    ''' 1. mvarFeed: a Stream object: Object to work with
    '''
    ''' OUTPUT
    ''' OUTPUT: OutFlow, a stream object
    '''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '
    ' Change Log:
    '   25 jan 2001
    '   Revamped the class to include degas
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private mvarFeed As Stream
    Private mvarOutFlow As Stream
    Private mvarpH As Double
    Private mvarDosingChem As String
    Private mvarDosingAmount As Double
    Private mvarID As String
    Private mvarCalcFlag As Integer = 0
    ''' <summary>
    ''' A value of 0 or less skips degassing. 2 selects compounded degassing, and any other positive
    ''' value selects plain degassing.
    ''' </summary>
    Private mvarDegasType As Short
    Private mvarDegasAmount As Double

    ''' Calculates the properties of the stream after passing through the dosing point.
    ''' The outflow stream object is populated from the feed streeam object
    ''' When NaOH is dosed together with degasification, degasification is performed first,
    ''' otherwise chemical dosing is performed first.
    Public Function perform_calculations() As Short
        Dim ErrorCode As Short
        Dim bCompounded As Boolean
        On Error GoTo ErrHandler
        ' pH adjustment
        mvarOutFlow.copy_from(mvarFeed, "pHadjust.perform_calcs")
        ' Degassing runs before dosing only for NaOH with a pH target and degassing requested;
        ' every other combination doses first. A pH of 0 or less means no pH adjustment.
        If mvarDosingChem = "NaOH" And mvarpH > 0 And mvarDegasType > 0 Then
            If mvarDegasType > 0 Then
                bCompounded = (mvarDegasType = 2)
                mvarOutFlow.Degasify(bCompounded, mvarDegasAmount, "pHadjust:perform_calculations")
            End If
            If mvarpH > 0 Then mvarOutFlow.AdjustpH(mvarpH, mvarDosingChem, mvarDosingAmount)
        Else
            If mvarpH > 0 Then mvarOutFlow.AdjustpH(mvarpH, mvarDosingChem, mvarDosingAmount)
            If mvarDegasType > 0 Then
                bCompounded = (mvarDegasType = 2)
                mvarOutFlow.Degasify(bCompounded, mvarDegasAmount, "pHadjust:perform_calculations")
            End If
        End If


ExitHere:
        Exit Function
ErrHandler:
        ' Errors are only recorded in EH.colMsg and are not rethrown. The return value is 0 either
        ' way, so callers must check the message list.
        BasRosaCal.EH.colMsg.Add("pHadjust:perform_calculations: " & Err.Description)
        GoTo ExitHere
    End Function

    Public Property ID() As [String]
        Get
            ID = mvarID
        End Get
        Set(ByVal Value As [String])
            mvarID = Value
        End Set
    End Property

    Public Property OutFlow() As Stream
        Get
            OutFlow = mvarOutFlow
        End Get
        Set(ByVal Value As Stream)
            mvarOutFlow = Value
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

    Public Property CalcFlag() As Integer
        Get
            CalcFlag = mvarCalcFlag
        End Get
        Set(ByVal Value As Integer)

            mvarCalcFlag = Value

        End Set
    End Property

    Public Property DosingChem() As String
        Get
            DosingChem = mvarDosingChem
        End Get
        Set(ByVal value As String)
            mvarDosingChem = value
        End Set
    End Property

    Public Property pH() As Double
        Get
            pH = mvarpH
        End Get
        Set(value As Double)
            mvarpH = value
        End Set
    End Property

    Public Property DosingAmount() As Double
        Get
            DosingAmount = mvarDosingAmount
        End Get
        Set(value As Double)
            mvarDosingAmount = value
        End Set
    End Property

    Public Property DegasAmount() As Double
        Get
            DegasAmount = mvarDegasAmount
        End Get
        Set(value As Double)
            mvarDegasAmount = value
        End Set
    End Property

    Public Property DegasType() As Short
        Get
            DegasType = mvarDegasType
        End Get
        Set(ByVal value As Short)
            mvarDegasType = value
        End Set
    End Property
End Class
