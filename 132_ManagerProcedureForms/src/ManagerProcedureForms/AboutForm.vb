Imports System.Text
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO

Namespace ManagerProcedureForms
Public Class AboutForm

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' The screen is reported to analytics after InitializeComponent, so the window title set by
    ''' the designer is the name that gets sent.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        'Send to Google Analytics 
        OBVEVO.Analytics.GoogleAnalytics.Instance.SendScreen(Me.Text)

    End Sub

#End Region


    ''' <summary>
    ''' All text is built in one StringBuilder, and each line ends with ControlChars.NewLine. An
    ''' extra NewLine leaves a blank line between blocks.
    ''' </summary>
    Private Sub AboutForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        'код основной формы проще написать впрямую
        'подставляются данные из класса Settings (доработки)
        Dim sb As New StringBuilder

        sb.Append("ООО «Разработчик»").Append(ControlChars.NewLine).Append(ControlChars.NewLine)
        sb.Append("Россия, 000000, Примерная область,").Append(ControlChars.NewLine)
        sb.Append("г. Примерск, ул. Примерная, дом 1").Append(ControlChars.NewLine)

        sb.Append("телефоны: +7 (000) 000 00 01, +7 (000) 000 00 02").Append(ControlChars.NewLine)

        ' Only the two e-mail addresses come from Settings at run time; the rest of the contact
        ' text is fixed.
        sb.Append("Email: ").Append(Settings.Instance.InfoEmail).Append(ControlChars.NewLine)
        sb.Append("интернет: https://www.vendor.example").Append(ControlChars.NewLine).Append(ControlChars.NewLine)

        sb.Append("Техническая поддержка").Append(ControlChars.NewLine)
        sb.Append("Email: ").Append(Settings.Instance.SupportEmail).Append(ControlChars.NewLine)
        sb.Append("Телефоны: +7 (000) 000 00 01, +7 (000) 000 00 02").Append(ControlChars.NewLine)
        sb.Append("Режим работы: пн.-пт. 07.00-19.00(мск)").Append(ControlChars.NewLine)
        sb.Append("                           сб.-вс. 10.00-14.00(мск)").Append(ControlChars.NewLine)
        sb.Append(ControlChars.NewLine)

        'Заполняем информации о номере договора тех. поддержки, если таковой имеется
        If Not String.IsNullOrEmpty(Launcher.Host.ContractNumber) Then
            sb.Append("Договор: " + Launcher.Host.ContractNumber).Append(ControlChars.NewLine)
        End If

        Dim strefir_regnum = String.Empty
        ' The lookup is skipped when g_IsProPlus is set or no manager is selected (Guid.Empty), so
        ' then no registration line appears.
        If Not OBVEVO.Common.Common.g_IsProPlus AndAlso Not WorkspaceState.CurrentManagerId = Guid.Empty Then

            ' Any exception from the lookup is swallowed and strefir_regnum stays empty, so the
            ' window still opens without that line.
            Try
                Dim dsManager As ManagerDS = ManagerBO.GetById(WorkspaceState.CurrentManagerId)

                ' Only the first returned row is read.
                If dsManager.Manager.Count > 0 Then
                    Dim cur_Manager As ManagerDS.ManagerRow = dsManager.Manager(0)

                    If Not cur_Manager.Iselrolor_regnumNull Then
                        strefir_regnum = cur_Manager.elrolor_regnum
                    End If


                End If


            Catch ex As Exception

            End Try

            If Not String.IsNullOrEmpty(strefir_regnum) Then
                ' This is the last line, so it gets no trailing newline.
                sb.Append("ЕФРСБ: " + strefir_regnum)
            End If
        End If
        txtInfo.Text = sb.ToString
        txtVersion.Text = AppInfo.ProductVersionFull
        lblCopyright.Text = "© 2004-2026 ООО «Разработчик»"

    End Sub
End Class
End Namespace
