// Shared by the two previews of the manager's report (132 ManagerReportPreviewForm2: managerReportPreview.index.html;
// 132 ManagerReportPreviewForm: managerReportPreviewPersonal.index.html). The report's data, the sections' settings,
// the recipients, the output folder, the report made through Word or PDF, and the dialogs that edit the data behind
// the report (their answers come through window.externalObj, after which the report is read again).
var report = {}, settings = {}, recipients = {}, personal = false;

// The bridge's answers are JSON, or plain text where it gives a path or a message.
function data(text) {
    try { return parse(text); } catch (e) { return text; }
}

function say(id, value) {
    el(id).innerHTML = '';
    el(id).appendChild(document.createTextNode(value == null ? '' : (typeof value === 'string' ? value : JSON.stringify(value))));
}

function reportHtml() { return '<html><head><meta charset="utf-8"></head><body>' + el('report').innerHTML + '</body></html>'; }

function printTable(value) {
    if (value === null || value === undefined) { return ''; }
    if (typeof value !== 'object') { return String(value).replace(/&/g, '&amp;').replace(/</g, '&lt;'); }
    var rows = '';
    for (var key in value) { if (value.hasOwnProperty(key)) { rows += '<tr><td>' + key + '</td><td>' + printTable(value[key]) + '</td></tr>'; } }
    return '<table border="1">' + rows + '</table>';
}

// The personal preview (ManagerReportPreviewForm) gives its content by sections; the other reads the report whole
// and the two registries in the background.
function loadReport() {
    report = data(personal ? ext.GetContentModel() : ext.GetViewContent(el('date').value)) || {};
    el('report').innerHTML = printTable(data(ext.GetHeaderInfo())) + printTable(report) + printTable(data(ext.GetManagerSign()));
    if (!personal) {
        var registry = function (text) { el('report').innerHTML += printTable(data(text)); };
        answer(ext.GetCreditorRegistyContent(), registry);
        answer(ext.GetCurrentRegistryContent(), registry);
    }
    say('status', ext.GetReportStatus());
}

function folder() {
    var path = el('folder').value;
    if (!ext.ValidatePath(path)) { path = ext.AskAndCreateDirectory(path) || path; }
    return path;
}

