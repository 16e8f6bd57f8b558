// Shared by the four meeting pages of Assembly/ (132/140 AssemblyContentView; the section picks the page and the
// meeting kind: index.basic creditors, index.comm committee, index.worker workers, index.developer building
// creditors). The meetings of the procedure, the chosen meeting edited and saved, its participants, representatives,
// agenda and documents (notices, bulletins, vote list, envelopes, PDF), the EFRSB messages and the committee's data mart copy.
var meeting = null, meetings = [];

function say(value) {
    el('answer').innerHTML = '';
    el('answer').appendChild(document.createTextNode(value == null ? '' : (typeof value === 'string' ? value : JSON.stringify(value))));
}

function meetingDate() { return meeting ? String(meeting.датаСобрания || '') : ''; }
function meetingId() { return meeting ? String(meeting.idСобрания || '') : ''; }

function loadMeetings() {
    meetings = parse(ext.GetAssemblyListByManProcByType()) || parse(ext.GetAssembliesByManProc()) || [];
    table('meetings', meetings, function (m) {
        meeting = parse(ext.GetAssemblyJsonByIdAndSetAssemblyCacheInAMA(String(m.assembly_id))) || m;
        fields('meeting', meeting);
        el('inReport').checked = !!ext.GetShowInManagerReportValue(meetingId());
        say(ext.GetLinkEfrsbMessageText() + ' ' + ext.GetLinkEfrsbMessageResultText());
    });
}

// The participants of the meeting's kind as of today, for the notices and the bulletins.
function participants() {
    var today = JSON.stringify(new Date());
    if (meetingKind === 'worker') { return parse(ext.GetWorkersForNotification(today)) || []; }
    // A building participants' meeting notifies the creditors of its building (an empty id: none chosen).
    if (meetingKind === 'developer') { return parse(ext.GetBuilderCreditorsForNotification(String((meeting && meeting.объектСтроительства || {}).building_id || ''), today)) || []; }
    return parse(ext.GetCreditorsForNotification(today)) || [];
}

// The meeting's address chosen among the addresses the form offers for a meeting on that date (day: yyyy/MM/dd H:mm).
function addresses(target, day, edit) {
    el('address').innerHTML = '';
    choice('address', 'Адрес собрания', parse(ext.GetCustomAddress(day, edit)), target, 'адресСобрания', 'typeName', 'address');
}

