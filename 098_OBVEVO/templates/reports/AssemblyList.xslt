<?xml version="1.0" encoding="utf-8"?>
<!-- The manager's procedures against the coming days: each cell holds the time of the procedure's meeting on that day. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:import href="common.xslt"/>
  <xsl:variable name="title">Собрания по процедурам</xsl:variable>
  <xsl:template name="head"><tr><th>Процедура</th><xsl:for-each select="/parameters/dates/month/date"><th><xsl:value-of select="."/></th></xsl:for-each></tr></xsl:template>
  <xsl:template match="procedures" mode="row">
    <xsl:for-each select="procedure">
      <xsl:variable name="procedure" select="."/>
      <tr>
        <td><xsl:value-of select="@name"/></td>
        <xsl:for-each select="/parameters/dates/month/date"><td><xsl:value-of select="$procedure/assembly[@date = current()]/@time"/></td></xsl:for-each>
      </tr>
    </xsl:for-each>
  </xsl:template>
</xsl:stylesheet>
