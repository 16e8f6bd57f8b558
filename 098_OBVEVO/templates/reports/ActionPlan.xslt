<?xml version="1.0" encoding="utf-8"?>
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:import href="common.xslt"/>
  <xsl:variable name="title">План мероприятий</xsl:variable>
  <xsl:template match="parameters" mode="before">
    <xsl:for-each select="data">
      <p>Должник: <xsl:value-of select="d_name"/>, <xsl:value-of select="d_address"/></p>
      <p>Процедура: <xsl:value-of select="p_name"/>, с <xsl:value-of select="foundation"/> по <xsl:value-of select="procedure_finish"/></p>
      <p>Суд: <xsl:value-of select="judges"/>, дело <xsl:value-of select="verdict"/>, судья <xsl:value-of select="judge"/> (<xsl:value-of select="app_found"/>)</p>
      <p><xsl:value-of select="n_manager"/>: <xsl:value-of select="manager"/></p>
    </xsl:for-each>
  </xsl:template>
  <xsl:template name="head"><tr><th>№</th><th>Мероприятие</th><th>Срок</th><th>Выполнено</th><th>Рекомендации</th></tr></xsl:template>
  <xsl:template match="action" mode="row"><tr><td><xsl:value-of select="RecordNumber"/></td><td><xsl:value-of select="a_name"/></td><td><xsl:value-of select="Deadline_decs"/></td><td><xsl:value-of select="DateDone"/></td><td><xsl:value-of select="Description"/></td></tr></xsl:template>
</xsl:stylesheet>
