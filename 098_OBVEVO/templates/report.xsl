<?xml version="1.0" encoding="utf-8"?>
<!-- Any document's elements, plainly: each element's description and value as a heading, its
     attributes as a two-column table, then its child elements the same way. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" encoding="utf-8"/>
  <xsl:template match="/elements">
    <html>
      <head><meta http-equiv="Content-Type" content="text/html; charset=utf-8"/></head>
      <body><xsl:apply-templates select="*"/></body>
    </html>
  </xsl:template>
  <xsl:template match="*[@desc]">
    <xsl:if test="@desc != '' or @value != ''">
      <p><b><xsl:value-of select="@desc"/></b><xsl:text> </xsl:text><xsl:value-of select="@value"/></p>
    </xsl:if>
    <xsl:if test="*[not(@desc)]">
      <table border="1">
        <xsl:for-each select="*[not(@desc)]">
          <tr><td><xsl:value-of select="translate(local-name(), '_', ' ')"/></td><td><xsl:value-of select="."/></td></tr>
        </xsl:for-each>
      </table>
    </xsl:if>
    <xsl:apply-templates select="*[@desc]"/>
  </xsl:template>
</xsl:stylesheet>
