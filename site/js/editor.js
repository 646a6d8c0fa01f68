// Client functions of the editor pages (master page ~/editor/builder/mp_editor.master), on jQuery and jQuery UI.

// Opens url in a modal window (a jQuery UI dialog holding an iframe) with an HTML title; width and height in
// pixels (null: 80% of the window). With refreshElement given, closing the window posts the page back to the
// control named in the master's hidden field hid_AjaxRequestArgs (the page sets it, e.g. to its grid).
function radWin_Open(url, title, width, height, refreshElement) {
    var w = width || Math.round($(window).width() * 0.8);
    var h = height || Math.round($(window).height() * 0.8);
    var $frame = $('<iframe frameborder="0" style="width:100%; height:100%; border:0"></iframe>').attr('src', url);
    var $win = $('<div class="radWin" style="padding:0; overflow:hidden"></div>').append($frame).appendTo('body');
    $win.dialog({
        modal: true, width: w, height: h,
        close: function () {
            $win.dialog('destroy').remove();
            if (refreshElement) {
                var target = $('input[id$=hid_AjaxRequestArgs]').val();
                if (target) __doPostBack(target, '');
            }
        }
    });
    $win.dialog('widget').find('.ui-dialog-title').html(title);
    return false;
}

// A small dialog: { title, content, width, height }. The content is shown as text with a button that copies it.
function ak_open_ui_dialog(options) {
    var $content = $('<div class="ak_ui_dialog"></div>');
    $('<input type="text" readonly="readonly" style="width:100%; box-sizing:border-box" />').val(options.content).appendTo($content);
    $('<button type="button" style="margin-top:6px">Copy</button>').click(function () { copyToClipboard(options.content); }).appendTo($content);
    $content.appendTo('body').dialog({
        title: options.title, modal: true,
        width: options.width || 300, minHeight: options.height || 60,
        close: function () { $content.dialog('destroy').remove(); }
    });
    $content.find('input').trigger('select');
    return false;
}

// Copies the text to the clipboard (the Clipboard API where the page may use it, else a selected text area).
function copyToClipboard(text) {
    if (navigator.clipboard && window.isSecureContext) {
        navigator.clipboard.writeText(text);
        return;
    }
    var $area = $('<textarea style="position:fixed; left:-1000px; top:0"></textarea>').val(text).appendTo('body');
    $area[0].select();
    try { document.execCommand('copy'); } catch (e) { }
    $area.remove();
}
