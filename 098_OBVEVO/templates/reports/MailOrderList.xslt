<?xml version="1.0" encoding="utf-8"?>
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:import href="common.xslt"/>
  <xsl:template name="head"><tr><th>№</th><th>Документ</th><th>Номер</th><th>Дата</th></tr></xsl:template>
  <xsl:template match="mail" mode="row"><tr><td><xsl:value-of select="RecordNumber"/></td><td><xsl:value-of select="document_name"/></td><td><xsl:value-of select="mail_number"/></td><td><xsl:value-of select="send_date"/></td></tr></xsl:template>
</xsl:stylesheet>
