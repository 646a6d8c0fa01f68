Imports AutoprovLibs.v1
Imports HelpersAutoprov.Enums

''' <summary>The licence keys this server hands to phones (its own data) and the phones registered on them.</summary>
Public Class LicenceKeysTests

    ''' <summary>
    ''' The scheme the key is saved under in NewKey, and later looked up by through HasBrandLicense
    ''' and GetExistingLicenseKey.
    ''' </summary>
    Private Const SchemeGUID As String = "S0000000000000000000000000000001"

    ''' <summary>A new key with seats for phones of customer 7107-100, saved on a started licensed site.</summary>
    Private Shared Function NewKey(licenseCounter As Integer) As String
        SyncSites.StartSite(SyncSites.PrimaryDb, SyncSites.PrimaryLicense(""))
        Dim keys As New KeysLicense(0, "", "ninja_keys_license_codes", "ninja_keys_license_codes_phoneids", "ninja_keys_license_codes_params")
        ' Only the key's shape is pinned: the fixed eight-character start followed by twelve
        ' digits, twenty characters in all.
        Dim key As String = keys.GenerateLicenseKey(False, #5/7/2024#, False)
        Assert.Matches("^BA124507[0-9]{12}$", key)
        ' licenseCounter is the number of seats the key gets; a counter of 1 lets exactly one
        ' phone register, which CheckRegisterPhone_Answers relies on.
        Assert.True(New KeysLicense.Autoprovisioning().SaveKeyJuggler("", "", "", "", "7107-100", "INV-1", SchemeGUID, 3, key, licenseCounter, 1.0, True, Today, Date.MinValue, False, "", "", "", ""))
        Return key
    End Function

    <Fact>
    Public Sub Phone_Registered_FoundByScheme_AndUnregistered()
        Dim key As String = NewKey(2)
        Dim ap As New KeysLicense.Autoprovisioning

        Assert.True(ap.RegPhone(key, "555-0007", "555"))

        Assert.Equal(PhoneStatus.Registered, LICID.GetPhoneStatus(ap.GetJugglerKey(key), "555-0007", "555"))
        Assert.True(Queries.Licensing.HasBrandLicense(SchemeGUID, "555-0007", "555"))
        Assert.Equal(key, Queries.Licensing.GetExistingLicenseKey(SchemeGUID, "555-0007", "555"))
        Assert.Equal(key, ap.GetLicenseKey("7107-100", "555-0007"))
        Assert.Equal(ResponseStatus.Phone_deregisteration_succeeded, ap.UnregisterPhone(key, "555-0007", "555"))
        ' Single shows that exactly one phone row remains after unregistering, with only its
        ' status changed.
        Assert.Equal(PhoneStatus.Unregistered, ap.GetJugglerKey(key).PhoneIDs.Single.PhoneStatus)
    End Sub

    <Fact>
    Public Sub CheckRegisterPhone_Answers()
        Dim key As String = NewKey(1)
        Dim ap As New KeysLicense.Autoprovisioning

        ' A key that was never saved is reported as not active.
        Assert.Equal(ResponseStatus.License_is_not_active, ap.CheckRegisterPhone("100", "BA0000000000000000000", "A", False))
        ' CheckRegisterPhone only answers and registers nothing, which is why the phone is
        ' registered with RegPhone before the already-registered case; customer "100" passes here
        ' for a key saved under "7107-100".
        Assert.Equal(ResponseStatus.Phone_new_registeration_succeeded, ap.CheckRegisterPhone("100", key, "A", False))
        ap.RegPhone(key, "A", "A")
        Assert.Equal(ResponseStatus.Phone_already_registered, ap.CheckRegisterPhone("7107-100", key, "A", False))
        ' With one seat, already taken by "A", a second phone is refused.
        Assert.Equal(ResponseStatus.Max_number_of_licenses_reached, ap.CheckRegisterPhone("100", key, "B", False))
        ' Phone "A" is registered, yet customer "200" gets the customer mismatch, so that answer
        ' comes before the already-registered one.
        Assert.Equal(ResponseStatus.Customer_does_not_match, ap.CheckRegisterPhone("200", key, "A", False))
    End Sub

    <Fact>
    Public Sub UnregisterReasons_AreDistinct()
        Dim reasons As RegUnregReason() = {RegUnregReason.Unregister_Manual, RegUnregReason.Unregister_Auto_TrialExpired, RegUnregReason.Unregister_Auto_Expired,
                                           RegUnregReason.Unregister_Auto_LicenseCount, RegUnregReason.Unregister_Auto_NoPhoneStatusFound, RegUnregReason.Unregister_Auto_Deinstallation}
        ' Equal counts mean no two reasons share an underlying value.
        Assert.Equal(reasons.Length, reasons.Distinct.Count)
    End Sub

End Class
