Imports System.Text

''' <summary>
''' The services of an autoprov server (its services.aspx): the URL of each, and the call that tells a
''' server to reload the data it keeps in its application state.
''' </summary>
Public Class Services

    Public Enum Service
        brand
        Polls
        Profiles
    End Enum

    ''' <summary>
    ''' serverURL (ending in "/") &amp; "services.aspx?" &amp; the service's name in lower case, then "_" &amp;
    ''' command and "=" &amp; value (URL-encoded) when given: (url, Polls, "reload", "") gives
    ''' url &amp; "services.aspx?polls_reload".
    ''' </summary>
    Public Shared Function BuildServiceURL(ByVal serverURL As String, ByVal service As Service, ByVal command As String, ByVal value As String) As String
        Dim query As New StringBuilder(service.ToString.ToLower)
        If command > "" Then query.Append("_").Append(command)
        If value > "" Then query.Append("=").Append(System.Web.HttpUtility.UrlEncode(value))
        Return String.Format("{0}services.aspx?{1}", serverURL, query)
    End Function

    ''' <summary>
    ''' Asks the autoprov server at serverURL to reload its cached data of that service. True when it
    ''' answered with success; False with no URL (an unlicensed site has none) or when the call fails.
    ''' </summary>
    Public Shared Function ReloadAutoprovAppicationData(ByVal serverURL As String, ByVal service As Service) As Boolean
        If serverURL = "" Then Return False
        Dim response As Byte() = Nothing
        Dim status As String = ""
        Return HelpersBrileVia.HTTP.RequestPostFromURL(BuildServiceURL(serverURL, service, "reload", ""), New Byte() {}, 10, response, status) = ""
    End Function

End Class
