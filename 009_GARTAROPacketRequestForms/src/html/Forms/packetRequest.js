// Shared part of the packet request pages (unionPacketRequest.index.html, bankPacketRequest.index.html; the host object is
// the form's IPacketRequestExternal): the answers through window.externalObj, the request letters made from the
// templates (TemplateExists, GetRequestTemplate: bodies with {{path}} placeholders filled from the request's data) and
// the packet's output (SaveDocumentAs, PrintDocument, CreateMailOut, PrintEnvelopes, settings, folders).
var ext = chrome.webview.hostObjects.sync.external, waits = {}, info = JSON.parse(ext.GetContent()), requests = [];
var header = '<html><head><meta charset="utf-8">', styles = '<style>body { font: 12pt "Times New Roman"; } p { margin: 0 0 6pt; }</style>';
function $(id) { return document.getElementById(id); }
// GetContent writes with TypeNameHandling.All, so each array of the content arrives as {$type, $values}.
function list(v) { return v == null ? [] : v.$values || v; }
function wait(id, done, failed) { waits[id] = [done || function () { }, failed]; }
function log(text) { $('log').innerText += text + '\n'; }
window.externalObj = {
    success: function (id, result) { var w = waits[id]; delete waits[id]; if (w) { w[0](result); } },
    fail: function (id, message) { var w = waits[id]; delete waits[id]; if (message) { log(message); } if (w && w[1]) { w[1](message); } },
    writeGenerationLog: function (message) { log(JSON.parse(message)); }
};
function esc(s) { return String(s == null ? '' : s).replace(/&/g, '&amp;').replace(/</g, '&lt;'); }
function date(s) { var m = /^(\d{4})-(\d\d)-(\d\d)/.exec(s || ''); return m ? m[3] + '.' + m[2] + '.' + m[1] : (s || ''); }
function value(data, path) {
    var v = data, parts = path.split('.');
    for (var i = 0; i < parts.length && v != null; i++) { v = v[parts[i]]; }
    return v;
}
// Template bodies name the request's data as {{path}}: debtor, manager, managerProcedure, org, about, nowDate, mailOutNumber.
function fill(template, data) { return template.replace(/\{\{([\w.$]+)\}\}/g, function (all, path) { return esc(date(value(data, path))); }); }
function names(persons) {
    return persons.map(function (p) { return (p.fullNames.genitive || p.fullNames.nominative) + (p.inn ? ', ИНН ' + p.inn : '') + (p.snils ? ', СНИЛС ' + p.snils : ''); }).join('; ');
}
// The letter around a body: recipient, sender, number and date, the procedure, the body, the signature.
function letter(request, body) {
    var data = { debtor: info.debtor, manager: info.manager, managerProcedure: info.managerProcedure, org: request.orgInfo,
        about: names(request.personList), nowDate: info.nowDate, mailOutNumber: request.mailOutNumber };
    return fill('<p style="text-align: right">{{org.title}}<br>{{org.address}}</p>'
        + '<p style="text-align: right">{{managerProcedure.managerTitles.nominative}} {{manager.fullNames.nominative}}</p>'
        + '<p>Исх. № {{mailOutNumber}} от {{nowDate}}</p><p style="text-align: center"><b>Запрос</b></p>'
        + '<p>Дело № {{managerProcedure.courtActNumber}}, {{managerProcedure.courtNameDeclension.nominative}}; процедура: {{managerProcedure.procedureTypeDeclension.nominative}}'
        + ' в отношении {{debtor.fullNames.genitive}}, введена {{managerProcedure.startDate}}.</p>', data)
        + fill(body, data)
        + fill('<p>{{managerProcedure.managerTitles.nominative}} {{manager.shortNames.nominative}}</p>', data);
}
// One request per checked row: its body from the templates, then the letter.
function build(done) {
    var chosen = requests.filter(function (r) { return r.box.checked; }), left = chosen.length;
    if (!left) { ext.ShowAlert('Не выбраны запросы'); return; }
    chosen.forEach(function (r, i) {
        r.request.orgInfo.title = r.title.value; r.request.orgInfo.address = r.address.value;
        r.request.receivers = r.request.type === 'debtor' ? [] : [{ orgInfo: r.request.orgInfo }];
        r.request.mailOutNumber = (info.mailOutInfo.mailOutMask || '') + (info.mailOutInfo.lastNumber + 1 + i);
        var made = function (body) {
            r.request.document = letter(r.request, body || '');
            if (--left === 0) { done(chosen.map(function (c) { return c.request; })); }
        };
        wait(ext.GetRequestTemplate(JSON.stringify(r.request), ''), made, made);
    });
}
function settings() {
    var s = info.settings || {};
    ['isAttachManagerSign', 'isAttachDebtorPassportCopy', 'isAttachCourtAct', 'isHighlightData'].forEach(function (k) { s[k] = $(k).checked; });
    return s;
}
function saveTo() {
    return { saveAsOne: $('saveAsOne').checked, saveAsZip: $('saveAsZip').checked, openAfterSave: true, pathToSave: $('path').value,
        extension: $('extension').value, certificate: $('certificate').value, addToMailOut: $('addToMailOut').checked };
}
// The output buttons and settings common to both pages, put into the page's #outputs.
var outputsHtml = '<fieldset><legend>Настройки</legend>'
    + '<label><input type="checkbox" id="isAttachManagerSign"> подпись управляющего</label> <label><input type="checkbox" id="isAttachDebtorPassportCopy"> копия паспорта должника</label>'
    + '<label><input type="checkbox" id="isAttachCourtAct"> судебный акт</label> <label><input type="checkbox" id="isHighlightData"> выделять данные</label> <button id="saveSettings">Сохранить настройки</button></fieldset>'
    + '<fieldset><legend>Сохранение</legend>'
    + 'Папка <input id="path" size="50"> <button id="choose">Выбрать</button> <button id="open">Открыть</button>'
    + '<select id="extension"><option value="doc">.doc</option><option value="pdf">.pdf</option></select>'
    + '<label><input type="checkbox" id="saveAsOne"> одним файлом</label> <label><input type="checkbox" id="saveAsZip"> архивом</label>'
    + '<label><input type="checkbox" id="addToMailOut" checked> в исходящие</label> <input id="certificate" placeholder="сертификат" readonly> <button id="sign">Подписать ЭП</button></fieldset>'
    + '<div><button id="save">Сохранить</button> <button id="print">Печать</button> <button id="mailOut">В исходящие</button> <button id="envelopes">Конверты</button>'
    + '<button id="kind">Тип запросов</button> <button id="debtor">Карточка должника</button> <button id="courtDoc">Судебный акт</button> <button id="close">Закрыть</button></div>'
    + '<pre id="log"></pre>';
