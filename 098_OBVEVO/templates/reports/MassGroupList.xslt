<?xml version="1.0" encoding="utf-8"?>
<!-- The estate's groups with their totals, then the VAT and cash groups with theirs. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:import href="common.xslt"/>
  <xsl:variable name="title">Конкурсная масса по группам</xsl:variable>
  <xsl:template match="parameters" mode="before"><p><xsl:value-of select="DebtorName"/></p></xsl:template>
  <xsl:template name="head"><tr><th>Группа</th><th>Количество</th><th>Балансовая стоимость</th><th>Остаточная стоимость</th><th>Оценочная стоимость</th><th>Цена продажи</th></tr></xsl:template>
  <xsl:template match="MassaGroup|ItogoGroup" mode="row"><tr><td><xsl:value-of select="GroupName"/></td><td><xsl:value-of select="NumberOfItems"/></td><td><xsl:value-of select="BalansStoimost"/></td><td><xsl:value-of select="OstatochnStoimost"/></td><td><xsl:value-of select="OtsenochStoimost"/></td><td><xsl:value-of select="TsenaProdaji"/></td></tr></xsl:template>
  <xsl:template match="parameters" mode="after">
    <table>
      <tr><th>Группа</th><th>Количество</th><th>Сумма</th></tr>
      <xsl:for-each select="MassaGroupNDS|ItogoGroupNDS"><tr><td><xsl:value-of select="GroupName"/></td><td><xsl:value-of select="NumberOfItems"/></td><td><xsl:value-of select="Summ"/></td></tr></xsl:for-each>
    </table>
  </xsl:template>
</xsl:stylesheet>
