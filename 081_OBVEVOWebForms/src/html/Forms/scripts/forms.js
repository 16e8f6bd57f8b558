// Shared by the pages of html/Forms: the form's bridge (window.external in the WebBrowser, the host object
// "external" in WebView2), the model JSON shown as fields and read back, lists as tables, the items a bridge hands
// over offered as a choice, a button per bridge method, and the answers to the bridge's background requests
// (window.externalObj.success/fail).
var ext = window.chrome && window.chrome.webview ? window.chrome.webview.hostObjects.sync.external : window.external;

function parse(text) {
    if (text === null || text === undefined || text === '') { return null; }
    return typeof text === 'string' ? JSON.parse(text) : text;
}

function el(id) {
    return typeof id === 'string' ? document.getElementById(id) : id;
}

// JSON text for a bridge that reads it with JavaScriptSerializer: its dates ("/Date(ms)/" once parsed) go back
// as the "\/Date(ms)\/" it reads as a date.
function jss(value) {
    return JSON.stringify(value).replace(/"\/Date\((-?\d+)\)\/"/g, '"\\/Date($1)\\/"');
}

// A number as text with a decimal comma, as the forms' Convert.ToDouble reads it in the program's Russian culture.
function decimalText(value) {
    return String(value).replace('.', ',');
}

// The debtor as the control-bodies service reads it (GetKO), made from the bridges' debtor data (DebtorFullInfo).
function regulationDebtor(d) {
    d = d || {};
    return JSON.stringify({ name: d['полноеИмя'] || '', inn: d['инн'] || '', ogrn: d['огрн'] || '', snils: d['снилс'] || '',
        address: { addressText: (d['юрАдрес'] || {})['полныйАдрес'] || '' }, addressPostal: { addressText: d['почтАдрес'] || '' } });
}

// The debtor's parameters in the shape the debtor updates read (DebtorPropsInfo), started from the bridges' debtor data
// (DebtorFullInfo, which has no sex and no passport parts: those are filled in by the user).
function debtorProps(d) {
    d = d || {};
    var a = d['юрАдрес'] || {}, born = String(d['датаРожд'] || '').split('.');
    return { lastName: d['фамилия'] || '', firstName: d['имя'] || '', middleName: d['отчество'] || '', sex: false,
        dateBirth: born.length === 3 ? born[2] + '-' + born[1] + '-' + born[0] : null, placeBirth: d['местоРожд'] || '', inn: d['инн'] || '',
        snils: d['снилс'] || '', ogrnip: d['огрн'] || '', passport: { serial: '', number: '', givenCode: '', givenBy: '', givenDate: null },
        address: { PostIndex: a['индекс'] || '', Subject: a['субъект'] || '', City: a['город'] || '', Street: a['улица'] || '', House: a['дом'] || '',
            Building: a['корпус'] || '', Office: a['квартира'] || '', AddressString: a['полныйАдрес'] || '' } };
}

// Fills the blanks of model from defaults (a new record gets the fields the bridge reads back).
function merge(model, defaults) {
    model = model || {};
    for (var key in defaults) {
        if (!defaults.hasOwnProperty(key)) { continue; }
        if (model[key] === undefined || model[key] === null) { model[key] = defaults[key]; }
        else if (defaults[key] && typeof defaults[key] === 'object' && !(defaults[key] instanceof Array)) { merge(model[key], defaults[key]); }
    }
    return model;
}

// The model's fields as inputs in box (nested objects and lists as groups); an edit goes back into the model.
function fields(box, model) {
    box = el(box);
    box.innerHTML = '';
    for (var key in model) {
        if (model.hasOwnProperty(key)) { field(box, model, key); }
    }
    return model;
}

function field(box, obj, key) {
    if (isChoice(obj, key)) { return; }
    var value = obj[key];
    if (value !== null && typeof value === 'object') {
        var group = document.createElement('fieldset');
        var legend = document.createElement('legend');
        legend.appendChild(document.createTextNode(key));
        group.appendChild(legend);
        box.appendChild(group);
        fields(group, value);
        return;
    }
    var label = document.createElement('label');
    label.style.display = 'block';
    var input = document.createElement('input');
    if (typeof value === 'boolean') {
        input.type = 'checkbox';
        input.checked = value;
        input.onclick = function () { obj[key] = input.checked; };
    } else {
        input.value = value === null || value === undefined ? '' : value;
        // A number field takes a decimal comma as typed in Russian (1500,5), which the bridges' serializers would not read;
        // so does an empty one (null) typed with a decimal comma.
        input.onchange = function () {
            var number = input.value.replace(',', '.');
            if (input.value === '' && value === null) { obj[key] = null; }
            else { obj[key] = (typeof value === 'number' || value === null && number !== input.value) && input.value !== '' && !isNaN(number) ? Number(number) : input.value; }
        };
    }
    label.appendChild(document.createTextNode(key + ' '));
    label.appendChild(input);
    box.appendChild(label);
}

