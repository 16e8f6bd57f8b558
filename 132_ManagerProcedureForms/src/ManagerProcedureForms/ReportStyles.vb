' Colors, CSS rules and HTML wrappers shared by the estate report. The rule strings are
' concatenated into StyleSheet. The export uses StyleSheet on its own, and HtmlHeader embeds it in
' a complete page head for the WebBrowser view.
Namespace ManagerProcedureForms
    Public Class ReportStyles
        ''' <summary>
        ''' Background for first-level group rows and total rows; RowColor is used for class and
        ''' category rows.
        ''' </summary>
        Public Const RowHighlightColor As String = "#e0e8ff"
        Public Const RowColor As String = "#ffffff"



        ''' <summary>
        ''' Shared fields initialise in declaration order, so BorderColor must stay above the rules
        ''' that read it; ToHtml turns 172, 172, 172 into #ACACAC.
        ''' </summary>
        Public Shared BorderColor As Color = Color.FromArgb(172, 172, 172)
        Public Const HtmlClosing As String = "</body></html>"
        Public Shared TableStyle As String = "table{ font: 9pt Tahoma, Verdana, Geneva, Arial, Helvetica, sans-serif;border-width: 1px;border-style: solid;border-color: " + System.Drawing.ColorTranslator.ToHtml(BorderColor) + ";}"
        Public Shared HeaderStyle As String = "th {border-width: 0px;border-left: 1px;border-bottom: 1px;border-style: inset;border-color: " + System.Drawing.ColorTranslator.ToHtml(BorderColor) + ";text-align: left;padding: 1 3px 1 0px;font: 9pt Tahoma, Verdana, Geneva, Arial, Helvetica, sans-serif;font-weight:bold;text-align:center;}"
        Public Shared CellStyle As String = "td {border-width: 0;border-bottom: 1px solid;border-left: 1px solid;padding: 1px;border-style: solid;border-color: " + System.Drawing.ColorTranslator.ToHtml(BorderColor) + ";padding: 1 3px 1 0px;}"
        Public Shared SecondRowHeaderStyle As String = ".secondrow th {border-width: 0px;border-left: 1px;border-bottom: 1px;border-style: inset;border-color: " + System.Drawing.ColorTranslator.ToHtml(BorderColor) + ";text-align: left;padding: 1 3px 1 0px;text-align:center;font: 9pt Tahoma, Verdana, Geneva, Arial, Helvetica, sans-serif;font-weight:normal;}"

        Public Shared LeftStyle As String = ".left{ text-align:left;}"

        ''' <summary>
        ''' left2, left4, left6 and left8 pad by 1em, 2em, 3em and 4em; ItemsState uses them to
        ''' indent successive levels of the hierarchy and their item rows.
        ''' </summary>
        Public Shared Left2Style As String = ".left2{ padding-left:1em;text-align:left;}"
        Public Shared Left2BoldStyle As String = ".left2b{ padding-left:1em;font: 8,25pt Tahoma, Verdana, Geneva, Arial, Helvetica, sans-serif;font-weight:bold;text-align:right;}"
        Public Shared Left4Style As String = ".left4{ padding-left:2em;text-align:left;}"
        Public Shared Left6Style As String = ".left6{padding-left:3em;font: 9pt Tahoma, Verdana, Geneva, Arial, Helvetica, sans-serif;text-align:left;}"
        Public Shared Left8Style As String = ".left8{padding-left:4em;font: 9pt Tahoma, Verdana, Geneva, Arial, Helvetica, sans-serif;text-align:left;}"

        ''' <summary>
        ''' Built from the rule fields above, so it must stay declared after all of them; otherwise
        ''' those fields would still be Nothing and string concatenation would silently omit them.
        ''' </summary>
        Public Shared StyleSheet As String = "<style type='text/css'>" + _
                "body{margin:8;}" + _
                ReportStyles.TableStyle + _
                ReportStyles.HeaderStyle + _
                ReportStyles.CellStyle + _
                ReportStyles.SecondRowHeaderStyle + _
                ReportStyles.LeftStyle + _
                ReportStyles.Left2Style + _
                ReportStyles.Left2BoldStyle + _
                ReportStyles.Left4Style + _
                ReportStyles.Left6Style + _
                ReportStyles.Left8Style + _
            "</style>"

        ''' <summary>
        ''' Doctype, UTF-8 meta, title and stylesheet, ending with an open body tag; it must come
        ''' after StyleSheet for the same initialization-order reason.
        ''' </summary>
        Public Shared HtmlHeader As String = "<!DOCTYPE HTML PUBLIC '-//W3C//DTD HTML 4.0 Transitional//EN'><html xmlns='http://www.w3.org/1999/xhtml'><head><meta content='text/html; charset=utf-8' http-equiv='Content-Type'/><title>Приоритеты</title>" + _
            StyleSheet + _
            "</head><body>"

    End Class
End Namespace
