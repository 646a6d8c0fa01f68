Public Class Common

    ''' <summary>
    ''' The licensee's own real super admin: the licence names a customer and the agent is a
    ''' RealSuperAdmin. An unlicensed site (no customer) has none.
    ''' </summary>
    Public Shared Function IsMelvaRexSuperAdmin(ByVal customerGUID As String, ByVal agentType As HelpersBrileVia.Enums.AgentType) As Boolean
        Return customerGUID > "" AndAlso agentType = HelpersBrileVia.Enums.AgentType.RealSuperAdmin
    End Function

End Class
