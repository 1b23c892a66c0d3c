' Models a junction where two water streams merge into one. CalOutput weights each feed by its
' share of the combined flow and lets a temporary project item compute the mixture. It then copies
' that result into the out stream, restores the out stream's ID and sets its flow to the sum. The
' type and index properties record where each feed comes from and where the output goes, while pos
' and Coordinate hold lazily created rectangles. Errors are collected in RosaMain.EH.colMsg rather
' than shown.
Option Strict Off
Option Explicit On
Imports System.Data.OleDb
Imports System.Convert
Imports System
Imports System.Exception
Imports System.Math
Public Class cConvergence
    Private mvarOut_Stream As New cWater("cConvergence:Out_Stream")

    Private mvarFeed1_source_type As Short
    Private mvarFeed1_Stream As New cWater("cConvergence:Feed1")
    Private mvarFeed2_Stream As New cWater("cConvergence:Feed2")
    Private mvarFeed2_source_type As Short
    Private mvarOut_Destination_type As Short

    Private mvarFeed1_source_Idx As Short
    Private mvarFeed2_source_Idx As Short
    Private mvarOut_Destination_Idx As Short
    Private mvarPos As cRect
    Private mvarCoordinate As cRect
    Private mvarControl_ID As Integer
    Private mvarID As Short
    ''' <summary>
    ''' Both feed temperatures are zeroed when the object is built, while the out stream's
    ''' temperature is left as cWater sets it.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        mvarFeed1_Stream.Temperature.Value = 0
        mvarFeed2_Stream.Temperature.Value = 0
    End Sub
    Public Sub CalOutput(sFrom As String)
        'calculate outstream
        Dim nTotFlow As Double
        Dim nWater As Integer
        On Error GoTo L0
        ' The out stream is recreated if it was set to Nothing. A missing feed, however, ends the
        ' calculation silently and leaves the out stream unchanged.
        If mvarOut_Stream Is Nothing Then
            mvarOut_Stream = New cWater("cConvergence:CalOutput")

        End If
        If mvarFeed1_Stream Is Nothing Or mvarFeed2_Stream Is Nothing Then
            Exit Sub
        End If

        Dim c As New cROSAProjItem


        ' With flows 30 and 10, the total is 40 and the fractions are 0.75 and 0.25. At a total of
        ' 0, feed 1 keeps its previous fraction and feed 2 takes the remainder. The fractions are
        ' written onto the feed objects themselves, so they stay changed after the call.
        nTotFlow = mvarFeed1_Stream.Flow.Value + mvarFeed2_Stream.Flow.Value
        If nTotFlow <> 0 Then
            mvarFeed1_Stream.Feeding_Fraction = mvarFeed1_Stream.Flow.Value / nTotFlow
        End If
        mvarFeed2_Stream.Feeding_Fraction = 1 - mvarFeed1_Stream.Feeding_Fraction
        ' The feeds are added under keys "1" and "2" to a fresh project item, so each call mixes
        ' only these two.
        c.WaterFeeds.Add(mvarFeed1_Stream, "1")
        c.WaterFeeds.Add(mvarFeed2_Stream, "2")

        c.CalWaterMixture("cConvergence:CalOutput")
        ' The ID is saved and restored around the copy so the out stream keeps its own ID whatever
        ' CpWaterData writes. The flow is then set directly to the feed sum.
        nWater = mvarOut_Stream.ID
        c.CpWaterData(c.WaterFed, mvarOut_Stream, False)
        mvarOut_Stream.ID = nWater
        mvarOut_Stream.Flow.Value = nTotFlow


        Exit Sub
L0:
        ' Any error, including one from the mixture calculation, adds its description to the
        ' shared message collection and returns. Steps after the failing one are skipped.
        RosaMain.EH.colMsg.Add(Err.Description)

    End Sub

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


    Public Property Coordinate() As cRect
        Get
            If mvarCoordinate Is Nothing Then
                mvarCoordinate = New cRect
            End If
            Coordinate = mvarCoordinate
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


    Public Property Out_Destination_Idx() As Short
        Get
            Out_Destination_Idx = mvarOut_Destination_Idx
        End Get
        Set(value As Short)
            mvarOut_Destination_Idx = value
        End Set
    End Property

    Public Property Feed2_source_Idx() As Short
        Get
            Feed2_source_Idx = mvarFeed2_source_Idx
        End Get
        Set(value As Short)
            mvarFeed2_source_Idx = value
        End Set
    End Property


    Public Property Feed1_source_Idx() As Short
        Get
            Feed1_source_Idx = mvarFeed1_source_Idx
        End Get
        Set(value As Short)
            mvarFeed1_source_Idx = value
        End Set
    End Property


    Public Property Out_Destination_type() As Short
        Get
            Out_Destination_type = mvarOut_Destination_type
        End Get
        Set(value As Short)
            mvarOut_Destination_type = value
        End Set
    End Property


    Public Property Feed2_source_type() As Short
        Get
            Feed2_source_type = mvarFeed2_source_type
        End Get
        Set(value As Short)
            mvarFeed2_source_type = value
        End Set
    End Property

    Public Property Feed2_Stream() As cWater
        Get
            Feed2_Stream = mvarFeed2_Stream
        End Get
        Set(value As cWater)
            mvarFeed2_Stream = value
        End Set
    End Property

    Public Property Feed1_Stream() As cWater
        Get
            Feed1_Stream = mvarFeed1_Stream
        End Get
        Set(value As cWater)
            mvarFeed1_Stream = value
        End Set
    End Property


    Public Property Feed1_source_type() As Short
        Get
            Feed1_source_type = mvarFeed1_source_type
        End Get
        Set(value As Short)
            mvarFeed1_source_type = value
        End Set
    End Property

    Public Property Out_Stream() As cWater
        Get
            Return mvarOut_Stream
        End Get
        Set(value As cWater)
            mvarOut_Stream = value
        End Set
    End Property

End Class
