' Holds one mutable record of numeric parameters plus a string identifier. Each public property
' reads or writes exactly one private field, with no validation, conversion, caching or side
' effect. Nothing here computes with the values, so callers may set and read them in any order,
' and any field never assigned keeps its type's default.
Option Strict Off
Option Explicit On
''' <summary>
''' As a class, instances are shared by reference, so a change made through one variable is seen by
''' every other holder of the same object.
''' </summary>
Public Class ElementType
   ''' <summary>
   ''' Stays Nothing until ID is assigned, so callers comparing or concatenating it should allow for
   ''' that.
   ''' </summary>
   Private mvarID As String
   ''' <summary>
   ''' Every Double field starts at 0.0 when never set. An unset parameter therefore reads back as
   ''' zero rather than raising an error, so a missing value can pass silently into any calculation
   ''' that uses it.
   ''' </summary>
   Private mvarEffective_Surface_Area As Double
   Private mvarHydraulic_Diameter As Double
   Private mvarBrine_Thickness As Double
   Private mvarLeaf_Length As Double
   Private mvarPath_Length As Double
   Private mvarPressure_Drop_Coefficient As Double
   Private mvarPressure_Drop_Exponent As Double
   Private mvarPolarization_Coefficient As Double
   Private mvarPolarization_Exponent As Double
   Private mvarBypass_Flow_factor As Double
   ''' <summary>
   ''' Unlike ID, which is a String, PWTID and the other fields ending in ID are stored as Double,
   ''' so they hold numbers and not text.
   ''' </summary>
   Private mvarPWTID As Double
   Private mvarPWTLength As Double
   Private mvarInterConnID As Double
   Private mvarInterConnLength As Double
   Private mvarAdapterID As Double
   Private mvarAdapterLength As Double
   Private mvarPermOutletID As Double
   Private mvarAvgLengthFactor As Double

   ''' <summary>
   ''' The properties follow no particular order relative to the field declarations; each simply
   ''' pairs with the field of the same name.
   ''' </summary>
   Public Property Bypass_Flow_Factor() As Double
      Get
         ' Assigning to the property's own name inside Get sets the value returned, the same as a
         ' Return statement.
         Bypass_Flow_Factor = mvarBypass_Flow_factor
      End Get
      Set(ByVal Value As Double)
         ' Any Double is stored as given, including negatives, zero, infinity and NaN, so range
         ' checks fall to whoever reads it.
         mvarBypass_Flow_factor = Value
      End Set
   End Property
   Public Property Polarization_Exponent() As Double
      Get
         Polarization_Exponent = mvarPolarization_Exponent
      End Get
      Set(ByVal Value As Double)
         mvarPolarization_Exponent = Value
      End Set
   End Property
   Public Property Polarization_Coefficient() As Double
      Get
         Polarization_Coefficient = mvarPolarization_Coefficient
      End Get
      Set(ByVal Value As Double)
         mvarPolarization_Coefficient = Value
      End Set
   End Property
   Public Property Pressure_Drop_Exponent() As Double
      Get
         Pressure_Drop_Exponent = mvarPressure_Drop_Exponent
      End Get
      Set(ByVal Value As Double)
         mvarPressure_Drop_Exponent = Value
      End Set
   End Property
   Public Property Pressure_Drop_Coefficient() As Double
      Get
         Pressure_Drop_Coefficient = mvarPressure_Drop_Coefficient
      End Get
      Set(ByVal Value As Double)
         mvarPressure_Drop_Coefficient = Value
      End Set
   End Property
   Public Property Path_Length() As Double
      Get
         Path_Length = mvarPath_Length
      End Get
      Set(ByVal Value As Double)
         mvarPath_Length = Value
      End Set
   End Property
   Public Property Leaf_Length() As Double
      Get
         Leaf_Length = mvarLeaf_Length
      End Get
      Set(ByVal Value As Double)
         mvarLeaf_Length = Value
      End Set
   End Property
   Public Property Brine_Thickness() As Double
      Get
         Brine_Thickness = mvarBrine_Thickness
      End Get
      Set(ByVal Value As Double)
         mvarBrine_Thickness = Value
      End Set
   End Property
   Public Property Hydraulic_Diameter() As Double
      Get
         Hydraulic_Diameter = mvarHydraulic_Diameter
      End Get
      Set(ByVal Value As Double)
         mvarHydraulic_Diameter = Value
      End Set
   End Property
   Public Property Effective_Surface_Area() As Double
      Get
         Effective_Surface_Area = mvarEffective_Surface_Area
      End Get
      Set(ByVal Value As Double)
         mvarEffective_Surface_Area = Value
      End Set
   End Property
   ''' <summary>
   ''' ID is the only String property, and it is stored exactly as passed, Nothing and empty text
   ''' included, with no trimming or case change.
   ''' </summary>
   Public Property ID() As String
      Get
         ID = mvarID
      End Get
      Set(ByVal Value As String)
         mvarID = Value
      End Set
   End Property
   Public Property PWTID() As Double
      Get
         PWTID = mvarPWTID
      End Get
      Set(ByVal Value As Double)
         mvarPWTID = Value
      End Set
   End Property
   Public Property PWTLength() As Double
      Get
         PWTLength = mvarPWTLength
      End Get
      Set(ByVal Value As Double)
         mvarPWTLength = Value
      End Set
   End Property
   Public Property InterConnID() As Double
      Get
         InterConnID = mvarInterConnID
      End Get
      Set(ByVal Value As Double)
         mvarInterConnID = Value
      End Set
   End Property
   Public Property InterConnLength() As Double
      Get
         InterConnLength = mvarInterConnLength
      End Get
      Set(ByVal Value As Double)
         mvarInterConnLength = Value
      End Set
   End Property
   Public Property AdapterID() As Double
      Get
         AdapterID = mvarAdapterID
      End Get
      Set(ByVal Value As Double)
         mvarAdapterID = Value
      End Set
   End Property
   Public Property AdapterLength() As Double
      Get
         AdapterLength = mvarAdapterLength
      End Get
      Set(ByVal Value As Double)
         mvarAdapterLength = Value
      End Set
   End Property
   Public Property PermOutletID() As Double
      Get
         PermOutletID = mvarPermOutletID
      End Get
      Set(ByVal Value As Double)
         mvarPermOutletID = Value
      End Set
   End Property
   Public Property AvgLengthFactor() As Double
      Get
         AvgLengthFactor = mvarAvgLengthFactor
      End Get
      Set(ByVal Value As Double)
         ' Like every setter above, this overwrites the previous value outright and keeps no
         ' history.
         mvarAvgLengthFactor = Value
      End Set
   End Property
End Class
