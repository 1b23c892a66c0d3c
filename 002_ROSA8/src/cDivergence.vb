' Models a point where one water stream splits into two outputs. It holds the feed and both out
' streams, together with the type and index pairs that record each stream's source or destination.
' It also carries an ID, a control ID and two rectangles for position. No flow is computed in this
' class; the streams and links are only stored and returned for other code to fill and read.
Option Strict Off
Option Explicit On
Imports System.Convert
Imports System.Exception
Imports System.Math
Imports System.text.RegularExpressions

Public Class cDivergence
    ''' <summary>
    ''' Each stream is created with the instance, passing a string that names this class and the
    ''' stream's role.
    ''' </summary>
    Private mvarFeed_Stream As New cWater("cDivergence:Feed_Stream")
    Private mvarOut1_Stream As New cWater("cDivergence:Out1_Stream")
    Private mvarOut2_Stream As New cWater("cDivergence:Out2_Stream")
    ''' <summary>
    ''' A type and an index together identify a connection. Each stream has one such pair, and both
    ''' values are plain Shorts with no range check.
    ''' </summary>
    Private mvarFeed_source_type As Short
    Private mvarFeed_source_Idx As Short
    Private mvarOut1_Destination_Idx As Short
    Private mvarOut2_Destination_Idx As Short
    Private mvarOut1_Destination_type As Short
    Private mvarOut2_Destination_type As Short
    Private mvarPos As cRect
    Private mvarCoordinate As cRect
    Private mvarControl_ID As Integer
    Private mvarID As Short

    Public Property ID() As Short
        Get
            ID = mvarID
        End Get
        Set(value As Short)
            mvarID = value
        End Set
    End Property


    Public Property Control_ID() As Integer
        Get
            Control_ID = mvarControl_ID
        End Get
        Set(value As Integer)
            mvarControl_ID = value
        End Set
    End Property


    ''' <summary>
    ''' Coordinate and pos create an empty rectangle on first read, and again after a Nothing set,
    ''' so callers always get an object.
    ''' </summary>
    Public Property Coordinate() As cRect
        Get
            If mvarCoordinate Is Nothing Then
                mvarCoordinate = New cRect
            End If
            Return mvarCoordinate
        End Get
        Set(value As cRect)
            mvarCoordinate = value

        End Set
    End Property


    Public Property pos() As cRect
        Get
            If mvarPos Is Nothing Then
                mvarPos = New cRect
            End If
            Return mvarPos
        End Get
        Set(value As cRect)
            mvarPos = value
        End Set
    End Property


    Public Property Out2_Destination_type() As Short
        Get
            Out2_Destination_type = mvarOut2_Destination_type
        End Get
        Set(value As Short)
            mvarOut2_Destination_type = value
        End Set
    End Property


    Public Property Out1_Destination_type() As Short
        Get
            Out1_Destination_type = mvarOut1_Destination_type
        End Get
        Set(value As Short)
            mvarOut1_Destination_type = value
        End Set
    End Property


    Public Property Out2_Destination_Idx() As Short
        Get
            Out2_Destination_Idx = mvarOut2_Destination_Idx
        End Get
        Set(value As Short)
            mvarOut2_Destination_Idx = value
        End Set
    End Property


    Public Property Out1_Destination_Idx() As Short
        Get
            Out1_Destination_Idx = mvarOut1_Destination_Idx
        End Get
        Set(value As Short)
            mvarOut1_Destination_Idx = value
        End Set
    End Property


    Public Property Feed_source_Idx() As Short
        Get
            Feed_source_Idx = mvarFeed_source_Idx
        End Get
        Set(value As Short)
            mvarFeed_source_Idx = value
        End Set
    End Property


    Public Property Feed_source_type() As Short
        Get
            Feed_source_type = mvarFeed_source_type
        End Get
        Set(value As Short)
            mvarFeed_source_type = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the rectangles, the stream getters return whatever was last set, so a Nothing
    ''' assigned here is handed back as Nothing.
    ''' </summary>
    Public Property Out2_Stream() As cWater
        Get
            Out2_Stream = mvarOut2_Stream
        End Get
        Set(value As cWater)
            mvarOut2_Stream = value
        End Set
    End Property

    Public Property Out1_Stream() As cWater
        Get
            Out1_Stream = mvarOut1_Stream
        End Get
        Set(value As cWater)
            mvarOut1_Stream = value
        End Set
    End Property


    ''' <summary>
    ''' Callers receive the stored object itself, so changes they make to the feed stream are seen
    ''' by this divergence.
    ''' </summary>
    Public Property feed_stream() As cWater
        Get
            feed_stream = mvarFeed_Stream
        End Get
        Set(value As cWater)
            mvarFeed_Stream = value
        End Set
    End Property

End Class
