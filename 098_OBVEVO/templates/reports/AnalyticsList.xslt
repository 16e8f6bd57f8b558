<?xml version="1.0" encoding="utf-8"?>
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:import href="common.xslt"/>
  <xsl:variable name="title">Аналитика</xsl:variable>
  <xsl:template name="head"><tr><th>№</th><th>Вид</th><th>Наименование</th><th>ИНН</th><th>ОГРН</th><th>Состояние</th><th>Начало</th><th>Завершение</th></tr></xsl:template>
  <xsl:template match="analytics" mode="row"><tr><td><xsl:value-of select="RecordNumber"/></td><td><xsl:value-of select="type"/></td><td><xsl:value-of select="name"/></td><td><xsl:value-of select="inn"/></td><td><xsl:value-of select="ogrn"/></td><td><xsl:value-of select="status"/></td><td><xsl:value-of select="date_start"/></td><td><xsl:value-of select="date_complete"/></td></tr></xsl:template>
</xsl:stylesheet>
