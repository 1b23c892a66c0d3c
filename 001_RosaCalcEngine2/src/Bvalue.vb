''' <summary>
''' Holds one named numeric value tied to a Component. colBvalues.Add fills all three properties and
''' stores the object keyed by its ID, so that ID must be unique within the collection.
''' </summary>
Public Class Bvalue
    Private mvarID As String  'local copy
    Private mvarValue As Double 'local copy
    Private mvarComponent As Component 'local copy
Public Property Component As Component 
    Get
        Component = mvarComponent
    End Get
    Set (ByVal vData As Component)
        mvarComponent = vData
    End Set
End Property
Public Property Value As Double
    Get
        Value = mvarValue
    End Get
    Set (ByVal vData As Double)
        mvarValue = vData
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
End Class
