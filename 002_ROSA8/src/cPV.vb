Option Strict Off
Option Explicit On
''' <summary>
''' A pressure vessel of a stage: its elements and its feed, permeate and concentrate streams,
''' created when first read.
''' </summary>
Public Class cPV
    ''' <summary>
    ''' Identifier of the vessel. Control_ID is a separate integer, and neither value is checked
    ''' against the other.
    ''' </summary>
    Private mvarID As Integer
    Private mvarPV_Name As String
    ''' <summary>
    ''' Num_Elements is a stored count only. Nothing here keeps it equal to the number of items in
    ''' Elements, so code that adds or removes elements must update it separately.
    ''' </summary>
    Private mvarNum_Elements As Short
    Private mvarControl_ID As Integer
    ''' <summary>
    ''' pos and Coordinate are not created on first read, unlike Elements and the streams. They stay
    ''' Nothing until assigned, so callers must check before using them.
    ''' </summary>
    Private mvarpos As cRect
    Private mvarCoordinate As cRect
    Private mvarElements As colElements
    Private mvarfeed_stream As cWater
    Private mvarpermeate_stream As cWater
    Private mvarConcentrate_Stream As cWater

    Public Property ID() As Integer
        Get
            ID = mvarID
        End Get
        Set(ByVal Value As Integer)
            mvarID = Value
        End Set
    End Property

    Public Property PV_Name() As String
        Get
            PV_Name = mvarPV_Name
        End Get
        Set(ByVal Value As String)
            mvarPV_Name = Value
        End Set
    End Property

    Public Property Num_Elements() As Short
        Get
            Num_Elements = mvarNum_Elements
        End Get
        Set(ByVal Value As Short)
            mvarNum_Elements = Value
        End Set
    End Property

    Public Property Control_ID() As Integer
        Get
            Control_ID = mvarControl_ID
        End Get
        Set(ByVal Value As Integer)
            mvarControl_ID = Value
        End Set
    End Property

    Public Property pos() As cRect
        Get
            pos = mvarpos
        End Get
        Set(ByVal Value As cRect)
            mvarpos = Value
        End Set
    End Property

    Public Property Coordinate() As cRect
        Get
            Coordinate = mvarCoordinate
        End Get
        Set(ByVal Value As cRect)
            mvarCoordinate = Value
        End Set
    End Property

    Public ReadOnly Property Elements() As colElements
        Get
            ' Elements has no setter, so the collection created here stays the same object for the
            ' life of the vessel. Callers add to it rather than replace it.
            If mvarElements Is Nothing Then
                mvarElements = New colElements
            End If
            Elements = mvarElements
        End Get
    End Property

    Public Property feed_stream() As cWater
        Get
            If mvarfeed_stream Is Nothing Then
                ' Each stream gets its own cWater when first read. Feed, permeate and concentrate
                ' therefore never share an object unless a setter assigns the same one to two of
                ' them.
                mvarfeed_stream = New cWater("cPV:feed_stream")
            End If
            feed_stream = mvarfeed_stream
        End Get
        Set(ByVal Value As cWater)
            ' Assigning Nothing makes the next read build a fresh stream, and any data held by the
            ' old one is dropped from this vessel.
            mvarfeed_stream = Value
        End Set
    End Property

    Public Property permeate_stream() As cWater
        Get
            If mvarpermeate_stream Is Nothing Then
                mvarpermeate_stream = New cWater("cPV:permeate_stream")
            End If
            permeate_stream = mvarpermeate_stream
        End Get
        Set(ByVal Value As cWater)
            mvarpermeate_stream = Value
        End Set
    End Property

    Public Property Concentrate_Stream() As cWater
        Get
            If mvarConcentrate_Stream Is Nothing Then
                mvarConcentrate_Stream = New cWater("cPV:Concentrate_Stream")
            End If
            Concentrate_Stream = mvarConcentrate_Stream
        End Get
        Set(ByVal Value As cWater)
            mvarConcentrate_Stream = Value
        End Set
    End Property

End Class
