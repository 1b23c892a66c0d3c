''' <summary>
''' Holds the properties of one chemical component: ID, molecular weight, ionic charge and diffusion
''' constant. colComponents.Add sets all four and keys the object by ID, and Bvalue entries point
''' back to it.
''' </summary>
Public Class Component
    Private mvarMolecularWeight As Double 'local copy
    ''' <summary>
    ''' Signed 16-bit, so negative charges are allowed.
    ''' </summary>
    Private mvarIonicCharge As Short 'local copy
    Private mvarID As String 'local copy
    Private mvarDiffusionConstant As Double 'local copy
Public Property Molecular_Weight As Double
    Get
        Molecular_Weight = mvarMolecularWeight
    End Get
    Set (ByVal vData As Double)
        mvarMolecularWeight = vData
    End Set
End Property
Public Property Ionic_Charge As Short
    Get
        Ionic_Charge = mvarIonicCharge
    End Get
    Set (ByVal vData As Short)
        mvarIonicCharge = vData
    End Set
End Property
Public Property ID As String
    Get
        ID = mvarID
    End Get
    Set (ByVal vData As String)
        mvarID = vData
    End Set
End Property
Public Property Diffusion_Constant As Double
    Get
        Diffusion_Constant = mvarDiffusionConstant
    End Get
    Set (ByVal vData As Double)
        mvarDiffusionConstant = vData
    End Set
End Property
End Class
