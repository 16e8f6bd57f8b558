<?xml version="1.0" encoding="utf-8"?>
<!-- The registry of outgoing mail (form 1); forms 2 and 103 import it. SecondHeader carries its own character
     reference for the dash between the first and the last outgoing number. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:import href="common.xslt"/>
  <xsl:variable name="title" select="concat('Реестр почтовых отправлений № ', /parameters/ReestrNumber)"/>
  <xsl:template match="parameters" mode="before">
    <p><xsl:value-of select="FirstHeader"/></p>
    <p><xsl:value-of select="SecondHeader" disable-output-escaping="yes"/></p>
  </xsl:template>
  <xsl:template name="head"><tr><th>№</th><th>Адресат</th><th>Адрес</th><th>Документ</th><th>Исх. №</th></tr></xsl:template>
  <xsl:template match="reestr" mode="row"><tr><td><xsl:value-of select="RecordNumber"/></td><td><xsl:value-of select="sender"/></td><td><xsl:value-of select="sender_address"/></td><td><xsl:value-of select="DocumentName"/></td><td><xsl:value-of select="mail_number"/></td></tr></xsl:template>
  <xsl:template match="parameters" mode="after">
    <p>Всего отправлений: <xsl:value-of select="ItemCount"/></p>
    <p><xsl:value-of select="ManagerTitle"/>&#160;<xsl:value-of select="FooterDeptor"/> ________________ <xsl:value-of select="FooterManager"/></p>
  </xsl:template>
</xsl:stylesheet>
