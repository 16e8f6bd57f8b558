<?xml version="1.0" encoding="utf-8"?>
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:import href="common.xslt"/>
  <xsl:variable name="title">Сведения о кредиторе</xsl:variable>
  <xsl:template match="parameters" mode="rows">
    <tr><th align="left">Наименование</th><td><xsl:value-of select="CreditorFullName"/></td></tr>
    <tr><th align="left">Вид</th><td><xsl:value-of select="type"/></td></tr>
    <tr><th align="left">Руководитель</th><td><xsl:value-of select="Director"/></td></tr>
    <tr><th align="left">ИНН</th><td><xsl:value-of select="inn"/></td></tr>
    <tr><th align="left">Адрес</th><td><xsl:value-of select="concat(Post_Index, ' ', RegionFullName, ' ', SettlementFullName, ' ', a_address)"/></td></tr>
    <tr><th align="left">Фактический адрес</th><td><xsl:value-of select="concat(Post_Index2, ' ', RegionFullName2, ' ', SettlementFullName2, ' ', a_address2)"/></td></tr>
    <tr><th align="left">Телефон</th><td><xsl:value-of select="phone"/></td></tr>
    <tr><th align="left">Факс</th><td><xsl:value-of select="fax"/></td></tr>
    <tr><th align="left">Мобильный телефон</th><td><xsl:value-of select="celphone"/></td></tr>
    <tr><th align="left">Паспорт</th><td><xsl:value-of select="Passport"/></td></tr>
    <tr><th align="left">Банк</th><td><xsl:value-of select="Bank"/></td></tr>
    <tr><th align="left">Счёт</th><td><xsl:value-of select="AccountNo"/></td></tr>
    <tr><th align="left">Примечание</th><td><xsl:value-of select="Description"/></td></tr>
  </xsl:template>
</xsl:stylesheet>
