''' <summary>
''' Pairs an ID and a concentration with a Component, and passes that Component's molecular weight,
''' ionic charge and diffusion constant through as read-only properties.
''' </summary>
Public Class Solute
    'Child Solute Object.  Models Component-Concentration tuples.
    'These are contained by Feed Streams to represent the composition
    'of solubles in the stream.

    Private mvarID As String
    Private mvarConcentration As Double
    ''' <summary>
    ''' Molecular_Weight, Ionic_Charge and Diffusion_Constant all read through this field, and New()
    ''' leaves it unset, so Component must be assigned before they are used.
    ''' </summary>
    Private mvarComponent As Component

    Public Sub New()

    End Sub

    Public ReadOnly Property Molecular_Weight() As Double
        Get
            Molecular_Weight = mvarComponent.Molecular_Weight
        End Get
    End Property

    Public ReadOnly Property Ionic_Charge() As Short
        Get
            Ionic_Charge = mvarComponent.Ionic_Charge
        End Get
    End Property

    Public Property ID() As String
        Get
            ID = mvarID
        End Get

        Set(ByVal Value As String)
            mvarID = Value
        End Set
    End Property

    Public ReadOnly Property Diffusion_Constant() As Double
        Get
            Diffusion_Constant = mvarComponent.Diffusion_Constant
        End Get
    End Property

    ''' <summary>
    ''' Stored exactly as given, with no range check, so zero or negative values pass through
    ''' unchanged.
    ''' </summary>
    Public Property Concentration() As Double
        Get
            Concentration = mvarConcentration
        End Get

        Set(ByVal Value As Double)
            mvarConcentration = Value
        End Set
    End Property

    ''' <summary>
    ''' Assigning a different Component changes what the three pass-through properties report,
    ''' without touching ID or Concentration.
    ''' </summary>
    Public Property Component() As Component
        Get
            Component = mvarComponent
        End Get
        Set(ByVal value As Component)
            mvarComponent = value
        End Set
    End Property

End Class
