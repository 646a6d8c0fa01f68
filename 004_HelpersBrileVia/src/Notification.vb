''' <summary>
''' Shows a modal message dialog or a loading overlay on an ASP.NET WebForms page. Each nested class
''' has an Init method that registers a CSS block and a jQuery client function, and a Show method
''' that escapes the message and queues a start-up script calling that function once the DOM is
''' ready. Init must run in the same request as Show; otherwise the browser calls a function the
''' page never defined. A dialog closes on a click or after an optional timeout, while the loading
''' box has no click handler.
''' </summary>
Public Class Notification
    ''' <summary>
    ''' Builds and triggers an info or error dialog that covers the page until it is clicked or its
    ''' timer expires.
    ''' </summary>
    Public Class DialogBox
        ''' <summary>
        ''' Registers the styles and the akDialogShow function; call it once per request before
        ''' ShowDialogBox so the start-up call has something to run.
        ''' </summary>
        Public Shared Sub InitDialogBox()
            ' Each CSS rule and script line is prefixed with a line break, so the emitted block
            ' reads one rule or statement per line.
            Dim sND As String = System.Environment.NewLine

            Dim s1 As System.Text.StringBuilder = New System.Text.StringBuilder
            ' Overlay and dialog both span from the top-left corner at full width and height; the
            ' overlay is fixed to the viewport, the dialog positioned absolutely.
            s1.Append(sND & ".akoverlay, .akdialog  { top:0; left:0; height:100%; width:100%; }")
            ' The dimmed overlay sits at z-index 2000, just below the dialog at 2001, so the
            ' dialog shows above it. The filter rule is the older opacity syntax for the same 80%.
            s1.Append(sND & ".akoverlay             { position:fixed; background:dimgray; opacity:0.8; filter:alpha(opacity=80); z-index:2000; }")
            s1.Append(sND & ".akdialog              { position:absolute; z-index:2001; font-size:80%; }")
            ' The wrapper is a CSS table and the container a table cell with vertical-align
            ' middle, which centres the box vertically; the container's text-align center then
            ' centres the inline-block box horizontally.
            s1.Append(sND & ".akdialog .dialog_wrapper  { display:table; width:100%; height:100%; font-family:tahoma; font-size:12px; line-height:150%; }")
            s1.Append(sND & ".akdialog .dialog_container{ display:table-cell; text-align:center; vertical-align:middle; background:white; padding:40px; white-space:nowrap; background:transparent; }")
            ' The 65px left padding leaves room for the icon, which the background position places
            ' 10px from the top-left corner; the box's own text is left aligned again.
            s1.Append(sND & ".akdialog .dialog_box      { display:inline-block; text-align:left; background:#e5e5e5 none no-repeat 10px 10px; padding:25px 25px 25px 65px; border-radius:5px; border:solid 1px transparent; }")
            ' Info variant: blue border on azure, with its icon embedded as an inline PNG data
            ' URI.
            s1.Append(sND & ".akdialog .dialog_info     { background-color:azure; border-color:dodgerblue; background-image:url(data:image/png;base64,iVBORw0KGgoAAAANSUhEUgAAADAAAAAwCAYAAABXAvmHAAAABHNCSVQICAgIfAhkiAAAAAlwSFlzAAALEwAACxMBAJqcGAAAB2ZJREFUaIHtmW1wVNUZx//Pc3c3CQm0ktTUGaulCkM22S0UqoG8bMHJDCjmRYykVQRKK02AzhSBGSodS9XOtFU7dAhRHBSEFkpo86LMUKDY3byAlYxtEkJppYq2lFZAMGlIsnufpx9gbUju7t7dAF/k/+3ec59zfr/cm3vungPcyI18ukNXs6+c/Ps9IIdHIeMBGqvQVIKGQHSOlE6qckePMbrtpH9r31UbdKT1Hl/xPSr8KFTuBXM6AIiIyYwLAP8XEAeAdIBdAADRPiV9A0w7evDZ2pHKJCpAnsKSryvoCQBuAT4ioAGkBwnGW0k9GSfa2jYFBxd4fGW3iqmTQDpDicoYGAfBGRCeT+oNrW9re733ughk5d2fbRjGJgDTBWg3oD+5OKr/N+/s3dsfTz/ZvpKvQXQ1Ec8G8AGUKjub6vbEyxOXQE5h6TcFsgFAD5RXdTXVvwpA4x10cDwFxYVKXAPALaq/+Byff9zv94fs1tsWyC4s+TGB1gCyj4PG/PZDdf9JiNgid86alZTUm/QsgZaJ6H4Yrge6/LU9dmptCeQUlvwUoFUCfaErMGkpsE5GhhxhnIKSJSDdqODm0QOOWYcP774YqyamQE5h2XcBXa/QDUcDDcuvDmrkZBcWP0rgLaq6+2hTw0MAMK26fREzzQXUJMErzUu99eHrowp4fGW5ppoBFnqts7nhQYzwebeb7ILStaryQ1JjymceWbeQgF5H8uinLn4cdDld/dVQOtBSlbM1qoDbXe6ijP4OBTtTXM7JbQdqL1wP+MshT0FxwehvPF1GSmdbqjxPhxt8r7ybHOr7ONBS+eW7AIAj9cDpwRUEnsCgJdcZHgDUCh4A/IvGXTHxWQp4i4pSobISitc6A3X7ryWpVabXtP/cCh4A8ms68gB6P3zssOpA+lIXgZFuijxzLUGtEg1++gvtU9XU5x3KJeFzlndACAshePtYc+Ob1xJ2aC7B41wkeDJRreIs8y/LOR0+P+wOZBeUfIGAKWBdaTmKKuXXdHxFGK5+GjjStmRq0PK6hOG9T0WDb12edWpw27A7oKCZAEDAvqFt0zb+6ea8ms4/KGExCcqTQ0mt+TWd7usBL+c+fGgovKUAAVMAdHcEGjqHtRE9K4o1LZXeqpYq7wpymg8rZPtIJOzA9x1ueLx7//oNVvXDBQgTRHEclpMW33Joqac1fNT82KS/GjDmieq2u6s7shKBB/BRrMem/2RbiQD32BKAIpNI/xlp0NznWlMGHwcqs/8mQvOYEZdEGL610vujaPCty7NOKfAPBqd48u+7yY5AGgDLL0GCbjRGpb1cvmuXMfj84WU576hJFQ7gVTsS8cBfGhfdACDkSIspIAyTAGPoeQBoqfTWKfjgqbMTt1tKGKhwsGyNJhEvPAAoIQkAyCkDMQWg6FahMZEAWitzXgpL+J5844rXcOt3PCdIKaJEIvAAQKpjACDpgnbHFgA+IMYXIwkMlghljh0m0Vzl/TspVTigW6a92D7xCnjF+XjhAUBB4yBy1up3s8VbSI8DcqfbXe6KKUHG7yNJsFMqYGLL3dUdWZ/AV3nXxQsPABC4wXzcqsliItNDALuM9P7caAKDJQZuzvjlUImmxya9K2RWOIDfjgT+dt+CZALuAtBq1T5MIMWV5BdBSMD3xhIISxDTgeDnM341VOLNysnvOQZC0xL+ywMYredngpGkqgdsCbQdqL3ALHtV5WHgyYi/F4ZKALTfSsL/vcnnE4W/nPkC+TC5N/OgLYHLeZmZb/X42ufaEQD+LxHKTN8xVCJReHfenNsEOpfB24culEUV6AxMboDIMdPUH5SXl1vOCZEklHhfKDN9x5QXjzhHAg8AxPwEC4vhCD4X6ZoId2CdKPNaZniO/Tu01K7AYIlkcV0hES98jq94KhG+paTVfz64J+KnTdRViez80j0K+Ijx1aOB+mPxiOTVdCwWwTwm2QKi2wGarSFHhR14b1FRqlxMeUuIx5imZB1vbRw2gYUT9Z9UDediAD0E7Lb6kIqWlkrPZih/W5WYiN92nD4z0w48AJL+1M0CTCDWR6LBAzYWtjwFxYWqvA+sR4IhnR2rwxGGsgtK1xNhOaArOwMNEZ/9Twrs9JpTWFwmwK8Bbgc553T5a0/Hroovbne5izMGNgG0ANCfdQYaVtups7246/aVzYKpuxnaTYbO7/A3Wk4siSR7RukdGsJOJkxVYO3RQL3t1ZC4ltcv7w3sAuCGYpvhDK6J9oaIFW9RUar0jVohpGsA7gNkYVegsTGePuLe4MjNfTClxxX8PoRWgYUA3gZgc2eg/pDdPjz5D3xJyFxAqksvbUvpzpDyir801f0rXp6E98jceXNuY8NYLaBFDIwC8L4CB1XpiMHmcRN0hpi6DaEUVblJQeMh6hWmGQx4AREIvy6EZ7qa6v+YKMeIdyndvvI0SHAuQe8jpRlgZES6VoBeiLYw43eGI7RzJI9fOFdzmxUAMLGg7BYnzPGqNBagNIH0MRsXSOhER7PnvWu1OXIjN/Jpzf8A96PLMoqtNuEAAAAASUVORK5CYII=); }")
            s1.Append(sND & ".akdialog .dialog_error    { background-color:papayawhip; border-color:crimson; background-image:url(data:image/png;base64,iVBORw0KGgoAAAANSUhEUgAAADAAAAAwCAYAAABXAvmHAAAABHNCSVQICAgIfAhkiAAAAAlwSFlzAAALEwAACxMBAJqcGAAACGZJREFUaIHtWXtw1NUZPd+3m1cFUoQBLAydUgqS7CZRRoTdJFsER4SaBKZBawFlBEwCBTrWPrUxxRadopWW7gZoDCAOKhYSS5VWoWxehDebTTYFx4q0VF4poLSEZH/f1z9CZvLY3z4g9jHD+Wtn77nnO2fv3d/d/S5wEzdxE//XoL4SmrimcbTFIlMUNAEiY5X5NgD9rw1/CtW/A3rMAtovTLvqCuwf9EXdGwrgWtPYL2jRx0RkPjOnX3v7rALNgJwk0GUAUGg/gEcSMA7AkA6aHBWl8n79pOzdeRn//I8GGL/2YFyCJHybRL4H5lshul8t2GxVy86qwtT3w83NXHd0jAjfR6pzAb4LkBYorbSeaVntLZkc/MwDZJX67hTFZoDHKWSHwLKivtC2P1YdAMgsbbpbVZ4GMEOgTWTwnLoltqOxaMQUwOH2L1CSNQDOsuLx2qL0d2KZb6rraZhOSmtFZTBARXsXp5VHO5ejJTrd/qeIsB7g3Wq1ZPSVeQCoK0x7u82wZBDRHmZ62eH2/zDauVEFcHr83wFhhUA3jhjU/ED9Qts/rt9uaBz4VkpL3JmWBwS6kQg/dbr9y6OZF3ELOTy+XBJsB9PrtQX2h0GkN243DIqVJw1p3MKQfCLOqSmy7whHD7sCzrWNIxVcDsbBC4P4kc/cPACUkCQHE+YJ82FV2TjRc2R4OHr4LWToL6GIZ4s+GJhta+tTo2Gwc9mYq0R4EOBEi1peCsc13UKZpb4pqvyeKr5bV2T/uRkvxTVzGqvco0rn2jlYfty743y4gi6Xy3peB+ZAdaSC6gLVFaaPYKe74fsgWkmiX61ZnOYNxTFdAcPAU1D87eJgWm3GsWXlPkui00n5NVX50GrwWzbXrNvN+OOn5iefMz7/NinGkuIEkxalZuWWmPH7tyf+QkQ+FqKnzTgh4VzTlOr0+NXpbnjCjJPiyh9my8rt9ihNcX5tpC07rzZUiPFT85NTs/PeS3HlZXZ935ad92bq5Lwvm9VxuP1POj1+nbS2IeQHE3IF1CJzIWin9uAmM2GStlFK6HZqBmp3nBQj+A2olHUNMX5qfnJrW/tvlfBMwFtR011IvWRImlkdI043CRBkwdyoA5BiujK8NcvuPGcmbGUEAHIAxd00eoboNM/Qkl7mAUDhAFmbzersW5h2hqFVgE6PKsBdvwoMgoqNoLvNRAHA5628yMCrtixfebgQV9quVjK0xF9VWd1TIzUrdzmAlkbvtj+Hq6Wg3RCkZ7obBkYMYI1rTwUzqdChcKIA4K+qWAfggC3Lt8EsBIn1R2bmFbA3VmUsjVSHVA6DmUCUEjEAC40GAIODxyMJA0BjdcUaAe1LyT6yMT8/39IzRFPNttpe5rPzlilgD1RnLARKJFINZT4OAAL5SsQAAAYCgCUusSWaAAAQqN7+awLtDXzcvqlniJ6wZc9cqqpp0ZoHgKt09drZYom8hQBKAoDhA/z/ika8E01VlW6QHgmcbl9vxrFn5T4qYjhjMQ8Aowb+5TIAkOotPcd6ByC0AsDF1jGJ0RYAgNETpg0g0Awi2mLGMcTYzUzD0zJ9o2PRPvWJ/XMdr/RKz7FeARR0CQAutVKv5TLDWEdO/8T4xAoQ/ayxavu7ZryOL7bxsJCUjcue1Ws/m0Fb5VYAANHFnmO9Ayg+AABrO0dVYKwjp3+clSrAtDKc+U4EanecFJFvskhZuBO4KyxsdHrp1cnoFSBeEOgYoYxIwimu/H5WK28H+LlQ5m1ZeUts2bkbQj1iVYNz1JAye+asUZHqKHV4ETUCEQN4l9hOq+j7gHFPBF0io/11Aj0fynxqdm4RIA4AzWaHHQyZZ3Dw5bR77+315ewGwWRAmvcWZZyNGAAAiOkdAk+ZsPr4ADPNFFeekxjHQpp35RVCyDluWMLcxqrK5xXqNwvBSlvkyi0zzeqMX3swWSD3QGlnqPGQAQzQqwCS4uNaHzIThiHDoOh12Nmy8gqg6ky5LW7e1q1bDQBoqq5cZRZClS8JUbJZmUSJf4iZE5l1c9QB6gtt+wU4ZICeQLGG5MTFG3tBMrPrwWXPzlskJM6UofGPdJrvRNcQnXNGT5uWQCwLwcE/hKqR/8YbFog+CciB6oL0w6E4pv/InJ6GmQBtA7CgttBeFoqTmp0zD+DHCNgFIEWgF1KHxi/pab7bHFdeIVQXAGhW0O0ktKqpZvtrJh4eB6gUhJzaAvvvYgoAAA6Pfw9BbNRmjDP7aW3PnDFQLNZ0K3DC5608EU6vExMnfj3pUryMoPOWjwKBrSH/a9+9vmGotU0DSnykrsg+1UzLGq6QISi0Mh/SeHoFqveH6kr4a35/AcCeaIx3or7+zSsAzHuoxcqWYONmgBLZahSF0wrbldi32N6siqUA3ef0NK6KxeSNwDHU/yIBU5Vlcc2ijKh+FYeF093wotPjV4enYUUf+ItU61mnx68Ot8+0E9IV0TV3VclR2lhKwCJRKYtPGrDEO/9LrTfktAdc5R8mBlsvuwHMh6K0ttBWFE0jLabutNPjfwYiPwbDp4ZlfqytcDNMcjfdQSQbSMQOouLaorSoVzrm+wGn23c/lMsFGMys61hoZfVi+19j1QE6Wpcw9AeiWAjIWQI/WrfY/sdYNK73hiY5URJ+ApECgAmsbyn0lTjDssu7xHY53FzHb5r789X2KcqYA6EcYRECeYJticX7l435JFYvN3RHNmGdb4TV4OUkmAPGUAGCAHwMNEZ/9Twrs9JpTWFwmwK8Bbgc553T5a0/Hroovbne5izMGNgG0ANCfdQYaVtups7246/aVzYKpuxnaTYbO7/A3Wk4siSR7RukdGsJOJkxVYO3RQL3t1ZC4ltcv7w3sAuCGYpvhDK6J9oaIFW9RUar0jVohpGsA7gNkYVegsTGePuLe4MjNfTClxxX8PoRWgYUA3gZgc2eg/pDdPjz5D3xJyFxAqksvbUvpzpDyir801f0rXp6E98jceXNuY8NYLaBFDIwC8L4CB1XpiMHmcRN0hpi6DaEUVblJQeMh6hWmGQx4AREIvy6EZ7qa6v+YKMeIdyndvvI0SHAuQe8jpRlgZES6VoBeiLYw43eGI7RzJI9fOFdzmxUAMLGg7BYnzPGqNBagNIH0MRsXSOhER7PnvWu1OXIjN/Jpzf8A96PLMoqtNuEAAAAASUVORK5CYII=); }")

            Dim s2 As System.Text.StringBuilder = New System.Text.StringBuilder
            ' Takes the HTML message, a flag choosing info (true) or error (false), and an
            ' optional number of seconds before the dialog closes itself.
            s2.Append(sND & "function akDialogShow(message, true_false, hide_after_seconds) {")
            ' Every call appends a fresh overlay and dialog to the body, so repeated calls stack;
            ' a click on the overlay removes only the pair created by that call.
            s2.Append(sND & "    var $overlay=$('<div/>').appendTo($('body')).addClass('akoverlay').click(function(){ akDialogHide() });")
            ' The dialog also closes on any click inside it, the message box included.
            s2.Append(sND & "    var $dialog=$('<div/>').appendTo($('body')).addClass('akdialog').click(function(){ akDialogHide() })")
            s2.Append(sND & "                           .append($('<div class=""dialog_wrapper""><div class=""dialog_container""><div class=""dialog_box"" /></div></div>'));")
            ' The message goes in through .html(), so markup in it is rendered.
            s2.Append(sND & "    $dialog.find('.dialog_box').html(message).addClass( true_false ? 'dialog_info' : 'dialog_error' );")
            ' parseInt of a missing or non-numeric value gives NaN, and NaN > 0 is false, so no
            ' timer is set. Example: 3 gives a timeout of 3 * 1000 = 3000 ms.
            s2.Append(sND & "    if (parseInt(hide_after_seconds)>0) window.setTimeout( function(){ akDialogHide() }, hide_after_seconds * 1000);")
            ' A function declaration is hoisted within akDialogShow, so the click handlers above
            ' can call it; it closes over this call's $overlay and $dialog.
            s2.Append(sND & "    function akDialogHide() { $overlay.remove(); $dialog.remove(); }")
            ' When the page is in a frame taller than the top window, the wrapper height is capped
            ' to the top window's height so the box is centred in the visible area. The selector
            ' matches every .dialog_wrapper on the page, not only this one.
            s2.Append(sND & "    if (window.innerHeight>top.window.innerHeight) $('.dialog_wrapper').height(top.window.innerHeight);")
            s2.Append(sND & "}")

            ' Style and script are registered under fixed keys, one for each.
            Styles.RegisterStyleBlock(s1, "key_css_dialog_box_2016")
            Scripts.RegisterBlockHeader(s2.ToString, "key_js_dialog_box_2016")
        End Sub

        ''' <summary>
        ''' TrueFalse picks the info or error look; a timeout of 0, the default, leaves the dialog
        ''' up until it is clicked.
        ''' </summary>
        Public Shared Sub ShowDialogBox(message As String, TrueFalse As Boolean, Optional timeout As Integer = 0)
            ' Quotes become HTML entities first, then JavaScriptStringEncode escapes what remains
            ' for a single-quoted JS literal. For example, say "hi" becomes say &#34;hi&#34;, and
            ' .html() shows it again as quotes. Other markup is not escaped and is rendered as
            ' HTML.
            message = Replace(Replace(message, """", "&#34;"), "'", "&#39;")
            ' The result is placed between single quotes in the script below, so no character in
            ' the message can end the JavaScript string early.
            message = System.Web.HttpUtility.JavaScriptStringEncode(message)

            ' Doubled braces give literal braces in String.Format. The Boolean becomes lowercase
            ' to form a JS literal. Example: ShowDialogBox("Saved", True, 3) yields $(function(){
            ' akDialogShow('Saved', true, 3); }); which shows an info box that closes after 3
            ' seconds.
            Dim sSTARTUP As String = String.Format("$(function(){{ akDialogShow('{0}', {1}, {2}); }});", message, TrueFalse.ToString.ToLower, timeout)

            ' Needs a current HTTP request whose handler is a Page; the conversion fails for any
            ' other handler.
            Dim pPage As System.Web.UI.Page = System.Web.HttpContext.Current.Handler
            ' ClientScriptManager keeps only the first script per type and key, so each call gets
            ' a key from Common.NewGUID(12), and several dialogs can be queued as long as the keys
            ' differ. The True argument wraps the script in script tags.
            pPage.ClientScript.RegisterStartupScript(pPage.GetType, Common.NewGUID(12), sSTARTUP, True)
        End Sub
    End Class


    ''' <summary>
    ''' Same pattern as DialogBox, but the box cannot be closed by the user and shows a background
    ''' image under the message.
    ''' </summary>
    Public Class LoadingBox
        ''' <summary>
        ''' Call it before ShowLoadingBox in the same request so that akLoadingShow exists in the
        ''' page.
        ''' </summary>
        Public Shared Sub InitLoadingBox()
            Dim sND As String = System.Environment.NewLine

            Dim s1 As System.Text.StringBuilder = New System.Text.StringBuilder
            ' Repeats the .akoverlay rules of the dialog, so either box works when only its own
            ' Init has run.
            s1.Append(sND & ".akoverlay, .akloading     { top:0; left:0; height:100%; width:100%; }")
            s1.Append(sND & ".akoverlay                 { position:fixed; background:dimgray; opacity:0.8; filter:alpha(opacity=80); z-index:2000; }")
            s1.Append(sND & ".akloading                 { position:absolute; z-index:2001; font-size:80%; }")
            s1.Append(sND & ".akloading .loading_wrapper    { display:table; width:100%; height:100%; font-family:tahoma; font-size:12px; line-height:150%; }")
            s1.Append(sND & ".akloading .loading_container  { display:table-cell; text-align:center; vertical-align:middle; background:white; padding:40px; white-space:nowrap; background:transparent; }")
            ' The 300px minimum width keeps room for the background image, which sits centred
            ' horizontally and 90% of the way down the box.
            s1.Append(sND & ".akloading .loading_box        { display:inline-block; min-width:300px; background:#e5e5e5 none no-repeat 50% 90%; padding:25px 25px 25px 25px; border-radius:5px; border:solid 1px transparent; }")
            ' The only variant; its image is an inline GIF data URI.
            s1.Append(sND & ".akloading .loading_bg         { background-color:azure; border-color:dodgerblue; background-image:url(data:image/gif;base64,R0lGODlhIAEEAIABAB6Q/////yH/C05FVFNDQVBFMi4wAwEAAAAh+QQJAAABACwAAAAAIAEEAAACLYyPoIrtD89isdqLs968+w+GYjKN0QSY6sq27gtzaDzH9o3n+lvz5Q4MCoetAgAh+QQJAAABACwAAAAAIAEEAAACKYyPqct9AKGbtNqLs968+w+GTwSI5omm6sq2FVm68kzX9o3B+M73/lUAACH5BAkAAAEALAAAAAAgAQQAAAIojI+py+0PgZSw2ouz3rz7D4bgRInmiabqyrYR6cbyTNd2RgL3zvdqAQAh+QQJAAABACwAAAAAIAEEAAACLoyPCbvpD6OctB7WrN68+w+GIoQB44lGZcq27gtza0xvc43n+v7c/O/7CYfERAEAIfkECQAAAQAsAAAAACABBAAAAi2Mj6nLzQChm7RaE+XdvPsPhuL4ZQCJTmbKtu4Lx8oqp3SN5/re3rzn+wmHsQIAIfkECQAAAQAsAAAAACABBAAAAjKMj6kH3QujnLQi96zCQPsPhuJIlgtnpikqsuoLx/KcuPS9YaON9/5P4wFnQk1xiEy+CgAh+QQJAAABACwAAAAAIAEEAAACNIyPqcvtBmJ8tNogZ836+g+G4kiWpsOdarqx6gvH8kxDWQ26Dwfg/g8MvnRCBrHBKyqXrwIAIfkECQAAAQAsAAAAACABBAAAAjkEgqnL7Q+jRKaeiYO9cucPhuJIkkaJptHGqZqFee5M1zZz3vrH1nIH2wmHREeuiEz0aL9VMAmNqgoAIfkECQAAAQAsAAAAACABBAAAAjmMj6mb4M6inFQ+WM8FOewOhuJIlubZXOg6faBbwexM1/ZtyDiqU3302wmHxFuw2DkylKkH8gllFQAAIfkECQAAAQAsAAAAACABBAAAAjiMj6nL7QtifLTKWc0FOewOhuJIluaJKl/qrJlLwexM1/bNyrfeXh2PCwqHRBSQdoT4Xsui83kqAAAh+QQJAAABACwAAAAAIAEEAAACPowNmcftD6OcUS36LMBH8+B94kiW5omF6MqClqmmLxe39o3nrqL3U/0BSoQQou+IPBqTuOVwRoNSnMyqFVMAACH5BAkAAAEALAAAAAAgAQQAAAI+jI+pywH/mpyUwVgvqEdzz4XiSJbmiSpgyjrX94brNLf2jed6rcsxxZMEF8Oe8YjsFZOqH80JhDaWzKp1UgAAIfkECQAAAQAsAAAAACABBAAAAj6Mj6nL7QtifFTJSS+oR/PgfeJIluaJpmSodlfFwi8Xt/aN5/pZqz00owUzw53xiEzyij4mUCL6MaTKqrVRAAAh+QQJAAABACwAAAAAIAEEAAACP4yPqcvt/4CUME1aL6hH8+B94kiW5ommqnWNIfRmLRev9o3n+g7OX90AOoQMIu+ITCpTxqIv8oRFh9Ol9YooAAAh+QQJAAABACwAAAAAIAEEAAACP4yPqcvtDxGYMx5aIwbW7P514kiW5ommqhJa7fNCsTOv9o3n+l43PYsR/YCUnfGITCoDQ2JGFgRFNdOl9XooAAAh+QQJAAABACwAAAAAIAEEAAACPoyPqcvtDxmYMx5aIwbWbPt14kiW5omm6hKCmEuJ7TOv9o3n+n69Xd0AOoQsH++ITCp3RImR9oQ0E9OllVcAACH5BAkAAAEALAAAAAAgAQQAAAI/jI+py+0PIZgzHlolBjZsHm3dSJbmiabqyoid+3wvHGPsjef6zi+0Rgn9HDJhsIdMKpe9IdEGPBqlNSrzmiwAACH5BAkAAAEALAAAAAAgAQQAAAI+jI+py+0PowGUylmBzPpyn13iSJbmiabq8oHVFroW/K72jef6nrT0DPFFhA8i74hMKm9GR5MV+3WG0aV1VwAAIfkECQAAAQAsAAAAACABBAAAAj6Mj6nL7Q+jApRKU23M4AZ+gd5IluaJpuopSu3zQrEzr/aN5/peN/2U8fyAlZ3xiEwqP8FQU/bcRGHTpXVVAAAh+QQJAAABACwAAAAAIAEEAAACPoyPqcvtD6MDlEpTbczgBi6B3kiW5ommKiqGmVt57TOv9o3n+n7U9LsBwjQQH++ITCpvxkZT8VxEEdOl1VMAACH5BAkAAAEALAAAAAAgAQQAAAI/jI+py+0PowSUSlMtzDpyMGXXSJbmiabqynCju8Ge/NDsjef6zh92LYoFZ0NgpYdMKpfIn8Op+FykxA7zeioAACH5BAkAAAEALAAAAAAgAQQAAAI9jI+py+0Pozyg1hnsjRrgPoHYSJbmiabqKUrt80KxM6/2jef6Xje98lsEE8Od8YhM2ooIZkbzgbqkymqpAAAh+QQJAAABACwAAAAAIAEEAAACPYyPqcvtD6NcoNYZ7I0a4D6B2EiW5omm6ilK7fNCsTOv9o3n+l43vfKjaELDnfGITCqDwKLMyYHCpMoqpAAAIfkECQAAAQAsAAAAACABBAAAAj+Mj6nL7Q+jfKDWGeyNGuAudR5GluaJpuqKgpMLwZwWyuyN5/rOGzZFm1k+wdivh0wql7djw6mALqQIEfP6KAAAIfkECQAAAQAsAAAAACABBAAAAj6Mj6nL7Q+jnKDWGeyNGuAugdhIluaJpioqhpprfS83r/aN5/qetHT828CEDx/viEwqc8ZizQkceoLTpVVRAAAh+QQJAAABACwAAAAAIAEEAAACPoyPqcvtD6OcB9g7L4Ya0J5p1EiW5ommKtp5UhuB4RaL643n+s4n8Ct7BGs0jq2HTCqXux+x2BgaoQ4pk1kAACH5BAkAAAEALAAAAAAgAQQAAAI9jI+py+0Po5wLWEsvjhpkPXXUSJbmiaYqKoYg90otfK32jef6rsz0BvEFY8Ma74hMKnfCR5PxbEQrxCWyAAAh+QQJAAABACwAAAAAIAEEAAACPYyPqcvtD6OcD1hLL44aZE1JXUiW5ommajpOLfRy4IrE9I3n+g7Pol8B9i46G++ITCqHmx9R9nQ2b8ZlpAAAIfkECQAAAQAsAAAAACABBAAAAj2Mj6nL7Q+jnBNYSy+OGmRNhSIHjuaJpmrafZfUVuVKP3GN5/qu3OT728BmvJyviEwqbUTIsfF0RJemqaMAACH5BAkAAAEALAAAAAAgAQQAAAI5jI+py+0Po5zUgIsnznCDinjgSJbmiabq6H1SG4mkvNb2jed6Ar+086sEd8Si8ZjrxYYLpo+DPBYAACH5BAkAAAEALAAAAAAgAQQAAAI5jI+py+0Po5xUgXspznGDCnZbSJbmiaaq42mjiK1lK9f2jefWK9GQr3sAg8Si8RgYCnnLGHKhfAYKACH5BAkAAAEALAAAAAAgAQQAAAI4jI+py+0Po5zUgXspznGDCoai5I3miaZqU04t9K7yHMT0jeei/fCMrwvCNsKi8Qj8ETvLo3MRKwAAIfkECQAAAQAsAAAAACABBAAAAjKMj6nL7Q+jnFSCeynOFW7QheJIluaJpsanberqvvJM1/YNY63+svgPDApxPktMVRzWCgAh+QQJAAABACwAAAAAIAEEAAACMoyPqcvtD6OctAaAMc3a+s9wAEiW5ommpbhx6tuw8EzXNixL+a3u/A8M/nwPovBjhBUAACH5BAkAAAEALAAAAAAgAQQAAAItjI+py+0Po5y0IoCxPVnvD4biSJbmCXZA2qHuC8fyHKtsRuf6zvel/QH6hpECACH5BAkAAAEALAAAAAAgAQQAAAItjI+py+0Po5y0MoCx3TBrDobiSJbm2Xko5wHrC8fyLLd0ZN/6zvdx7ksAg6ECACH5BAkAAAEALAAAAAAgAQQAAAIujI+py+0Po5y0QoCx3bzHrHniSJbm+YAAyraB6sbyTFdwjU93zve+uPsJXyBPAQAh+QQJAAABACwAAAAAIAEEAAACKIyPqcvtD6OctNoJcr68+w+G4kiWl7aZ6sq27gtLKBDX9o3n9qz3TAEAIfkECQAAAQAsAAAAACABBAAAAiiMj6nL7Q+jnLTaiyvYO/sPhuJIlibJdefKtu4Lx0oKyPaN53pL708BACH5BAUAAAEALAAAAAAgAQQAAAIojI+py+0Po5y02ouz3gZ4z4XiSJbmiZ4fmLbuC8eyuQLzjef6TtZJAQAh+QQFAAABACwAAAAAAQABAAACAkwBADs=); }")

            Dim s2 As System.Text.StringBuilder = New System.Text.StringBuilder
            ' Same flow as akDialogShow, without the info/error flag.
            s2.Append(sND & "function akLoadingShow(message, hide_after_seconds) {")
            ' The overlay has no click handler, so the loading box stays until the timer removes
            ' it or the page is replaced.
            s2.Append(sND & "    var $overlay=$('<div/>').appendTo($('body')).addClass('akoverlay');")
            s2.Append(sND & "    var $loading=$('<div/>').appendTo($('body')).addClass('akloading')")
            s2.Append(sND & "                           .append($('<div class=""loading_wrapper""><div class=""loading_container""><div class=""loading_box"" /></div></div>'));")
            s2.Append(sND & "    $loading.find('.loading_box').html(message).addClass('loading_bg');")
            ' Removes this call's overlay and box inline, since there is no named hide function
            ' here.
            s2.Append(sND & "    if (parseInt(hide_after_seconds)>0) window.setTimeout( function(){ $overlay.remove(); $loading.remove(); }, hide_after_seconds * 1000);")
            ' Same frame-height cap as in the dialog, applied to every .loading_wrapper on the
            ' page.
            s2.Append(sND & "    if (window.innerHeight>top.window.innerHeight) $('.loading_wrapper').height(top.window.innerHeight);")
            s2.Append(sND & "}")

            ' The style block is registered under a key that also appears on the next line, once
            ' for styles and once for scripts.
            Styles.RegisterStyleBlock(s1, "key_js_loading_box_2016")
            Scripts.RegisterBlockHeader(s2.ToString, "key_js_loading_box_2016")
        End Sub

        ''' <summary>
        ''' Takes only a message; no timeout is passed, so the box stays until the page is left or
        ''' reloaded.
        ''' </summary>
        Public Shared Sub ShowLoadingBox(message As String)
            ' Same quote-to-entity escaping as ShowDialogBox, so the message is safe to place
            ' inside a single-quoted JS string.
            message = Replace(Replace(message, """", "&#34;"), "'", "&#39;")
            message = System.Web.HttpUtility.JavaScriptStringEncode(message)

            ' akLoadingShow gets a single argument; hide_after_seconds is undefined, so its timer
            ' is never set.
            Dim sSTARTUP As String = String.Format("$(function(){{ akLoadingShow('{0}'); }});", message)

            ' Same requirement as in ShowDialogBox: the current request must be handled by a Page.
            Dim pPage As System.Web.UI.Page = System.Web.HttpContext.Current.Handler
            ' A separate key per call, as in ShowDialogBox, so each call registers its own
            ' start-up script.
            pPage.ClientScript.RegisterStartupScript(pPage.GetType, Common.NewGUID(12), sSTARTUP, True)
        End Sub
    End Class


End Class
