' Builds AutoprovProfile objects from a schemes table and a params table. It also looks up
' profiles and their schemes in the list held in ASP.NET application state under
' Application_Profiles. These lookups need a current HTTP context, and they return an empty
' profile or an empty list while that entry is not set.
Imports HelpersBrileVia
Imports AutoprovLibs
Imports System.Web

Public Class Profiles

#Region "LOAD"

    Public Shared Function GetAllProfiles(dtSchemes As DataTable, dtParams As DataTable) As List(Of v2.Structures.AutoprovProfile)
        Dim r As New List(Of v2.Structures.AutoprovProfile)

        For Each row As DataRow In dtSchemes.Rows

            Dim xmlGlobalParams As String = ""
            Dim xmlConfigParams As String = ""

            ' Only active rows for this scheme's GUID are taken. Firmware-type params feed the
            ' global XML, and configuration-type params feed the config XML.
            Dim drGParams As DataRow() = dtParams.Select(String.Format("Active=1 AND SchemeGUID='{0}' AND ParamsType={1}", row("GUID"), CInt(AutoprovConsts.ParamsTypes.Firmware)))
            Dim drCParams As DataRow() = dtParams.Select(String.Format("Active=1 AND SchemeGUID='{0}' AND ParamsType={1}", row("GUID"), CInt(AutoprovConsts.ParamsTypes.configuration)))

            ' When several rows match, the first one returned by Select wins; when none match, the
            ' profile gets an empty string.
            If drGParams.Length > 0 Then xmlGlobalParams = drGParams(0)("Params")
            If drCParams.Length > 0 Then xmlConfigParams = drCParams(0)("Params")

            r.Add(New v2.Structures.AutoprovProfile(row, xmlGlobalParams, xmlConfigParams))
        Next

        Return r
    End Function

    Public Shared Function GetProfile(schemeGUID As String) As v2.Structures.AutoprovProfile
        Dim profiles As List(Of v2.Structures.AutoprovProfile) = HttpContext.Current.Application("Application_Profiles")

        ' Starts as a new empty profile, so a missing list or an unmatched GUID returns that
        ' profile rather than Nothing. Otherwise the first profile whose scheme GUID equals the
        ' argument is returned.
        Dim r As New v2.Structures.AutoprovProfile

        If profiles IsNot Nothing Then
            For Each profile As v2.Structures.AutoprovProfile In profiles
                If profile.Scheme.GUID = schemeGUID Then
                    r = profile
                    Exit For
                End If
            Next
        End If

        Return r
    End Function

#End Region

#Region "GET"

    Public Shared Function GetSchemes() As List(Of v2.Structures.Scheme)
        Dim profiles As List(Of v2.Structures.AutoprovProfile) = HttpContext.Current.Application("Application_Profiles")

        Dim r As New List(Of v2.Structures.Scheme)

        ' Without the application entry the result is an empty list. Otherwise each stored
        ' profile's scheme is returned, in list order.
        If profiles IsNot Nothing Then
            For Each profile As v2.Structures.AutoprovProfile In profiles
                r.Add(profile.Scheme)
            Next
        End If

        Return r
    End Function

#End Region

End Class
