' Holds the colours and CSS text used by the assets page. Shared field initializers run in textual
' order, so BorderColor must stay above the style strings that read it. AllStyles must follow
' every piece it concatenates, and HtmlHeader must follow AllStyles. ColorTranslator.ToHtml turns
' the gray border into "#ACACAC". The left, left2, left4, left6 and left8 classes indent by 0 to 4
' em and match the nesting levels in AssetsState.
Namespace CreditorClaims
Public Class HtmlStyles
    ''' <summary>
    ''' Used for the top-level group rows and the grand total row.
    ''' </summary>
    Public Const RowHighlightColor As String = "#e0e8ff"
    Public Const WhiteColor As String = "#ffffff"

    Public Shared BorderColor As Color = Color.FromArgb(172, 172, 172)

    Public Shared TableStyle As String =
        "table{ font: 9pt Tahoma, Verdana, Geneva, Arial, Helvetica, sans-serif;border-width: 1px;border-style: solid;border-color: " +
        System.Drawing.ColorTranslator.ToHtml(BorderColor) +
        ";}"

    Public Shared HeaderStyle As String =
        "th {border-width: 0px;border-left: 1px;border-bottom: 1px;border-style: inset;border-color: " +
        System.Drawing.ColorTranslator.ToHtml(BorderColor) +
        ";text-align: left;padding: 1 3px 1 0px;font: 9pt Tahoma, Verdana, Geneva, Arial, Helvetica, sans-serif;font-weight:bold;text-align:center;}"

    Public Shared CellStyle As String =
       "td {border-width: 0;border-bottom: 1px solid;border-left: 1px solid;padding: 1px;border-style: solid;border-color: " +
        System.Drawing.ColorTranslator.ToHtml(BorderColor) +
       ";padding: 1 3px 1 0px;}"

    Public Shared SecondRowHeaderStyle As String =
        ".secondrow th {border-width: 0px;border-left: 1px;border-bottom: 1px;border-style: inset;border-color: " +
        System.Drawing.ColorTranslator.ToHtml(BorderColor) +
        ";text-align: left;padding: 1 3px 1 0px;text-align:center;font: 9pt Tahoma, Verdana, Geneva, Arial, Helvetica, sans-serif;font-weight:normal;}"

    Public Shared LeftAlignStyle As String = ".left{ text-align:left;}"
    Public Shared Left2Style As String = ".left2{ padding-left:1em;text-align:left;}"
    Public Shared Left2BoldStyle As String = ".left2b{ padding-left:1em;font: 8,25pt Tahoma, Verdana, Geneva, Arial, Helvetica, sans-serif;font-weight:bold;text-align:right;}"
    Public Shared Left4Style As String = ".left4{ padding-left:2em;text-align:left;}"
    Public Shared Left6Style As String = ".left6{padding-left:3em;font: 9pt Tahoma, Verdana, Geneva, Arial, Helvetica, sans-serif;text-align:left;}"
    Public Shared Left8Style As String = ".left8{padding-left:4em;font: 9pt Tahoma, Verdana, Geneva, Arial, Helvetica, sans-serif;text-align:left;}"
    ''' <summary>
    ''' Consumed by both GetHtmlStyles (Word export) and HtmlHeader (browser page).
    ''' </summary>
    Public Shared AllStyles As String = "<style type='text/css'>body{margin:8;}" + TableStyle + HeaderStyle + CellStyle + SecondRowHeaderStyle + LeftAlignStyle + Left2Style + Left2BoldStyle + Left4Style + Left6Style + Left8Style + "</style>"
    Public Shared HtmlHeader As String = "<!DOCTYPE HTML PUBLIC '-//W3C//DTD HTML 4.0 Transitional//EN'><html xmlns='http://www.w3.org/1999/xhtml'><head><meta content='text/html; charset=utf-8' http-equiv='Content-Type'/><title>Приоритеты</title>" + AllStyles + "</head><body>"
    Public Const HtmlClosingTag As String = "</body></html>"
End Class
End Namespace
