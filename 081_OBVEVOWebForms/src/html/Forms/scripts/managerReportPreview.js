// Shared by the two previews of the manager's report (132 ManagerReportPreviewForm2: managerReportPreview.index.html;
// 132 ManagerReportPreviewForm: managerReportPreviewPersonal.index.html). The report's data, the sections' settings,
// the recipients, the output folder, the report made through Word or PDF, and the dialogs that edit the data behind
// the report (their answers come through window.externalObj, after which the report is read again).
var report = {}, state = {}, settings = {}, recipients = {}, personal = false;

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

// The personal preview (ManagerReportPreviewForm) gives its content by sections and keeps the report's state (the
// report its buttons act on); the other answers the report and the two registries in the background.
function loadReport() {
    var part = function (text) { el('report').innerHTML += printTable(data(text)); };
    el('report').innerHTML = printTable(data(ext.GetHeaderInfo())) + printTable(data(ext.GetManagerSign()));
    if (personal) {
        state = data(ext.GetReportStatus()) || {};
        say('status', state);
        return;
    }
    answer(ext.GetViewContent(el('date').value), function (text) { report = data(text) || {}; part(text); });
    answer(ext.GetCreditorRegistyContent(), part);
    answer(ext.GetCurrentRegistryContent(), part);
}

// The personal preview answers its folder dialog and recipients in the background, the other at once.
function later(value, done) { if (personal) { answer(value, function (text) { done(data(text)); }); } else { done(data(value)); } }

function folder() {
    var path = el('folder').value;
    if (!ext.ValidatePath(path)) { ext.AskAndCreateDirectory(path); }
    return path;
}

