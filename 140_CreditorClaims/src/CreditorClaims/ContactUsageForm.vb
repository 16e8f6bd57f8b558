' Shows, and can save as plain text, a per-contact report of why each selected contact cannot be
' deleted. The two-argument constructor stores an array of CantDeleteInfoModel, and both the Load
' handler and the save handler walk that same array. For each contact they test fifteen
' collections in one fixed order. On load, each non-empty collection becomes a title label plus a
' panel of item labels built by CreateSection, stacked into a per-contact panel inside
' layoutPanelTable. On save, the same collections are written as indented lines through
' HandleList.
Imports OBVEVO.Common
Imports OBVEVO.Common.StringUtils
Imports OBVEVO.Data

Namespace CreditorClaims
Public Class ContactUsageForm

    ''' <summary>
    ''' Set only by the two-argument constructor; the parameterless constructor leaves it Nothing.
    ''' Both the Load and save handlers enumerate it, so the form must be built through that
    ''' constructor before it loads or saves.
    ''' </summary>
    Private ReadOnly _cantDeleteInfos As Model.CantDeleteInfoModel()

    ''' <summary>
    ''' Appends one line per item, indented seven spaces and prefixed with a dash, so items sit
    ''' under the three-space-indented headings written by SaveAsBtn_Click; an empty array appends
    ''' nothing.
    ''' </summary>
    Private Sub HandleList(ByRef builder As System.Text.StringBuilder, items As String())
        For Each item In items
            ' vbCrLf ends each item line with CR LF, matching the heading lines.
            builder.AppendFormat("       -{0}{1}", item, vbCrLf)
        Next
    End Sub

    ''' <summary>
    ''' Builds one report section as two controls: a Tahoma 9 title label and an auto-sized panel
    ''' holding one Tahoma 8 label per item, each prefixed with "- ". The caller adds both with
    ''' AddRange.
    ''' </summary>
    Private Function CreateSection(title As String, items As String()) As Control()
        Dim titleLabel As New Label()
        Dim itemsPanel As New FlowLayoutPanel()

        itemsPanel.BackColor = Color.Transparent
        itemsPanel.AutoSize = True
        ' With wrapping off and top-down flow, every item stays in a single column, so the panel
        ' grows downward instead of starting a second column.
        itemsPanel.WrapContents = False
        itemsPanel.FlowDirection = FlowDirection.TopDown

        ' The vertical margin of 10 separates the item list from the title of the next section.
        itemsPanel.Margin = New Padding(0, 10, 0, 10)

        titleLabel.AutoSize = True
        titleLabel.Font = New Font(New FontFamily("Tahoma"), 9.0!, FontStyle.Regular)
        titleLabel.Text = title

        For Each item In items
            Dim itemLabel = New Label
            itemLabel.AutoSize = True
            itemLabel.Font = New Font(New FontFamily("Tahoma"), 8.0!, FontStyle.Regular)
            itemLabel.Text = $"- {item}"
            itemsPanel.Controls.Add(itemLabel)
        Next
        ' AddRange adds the controls in array order, so the title always lands above its items in
        ' the parent panel.
        Return New Control() {titleLabel, itemsPanel}

    End Function

    Public Sub New()
        ' Этот вызов является обязательным для конструктора.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Stores the models and puts the given caption after a fixed prefix in the window title.
    ''' Me.New() runs InitializeComponent first, so the designer controls exist before any handler
    ''' touches them.
    ''' </summary>
    Public Sub New(caption As String, infoModels As Model.CantDeleteInfoModel())
        Me.New()
        _cantDeleteInfos = infoModels
        Text = $"Протокол — {caption}"
    End Sub

    Private Sub AcceptBtn_Click(sender As Object, e As EventArgs) Handles AcceptBtn.Click
        ' Only closes the form; nothing is saved or changed.
        Close()
    End Sub

    ''' <summary>
    ''' Lets the user pick a file, then rebuilds the report as text from _cantDeleteInfos using the
    ''' same section order and headings as the on-screen view. Changing a heading or the order in
    ''' one handler means changing it in the Load handler too.
    ''' </summary>
    Private Sub SaveAsBtn_Click(sender As Object, e As EventArgs) Handles SaveAsBtn.Click
        Dim dialog = New SaveFileDialog()
        dialog.Filter = "Текстовые файлы (*.txt)|*.txt|Все файлы (*.*)|*.*"
        dialog.DefaultExt = "txt"
        dialog.Title = "Сохранить протокол"

        ' Cancelling leaves before any text is built or written.
        If (dialog.ShowDialog(Me) = DialogResult.Cancel) Then Exit Sub
        Dim fileName = dialog.FileName

        Dim text = New System.Text.StringBuilder()
        ' Each contact yields a heading line with its name, then one heading-plus-items group per
        ' non-empty collection.
        For Each info In _cantDeleteInfos
            text.AppendFormat("Контрагент {0}:{1}", info.ContactName, vbCrLf)
            If info.ProcedureLinks.Any() Then
                ' The placeholders are out of argument order: {0} is the count, {2} is the word
                ' form from GetNumEnding, and {1} is the line break. For three links, the line
                ' reads three spaces, the heading, "3", the chosen form, a colon, then CR LF.
                text.AppendFormat("   Привязан к {0} {2}:{1}", info.ProcedureLinks.Count, vbCrLf, GetNumEnding(info.ProcedureLinks.Count, {"должнику", "должникам", "должникам"}))
                ' Items follow their heading, one per line, through HandleList.
                HandleList(text, info.ProcedureLinks.ToArray())
            End If

            If info.CreditorRegistry.Any() Then
                text.AppendFormat("   Является конкурсным кредитором в {0} {2}:{1}", info.CreditorRegistry.Count, vbCrLf, GetNumEnding(info.CreditorRegistry.Count, {"процедуре", "процедурах", "процедурах"}))
                HandleList(text, info.CreditorRegistry.ToArray())
            End If

            If info.CurrentClaim.Any() Then
                text.AppendFormat("   Является текущим кредитором в {0} {2}:{1}", info.CurrentClaim.Count, vbCrLf, GetNumEnding(info.CurrentClaim.Count, {"процедуре", "процедурах", "процедурах"}))
                HandleList(text, info.CurrentClaim.ToArray())
            End If

            If info.LivingQuarters.Any() Then
                text.AppendFormat("   Является участником строительства в {0} {2}:{1}", info.LivingQuarters.Count, vbCrLf, GetNumEnding(info.LivingQuarters.Count, {"процедуре", "процедурах", "процедурах"}))
                HandleList(text, info.LivingQuarters.ToArray())
            End If

            If info.Debitors.Any() Then
                text.AppendFormat("   Является дебитором в {0} {2}:{1}", info.Debitors.Count, vbCrLf, GetNumEnding(info.Debitors.Count, {"процедуре", "процедурах", "процедурах"}))
                HandleList(text, info.Debitors.ToArray())
            End If

            If info.Declarants.Any() Then
                text.AppendFormat("   Является заявителем в {0} {2}:{1}", info.Declarants.Count, vbCrLf, GetNumEnding(info.Declarants.Count, {"процедуре", "процедурах", "процедурах"}))
                HandleList(text, info.Declarants.ToArray())
            End If

            If info.Newspapers.Any() Then
                text.AppendFormat("   Указан как печатный орган в {0} {2}:{1}", info.Newspapers.Count, vbCrLf, GetNumEnding(info.Newspapers.Count, {"процедуре", "процедурах", "процедурах"}))
                HandleList(text, info.Newspapers.ToArray())
            End If

            ' Workers, Ifns and DeptorAccount pass "должника" forms and ProcedureLinks passes
            ' "должнику" forms; the other sections pass "процедуре" forms. The noun after the
            ' count therefore differs per section.
            If info.Workers.Any() Then
                text.AppendFormat("   Является работником {0} {2}:{1}", info.Workers.Count, vbCrLf, GetNumEnding(info.Workers.Count, {"должника", "должников", "должников"}))
                HandleList(text, info.Workers.ToArray())
            End If

            If info.ControlPersons.Any() Then
                text.AppendFormat("   Является контролирующим органом в {0} {2}:{1}", info.ControlPersons.Count, vbCrLf, GetNumEnding(info.ControlPersons.Count, {"процедуре", "процедурах", "процедурах"}))
                HandleList(text, info.ControlPersons.ToArray())
            End If

            If info.Mails.Any() Then
                text.AppendFormat("   Зарегистрировано входящее или исходящее письмо в {0} {2}:{1}", info.Mails.Count, vbCrLf, GetNumEnding(info.Mails.Count, {"процедуре", "процедурах", "процедурах"}))
                HandleList(text, info.Mails.ToArray())
            End If

            If info.RosReestr.Any() Then
                text.AppendFormat("   Указан как контролирующий/уполномоченный орган Росреестр в {0} {2}:{1}", info.RosReestr.Count, vbCrLf, GetNumEnding(info.RosReestr.Count, {"процедуре", "процедурах", "процедурах"}))
                HandleList(text, info.RosReestr.ToArray())
            End If

            If info.RegistryOwners.Any() Then
                text.AppendFormat("   Является держателем реестра в {0} {2}:{1}", info.RegistryOwners.Count, vbCrLf, GetNumEnding(info.RegistryOwners.Count, {"процедуре", "процедурах", "процедурах"}))
                HandleList(text, info.RegistryOwners.ToArray())
            End If

            If info.Ifns.Any() Then
                text.AppendFormat("   Указан как ИФНС у {0} {2}:{1}", info.Ifns.Count, vbCrLf, GetNumEnding(info.Ifns.Count, {"должника", "должников", "должников"}))
                HandleList(text, info.Ifns.ToArray())
            End If

            If info.LawCourts.Any() Then
                text.AppendFormat("   Указан как суд в {0} {2}:{1}", info.LawCourts.Count, vbCrLf, GetNumEnding(info.LawCourts.Count, {"процедуре", "процедурах", "процедурах"}))
                HandleList(text, info.LawCourts.ToArray())
            End If

            If info.DeptorAccount.Any() Then
                text.AppendFormat("   Используется в списке счетов {0} {2}:{1}", info.DeptorAccount.Count, vbCrLf, GetNumEnding(info.DeptorAccount.Count, {"должника", "должников", "должников"}))
                HandleList(text, info.DeptorAccount.ToArray())
            End If

            ' A blank line separates one contact's block from the next.
            text.Append(vbCrLf)
        Next

        Try
            ' WriteAllText replaces any existing file at that path with the whole report in one
            ' call.
            IO.File.WriteAllText(fileName, text.ToString())
        Catch ex As SystemException
            ' A SystemException from the write, such as an access or IO error, is shown as a
            ' warning with its message, and the form stays open.
            Alert.Warning(Me, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the form once when it loads: a header sentence, then one white panel per contact, each
    ''' appended as a new auto-sized row of layoutPanelTable.
    ''' </summary>
    Private Sub FormContactUsingInfo_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Both words come from GetNumEnding with the number of contacts, but the number itself is
        ' not placed in the sentence; only the chosen word forms are.
        CantDeleteLabel.Text = String.Format("Нельзя удалить {0} {1} в связи с тем, что:", GetNumEnding(_cantDeleteInfos.Count(), {"выбранного", "выбранных", "выбранных"}), GetNumEnding(_cantDeleteInfos.Count(), {"контрагента", "контрагентов", "контрагентов"}))

        For Each info In _cantDeleteInfos
            Dim contactNameLabel = New Label()
            contactNameLabel.AutoSize = True
            contactNameLabel.Dock = DockStyle.Top
            contactNameLabel.Text = $"Контрагент {info.ContactName}"
            ' Tahoma 12 bold for the name sets each block apart from section titles in 9 and items
            ' in 8.
            contactNameLabel.Font = New Font(New FontFamily("Tahoma"), 12.0!, FontStyle.Bold)

            ' The panel is top-down, non-wrapping and auto-sized, so it grows to fit however many
            ' sections the contact has.
            Dim contactPanel = New FlowLayoutPanel()
            contactPanel.FlowDirection = FlowDirection.TopDown
            contactPanel.BackColor = Color.White
            contactPanel.Padding = New Padding(10)
            contactPanel.AutoSize = True
            contactPanel.Dock = DockStyle.Top
            contactPanel.WrapContents = False
            contactPanel.Margin = New Padding(10)

            ' The name label is added first so it heads the block; sections follow in the order of
            ' the checks below.
            contactPanel.Controls.Add(contactNameLabel)


            ' A section appears only when its collection is non-empty, so a contact with a single
            ' blocking reason shows just one section. Count and word form go into one
            ' String.Format title, ending in a colon.
            If info.ProcedureLinks.Any() Then
                contactPanel.Controls.AddRange(CreateSection(String.Format("Привязан к {0} {1}:", info.ProcedureLinks.Count, GetNumEnding(info.ProcedureLinks.Count, {"должнику", "должникам", "должникам"})), info.ProcedureLinks.ToArray()))
            End If

            If info.CreditorRegistry.Any() Then
                contactPanel.Controls.AddRange(CreateSection(String.Format("Является конкурсным кредитором в {0} {1}:", info.CreditorRegistry.Count, GetNumEnding(info.CreditorRegistry.Count, {"процедуре", "процедурах", "процедурах"})), info.CreditorRegistry.ToArray()))
            End If

            If info.CurrentClaim.Any() Then
                contactPanel.Controls.AddRange(CreateSection(String.Format("Является текущим кредитором в {0} {1}:", info.CurrentClaim.Count, GetNumEnding(info.CurrentClaim.Count, {"процедуре", "процедурах", "процедурах"})), info.CurrentClaim.ToArray()))
            End If

            If info.LivingQuarters.Any() Then
                contactPanel.Controls.AddRange(CreateSection(String.Format("Является участником строительства в {0} {1}:", info.LivingQuarters.Count, GetNumEnding(info.LivingQuarters.Count, {"процедуре", "процедурах", "процедурах"})), info.LivingQuarters.ToArray()))
            End If

            If info.Debitors.Any() Then
                contactPanel.Controls.AddRange(CreateSection(String.Format("Является дебитором в {0} {1}:", info.Debitors.Count, GetNumEnding(info.Debitors.Count, {"процедуре", "процедурах", "процедурах"})), info.Debitors.ToArray()))
            End If

            If info.Declarants.Any() Then
                contactPanel.Controls.AddRange(CreateSection(String.Format("Является заявителем в {0} {1}:", info.Declarants.Count, GetNumEnding(info.Declarants.Count, {"процедуре", "процедурах", "процедурах"})), info.Declarants.ToArray()))
            End If

            If info.Newspapers.Any() Then
                contactPanel.Controls.AddRange(CreateSection(String.Format("Указан как печатный орган в {0} {1}:", info.Newspapers.Count, GetNumEnding(info.Newspapers.Count, {"процедуре", "процедурах", "процедурах"})), info.Newspapers.ToArray()))
            End If

            If info.Workers.Any() Then
                contactPanel.Controls.AddRange(CreateSection(String.Format("Является работником {0} {1}:", info.Workers.Count, GetNumEnding(info.Workers.Count, {"должника", "должников", "должников"})), info.Workers.ToArray()))
            End If

            If info.ControlPersons.Any() Then
                contactPanel.Controls.AddRange(CreateSection(String.Format("Является контролирующим органом в {0} {1}:", info.ControlPersons.Count, GetNumEnding(info.ControlPersons.Count, {"процедуре", "процедурах", "процедурах"})), info.ControlPersons.ToArray()))
            End If

            If info.Mails.Any() Then
                contactPanel.Controls.AddRange(CreateSection(String.Format("Зарегистрировано входящее или исходящее письмо в {0} {1}:", info.Mails.Count, GetNumEnding(info.Mails.Count, {"процедуре", "процедурах", "процедурах"})), info.Mails.ToArray()))
            End If

            If info.RosReestr.Any() Then
                contactPanel.Controls.AddRange(CreateSection(String.Format("Указан как контролирующий/уполномоченный орган Росреестр в {0} {1}:", info.RosReestr.Count, GetNumEnding(info.RosReestr.Count, {"процедуре", "процедурах", "процедурах"})), info.RosReestr.ToArray()))
            End If

            If info.RegistryOwners.Any() Then
                contactPanel.Controls.AddRange(CreateSection(String.Format("Является держателем реестра в {0} {1}:", info.RegistryOwners.Count, GetNumEnding(info.RegistryOwners.Count, {"процедуре", "процедурах", "процедурах"})), info.RegistryOwners.ToArray()))
            End If

            If info.Ifns.Any() Then
                contactPanel.Controls.AddRange(CreateSection(String.Format("Указан как ИФНС у {0} {1}:", info.Ifns.Count, GetNumEnding(info.Ifns.Count, {"должника", "должников", "должников"})), info.Ifns.ToArray()))
            End If

            If info.LawCourts.Any() Then
                contactPanel.Controls.AddRange(CreateSection(String.Format("Указан как суд в {0} {1}:", info.LawCourts.Count, GetNumEnding(info.LawCourts.Count, {"процедуре", "процедурах", "процедурах"})), info.LawCourts.ToArray()))
            End If

            ' This is the last check, matching the last section written by SaveAsBtn_Click.
            If info.DeptorAccount.Any() Then
                contactPanel.Controls.AddRange(CreateSection(String.Format("Используется в списке счетов {0} {1}:", info.DeptorAccount.Count, GetNumEnding(info.DeptorAccount.Count, {"должника", "должников", "должников"})), info.DeptorAccount.ToArray()))
            End If


            ' A row is counted and given an AutoSize style before the panel is added, so the row
            ' grows with the contact panel; two contacts add two rows.
            With layoutPanelTable
                .RowCount += 1
                .RowStyles.Add(New RowStyle(SizeType.AutoSize))
                ' Added without a cell position, so the table places the panel in its next free
                ' cell.
                .Controls.Add(contactPanel)
            End With

        Next


    End Sub
End Class
End Namespace
