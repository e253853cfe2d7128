/*
 * App.js - the client functions that the server-side code calls by name.
 * Load it in <head>, after jQuery and js-cookie (v3): some calls are emitted at the top of the form
 * (RegisterClientScriptBlock), the rest at its end (RegisterStartupScript).
 */
(function (window, document, $) {
    'use strict';

    var CSS =
        '#popup_overlay{position:fixed;left:0;top:0;right:0;bottom:0;z-index:10001;background:rgba(0,0,0,.25);' +
        'display:flex;align-items:center;justify-content:center}' +
        '#popup_container{min-width:340px;max-width:80%;background:#fff;color:#000;border:1px solid #555;' +
        'border-radius:6px;box-shadow:0 4px 18px rgba(0,0,0,.4);font-size:16px}' +
        '#popup_container.popup_warn{border-left:8px solid #e39b00}#popup_container.popup_error{border-left:8px solid #d00}' +
        '#popup_title{padding:6px 12px;font-weight:bold;background:rgba(0,0,0,.08);border-bottom:1px solid #999}' +
        '#popup_message{padding:16px 20px;line-height:1.5;max-height:60vh;overflow:auto}' +
        '#popup_message select,#popup_message input{font-size:16px;min-width:260px;margin:2px 0}' +
        '#popup_message td{padding:3px 6px}' +
        '#popup_panel{padding:0 16px 14px;text-align:center}' +
        '#popup_panel button{min-width:100px;margin:0 8px;padding:6px 12px;font-size:16px;border:1px solid #555;' +
        'border-radius:4px;background:#eee;cursor:pointer}' +
        '.app_selected,.app_selected>*{background-color:#3875d7 !important;color:#fff !important}';
    $('<style type="text/css"></style>').text(CSS).appendTo(document.head || document.documentElement);

    /* ---------------- modal dialogs ---------------- */

    var STAY = {};          // returned by an OK handler to keep the dialog open
    var current = null;     // the dialog on screen
    var queue = [];         // dialogs asked for while another one is open

    // After the fixed leading arguments: an options object and any number of callbacks.
    // Chained scripts may hand one dialog two callbacks (e.g. "function(r) {},function(r){...}");
    // all of them are called, in order.
    function tail(args, from) {
        var r = { opts: {}, fns: [] };
        for (var i = from; i < args.length; i++) {
            if (typeof args[i] === 'function') { r.fns.push(args[i]); }
            else if (args[i] && typeof args[i] === 'object') { r.opts = args[i]; }
        }
        return r;
    }

    function parseJson(v) {
        if (typeof v !== 'string') { return v || {}; }
        try { return JSON.parse(v); } catch (e) { return {}; }
    }

    function button(id, text) {
        return $('<button type="button"></button>').attr('id', id).text(text);
    }

    // d: {title, html, build($msg) -> element to focus, kind, cancel, okValue(), cancelValue, opts, fns}
    function openDialog(d) {
        if (current) { queue.push(d); return; }
        current = d;
        var $ov = $('<div id="popup_overlay"></div>');
        var $box = $('<div id="popup_container" role="dialog"></div>').addClass(d.kind ? 'popup_' + d.kind : '');
        var $msg = $('<div id="popup_message"></div>');
        var $panel = $('<div id="popup_panel"></div>');
        var $ok = button('popup_ok', 'OK').appendTo($panel);
        var $focus = $ok;
        if (d.opts.background) { $box.css('background-color', d.opts.background); }
        $('<div id="popup_title"></div>').text(d.title || '').appendTo($box);
        if (d.html !== undefined && d.html !== null) { $msg.html(String(d.html)); }
        if (d.build) { $focus = d.build($msg) || $ok; }
        if (d.cancel) { button('popup_cancel', 'キャンセル').appendTo($panel); }
        if (d.opts.btnbackground) { $panel.children().css('background-color', d.opts.btnbackground); }
        $box.append($msg, $panel);
        $ov.append($box).appendTo(document.body);

        $ok.on('click', function () {
            var v = d.okValue ? d.okValue() : true;
            if (v !== STAY) { closeDialog(v); }
        });
        $('#popup_cancel').on('click', function () { closeDialog(d.cancelValue); });
        $ov.on('keydown', function (e) {
            if (e.keyCode === 27 && d.cancel) { closeDialog(d.cancelValue); return false; }
            if (e.keyCode === 13 && !$(e.target).is('button')) { $ok.trigger('click'); return false; }
            e.stopPropagation();   // keep the page's own key handlers out of the dialog
        });
        $focus[0].focus();
    }

    function closeDialog(value) {
        var d = current;
        $('#popup_overlay').remove();
        current = null;
        for (var i = 0; i < d.fns.length; i++) {
            try { d.fns[i](value); } catch (e) { window.setTimeout(function () { throw e; }, 0); }
        }
        if (!current && queue.length) { openDialog(queue.shift()); }
    }

    function messageBox(kind, withCancel) {
        return function (message, title) {
            var t = tail(arguments, 2);
            openDialog({ title: title, html: message, kind: kind, opts: t.opts, fns: t.fns,
                cancel: withCancel === true || (withCancel === 'ifCallback' && t.fns.length > 0),
                cancelValue: false });
        };
    }

    // jAlert/jWarn/jError(message, title[, {background, btnbackground}][, callback(r)]): OK only, r = true.
    // jConfirm: OK (r = true) and Cancel (r = false).
    // jWarn is also the yes/no box of "alert" messages (MessageSetting.vb gives it
    // ", function(r) {}" for BOX_YESNO kinds and callers test r===true), so it gets Cancel when it
    // is given a callback.
    window.jAlert = messageBox('', false);
    window.jError = messageBox('error', false);
    window.jConfirm = messageBox('', true);
    window.jWarn = messageBox('warn', 'ifCallback');

    // jPromptReject(title, '{"code":"text",...}', options, callback(rs)): rs = chosen code, or null
    // on Cancel. Accept.Vote.vb stores rs in cookie RejectValue and re-posts btn5.
    window.jPromptReject = function (title, list) {
        var t = tail(arguments, 2), data = parseJson(list), $sel;
        openDialog({ title: title, opts: t.opts, fns: t.fns, cancel: true, cancelValue: null,
            build: function ($m) {
                $sel = $('<select id="cmb_RejectReason"><option value=""></option></select>');
                for (var k in data) {
                    if (data.hasOwnProperty(k)) { $sel.append($('<option></option>').val(k).text(data[k])); }
                }
                $m.append($('<div></div>').text('拒否理由を選択してください。'), $sel);
                return $sel;
            },
            okValue: function () {
                if (!$sel.val()) { $sel[0].focus(); return STAY; }
                return $sel.val();
            } });
    };

    // jPromptDeputy(title, json, options, callback(rs)). json (AcceptAddDeputy.vb):
    // SelectedReason (text), SelectedName1/2, DeputyReason [{KeyCode, a}], DeputyName
    // [{NameDeputy1, NameDeputy2}]. rs = '{"DeputyReason":code,"Deputy1":..,"Deputy2":..}' on OK,
    // undefined on Cancel; FormBasisAccept.vb puts it in cookie DeputyValue and re-posts
    // btn8, and FormBasisAccept.vb UrlDecodes and deserializes it.
    window.jPromptDeputy = function (title, json) {
        var t = tail(arguments, 2), data = parseJson(json), $sel, $n1, $n2;
        function nameInput(id, value, key) {
            var $in = $('<input type="text">').attr({ id: id, list: id + '_list' }).val(value || '');
            var $dl = $('<datalist></datalist>').attr('id', id + '_list'), seen = {};
            $.each(data.DeputyName || [], function (i, p) {
                var n = p[key];
                if (n && !seen[n]) { seen[n] = true; $dl.append($('<option></option>').val(n)); }
            });
            return $in.add($dl);
        }
        openDialog({ title: title, opts: t.opts, fns: t.fns, cancel: true, cancelValue: undefined,
            build: function ($m) {
                $sel = $('<select id="cmb_DeputyReason"><option value=""></option></select>');
                $.each(data.DeputyReason || [], function (i, r) {
                    $('<option></option>').val(r.KeyCode).text(r.a)
                        .prop('selected', !!data.SelectedReason && r.a === data.SelectedReason).appendTo($sel);
                });
                $n1 = nameInput('txt_Deputy1', data.SelectedName1, 'NameDeputy1');
                $n2 = nameInput('txt_Deputy2', data.SelectedName2, 'NameDeputy2');
                $('<table></table>').append(
                    $('<tr><td>代理事由</td><td></td></tr>').find('td:last').append($sel).end(),
                    $('<tr><td>代理補助者氏名１</td><td></td></tr>').find('td:last').append($n1).end(),
                    $('<tr><td>代理補助者氏名２</td><td></td></tr>').find('td:last').append($n2).end()
                ).appendTo($m);
                return $sel;
            },
            okValue: function () {
                // '+' would turn into a space in the server's UrlDecode, so it goes as \u002b.
                return JSON.stringify({
                    DeputyReason: $sel.val() || '',
                    Deputy1: String($n1.filter('input').val() || '').trim(),
                    Deputy2: String($n2.filter('input').val() || '').trim()
                }).replace(/\+/g, '\\u002b');
            } });
    };

    /* ---------------- screen lock ---------------- */

    // Covers the page while a postback or navigation runs (id 'lockid'); unlocked by the response.
    window.SetLockScreen = window.lockScreen = function (id) {
        var $l = $('#' + (id || 'lockid'));
        if (!$l.length) {
            $l = $('<div></div>').attr('id', id || 'lockid').css({ position: 'fixed', left: 0, top: 0,
                right: 0, bottom: 0, zIndex: 10000, cursor: 'wait', background: 'rgba(255,255,255,.3)' })
                .appendTo(document.body);
        }
        $l.show();
        if (document.activeElement && document.activeElement.blur) { document.activeElement.blur(); }
    };
    window.SetUnLockScreen = function (id) {
        $('#' + (id || 'lockid')).hide();
    };

    /* ---------------- clock, cookies, page data ---------------- */

    function pad(n) { return (n < 10 ? '0' : '') + n; }
    var clockTimer = null;

    // GetServerTime('<era date>', '<server DateTime.ToString()>'): LblNow shows the date text and a
    // clock that runs from the server's time of day (any culture: "2024/05/01 9:05:03",
    // "5/1/2024 9:05:03 PM", "午後 9:05:03").
    window.GetServerTime = function (dateText, timeText) {
        var s = String(timeText || ''), m = /(\d{1,2}):(\d{2})(?::(\d{2}))?/.exec(s), now = new Date(), offset = 0;
        if (m) {
            var h = parseInt(m[1], 10) % 12;
            if (!/(PM|午後)/i.test(s) && !/(AM|午前)/i.test(s)) { h = parseInt(m[1], 10); }
            else if (/(PM|午後)/i.test(s)) { h += 12; }
            offset = ((h * 60 + parseInt(m[2], 10)) * 60 + parseInt(m[3] || '0', 10)) * 1000 -
                ((now.getHours() * 60 + now.getMinutes()) * 60 + now.getSeconds()) * 1000 - now.getMilliseconds();
        }
        function tick() {
            var t = new Date(new Date().getTime() + offset);
            var $l = $('#LblNow');
            if (!$l.length) { $l = $('[id$="LblNow"]'); }
            $l.text(dateText + ' ' + pad(t.getHours()) + ':' + pad(t.getMinutes()) + ':' + pad(t.getSeconds()));
        }
        if (clockTimer) { window.clearInterval(clockTimer); }
        tick();
        clockTimer = window.setInterval(tick, 1000);
    };

    // The key-kind cookies are read once by btnSearch/btnAccept (Accept.Buttons.vb).
    window.ClearCookie = function () {
        Cookies.remove('SearchKind');
        Cookies.remove('AcceptKind');
    };

    // Blinks the accept button while an acceptance is pending (Accept.Update.vb).
    var flashTimer = null;
    window.SetBtnFlash = function (on) {
        var $b = $('#btnAccept');
        if (!$b.length) { $b = $('[id$="btnAccept"]'); }
        if (flashTimer) { window.clearInterval(flashTimer); flashTimer = null; }
        $b.css('opacity', '');
        if (on) {
            flashTimer = window.setInterval(function () {
                $b.css('opacity', $b.css('opacity') === '1' ? '0.35' : '1');
            }, 500);
        }
    };

    // $('#document').flicker({reps, pause, delay, color1, color2}) (MessageSetting.vb):
    // the background shows color1 for 'pause' ms then color2 until 'delay' ms, 'reps' times, then
    // returns to what it was. No element with that id: the page body flickers.
    $.fn.flicker = function (o) {
        o = o || {};
        var $t = this.length ? this : $('body');
        var reps = parseInt(o.reps, 10) || 0, pause = parseInt(o.pause, 10) || 100;
        var delay = Math.max(parseInt(o.delay, 10) || pause * 2, pause), n = 0;
        if (reps <= 0) { return this; }
        $t.each(function () {
            if ($(this).data('flickerOld') === undefined) { $(this).data('flickerOld', this.style.backgroundColor); }
        });
        (function step() {
            if (n++ >= reps) {
                $t.each(function () {
                    var old = $(this).data('flickerOld');
                    this.style.backgroundColor = old === undefined ? '' : old;
                    $(this).removeData('flickerOld');
                });
                return;
            }
            $t.css('background-color', o.color1 || '');
            window.setTimeout(function () {
                $t.css('background-color', o.color2 || '');
                window.setTimeout(step, delay - pause);
            }, pause);
        })();
        return this;
    };

    /* ---------------- voter selection list (AcceptSelectList.aspx.vb) ---------------- */

    // Row click: highlight the row (and every piece with class tblRow<index>), and store the row
    // index in cookie AcceptList, which btnSelect_Click reads (AcceptSelectList.aspx.vb).
    window.SelectRow = function (row, index) {
        $('.app_selected').removeClass('app_selected');
        $(row).add('.tblRow' + index).addClass('app_selected');
        Cookies.set('AcceptList', String(index));
        if (row && row.focus) { row.focus(); }
    };

    // Row double-click (after its two clicks have selected it): press btnSelect.
    window.getDblClick = function () {
        var $b = $('#btnSelect');
        if (!$b.length) { $b = $('[id$="btnSelect"]'); }
        if ($b.length) { $b[0].click(); }
    };

    // Row keydown: Up/Down select the neighbouring row, Enter chooses the selected row.
    window.SelectSibling = function (e) {
        e = e || window.event;
        var row = e.currentTarget || e.srcElement, key = e.keyCode || e.which, $next;
        if (key === 13) { window.getDblClick(); return false; }
        if (key !== 38 && key !== 40) { return true; }
        $next = key === 38 ? $(row).prevAll('[onclick]').first() : $(row).nextAll('[onclick]').first();
        if ($next.length) {
            $next[0].click();
            if ($next[0].scrollIntoView) { $next[0].scrollIntoView({ block: 'nearest' }); }
        }
        return false;
    };

    /* ---------------- data handed over by pages ---------------- */

    // VoterList.aspx.vb: URL-encoded JSON [{KeyCode, Data}] of the places. Typing a place
    // code in _txt_tok_0 shows its name in _lbl_tok_0 and puts it in _hdn_tok_0, which the server
    // reads back on postback (VoterList.aspx.vb).
    window.SetJsonData = function (encoded) {
        var list;
        try { list = JSON.parse(decodeURIComponent(String(encoded).replace(/\+/g, ' '))); } catch (e) { list = []; }
        window.PollsData = list;
        $(document).off('.pollsData').on('input.pollsData change.pollsData', '#_txt_tok_0', function () {
            var v = String(this.value || '').trim(), name = '';
            $.each(list, function (i, p) {
                var k = String(p.KeyCode);
                if (k === v || (/^\d+$/.test(v) && /^\d+$/.test(k) && parseInt(k, 10) === parseInt(v, 10))) {
                    name = p.Data; return false;
                }
            });
            $('#_lbl_tok_0').text(name);
            $('#_hdn_tok_0').val(name);
        });
    };

    // Accept.Load.vb, on the page's first load only: the barcode field, the barcode's digit count,
    // the confirmation script and the last roll-number field, for the key handling below. "@1" stands for
    // a quote. Kept in sessionStorage, since each postback loads the page anew.
    window.SetSearchInfo = function (barcodeName, digits, messageScript, listNumberEndName) {
        window.SearchInfo = {
            barcodeName: barcodeName,
            digits: parseInt(digits, 10) || 0,
            messageScript: String(messageScript || '').replace(/@1/g, "'"),
            listNumberEndName: listNumberEndName
        };
        try { window.sessionStorage.setItem('SearchInfo', JSON.stringify(window.SearchInfo)); } catch (e) { }
    };

    // Accept.aspx: Enter in a search field posts back btnSearch with the SearchKind cookie that
    // btnSearch_Click (Accept.Buttons.vb) reads: 2 (バーコード) from the barcode field holding a whole
    // code, 4 (名簿番号) from the last roll-number field, 900 (氏名検索) from the name fields, 901 (検索)
    // from the others. A scan while a voter is shown and not yet accepted (the accept button is live:
    // the server enables it only for a shown voter with an election ticked that is not yet voted)
    // first asks with the confirmation script, and searches only on OK.
    $(function () {
        var info = window.SearchInfo;
        if (!info) {
            try { info = parseJson(window.sessionStorage.getItem('SearchInfo') || ''); } catch (e) { info = {}; }
        }
        if (!info.barcodeName || !$('[name="' + info.barcodeName + '"]').length) { return; }
        $('#divLeft').on('keydown', 'input[type=text]', function (e) {
            if (e.keyCode !== 13) { return true; }
            var kind = 901, script = info.messageScript;
            if (this.name === info.barcodeName && this.value.length >= info.digits) { kind = 2; }
            else if (this.name === info.listNumberEndName) { kind = 4; }
            else if (this.id === 'txtNameKana' || this.id === 'txtNameKanji') { kind = 900; }
            function search() {
                Cookies.set('SearchKind', String(kind));
                eval($('#btnSearch').attr('href'));
                window.lockScreen('lockid');
            }
            if (kind === 2 && script && $('#btnAccept').length && !$('#btnAccept').is('[disabled]')) {
                eval(script.substring(0, script.lastIndexOf(');')) + ',function(r){if(r===true){search();}});');
            } else {
                search();
            }
            return false;
        });
    });

    // Accept.Load.vb: JSON [{no, year, era, era_a}] (FormatValue.vb).
    window.GetEraInfo = function (json) {
        var v = parseJson(json);
        window.EraList = Array.isArray(v) ? v : [];
    };
})(window, document, jQuery);