function previewStart() {
    document.body.innerHTML = '<div id="status"></div><label>Дата отчёта <input id="date"></label> ' +
        '<label>Исходящий № <input id="mailOut"></label> <label><input type="checkbox" id="sign" checked> подпись управляющего</label> ' +
        '<label>Папка <input id="folder"></label><div id="folderButtons"></div><div id="report"></div>' +
        (personal ? '<h4>Разделы отчёта</h4><div id="parts"></div>' : '') +
        '<h4>Разделы</h4><div id="settings"></div><div id="sections"></div><h4>Получатели</h4><div id="recipients"></div>' +
        '<div id="recipientButtons"></div><div id="recipientChoice"></div><h4>Данные отчёта</h4><div id="dialogs"></div><pre id="options"></pre><pre id="answer"></pre>' +
        '<div id="buttons"></div>';
    el('mailOut').value = ext.GetMailOutNumber() || '';
    el('folder').value = ext.GetFoldersForReportDocs() || '';
    settings = { sections: data(ext.GetSectionsSettings()) };
    fields('settings', settings);
    recipients = { list: [] };
    later(ext.GetDefaultSelectedRecipients(), function (list) { recipients.list = list || []; fields('recipients', recipients); });
    say('options', ext.GetReportPreviewOptions());
    loadReport();
    if (personal && ext.GetSupportActive() === 'false') { ext.ShowShowInactiveSupportWarning(); }
    var reload = function (id) { if (id) { answer(id, loadReport); } };
    actions('dialogs', ['OpenManagerProps', 'OpenManagerProcedurePropsMainTab', 'OpenManagerProcedurePropsMainTabRestructuring',
        'OpenManagerProcedurePropsInventoryInfo', 'OpenManagerProcedurePropsEstimateInfo', 'OpenManagerProcedurePropsRegistryOwner',
        'OpenManagerProcedurePropsManagerTeamTab', 'OpenManagerProcedurePropsAppealsTab', 'OpenManagerProcedurePropsMeasureTab',
        'OpenManagerProcedurePropsRegistrySummary', 'OpenManagerProcedurePropsMemoTab', 'EditFAResults',
        'OperCreditorRegistryDataAboutTK', 'OpenDebtorProps', 'OpenDateReport', 'OpenDebtorPropsAccountsTab', 'OpenDebtorPropsPhysicalTab',
        'OpenDebtorBankCards', 'OpenManagerReportAttachedDocsForm',
        'OpenFormInfoAboutFADebtorPhysical', 'OpenSubsidiaryForm', 'OpenDebtorWorkersProps', 'OpenReportSettings'], reload);
    if (personal) { actions('dialogs', ['OpenFormRestructuringPlanInfo', 'PrepareDocumentsForMyArbitr', 'OpenDocSignForm'], reload); }
    actions('sections', ['OpenAccountingSummarySection', 'OpenCreditorRegistrySection', 'OpenBankruptEstateSection',
        'OpenBankruptEstatePersonalSection', 'OpenCurrentClaimsSection', 'OpenCreditorMeetingSection', 'OpenDebtorDebtsSection',
        'OpenActionsSection', 'OpenMailsSection']);
    if (!personal) { actions('dialogs', ['OpenInfoAboutTheAnalysisOfTheFinancialStatusOfDebtor', 'OpenSuggestionVUForm'], reload); }
    if (personal && ext.GetOpenMassReportVisibility()) { actions('sections', ['OpenMassReportForm'], reload); }
    // The procedure's parties and creditors (the recipients' model, as the recipients page has it), one added per click.
    button('recipientButtons', 'Выбрать получателей', function () {
        var content = data(ext.GetContentModel()) || {};
        ext.OnClickSelectDocumentRecipient();
        table('recipientChoice', (content.allTypesResponse || []).concat(content.allCreditorResponse || []), function (r) { recipients.list.push(r); fields('recipients', recipients); });
    });
    // A contact picked or edited in the forms' dialogs is a recipient (the other preview answers JavaScriptSerializer's keys).
    var contact = function (text) { var c = data(text) || {}; return c.title || c.Title ? { title: c.title || c.Title, address: c.address || c.Address || '', contact_id: String(c.contact_id || c.ContactId || '') } : null; };
    button('recipientButtons', 'Контрагент', function () {
        answer(ext.OpenContactForm(), function (text) { var c = contact(text); if (c) { recipients.list.push(c); fields('recipients', recipients); } });
    });
    button('recipientButtons', 'Карточка получателя', function () {
        var r = recipients.list[recipients.list.length - 1];
        if (r) { answer(ext.OpenContactProps(r.contact_id || r.id || ''), function (text) { var c = contact(text); if (c) { r.title = c.title; r.address = c.address; fields('recipients', recipients); } }); }
    });
    button('recipientButtons', 'Контролирующий орган', function () { say('answer', ext.GetKO(regulationDebtor(report.должник))); });
    button('folderButtons', 'Выбрать папку', function () {
        later(ext.OpenFolderDialog(el('folder').value), function (path) { if (path) { el('folder').value = path; } });
    });
    button('folderButtons', 'Открыть папку', function () { ext.OpenFolder(el('folder').value); });
    button('buttons', 'Обновить', loadReport);
    // Both forms answer the report's making later, by the id the call gives (an empty answer, or "error").
    var made = function (id) { answer(id, function (text) { say('answer', text); }); };
    // The personal preview's Word report takes the storage it is made in (an AMAFileStorage name, its temporary report
    // store by default) where the other takes the folder.
    button('buttons', 'В Word', function () { made(ext.PrintReport(reportHtml(), el('sign').checked, personal ? 'TempReportStore' : folder(), true)); });
    button('buttons', 'В PDF', function () { made(ext.PrintReportInPDF(reportHtml(), el('sign').checked, folder(), true)); });
    // The personal preview makes the report's document itself, for its recipients (the list as the report's recipient
    // line reads it, RecipientsModel JSON) and outgoing number.
    button('buttons', 'Редактировать', function () {
        made(personal ? ext.EditReport(JSON.stringify(recipients.list), el('sign').checked, el('mailOut').value) : ext.EditReport(reportHtml(), el('sign').checked));
    });
    button('buttons', 'В исходящие', function () { say('answer', ext.AddMailOut(JSON.stringify(recipients.list), el('mailOut').value)); });
    if (personal) {
        button('buttons', 'Приложения (Мой арбитр)', function () { reload(ext.OpenAttachedDocsArbitrForm(JSON.stringify(state))); });
        button('buttons', 'Отправка кредиторам', function () { reload(ext.OpenReportSentCreditorsForm(JSON.stringify(state))); });
        button('buttons', 'Дата утверждения', function () { ext.UpdateReportApproveDate(JSON.stringify(state)); });
        button('buttons', 'Открыть отчёт', function () { if (ext.IsReportDocExist(JSON.stringify(state)) !== 'false') { ext.OpenReport(JSON.stringify(state)); } });
    }
    button('buttons', 'Инструкция', function () { ext.OpenInstruction(personal ? String(ext.IsAMALite()) : ''); });
}

// Called by the form before it closes.
window.formExternal = { saveSectionsSettingsInDB: function () { ext.SaveSectionsSettingsInDB(JSON.stringify(settings.sections)); } };
