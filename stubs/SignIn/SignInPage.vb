' Stand-in for the site's sign-in, which none of the parts holds (the pages only read what it leaves in
' Session("SessionVariables")). A plain page, mapped to ~/signin.aspx in web.config: it checks the login name
' and password against the agents table (active, not deleted; CheckDefaultAgent seeds "1"/"1"), builds the
' SessionVars from that agent and the site's settings (web.config appSettings sys_softwareFolderPath and
' sys_recordsetCountSchemes, else SessionVars' defaults) and sends the visitor on (ReturnUrl, else the
' schemes page). The agents table knows only IsSuperAdmin: such an agent signs in as the installation's
' RealSuperAdmin, any other as an Agent with the rights and schemes of its row.
Imports System.Configuration
Imports System.Web.SessionState

Public Class SignInPage
    Inherits Page
    Implements IRequiresSessionState

    Private ReadOnly tbox_login As New TextBox With {.ID = "tbox_login"}
    Private ReadOnly tbox_password As New TextBox With {.ID = "tbox_password", .TextMode = TextBoxMode.Password}
    Private ReadOnly btn_signIn As New Button With {.ID = "btn_signIn", .Text = "Sign in"}
    Private ReadOnly lbl_error As New Label With {.ID = "lbl_error", .ForeColor = Drawing.Color.Crimson}

    Protected Overrides Sub OnInit(e As EventArgs)
        Controls.Add(New LiteralControl("<!DOCTYPE html><html><head><meta charset=""utf-8"" /><title>Sign in</title></head><body style=""font-family:tahoma,arial; font-size:12px"">"))
        Dim form As New HtmlControls.HtmlForm With {.ID = "form1"}
        Controls.Add(form)
        form.Controls.Add(New LiteralControl("<h3>Sign in</h3><table><tr><td>Login</td><td>"))
        form.Controls.Add(tbox_login)
        form.Controls.Add(New LiteralControl("</td></tr><tr><td>Password</td><td>"))
        form.Controls.Add(tbox_password)
        form.Controls.Add(New LiteralControl("</td></tr><tr><td></td><td>"))
        form.Controls.Add(btn_signIn)
        form.Controls.Add(New LiteralControl("</td></tr></table>"))
        form.Controls.Add(lbl_error)
        Controls.Add(New LiteralControl("</body></html>"))
        AddHandler btn_signIn.Click, AddressOf btn_signIn_Click
        MyBase.OnInit(e)
    End Sub

    Private Sub btn_signIn_Click(sender As Object, e As EventArgs)
        Dim agent As HelpersBrileVia.Structures.Agent = FindAgent(tbox_login.Text, tbox_password.Text)
        If agent Is Nothing Then
            lbl_error.Text = "Wrong login or password."
            Return
        End If
        Dim vars As New SessionVars With {.agent = agent}
        Dim setting As String = ConfigurationManager.AppSettings("sys_softwareFolderPath")
        If setting > "" Then vars.sys_softwareFolderPath = setting
        setting = ConfigurationManager.AppSettings("sys_recordsetCountSchemes")
        If setting > "" Then vars.sys_recordsetCountSchemes = CInt(setting)
        Session("SessionVariables") = vars
        Dim returnUrl As String = Request.QueryString("ReturnUrl")
        If returnUrl = "" OrElse Not returnUrl.StartsWith("/") Then returnUrl = "~/editor/phone_params/schemes.aspx"
        Response.Redirect(returnUrl, False)
    End Sub

    ''' <summary>The active, not deleted agent with that login name and password; Nothing when there is none.</summary>
    Private Shared Function FindAgent(login As String, password As String) As HelpersBrileVia.Structures.Agent
        If login = "" Then Return Nothing
        Dim table As New DataTable
        Using conn As Devart.Data.Universal.UniConnection = HelpersBrileVia.SQL2.GetDbConnection(True)
            Using cmd As Common.DbCommand = conn.CreateCommand()
                cmd.CommandText = String.Format("SELECT * FROM {0} WHERE LoginName=@login AND LoginPsw=@password AND Active=1 AND Deleted=0",
                                                HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.ninja_agents))
                AddParameter(cmd, "@login", login)
                AddParameter(cmd, "@password", password)
                Using reader As Common.DbDataReader = cmd.ExecuteReader()
                    table.Load(reader)
                End Using
            End Using
        End Using
        If table.Rows.Count = 0 Then Return Nothing
        Dim row As DataRow = table.Rows(0)
        Dim agentType As HelpersBrileVia.Enums.AgentType = If(CBool(row("IsSuperAdmin")), HelpersBrileVia.Enums.AgentType.RealSuperAdmin, HelpersBrileVia.Enums.AgentType.Agent)
        Return New HelpersBrileVia.Structures.Agent(CStr(row("GUID")), agentType, row("Rights").ToString, row("Schemes").ToString,
                                                    row("Firstname").ToString, row("Lastname").ToString, row("Email").ToString, Now)
    End Function

    Private Shared Sub AddParameter(cmd As Common.DbCommand, name As String, value As String)
        Dim parameter As Common.DbParameter = cmd.CreateParameter()
        parameter.ParameterName = name
        parameter.Value = value
        cmd.Parameters.Add(parameter)
    End Sub

End Class
