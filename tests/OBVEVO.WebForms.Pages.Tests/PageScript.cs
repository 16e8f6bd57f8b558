using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using AngleSharp;
using AngleSharp.Dom;
using AngleSharp.Scripting;

/// <summary>
/// A page of the program run as its form shows it: the HTML in AngleSharp's DOM with its scripts (the page's own and
/// those it loads by src) run by AngleSharp.Js, and the form's bridge object as the page's window.external (for a
/// WebView2 page also as chrome.webview.hostObjects.sync.external). The engine lacks a few members IE's page model
/// has (new Option, prompt, an element's style and innerText, a select's onchange): a first script supplies them. The message boxes the bridge shows
/// while a script runs are answered (Answer, Yes by default) and their texts kept (Boxes); alert() texts are kept too.
/// </summary>
public sealed class PageScript : IDisposable
{
    const string Prelude =
        "function Option(text, value) { var o = document.createElement('option'); o.text = text; o.value = value === undefined ? text : value; return o; }\n" +
        "Object.defineProperty(EventTarget.prototype, 'style', { get: function () { return this.__style || (this.__style = {}); } });\n" +
        "Object.defineProperty(EventTarget.prototype, 'innerText', { get: function () { return this.textContent; }, set: function (t) { this.textContent = t; } });\n" +
        "Object.defineProperty(HTMLSelectElement.prototype, 'onchange', { get: function () { return this.__onchange || null; }, set: function (f) {\n" +
        "    if (this.__onchange) { this.removeEventListener('change', this.__onchange); } this.__onchange = f; if (f) { this.addEventListener('change', f); } } });\n" +
        "window.prompt = function () { return null; };\n" +
        "window.alert = function (text) { window.__alerts.push(String(text)); };\n";

    readonly JsScriptingService _js = new JsScriptingService();
    readonly Timer _boxes = new Timer { Interval = 100 };
    readonly List<string> _alerts = new List<string>();

    public IDocument Document { get; }
    public DialogResult Answer { get; set; } = DialogResult.Yes;
    public List<string> Boxes { get; } = new List<string>();
    public IReadOnlyList<string> Alerts => _alerts;

    public PageScript(string page, object bridge, bool webView2 = false)
    {
        _js.External["external"] = bridge;
        _js.External["__alerts"] = _alerts;
        var folder = Path.GetDirectoryName(page);
        var html = Regex.Replace(File.ReadAllText(page), "<script src=\"([^\"]+)\"></script>",
            m => "<script>" + File.ReadAllText(Path.Combine(folder, m.Groups[1].Value)) + "</script>");
        _boxes.Tick += (s, e) =>
        {
            foreach (var box in Application.OpenForms.Cast<Form>().Where(f => f.GetType().Name.Contains("MessageBox")).ToList())
            {
                // Mono's message box keeps its text in a field of its own.
                Boxes.Add(box.GetType().GetField("msgbox_text", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)?.GetValue(box) as string ?? box.Text);
                box.DialogResult = Answer;
            }
        };
        _boxes.Start();
        // The scripts run in order once the page is parsed (the pages' scripts stand after what they use), so that an
        // error in any of them, the bridge's included, is thrown here.
        Document = BrowsingContext.New(Configuration.Default).OpenAsync(r => r.Content(html).Address(new Uri(page).AbsoluteUri)).Result;
        Run(Prelude + (webView2 ? "window.chrome = { webview: { hostObjects: { sync: { external: window.external } } } };" : ""));
        foreach (var script in Document.QuerySelectorAll("script").ToList()) Run(script.TextContent);
    }

    /// <summary>Runs script in the page and gives its value as text; an error is thrown.</summary>
    public string Run(string script) => _js.EvaluateScript(Document, script, null, null)?.ToString();

    /// <summary>Types value into the element with that id, or into the field labelled name (forms.js's fields), and
    /// lets the page see the change.</summary>
    public void Fill(string name, string value) =>
        Run("(function (e) { var l = document.getElementsByTagName('label'); for (var i = 0; !e && i < l.length; i++) { if (l[i].textContent === " +
            Json(name + " ") + ") { e = l[i].getElementsByTagName('input')[0]; } } if (!e) { throw new Error('no field " + name + "'); } e.value = " +
            Json(value) + "; if (e.onchange) { e.onchange(); } })(document.getElementById(" + Json(name) + "))");

    /// <summary>Chooses the option of the select with that id whose text contains text.</summary>
    public void Choose(string id, string text) =>
        Run("(function (s) { for (var i = 0; i < s.options.length; i++) { if (s.options[i].text.indexOf(" + Json(text) +
            ") >= 0) { s.value = s.options[i].value; if (s.onchange) { s.onchange(); } return; } } throw new Error('no option " + text + "'); })(document.getElementById('" + id + "'))");

    /// <summary>Presses the button whose text is text.</summary>
    public void Press(string text) =>
        Run("(function () { var b = document.getElementsByTagName('button'); for (var i = 0; i < b.length; i++) { if (b[i].textContent === " +
            Json(text) + ") { b[i].onclick(); return; } } throw new Error('no button " + text + "'); })()");

    static string Json(string text) => Newtonsoft.Json.JsonConvert.SerializeObject(text);

    public void Dispose()
    {
        _boxes.Dispose();
        Document.Dispose();
    }
}
