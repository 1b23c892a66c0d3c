' Models one whole system for the GUI. It holds the feed, permeate and concentrate water streams,
' the passes, and the convergence and divergence collections that join streams to passes. It also
' holds drawing geometry for the system, tank and softener, plus settings such as recovery,
' permeate blending, boron values and EnablePWTdP. Almost every member is a plain get/set over a
' private field. The constructor creates the three streams, while the collections, rectangle,
' tank, softener and blend flow are created at declaration. Recovery is the one derived value: it
' is computed on first read from the permeate and feed flows and then kept.
Option Strict Off
Option Explicit On


Public Class cROSASys
    Private mvarPasses As New colSysPasses
    'Water Characteristics
    Private mvarFeed_Stream As cWater
    Private mvarPermeate_Stream As cWater
    Private mvarConcentrate_Stream As cWater

    'These arrays control streams that converge & diverge from/to Passes
    Private mvarConvergences As New colConvergences
    Private mvarDivergences As New colDivergences

    'System scaling properties
    Private mvarSysRect As New cRect 'Holds the calculated coordinates of the system
    Private mvarWaterTank As New cTank
    Private mvarSoftener As New cSoftener

    ''' <summary>
    ''' Zero or less means not yet known, and the Recovery getter then tries to compute it. Any
    ''' positive value, whether set or computed, is returned unchanged from then on.
    ''' </summary>
    Private mvarRecovery As Double
    Private mvarID As Integer
    Private mvarSName As String
    Private mvarDescription As String
    Private mvarBlendPermeate As Boolean
    ''' <summary>
    ''' Created at declaration, so reading BlendPermeateFlow yields an object even while
    ''' bBlendPermeate is False, unless a caller stores Nothing.
    ''' </summary>
    Private mvarBlendPermeateFlow As New cQty

    Private mvarEnablePWTdP As Boolean
    Private mvarFeedBoron As Double
    Private mvarPermBoron As Double
    Public Property Description() As String
        Get
            Description = mvarDescription
        End Get
        Set(ByVal Value As String)
            mvarDescription = Value
        End Set
    End Property


    Public Property SName() As String
        Get
            SName = mvarSName
        End Get
        Set(ByVal Value As String)
            mvarSName = Value
        End Set
    End Property

    Public Property ID() As Integer
        Get
            ID = mvarID
        End Get
        Set(ByVal Value As Integer)
            mvarID = Value
        End Set
    End Property

    Public Property Recovery() As Double
        Get
            'If the recovery is not already set and we have
            'everything we need to calculate, then calculate it
            If mvarRecovery <= 0 Then
                ' Both streams must exist and the feed flow must be positive. Otherwise the stored
                ' value, zero or negative, is returned as it is.
                If Not mvarPermeate_Stream Is Nothing And Not mvarFeed_Stream Is Nothing Then
                    'Avoid dividing by zero...
                    If mvarFeed_Stream.Flow.Value > 0 Then
                        ' Worked example: a permeate flow of 75 and a feed flow of 100 give 0.75.
                        ' That value is stored, so later flow changes are not reflected until the
                        ' setter writes zero or a negative value.
                        mvarRecovery = mvarPermeate_Stream.Flow.Value / mvarFeed_Stream.Flow.Value
                    End If
                End If
            End If
            Recovery = mvarRecovery
        End Get
        Set(ByVal Value As Double)
            mvarRecovery = Value
        End Set
    End Property

    Public Property Softener() As cSoftener
        Get
            Softener = mvarSoftener
        End Get
        Set(ByVal Value As cSoftener)
            mvarSoftener = Value
        End Set
    End Property

    Public Property WaterTank() As cTank
        Get
            WaterTank = mvarWaterTank
        End Get
        Set(ByVal Value As cTank)
            mvarWaterTank = Value
        End Set
    End Property

    Public Property SysRect() As cRect
        Get
            'This avoids setting the system backgound to the light
            'blue color, which needs updating.  If the properties
            'haven't been initialized yet, initialize them
            If mvarSysRect Is Nothing Then
                ' Re-creates the rectangle on read if a caller stored Nothing, so the getter never
                ' returns Nothing.
                mvarSysRect = New cRect
            End If
            SysRect = mvarSysRect
        End Get
        Set(ByVal Value As cRect)
            mvarSysRect = Value
        End Set
    End Property


    Public Property Divergences() As colDivergences
        Get
            Divergences = mvarDivergences
        End Get
        Set(ByVal Value As colDivergences)
            mvarDivergences = Value
        End Set
    End Property
    Public Property Convergences() As colConvergences
        Get
            Convergences = mvarConvergences
        End Get
        Set(ByVal Value As colConvergences)
            mvarConvergences = Value
        End Set
    End Property

    Public Property Concentrate_Stream() As cWater
        Get
            Concentrate_Stream = mvarConcentrate_Stream
        End Get
        Set(ByVal Value As cWater)
            mvarConcentrate_Stream = Value
        End Set
    End Property

    Public Property permeate_stream() As cWater
        Get
            permeate_stream = mvarPermeate_Stream
        End Get
        Set(ByVal Value As cWater)
            mvarPermeate_Stream = Value
        End Set
    End Property

    Public Property feed_stream() As cWater
        Get
            feed_stream = mvarFeed_Stream

        End Get
        Set(ByVal Value As cWater)
            mvarFeed_Stream = Value
        End Set : End Property
    ''' <summary>
    ''' Assigns through the property setters, giving each cWater a label string that names its role
    ''' in the system.
    ''' </summary>
    Sub New()
        feed_stream = New cWater("cRosaSys:Feed_Stream")
        permeate_stream = New cWater("cRosaSys:Permeate_Stream")
        Concentrate_Stream = New cWater("cRosaSys:Concentrate_Stream")
    End Sub
    Public Property Passes() As colSysPasses
        Get
            Passes = mvarPasses
        End Get
        Set(ByVal Value As colSysPasses)
            mvarPasses = Value
        End Set
    End Property

    Public Property bBlendPermeate() As Boolean
        Get
            bBlendPermeate = mvarBlendPermeate
        End Get
        Set(ByVal Value As Boolean)
            mvarBlendPermeate = Value
        End Set
    End Property

    Public Property BlendPermeateFlow() As cQty
        Get
            BlendPermeateFlow = mvarBlendPermeateFlow
        End Get
        Set(ByVal Value As cQty)
            mvarBlendPermeateFlow = Value
        End Set
    End Property
    Public Property EnablePWTdP() As Boolean
        Get
            EnablePWTdP = mvarEnablePWTdP
        End Get
        Set(ByVal Value As Boolean)
            mvarEnablePWTdP = Value
        End Set
    End Property
    Public Property PermeateBoron() As Double
        Get
            PermeateBoron = mvarPermBoron
        End Get
        Set(value As Double)
            mvarPermBoron = value
        End Set
    End Property
    Public Property FeedBoron() As Double
        Get
            FeedBoron = mvarFeedBoron
        End Get
        Set(value As Double)
            mvarFeedBoron = value
        End Set
    End Property
End Class
