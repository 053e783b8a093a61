// Client script for the stand-ins of the Telerik and Infragistics web controls (stubs/Telerik.Web.UI, stubs/Infragistics):
// the browser-side calls the code-behind writes into pages (igedit_getById, GetRadWindow, radopen) and the small
// helpers the rendered controls call (igedit_valueChange, radeditor_sync, RadGrid row drag and drop), acting on the plain
// HTML those stand-ins render.
(function (w, d) {
    "use strict";

    function parseNumber(text) {
        var s = String(text == null ? "" : text).replace(/[^0-9.\-()]/g, "");
        var negative = s.indexOf("(") >= 0 || s.indexOf("-") >= 0;
        s = s.replace(/[()\-]/g, "");
        var n = parseFloat(s);
        if (isNaN(n)) return 0;
        return negative ? -n : n;
    }

    // An Infragistics edit box (WebTextEdit, WebNumericEdit, WebCurrencyEdit) by its client id, or null.
    w.igedit_getById = function (id) {
        var input = d.getElementById(id);
        if (!input) return null;
        var kind = input.getAttribute("data-ig-kind") || "text";
        var editor = {
            element: input,
            getText: function () { return input.value; },
            getNumber: function () { return parseNumber(input.value); },
            setNumber: function (n) {
                var v = Number(n);
                if (isNaN(v)) v = 0;
                input.value = kind === "currency" ? v.toFixed(2) : String(v);
            },
            getValue: function () { return kind === "text" ? input.value : parseNumber(input.value); },
            setValue: function (v) {
                if (kind === "text") input.value = v == null ? "" : String(v);
                else editor.setNumber(v);
            },
            // A disabled editor still posts its value (it becomes read-only, as the Infragistics editor keeps its
            // value in the form).
            setEnabled: function (enabled) {
                input.readOnly = !enabled;
                input.style.opacity = enabled ? "" : "0.6";
            },
            setVisible: function (visible) { input.style.display = visible ? "" : "none"; },
            focus: function () { input.focus(); }
        };
        Object.defineProperty(editor, "value", {
            get: function () { return editor.getValue(); },
            set: function (v) { editor.setValue(v); }
        });
        return editor;
    };

    // Wired to onchange of an edit box whose ClientSideEvents.ValueChange names a page function:
    // calls it as f(editor, oldValue, event).
    w.igedit_valueChange = function (input, handlerName) {
        var handler = w[handlerName];
        var editor = w.igedit_getById(input.id);
        var oldValue = input.hasAttribute("data-ig-old") ? input.getAttribute("data-ig-old") : input.defaultValue;
        if (editor && editor.element.getAttribute("data-ig-kind") !== "text") oldValue = parseNumber(oldValue);
        input.setAttribute("data-ig-old", input.value);
        if (typeof handler === "function") handler(editor, oldValue, { cancel: false, needPostBack: false });
    };

    // Copies a RadEditor's text, URL-encoded, into the hidden field the server reads it from.
    w.radeditor_sync = function (textarea) {
        var hidden = d.getElementById(textarea.getAttribute("data-rad-content"));
        if (hidden) hidden.value = encodeURIComponent(textarea.value);
    };

    // Opens a page in a browser window (the stand-in of a RadWindow).
    w.radopen = function (url, name) {
        var win = w.open(url || "about:blank", name || "", "width=800,height=600,resizable=yes,scrollbars=yes");
        return {
            BrowserWindow: win,
            Close: function () { if (win) win.close(); },
            setUrl: function (u) { if (win) win.location.href = u; }
        };
    };

    // In a page opened by radopen: the window, with the page that opened it as BrowserWindow.
    if (typeof w.GetRadWindow !== "function") {
        w.GetRadWindow = function () {
            return {
                BrowserWindow: w.opener || w.parent || w,
                Close: function () { w.close(); }
            };
        };
    }

    // Row drag and drop of a RadGrid whose ClientSettings.AllowRowsDragDrop is on: dropping row a on row b posts
    // "RowDrop:a:b" to the grid.
    function wireGrids() {
        var grids = d.querySelectorAll("[data-rg-uid]");
        Array.prototype.forEach.call(grids, function (grid) {
            var rows = grid.querySelectorAll("tr[data-rg-index]");
            Array.prototype.forEach.call(rows, function (row) {
                row.addEventListener("dragstart", function (e) {
                    e.dataTransfer.setData("text/plain", row.getAttribute("data-rg-index"));
                });
                row.addEventListener("dragover", function (e) { e.preventDefault(); });
                row.addEventListener("drop", function (e) {
                    e.preventDefault();
                    var from = e.dataTransfer.getData("text/plain");
                    var to = row.getAttribute("data-rg-index");
                    if (from !== "" && from !== to && typeof w.__doPostBack === "function")
                        w.__doPostBack(grid.getAttribute("data-rg-uid"), "RowDrop:" + from + ":" + to);
                });
            });
        });
    }

    if (d.readyState === "loading") d.addEventListener("DOMContentLoaded", wireGrids);
    else wireGrids();
})(window, document);
