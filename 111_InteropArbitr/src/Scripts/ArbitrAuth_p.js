// Sign-in on the court's site: the manager's login and password go into the page's password form, which is sent.
// Already signed in (no password field), the page is loaded again, the second load the action waits for.
function process(login, password) {
    var inputs = document.getElementsByTagName('input'), pass = null, i;
    for (i = 0; i < inputs.length; i++) if (inputs[i].type == 'password') { pass = inputs[i]; break; }
    if (pass == null) { location.reload(); return; }
    var fields = pass.form.getElementsByTagName('input');
    for (i = 0; i < fields.length; i++) if (fields[i].type == 'text' || fields[i].type == 'email') { fields[i].value = login; break; }
    pass.value = password;
    pass.form.submit();
}
