''' <summary>
''' Holds the settings and streams of one element: feed, permeate and concentrate cWater streams
''' plus a cMembrane created up front, geometry and limits as cQty or cRect objects created on first
''' read, and coefficients, names and fitting sizes as plain values. Callers set values through the
''' properties and read the streams back. The object-valued getters return the stored instance
''' itself, so a caller that changes a returned object changes the element's own value. A read can
''' replace a cleared geometry field with a fresh default, but not a cleared stream.
''' </summary>
Public Class cElement

    ''' <summary>
    ''' The three stream fields are filled in New, and their properties never recreate them, so
    ''' assigning Nothing through a setter makes that stream's getter return Nothing afterwards.
    ''' </summary>
    Private mvarFeed_Stream As cWater
    Private mvarPermeate_Stream As cWater
    Private mvarConcentrate_Stream As cWater
    ''' <summary>
    ''' Left Nothing until the matching property is first read; its getter then creates a default
    ''' cQty and stores it, so every later read sees the same object.
    ''' </summary>
    Private mvarEffective_Surface_Area As cQty
    Private mvarHydraulic_Diameter As cQty
    ''' <summary>
    ''' Plain Double coefficients start at 0 and are never checked here; any range or sign rule is
    ''' left to the code that uses them.
    ''' </summary>
    Private mvarDiff_Pressure_Coefficient As Double
    Private mvarDiff_Pressure_Exponent As Double
    Private mvarPressure_Limit As cQty
    ''' <summary>
    ''' Separate from mvarCoordinate below; each cRect is created lazily by its own getter and the
    ''' two are never linked.
    ''' </summary>
    Private mvarPos As cRect
    Private mvarLeaf_Length As cQty
    Private mvarCoordinate As cRect
    Private mvarControl_ID As Integer
    ''' <summary>
    ''' ID is a Short while Control_ID is an Integer, so an ID assigned from a larger integer must
    ''' fit the Short range or the conversion fails.
    ''' </summary>
    Private mvarID As Short
    ''' <summary>
    ''' Created in New and again by the Membrane getter if it has been set to Nothing, so Membrane
    ''' is never Nothing when read.
    ''' </summary>
    Private mvarMembrane As cMembrane
    Private mvarEle_Type As String
    Private mvarbrineThickness As cQty
    Private mvarpathLength As cQty
    Private mvarPressDropCoefficient As Double
    Private mvarPressDropExponent As Double
    Private mvarPolarizationCoefficient As Double
    Private mvarPolarizationExponent As Double
    Private mvarByPassFlowFactor As Double
    Private mvarProdName As String
    Private mvarBaseProduct As String
    ''' <summary>
    ''' Fitting sizes are raw Doubles with no unit object, unlike the cQty fields, so the caller
    ''' must keep their units consistent.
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
    ''' The membrane and three streams are built here, each stream with its own label string; every
    ''' other object field waits for its first read.
    ''' </summary>
    Public Sub New()

        mvarMembrane = New cMembrane
        mvarFeed_Stream = New cWater("cElement:Feed_Stream")
        mvarPermeate_Stream = New cWater("cElement:Permeate_Stream")
        mvarConcentrate_Stream = New cWater("cElement:Concentrate_Stream")

    End Sub

    Public Property ByPassFlowFactor() As Double
        Get
            ByPassFlowFactor = mvarByPassFlowFactor
        End Get
        Set(ByVal Value As Double)
            mvarByPassFlowFactor = Value
        End Set
    End Property

    Public Property ProdName() As String
        Get
            ProdName = mvarProdName
        End Get
        Set(ByVal Value As String)
            mvarProdName = Value
        End Set
    End Property

    Public Property sBaseProduct() As String
        Get
            sBaseProduct = mvarBaseProduct
        End Get
        Set(ByVal Value As String)
            mvarBaseProduct = Value
        End Set
    End Property
    Public Property PolarizationExponent() As Double
        Get
            PolarizationExponent = mvarPolarizationExponent
        End Get
        Set(ByVal Value As Double)
            mvarPolarizationExponent = Value
        End Set
    End Property
    Public Property PolarizationCoefficient() As Double
        Get
            PolarizationCoefficient = mvarPolarizationCoefficient
        End Get
        Set(ByVal Value As Double)
            mvarPolarizationCoefficient = Value
        End Set
    End Property
    Public Property PressDropExponent() As Double
        Get
            PressDropExponent = mvarPressDropExponent
        End Get
        Set(ByVal Value As Double)
            mvarPressDropExponent = Value
        End Set
    End Property
    Public Property PressDropCoefficient() As Double
        Get
            PressDropCoefficient = mvarPressDropCoefficient
        End Get
        Set(ByVal Value As Double)
            mvarPressDropCoefficient = Value
        End Set
    End Property

    ''' <summary>
    ''' Is Nothing is used because cQty is a reference type; the getter stores the new default
    ''' before returning it, so changes a caller makes to the returned object persist in this
    ''' element.
    ''' </summary>
    Public Property pathLength() As cQty
        Get
            If mvarpathLength Is Nothing Then
                mvarpathLength = New cQty
            End If
            pathLength = mvarpathLength
        End Get
        Set(ByVal Value As cQty)
            ' Nothing is accepted here; the next read of pathLength then replaces it with a fresh
            ' default cQty instead of returning Nothing.
            mvarpathLength = Value
        End Set
    End Property

    ''' <summary>
    ''' Same lazy pattern as pathLength: the first read creates and keeps a default cQty.
    ''' </summary>
    Public Property brineThickness() As cQty
        Get
            If mvarbrineThickness Is Nothing Then
                mvarbrineThickness = New cQty
            End If
            brineThickness = mvarbrineThickness
        End Get
        Set(ByVal Value As cQty)
            mvarbrineThickness = Value
        End Set
    End Property

    Public Property Ele_Type() As String
        Get
            Ele_Type = mvarEle_Type
        End Get
        Set(ByVal Value As String)
            mvarEle_Type = Value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the stream properties, this getter repairs a cleared field, so setting Membrane to
    ''' Nothing only lasts until the next read.
    ''' </summary>
    Public Property Membrane() As cMembrane
        Get
            If mvarMembrane Is Nothing Then
                mvarMembrane = New cMembrane
            End If
            Membrane = mvarMembrane
        End Get
        Set(ByVal Value As cMembrane)
            mvarMembrane = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored as given; this class does not check whether the value is unique among elements.
    ''' </summary>
    Public Property ID() As Short
        Get
            ID = mvarID
        End Get
        Set(ByVal Value As Short)
            mvarID = Value
        End Set
    End Property

    Public Property Control_ID() As Integer
        Get
            Control_ID = mvarControl_ID
        End Get
        Set(ByVal Value As Integer)
            mvarControl_ID = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the same cRect on every read, creating a default one only while the field is
    ''' Nothing.
    ''' </summary>
    Public Property Coordinate() As cRect
        Get
            If mvarCoordinate Is Nothing Then
                mvarCoordinate = New cRect
            End If
            Coordinate = mvarCoordinate
        End Get
        Set(ByVal Value As cRect)
            mvarCoordinate = Value
        End Set
    End Property

    Public Property Leaf_Length() As cQty
        Get
            If mvarLeaf_Length Is Nothing Then
                mvarLeaf_Length = New cQty
            End If
            Leaf_Length = mvarLeaf_Length
        End Get
        Set(ByVal Value As cQty)
            mvarLeaf_Length = Value
        End Set
    End Property

    ''' <summary>
    ''' Independent of Coordinate even though both hold a cRect; updating one leaves the other
    ''' unchanged.
    ''' </summary>
    Public Property pos() As cRect
        Get
            If mvarPos Is Nothing Then
                mvarPos = New cRect
            End If
            pos = mvarPos
        End Get
        Set(ByVal Value As cRect)
            mvarPos = Value
        End Set
    End Property

    ''' <summary>
    ''' Read lazily like the other cQty fields; a fresh default object is returned until a real
    ''' limit is assigned.
    ''' </summary>
    Public Property pressure_limit() As cQty
        Get
            If mvarPressure_Limit Is Nothing Then
                mvarPressure_Limit = New cQty
            End If
            pressure_limit = mvarPressure_Limit
        End Get
        Set(ByVal Value As cQty)
            mvarPressure_Limit = Value
        End Set
    End Property

    Public Property Diff_Pressure_Exponent() As Double
        Get
            Diff_Pressure_Exponent = mvarDiff_Pressure_Exponent
        End Get
        Set(ByVal Value As Double)
            mvarDiff_Pressure_Exponent = Value
        End Set
    End Property

    Public Property Diff_Pressure_Coefficient() As Double
        Get
            Diff_Pressure_Coefficient = mvarDiff_Pressure_Coefficient
        End Get
        Set(ByVal Value As Double)
            mvarDiff_Pressure_Coefficient = Value
        End Set
    End Property

    ''' <summary>
    ''' Follows the same create-on-read rule, so callers can set members of the returned object
    ''' without assigning a new cQty first.
    ''' </summary>
    Public Property Hydraulic_Diameter() As cQty
        Get
            If mvarHydraulic_Diameter Is Nothing Then
                mvarHydraulic_Diameter = New cQty
            End If
            Hydraulic_Diameter = mvarHydraulic_Diameter
        End Get
        Set(ByVal Value As cQty)
            mvarHydraulic_Diameter = Value
        End Set
    End Property

    Public Property Effective_Surface_Area() As cQty
        Get
            If mvarEffective_Surface_Area Is Nothing Then
                mvarEffective_Surface_Area = New cQty
            End If
            Effective_Surface_Area = mvarEffective_Surface_Area
        End Get
        Set(ByVal Value As cQty)
            mvarEffective_Surface_Area = Value
        End Set
    End Property

    ''' <summary>
    ''' No lazy creation here: returns whatever was last assigned, which is Nothing only if a caller
    ''' set it so after construction.
    ''' </summary>
    Public Property Concentrate_Stream() As cWater
        Get
            Concentrate_Stream = mvarConcentrate_Stream
        End Get
        Set(ByVal Value As cWater)
            mvarConcentrate_Stream = Value
        End Set
    End Property
    ''' <summary>
    ''' Returns the stored reference, so work done on the returned cWater changes this element's
    ''' permeate stream directly.
    ''' </summary>
    Public Property permeate_stream() As cWater
        Get
            permeate_stream = mvarPermeate_Stream
        End Get
        Set(ByVal Value As cWater)
            mvarPermeate_Stream = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting a different cWater replaces the feed stream object; anything still holding the old
    ''' object no longer sees this element's data.
    ''' </summary>
    Public Property feed_stream() As cWater
        Get
            feed_stream = mvarFeed_Stream
        End Get
        Set(ByVal Value As cWater)
            mvarFeed_Stream = Value
        End Set
    End Property

    ''' <summary>
    ''' The pipe and fitting properties from here to AvgLengthFactor only store and return Doubles;
    ''' they default to 0 until set.
    ''' </summary>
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
    ''' <summary>
    ''' Plain stored factor with a default of 0; no check on its range is done in this class.
    ''' </summary>
    Public Property AvgLengthFactor() As Double
        Get
            AvgLengthFactor = mvarAvgLengthFactor
        End Get
        Set(ByVal Value As Double)
            mvarAvgLengthFactor = Value
        End Set
    End Property
End Class
