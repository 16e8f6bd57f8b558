// Hides the page's elements that match the selector (Interop.Arbitr hides the court site's statistics block, ".b-main-stat",
// when its action chain completes).
function HideElByClass(selector) {
    var elements = document.querySelectorAll(selector);
    for (var i = 0; i < elements.length; i++) elements[i].style.display = 'none';
}
