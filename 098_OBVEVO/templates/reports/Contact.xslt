<?xml version="1.0" encoding="utf-8"?>
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:import href="common.xslt"/>
  <xsl:variable name="title">Сведения о контрагенте</xsl:variable>
  <xsl:template match="parameters" mode="rows">
    <tr><th align="left">Наименование</th><td><xsl:value-of select="ContactFullName"/></td></tr>
    <tr><th align="left">Тип</th><td><xsl:value-of select="ContactTypeName"/></td></tr>
    <tr><th align="left">Банк</th><td><xsl:value-of select="Bank"/></td></tr>
    <tr><th align="left">БИК</th><td><xsl:value-of select="bank_bik"/></td></tr>
    <tr><th align="left">Корр. счёт</th><td><xsl:value-of select="bank_korrschet"/></td></tr>
    <tr><th align="left">Банк получателя</th><td><xsl:value-of select="bank_name"/></td></tr>
    <tr><th align="left">Расчётный счёт</th><td><xsl:value-of select="bank_schet"/></td></tr>
    <tr><th align="left">Лицевой счёт</th><td><xsl:value-of select="bank_licschet"/></td></tr>
    <tr><th align="left">ИНН</th><td><xsl:value-of select="inn"/></td></tr>
    <tr><th align="left">КПП</th><td><xsl:value-of select="kpp"/></td></tr>
    <tr><th align="left">Адрес</th><td><xsl:value-of select="concat(Post_Index, ' ', RegionFullName, ' ', SettlementFullName, ' ', a_address)"/></td></tr>
    <tr><th align="left">Телефон</th><td><xsl:value-of select="concat(Phone_Code, ' ', phone)"/></td></tr>
    <tr><th align="left">Факс</th><td><xsl:value-of select="fax"/></td></tr>
    <tr><th align="left">Мобильный телефон</th><td><xsl:value-of select="celphone"/></td></tr>
    <tr><th align="left">Примечание</th><td><xsl:value-of select="description"/></td></tr>
  </xsl:template>
</xsl:stylesheet>
