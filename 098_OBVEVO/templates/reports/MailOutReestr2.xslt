<?xml version="1.0" encoding="utf-8"?>
<!-- The registry of outgoing mail, form 2: the same list as form 1. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:import href="MailOutReestr.xslt"/>
</xsl:stylesheet>
