<?xml version="1.0" encoding="UTF-8"?>
<!-- Overview report stylesheet (English): case header, per pass the summary, stages, streams and warnings.
     Input: the results document built by cReport.GenResults (root ROSAresult: CaseHeader, Pass*, ScalingCalculations, PassElements*),
     applied by cReport.CreateReport. Plain XSLT 1.0, output HTML. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" encoding="UTF-8"/>
  <!-- stream attributes that are not solutes -->
  <xsl:variable name="fixed" select="'|StreamNumber|Flow|Pressure|TDS|pH|CO2|Boron|'"/>

  <xsl:template match="/">
    <html>
      <head>
        <meta http-equiv="Content-Type" content="text/html; charset=utf-8"/>
        <title>Overview report - <xsl:value-of select="ROSAresult/@Name"/></title>
        <style type="text/css">body{font-family:Arial,Helvetica,sans-serif;font-size:10pt} table{border-collapse:collapse;margin:4px 0 10px 0} th,td{border:1px solid #999;padding:2px 6px} th{background:#e4e4e4;text-align:left} td.n{text-align:right} h1{font-size:16pt} h2{font-size:13pt;background:#1f4e79;color:#fff;padding:3px 6px} h3{font-size:11pt;margin:10px 0 2px 0}</style>
      </head>
      <body>
        <h1>Overview report</h1>
        <xsl:apply-templates select="ROSAresult/CaseHeader"/>
        <xsl:apply-templates select="ROSAresult/Pass"/>

      </body>
    </html>
  </xsl:template>

  <xsl:template match="CaseHeader">
    <table>
      <xsl:for-each select="ROSAVersion|ProjectName|AnalysisBy|Company|Case|AnalysisDate|ProjectInformation|CaseNotes">
        <tr><th><xsl:call-template name="label"/></th><td><xsl:value-of select="."/>&#160;</td></tr>
      </xsl:for-each>
    </table>
    <xsl:if test="normalize-space(ImagePath) != ''"><p><img src="img.gif" alt=""/></p></xsl:if>
  </xsl:template>

  <xsl:template match="Pass">
    <xsl:variable name="fu" select="PassSummary/FeedFlow/@Units"/>
    <xsl:variable name="pu" select="PassSummary/FeedPressure/@Units"/>
    <xsl:variable name="tu" select="PassSummary/FeedTDS/@Units"/>
    <h2>Pass <xsl:value-of select="@Name"/></h2>
    <h3>Pass summary</h3>
    <table>
      <xsl:for-each select="PassSummary/*|MeanNetDrivingPressure|PassPower|SpecificEnergy">
        <tr><th><xsl:call-template name="label"/></th><td class="n"><xsl:value-of select="@Value"/></td>
          <td><xsl:value-of select="@Units"/><xsl:if test="@ChemName != ''"> (<xsl:value-of select="@ChemName"/>)</xsl:if>&#160;</td></tr>
      </xsl:for-each>
    </table>

    <h3>Stages</h3>
    <table>
      <tr><th>Stage</th><th>Element</th><th>Vessels</th><th>Elements per vessel</th>
        <xsl:for-each select="StageSummary/Stage[1]/*[@Units]"><th><xsl:call-template name="label"/> (<xsl:value-of select="@Units"/>)</th></xsl:for-each>
      </tr>
      <xsl:for-each select="StageSummary/Stage">
        <tr><td><xsl:value-of select="@Name"/></td><td><xsl:value-of select="@Element"/>&#160;</td>
          <td class="n"><xsl:value-of select="@NumberPV"/></td><td class="n"><xsl:value-of select="@NumberElements"/></td>
          <xsl:for-each select="*[@Units]"><td class="n"><xsl:value-of select="@Value"/></td></xsl:for-each>
        </tr>
      </xsl:for-each>
    </table>

    <h3>Streams</h3>
    <table>
      <tr><th>Stream</th><th>#</th><th>Flow (<xsl:value-of select="$fu"/>)</th><th>Pressure (<xsl:value-of select="$pu"/>)</th>
        <th>TDS (<xsl:value-of select="$tu"/>)</th><th>pH</th><th>CO2 (mg/l)</th><th>Boron (mg/l)</th></tr>
      <xsl:for-each select="PassStreams[1]/*">
        <tr><td><xsl:call-template name="label"/></td><td><xsl:value-of select="@StreamNumber"/>&#160;</td>
          <td class="n"><xsl:value-of select="@Flow"/></td><td class="n"><xsl:value-of select="@Pressure"/></td>
          <td class="n"><xsl:value-of select="@TDS"/></td><td class="n"><xsl:value-of select="@pH"/></td>
          <td class="n"><xsl:value-of select="@CO2"/></td><td class="n"><xsl:value-of select="@Boron"/></td></tr>
      </xsl:for-each>
    </table>

    <h3>Design warnings</h3>
    <ul><xsl:apply-templates select="DesignWarnings/Warning"/></ul>
    <h3>Solubility warnings</h3>
    <ul><xsl:apply-templates select="SolubilityWarnings/Warning"/></ul>
  </xsl:template>

  <!-- warning keys (with arguments P1..Pn) as sentences -->
  <xsl:template match="Warning">
    <li>
      <xsl:choose>
        <xsl:when test=". = '-None-'">None</xsl:when>
        <xsl:when test=". = 'ElementRecoveryExceeded'">Element recovery exceeds the design guideline of <xsl:value-of select="@P2"/><xsl:text> </xsl:text><xsl:value-of select="@P3"/> for <xsl:value-of select="@P1"/>.</xsl:when>
        <xsl:when test=". = 'FeedFlowExceeded'">Element feed flow exceeds the design guideline of <xsl:value-of select="@P2"/><xsl:text> </xsl:text><xsl:value-of select="@P3"/> for <xsl:value-of select="@P1"/>.</xsl:when>
        <xsl:when test=". = 'PermeateFlowExceeded'">Element permeate flow exceeds the design guideline of <xsl:value-of select="@P2"/><xsl:text> </xsl:text><xsl:value-of select="@P3"/> for <xsl:value-of select="@P1"/>.</xsl:when>
        <xsl:when test=". = 'ConcentrateTooLow'">Element concentrate flow is below the design guideline of <xsl:value-of select="@P2"/><xsl:text> </xsl:text><xsl:value-of select="@P3"/> for <xsl:value-of select="@P1"/>.</xsl:when>
        <xsl:when test=". = 'FeedPressureExceeded'">Element feed pressure exceeds the limit of <xsl:value-of select="@P2"/><xsl:text> </xsl:text><xsl:value-of select="@P3"/> for <xsl:value-of select="@P1"/>.</xsl:when>
        <xsl:when test=". = 'ElementObsolete'"><xsl:value-of select="@P1"/> is an obsolete element; consider a current product.</xsl:when>
        <xsl:when test=". = 'ZeroFlux'">One or more elements produce no permeate (zero flux); please review the design.</xsl:when>
        <xsl:when test=". = 'TempLow'">The feed temperature is at the lower limit of the allowed range.</xsl:when>
        <xsl:when test=". = 'TempHigh'">The feed temperature is above the recommended range; check the temperature limit of the elements.</xsl:when>
        <xsl:when test=". = 'TempBeyondLimit'">The feed temperature is outside the allowed range; the calculation used the nearest allowed temperature.</xsl:when>
        <xsl:when test=". = 'LangelierHigh'">The Langelier Saturation Index of the concentrate is above 0: calcium carbonate scaling is likely.</xsl:when>
        <xsl:when test=". = 'StiffDavisHigh'">The Stiff &amp; Davis Stability Index of the concentrate is above 0: calcium carbonate scaling is likely.</xsl:when>
        <xsl:when test=". = 'SaturatedChem'"><xsl:value-of select="@P1"/> in the concentrate exceeds its solubility limit.</xsl:when>
        <xsl:when test=". = 'AntiscalantsRequired'">Antiscalant dosing or acid addition may be required.</xsl:when>
        <xsl:otherwise><xsl:value-of select="."/><xsl:for-each select="@*"><xsl:text> </xsl:text><xsl:value-of select="."/></xsl:for-each></xsl:otherwise>
      </xsl:choose>
    </li>
  </xsl:template>

  <!-- caption of the context element (or of $k) -->
  <xsl:template name="label">
    <xsl:param name="k" select="name()"/>
    <xsl:choose>
      <xsl:when test="$k = 'ROSAVersion'">Program version</xsl:when>
      <xsl:when test="$k = 'ProjectName'">Project</xsl:when>
      <xsl:when test="$k = 'AnalysisBy'">Prepared by</xsl:when>
      <xsl:when test="$k = 'Company'">Company</xsl:when>
      <xsl:when test="$k = 'Case'">Case</xsl:when>
      <xsl:when test="$k = 'AnalysisDate'">Date</xsl:when>
      <xsl:when test="$k = 'ProjectInformation'">Project information</xsl:when>
      <xsl:when test="$k = 'CaseNotes'">Case notes</xsl:when>
      <xsl:when test="$k = 'HPPumpFlow'">High-pressure pump flow</xsl:when>
      <xsl:when test="$k = 'FeedFlow' and parent::PassSummary">Raw water flow</xsl:when>
      <xsl:when test="$k = 'FeedFlow'">Feed flow</xsl:when>
      <xsl:when test="$k = 'FeedPressure'">Feed pressure</xsl:when>
      <xsl:when test="$k = 'FoulingFactor'">Fouling factor</xsl:when>
      <xsl:when test="$k = 'ChemDose'">Chemical dose</xsl:when>
      <xsl:when test="$k = 'WaterType'">Water type</xsl:when>
      <xsl:when test="$k = 'TotalActiveArea'">Total active area</xsl:when>
      <xsl:when test="$k = 'NumberElements'">Number of elements</xsl:when>
      <xsl:when test="$k = 'PermeateFlow'">Permeate flow</xsl:when>
      <xsl:when test="$k = 'BlendedPermeateFlow'">Blended permeate flow</xsl:when>
      <xsl:when test="$k = 'SplitStream'">Permeate split flow</xsl:when>
      <xsl:when test="$k = 'TotalSystemProduct'">Total system product</xsl:when>
      <xsl:when test="$k = 'Recovery'">Pass recovery</xsl:when>
      <xsl:when test="$k = 'SystemRecovery'">System recovery</xsl:when>
      <xsl:when test="$k = 'FeedTemperature'">Feed temperature</xsl:when>
      <xsl:when test="$k = 'OsmoticPressureFeed'">Osmotic pressure, feed</xsl:when>
      <xsl:when test="$k = 'OsmoticPressureConcentrate'">Osmotic pressure, concentrate</xsl:when>
      <xsl:when test="$k = 'OsmoticPressureMean'">Osmotic pressure, average</xsl:when>
      <xsl:when test="$k = 'FeedTDS'">Feed TDS</xsl:when>
      <xsl:when test="$k = 'SidestreamFlow'">Side-stream flow</xsl:when>
      <xsl:when test="$k = 'SidestreamRatio'">Side-stream concentration ratio</xsl:when>
      <xsl:when test="$k = 'AverageSystemFlux'">Average flux</xsl:when>
      <xsl:when test="$k = 'MeanNetDrivingPressure'">Average net driving pressure</xsl:when>
      <xsl:when test="$k = 'PassPower'">Power</xsl:when>
      <xsl:when test="$k = 'SpecificEnergy'">Specific energy</xsl:when>
      <xsl:when test="$k = 'RecircFlow'">Recirculation flow</xsl:when>
      <xsl:when test="$k = 'ConcFlow'">Concentrate flow</xsl:when>
      <xsl:when test="$k = 'ConcPress'">Concentrate pressure</xsl:when>
      <xsl:when test="$k = 'PermFlow'">Permeate flow</xsl:when>
      <xsl:when test="$k = 'AvgFlux'">Average flux</xsl:when>
      <xsl:when test="$k = 'PermPress'">Permeate pressure</xsl:when>
      <xsl:when test="$k = 'BoostPress'">Booster pressure</xsl:when>
      <xsl:when test="$k = 'PermTDS'">Permeate TDS</xsl:when>
      <xsl:when test="$k = 'RawFeed'">Raw water</xsl:when>
      <xsl:when test="$k = 'InitialAdjustedFeed'">Feed before recycle</xsl:when>
      <xsl:when test="$k = 'AdjustedFeed'">Feed to stage 1</xsl:when>
      <xsl:when test="$k = 'Concentrate'">Concentrate</xsl:when>
      <xsl:when test="$k = 'Permeate'">Permeate</xsl:when>
      <xsl:when test="$k = 'ScFeed'">Raw water</xsl:when>
      <xsl:when test="$k = 'ScAdjustedFeed'">Adjusted feed</xsl:when>
      <xsl:when test="$k = 'ScConcentrate'">Concentrate</xsl:when>
      <xsl:when test="$k = 'ScPass2Concentrate'">Pass 2 concentrate</xsl:when>
      <xsl:when test="$k = 'ScpH'">pH</xsl:when>
      <xsl:when test="$k = 'ScLSI'">Langelier Saturation Index</xsl:when>
      <xsl:when test="$k = 'ScStiffDavis'">Stiff &amp; Davis Stability Index</xsl:when>
      <xsl:when test="$k = 'ScIonStrength'">Ionic strength</xsl:when>
      <xsl:when test="$k = 'ScTDS'">TDS (mg/l)</xsl:when>
      <xsl:when test="$k = 'ScHCO3'">HCO3 (mg/l)</xsl:when>
      <xsl:when test="$k = 'ScCO2'">CO2 (mg/l)</xsl:when>
      <xsl:when test="$k = 'ScCO3'">CO3 (mg/l)</xsl:when>
      <xsl:when test="starts-with($k, 'Stream')">
        <xsl:variable name="s" select="substring($k, 7, 1)"/>
        <xsl:choose>
          <xsl:when test="$s = '2'">Pass feed</xsl:when>
          <xsl:when test="$s = '4'">Recycle</xsl:when>
          <xsl:when test="$s = '5'">Last-stage concentrate</xsl:when>
          <xsl:when test="$s = '6'">System concentrate</xsl:when>
          <xsl:when test="$s = '8'">Blended product</xsl:when>
          <xsl:when test="$s = 'B'">Bypass (blend) stream</xsl:when>
          <xsl:when test="$s = 'R'">Concentrate recycle to pass 1</xsl:when>
          <xsl:when test="$k = 'StreamS2'">Combined product</xsl:when>
          <xsl:when test="$s = 'S'">Permeate split (front)</xsl:when>
          <xsl:otherwise><xsl:value-of select="$k"/></xsl:otherwise>
        </xsl:choose>
      </xsl:when>
      <xsl:otherwise><xsl:value-of select="$k"/></xsl:otherwise>
    </xsl:choose>
  </xsl:template>
</xsl:stylesheet>
