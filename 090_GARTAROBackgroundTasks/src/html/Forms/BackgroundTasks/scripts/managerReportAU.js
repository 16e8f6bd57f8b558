// The manager's report of an individual's procedure (ManagerReportAU.GetHtmlTemplate in the background-tasks console):
// an AMD module whose GetReportAuTemplateData(data) turns the report data (GenerationReport: reportModel, the
// report's Информация_для_отчета_АУ, and managerSign, the signature image in Base64) into the HTML page Word saves.
// Each section of the model is a heading and a table: values as text, nested parts as nested tables.
define([], function () {
    function esc(value) {
        return String(value).replace(/&/g, '&amp;').replace(/</g, '&lt;').replace(/>/g, '&gt;');
    }
    function title(name) {
        return esc(name.replace(/_/g, ' '));
    }
    function render(value) {
        if (value === null || value === undefined || value === '') { return ''; }
        if (value === true) { return 'да'; }
        if (value === false) { return 'нет'; }
        if (typeof value !== 'object') { return esc(value); }
        var html = '<table border="1" cellspacing="0" cellpadding="2">', i, key;
        if (value instanceof Array) {
            for (i = 0; i < value.length; i++) { html += '<tr><td>' + (i + 1) + '</td><td>' + render(value[i]) + '</td></tr>'; }
        } else {
            for (key in value) {
                if (value.hasOwnProperty(key) && render(value[key]) !== '') {
                    html += '<tr><td>' + title(key) + '</td><td>' + render(value[key]) + '</td></tr>';
                }
            }
        }
        return html + '</table>';
    }
    return {
        GetReportAuTemplateData: function (data) {
            var model = data.reportModel || {}, debtor = model.Должник || {}, key, html;
            html = '<html><head><meta charset="utf-8"><style>body { font: 11pt "Times New Roman"; } table { border-collapse: collapse; }</style></head><body>'
                + '<h1>Отчёт арбитражного управляющего</h1>'
                + '<p>' + render(debtor.Наименование) + '</p>'
                + '<p>' + render(model.Тип_процедуры) + ', ' + render(model.Дата_отчета) + '</p>';
            for (key in model) {
                if (model.hasOwnProperty(key) && typeof model[key] === 'object' && render(model[key]) !== '') {
                    html += '<h2>' + title(key) + '</h2>' + render(model[key]);
                }
            }
            if (data.managerSign) { html += '<p><img data-src=\'manager_sign.png\' /></p>'; }
            return html + '</body></html>';
        }
    };
});
