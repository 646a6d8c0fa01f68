' Runs each call of the licence-server client (Licenser.CustomerLicenseCodes GET and SET) against the
' licence server whose base URL is the first argument, and prints what came back.
Module Program

    ''' <summary>
    ''' Turns a call's result into printable text: "Nothing" for a null result, the item count for
    ''' any collection (a list of codes prints as "2 item(s)"), and the object's own ToString for
    ''' anything else.
    ''' </summary>
    Function Shown(result As Object) As String
        If result Is Nothing Then Return "Nothing"
        If TypeOf result Is ICollection Then Return CType(result, ICollection).Count & " item(s)"
        Return result.ToString
    End Function

    Sub Main(args As String())
        ' Without a base URL it prints the usage and exits with code 1 before any client is built.
        If args.Length = 0 Then
            Console.WriteLine("usage: mono AutoprovSharedLibs.Example.exe <licence server base URL>")
            Environment.Exit(1)
        End If

        Dim reader As New Licenser.CustomerLicenseCodes.GET(args(0))
        Dim writer As New Licenser.CustomerLicenseCodes.SET(args(0))
        ' New GUIDs on each run, so every run asks about a customer, invoice and article of its
        ' own.
        Dim customerGUID As String = Guid.NewGuid.ToString
        Dim invoiceGUID As String = Guid.NewGuid.ToString
        Dim articleGUID As String = Guid.NewGuid.ToString

        Console.WriteLine("GetLicenseCodes:         " & Shown(reader.GetLicenseCodes(customerGUID)))
        Console.WriteLine("GetLicenseCodesPhoneIDs: " & Shown(reader.GetLicenseCodesPhoneIDs(customerGUID, "")))
        Console.WriteLine("GetLicenseCode:          " & Shown(reader.GetLicenseCode(customerGUID, invoiceGUID, articleGUID)))
        ' The three reads run before the two writes, so they see the new customer before anything
        ' is generated or updated for it.
        Console.WriteLine("GenerateLicenseCode:     " & Shown(writer.GenerateLicenseCode(customerGUID, invoiceGUID, articleGUID, "1", "1", 0, Today, 1, "First", "Last", "Company")))
        Console.WriteLine("UpdateLicenseKey:        " & Shown(writer.UpdateLicenseKey(customerGUID, invoiceGUID, articleGUID, Today, 1)))
        ' The phone is yet another new GUID, not one taken from the earlier results.
        Console.WriteLine("UnregisterPhone:         " & Shown(writer.UnregisterPhone(customerGUID, Guid.NewGuid.ToString)))
    End Sub

End Module
