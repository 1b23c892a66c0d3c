' Lets the user switch a hysteresis option on or off and enter a maximum temperature, and keeps
' both in public fields once the entry passes validation. The constructor seeds the fields, the
' Load handler copies them into the controls, and the checkbox and text box handlers write user
' changes back. A shared check compares the entered value with the design temperature in
' cState.dDesignTemp. A failing value turns the option off and shows a message, and the close
' button only closes the form when the check passes. The remaining shared members read control
' layout and text from the form's resource file through one lazily created ResourceManager.
<Global.System.Diagnostics.DebuggerNonUserCode(), _
 Global.System.CodeDom.Compiler.GeneratedCode("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")> _
Partial Public Class frmHysteresis
    ''' <summary>
    ''' Public so the option state the form ends with can be read from outside; CheckTemp clears it
    ''' whenever the entered temperature fails.
    ''' </summary>
    Public bHysteresis As Boolean
    ''' <summary>
    ''' Only replaced from the text box when the typed value passes CheckTemp, so a rejected entry
    ''' leaves the previous value in place.
    ''' </summary>
    Public dMaxTemp As Double
    ''' <summary>
    ''' Unit code from the caller; Load shows °C for 1 and °F for any other value.
    ''' </summary>
    Dim nUnit As Short

    Private Shared resourceMan As Global.System.Resources.ResourceManager
    Private Shared resourceCulture As Global.System.Globalization.CultureInfo

    ''' <summary>
    ''' Stores the values only; the controls are filled from them in frmHysteresis_Load, which runs
    ''' before the form is first shown.
    ''' </summary>
    Public Sub New(ByVal _bHysteresis As Boolean, ByVal _dMaxTemp As Double, ByVal _nUnit As Short)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        bHysteresis = _bHysteresis
        dMaxTemp = _dMaxTemp
        nUnit = _nUnit

    End Sub

    ''' <summary>
    ''' A failed check keeps the form open with the message visible, so the user must enter an
    ''' acceptable temperature before closing. For example, with a design temperature of 25, typing
    ''' 20 leaves the form open and unticks the option.
    ''' </summary>
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        If CheckTemp() = True Then Me.Close()
    End Sub

    ''' <summary>
    ''' Valid means numeric and at least cState.dDesignTemp, and equality passes, so 25 against 25
    ''' is accepted. AndAlso short-circuits, so CDbl is never given text IsNumeric rejected, and
    ''' blank text simply fails.
    ''' </summary>
    Private Function CheckTemp() As Boolean

        If IsNumeric(txtTemp.Text) AndAlso CDbl(txtTemp.Text) >= cState.dDesignTemp Then
            CheckTemp = True
        Else
            CheckTemp = False
            ' On failure the option is forced off both on screen and in bHysteresis. Setting
            ' Checked in code does not raise the Click event, so chkOn_Click would not update the
            ' field by itself.
            lblMsg.Visible = True
            chkOn.Checked = False
            bHysteresis = False
        End If

    End Function

    ''' <summary>
    ''' Click rather than a change of Checked is handled, so only user clicks reach bHysteresis; the
    ''' code-driven changes in Load and CheckTemp do not.
    ''' </summary>
    Private Sub chkOn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkOn.Click
        bHysteresis = chkOn.Checked
    End Sub

    Private Sub txtTemp_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTemp.Leave
        ' Non-numeric text is ignored here with no message, and dMaxTemp keeps its old value.
        ' Numeric text below the design temperature runs CheckTemp's failure path and is likewise
        ' not stored. For non-numeric text, the message only appears when Close is clicked.
        If IsNumeric(txtTemp.Text) Then If CheckTemp() = True Then dMaxTemp = CDbl(txtTemp.Text)
    End Sub

    Private Sub frmHysteresis_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        chkOn.Checked = bHysteresis
        ' Shown with one decimal, so 80 appears as 80.0, using the current culture's decimal
        ' separator.
        txtTemp.Text = dMaxTemp.ToString("0.0")
        If nUnit = 1 Then
            lblUnit.Text = "°C"
        Else
            lblUnit.Text = "°F"
        End If

    End Sub

    ''' <summary>
    ''' Leaves bHysteresis, dMaxTemp and nUnit at their type defaults: False, 0 and 0.
    ''' </summary>
    Friend Sub New()
        MyBase.New()
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            ' Created on first use and cached in the shared field, so every later resource lookup
            ' reuses the same manager. The base name must match this form's embedded resource in
            ' the assembly.
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("ROSA8.frmHysteresis", GetType(frmHysteresis).Assembly)
                resourceMan = temp
            End If
            Return resourceMan
        End Get
    End Property

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
        Get
            Return resourceCulture
        End Get
        Set(ByVal value As Global.System.Globalization.CultureInfo)
            resourceCulture = value
        End Set
    End Property

    ''' <summary>
    ''' Each getter below reads one designer property by its "control.Property" key and casts it to
    ''' the property's type. A missing key yields Nothing, which CType turns into the type's
    ''' default, such as Point.Empty, 0 or False.
    ''' </summary>
    Friend Shared ReadOnly Property btnClose_Location() As System.Drawing.Point
        Get
            Dim obj As Object = ResourceManager.GetObject("btnClose.Location", resourceCulture)
            Return CType(obj, System.Drawing.Point)
        End Get
    End Property

    Friend Shared ReadOnly Property btnClose_Size() As System.Drawing.Size
        Get
            Dim obj As Object = ResourceManager.GetObject("btnClose.Size", resourceCulture)
            Return CType(obj, System.Drawing.Size)
        End Get
    End Property

    Friend Shared ReadOnly Property btnClose_TabIndex() As Integer
        Get
            Dim obj As Object = ResourceManager.GetObject("btnClose.TabIndex", resourceCulture)
            Return CType(obj, Integer)
        End Get
    End Property

    ''' <summary>
    ''' String entries use GetString directly, so an absent key returns Nothing instead of raising
    ''' an error.
    ''' </summary>
    Friend Shared ReadOnly Property btnClose_Text() As String
        Get
            Return ResourceManager.GetString("btnClose.Text", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property chkOn_AutoSize() As Boolean
        Get
            Dim obj As Object = ResourceManager.GetObject("chkOn.AutoSize", resourceCulture)
            Return CType(obj, Boolean)
        End Get
    End Property

    Friend Shared ReadOnly Property chkOn_Location() As System.Drawing.Point
        Get
            Dim obj As Object = ResourceManager.GetObject("chkOn.Location", resourceCulture)
            Return CType(obj, System.Drawing.Point)
        End Get
    End Property

    Friend Shared ReadOnly Property chkOn_Size() As System.Drawing.Size
        Get
            Dim obj As Object = ResourceManager.GetObject("chkOn.Size", resourceCulture)
            Return CType(obj, System.Drawing.Size)
        End Get
    End Property

    Friend Shared ReadOnly Property chkOn_TabIndex() As Integer
        Get
            Dim obj As Object = ResourceManager.GetObject("chkOn.TabIndex", resourceCulture)
            Return CType(obj, Integer)
        End Get
    End Property

    Friend Shared ReadOnly Property chkOn_Text() As String
        Get
            Return ResourceManager.GetString("chkOn.Text", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Label2_AutoSize() As Boolean
        Get
            Dim obj As Object = ResourceManager.GetObject("Label2.AutoSize", resourceCulture)
            Return CType(obj, Boolean)
        End Get
    End Property

    Friend Shared ReadOnly Property Label2_Location() As System.Drawing.Point
        Get
            Dim obj As Object = ResourceManager.GetObject("Label2.Location", resourceCulture)
            Return CType(obj, System.Drawing.Point)
        End Get
    End Property

    Friend Shared ReadOnly Property Label2_Size() As System.Drawing.Size
        Get
            Dim obj As Object = ResourceManager.GetObject("Label2.Size", resourceCulture)
            Return CType(obj, System.Drawing.Size)
        End Get
    End Property

    Friend Shared ReadOnly Property Label2_TabIndex() As Integer
        Get
            Dim obj As Object = ResourceManager.GetObject("Label2.TabIndex", resourceCulture)
            Return CType(obj, Integer)
        End Get
    End Property

    Friend Shared ReadOnly Property Label2_Text() As String
        Get
            Return ResourceManager.GetString("Label2.Text", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Label3_Location() As System.Drawing.Point
        Get
            Dim obj As Object = ResourceManager.GetObject("Label3.Location", resourceCulture)
            Return CType(obj, System.Drawing.Point)
        End Get
    End Property

    Friend Shared ReadOnly Property Label3_Size() As System.Drawing.Size
        Get
            Dim obj As Object = ResourceManager.GetObject("Label3.Size", resourceCulture)
            Return CType(obj, System.Drawing.Size)
        End Get
    End Property

    Friend Shared ReadOnly Property Label3_TabIndex() As Integer
        Get
            Dim obj As Object = ResourceManager.GetObject("Label3.TabIndex", resourceCulture)
            Return CType(obj, Integer)
        End Get
    End Property

    Friend Shared ReadOnly Property Label3_Text() As String
        Get
            Return ResourceManager.GetString("Label3.Text", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property lblMsg_Location() As System.Drawing.Point
        Get
            Dim obj As Object = ResourceManager.GetObject("lblMsg.Location", resourceCulture)
            Return CType(obj, System.Drawing.Point)
        End Get
    End Property

    Friend Shared ReadOnly Property lblMsg_Size() As System.Drawing.Size
        Get
            Dim obj As Object = ResourceManager.GetObject("lblMsg.Size", resourceCulture)
            Return CType(obj, System.Drawing.Size)
        End Get
    End Property

    Friend Shared ReadOnly Property lblMsg_TabIndex() As Integer
        Get
            Dim obj As Object = ResourceManager.GetObject("lblMsg.TabIndex", resourceCulture)
            Return CType(obj, Integer)
        End Get
    End Property

    Friend Shared ReadOnly Property lblMsg_Text() As String
        Get
            Return ResourceManager.GetString("lblMsg.Text", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' Holds the label's stored design-time visibility. CheckTemp makes the label visible at run
    ''' time whenever a check fails.
    ''' </summary>
    Friend Shared ReadOnly Property lblMsg_Visible() As Boolean
        Get
            Dim obj As Object = ResourceManager.GetObject("lblMsg.Visible", resourceCulture)
            Return CType(obj, Boolean)
        End Get
    End Property

    Friend Shared ReadOnly Property lblUnit_AutoSize() As Boolean
        Get
            Dim obj As Object = ResourceManager.GetObject("lblUnit.AutoSize", resourceCulture)
            Return CType(obj, Boolean)
        End Get
    End Property

    Friend Shared ReadOnly Property lblUnit_Location() As System.Drawing.Point
        Get
            Dim obj As Object = ResourceManager.GetObject("lblUnit.Location", resourceCulture)
            Return CType(obj, System.Drawing.Point)
        End Get
    End Property

    Friend Shared ReadOnly Property lblUnit_Size() As System.Drawing.Size
        Get
            Dim obj As Object = ResourceManager.GetObject("lblUnit.Size", resourceCulture)
            Return CType(obj, System.Drawing.Size)
        End Get
    End Property

    Friend Shared ReadOnly Property lblUnit_TabIndex() As Integer
        Get
            Dim obj As Object = ResourceManager.GetObject("lblUnit.TabIndex", resourceCulture)
            Return CType(obj, Integer)
        End Get
    End Property

    Friend Shared ReadOnly Property lblUnit_Text() As String
        Get
            Return ResourceManager.GetString("lblUnit.Text", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property txtTemp_Location() As System.Drawing.Point
        Get
            Dim obj As Object = ResourceManager.GetObject("txtTemp.Location", resourceCulture)
            Return CType(obj, System.Drawing.Point)
        End Get
    End Property

    Friend Shared ReadOnly Property txtTemp_Size() As System.Drawing.Size
        Get
            Dim obj As Object = ResourceManager.GetObject("txtTemp.Size", resourceCulture)
            Return CType(obj, System.Drawing.Size)
        End Get
    End Property

    Friend Shared ReadOnly Property txtTemp_TabIndex() As Integer
        Get
            Dim obj As Object = ResourceManager.GetObject("txtTemp.TabIndex", resourceCulture)
            Return CType(obj, Integer)
        End Get
    End Property

    ''' <summary>
    ''' The text box alignment is read back as the HorizontalAlignment enum. Like every getter here,
    ''' it passes resourceCulture, so a Culture set earlier selects the localized entry.
    ''' </summary>
    Friend Shared ReadOnly Property txtTemp_TextAlign() As System.Windows.Forms.HorizontalAlignment
        Get
            Dim obj As Object = ResourceManager.GetObject("txtTemp.TextAlign", resourceCulture)
            Return CType(obj, System.Windows.Forms.HorizontalAlignment)
        End Get
    End Property
End Class
