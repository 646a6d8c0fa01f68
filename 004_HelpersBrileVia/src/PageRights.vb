Public Class PageRights
    'CHECK RIGHTS for PAGE
    Public Shared Sub HasPageRights(agent As Structures.Agent, hasShowRight As Integer, hasEditRight As Integer, noRightText As String)
        ' VB's Or mixes Integers with a Boolean here, and True counts as -1. The result is 0 only
        ' when both rights are 0 and the agent type is not below WebMasterRole. Any nonzero right
        ' value keeps the page, for example (0 Or 4 Or False) = 4.
        If (hasShowRight Or hasEditRight Or agent.AgentType < Structures.Agent.AgentTypes.WebMasterRole) = 0 Then ClearPageControls(noRightText)
    End Sub

    'CHECK RIGHTS for PAGE
    Public Shared Sub HasPageRights(agentIsSuperAdmin As Boolean, agentRights As ArrayList, showRight As Integer, editRight As Integer, noRightText As String)
        ' Or does not short-circuit, so agentRights is searched even for a super admin and must
        ' not be Nothing.
        Dim HasRight As Boolean = agentIsSuperAdmin
        HasRight = HasRight Or agentRights.Contains(showRight)
        HasRight = HasRight Or agentRights.Contains(editRight)

        If Not HasRight Then ClearPageControls(noRightText)
    End Sub

    'CHECK RIGHTS for Control
    Public Shared Function HasRight(agent As Structures.Agent, right As Integer) As Boolean
        ' Agent types ordered below WebMasterRole get every right. agent.Rights is still read
        ' because Or evaluates both sides.
        Return (agent.AgentType < Structures.Agent.AgentTypes.WebMasterRole) Or agent.Rights.Contains(right)
    End Function

    'CHECK RIGHTS for Control
    Public Shared Function HasRight(agent As Structures.Agent, rightShow As Integer, rightEdit As Integer) As Boolean
        Return (agent.AgentType < Structures.Agent.AgentTypes.WebMasterRole) Or agent.Rights.Contains(rightShow) Or agent.Rights.Contains(rightEdit)
    End Function


    'CHECK RIGHTS for Control
    Public Shared Function HasRight(agentIsSuperAdmin As Boolean, agentRights As ArrayList, right As Integer) As Boolean
        Return agentIsSuperAdmin Or agentRights.Contains(right)
    End Function

    'CHECK RIGHTS for Control
    Public Shared Function HasRight(agentIsSuperAdmin As Boolean, agentRights As ArrayList, rightShow As Integer, rightEdit As Integer) As Boolean
        Return agentIsSuperAdmin Or agentRights.Contains(rightShow) Or agentRights.Contains(rightEdit)
    End Function


    'CLEAR HTML Body
    Public Shared Sub ClearPageControls(ByVal noRightText As String)
        ' Only top-level controls are hidden (on a page with a master page, those of the form, so
        ' the form still renders the page's start-up scripts, e.g. a dialog; before the form's own
        ' Init, as from a control's Init, there is no Page.Form yet and the whole page is hidden).
        ' A hidden control does not render its children.
        Dim aPage As System.Web.UI.Page = System.Web.HttpContext.Current.Handler
        For Each control As System.Web.UI.Control In If(aPage.Master Is Nothing OrElse aPage.Form Is Nothing, aPage.Controls, aPage.Form.Controls)
            control.Visible = False
        Next 'control
        ' In VB, Nothing compares equal to "", so a missing text writes nothing. The text is
        ' written unencoded, so it is emitted as HTML.
        If noRightText > "" Then aPage.Response.Write(noRightText)
    End Sub 'ClearPageControls
End Class