function outputs() {
    $('outputs').innerHTML = outputsHtml;
    var s = info.settings || {};
    ['isAttachManagerSign', 'isAttachDebtorPassportCopy', 'isAttachCourtAct', 'isHighlightData'].forEach(function (k) { $(k).checked = !!s[k]; });
    $('path').value = ext.GetDefaultPath();
    $('choose').onclick = function () { wait(ext.OpenFolderDialog($('path').value), function (p) { if (JSON.parse(p)) { $('path').value = JSON.parse(p); } }); };
    $('open').onclick = function () { ext.OpenFolder($('path').value); };
    $('sign').onclick = function () { wait(ext.ShowDigitalSignatureDialog($('path').value), function (serial) { $('certificate').value = serial; }); };
    $('saveSettings').onclick = function () { ext.SaveSettings(JSON.stringify(settings())); };
    $('save').onclick = function () { build(function (list) { wait(ext.SaveDocumentAs(JSON.stringify(list), JSON.stringify(saveTo()), JSON.stringify(settings()), header, styles)); }); };
    $('print').onclick = function () { build(function (list) { wait(ext.PrintDocument(JSON.stringify(list), JSON.stringify(settings()), header, styles)); }); };
    $('mailOut').onclick = function () { build(function (list) { ext.CreateMailOut(JSON.stringify(list)); }); };
    $('envelopes').onclick = function () {
        var orgs = requests.filter(function (r) { return r.box.checked; }).map(function (r) { return { title: r.title.value, address: r.address.value }; });
        wait(ext.PrintEnvelopes(JSON.stringify(orgs), -1));
    };
    $('kind').onclick = function () { wait(ext.OpenPacketRequestKindForm()); };
    // OpenDebtorProps doubles each backslash of its JSON before the form escapes it again.
    $('debtor').onclick = function () { wait(ext.OpenDebtorProps(''), function (d) { if (d) { info.debtor = JSON.parse(d.replace(/\\\\/g, '\\')); } }); };
    $('courtDoc').onclick = function () { ext.OpenProcedureDocCopy(); };
    $('close').onclick = function () { ext.Close(); };
}
