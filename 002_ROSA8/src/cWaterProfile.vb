Option Strict Off
Option Explicit On
''' <summary>
''' The water profile being exchanged between the Feedwater tab and the water library
''' (frmWaterLib): ion concentrations in mg/l, pH and the temperature in both units. bHasValues
''' tells that the fields hold a profile. A profile is kept as one small XML file in the water
''' library folder, named after the profile:
''' &lt;WaterProfile&gt;&lt;NH4&gt;..&lt;/NH4&gt; … &lt;H3BO3/&gt;&lt;pH/&gt;&lt;TempC/&gt;&lt;TempF/&gt;&lt;/WaterProfile&gt;,
''' numbers written culture-independently.
''' </summary>
Public Class cWaterProfile
    Public Shared bHasValues As Boolean
    Public Shared dNH4, dK, dNa, dMg, dCa, dSr, dBa, dCO3, dHCO3, dNO3, dCl, dF, dSO4, dSiO2, dH3BO3 As Double
    Public Shared dPh As Double
    Public Shared dTempC As Double
    Public Shared dTempF As Double

    ''' <summary>
    ''' Element names of the file, in the order of the fields.
    ''' </summary>
    Private Shared ReadOnly sNames() As String = {"NH4", "K", "Na", "Mg", "Ca", "Sr", "Ba", "CO3", "HCO3", "NO3", "Cl", "F", "SO4", "SiO2", "H3BO3", "pH", "TempC", "TempF"}

    Public Shared Sub Clear()
        bHasValues = False
        SetValues(New Double(UBound(sNames)) {})
    End Sub

    ''' <summary>
    ''' Writes the current fields to sFile (the folder is created when missing).
    ''' </summary>
    Public Shared Sub Save(ByVal sFile As String)
        Dim xDoc As New System.Xml.XmlDocument
        Dim xRoot As System.Xml.XmlElement
        Dim dValues() As Double = GetValues()
        Dim i As Short

        xDoc.AppendChild(xDoc.CreateXmlDeclaration("1.0", "utf-8", Nothing))
        xRoot = xDoc.CreateElement("WaterProfile")
        xDoc.AppendChild(xRoot)
        For i = 0 To UBound(sNames)
            xRoot.AppendChild(xDoc.CreateElement(sNames(i))).InnerText = System.Xml.XmlConvert.ToString(dValues(i))
        Next i
        System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(sFile))
        xDoc.Save(sFile)
    End Sub

    ''' <summary>
    ''' Fills the fields from sFile and sets bHasValues. A value missing from the file reads as 0.
    ''' </summary>
    Public Shared Sub Load(ByVal sFile As String)
        Dim xDoc As New System.Xml.XmlDocument
        Dim xNode As System.Xml.XmlNode
        Dim dValues(UBound(sNames)) As Double
        Dim i As Short

        xDoc.Load(sFile)
        For i = 0 To UBound(sNames)
            xNode = xDoc.SelectSingleNode("/WaterProfile/" & sNames(i))
            If Not xNode Is Nothing Then
                If xNode.InnerText <> "" Then dValues(i) = System.Xml.XmlConvert.ToDouble(xNode.InnerText)
            End If
        Next i
        SetValues(dValues)
        bHasValues = True
    End Sub

    Private Shared Function GetValues() As Double()
        Return New Double() {dNH4, dK, dNa, dMg, dCa, dSr, dBa, dCO3, dHCO3, dNO3, dCl, dF, dSO4, dSiO2, dH3BO3, dPh, dTempC, dTempF}
    End Function

    Private Shared Sub SetValues(ByVal d() As Double)
        dNH4 = d(0) : dK = d(1) : dNa = d(2) : dMg = d(3) : dCa = d(4) : dSr = d(5) : dBa = d(6) : dCO3 = d(7)
        dHCO3 = d(8) : dNO3 = d(9) : dCl = d(10) : dF = d(11) : dSO4 = d(12) : dSiO2 = d(13) : dH3BO3 = d(14)
        dPh = d(15) : dTempC = d(16) : dTempF = d(17)
    End Sub

End Class
