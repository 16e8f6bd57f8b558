<?xml version="1.0" encoding="utf-8"?>
<!-- The debtor's card: its fields, then its bank accounts, spouses and dependents. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:import href="common.xslt"/>
  <xsl:variable name="title">Сведения о должнике</xsl:variable>
  <xsl:template match="parameters" mode="rows">
    <tr><th align="left">Наименование</th><td><xsl:value-of select="DeptorFullName"/></td></tr>
    <tr><th align="left">Руководитель</th><td><xsl:value-of select="BossName"/></td></tr>
    <tr><th align="left">ИНН</th><td><xsl:value-of select="inn"/></td></tr>
    <tr><th align="left">КПП</th><td><xsl:value-of select="kpp"/></td></tr>
    <tr><th align="left">ОГРН</th><td><xsl:value-of select="ogrn"/></td></tr>
    <tr><th align="left">ОКВЭД</th><td><xsl:value-of select="okved"/></td></tr>
    <tr><th align="left">ОКПО</th><td><xsl:value-of select="okpo"/></td></tr>
    <tr><th align="left">СНИЛС</th><td><xsl:value-of select="snils"/></td></tr>
    <tr><th align="left">Дата рождения</th><td><xsl:value-of select="date_birth"/></td></tr>
    <tr><th align="left">Место рождения</th><td><xsl:value-of select="place_birth"/></td></tr>
    <tr><th align="left">Паспорт</th><td><xsl:value-of select="concat(passport_series, ' ', passport_number, ', выдан ', passport_given, ' ', passport_date, ', код ', passport_code)"/></td></tr>
    <tr><th align="left">Адрес</th><td><xsl:value-of select="full_address"/></td></tr>
    <tr><th align="left">Почтовый адрес</th><td><xsl:value-of select="full_post_address"/></td></tr>
    <tr><th align="left">Телефон</th><td><xsl:value-of select="concat(Phone_Code, ' ', phone)"/></td></tr>
    <tr><th align="left">Мобильный телефон</th><td><xsl:value-of select="celphone"/></td></tr>
    <tr><th align="left">Факс</th><td><xsl:value-of select="fax"/></td></tr>
    <tr><th align="left">Эл. почта</th><td><xsl:value-of select="email"/></td></tr>
    <tr><th align="left">Вид деятельности</th><td><xsl:value-of select="activity"/></td></tr>
    <tr><th align="left">Численность работников</th><td><xsl:value-of select="employer"/></td></tr>
    <xsl:for-each select="bank"><tr><th align="left">Счёт</th><td><xsl:value-of select="concat(name, ', ', account, ' ', main_account, ' ', close_date)"/></td></tr></xsl:for-each>
    <xsl:for-each select="spouse"><tr><th align="left">Супруг(а)</th><td><xsl:value-of select="concat(spouse_name, ', ИНН ', spouse_inn, ', брак ', marriage_date)"/></td></tr></xsl:for-each>
    <xsl:for-each select="dependent"><tr><th align="left">Иждивенец</th><td><xsl:value-of select="concat(dependent_name, ', ', dependent_birthday)"/></td></tr></xsl:for-each>
  </xsl:template>
</xsl:stylesheet>
