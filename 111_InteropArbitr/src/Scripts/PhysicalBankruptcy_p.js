// The citizen's petition on the court's filing page: the page's fields named after the applicant's data (FillArbitr's
// "person") get its values; the court and the signer are shown in the window's info line. Ends the action chain.
function process(person, creditors, debtors, courtName, signerName) {
    var applicant = JSON.parse(person), inputs = document.getElementsByTagName('input');
    for (var i = 0; i < inputs.length; i++) {
        var value = applicant[inputs[i].name];
        if (value != null && typeof value != 'object') inputs[i].value = value;
    }
    window.external.JsCallblePrintInfoBox('Суд: ' + courtName + '; заявление подписывает: ' + signerName);
    window.external.ActnExecComplete('PhysicalBankruptcy');
}
