<?xml version="1.0" encoding="utf-8"?>
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:import href="common.xslt"/>
  <xsl:variable name="title">Список процедур</xsl:variable>
  <xsl:template name="head"><tr><th>№</th><th>Номер дела</th><th>Должник</th><th>Адрес</th><th>ИНН</th><th>СНИЛС</th><th>ОГРН</th><th>Процедура</th><th>Начало</th><th>Окончание</th><th>Продлена до</th><th>Закрыта</th><th>Суд</th><th>Управляющий</th><th>Банк</th><th>Счёт</th><th>Остаток</th><th>Ближайшее собрание</th></tr></xsl:template>
  <xsl:template match="procedure" mode="row">
    <tr>
      <td><xsl:value-of select="RecordNumber"/></td><td><xsl:value-of select="verdict_def_id"/></td><td><xsl:value-of select="d_name"/></td>
      <td><xsl:value-of select="address"/></td><td><xsl:value-of select="inn"/></td><td><xsl:value-of select="snils"/></td><td><xsl:value-of select="ogrn"/></td>
      <td><xsl:value-of select="p_name"/></td>
      <td><xsl:apply-templates select="procedure_start" mode="date"/></td><td><xsl:apply-templates select="procedure_finish" mode="date"/></td>
      <td><xsl:apply-templates select="procedure_continue" mode="date"/></td>
      <td><xsl:value-of select="closed"/></td><td><xsl:value-of select="CourtName"/></td><td><xsl:value-of select="ManagerName"/></td>
      <td><xsl:value-of select="BankName"/></td><td><xsl:value-of select="BankAccount"/></td><td><xsl:value-of select="Balance"/></td><td><xsl:value-of select="CreditorMeeting"/></td>
    </tr>
  </xsl:template>
  <!-- yyyy-MM-ddTHH:mm:ss as dd.MM.yyyy -->
  <xsl:template match="*" mode="date"><xsl:value-of select="concat(substring(., 9, 2), '.', substring(., 6, 2), '.', substring(., 1, 4))"/></xsl:template>
</xsl:stylesheet>
