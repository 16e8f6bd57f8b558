<?xml version="1.0" encoding="utf-8"?>
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:import href="common.xslt"/>
  <xsl:variable name="title">Исходящая корреспонденция</xsl:variable>
  <xsl:template name="head"><tr><th>№</th><th>Адресат</th><th>Документ</th><th>Номер</th><th>Дата отправки</th><th>Дата получения</th><th>Реестр</th></tr></xsl:template>
  <xsl:template match="mail" mode="row"><tr><td><xsl:value-of select="RecordNumber"/></td><td><xsl:value-of select="sender"/></td><td><xsl:value-of select="document_name"/></td><td><xsl:value-of select="mail_number"/></td><td><xsl:value-of select="send_date"/></td><td><xsl:value-of select="receipt_date"/></td><td><xsl:value-of select="registry"/></td></tr></xsl:template>
</xsl:stylesheet>
