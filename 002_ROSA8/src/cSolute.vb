Option Strict Off
Option Explicit On
''' <summary>
''' One solute in a water analysis. The concentration and component getters create an empty object
''' when the field is Nothing, so callers never receive Nothing. The two factors default to 0 until
''' set.
''' </summary>
Public Class cSolute
    Private mvarID As Short
    ''' <summary>
    ''' Unlike the three cQty fields, this one is created with the object, so it exists before any
    ''' read; the getter still checks for Nothing because the setter accepts Nothing.
    ''' </summary>
    Private mvarComponent As New cComponent
    ''' <summary>
    ''' The getter fills this on first read; a Nothing assigned through the setter is replaced by a
    ''' fresh empty cQty on the next read.
    ''' </summary>
    Private mvarConcentration As cQty
    Private mvarIon_Strength_Factor As Double
    Private mvarCACO3_Factor As Double
    Private mvarBalance_Conc As cQty
    Private mvarEquiv_Conc As cQty

    ''' <summary>
    ''' Stored as Short, so IDs are limited to 32767.
    ''' </summary>
    Public Property ID() As Short
        Get
            ID = mvarID
        End Get
        Set(ByVal Value As Short)
            mvarID = Value
        End Set
    End Property
    Public Property Equiv_Conc() As cQty
        Get
            If mvarEquiv_Conc Is Nothing Then
                ' The new object is kept in the field, so later reads return the same instance and
                ' edits made through it persist.
                mvarEquiv_Conc = New cQty
            End If
            Equiv_Conc = mvarEquiv_Conc
        End Get
        Set(ByVal Value As cQty)
            ' The caller's reference is stored, not copied, so later changes the caller makes to
            ' that cQty show here too.
            mvarEquiv_Conc = Value
        End Set
    End Property

    Public Property Balance_Conc() As cQty
        Get
            If mvarBalance_Conc Is Nothing Then
                mvarBalance_Conc = New cQty
            End If
            Balance_Conc = mvarBalance_Conc
        End Get
        Set(ByVal Value As cQty)
            mvarBalance_Conc = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored exactly as given, with no range check and no relation to the concentrations.
    ''' </summary>
    Public Property CACO3_Factor() As Double
        Get
            CACO3_Factor = mvarCACO3_Factor
        End Get
        Set(ByVal Value As Double)
            mvarCACO3_Factor = Value
        End Set
    End Property

    Public Property Ion_Strength_Factor() As Double
        Get
            Ion_Strength_Factor = mvarIon_Strength_Factor
        End Get
        Set(ByVal Value As Double)
            mvarIon_Strength_Factor = Value
        End Set
    End Property

    Public Property Concentration() As cQty
        Get
            If mvarConcentration Is Nothing Then
                mvarConcentration = New cQty
            End If
            Concentration = mvarConcentration
        End Get
        Set(ByVal Value As cQty)
            mvarConcentration = Value
        End Set
    End Property

    Public Property Component() As cComponent
        Get
            ' Reached only after Nothing was assigned, since the field starts with an instance.
            If mvarComponent Is Nothing Then
                mvarComponent = New cComponent
            End If
            Component = mvarComponent
        End Get
        Set(ByVal Value As cComponent)
            mvarComponent = Value
        End Set
    End Property
End Class
