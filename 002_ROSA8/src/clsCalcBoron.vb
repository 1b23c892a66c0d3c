' Turns a solute collection into display rows. Up to the first 14 solutes get a row each, followed
' by a boron row and a CO2 row computed from the boron and carbonic acid species. Each row is
' built from a name, an index as text and a value as text. An error anywhere shows a message box,
' and the function then returns Nothing instead of a list.
Option Explicit On 

Imports System.Collections
Imports System.Windows.Forms

Public Class clsCalcBoron

    Public Shared Function BoronVal(ByVal colIons As colSolutes) As ArrayList
        ''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' BoronVal
        ' Lists the first 14 solute concentrations for
        ' display and appends boron (mg/l as B) and
        ' CO2 (mg/l as CO2)
        ''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim objSolute As cSolute
        Dim dH3BO3 As Double  ' in mg/l as boron
        Dim dH2CO3 As Double  ' in mg/l as CO2
        Dim nCount As Short
        Dim strShortName As String
        Dim list As ArrayList

        nCount = 0
        list = New ArrayList()
        strShortName = ""

        On Error GoTo L0
        For Each objSolute In colIons
            ' Solutes past the 14th get no display row, but every solute still goes through the
            ' boron and CO2 checks below.
            If nCount < 14 Then
                strShortName = objSolute.Component.Short_Name
                Select Case strShortName
                    Case "NA"
                        strShortName = "Na"
                    Case "MG"
                        strShortName = "Mg"
                    Case "CA"
                        strShortName = "Ca"
                    Case "SR"
                        strShortName = "Sr"
                    Case "BA"
                        strShortName = "Ba"
                    Case "CL"
                        strShortName = "Cl"
                    Case "SIO2"
                        strShortName = "SiO2"
                End Select
                list.Add(New clsListItem(strShortName, nCount.ToString, objSolute.Concentration.Value.ToString))
            End If
            ' H3BO3
            If objSolute.Component.Short_Name = "H3BO3" Then
                ' The H3BO3 and H2BO3 quotients are summed and later multiplied by 10.81. For
                ' example, 61.83 of H3BO3 gives 1, which ends up as 10.81 in the B row.
                dH3BO3 = dH3BO3 + (objSolute.Concentration.Value / 61.83)
            End If
            ' H2BO3
            If objSolute.Component.Short_Name = "H2BO3" Then
                dH3BO3 = dH3BO3 + (objSolute.Concentration.Value / 60.83)
            End If
            ' H2CO3
            If objSolute.Component.Short_Name = "H2CO3" Then
                ' This is an assignment rather than a sum, so if several H2CO3 entries occur only
                ' the last counts. For example, 62 becomes 44.
                dH2CO3 = objSolute.Concentration.Value * (44 / 62)
            End If
            nCount = nCount + 1
        Next objSolute

        dH3BO3 = dH3BO3 * 10.81
        ' The B and CO2 rows always take indexes 14 and 15, even when fewer than 14 solutes were
        ' listed.
        nCount = 14
        list.Add(New clsListItem("B", nCount.ToString, dH3BO3.ToString))
        nCount = 15
        list.Add(New clsListItem("CO2", nCount.ToString, dH2CO3.ToString))

        Return list

L0:
        MessageBox.Show(Err.Description, "clsCalcBoron", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Function

End Class
