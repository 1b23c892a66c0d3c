<?xml version="1.0" encoding="UTF-8"?>
<!-- Overview report stylesheet (Spanish): case header, per pass the summary, stages, streams and warnings.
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
        <title>Informe resumido - <xsl:value-of select="ROSAresult/@Name"/></title>
        <style type="text/css">body{font-family:Arial,Helvetica,sans-serif;font-size:10pt} table{border-collapse:collapse;margin:4px 0 10px 0} th,td{border:1px solid #999;padding:2px 6px} th{background:#e4e4e4;text-align:left} td.n{text-align:right} h1{font-size:16pt} h2{font-size:13pt;background:#1f4e79;color:#fff;padding:3px 6px} h3{font-size:11pt;margin:10px 0 2px 0}</style>
      </head>
      <body>
        <h1>Informe resumido</h1>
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
    <h2>Paso <xsl:value-of select="@Name"/></h2>
    <h3>Resumen del paso</h3>
    <table>
      <xsl:for-each select="PassSummary/*|MeanNetDrivingPressure|PassPower|SpecificEnergy">
        <tr><th><xsl:call-template name="label"/></th><td class="n"><xsl:value-of select="@Value"/></td>
          <td><xsl:value-of select="@Units"/><xsl:if test="@ChemName != ''"> (<xsl:value-of select="@ChemName"/>)</xsl:if>&#160;</td></tr>
      </xsl:for-each>
    </table>

    <h3>Etapas</h3>
    <table>
      <tr><th>Etapa</th><th>Elemento</th><th>Recipientes</th><th>Elementos por recipiente</th>
        <xsl:for-each select="StageSummary/Stage[1]/*[@Units]"><th><xsl:call-template name="label"/> (<xsl:value-of select="@Units"/>)</th></xsl:for-each>
      </tr>
      <xsl:for-each select="StageSummary/Stage">
        <tr><td><xsl:value-of select="@Name"/></td><td><xsl:value-of select="@Element"/>&#160;</td>
          <td class="n"><xsl:value-of select="@NumberPV"/></td><td class="n"><xsl:value-of select="@NumberElements"/></td>
          <xsl:for-each select="*[@Units]"><td class="n"><xsl:value-of select="@Value"/></td></xsl:for-each>
        </tr>
      </xsl:for-each>
    </table>

    <h3>Corrientes</h3>
    <table>
      <tr><th>Corriente</th><th>#</th><th>Caudal (<xsl:value-of select="$fu"/>)</th><th>Presión (<xsl:value-of select="$pu"/>)</th>
        <th>TDS (<xsl:value-of select="$tu"/>)</th><th>pH</th><th>CO2 (mg/l)</th><th>Boro (mg/l)</th></tr>
      <xsl:for-each select="PassStreams[1]/*">
        <tr><td><xsl:call-template name="label"/></td><td><xsl:value-of select="@StreamNumber"/>&#160;</td>
          <td class="n"><xsl:value-of select="@Flow"/></td><td class="n"><xsl:value-of select="@Pressure"/></td>
          <td class="n"><xsl:value-of select="@TDS"/></td><td class="n"><xsl:value-of select="@pH"/></td>
          <td class="n"><xsl:value-of select="@CO2"/></td><td class="n"><xsl:value-of select="@Boron"/></td></tr>
      </xsl:for-each>
    </table>

    <h3>Advertencias de diseño</h3>
    <ul><xsl:apply-templates select="DesignWarnings/Warning"/></ul>
    <h3>Advertencias de solubilidad</h3>
    <ul><xsl:apply-templates select="SolubilityWarnings/Warning"/></ul>
  </xsl:template>

  <!-- warning keys (with arguments P1..Pn) as sentences -->
  <xsl:template match="Warning">
    <li>
      <xsl:choose>
        <xsl:when test=". = '-None-'">Ninguna</xsl:when>
        <xsl:when test=". = 'ElementRecoveryExceeded'">La recuperación del elemento supera el valor guía de diseño de <xsl:value-of select="@P2"/><xsl:text> </xsl:text><xsl:value-of select="@P3"/> para <xsl:value-of select="@P1"/>.</xsl:when>
        <xsl:when test=". = 'FeedFlowExceeded'">El caudal de alimentación del elemento supera el valor guía de diseño de <xsl:value-of select="@P2"/><xsl:text> </xsl:text><xsl:value-of select="@P3"/> para <xsl:value-of select="@P1"/>.</xsl:when>
        <xsl:when test=". = 'PermeateFlowExceeded'">El caudal de permeado del elemento supera el valor guía de diseño de <xsl:value-of select="@P2"/><xsl:text> </xsl:text><xsl:value-of select="@P3"/> para <xsl:value-of select="@P1"/>.</xsl:when>
        <xsl:when test=". = 'ConcentrateTooLow'">El caudal de concentrado del elemento es inferior al valor guía de diseño de <xsl:value-of select="@P2"/><xsl:text> </xsl:text><xsl:value-of select="@P3"/> para <xsl:value-of select="@P1"/>.</xsl:when>
        <xsl:when test=". = 'FeedPressureExceeded'">La presión de alimentación del elemento supera el límite de <xsl:value-of select="@P2"/><xsl:text> </xsl:text><xsl:value-of select="@P3"/> para <xsl:value-of select="@P1"/>.</xsl:when>
        <xsl:when test=". = 'ElementObsolete'"><xsl:value-of select="@P1"/> es un elemento obsoleto; considere un producto actual.</xsl:when>
        <xsl:when test=". = 'ZeroFlux'">Uno o más elementos no producen permeado (flujo cero); revise el diseño.</xsl:when>
        <xsl:when test=". = 'TempLow'">La temperatura de alimentación está en el límite inferior del intervalo permitido.</xsl:when>
        <xsl:when test=". = 'TempHigh'">La temperatura de alimentación supera el intervalo recomendado; compruebe el límite de temperatura de los elementos.</xsl:when>
        <xsl:when test=". = 'TempBeyondLimit'">La temperatura de alimentación está fuera del intervalo permitido; el cálculo usó la temperatura permitida más próxima.</xsl:when>
        <xsl:when test=". = 'LangelierHigh'">El índice de saturación de Langelier del concentrado es mayor que 0: es probable la incrustación de carbonato cálcico.</xsl:when>
        <xsl:when test=". = 'StiffDavisHigh'">El índice de estabilidad de Stiff y Davis del concentrado es mayor que 0: es probable la incrustación de carbonato cálcico.</xsl:when>
        <xsl:when test=". = 'SaturatedChem'"><xsl:value-of select="@P1"/> en el concentrado supera su límite de solubilidad.</xsl:when>
        <xsl:when test=". = 'AntiscalantsRequired'">Puede ser necesaria la dosificación de antiincrustante o la adición de ácido.</xsl:when>
        <xsl:otherwise><xsl:value-of select="."/><xsl:for-each select="@*"><xsl:text> </xsl:text><xsl:value-of select="."/></xsl:for-each></xsl:otherwise>
      </xsl:choose>
    </li>
  </xsl:template>

  <!-- caption of the context element (or of $k) -->
  <xsl:template name="label">
    <xsl:param name="k" select="name()"/>
    <xsl:choose>
      <xsl:when test="$k = 'ROSAVersion'">Versión del programa</xsl:when>
      <xsl:when test="$k = 'ProjectName'">Proyecto</xsl:when>
      <xsl:when test="$k = 'AnalysisBy'">Preparado por</xsl:when>
      <xsl:when test="$k = 'Company'">Empresa</xsl:when>
      <xsl:when test="$k = 'Case'">Caso</xsl:when>
      <xsl:when test="$k = 'AnalysisDate'">Fecha</xsl:when>
      <xsl:when test="$k = 'ProjectInformation'">Información del proyecto</xsl:when>
      <xsl:when test="$k = 'CaseNotes'">Notas del caso</xsl:when>
      <xsl:when test="$k = 'HPPumpFlow'">Caudal de la bomba de alta presión</xsl:when>
      <xsl:when test="$k = 'FeedFlow' and parent::PassSummary">Caudal de agua bruta</xsl:when>
      <xsl:when test="$k = 'FeedFlow'">Caudal de alimentación</xsl:when>
      <xsl:when test="$k = 'FeedPressure'">Presión de alimentación</xsl:when>
      <xsl:when test="$k = 'FoulingFactor'">Factor de ensuciamiento</xsl:when>
      <xsl:when test="$k = 'ChemDose'">Dosis química</xsl:when>
      <xsl:when test="$k = 'WaterType'">Tipo de agua</xsl:when>
      <xsl:when test="$k = 'TotalActiveArea'">Área activa total</xsl:when>
      <xsl:when test="$k = 'NumberElements'">Número de elementos</xsl:when>
      <xsl:when test="$k = 'PermeateFlow'">Caudal de permeado</xsl:when>
      <xsl:when test="$k = 'BlendedPermeateFlow'">Caudal de permeado mezclado</xsl:when>
      <xsl:when test="$k = 'SplitStream'">Caudal de permeado dividido</xsl:when>
      <xsl:when test="$k = 'TotalSystemProduct'">Producto total del sistema</xsl:when>
      <xsl:when test="$k = 'Recovery'">Recuperación del paso</xsl:when>
      <xsl:when test="$k = 'SystemRecovery'">Recuperación del sistema</xsl:when>
      <xsl:when test="$k = 'FeedTemperature'">Temperatura de alimentación</xsl:when>
      <xsl:when test="$k = 'OsmoticPressureFeed'">Presión osmótica, alimentación</xsl:when>
      <xsl:when test="$k = 'OsmoticPressureConcentrate'">Presión osmótica, concentrado</xsl:when>
      <xsl:when test="$k = 'OsmoticPressureMean'">Presión osmótica, media</xsl:when>
      <xsl:when test="$k = 'FeedTDS'">TDS de alimentación</xsl:when>
      <xsl:when test="$k = 'SidestreamFlow'">Caudal de corriente lateral</xsl:when>
      <xsl:when test="$k = 'SidestreamRatio'">Factor de concentración de la corriente lateral</xsl:when>
      <xsl:when test="$k = 'AverageSystemFlux'">Flujo medio</xsl:when>
      <xsl:when test="$k = 'MeanNetDrivingPressure'">Presión neta de impulsión media</xsl:when>
      <xsl:when test="$k = 'PassPower'">Potencia</xsl:when>
      <xsl:when test="$k = 'SpecificEnergy'">Energía específica</xsl:when>
      <xsl:when test="$k = 'RecircFlow'">Caudal de recirculación</xsl:when>
      <xsl:when test="$k = 'ConcFlow'">Caudal de concentrado</xsl:when>
      <xsl:when test="$k = 'ConcPress'">Presión de concentrado</xsl:when>
      <xsl:when test="$k = 'PermFlow'">Caudal de permeado</xsl:when>
      <xsl:when test="$k = 'AvgFlux'">Flujo medio</xsl:when>
      <xsl:when test="$k = 'PermPress'">Presión de permeado</xsl:when>
      <xsl:when test="$k = 'BoostPress'">Presión de refuerzo</xsl:when>
      <xsl:when test="$k = 'PermTDS'">TDS de permeado</xsl:when>
      <xsl:when test="$k = 'RawFeed'">Agua bruta</xsl:when>
      <xsl:when test="$k = 'InitialAdjustedFeed'">Alimentación antes de la recirculación</xsl:when>
      <xsl:when test="$k = 'AdjustedFeed'">Alimentación a la etapa 1</xsl:when>
      <xsl:when test="$k = 'Concentrate'">Concentrado</xsl:when>
      <xsl:when test="$k = 'Permeate'">Permeado</xsl:when>
      <xsl:when test="$k = 'ScFeed'">Agua bruta</xsl:when>
      <xsl:when test="$k = 'ScAdjustedFeed'">Alimentación ajustada</xsl:when>
      <xsl:when test="$k = 'ScConcentrate'">Concentrado</xsl:when>
      <xsl:when test="$k = 'ScPass2Concentrate'">Concentrado del paso 2</xsl:when>
      <xsl:when test="$k = 'ScpH'">pH</xsl:when>
      <xsl:when test="$k = 'ScLSI'">Índice de saturación de Langelier</xsl:when>
      <xsl:when test="$k = 'ScStiffDavis'">Índice de estabilidad de Stiff y Davis</xsl:when>
      <xsl:when test="$k = 'ScIonStrength'">Fuerza iónica</xsl:when>
      <xsl:when test="$k = 'ScTDS'">TDS (mg/l)</xsl:when>
      <xsl:when test="$k = 'ScHCO3'">HCO3 (mg/l)</xsl:when>
      <xsl:when test="$k = 'ScCO2'">CO2 (mg/l)</xsl:when>
      <xsl:when test="$k = 'ScCO3'">CO3 (mg/l)</xsl:when>
      <xsl:when test="starts-with($k, 'Stream')">
        <xsl:variable name="s" select="substring($k, 7, 1)"/>
        <xsl:choose>
          <xsl:when test="$s = '2'">Alimentación del paso</xsl:when>
          <xsl:when test="$s = '4'">Recirculación</xsl:when>
          <xsl:when test="$s = '5'">Concentrado de la última etapa</xsl:when>
          <xsl:when test="$s = '6'">Concentrado del sistema</xsl:when>
          <xsl:when test="$s = '8'">Producto mezclado</xsl:when>
          <xsl:when test="$s = 'B'">Corriente de derivación (mezcla)</xsl:when>
          <xsl:when test="$s = 'R'">Concentrado recirculado al paso 1</xsl:when>
          <xsl:when test="$k = 'StreamS2'">Producto combinado</xsl:when>
          <xsl:when test="$s = 'S'">Permeado dividido (frontal)</xsl:when>
          <xsl:otherwise><xsl:value-of select="$k"/></xsl:otherwise>
        </xsl:choose>
      </xsl:when>
      <xsl:otherwise><xsl:value-of select="$k"/></xsl:otherwise>
    </xsl:choose>
  </xsl:template>
</xsl:stylesheet>
