' Stores a component's properties as plain get/set pairs with no validation. Only the WM quantity
' is an object, and it is created lazily.
Option Strict Off
Option Explicit On
Public Class cComponent

    'local variable(s) to hold property value(s)
    Private mvarC_Name As String 'local copy
    Private mvarCharge As Short 'local copy
    Private mvarWM As cQty 'local copy
    ''' <summary>
    ''' ID is a Short, unlike the Integer IDs in cBValue and cDesc, so values above 32767 do not
    ''' fit.
    ''' </summary>
    Private mvarID As Short 'local copy
    Private mvarDiffusionCnst As Double 'local copy
    Private mvarShort_Name As String 'local copy
    ''' <summary>
    ''' DataEntry starts at 1 rather than the Byte default of 0, so a new component reports 1 until
    ''' it is set.
    ''' </summary>
    Private mvarDataEntry As Byte = 1 'local copy

    Public Property DataEntry() As Byte
        Get
            DataEntry = mvarDataEntry
        End Get
        Set(value As Byte)
            mvarDataEntry = value
        End Set
    End Property


    Public Property Short_Name() As String
        Get
            Short_Name = mvarShort_Name
        End Get
        Set(value As String)
            mvarShort_Name = value
        End Set
    End Property


    Public Property DiffusionCnst() As Double
        Get
            DiffusionCnst = mvarDiffusionCnst
        End Get
        Set(value As Double)
            mvarDiffusionCnst = value
        End Set
    End Property


    Public Property ID() As Short
        Get
            ID = mvarID
        End Get
        Set(value As Short)
            mvarID = value
        End Set
    End Property

    Public Property WM() As cQty
        Get
            ' WM is not created with the instance. The first read creates an empty quantity, and a
            ' later Nothing set is likewise replaced on the next read.
            If mvarWM Is Nothing Then
                mvarWM = New cQty
            End If
            Return mvarWM
        End Get
        Set(value As cQty)
            mvarWM = value
        End Set
    End Property

    Public Property Charge() As Short
        Get
            Charge = mvarCharge
        End Get
        Set(value As Short)
            mvarCharge = value
        End Set
    End Property

    Public Property C_Name() As String
        Get
            C_Name = mvarC_Name
        End Get
        Set(value As String)
            mvarC_Name = value
        End Set
    End Property


End Class
