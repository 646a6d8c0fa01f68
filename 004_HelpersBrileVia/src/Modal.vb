' Registers the CSS for a modal overlay and a centred window, with a close button whose image URL
' the caller supplies.
Imports System.Text

Public Class Modal
    Public Shared Sub ModalCSS(urlImgClose As String)

        Dim _sb As New StringBuilder

        _sb.Append("html, body{")
        _sb.Append(" margin:0; padding:0;")
        _sb.Append("}")

        _sb.Append(".modal-overlay{")
        _sb.Append(" position:fixed; z-index:101; top:0; right:0; bottom:0; left:0; width:100%; height:100%; margin:0;padding:0;")
        _sb.Append(" background:#000000; opacity:.75; filter: alpha(opacity=75); -moz-opacity: 0.75;")
        _sb.Append("}")

        ' The "* html" selectors match only old Internet Explorer, which lacks position:fixed.
        ' There the overlay is absolute, and a CSS expression stretches it to the larger of the
        ' body's scroll and offset heights.
        _sb.Append("* html .modal-overlay{")
        _sb.Append(" position: absolute;")
        _sb.Append(" height: expression(document.body.scrollHeight > document.body.offsetHeight ? document.body.scrollHeight : document.body.offsetHeight + 'px');")
        _sb.Append("}")

        _sb.Append(".modal-window{")
        _sb.Append(" position:fixed; z-index:102; left:50%; top:50%; margin:0; padding:0;")
        _sb.Append("}")

        _sb.Append("* html .modal-window{")
        _sb.Append(" position:absolute;")
        _sb.Append("}")

        _sb.Append(".close-window{")
        ' The large negative text-indent pushes the button's text out of view so only the
        ' background image shows, and the -15px offsets centre the 30px button on the window's
        ' top-right corner.
        _sb.Append(" position:absolute; overflow:hidden; cursor:pointer; width:30px; height:30px; right:-15px; top:-15px; text-indent:-99999px;")
        _sb.AppendFormat(" background:transparent url('{0}') no-repeat scroll right top;", urlImgClose)
        _sb.Append("}")

        Styles.RegisterStyleBlock(_sb, "")
    End Sub
End Class
