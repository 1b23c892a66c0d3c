Option Strict Off
Option Explicit On
''' <summary>
''' The membrane data of an element, read from the configuration database (A value, temperature
''' correction factors, B values per ion for Na, Mg and Ca, coefficients of the pH routine).
''' A_value and the B-value lists are created when first read.
''' </summary>
Public Class cMembrane
    ''' <summary>
    ''' Identifier of this membrane record. Nothing in this class checks it or keeps it unique.
    ''' </summary>
    Private mvarID As Integer
    ''' <summary>
    ''' MType and MTypeCode are two separate strings. Setting one does not update the other, so code
    ''' that changes the type must set both.
    ''' </summary>
    Private mvarMType As String
    Private mvarMTypeCode As String
    ''' <summary>
    ''' Stays Nothing until A_value is first read, and is never replaced afterwards because the
    ''' property has no setter. Callers fill its Value, Unit and Unit_Index in place. Until they do,
    ''' a fresh cQty reads Value 0 and Unit_Index 0.
    ''' </summary>
    Private mvarA_value As cQty
    ''' <summary>
    ''' The four temperature-correction bounds are independent Doubles that start at 0. Nothing here
    ''' requires a Lo value to be at most its Hi value, or links the A pair to the B pair.
    ''' </summary>
    Private mvarA_TCF_Factor_Lo As Double
    Private mvarA_TCF_Factor_Hi As Double
    Private mvarB_TCF_Factor_Lo As Double
    Private mvarB_TCF_Factor_Hi As Double
    ''' <summary>
    ''' The three per-ion B-value lists start as Nothing and are created on first read. Unlike
    ''' A_value, they can also be replaced through their setters.
    ''' </summary>
    Private mvarB_value_Na_stream As colBValues
    Private mvarB_value_Mg_stream As colBValues
    Private mvarB_value_Ca_stream As colBValues
    ''' <summary>
    ''' Plain stored integers that read 0 until set. This class never uses them to look anything up
    ''' in the B-value lists or elsewhere.
    ''' </summary>
    Private mvarNaIndex As Integer
    Private mvarMgIndex As Integer
    Private mvarCaIndex As Integer
    ''' <summary>
    ''' The seven pH coefficients and the calculation type are only stored here. The class computes
    ''' nothing from them, so their meaning is defined by whatever code reads them.
    ''' </summary>
    Private mvarBVal_pH_CO_A As Double
    Private mvarBVal_pH_CO_B As Double
    Private mvarBVal_pH_CO_C As Double
    Private mvarBVal_pH_CO_D As Double
    Private mvarBVal_pH_CO_E As Double
    Private mvarBVal_pH_CO_F As Double
    Private mvarBVal_pH_CO_G As Double
    Private mvarBVal_pH_CO_CalcType As Integer
    ''' <summary>
    ''' These flags are Shorts, not Booleans: any Short value is kept exactly as given, and each
    ''' reads 0 until set.
    ''' </summary>
    Private mvarCanCalcBoron As Short
    Private mvarCanCalcPhos As Short
    Private mvarMiscCheck As Short
    ''' <summary>
    ''' The last five Doubles are plain stored values that start at 0 and have no range check.
    ''' Reading one before it is set gives 0, not an error.
    ''' </summary>
    Private mvardPercentPolySulfoneSolids As Double
    Private mvarfouling_factor As Double
    Private mvarleakage_factor As Double
    Private mvarinitial_performance_factor As Double
    Private mvarpressure_limit As Double

    Public Property ID() As Integer
        Get
            ID = mvarID
        End Get
        Set(ByVal Value As Integer)
            mvarID = Value
        End Set
    End Property

    Public Property MType() As String
        Get
            MType = mvarMType
        End Get
        Set(ByVal Value As String)
            mvarMType = Value
        End Set
    End Property

    Public Property MTypeCode() As String
        Get
            MTypeCode = mvarMTypeCode
        End Get
        Set(ByVal Value As String)
            mvarMTypeCode = Value
        End Set
    End Property

    Public ReadOnly Property A_value() As cQty
        Get
            ' Because creation is lazy, every read returns the same object. A change made through
            ' one reference is therefore seen through any other reference to A_value.
            If mvarA_value Is Nothing Then
                mvarA_value = New cQty
            End If
            A_value = mvarA_value
        End Get
    End Property

    Public Property A_TCF_Factor_Lo() As Double
        Get
            A_TCF_Factor_Lo = mvarA_TCF_Factor_Lo
        End Get
        Set(ByVal Value As Double)
            mvarA_TCF_Factor_Lo = Value
        End Set
    End Property

    Public Property A_TCF_Factor_Hi() As Double
        Get
            A_TCF_Factor_Hi = mvarA_TCF_Factor_Hi
        End Get
        Set(ByVal Value As Double)
            mvarA_TCF_Factor_Hi = Value
        End Set
    End Property

    Public Property B_TCF_Factor_Lo() As Double
        Get
            B_TCF_Factor_Lo = mvarB_TCF_Factor_Lo
        End Get
        Set(ByVal Value As Double)
            mvarB_TCF_Factor_Lo = Value
        End Set
    End Property

    Public Property B_TCF_Factor_Hi() As Double
        Get
            B_TCF_Factor_Hi = mvarB_TCF_Factor_Hi
        End Get
        Set(ByVal Value As Double)
            mvarB_TCF_Factor_Hi = Value
        End Set
    End Property

    Public Property B_value_Na_stream() As colBValues
        Get
            ' Creating the list on first read lets callers add entries to the Na list without
            ' checking for Nothing first.
            If mvarB_value_Na_stream Is Nothing Then
                mvarB_value_Na_stream = New colBValues
            End If
            B_value_Na_stream = mvarB_value_Na_stream
        End Get
        Set(ByVal Value As colBValues)
            ' Assigning another list makes this membrane share that object with anyone else who
            ' holds it. Assigning Nothing is allowed: the next read then creates a new empty list
            ' rather than returning Nothing.
            mvarB_value_Na_stream = Value
        End Set
    End Property

    Public Property B_value_Mg_stream() As colBValues
        Get
            If mvarB_value_Mg_stream Is Nothing Then
                mvarB_value_Mg_stream = New colBValues
            End If
            B_value_Mg_stream = mvarB_value_Mg_stream
        End Get
        Set(ByVal Value As colBValues)
            ' Follows the same rule as the Na setter: assigning Nothing discards the current list,
            ' and the next read creates an empty one.
            mvarB_value_Mg_stream = Value
        End Set
    End Property

    Public Property B_value_Ca_stream() As colBValues
        Get
            If mvarB_value_Ca_stream Is Nothing Then
                mvarB_value_Ca_stream = New colBValues
            End If
            B_value_Ca_stream = mvarB_value_Ca_stream
        End Get
        Set(ByVal Value As colBValues)
            ' Follows the same rule for Ca: a shared list stays shared, and Nothing resets the
            ' list to empty on the next read.
            mvarB_value_Ca_stream = Value
        End Set
    End Property

    Public Property NaIndex() As Integer
        Get
            NaIndex = mvarNaIndex
        End Get
        Set(ByVal Value As Integer)
            mvarNaIndex = Value
        End Set
    End Property

    Public Property MgIndex() As Integer
        Get
            MgIndex = mvarMgIndex
        End Get
        Set(ByVal Value As Integer)
            mvarMgIndex = Value
        End Set
    End Property

    Public Property CaIndex() As Integer
        Get
            CaIndex = mvarCaIndex
        End Get
        Set(ByVal Value As Integer)
            mvarCaIndex = Value
        End Set
    End Property

    Public Property BVal_pH_CO_A() As Double
        Get
            BVal_pH_CO_A = mvarBVal_pH_CO_A
        End Get
        Set(ByVal Value As Double)
            mvarBVal_pH_CO_A = Value
        End Set
    End Property

    Public Property BVal_pH_CO_B() As Double
        Get
            BVal_pH_CO_B = mvarBVal_pH_CO_B
        End Get
        Set(ByVal Value As Double)
            mvarBVal_pH_CO_B = Value
        End Set
    End Property

    Public Property BVal_pH_CO_C() As Double
        Get
            BVal_pH_CO_C = mvarBVal_pH_CO_C
        End Get
        Set(ByVal Value As Double)
            mvarBVal_pH_CO_C = Value
        End Set
    End Property

    Public Property BVal_pH_CO_D() As Double
        Get
            BVal_pH_CO_D = mvarBVal_pH_CO_D
        End Get
        Set(ByVal Value As Double)
            mvarBVal_pH_CO_D = Value
        End Set
    End Property

    Public Property BVal_pH_CO_E() As Double
        Get
            BVal_pH_CO_E = mvarBVal_pH_CO_E
        End Get
        Set(ByVal Value As Double)
            mvarBVal_pH_CO_E = Value
        End Set
    End Property

    Public Property BVal_pH_CO_F() As Double
        Get
            BVal_pH_CO_F = mvarBVal_pH_CO_F
        End Get
        Set(ByVal Value As Double)
            mvarBVal_pH_CO_F = Value
        End Set
    End Property

    Public Property BVal_pH_CO_G() As Double
        Get
            BVal_pH_CO_G = mvarBVal_pH_CO_G
        End Get
        Set(ByVal Value As Double)
            mvarBVal_pH_CO_G = Value
        End Set
    End Property

    Public Property BVal_pH_CO_CalcType() As Integer
        Get
            BVal_pH_CO_CalcType = mvarBVal_pH_CO_CalcType
        End Get
        Set(ByVal Value As Integer)
            mvarBVal_pH_CO_CalcType = Value
        End Set
    End Property

    Public Property CanCalcBoron() As Short
        Get
            CanCalcBoron = mvarCanCalcBoron
        End Get
        Set(ByVal Value As Short)
            mvarCanCalcBoron = Value
        End Set
    End Property

    Public Property CanCalcPhos() As Short
        Get
            CanCalcPhos = mvarCanCalcPhos
        End Get
        Set(ByVal Value As Short)
            mvarCanCalcPhos = Value
        End Set
    End Property

    Public Property MiscCheck() As Short
        Get
            MiscCheck = mvarMiscCheck
        End Get
        Set(ByVal Value As Short)
            mvarMiscCheck = Value
        End Set
    End Property

    Public Property dPercentPolySulfoneSolids() As Double
        Get
            dPercentPolySulfoneSolids = mvardPercentPolySulfoneSolids
        End Get
        Set(ByVal Value As Double)
            mvardPercentPolySulfoneSolids = Value
        End Set
    End Property

    Public Property fouling_factor() As Double
        Get
            fouling_factor = mvarfouling_factor
        End Get
        Set(ByVal Value As Double)
            mvarfouling_factor = Value
        End Set
    End Property

    Public Property leakage_factor() As Double
        Get
            leakage_factor = mvarleakage_factor
        End Get
        Set(ByVal Value As Double)
            mvarleakage_factor = Value
        End Set
    End Property

    Public Property initial_performance_factor() As Double
        Get
            initial_performance_factor = mvarinitial_performance_factor
        End Get
        Set(ByVal Value As Double)
            mvarinitial_performance_factor = Value
        End Set
    End Property

    Public Property pressure_limit() As Double
        Get
            pressure_limit = mvarpressure_limit
        End Get
        Set(ByVal Value As Double)
            mvarpressure_limit = Value
        End Set
    End Property

End Class
