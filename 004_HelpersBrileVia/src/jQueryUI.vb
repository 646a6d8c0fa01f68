' Generates jQuery UI dialog scripts as text and hands them to Scripts.RegisterBlockHeader, with
' CSS going to Styles.RegisterStyleBlock. The confirm dialogs hook a click on a control and then
' either post back through __doPostBack or redirect. The alert dialog opens on page ready, the
' lock dialog cannot be dismissed, and the control dialogs turn existing markup into a closed
' dialog kept inside the server form. InfoBox works in two steps: Init defines a global
' showInfobox function and ShowInfoBox emits calls to it, so Init must be registered on the page
' for those calls to work. Caller text is escaped with JavaScriptStringEncode, except button
' captions, which go in as bare object keys.
Imports System.Text
Imports System.Web
Imports System.Web.UI
Public Class jQueryUI
    ''' <summary>
    ''' Włącza jQuery.UI i ustawia wywoływanie dialogu kontrolce, po kliknięciu następuje postbak lub przekierowanie.
    ''' </summary>
    Public Shared Sub RegisterDialogConfirm(ByVal CTRL As Control, ByVal DialogHTML As String, ByVal ConfirmText As String, ByVal CancelText As String,
                                            ByVal DoPostbak As Boolean, ByVal HyperLink As String, ByVal minimizeCode As Boolean)
        Dim _sb As New StringBuilder
        Dim _crlf As String = Environment.NewLine
        ' The dialog HTML goes in through this placeholder after the optional minimizing, so
        ' spaces inside it survive while the template's own spaces are stripped.
        Dim _replaceStr As String = "##DialogHTML##"
        _sb.Append(_crlf & "$(function(){")
        _sb.AppendFormat(_crlf & "$('#{0}').click(function(e) {{", CTRL.ClientID)
        ' preventDefault stops the control's own click action, so a link or submit button acts
        ' only through the Confirm button.
        _sb.Append(_crlf & "        e.preventDefault();")
        ' Each click appends a new div to body and turns it into a dialog.
        _sb.Append(_crlf & "        $('<div></div>')")
        _sb.Append(_crlf & "        .appendTo('body')")
        _sb.Append(_crlf & "        .empty()")
        _sb.Append(_crlf & "        .css({'text-align':'center'})")
        _sb.AppendFormat(_crlf & "  .html('{0}')", _replaceStr)
        _sb.Append(_crlf & "        .dialog({")
        _sb.Append(_crlf & "            autoOpen: true,")
        _sb.Append(_crlf & "            modal: true,")
        _sb.Append(_crlf & "            bgiframe: true,")
        _sb.Append(_crlf & "            draggable: false,")
        _sb.Append(_crlf & "            zIndex: 10000,")
        _sb.Append(_crlf & "            buttons: {")
        ' The caption becomes an unquoted key of the buttons object, so it must form a valid
        ' JavaScript key such as Tak; a space or quote in it does not.
        _sb.AppendFormat(_crlf & "          {0}: function() {{", ConfirmText)
        ' DoPostbak takes precedence over HyperLink, and with neither set the Confirm button only
        ' closes the dialog. Posting back with the control's UniqueID makes the server treat the
        ' event as coming from that control.
        If DoPostbak Then
            _sb.AppendFormat(_crlf & "          __doPostBack('{0}', '');", CTRL.UniqueID)
        ElseIf HyperLink > "" Then
            _sb.AppendFormat(_crlf & "          window.location.replace('{0}');", HttpUtility.JavaScriptStringEncode(HyperLink))
        End If
        _sb.Append(_crlf & "                    $(this).dialog('close');")
        _sb.Append(_crlf & "                },")
        _sb.AppendFormat(_crlf & "          {0}: function() {{", CancelText)
        _sb.Append(_crlf & "                    $(this).dialog('close');")
        _sb.Append(_crlf & "                }")
        _sb.Append(_crlf & "            }")
        _sb.Append(_crlf & "        });")
        _sb.Append(_crlf & "    });")
        _sb.Append(_crlf & "});")

        Dim _scriptText As String = _sb.ToString
        ' Minimizing removes every space and line break, including any in the captions and in
        ' HyperLink, because those were inserted before this step; e.g. a link "a b.aspx" becomes
        ' "ab.aspx".
        If minimizeCode Then
            _scriptText = Replace(_scriptText, " ", "")
            _scriptText = Replace(_scriptText, _crlf, "")
        End If
        _scriptText = Replace(_scriptText, _replaceStr, HttpUtility.JavaScriptStringEncode(DialogHTML))

        ' The clicked control's ClientID is the registration key.
        Scripts.RegisterBlockHeader(_scriptText, CTRL.ClientID)
    End Sub

    ''' <summary>
    ''' Włącza jQuery.UI i ustawia na kontrolce wyświetlenie dialogu i po kliknięciu ma zrobić postback na kontrolkę określoną ID w innym <UpdatePanel>
    ''' </summary>
    Public Shared Sub RegisterDialogConfirmPostBack2(ByVal CtrlClientID As String, ByVal PostBackCtrlUniqueID As String, ByVal DialogHTML As String, ByVal ConfirmText As String, ByVal CancelText As String)
        Dim _sb As New StringBuilder
        Dim _crlf As String = Environment.NewLine
        _sb.Append(_crlf & "$(function(){")
        _sb.AppendFormat(_crlf & "$('#{0}').click(function(e) {{", CtrlClientID)
        _sb.Append(_crlf & "        e.preventDefault();")
        _sb.Append(_crlf & "        $('<div />')")
        _sb.Append(_crlf & "        .appendTo('body')")
        _sb.Append(_crlf & "        .empty()")
        _sb.Append(_crlf & "        .css({'text-align':'center'})")
        ' No placeholder is needed here because nothing is minimized; the HTML is escaped in
        ' place.
        _sb.AppendFormat(_crlf & "  .html('{0}')", HttpUtility.JavaScriptStringEncode(DialogHTML))
        _sb.Append(_crlf & "        .dialog({")
        _sb.Append(_crlf & "            autoOpen: true,")
        _sb.Append(_crlf & "            modal: true,")
        _sb.Append(_crlf & "            bgiframe: true,")
        _sb.Append(_crlf & "            resizable: false,")
        _sb.Append(_crlf & "            draggable: false,")
        _sb.Append(_crlf & "            zIndex: 10000,")
        _sb.Append(_crlf & "            buttons: {")
        _sb.AppendFormat(_crlf & "          {0}: function() {{", ConfirmText)
        ' The postback target is a different control from the one clicked and is given by its
        ' UniqueID, so a click on CtrlClientID can raise an event on a control in another
        ' UpdatePanel.
        _sb.AppendFormat(_crlf & "              __doPostBack('{0}', '');", PostBackCtrlUniqueID)
        _sb.Append(_crlf & "                    $(this).dialog('close');")
        _sb.Append(_crlf & "                },")
        _sb.AppendFormat(_crlf & "          {0}: function() {{", CancelText)
        _sb.Append(_crlf & "                    $(this).dialog('close');")
        _sb.Append(_crlf & "                }")
        _sb.Append(_crlf & "            }")
        _sb.Append(_crlf & "        });")
        _sb.Append(_crlf & "    });")
        _sb.Append(_crlf & "});")

        Scripts.RegisterBlockHeader(_sb.ToString, CtrlClientID)
    End Sub

    ''' <summary>
    ''' Tworzy dialog z Jqueryui jako odpowiednik Javascript:Alert()
    ''' </summary>
    Public Shared Sub RegisterDialogAlert(ByVal BodyText As String, ByVal ButtonText As String, ByVal NavigateURL As String, ByVal Width As Integer, ByVal CloseOnConfirm As Boolean, ByVal MinimizeCode As Boolean)
        Dim _sb As New StringBuilder
        Dim _crlf As String = Environment.NewLine
        Dim _replaceStr As String = "##DialogHTML##"
        ' Unlike the confirm dialogs, this one opens as soon as the page is ready, with no click
        ' to wait for.
        _sb.Append(_crlf & "$(document).ready(function(){")
        _sb.Append(_crlf & "    $('<div></div>')")
        _sb.Append(_crlf & "        .appendTo('body')")
        _sb.Append(_crlf & "        .empty()")
        _sb.Append(_crlf & "        .css({'text-align':'center'})")
        _sb.AppendFormat(_crlf & "  .html('{0}')", _replaceStr)
        _sb.Append(_crlf & "        .dialog({")
        ' Width is emitted only when positive; 0 leaves the jQuery UI default width.
        If Width > 0 Then _sb.AppendFormat(_crlf & "  width: {0},", Width)
        _sb.Append(_crlf & "            autoOpen: true,")
        _sb.Append(_crlf & "            modal: true,")
        _sb.Append(_crlf & "            bgiframe: true,")
        _sb.Append(_crlf & "            draggable: false,")
        _sb.Append(_crlf & "            zIndex: 10000,")
        ' With a URL, the redirect is bound both to the dialog's close event and to the button, so
        ' closing the dialog by its title-bar cross or by Escape also leaves the page.
        If NavigateURL > "" Then _sb.AppendFormat(_crlf & "  close: function(e, ui) {{ window.location.replace('{0}') }},", HttpUtility.JavaScriptStringEncode(NavigateURL))
        _sb.Append(_crlf & "            buttons: {")
        _sb.AppendFormat(_crlf & "          {0}: function() {{", ButtonText)
        If NavigateURL > "" Then _sb.AppendFormat(_crlf & "          window.location.replace('{0}');", HttpUtility.JavaScriptStringEncode(NavigateURL))
        ' With CloseOnConfirm False and no URL, the button does nothing, and the dialog stays open
        ' until it is closed another way.
        If CloseOnConfirm Then _sb.Append(_crlf & "                    $(this).dialog('close');")
        _sb.Append(_crlf & "                }")
        _sb.Append(_crlf & "            }")
        _sb.Append(_crlf & "        });")
        _sb.Append(_crlf & "});")

        Dim _scriptText As String = _sb.ToString
        If MinimizeCode Then
            _scriptText = Replace(_scriptText, " ", "")
            _scriptText = Replace(_scriptText, _crlf, "")
        End If
        _scriptText = Replace(_scriptText, _replaceStr, HttpUtility.JavaScriptStringEncode(BodyText))

        Scripts.RegisterBlockHeader(_scriptText, "")
    End Sub


    ''' <summary>
    ''' Rejestruje dialog BLOKE która ma zapobiegać dalszym kliknięciom w stronę aż do opuszczenia strony
    ''' </summary>
    Public Shared Sub RegisterDialogLockPage(ByVal openerCtrlCssClass As String, ByVal html As String)
        Dim _sb As New StringBuilder
        Dim _crlf As String = Environment.NewLine
        '' js
        _sb.Append(_crlf & "$(function(){")
        ' The dialog is bound by CSS class, so every element carrying openerCtrlCssClass opens it.
        ' The click is not prevented, so the element's own action, such as a postback or
        ' navigation, still runs behind the dialog.
        _sb.AppendFormat(_crlf & "$('.{0}').click(function() {{", openerCtrlCssClass)
        _sb.Append(_crlf & "    $('<div/>')")
        _sb.Append(_crlf & "        .appendTo('body')")
        _sb.Append(_crlf & "        .empty()")
        _sb.Append(_crlf & "        .css({'text-align':'center'})")
        _sb.AppendFormat(_crlf & "  .html('{0}')", HttpUtility.JavaScriptStringEncode(html))
        _sb.Append(_crlf & "        .dialog({")
        ' Escape is disabled and no buttons are defined, and the CSS below hides the title bar
        ' with its close button, so once open the dialog offers no way to close it.
        _sb.Append(_crlf & "            closeOnEscape: false,")
        _sb.Append(_crlf & "            autoOpen: true,")
        _sb.Append(_crlf & "            modal: true,")
        _sb.Append(_crlf & "            bgiframe: true,")
        _sb.Append(_crlf & "            draggable: false,")
        _sb.Append(_crlf & "            zIndex: 10000,")
        ' This class name links the dialog to the CSS rule registered below, so the two names must
        ' change together.
        _sb.AppendFormat(_crlf & "      dialogClass: '{0}'", "css_dialog_lock_page")
        _sb.Append(_crlf & "        });")
        _sb.Append(_crlf & "});")
        _sb.Append(_crlf & "});")
        ' Fixed keys are used for both the script and the CSS, so every call registers under the
        ' same two names whatever the opener class is.
        Scripts.RegisterBlockHeader(_sb.ToString, "script_dialog_lock_page")

        '' css
        Dim _sb_css As New StringBuilder
        _sb_css.AppendFormat(".{0} .ui-dialog-titlebar, .{0} .ui-dialog-titlebar-close {{ display:none; }}", "css_dialog_lock_page")
        Styles.RegisterStyleBlock(_sb_css, "css_dialog_lock_page")
    End Sub

    ''' <summary>
    ''' Rejestracja dialogu jQueryUI z kontrolki
    ''' </summary>
    ''' <param name="ctrlClientID"></param>
    ''' <param name="formClientID">Puste, jeżeli użyto domyślnego case'a </param>
    Public Shared Sub RegisterDialogControl__(ByVal ctrlClientID As String, ByVal formClientID As String, ByVal title As String, Optional ByVal width As Integer = 0,
                                              Optional ByVal onCloseScript__TODO As String = "")
        Dim _sb As New StringBuilder
        Dim _crlf As String = Environment.NewLine

        Dim _replaceStr As String = "##DialogTitle##"
        _sb.Append(_crlf & "$(document).ready(function(){")
        ' The element must already exist in the markup. With autoOpen false it becomes a hidden
        ' dialog that other script has to open.
        _sb.AppendFormat(_crlf & "$('#{0}')", ctrlClientID)
        _sb.Append(_crlf & "        .dialog({")
        ' Width is quoted with a px suffix, e.g. 400 gives width: '400px'.
        If width > 0 Then _sb.AppendFormat(_crlf & "  width: '{0}px',", width)
        _sb.Append(_crlf & "            autoOpen: false,")
        _sb.Append(_crlf & "            modal: true,")
        _sb.Append(_crlf & "            bgiframe: true,")
        _sb.Append(_crlf & "            draggable: true,")
        _sb.Append(_crlf & "            zIndex: 10000,")
        _sb.AppendFormat(_crlf & "      title: '{0}'", _replaceStr)
        _sb.Append(_crlf & "        })")
        ' jQuery UI moves a dialog to the end of body, outside the server form. Appending its
        ' wrapper, the parent of the content element, back into the form keeps its input fields in
        ' the postback. Here the move happens once, right after creation.
        _sb.AppendFormat(_crlf & "  .parent().appendTo($('#{0}'));", formClientID)
        _sb.Append(_crlf & "});")

        Dim _scriptText As String = _sb.ToString
        ' Minimizing always happens here. The title is substituted afterwards so its spaces
        ' survive.
        _scriptText = Replace(_scriptText, " ", "")
        _scriptText = Replace(_scriptText, _crlf, "")
        _scriptText = Replace(_scriptText, _replaceStr, HttpUtility.JavaScriptStringEncode(title))

        ' Both control-dialog methods key the script by the dialog element's ClientID.
        Scripts.RegisterBlockHeader(_scriptText, ctrlClientID)
    End Sub

    Public Shared Sub RegisterDialogControl(ByVal ctrlClientID As String, ByVal formClientID As String, ByVal title As String, Optional ByVal width As Integer = 0,
                                            Optional ByVal onCloseScript__TODO As String = "")
        Dim _sb As New StringBuilder
        Dim _crlf As String = Environment.NewLine

        Dim _replaceStr As String = "##DialogTitle##"
        _sb.Append(_crlf & "$(document).ready(function(){")
        _sb.AppendFormat(_crlf & "$('#{0}')", ctrlClientID)
        _sb.Append(_crlf & "        .dialog({")
        If width > 0 Then _sb.AppendFormat(_crlf & "  width: '{0}px',", width)
        _sb.Append(_crlf & "            autoOpen: false,")
        _sb.Append(_crlf & "            modal: true,")
        _sb.Append(_crlf & "            bgiframe: true,")
        _sb.Append(_crlf & "            draggable: true,")
        _sb.Append(_crlf & "            zIndex: 10000,")
        ' The trailing comma is needed because the open handler follows.
        _sb.AppendFormat(_crlf & "      title: '{0}',", _replaceStr)
        ' Here the wrapper is moved into the form inside the open handler, so the move is repeated
        ' each time the dialog is shown rather than once at creation.
        _sb.Append(_crlf & "            open : function(type, data){")
        _sb.AppendFormat(_crlf & "          $(this).parent().appendTo($('#{0}'));", formClientID)
        _sb.Append(_crlf & "            }")
        _sb.Append(_crlf & "        })")
        _sb.Append(_crlf & "});")

        Dim _scriptText As String = _sb.ToString
        _scriptText = Replace(_scriptText, " ", "")
        _scriptText = Replace(_scriptText, _crlf, "")
        _scriptText = Replace(_scriptText, _replaceStr, HttpUtility.JavaScriptStringEncode(title))

        Scripts.RegisterBlockHeader(_scriptText, ctrlClientID)
    End Sub

#Region "Plugin: InfoBox"
    Public Class InfoBox
        ''' <summary>
        ''' The numbers are written into the generated script, where showInfobox compares type with
        ''' 1 for OK and 0 for Error; any other number takes the Info colours.
        ''' </summary>
        Public Enum InfoBoxType As Integer
            [Error] = 0
            OK = 1
            Info = 2
        End Enum

        ''' <summary>
        ''' Uruchamiane w momencie wygenerowania zapytania o jakąkolwiek stronę
        ''' </summary>
        Public Shared Sub Init(ByVal buttonText As String, ByVal bgInfo As String, ByVal bgOK As String, ByVal bgError As String)
            Dim _sb As New StringBuilder
            Dim _crlf As String = Environment.NewLine
            '' funckja
            _sb.Append(_crlf & "var $showInfoBoxDialog;")
            ' A non-empty url is followed both on the button click and when the timeout fires, and
            ' timeout is in milliseconds.
            _sb.Append(_crlf & "function showInfobox(html, type, url, timeout) {")
            _sb.Append(_crlf & "  $showInfoBoxDialog = $('<div />')")
            _sb.Append(_crlf & "    .appendTo('body')")
            _sb.Append(_crlf & "    .empty()")
            _sb.Append(_crlf & "    .html(html)")
            _sb.Append(_crlf & "    .dialog({")
            _sb.Append(_crlf & "        autoOpen: true,")
            _sb.Append(_crlf & "        modal: true,")
            _sb.Append(_crlf & "        bgiframe: true,")
            _sb.Append(_crlf & "        resizable: false,")
            _sb.Append(_crlf & "        draggable: false,")
            _sb.Append(_crlf & "        zIndex: 10000,")
            _sb.Append(_crlf & "        buttons: {")
            ' As in the confirm dialogs, the caption is a bare object key.
            _sb.AppendFormat(_crlf & "      {0}: function() {{", buttonText)
            _sb.Append(_crlf & "                if (url && url>'') window.location.replace(url);")
            _sb.Append(_crlf & "                $(this).dialog('close');")
            _sb.Append(_crlf & "            }")
            _sb.Append(_crlf & "        }")
            _sb.Append(_crlf & "    });")
            _sb.Append(_crlf & "    var bgColor = '';")
            _sb.Append(_crlf & "    var borderColor = '';")
            _sb.Append(_crlf & "    var bgImage = '';")
            _sb.AppendFormat(_crlf & "  if (type=={0}) {{", CInt(InfoBoxType.OK))
            _sb.Append(_crlf & "            bgColor='#ccebd6';")
            _sb.Append(_crlf & "            borderColor='#005c1f';")
            _sb.AppendFormat(_crlf & "      bgImage='{0}';", bgOK)
            _sb.AppendFormat(_crlf & "  }} else if (type=={0}) {{", CInt(InfoBoxType.Error))
            _sb.Append(_crlf & "            bgColor='#e9cccc';")
            _sb.Append(_crlf & "            borderColor='#930000';")
            _sb.AppendFormat(_crlf & "      bgImage='{0}';", bgError)
            _sb.Append(_crlf & "        } else {")
            _sb.Append(_crlf & "            bgColor='#e6e6fa';")
            _sb.Append(_crlf & "            borderColor='#00008f';")
            _sb.AppendFormat(_crlf & "      bgImage='{0}';", bgInfo)
            _sb.Append(_crlf & "        }")
            ' These styles are applied by class to every jQuery UI dialog on the page, not only
            ' the new box, so other open dialogs also lose their title bars and take the box
            ' colours.
            _sb.Append(_crlf & "    $('.ui-dialog-titlebar').hide();")
            _sb.Append(_crlf & "    $('.ui-dialog').css({'padding':'0', 'font-size':'100%'});")
            ' The icon sits 5px from the top-left corner, and the 58px left padding keeps the text
            ' clear of it.
            _sb.Append(_crlf & "    $('.ui-dialog-content').css({'background':'url('+ bgImage +') no-repeat 5px 5px', 'padding':'20px 4px 20px 58px'});")
            _sb.Append(_crlf & "    $('.ui-widget-content').css({'background-color':bgColor, 'border-color':borderColor});")
            _sb.Append(_crlf & "    $('.ui-dialog-buttonpane').css({'border-top':'none 0px transparent', 'margin':'0', 'padding':'10px 0 0 0'});")
            _sb.Append(_crlf & "    if (timeout>0>'') ")
            _sb.Append(_crlf & "        setTimeout( function(){")
            _sb.Append(_crlf & "            if (url && url>'') window.location.replace(url);")
            _sb.Append(_crlf & "            $showInfoBoxDialog.dialog('close');")
            _sb.Append(_crlf & "        }, timeout);")
            _sb.Append(_crlf & "}")

            ' The fixed key is shared by every call.
            Scripts.RegisterBlockHeader(_sb.ToString, "js_obnorel_framework_jqueryui_infobox")
        End Sub

        ''' <summary>
        ''' Wyświetla tzw. Infobox i JS, generuje kod na podstawie parametrów i formatuje funkcję JS, aby wyświetlić infobox
        ''' </summary>
        Public Shared Sub ShowInfoBox(ByVal html As String, ByVal type As InfoBoxType, ByVal url As String, ByVal timeout As Double, ByVal registerWithScriptManager As Boolean)
            Dim _scriptString As New StringBuilder
            ' The doubled braces become literal braces, so the call is wrapped in a page-ready
            ' handler and runs after the header script that defines showInfobox.
            Const _replacePattern As String = "$(function(){{showInfobox('{0}', {1}, '{2}', {3})}});"
            ' The timeout is given in seconds and multiplied for setTimeout, e.g. 2.5 becomes
            ' 2500. html and url are escaped because they land inside single-quoted literals.
            Dim args As String() = {HttpUtility.JavaScriptStringEncode(html), CStr(CInt(type)), HttpUtility.JavaScriptStringEncode(url), CStr(timeout * 1000)}
            _scriptString.AppendLine()
            _scriptString.AppendFormat(_replacePattern, args)
            _scriptString.AppendLine()

            ' During an asynchronous UpdatePanel postback, scripts reach the browser through
            ' ScriptManager, so this path serves partial-page updates. It casts the current
            ' handler to Page and lets ScriptManager add the script tags.
            If registerWithScriptManager Then
                Dim _page As Page = CType(HttpContext.Current.CurrentHandler, Page)
                ScriptManager.RegisterStartupScript(_page, _page.GetType(), "", _scriptString.ToString(), True)
            Else
                Scripts.RegisterClientScriptBlock(_scriptString.ToString(), "")
            End If
        End Sub

    End Class
#End Region
End Class
