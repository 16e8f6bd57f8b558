<?xml version="1.0" encoding="utf-8"?>
<!-- A ready HTML page (element "html": its style and body) as it is. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" encoding="utf-8"/>
  <xsl:template match="/elements">
    <html>
      <head>
        <meta http-equiv="Content-Type" content="text/html; charset=utf-8"/>
        <style><xsl:value-of select="html/style" disable-output-escaping="yes"/></style>
      </head>
      <body>
        <xsl:copy-of select="html/body/node()"/>
      </body>
    </html>
  </xsl:template>
</xsl:stylesheet>
