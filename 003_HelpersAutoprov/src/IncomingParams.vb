' Turns a poll request's query string into a Poll object. Along the way it picks the salt key for
' the scheme from application state, decrypts the LICID and license key, splits the LICID into
' full and left parts, and loads the scheme's profile. The salt must be settled before either
' decryption runs. LICID also resolves a phone's status against an activation key, falling back to
' the left part.
Option Explicit On
Option Strict On

Imports HelpersBrileVia
Imports AutoprovLibs.v1.KeysLicense
Imports HelpersAutoprov.Enums

Public Class IncomingParams

    Public Class Poll
        Public SaltKey As String
        Public LICID As String
        Public LICID_Left As String
        Public LCID As Integer
        Public SchemeGUID As String
        Public AccountGUID As String
        Public LicenseKey As String
        Public SecureCrypt As Boolean
        Public IsDemo As Boolean
        Public ACSUsername As String
        Public ACSPassword As String

        Public Profile As AutoprovLibs.v2.Structures.AutoprovProfile

        Public Sub New(ByVal queryString As System.Collections.Specialized.NameValueCollection, ByVal LicenseSaltKey As String)
            Me.SaltKey = LicenseSaltKey

            LICID = queryString("lic")
            SchemeGUID = queryString("sch")
            AccountGUID = queryString("acc")
            LicenseKey = queryString("aid")
            ' 1033 stays unless the lcid parameter passes IsNumeric. A numeric value beyond the
            ' Integer range passes that check, but CInt then throws OverflowException.
            LCID = 1033

            ' Only the exact text "1" sets the flag. A missing parameter compares as False.
            SecureCrypt = queryString("sc") = "1"
            IsDemo = queryString("isdemo") = "1"

            ACSUsername = queryString("acs_username")
            ACSPassword = queryString("acs_password")
            
            If IsNumeric(queryString("lcid")) Then LCID = CInt(queryString("lcid"))

            ' If no list is stored, the LicenseSaltKey argument stays in use. Otherwise the first
            ' entry whose SchemeGUID matches replaces it.
            Dim usedSaltKeys As System.Collections.Generic.List(Of AutoprovLibs.v2.Structures.BrandParamSalt) = CType(System.Web.HttpContext.Current.Application("Application_BrandParamSalts"), System.Collections.Generic.List(Of AutoprovLibs.v2.Structures.BrandParamSalt))

            If Not usedSaltKeys Is Nothing Then
                System.Web.HttpContext.Current.Application.Lock()
                For Each item As AutoprovLibs.v2.Structures.BrandParamSalt In usedSaltKeys
                    If SchemeGUID = item.SchemeGUID Then
                        SaltKey = item.SaltKey
                        Exit For
                    End If
                Next
                System.Web.HttpContext.Current.Application.UnLock()
            End If

            ' A missing or empty lic parameter skips this block. A plain integer is kept as it is.
            ' Anything else is decrypted, after spaces are turned back into '+', because
            ' query-string decoding turns '+' in Base64 text into spaces. The decrypted value is
            ' cleared unless it is an integer.
            If LICID > "" Then
                If Not HelpersBrileVia.Common.CheckInput(LICID, HelpersBrileVia.Enums.CheckInputType.intNumber) Then
                    LICID = HelpersNinjaTools.DecryptString(Replace(LICID, " ", "+"), SaltKey)
                    If Not HelpersBrileVia.Common.CheckInput(LICID, HelpersBrileVia.Enums.CheckInputType.intNumber) Then LICID = ""
                End If
            End If

            HelpersAutoprov.LICID.ParseLICID(Me.LICID, Me.LICID_Left)

            ' This decryption runs even when the aid parameter is absent.
            Me.LicenseKey = HelpersNinjaTools.DecryptString(Me.LicenseKey, SaltKey)
            Me.Profile = Profiles.GetProfile(Me.SchemeGUID)
        End Sub
    End Class

End Class

Public Class LICID
        
    ''' <summary>
    ''' Example: "12-34-0000" ends in "0000", so both LICID and LICID_Left become "12-34". "12-34-9"
    ''' leaves LICID as it is and sets LICID_Left to "12-34". Without a dash, LICID_Left keeps the
    ''' caller's value.
    ''' </summary>
    Public Shared Sub ParseLICID(ByRef LICID As String, ByRef LICID_Left As String)
        If LICID > "" Then
            If LICID.Contains("-") Then
                Dim simpleLicIDParams As String() = Split(LICID, "-")
                If simpleLicIDParams(simpleLicIDParams.Length - 1) = "0000" Then
                    LICID = LICID.Substring(0, LICID.LastIndexOf("-"))
                    LICID_Left = LICID
                Else
                    LICID_Left = LICID.Substring(0, LICID.LastIndexOf("-"))
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns NotSet when the key is Nothing or no phone entry matches. An exact LICID match wins.
    ''' Otherwise a match on LICID_Left records the full LICID for that license through
    ''' UpdatePhoneID, then returns that entry's status.
    ''' </summary>
    Public Shared Function GetPhoneStatus(ByVal activationKey As Autoprovisioning.JugglerKey, ByVal LICID As String, ByVal LICID_Left As String) As PhoneStatus
        Dim status As PhoneStatus = PhoneStatus.NotSet

        If Not activationKey Is Nothing Then

            Dim foundPhoneID As Autoprovisioning.JugglerKey.JugglerKeyPhoneID

            foundPhoneID = activationKey.PhoneIDs.Find(Function(x As Autoprovisioning.JugglerKey.JugglerKeyPhoneID) x.PhoneID = LICID)
            If Not foundPhoneID Is Nothing Then
                status = foundPhoneID.PhoneStatus
            Else
                foundPhoneID = activationKey.PhoneIDs.Find(Function(x As Autoprovisioning.JugglerKey.JugglerKeyPhoneID) x.PhoneID = LICID_Left)
                If Not foundPhoneID Is Nothing Then
                    Queries.Licensing.UpdatePhoneID(activationKey.LicenseKey, LICID_Left, LICID)
                    status = foundPhoneID.PhoneStatus
                End If
            End If

        End If

        Return status
    End Function

End Class
