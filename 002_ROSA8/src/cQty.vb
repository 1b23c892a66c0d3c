Option Strict Off
Option Explicit On
''' <summary>
''' A quantity with its unit: Value is expressed in the unit named by Unit and indexed by
''' Unit_Index (the index cROSAMain.ConvertUnit takes). CV is the unit's conversion factor in the
''' unit lists, and ID is the row key in those lists.
''' </summary>
Public Class cQty
    Private mvarValue As Double
    Private mvarUnit As String
    Private mvarUnit_Index As Short
    Private mvarCV As Double
    Private mvarID As Integer

    Public Property Value() As Double
        Get
            Value = mvarValue
        End Get
        Set(ByVal Value As Double)
            mvarValue = Value
        End Set
    End Property

    Public Property Unit() As String
        Get
            Unit = mvarUnit
        End Get
        Set(ByVal Value As String)
            mvarUnit = Value
        End Set
    End Property

    Public Property Unit_Index() As Short
        Get
            Unit_Index = mvarUnit_Index
        End Get
        Set(ByVal Value As Short)
            mvarUnit_Index = Value
        End Set
    End Property

    Public Property CV() As Double
        Get
            CV = mvarCV
        End Get
        Set(ByVal Value As Double)
            mvarCV = Value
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

End Class
