' Holds the settings for one chemical addition or side feed: the dosing chemical and amount, a pH,
' and a degas value with its option code. The two object properties create an empty instance on
' first read when none is set. The numeric ones simply default to zero.
Option Strict On
Option Explicit On 
Public Class cSideFeed
    'This describes any chemical addition or side feed
    Private mvarDosing_Amt As cQty
    Private mvarPH As Double
    Private mvarDegasData As Double
    Private mvarDegasOpt As Short

    Private mvarDosing_Chem As cDesc ' contains the name and formula of the side feed chemical


    Public Property Dosing_Chem() As cDesc
        Get
            ' Because of this check, a Nothing stored through the setter is replaced by a fresh
            ' empty object on the next read, so the getter never returns Nothing. Dosing_Amt
            ' follows the same rule.
            If mvarDosing_Chem Is Nothing Then
                mvarDosing_Chem = New cDesc
            End If
            Dosing_Chem = mvarDosing_Chem
        End Get
        Set(ByVal Value As cDesc)
            mvarDosing_Chem = Value
        End Set
    End Property
    Public Property PH() As Double
        Get
            PH = mvarPH
        End Get
        Set(ByVal Value As Double)
            mvarPH = Value
        End Set
    End Property
    Public Property DegasData() As Double
        Get
            DegasData = mvarDegasData
        End Get
        Set(ByVal Value As Double)
            mvarDegasData = Value
        End Set
    End Property
    Public Property DegasOption() As Short
        Get
            DegasOption = mvarDegasOpt
        End Get
        Set(ByVal Value As Short)
            mvarDegasOpt = Value
        End Set
    End Property
    Public Property Dosing_Amt() As cQty
        Get
            If mvarDosing_Amt Is Nothing Then
                mvarDosing_Amt = New cQty
            End If
            Dosing_Amt = mvarDosing_Amt
        End Get
        Set(ByVal Value As cQty)
            mvarDosing_Amt = Value
        End Set
    End Property
End Class
