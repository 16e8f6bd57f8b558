<?xml version="1.0" encoding="utf-8"?>
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:import href="common.xslt"/>
  <xsl:variable name="title">Список кредиторов</xsl:variable>
  <xsl:template name="head"><tr><th>№</th><th>Наименование</th><th>Телефон</th><th>Населённый пункт</th></tr></xsl:template>
  <xsl:template match="creditor" mode="row"><tr><td><xsl:value-of select="RecordNumber"/></td><td><xsl:value-of select="CreditorFullName"/></td><td><xsl:value-of select="phone"/></td><td><xsl:value-of select="SettlementFullName"/></td></tr></xsl:template>
</xsl:stylesheet>
