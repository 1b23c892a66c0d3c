Option Strict Off
Option Explicit On

''' <summary>
''' This is a plain holder for address lines. Every field starts as Nothing and is stored exactly as
''' it is set, with no checks.
''' </summary>
Public Class cAddress
    ''' <summary>
    ''' Each field backs exactly one public property, and no member of the class reads or writes
    ''' more than one field.
    ''' </summary>
    Private mvarLine1 As String
    Private mvarLine2 As String
    Private mvarCity As String
    Private mvarState_Province As String
    Private mvarCountry As String
    Private mvarPostal_Code As String


    ''' <summary>
    ''' The getter returns its value by assigning to the property's own name, the Visual Basic idiom
    ''' for a return value, and the other getters do the same.
    ''' </summary>
    Public Property Postal_Code() As String
        Get
            Postal_Code = mvarPostal_Code
        End Get
        Set(value As String)
            mvarPostal_Code = value
        End Set
    End Property


    ''' <summary>
    ''' Country is free text, and nothing ties it to the values held in Postal_Code or
    ''' State_Province.
    ''' </summary>
    Public Property Country() As String
        Get
            Country = mvarCountry
        End Get
        Set(value As String)
            mvarCountry = value
        End Set
    End Property


    ''' <summary>
    ''' A single field holds either a state or a province, so the caller decides which one it means.
    ''' </summary>
    Public Property State_Province() As String
        Get
            State_Province = mvarState_Province
        End Get
        Set(value As String)
            mvarState_Province = value
        End Set
    End Property


    Public Property City() As String
        Get
            City = mvarCity
        End Get
        Set(value As String)
            mvarCity = value
        End Set
    End Property


    Public Property Line2() As String
        Get
            Line2 = mvarLine2
        End Get
        Set(value As String)
            mvarLine2 = value
        End Set
    End Property


    ''' <summary>
    ''' Line1 and Line2 can be set in any order, and neither requires the other to be filled.
    ''' </summary>
    Public Property Line1() As String
        Get
            Line1 = mvarLine1
        End Get
        Set(value As String)
            mvarLine1 = value
        End Set
    End Property


End Class