// A choice among the items the bridge hands over: a select showing each item's name (a key of the item or a
// function of it); picking one puts the item's id key into obj[key], or the item itself where id is not given,
// and hands the item to after. fields() leaves obj[key] to the select.
var choiceKeys = [];
function isChoice(obj, key) {
    for (var i = 0; i < choiceKeys.length; i++) { if (choiceKeys[i][0] === obj && choiceKeys[i][1] === key) { return true; } }
    return false;
}
function choice(box, text, list, obj, key, name, id, after) {
    list = list || [];
    if (!isChoice(obj, key)) { choiceKeys.push([obj, key]); }
    var select = document.createElement('select');
    select.options[0] = new Option('', '');
    var current = obj[key] && id ? obj[key] : JSON.stringify(obj[key]);
    for (var i = 0; i < list.length; i++) {
        select.options[i + 1] = new Option(typeof name === 'function' ? name(list[i]) : list[i][name], String(i));
        if (String(current) === (id ? String(list[i][id]) : JSON.stringify(list[i]))) { select.selectedIndex = i + 1; }
    }
    select.onchange = function () {
        var item = select.value === '' ? null : list[Number(select.value)];
        obj[key] = item && id ? item[id] : item;
        if (after) { after(item); }
    };
    var label = document.createElement('label');
    label.style.display = 'block';
    label.appendChild(document.createTextNode(text + ' '));
    label.appendChild(select);
    el(box).appendChild(label);
    return select;
}

// A list as a table with a column per plain field of its rows; clicking a row hands it to onRow.
function table(box, list, onRow) {
    box = el(box);
    box.innerHTML = '';
    var grid = document.createElement('table');
    grid.border = 1;
    list = list || [];
    var columns = [];
    for (var key in list[0] || {}) {
        if (list[0].hasOwnProperty(key) && (list[0][key] === null || typeof list[0][key] !== 'object')) { columns.push(key); }
    }
    var head = grid.insertRow(-1);
    for (var c = 0; c < columns.length; c++) { head.insertCell(-1).appendChild(document.createTextNode(columns[c])); }
    for (var i = 0; i < list.length; i++) {
        (function (item) {
            var row = grid.insertRow(-1);
            for (var c = 0; c < columns.length; c++) {
                var v = item[columns[c]];
                row.insertCell(-1).appendChild(document.createTextNode(v === null || v === undefined ? '' : v));
            }
            if (onRow) { row.onclick = function () { onRow(item, row); }; }
        })(list[i]);
    }
    box.appendChild(grid);
    return grid;
}

function button(box, text, onclick) {
    var b = document.createElement('button');
    b.appendChild(document.createTextNode(text));
    b.onclick = onclick;
    el(box).appendChild(b);
    return b;
}

// One button per bridge method that takes no arguments; after gets the method's answer.
function actions(box, names, after) {
    for (var i = 0; i < names.length; i++) {
        (function (name) {
            button(box, name, function () {
                var answer = ext[name]();
                if (after) { after(answer, name); }
            });
        })(names[i]);
    }
}

// A button that hands one part of the model to a dialog of the bridge and puts the dialog's answer back.
function part(box, text, model, key, method, redraw) {
    return button(box, text, function () {
        var value = model[key];
        var answer = ext[method](typeof value === 'string' ? value : JSON.stringify(value));
        if (answer) {
            model[key] = typeof value === 'string' ? answer : parse(answer);
            if (redraw) { redraw(); }
        }
    });
}

// A background request: the bridge answers later through window.externalObj with the request's id,
// made here (request) or handed back by the bridge (answer).
var pending = {}, lastRequest = 0;
function answer(id, onSuccess) {
    pending[id] = onSuccess;
    return id;
}
function request(onSuccess) {
    lastRequest++;
    return answer(String(lastRequest), onSuccess);
}
window.externalObj = {
    success: function (id, data) {
        var done = pending[id];
        delete pending[id];
        if (done) { done(data); }
    },
    fail: function (id, data) {
        delete pending[id];
        alert(data);
    }
};

// A search box: find(text) gives the bridge's answer (a JSON list), a click on a found row hands it to onPick.
function search(box, find, onPick) {
    box = el(box);
    var input = document.createElement('input');
    var found = document.createElement('div');
    box.appendChild(input);
    button(box, 'Найти', function () { table(found, parse(find(input.value)), onPick); });
    box.appendChild(found);
}
