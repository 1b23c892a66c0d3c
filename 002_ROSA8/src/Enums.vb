Option Strict Off
Option Explicit On

''' <summary>
''' Ionic charge of a component (RosaMain.FndIonByLbl); silica, uncharged, takes 0.
''' </summary>
Public Enum TypCharge
    Pos = 1
    TwoPos = 2
    Neg = -1
    NegTwo = -2
End Enum

''' <summary>
''' IDs of the saturation entries in cWater.SaturatedChems, in the order AssignSaturationData and
''' cROSAProjItem.CalcSaturation number them (1 to 6).
''' </summary>
Public Enum ImpuritySat
    CaSO4Sat = 1
    BaSO4Sat = 2
    SrSO4Sat = 3
    CaF2Sat = 4
    SiO2Sat = 5
    Mg_OH_2Sat = 6
End Enum

''' <summary>
''' Scaling option of an imported project, stored in cROSAProjItem.ScalingType, where 1 is a pH
''' adjustment by acid and 2 is softening. Both pH reduction and acid addition dose acid.
''' </summary>
Public Enum TypScaling
    PhReduction = 1
    AcidAddit = 1
    Softwater = 2
End Enum

''' <summary>
''' cROSAProjItem.ScalingType: 0 no chemicals, 1 user-adjusted pH, 2 ion-exchange softening.
''' </summary>
Public Enum eScaling
    SCALING_NONE = 0
    SCALING_PHADJ = 1
    SCALING_SOFT = 2
End Enum

''' <summary>
''' Water type IDs (the Index of the water-type list), in list order.
''' </summary>
Public Enum eWater_Type
    well_water = 1
    soft_Water = 2
    Seawater_small_comm_Sys = 3
    Seawater_large_comm_Sys = 4
    impaired_Water = 5
    water_with_more_than_10ppm_of_TOC = 6
End Enum

''' <summary>
''' Source types of a flow (*_source_type); the numbers are the node codes of ROSAruntime
''' (STAGE_PERMEATE_OUTPUT, STAGE_CONCENTRATE_OUTPUT, CONVERGENCE_OUTPUT, DIVERGENCE_OUTPUT2).
''' </summary>
Public Enum enumFlowSource
    FW_Stage = 201
    FW_StageConcentrate = 202
    FW_Convergence = 302
    FW_FromDivergence = 402
End Enum

''' <summary>
''' Destination types of a flow (*_destination_type); 0 is no destination, the others are the node
''' codes of ROSAruntime (STAGE_FEED, CONVERGENCE_FEED1).
''' </summary>
Public Enum enumFlowDestination
    FD_None = 0
    FD_Stage = 200
    FD_Convergence = 300
End Enum

''' <summary>
''' Feed source of a pass: the feed tank (TANK_FEED) or the permeate of the pass before
''' (PASS_PERMEATE_OUTPUT).
''' </summary>
Public Enum eTargetNodeId
    res_feed = 212
    membrane_Pass = 111
End Enum

''' <summary>
''' Ion balance buttons of the feed tab: 0 and 1 adjust one ion (AdjustChems), 2 to 4 scale the
''' cations, the anions or both (AdjustIons).
''' </summary>
Public Enum CheckBalance
    Sodium_or_Chloride = 0
    Calcium_or_Sulfate = 1
    Cation = 2
    Anion = 3
    Both = 4
End Enum

''' <summary>
''' cComponent.DataEntry: 1 marks a component entered in the feed analysis.
''' </summary>
Public Enum ComponentType
    DataEntered = 1
End Enum

Partial Public Class cSideFeed
    ''' <summary>
    ''' cSideFeed.DegasOption: 0 is no degassing.
    ''' </summary>
    Public Enum eDegasType As Short
        NoDegas = 0
    End Enum
End Class
