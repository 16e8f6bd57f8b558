// Shared by the module's dialogs: the bridge object the dialog hands to the page, and filling a
// form from the model JSON and back (inputs carry the model property in data-field).
const ext = window.chrome.webview.hostObjects.external;
let model = {};

function fill(obj) {
    if (!obj) return;
    model = obj;
    document.querySelectorAll('[data-field]').forEach(el => {
        const v = el.dataset.field.split('.').reduce((o, k) => o == null ? o : o[k], model);
        if (el.type === 'checkbox') el.checked = !!v; else if (el.tagName === 'A') el.textContent = v || ''; else el.value = v == null ? '' : v;
    });
}

function collect() {
    document.querySelectorAll('[data-field]').forEach(el => {
        if (el.tagName === 'A') return;
        const keys = el.dataset.field.split('.'), last = keys.pop();
        const o = keys.reduce((o, k) => o[k] = o[k] || {}, model);
        o[last] = el.type === 'checkbox' ? el.checked : el.value;
    });
    return JSON.stringify(model);
}

async function call(method, ...args) {
    const r = await ext[method](...args);
    return r ? JSON.parse(r) : null;
}

function doc(field, json) {
    if (!json) return;
    const d = JSON.parse(json);
    model[field + 'Path'] = d.path; model[field + 'FileName'] = d.fileName;
    fill(model);
}

window.addEventListener('load', async () => fill(await call('GetContentAsync')));
