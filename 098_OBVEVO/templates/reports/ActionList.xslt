<?xml version="1.0" encoding="utf-8"?>
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:import href="common.xslt"/>
  <xsl:variable name="title">Список мероприятий</xsl:variable>
  <xsl:template name="head"><tr><th>№</th><th>Должник</th><th>Процедура</th><th>Мероприятие</th><th>Срок</th><th>Выполнено</th><th>Приоритет</th><th>Документов</th></tr></xsl:template>
  <xsl:template match="action" mode="row"><tr><td><xsl:value-of select="RecordNumber"/></td><td><xsl:value-of select="d_name"/></td><td><xsl:value-of select="p_name"/></td><td><xsl:value-of select="a_name"/></td><td><xsl:value-of select="a_description"/></td><td><xsl:value-of select="DoneText"/></td><td><xsl:value-of select="a_priority"/></td><td><xsl:value-of select="DocumentCount"/></td></tr></xsl:template>
</xsl:stylesheet>
