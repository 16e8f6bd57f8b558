<?xml version="1.0" encoding="utf-8"?>
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:import href="common.xslt"/>
  <xsl:variable name="title">Договоры</xsl:variable>
  <xsl:template match="parameters" mode="before"><p><xsl:value-of select="DebtorName"/></p></xsl:template>
  <xsl:template name="head"><tr><th>№</th><th>Контрагент</th><th>Документ</th><th>Номер договора</th><th>Дата</th></tr></xsl:template>
  <xsl:template match="mail" mode="row"><tr><td><xsl:value-of select="RecordNumber"/></td><td><xsl:value-of select="contact"/></td><td><xsl:value-of select="document_name"/></td><td><xsl:value-of select="dogovor_number"/></td><td><xsl:value-of select="send_date"/></td></tr></xsl:template>
</xsl:stylesheet>
