// Run when the filing window closes: the site's sign-out link, where the page has one, is followed.
function logout() {
    var links = document.getElementsByTagName('a');
    for (var i = 0; i < links.length; i++) if (/logout|выход/i.test(links[i].href + ' ' + links[i].innerText)) { links[i].click(); return true; }
    return false;
}