function assemblyStart() {
    document.body.innerHTML = '<div id="phone"></div><div id="meetings"></div><h4>Собрание</h4><div id="meeting"></div>' +
        '<div id="address"></div><label><input type="checkbox" id="inReport"> в отчёт управляющего</label><div id="reception"></div><div id="meetingButtons"></div>' +
        '<h4>Участники</h4><div id="members"></div><h4>Документы</h4><label><input type="checkbox" id="package"> пакетом</label> ' +
        '<label>Папка <input id="folder"></label><div id="documents"></div><h4>ЕФРСБ и сайт</h4><div id="efrsb"></div><pre id="answer"></pre>';
    // The debtor's name (its cases as JSON) and the addresses (MemberAddress JSON).
    var name = parse(ext.GetDebtorName()) || {}, address = parse(ext.GetDebtorAddress()) || {}, work = parse(ext.GetManagerWorkAddress()) || {};
    el('phone').appendChild(document.createTextNode(name.именительный + ', ' + address.полныйАдрес + '; ' + work.полныйАдрес + ', ' + ext.GetManagerPhone()));
    loadMeetings();
    // The manager's reception hours (IntervalTime: начало, конец), edited here and saved as his defaults, as HH:mm
    // (the view writes 9:30 in the program's culture).
    function hhmm(time) { return ('0' + time).slice(-5); }
    var reception = fields('reception', parse(ext.GetDefaultReceptionTimeJson()) || {});
    el('inReport').onclick = function () { ext.SaveShowInManagerReportValue(el('inReport').checked, meetingId()); };
    var fresh = null;
    button('meetingButtons', 'Новое собрание', function () {
        var day = prompt('Дата и время собрания (ГГГГ/ММ/ДД ЧЧ:ММ)', '');
        // A new meeting's agenda starts empty (CreateNewAssembly reads its main questions).
        if (day) { fresh = { датаСобрания: day, вопросы: { основныеВопросы: [], дополнительныеВопросы: [], заявки: [] } }; addresses(fresh, day, false); }
        // A building participants' meeting is held on one of the procedure's buildings, which the meeting keeps under its own names.
        if (day && meetingKind === 'developer') {
            choice('address', 'Объект строительства', parse(ext.GetListBuildersObjects()), fresh, 'объектСтроительства', 'building_name', null, function (b) {
                fresh.объектСтроительства = b && { building_id: b.building_id, наименованиеОбъекта: b.building_name, адресОбъекта: b.building_address };
            });
        }
    });
    button('meetingButtons', 'Создать', function () {
        if (!fresh) { return; }
        meeting = parse(ext.CreateNewAssembly(JSON.stringify(fresh))) || {};
        fresh = null;
        fields('meeting', meeting);
        loadMeetings();
    });
    button('meetingButtons', 'Сохранить', function () { if (meeting) { ext.SaveToAMA(JSON.stringify(meeting)); ext.OnSaveAndGoToAgenda(false); } });
    button('meetingButtons', 'Удалить', function () { if (meeting) { ext.DeleteAssembly(); meeting = null; fields('meeting', {}); loadMeetings(); } });
    // The creditors chosen as initiators go into the new meeting, or else the chosen one, and are saved with it (инициаторы).
    button('meetingButtons', 'Инициатор', function () {
        var chosen = parse(ext.GetCreditorInitiatorFromLookup()), target = fresh || meeting;
        if (chosen && target) { target.инициаторы = chosen; if (target === meeting) { fields('meeting', meeting); } }
        say(chosen);
    });
    button('meetingButtons', 'Адрес собрания', function () { if (meeting) { addresses(meeting, meetingDate(), true); } });
    button('meetingButtons', 'Повестка', function () { say(ext.GetProceduresAgenda() + '\n' + ext.GetProcedureAgendaFull()); });
    // The titles of the meeting's main questions, which the view matches against the report's questions.
    button('meetingButtons', 'Вопрос в отчёт', function () {
        var titles = [], questions = meeting && meeting.вопросы && meeting.вопросы.основныеВопросы || [];
        for (var i = 0; i < questions.length; i++) { titles.push(questions[i].названиеВопроса); }
        ext.SetTrueShowInManagerReportValueIfAddedQuestion(JSON.stringify(titles), meetingId());
        el('inReport').checked = !!ext.GetShowInManagerReportValue(meetingId());
    });
    button('meetingButtons', 'Время приёма', function () { ext.SetDefaultReceptionTime(hhmm(reception.начало), hhmm(reception.конец)); });
    button('meetingButtons', 'Выходные дни', function () { var d = new Date(); say(ext.GetHolidaysByDate(d.getFullYear(), d.getMonth() + 1)); });
    actions('members', ['ContactAllLookup', 'ContactOneLookup', 'GetRepresentatives', 'GetSRO', 'GetDebtorHeir', 'GetPhysicFIOAndAddress',
        'GetRosreestr', 'GetTemplatesByGroup', 'GetCountWorker', 'GetJudgeInfo', 'GetProcedureId'], say);
    button('members', 'Участники', function () { say(participants()); });
    button('members', 'Комитет кредиторов', function () { say(ext.GetCommCreditors(JSON.stringify(meeting || {}))); });
    // A representative of the creditor chosen in the contacts (CreateNewRepresentative needs its creditorContactId).
    button('members', 'Представитель', function () {
        var creditor = parse(ext.ContactOneLookup()), name = creditor && prompt('ФИО представителя', '');
        if (name) { say(ext.CreateNewRepresentative(JSON.stringify({ creditorContactId: creditor.id, fullName: name }))); }
    });
    button('members', 'Изменить контакт', function () { say(ext.EditContact(prompt('Участник (JSON)', '{}') || '{}')); });
    button('members', 'Работники', function () { ext.OpenWorkerProps(); });
    button('members', 'Росреестр в процедуре', function () { ext.CheckRosreestrInProcedure(); ext.SaveRosreestr(ext.GetRosreestr()); });
    button('documents', 'Уведомления', function () { ext.GenerateNotify(JSON.stringify(participants())); });
    button('documents', 'Уведомления пакетом', function () { ext.GenerateNotifyPackage(JSON.stringify(participants()), el('package').checked); });
    button('documents', 'Уведомления в PDF', function () {
        var folder = el('folder').value;
        if (!ext.ValidatePath(folder) && String(ext.AskAndCreateDirectory(folder)) !== 'True') { return; }
        ext.SaveNotificationAsPDF(JSON.stringify(participants()), el('package').checked, JSON.stringify({ путьДоФХ: folder,
            открытьПапкуПослеСохранения: true, генерироватьПакетно: el('package').checked, сохранитьКакАрхив: !!certificate, сертификат: certificate }));
    });
    button('documents', 'Бюллетени', function () { ext.GenerateBulletinPackage(JSON.stringify(participants()), true); });
    button('documents', 'Лист голосования', function () { ext.GenerateVoteList(); });
    button('documents', 'Конверты', function () { ext.PrintEnvelope(JSON.stringify(participants())); });
    // The template's document id (GetTemplatesByGroup's documentId) and the procedure's action of that document.
    button('documents', 'Документ по шаблону', function () {
        var template = prompt('Шаблон', '');
        if (template) { ext.GenerateTemplateById(template, ext.GetActionId(template)); }
    });
    // The signature dialog's answer (a certificate's serial number, or "Без сертификата") makes the PDFs a postal archive signed with it.
    var certificate = null;
    button('documents', 'Подпись', function () { certificate = ext.ShowDigitalSignatureDialog(el('folder').value); say(certificate); });
    button('documents', 'Выбрать папку', function () { el('folder').value = ext.OpenFolderDialog(el('folder').value) || el('folder').value; });
    button('documents', 'Открыть папку', function () { ext.OpenFolder(el('folder').value); });
    el('package').checked = !!ext.GetDocumentsGenerationType();
    el('package').onclick = function () { ext.SetDocumentsGenerationType(el('package').checked); };
    el('folder').value = ext.GetFoldersForNotificationDocs() || '';
    // The view saves the meeting with the message's number and date and hands it back: the page goes on with that meeting.
    function sent(answer) { if (answer) { meeting = parse(answer); fields('meeting', meeting); say(answer); } }
    button('efrsb', 'Сообщение о собрании', function () { sent(ext.ElrolorSendAboutAssembly(JSON.stringify(meeting || {}))); });
    button('efrsb', 'Сообщение о результатах', function () { sent(ext.ElrolorSendAboutResults(JSON.stringify(meeting || {}))); });
    button('efrsb', 'Коммерсантъ', function () { ext.OpenRequestContractKommersant(); });
    // The committee's meetings alone go to the data mart; CheckDatamartConnection answers the text "True" or "False".
    if (meetingKind === 'comm' && !ext.GetIsLocalDB() && String(ext.CheckDatamartConnection()) === 'True') {
        // The site's id of the meeting is kept in it (idСобранияНаВитрине); the removal takes that id alone.
        button('efrsb', 'На сайт', function () {
            var answer = parse(ext.CreateNewAssemblyOnDatamart(JSON.stringify(meeting || {}))) || {};
            if (answer.ok && meeting) { meeting.idСобранияНаВитрине = answer.id_Meeting; ext.SaveToAMA(JSON.stringify(meeting)); }
            say(answer);
        });
        button('efrsb', 'Убрать с сайта', function () {
            var answer = parse(ext.DeleteAssemblyOnDatamart(JSON.stringify(meeting && meeting.idСобранияНаВитрине || ''))) || {};
            if (answer.id_Meeting_can_be_forgotten && meeting) { delete meeting.idСобранияНаВитрине; ext.SaveToAMA(JSON.stringify(meeting)); }
            say(answer);
        });
        // The committee's page (GetAuthForDatamartUrl's datamart_url): OpenDatamartUrl adds the site before it and the auth after it.
        button('efrsb', 'Открыть на сайте', function () { ext.OpenDatamartUrl('/committee.php?'); });
    }
    if (!ext.GetSupportIsActive()) {
        button('efrsb', 'Поддержка', function () { ext.MailToSupport(); });
        button('efrsb', 'Активировать поддержку', function () { ext.ShowActivateSupport(); });
    }
    // OpenSupportLink takes a help article's number: the meetings' chapter (InstructionUrlIds.ChapterMeeting).
    button('efrsb', 'Справка', function () { ext.OpenSupportLink('34'); });
    ext.UpdateIsFirstAssembly();
    ext.OptWarn(JSON.stringify({ page: meetingKind, edition: ext.GetProductEdition(), lite: ext.GetIsLite() }));
}
