<?xml version="1.0" encoding="utf-8"?>
<!-- What the list and card prints of 100's ReportBO share (each imports this): an HTML page that Word or Excel opens,
     in the program's font, with the print's $title and one table: its header row (template "head") and a row for each
     element that the print matches in mode "row" (a card writes its rows in mode "rows"); modes "before" and "after" add
     what stands above or below the table. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" encoding="utf-8"/>
  <xsl:variable name="title" select="/parameters/Header"/>
  <xsl:template match="/parameters">
    <html>
      <head>
        <title><xsl:value-of select="$title"/></title>
        <style>body { font-family: <xsl:value-of select="font_family"/>; font-size: <xsl:value-of select="font_size"/>pt; } table { border-collapse: collapse; } td, th { border: 1px solid black; }</style>
      </head>
      <body>
        <h3><xsl:value-of select="$title"/></h3>
        <xsl:apply-templates select="." mode="before"/>
        <table>
          <xsl:call-template name="head"/>
          <xsl:apply-templates select="." mode="rows"/>
        </table>
        <xsl:apply-templates select="." mode="after"/>
      </body>
    </html>
  </xsl:template>
  <xsl:template name="head"/>
  <xsl:template match="parameters" mode="rows"><xsl:apply-templates select="*" mode="row"/></xsl:template>
  <xsl:template match="*" mode="row"/>
  <xsl:template match="*" mode="before"/>
  <xsl:template match="*" mode="after"/>
</xsl:stylesheet>