function previewStart() {
    document.body.innerHTML = '<div id="status"></div><label>Дата отчёта <input id="date"></label> ' +
        '<label>Исходящий № <input id="mailOut"></label> <label><input type="checkbox" id="sign" checked> подпись управляющего</label> ' +
        '<label>Папка <input id="folder"></label><div id="folderButtons"></div><div id="report"></div>' +
        (personal ? '<h4>Разделы отчёта</h4><div id="parts"></div>' : '') +
        '<h4>Разделы</h4><div id="settings"></div><div id="sections"></div><h4>Получатели</h4><div id="recipients"></div>' +
        '<div id="recipientButtons"></div><h4>Данные отчёта</h4><div id="dialogs"></div><pre id="options"></pre><pre id="answer"></pre>' +
        '<div id="buttons"></div>';
    el('mailOut').value = ext.GetMailOutNumber() || '';
    el('folder').value = ext.GetFoldersForReportDocs() || '';
    settings = { sections: data(ext.GetSectionsSettings()) };
    fields('settings', settings);
    recipients = { list: data(ext.GetDefaultSelectedRecipients()) || [] };
    fields('recipients', recipients);
    say('options', ext.GetReportPreviewOptions());
    loadReport();
    if (ext.GetSupportActive() === 'false') { ext.ShowShowInactiveSupportWarning(); }
    var reload = function (id) { if (id) { answer(id, loadReport); } };
    actions('dialogs', ['OpenManagerProps', 'OpenContactForm', 'OpenManagerProcedurePropsMainTab', 'OpenManagerProcedurePropsMainTabRestructuring',
        'OpenManagerProcedurePropsInventoryInfo', 'OpenManagerProcedurePropsEstimateInfo', 'OpenManagerProcedurePropsRegistryOwner',
        'OpenManagerProcedurePropsManagerTeamTab', 'OpenManagerProcedurePropsAppealsTab', 'OpenManagerProcedurePropsMeasureTab',
        'OpenManagerProcedurePropsRegistrySummary', 'OpenManagerProcedurePropsMemoTab', 'EditFAResults',
        'OperCreditorRegistryDataAboutTK', 'OpenDebtorProps', 'OpenDateReport', 'OpenDebtorPropsAccountsTab', 'OpenDebtorPropsPhysicalTab',
        'OpenDebtorBankCards', 'OpenManagerReportAttachedDocsForm', 'OpenInfoAboutTheAnalysisOfTheFinancialStatusOfDebtor',
        'OpenFormInfoAboutFADebtorPhysical', 'OpenFormRestructuringPlanInfo', 'OpenSubsidiaryForm', 'OpenDebtorWorkersProps',
        'PrepareDocumentsForMyArbitr', 'OpenDocSignForm', 'OpenReportSettings'], reload);
    actions('sections', ['OpenAccountingSummarySection', 'OpenCreditorRegistrySection', 'OpenBankruptEstateSection',
        'OpenBankruptEstatePersonalSection', 'OpenCurrentClaimsSection', 'OpenCreditorMeetingSection', 'OpenDebtorDebtsSection',
        'OpenActionsSection', 'OpenMailsSection']);
    if (!personal) { actions('dialogs', ['OpenSuggestionVUForm'], reload); }
    if (ext.GetOpenMassReportVisibility()) { actions('sections', ['OpenMassReportForm'], reload); }
    button('recipientButtons', 'Выбрать получателей', function () { ext.OnClickSelectDocumentRecipient(); });
    button('recipientButtons', 'Карточка получателя', function () {
        var r = recipients.list[recipients.list.length - 1];
        if (r) { reload(ext.OpenContactProps(r.contact_id || r.id || '')); }
    });
    button('recipientButtons', 'Контролирующий орган', function () { say('answer', ext.GetKO(JSON.stringify(report))); });
    button('folderButtons', 'Выбрать папку', function () { el('folder').value = ext.OpenFolderDialog(el('folder').value) || el('folder').value; });
    button('folderButtons', 'Открыть папку', function () { ext.OpenFolder(el('folder').value); });
    button('buttons', 'Обновить', loadReport);
    button('buttons', 'В Word', function () { say('answer', ext.PrintReport(reportHtml(), el('sign').checked, folder(), true, el('mailOut').value)); });
    button('buttons', 'В PDF', function () { say('answer', ext.PrintReportInPDF(reportHtml(), el('sign').checked, folder(), true, el('mailOut').value)); });
    button('buttons', 'Редактировать', function () { say('answer', ext.EditReport(reportHtml(), el('sign').checked, el('mailOut').value)); });
    button('buttons', 'В исходящие', function () { say('answer', ext.AddMailOut(JSON.stringify(recipients.list), el('mailOut').value)); });
    button('buttons', 'Приложения (Мой арбитр)', function () { reload(ext.OpenAttachedDocsArbitrForm(JSON.stringify(report))); });
    button('buttons', 'Отправка кредиторам', function () { reload(ext.OpenReportSentCreditorsForm(JSON.stringify(report))); });
    button('buttons', 'Дата утверждения', function () { ext.UpdateReportApproveDate(JSON.stringify(report)); });
    button('buttons', 'Открыть отчёт', function () { if (ext.IsReportDocExist(JSON.stringify(report)) !== 'false') { ext.OpenReport(JSON.stringify(report)); } });
    button('buttons', 'Инструкция', function () { ext.OpenInstruction(String(ext.IsAMALite())); });
}

// Called by the form before it closes.
window.formExternal = { saveSectionsSettingsInDB: function () { ext.SaveSectionsSettingsInDB(JSON.stringify(settings.sections)); } };
