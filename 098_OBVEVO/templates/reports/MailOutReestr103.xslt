<?xml version="1.0" encoding="utf-8"?>
<!-- The registry of outgoing mail, form 103 of the post: tracking numbers and weights. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:import href="MailOutReestr.xslt"/>
  <xsl:template match="parameters" mode="before">
    <p><xsl:value-of select="FirstHeader"/>, <xsl:value-of select="PostIndex"/></p>
    <p><xsl:value-of select="SecondHeader" disable-output-escaping="yes"/></p>
  </xsl:template>
  <xsl:template name="head"><tr><th>№</th><th>Адресат</th><th>Адрес</th><th>ШПИ</th><th>Вес, кг</th><th>Примечание</th></tr></xsl:template>
  <xsl:template match="reestr" mode="row"><tr><td><xsl:value-of select="RecordNumber"/></td><td><xsl:value-of select="sender"/></td><td><xsl:value-of select="sender_address"/></td><td><xsl:value-of select="post_track_number"/></td><td><xsl:value-of select="weight"/></td><td><xsl:value-of select="russian_post_comment"/></td></tr></xsl:template>
</xsl:stylesheet>
