<?xml version="1.0" encoding="UTF-8"?>
<!-- Overview report stylesheet (Chinese): case header, per pass the summary, stages, streams and warnings.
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
        <title>概要报告 - <xsl:value-of select="ROSAresult/@Name"/></title>
        <style type="text/css">body{font-family:Arial,Helvetica,sans-serif;font-size:10pt} table{border-collapse:collapse;margin:4px 0 10px 0} th,td{border:1px solid #999;padding:2px 6px} th{background:#e4e4e4;text-align:left} td.n{text-align:right} h1{font-size:16pt} h2{font-size:13pt;background:#1f4e79;color:#fff;padding:3px 6px} h3{font-size:11pt;margin:10px 0 2px 0}</style>
      </head>
      <body>
        <h1>概要报告</h1>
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
    <h2>段 <xsl:value-of select="@Name"/></h2>
    <h3>段汇总</h3>
    <table>
      <xsl:for-each select="PassSummary/*|MeanNetDrivingPressure|PassPower|SpecificEnergy">
        <tr><th><xsl:call-template name="label"/></th><td class="n"><xsl:value-of select="@Value"/></td>
          <td><xsl:value-of select="@Units"/><xsl:if test="@ChemName != ''"> (<xsl:value-of select="@ChemName"/>)</xsl:if>&#160;</td></tr>
      </xsl:for-each>
    </table>

    <h3>级</h3>
    <table>
      <tr><th>级</th><th>元件</th><th>压力容器数</th><th>每个压力容器的元件数</th>
        <xsl:for-each select="StageSummary/Stage[1]/*[@Units]"><th><xsl:call-template name="label"/> (<xsl:value-of select="@Units"/>)</th></xsl:for-each>
      </tr>
      <xsl:for-each select="StageSummary/Stage">
        <tr><td><xsl:value-of select="@Name"/></td><td><xsl:value-of select="@Element"/>&#160;</td>
          <td class="n"><xsl:value-of select="@NumberPV"/></td><td class="n"><xsl:value-of select="@NumberElements"/></td>
          <xsl:for-each select="*[@Units]"><td class="n"><xsl:value-of select="@Value"/></td></xsl:for-each>
        </tr>
      </xsl:for-each>
    </table>

    <h3>物流</h3>
    <table>
      <tr><th>物流</th><th>#</th><th>流量 (<xsl:value-of select="$fu"/>)</th><th>压力 (<xsl:value-of select="$pu"/>)</th>
        <th>TDS (<xsl:value-of select="$tu"/>)</th><th>pH</th><th>CO2 (mg/l)</th><th>硼 (mg/l)</th></tr>
      <xsl:for-each select="PassStreams[1]/*">
        <tr><td><xsl:call-template name="label"/></td><td><xsl:value-of select="@StreamNumber"/>&#160;</td>
          <td class="n"><xsl:value-of select="@Flow"/></td><td class="n"><xsl:value-of select="@Pressure"/></td>
          <td class="n"><xsl:value-of select="@TDS"/></td><td class="n"><xsl:value-of select="@pH"/></td>
          <td class="n"><xsl:value-of select="@CO2"/></td><td class="n"><xsl:value-of select="@Boron"/></td></tr>
      </xsl:for-each>
    </table>

    <h3>设计警告</h3>
    <ul><xsl:apply-templates select="DesignWarnings/Warning"/></ul>
    <h3>溶解度警告</h3>
    <ul><xsl:apply-templates select="SolubilityWarnings/Warning"/></ul>
  </xsl:template>

  <!-- warning keys (with arguments P1..Pn) as sentences -->
  <xsl:template match="Warning">
    <li>
      <xsl:choose>
        <xsl:when test=". = '-None-'">无</xsl:when>
        <xsl:when test=". = 'ElementRecoveryExceeded'"><xsl:value-of select="@P1"/> 的元件回收率超过设计导则值 <xsl:value-of select="@P2"/><xsl:text> </xsl:text><xsl:value-of select="@P3"/>。</xsl:when>
        <xsl:when test=". = 'FeedFlowExceeded'"><xsl:value-of select="@P1"/> 的元件进水流量超过设计导则值 <xsl:value-of select="@P2"/><xsl:text> </xsl:text><xsl:value-of select="@P3"/>。</xsl:when>
        <xsl:when test=". = 'PermeateFlowExceeded'"><xsl:value-of select="@P1"/> 的元件产水流量超过设计导则值 <xsl:value-of select="@P2"/><xsl:text> </xsl:text><xsl:value-of select="@P3"/>。</xsl:when>
        <xsl:when test=". = 'ConcentrateTooLow'"><xsl:value-of select="@P1"/> 的元件浓水流量低于设计导则值 <xsl:value-of select="@P2"/><xsl:text> </xsl:text><xsl:value-of select="@P3"/>。</xsl:when>
        <xsl:when test=". = 'FeedPressureExceeded'"><xsl:value-of select="@P1"/> 的元件进水压力超过限值 <xsl:value-of select="@P2"/><xsl:text> </xsl:text><xsl:value-of select="@P3"/>。</xsl:when>
        <xsl:when test=". = 'ElementObsolete'"><xsl:value-of select="@P1"/> 为已淘汰元件，请考虑选用现行产品。</xsl:when>
        <xsl:when test=". = 'ZeroFlux'">一个或多个元件不产水（通量为零），请检查设计。</xsl:when>
        <xsl:when test=". = 'TempLow'">进水温度处于允许范围的下限。</xsl:when>
        <xsl:when test=". = 'TempHigh'">进水温度高于推荐范围，请检查元件的温度限值。</xsl:when>
        <xsl:when test=". = 'TempBeyondLimit'">进水温度超出允许范围，计算采用了最接近的允许温度。</xsl:when>
        <xsl:when test=". = 'LangelierHigh'">浓水的朗格利尔饱和指数大于 0：可能产生碳酸钙结垢。</xsl:when>
        <xsl:when test=". = 'StiffDavisHigh'">浓水的斯蒂夫-戴维斯稳定指数大于 0：可能产生碳酸钙结垢。</xsl:when>
        <xsl:when test=". = 'SaturatedChem'">浓水中的 <xsl:value-of select="@P1"/> 超过其溶解度极限。</xsl:when>
        <xsl:when test=". = 'AntiscalantsRequired'">可能需要投加阻垢剂或加酸。</xsl:when>
        <xsl:otherwise><xsl:value-of select="."/><xsl:for-each select="@*"><xsl:text> </xsl:text><xsl:value-of select="."/></xsl:for-each></xsl:otherwise>
      </xsl:choose>
    </li>
  </xsl:template>

  <!-- caption of the context element (or of $k) -->
  <xsl:template name="label">
    <xsl:param name="k" select="name()"/>
    <xsl:choose>
      <xsl:when test="$k = 'ROSAVersion'">程序版本</xsl:when>
      <xsl:when test="$k = 'ProjectName'">项目</xsl:when>
      <xsl:when test="$k = 'AnalysisBy'">编制人</xsl:when>
      <xsl:when test="$k = 'Company'">公司</xsl:when>
      <xsl:when test="$k = 'Case'">方案</xsl:when>
      <xsl:when test="$k = 'AnalysisDate'">日期</xsl:when>
      <xsl:when test="$k = 'ProjectInformation'">项目信息</xsl:when>
      <xsl:when test="$k = 'CaseNotes'">方案备注</xsl:when>
      <xsl:when test="$k = 'HPPumpFlow'">高压泵流量</xsl:when>
      <xsl:when test="$k = 'FeedFlow' and parent::PassSummary">原水流量</xsl:when>
      <xsl:when test="$k = 'FeedFlow'">进水流量</xsl:when>
      <xsl:when test="$k = 'FeedPressure'">进水压力</xsl:when>
      <xsl:when test="$k = 'FoulingFactor'">污染因子</xsl:when>
      <xsl:when test="$k = 'ChemDose'">加药量</xsl:when>
      <xsl:when test="$k = 'WaterType'">水源类型</xsl:when>
      <xsl:when test="$k = 'TotalActiveArea'">总有效面积</xsl:when>
      <xsl:when test="$k = 'NumberElements'">元件数量</xsl:when>
      <xsl:when test="$k = 'PermeateFlow'">产水流量</xsl:when>
      <xsl:when test="$k = 'BlendedPermeateFlow'">混合产水流量</xsl:when>
      <xsl:when test="$k = 'SplitStream'">分流产水流量</xsl:when>
      <xsl:when test="$k = 'TotalSystemProduct'">系统总产水</xsl:when>
      <xsl:when test="$k = 'Recovery'">段回收率</xsl:when>
      <xsl:when test="$k = 'SystemRecovery'">系统回收率</xsl:when>
      <xsl:when test="$k = 'FeedTemperature'">进水温度</xsl:when>
      <xsl:when test="$k = 'OsmoticPressureFeed'">渗透压（进水）</xsl:when>
      <xsl:when test="$k = 'OsmoticPressureConcentrate'">渗透压（浓水）</xsl:when>
      <xsl:when test="$k = 'OsmoticPressureMean'">渗透压（平均）</xsl:when>
      <xsl:when test="$k = 'FeedTDS'">进水 TDS</xsl:when>
      <xsl:when test="$k = 'SidestreamFlow'">侧流流量</xsl:when>
      <xsl:when test="$k = 'SidestreamRatio'">侧流浓缩倍数</xsl:when>
      <xsl:when test="$k = 'AverageSystemFlux'">平均通量</xsl:when>
      <xsl:when test="$k = 'MeanNetDrivingPressure'">平均净驱动压力</xsl:when>
      <xsl:when test="$k = 'PassPower'">功率</xsl:when>
      <xsl:when test="$k = 'SpecificEnergy'">比能耗</xsl:when>
      <xsl:when test="$k = 'RecircFlow'">循环流量</xsl:when>
      <xsl:when test="$k = 'ConcFlow'">浓水流量</xsl:when>
      <xsl:when test="$k = 'ConcPress'">浓水压力</xsl:when>
      <xsl:when test="$k = 'PermFlow'">产水流量</xsl:when>
      <xsl:when test="$k = 'AvgFlux'">平均通量</xsl:when>
      <xsl:when test="$k = 'PermPress'">产水压力</xsl:when>
      <xsl:when test="$k = 'BoostPress'">增压压力</xsl:when>
      <xsl:when test="$k = 'PermTDS'">产水 TDS</xsl:when>
      <xsl:when test="$k = 'RawFeed'">原水</xsl:when>
      <xsl:when test="$k = 'InitialAdjustedFeed'">循环前进水</xsl:when>
      <xsl:when test="$k = 'AdjustedFeed'">第 1 级进水</xsl:when>
      <xsl:when test="$k = 'Concentrate'">浓水</xsl:when>
      <xsl:when test="$k = 'Permeate'">产水</xsl:when>
      <xsl:when test="$k = 'ScFeed'">原水</xsl:when>
      <xsl:when test="$k = 'ScAdjustedFeed'">调节后进水</xsl:when>
      <xsl:when test="$k = 'ScConcentrate'">浓水</xsl:when>
      <xsl:when test="$k = 'ScPass2Concentrate'">第 2 段浓水</xsl:when>
      <xsl:when test="$k = 'ScpH'">pH</xsl:when>
      <xsl:when test="$k = 'ScLSI'">朗格利尔饱和指数</xsl:when>
      <xsl:when test="$k = 'ScStiffDavis'">斯蒂夫-戴维斯稳定指数</xsl:when>
      <xsl:when test="$k = 'ScIonStrength'">离子强度</xsl:when>
      <xsl:when test="$k = 'ScTDS'">TDS (mg/l)</xsl:when>
      <xsl:when test="$k = 'ScHCO3'">HCO3 (mg/l)</xsl:when>
      <xsl:when test="$k = 'ScCO2'">CO2 (mg/l)</xsl:when>
      <xsl:when test="$k = 'ScCO3'">CO3 (mg/l)</xsl:when>
      <xsl:when test="starts-with($k, 'Stream')">
        <xsl:variable name="s" select="substring($k, 7, 1)"/>
        <xsl:choose>
          <xsl:when test="$s = '2'">段进水</xsl:when>
          <xsl:when test="$s = '4'">循环水</xsl:when>
          <xsl:when test="$s = '5'">末级浓水</xsl:when>
          <xsl:when test="$s = '6'">系统浓水</xsl:when>
          <xsl:when test="$s = '8'">混合产水</xsl:when>
          <xsl:when test="$s = 'B'">旁路（混合）水</xsl:when>
          <xsl:when test="$s = 'R'">返回第 1 段的浓水</xsl:when>
          <xsl:when test="$k = 'StreamS2'">合并产水</xsl:when>
          <xsl:when test="$s = 'S'">分流产水（前端）</xsl:when>
          <xsl:otherwise><xsl:value-of select="$k"/></xsl:otherwise>
        </xsl:choose>
      </xsl:when>
      <xsl:otherwise><xsl:value-of select="$k"/></xsl:otherwise>
    </xsl:choose>
  </xsl:template>
</xsl:stylesheet>
