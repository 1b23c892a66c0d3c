''' <summary>
''' Shows the EVA notice and disclaimer and lets the user stop it from being shown again. On load it
''' builds the text from three resource strings when the culture name is exactly "zh-CN", and from
''' built-in English paragraphs otherwise, with a blank line between paragraphs. It ticks the check
''' box when cState.bShowEvaMsg is already False. Clicking the check box sets that flag to the
''' opposite of the box and saves it through clsAppRegistry, so the choice carries over to later
''' runs.
''' </summary>
Public Class frmEvaMsg

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub frmEvaMsg_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sMsg As String = ""
        ' An exact name match, so "zh-TW" or a neutral "zh" culture gets the English text.
        If (System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN") Then
            sMsg = rm.GetString("EvaDisclaimer1")
            ' Each paragraph is followed by two line breaks; the Chinese text also ends with them,
            ' the English text does not.
            sMsg = sMsg & vbCrLf
            sMsg = sMsg & vbCrLf
            sMsg = sMsg & rm.GetString("EvaDisclaimer2")
            sMsg = sMsg & vbCrLf
            sMsg = sMsg & vbCrLf
            sMsg = sMsg & rm.GetString("EvaDisclaimer3")
            sMsg = sMsg & vbCrLf
            sMsg = sMsg & vbCrLf
        Else
            sMsg = "The Element Value Analysis (EVA) tool has been added to ROSA to allow for a snapshot economic comparison of different elements operating in the same system under the same operating parameters.  While RO system modeling software historically provides a snapshot comparison of the performance parameters such as feed pressure and permeate quality, EVA provides an added dimension allowing the system designer to also evaluate the impact of product selection on the lifetime operational cost of the system."
            sMsg = sMsg & vbCrLf
            sMsg = sMsg & vbCrLf
            sMsg = sMsg & "There are a significant number of cost factors outside of RO element selection; EVA is a comparison tool only and is not a guarantee of actual capital or operating costs."
            sMsg = sMsg & vbCrLf
            sMsg = sMsg & vbCrLf
            sMsg = sMsg & "DISCLAIMER:  NO WARRANTY, EXPRESSED OR IMPLIED, AND NO WARRANTY OF MERCHANTABILITY OR FITNESS, IS GIVEN.  Neither ZentaVik Corporation nor Contoso Materials Group assume liability for results obtained or damages incurred from the application of this information.  ZentaVik Corporation and Contoso Materials Group assume no liability, if, as a result of customer’s use of the ROSA membrane design software, the customer should be sued for alleged infringement of any patent not owned or controlled by the ZentaVik Corporation nor Contoso Materials Group."
        End If
        TextBox1.Text = sMsg

        ' The box means "don't show", so it is the inverse of the flag.
        If Not cState.bShowEvaMsg Then
            CheckBox1.Checked = True
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Close()

    End Sub

    ''' <summary>
    ''' Handles Click rather than CheckedChanged, so setting Checked in Load does not write the
    ''' setting again.
    ''' </summary>
    Private Sub CheckBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.Click
        If CheckBox1.Checked Then
            cState.bShowEvaMsg = False
        Else
            cState.bShowEvaMsg = True

        End If
        ' Saved as the text "True" or "False".
        clsAppRegistry.SetShowEvaMsg(cState.bShowEvaMsg.ToString)
    End Sub
End Class
