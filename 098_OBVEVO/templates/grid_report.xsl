<?xml version="1.0" encoding="utf-8"?>
<!-- The rows of a grid (element "grid": columns, rows of typed cells, group headers) as an HTML table
     that Excel or Word opens; a cell's type is its Excel number format. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" encoding="utf-8"/>
  <xsl:template match="/elements">
    <html>
      <head>
        <meta http-equiv="Content-Type" content="text/html; charset=utf-8"/>
        <style>@page { size: <xsl:value-of select="grid/orientation"/>; } table { border-collapse: collapse; } td, th { border: 1px solid black; }</style>
      </head>
      <body>
        <table>
          <tr>
            <xsl:for-each select="grid/column">
              <th width="{width}" align="{align}"><xsl:value-of select="title"/></th>
            </xsl:for-each>
          </tr>
          <xsl:for-each select="grid/row">
            <tr>
              <xsl:choose>
                <xsl:when test="is_grouped = '1'">
                  <td colspan="{count(../column)}"><b><xsl:value-of select="group_header"/></b></td>
                </xsl:when>
                <xsl:otherwise>
                  <xsl:for-each select="type">
                    <xsl:variable name="i" select="position()"/>
                    <td align="{../../column[$i]/align}" style="mso-number-format:{type}"><xsl:value-of select="data/data"/></td>
                  </xsl:for-each>
                </xsl:otherwise>
              </xsl:choose>
            </tr>
          </xsl:for-each>
        </table>
      </body>
    </html>
  </xsl:template>
</xsl:stylesheet>
