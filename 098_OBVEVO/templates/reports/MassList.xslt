<?xml version="1.0" encoding="utf-8"?>
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:import href="common.xslt"/>
  <xsl:variable name="title">Конкурсная масса</xsl:variable>
  <xsl:template name="head"><tr><th>№</th><th>Наименование</th><th>Количество</th><th>Балансовая стоимость</th><th>Оценочная стоимость</th><th>Примечание</th></tr></xsl:template>
  <xsl:template match="mass" mode="row"><tr><td><xsl:value-of select="RecordNumber"/></td><td><xsl:value-of select="name"/></td><td><xsl:value-of select="quantity"/><xsl:value-of select="valuta"/></td><td><xsl:value-of select="price_balance"/></td><td><xsl:value-of select="price_estimation"/></td><td><xsl:value-of select="comment"/></td></tr></xsl:template>
</xsl:stylesheet>
