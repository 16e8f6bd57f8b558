<?xml version="1.0" encoding="utf-8"?>
<!-- Form 103 for Excel: the same table. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:import href="MailOutReestr103.xslt"/>
</xsl:stylesheet>
