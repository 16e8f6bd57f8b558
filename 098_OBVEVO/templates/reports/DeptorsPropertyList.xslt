<?xml version="1.0" encoding="utf-8"?>
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:import href="common.xslt"/>
  <xsl:variable name="title">Имущество должника</xsl:variable>
  <xsl:template name="head"><tr><th>№</th><th>Наименование</th><th>Владелец</th><th>Оценочная стоимость</th><th>Примечание</th></tr></xsl:template>
  <xsl:template match="debt" mode="row"><tr><td><xsl:value-of select="PropNumber"/></td><td><xsl:value-of select="PropName"/></td><td><xsl:value-of select="PropOwner"/></td><td><xsl:value-of select="PropPriceEstimation"/></td><td><xsl:value-of select="PropNote"/></td></tr></xsl:template>
</xsl:stylesheet>
