''' <summary>
''' What the pages keep for a signed-in visitor in Session("SessionVariables"): the agent, the language
''' of the labels, the visitor's view (brand or autoprov schemes) and the site settings the pages read
''' (sys_*). The sign-in fills it.
''' </summary>
<Serializable>
Public Class SessionVars
    Public agent As New HelpersBrileVia.Structures.Agent
    ''' <summary>The LCID of the labels (HelpersBrileVia.Resources).</summary>
    Public Language As Integer = HelpersBrileVia.Enums.Language.eng
    ''' <summary>True: the schemes page lists the brand schemes; False: the autoprov schemes.</summary>
    Public Brands As Boolean
    ''' <summary>The folder of the built setups (Setups\ in it).</summary>
    Public sys_softwareFolderPath As String = "C:\NinjaAutoprovAppData\"
    ''' <summary>Schemes per page of the schemes grid.</summary>
    Public sys_recordsetCountSchemes As Integer = 20
End Class
