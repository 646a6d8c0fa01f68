' Supplies a grid edit template that builds a one-row table holding a label and a short text box
' prefilled from _cam_nr.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class Templates

    Public Class RadGridEditCameras
        Implements ITemplate
        Private _cam_nr As String
        Private _cam_ctp_id As String
        Private _cam_bez As String
        Private _cam_ip As String
        Private _cam_username As String
        Private _cam_password As String

        ''' <summary>
        ''' Runs each time the host instantiates the template, so it creates new controls on every
        ''' call and adds them under container.
        ''' </summary>
        Sub InstantiateIn(ByVal container As System.Web.UI.Control) Implements System.Web.UI.ITemplate.InstantiateIn
            Dim tbl As New Table()
            tbl.CellPadding = 0
            tbl.CellSpacing = 0
            Dim rw As TableRow
            Dim cl As TableCell
            Dim tb As TextBox

            rw = New TableRow()
            cl = New TableCell()
            cl.Text = "Nr.:"
            rw.Cells.Add(cl)
            cl = New TableCell()
            tb = New TextBox()
            tb.CssClass = "tBox"
            tb.Text = _cam_nr
            tb.Columns = 1
            ' Input is cut off at three characters; Columns only sets the displayed width.
            tb.MaxLength = 3
            cl.Controls.Add(tb)
            rw.Cells.Add(cl)
            tbl.Rows.Add(rw)

            container.Controls.Add(tbl)
        End Sub

    End Class

End Class
