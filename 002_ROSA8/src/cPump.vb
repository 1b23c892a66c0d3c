Option Strict Off
Option Explicit On
''' <summary>
''' A pump: the pass feed pump (cSystemPass.Pump) or a stage booster (cStage.BoosterPump).
''' Efficiency is a fraction (0.8 = 80 %). The quantities and the drawing position are
''' created when first read.
''' </summary>
Public Class cPump
    ''' <summary>
    ''' ID is a Short, so it holds values only up to 32767, unlike the Integer IDs of cPV and
    ''' cMembrane.
    ''' </summary>
    Private mvarID As Short
    ''' <summary>
    ''' Stored exactly as given, with no range check, and reads 0 until set.
    ''' </summary>
    Private mvarEfficiency As Double
    Private mvarPressure As cQty
    Private mvarSet_Point As cQty
    Private mvarPumpPower As cQty
    Private mvarpos As cRect

    Public Property ID() As Short
        Get
            ID = mvarID
        End Get
        Set(ByVal Value As Short)
            mvarID = Value
        End Set
    End Property

    Public Property Efficiency() As Double
        Get
            Efficiency = mvarEfficiency
        End Get
        Set(ByVal Value As Double)
            mvarEfficiency = Value
        End Set
    End Property

    Public ReadOnly Property Pressure() As cQty
        Get
            ' Pressure, Set_Point and PumpPower have no setters. Each is created on first read as
            ' a new cQty (Value 0, Unit_Index 0) and then filled in place, and later reads return
            ' that same object.
            If mvarPressure Is Nothing Then
                mvarPressure = New cQty
            End If
            Pressure = mvarPressure
        End Get
    End Property

    Public ReadOnly Property Set_Point() As cQty
        Get
            If mvarSet_Point Is Nothing Then
                mvarSet_Point = New cQty
            End If
            Set_Point = mvarSet_Point
        End Get
    End Property

    Public ReadOnly Property PumpPower() As cQty
        Get
            If mvarPumpPower Is Nothing Then
                mvarPumpPower = New cQty
            End If
            PumpPower = mvarPumpPower
        End Get
    End Property

    Public ReadOnly Property pos() As cRect
        Get
            ' Unlike cPV.pos, this position is read-only and created on first read, so a caller
            ' never sees Nothing here.
            If mvarpos Is Nothing Then
                mvarpos = New cRect
            End If
            pos = mvarpos
        End Get
    End Property

End Class
