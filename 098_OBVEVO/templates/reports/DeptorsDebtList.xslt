<?xml version="1.0" encoding="utf-8"?>
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:import href="common.xslt"/>
  <xsl:variable name="title">Дебиторская задолженность</xsl:variable>
  <xsl:template name="head"><tr><th>№</th><th>Дебитор</th><th>Адрес</th><th>Сумма</th><th>Дата</th><th>Состояние</th></tr></xsl:template>
  <xsl:template match="debt" mode="row"><tr><td><xsl:value-of select="DebtNumber"/></td><td><xsl:value-of select="DebitorName"/></td><td><xsl:value-of select="DebitorAddress"/></td><td><xsl:value-of select="Summ"/></td><td><xsl:value-of select="DebtDate"/></td><td><xsl:value-of select="State"/></td></tr></xsl:template>
</xsl:stylesheet>
