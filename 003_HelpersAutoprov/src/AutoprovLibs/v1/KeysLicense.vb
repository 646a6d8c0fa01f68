' Stores and checks phone licenses: it builds license key strings, saves license rows and the
' phone ids bound to them, and decides whether a phone may register or unregister. A KeysLicense
' constructor fills shared table names and settings, and every query here, including those in the
' nested Autoprovisioning class, reads those shared fields, so one must be constructed before any
' method runs, and a later construction changes them for all callers. GetJugglerKey is the central
' read: it loads a license row, its phone rows and its parameter string into a JugglerKey and
' deletes older duplicate phone rows from the database. RegPhone, CheckRegisterPhone and
' UnregisterPhone all start from that snapshot, and every quoted string value built into SQL text
' here passes through SqlEscape first.
Imports HelpersAutoprov
Imports HelpersBrileVia.SQL2

Namespace Global.AutoprovLibs.v1
Public Class KeysLicense

  ' HERE ENTER TABLE NAMES, NOT DATABASE NAMES (NO DOT, NO DATABASE NAME)
  Friend Shared _testVersionDays As Integer
  Friend Shared _publicKey As String
  Friend Shared _dbTableLicenseCodes As String
  Friend Shared _dbTableLicenseCodesPhoneIds As String
  Friend Shared _dbTableLicenseCodesParams As String

  ''' <summary>
  ''' Only the nine-argument constructor sets these four; the five-argument one leaves whatever an
  ''' earlier construction stored, or Nothing if none did.
  ''' </summary>
  Friend Shared _dbTableCustomers As String
  Friend Shared _dbTableInvoices As String
  Friend Shared _dbTableInvoiceDetails As String
  Friend Shared _dbTableInvoiceUpdates As String

  ''' <summary>
  ''' Sets the test period, public key and the three license-related table names; the customer and
  ''' invoice table fields are not touched here.
  ''' </summary>
  Public Sub New(ByVal TestVersionDays As Integer, _
                 ByVal PublicKey As String, _
                 ByVal dbTable_LicenseCodes As String, _
                 ByVal dbTable_LicenseCodesPhoneIds As String, _
                 ByVal dbTable_LicenseCodesParams As String)
    _testVersionDays = TestVersionDays
    _publicKey = PublicKey
    _dbTableLicenseCodes = dbTable_LicenseCodes
    _dbTableLicenseCodesPhoneIds = dbTable_LicenseCodesPhoneIds
    _dbTableLicenseCodesParams = dbTable_LicenseCodesParams
  End Sub

  ''' <summary>
  ''' Same as the shorter constructor plus the customer and invoice table names, so it fully
  ''' replaces all nine shared values.
  ''' </summary>
  Public Sub New(ByVal TestVersionDays As Integer, _
                 ByVal PublicKey As String, _
                 ByVal dbTable_LicenseCodes As String, _
                 ByVal dbTable_LicenseCodesPhoneIds As String, _
                 ByVal dbTable_LicenseCodesParams As String, _
                 ByVal dbTable_Customers As String, _
                 ByVal dbTable_Invoices As String, _
                 ByVal dbTable_InvoiceDetails As String, _
                 ByVal dbTable_InvoiceUpdates As String)
    _testVersionDays = TestVersionDays
    _publicKey = PublicKey
    _dbTableLicenseCodes = dbTable_LicenseCodes
    _dbTableLicenseCodesPhoneIds = dbTable_LicenseCodesPhoneIds
    _dbTableLicenseCodesParams = dbTable_LicenseCodesParams
    _dbTableCustomers = dbTable_Customers
    _dbTableInvoices = dbTable_Invoices
    _dbTableInvoiceDetails = dbTable_InvoiceDetails
    _dbTableInvoiceUpdates = dbTable_InvoiceUpdates
  End Sub

  ''' <summary>
  ''' Doubles every backslash and every single quote so the value can sit inside a quoted SQL
  ''' literal, e.g. it's becomes it''s; Nothing is passed through unchanged.
  ''' </summary>
  Private Shared Function SqlEscape(ByVal value As String) As String
    If value Is Nothing Then
      Return value
    End If
    Return value.Replace("\", "\\").Replace("'", "''")
  End Function

  Private Shared Function JugglerKeyExists(ByVal licenseKey As String) As Boolean
    ' True when at least one license row carries this exact key, using the row count from the SQL
    ' helper.
    Return (SELECT_COUNT_FROM_TABLE(_dbTableLicenseCodes, String.Format("LicenseKey='{0}'", SqlEscape(licenseKey))) > 0)
  End Function

  ''' <summary>
  ''' Generates valid license from key defined here...
  ''' </summary>
  ''' <param name="keyDate">Valid license has minimum this date or higher</param>
  Public Function GenerateLicenseKey(ByVal isJuggler As Boolean, ByVal keyDate As Date, ByVal isTrialKey As Boolean) As String
    ' Key layout: two-letter type prefix, trial digit, two-digit year, month as one hex digit,
    ' two-digit day, then 12 random characters, 20 characters in all; a Juggler trial key from
    ' October starts with AA0, the year, then A.
    Dim keyCode As New Text.StringBuilder
    keyCode.Append(IIf(isJuggler = True, "AA", "BA"))
    keyCode.Append(IIf(isTrialKey = True, "0", "1")) ' "0" KEY IS TRIAL
    keyCode.Append(Format(keyDate, "yy"))
    ' Converting the month to hex keeps it to one character: months 1 to 9 stay as digits, 10, 11
    ' and 12 become A, B and C.
    keyCode.Append(CInt(Format(keyDate, "MM")).ToString("X").ToUpper)
    keyCode.Append(Format(keyDate, "dd"))
    ' The random tail comes from the helper with the numeric type, so two keys for the same type
    ' and day differ only in this part.
    keyCode.Append(HelpersBrileVia.Common.GetRandomString(12, HelpersBrileVia.Enums.RamdomType.Numeric))
    Return keyCode.ToString
  End Function

  ''' <summary>
  ''' Writes one phone row for a key under the GUID given by the caller, storing the phone id
  ''' together with its MD5 hash.
  ''' </summary>
  Public Function SaveKeyJugglerPhoneIds(ByVal theGUID As String, _
                                         ByVal licenseKey As String, _
                                         ByVal PhoneId As String, _
                                         ByVal PhoneStatus As Integer, _
                                         ByVal CreatedDate As Date) As Boolean
    Dim fieldValues As New List(Of FieldValue)
    fieldValues.Add(New FieldValue("LicenseKey", licenseKey))
    fieldValues.Add(New FieldValue("PhoneId", PhoneId))
    ' The hash is computed from the phone id here, so callers never supply it and it always
    ' matches the stored PhoneId.
    fieldValues.Add(New FieldValue("MD5", HelpersBrileVia.Crypt.MD5.MD5Hash(PhoneId)))
    fieldValues.Add(New FieldValue("PhoneStatus", PhoneStatus))
    fieldValues.Add(New FieldValue("CreatedDate", CreatedDate))
    Return SaveRow(_dbTableLicenseCodesPhoneIds, fieldValues, "GUID", theGUID, False)
  End Function

  Public Function UnregisterTestPhones(ByVal licenseKey As String) As Boolean
    ' Moves every phone row of this key that has raw status 0 to raw status 1, the same raw values
    ' RegPhone and UnregisterPhoneForceAdd write; the two integers are formatted in, not escaped.
    Dim sql As String = String.Format("UPDATE {0} SET PhoneStatus={1} WHERE LicenseKey='{2}' AND PhoneStatus={3}", _dbTableLicenseCodesPhoneIds, 1, SqlEscape(licenseKey), 0)
    Return ExecuteCommand(sql)
  End Function

  ''' <summary>
  ''' Plain holder for a customer's number, names and company; it has no behaviour beyond the
  ''' constructor copying the four values.
  ''' </summary>
  Public Class ResellerCustomer
    Public CustomerNumber As String
    Public Firstname As String
    Public Lastname As String
    Public Company As String

    Public Sub New(ByVal _customerNumber As String, ByVal _firstname As String, ByVal _lastname As String, ByVal _company As String)
      CustomerNumber = _customerNumber
      Firstname = _firstname
      Lastname = _lastname
      Company = _company
    End Sub
  End Class

  ''' <summary>
  ''' Instance methods here use the Shared table names of the outer KeysLicense, so a KeysLicense
  ''' must have been constructed before any of them is called.
  ''' </summary>
  Public Class Autoprovisioning

    Public Class JugglerKey

      ''' <summary>
      ''' One row of the phone id table as loaded by the JugglerKey constructor; RegPhone and
      ''' UnregisterPhone may change PhoneID in memory after renaming the row.
      ''' </summary>
      Public Class JugglerKeyPhoneID

        Public Property GUID As String
        Public Property LicenseKey As String
        Public Property PhoneID As String
        Public Property PhoneStatus As Enums.PhoneStatus
        Public Property CreatedDate As Date

      End Class

      ''' <summary>
      ''' Returns the column value only when the row's table has that column, converting Boolean
      ''' requests with CBool; the result, or Nothing for a missing column, then goes through
      ''' NotNullValue with the requested type.
      ''' </summary>
      Private Function GetDataFieldValue(ByVal DR As DataRow, ByVal fieldName As String, ByVal objType As Type) As Object
        Dim returnedValue As Object = Nothing
        If DR.Table.Columns.Contains(fieldName) Then
          returnedValue = DR.Item(fieldName)
          If objType Is GetType(Boolean) Then
            returnedValue = CBool(returnedValue)
          End If
        End If
        Return HelpersBrileVia.Common.NotNullValue(returnedValue, objType)
      End Function

      Public Sub New(ByVal _drLicenseCode As DataRow, _
                     ByVal _dtPhoneIds As DataTable, _
                     ByVal _params As String)
        ' ValidUntil must be filled before IsTestKey and LicenseCounter below, because both are
        ' derived from it.
        GUID = GetDataFieldValue(_drLicenseCode, "GUID", GetType(String))
        CustomerGUID = GetDataFieldValue(_drLicenseCode, "CustomerGUID", GetType(String))
        ShopCustomerGUID = GetDataFieldValue(_drLicenseCode, "ShopCustomerGUID", GetType(String))
        ShopInvoiceGUID = GetDataFieldValue(_drLicenseCode, "ShopInvoiceGUID", GetType(String))
        ShopArticleGUID = GetDataFieldValue(_drLicenseCode, "ShopArticleGUID", GetType(String))
        SchemeGUID = GetDataFieldValue(_drLicenseCode, "SchemeGUID", GetType(String))
        BrandID = GetDataFieldValue(_drLicenseCode, "BrandID", GetType(Integer))
        InvoiceNumber = GetDataFieldValue(_drLicenseCode, "InvoiceNumber", GetType(String))
        CustomerNumber = GetDataFieldValue(_drLicenseCode, "CustomerNumber", GetType(String))
        Firstname = GetDataFieldValue(_drLicenseCode, "Firstname", GetType(String))
        Lastname = GetDataFieldValue(_drLicenseCode, "Lastname", GetType(String))
        Company = GetDataFieldValue(_drLicenseCode, "Company", GetType(String))
        ArticleGUID = GetDataFieldValue(_drLicenseCode, "ArticleGUID", GetType(String))
        LicenseKey = GetDataFieldValue(_drLicenseCode, "LicenseKey", GetType(String))
        LicenseCounterOrig = GetDataFieldValue(_drLicenseCode, "LicenseCounter", GetType(Integer))
        Factor = GetDataFieldValue(_drLicenseCode, "Factor", GetType(Integer))
        IsActive = GetDataFieldValue(_drLicenseCode, "IsActive", GetType(Boolean))
        LicenseDate = GetDataFieldValue(_drLicenseCode, "LicenseDate", GetType(Date))
        ValidUntil = GetDataFieldValue(_drLicenseCode, "ValidUntil", GetType(Date))
        CreatedDate = GetDataFieldValue(_drLicenseCode, "CreatedDate", GetType(Date))
        ' Any real expiry date marks the key as a test key even if the IsTestKey column is 0,
        ' since only the 1899 placeholder year means no expiry.
        IsTestKey = (GetDataFieldValue(_drLicenseCode, "IsTestKey", GetType(Boolean)) Or (ValidUntil.Year > 1899))
        ' Keys without an expiry date get their counter multiplied by Factor and rounded up; e.g.
        ' a stored counter of 4 with Factor 2 gives 8 allowed phones, while a key with an expiry
        ' date keeps 4.
        LicenseCounter = IIf(ValidUntil.Year = 1899, Math.Ceiling(LicenseCounterOrig * Factor), LicenseCounterOrig)

        ' PhoneIDs already exists here because the property initializer runs before this
        ' constructor body; each column is read by name and converted implicitly into the typed
        ' properties.
        For Each dr As DataRow In _dtPhoneIds.Rows
          PhoneIDs.Add(New JugglerKeyPhoneID With {.GUID = dr.Item("GUID"), .LicenseKey = dr.Item("LicenseKey"), .PhoneID = dr.Item("PhoneId"), .PhoneStatus = dr.Item("PhoneStatus"), .CreatedDate = dr.Item("CreatedDate")})
        Next

        ' The raw parameter string from the params table is parsed into the AprParam list; a key
        ' with no params row still gets a list from this call.
        Params = HelpersAutoprov.PhoneParams.StringToAprParams(_params, False)
      End Sub

      ' MAIN DATA
      Public Property GUID As String
      Public Property CustomerGUID As String
      Public Property ShopCustomerGUID As String
      Public Property ShopInvoiceGUID As String
      Public Property ShopArticleGUID As String

      Public Property SchemeGUID As String
      Public Property BrandID As Integer
      Public Property InvoiceNumber As String
      Public Property CustomerNumber As String

      Public Property Firstname As String
      Public Property Lastname As String
      Public Property Company As String

      Public Property ArticleGUID As String
      Public Property LicenseKey As String

      ' LICENSE DATA
      Public Property LicenseCounterOrig As Integer
      ''' <summary>
      ''' Effective number of phones the key may hold; CheckRegisterPhone compares the count of
      ''' registered phones against this, not against LicenseCounterOrig.
      ''' </summary>
      Public Property LicenseCounter As Integer
      Public Property Factor As Integer
      Public Property IsActive As Boolean
      Public Property IsTestKey As Boolean
      Public Property LicenseDate As Date
      Public Property ValidUntil As Date
      Public Property CreatedDate As Date

      ' LICENSE ACTIVATIONS
      Public Property PhoneIDs As New List(Of JugglerKeyPhoneID)

      ' PARAMS
      Public Property Params As New List(Of HelpersAutoprov.PhoneParams.AprParam)

      ''' <summary>
      ''' Builds the empty key returned when no license row matches; IsActive stays False, so
      ''' callers such as CheckRegisterPhone treat a missing key as inactive rather than getting
      ''' Nothing.
      ''' </summary>
      Public Sub New()
        GUID = ""
        SchemeGUID = ""
        BrandID = 0
        InvoiceNumber = ""
        CustomerNumber = ""
        Firstname = ""
        Lastname = ""
        Company = ""
        ArticleGUID = ""
        LicenseKey = ""
        LicenseCounter = 0
        IsActive = False
        IsTestKey = False
        ' 31 December 1899 is the placeholder for no date; the constructor above and
        ' CheckRegisterPhone test for year 1899 to recognise it.
        LicenseDate = New Date(1899, 12, 31)
        ValidUntil = New Date(1899, 12, 31)
        CreatedDate = New Date(1899, 12, 31)
        PhoneIDs = New List(Of JugglerKeyPhoneID)
        Params = New List(Of HelpersAutoprov.PhoneParams.AprParam)
      End Sub
    End Class

    ''' <summary>
    ''' Loads the license row for a key, then its phone rows and its params string, and returns a
    ''' default JugglerKey if no row matches, so the result is never Nothing.
    ''' </summary>
    Public Function GetJugglerKey(ByVal licenseKey As String) As JugglerKey
      Dim theJugglerKey As New JugglerKey
      ' ### SELECT FIRST LICENSE KEY MATCHING THE PROVIDED RULES
      Dim drLicenseCode As DataRow = SELECT_ROW_FROM_TABLE(_dbTableLicenseCodes, String.Format("LicenseKey='{0}'", SqlEscape(licenseKey)), True)
      If (drLicenseCode IsNot Nothing) Then
        ' The phone rows are looked up with the key value read back from the row, and the params
        ' row with the row's GUID, not with the caller's input.
        Dim dtPhoneIds As DataTable = SELECT_FROM_TABLE(_dbTableLicenseCodesPhoneIds, String.Format("LicenseKey='{0}'", SqlEscape(Convert.ToString(drLicenseCode.Item("LicenseKey")))), 0)
        Dim params As String = CStr(SELECT_SCALAR_FROM_TABLE(_dbTableLicenseCodesParams, "Params", String.Format("LicenseCodeGUID='{0}'", SqlEscape(Convert.ToString(drLicenseCode.Item("GUID")))), GetType(String)))
        theJugglerKey = New JugglerKey(drLicenseCode, dtPhoneIds, params)
      End If
      ' Runs even for the default key; its empty phone list produces no deletions.
      RemoveDuplicatedPhoneIDs(theJugglerKey)
      Return theJugglerKey
    End Function

    ''' <summary>
    ''' Same as the single-argument overload but also restricts SchemeGUID; with a parent tag the
    ''' key may belong to either scheme, e.g. S1 and P1 give SchemeGUID IN ('S1','P1').
    ''' </summary>
    Public Function GetJugglerKey(ByVal licenseKey As String, ByVal schemeGUID As String, ByVal parentTagStr As String) As JugglerKey
      Dim theJugglerKey As New JugglerKey
      ' ### SELECT FIRST LICENSE KEY MATCHING THE PROVIDED RULES
      Dim sbWhere As New Text.StringBuilder
      sbWhere.AppendFormat("LicenseKey='{0}'", SqlEscape(licenseKey))
      ' In VB, Nothing compares equal to an empty string, so a Nothing parent tag also takes the
      ' exact-scheme branch.
      If (parentTagStr = "") Then
        sbWhere.AppendFormat(" AND SchemeGUID='{0}'", SqlEscape(schemeGUID))
      Else
        sbWhere.AppendFormat(" AND SchemeGUID IN ('{0}','{1}')", SqlEscape(schemeGUID), SqlEscape(parentTagStr))
      End If
      Dim drLicenseCode As DataRow = SELECT_ROW_FROM_TABLE(_dbTableLicenseCodes, sbWhere.ToString, True)
      If (drLicenseCode IsNot Nothing) Then
        Dim dtPhoneIds As DataTable = SELECT_FROM_TABLE(_dbTableLicenseCodesPhoneIds, String.Format("LicenseKey='{0}'", SqlEscape(Convert.ToString(drLicenseCode.Item("LicenseKey")))), 0)
        Dim params As String = CStr(SELECT_SCALAR_FROM_TABLE(_dbTableLicenseCodesParams, "Params", String.Format("LicenseCodeGUID='{0}'", SqlEscape(Convert.ToString(drLicenseCode.Item("GUID")))), GetType(String)))
        theJugglerKey = New JugglerKey(drLicenseCode, dtPhoneIds, params)
      End If
      RemoveDuplicatedPhoneIDs(theJugglerKey)
      Return theJugglerKey
    End Function

    ''' <summary>
    ''' Keeps only the newest row per phone id, deletes the older duplicates from the phone table by
    ''' GUID, and leaves PhoneIDs sorted newest first.
    ''' </summary>
    Private Sub RemoveDuplicatedPhoneIDs(ByRef jugglerKey As JugglerKey)
      Dim finalList As New List(Of JugglerKey.JugglerKeyPhoneID)
      Dim deleteGUIDArray As New ArrayList
      ' OrderByDescending is stable, so rows with equal CreatedDate keep their loaded order and
      ' the earlier loaded one wins.
      For Each jugglerKeyPhoneID As JugglerKey.JugglerKeyPhoneID In jugglerKey.PhoneIDs.OrderByDescending(Function(x) x.CreatedDate)
        ' Example: rows A (phone X, newer), B (phone X, older) and C (phone Y) keep A and C, and
        ' B's GUID is queued for deletion.
        If (finalList.Find(Function(x) (x.PhoneID = jugglerKeyPhoneID.PhoneID)) Is Nothing) Then
          finalList.Add(jugglerKeyPhoneID)
        Else
          deleteGUIDArray.Add(SqlEscape(jugglerKeyPhoneID.GUID))
        End If
      Next
      If (deleteGUIDArray.Count > 0) Then
        Dim sql As String = String.Format("DELETE FROM {0} WHERE GUID IN ({1})",
                                          _dbTableLicenseCodesPhoneIds,
                                          HelpersBrileVia.Common.ArrayToString(deleteGUIDArray, ",", "'", "'"))
        ' The delete result is not checked; the in-memory list is pruned below whether the delete
        ' succeeded or not.
        Dim success As Boolean = ExecuteCommand(sql)
      End If
      jugglerKey.PhoneIDs = finalList
    End Sub

    ''' <summary>
    ''' Registers a phone under a key, following a phone id that changed from licid_left to licid;
    ''' it does no count or status checks itself, those are in CheckRegisterPhone.
    ''' </summary>
    Public Function RegPhone(ByVal licenseKey As String, ByVal licid As String, ByVal licid_left As String) As Boolean
      Dim theJugglerKey As JugglerKey = GetJugglerKey(licenseKey) ' VRACA NAJNOVIJI LICENSE KEY DA SNIMIM SVE PODATKE UZ GLAVNU LICENCU
      Dim dbPhoneID As JugglerKey.JugglerKeyPhoneID = Nothing
      Dim returnedValue As Boolean = False
      '#### FIRST, TRY TO RE-LOCATE THE NEW PHONE_ID PROVIDED FROM CLIENT COMING AS licid
      dbPhoneID = theJugglerKey.PhoneIDs.Find(Function(x) (x.PhoneID = licid))
      ' Only when the new id is absent is the old id tried, and the row is renamed in the database
      ' first and in memory only if that update succeeds.
      If (dbPhoneID Is Nothing) Then
        '#### IF licid IS NOT FOUND, THAN CHECK IF LEFT PART IS AVAILABLE IN DB
        '#### ACTUALLY, CHECK IF THE "OLD" LICENSE PHONE_ID STILL EXISTS
        dbPhoneID = theJugglerKey.PhoneIDs.Find(Function(x) (x.PhoneID = licid_left))
        '#### IF THE OLD PHONE_ID EXITS, UPDATE IT TO THE NEW licid
        If (dbPhoneID IsNot Nothing) Then
          ' If the rename fails, dbPhoneID still points at the old row, so the status update below
          ' is written to that row under its old phone id.
          If (HelpersAutoprov.Queries.Licensing.UpdatePhoneID(dbPhoneID.GUID, licid)) Then
            dbPhoneID.PhoneID = licid
          End If
        End If
      End If
      '#### IF THE PHONE_ID STILL NOT FOUND, CREATE NEW RECORD WITH licid
      Dim fieldValuesJugglerPhoneID As New List(Of FieldValue)
      ' Raw status 0 and the current time are written in both branches below, for a new row and
      ' for an existing one.
      fieldValuesJugglerPhoneID.Add(New FieldValue("PhoneStatus", 0))
      fieldValuesJugglerPhoneID.Add(New FieldValue("LastVersionUpdate", Now))
      ' A blank GUID is treated like a missing row, so a fresh row is inserted; the caller's
      ' licenseKey is used even when the key lookup found no license row.
      If (dbPhoneID Is Nothing) OrElse (dbPhoneID.GUID = "") Then
        Dim phoneIDGUID As String = HelpersBrileVia.Common.NewGUID(32)
        fieldValuesJugglerPhoneID.Add(New FieldValue("GUID", phoneIDGUID))
        fieldValuesJugglerPhoneID.Add(New FieldValue("LicenseKey", licenseKey))
        fieldValuesJugglerPhoneID.Add(New FieldValue("PhoneId", licid))
        fieldValuesJugglerPhoneID.Add(New FieldValue("MD5", HelpersBrileVia.Crypt.MD5.MD5Hash(licid)))
        fieldValuesJugglerPhoneID.Add(New FieldValue("CreatedDate", Now))
        returnedValue = SaveRow(_dbTableLicenseCodesPhoneIds, fieldValuesJugglerPhoneID, "GUID", phoneIDGUID, False)
      Else
        returnedValue = SaveRow(_dbTableLicenseCodesPhoneIds, fieldValuesJugglerPhoneID, "GUID", dbPhoneID.GUID, False)
      End If
      Return returnedValue
    End Function

    ''' <summary>
    ''' Compares two customer numbers after trimming the incoming one and removing a leading 7107-
    ''' from each; e.g. a padded 7107-1234 matches 1234.
    ''' </summary>
    Public Function CustomerNumberMatches(ByVal inCustomerNumber As String, licenseCustomerNumber As String) As Boolean
      inCustomerNumber = Trim(inCustomerNumber)
      ' Comparing with an empty string first keeps a Nothing value from reaching StartsWith;
      ' Replace with start 1 and count 1 removes only that leading occurrence.
      If (inCustomerNumber > "") AndAlso (inCustomerNumber.StartsWith("7107-")) Then
        inCustomerNumber = Replace(inCustomerNumber, "7107-", "", 1, 1)
      End If
      ' The license side is not trimmed, so surrounding spaces in the stored number make the
      ' comparison fail.
      If (licenseCustomerNumber > "") AndAlso (licenseCustomerNumber.StartsWith("7107-")) Then
        licenseCustomerNumber = Replace(licenseCustomerNumber, "7107-", "", 1, 1)
      End If
      Return (inCustomerNumber = licenseCustomerNumber)
    End Function

    ''' <summary>
    ''' Decides, without writing anything, what registering this phone would yield; checks run in
    ''' order: active, not expired, customer match, then phone status and count.
    ''' </summary>
    Public Function CheckRegisterPhone(ByVal customerNumber As String, ByVal licenseKey As String, ByVal phoneId As String, ByVal dontCheckLicenseCount As Boolean) As Enums.ResponseStatus
      Dim returnedStatus As Enums.ResponseStatus = Enums.ResponseStatus.NotSet
      Dim jk As JugglerKey = GetJugglerKey(licenseKey)
      If (Not jk.IsActive) Then
        returnedStatus = Enums.ResponseStatus.License_is_not_active
      ElseIf (jk.ValidUntil.Year > 1899) AndAlso
             (jk.ValidUntil < Now) Then
        ' A key expires only when it has a real expiry date in the past; the 1899 placeholder
        ' means it never expires.
        returnedStatus = Enums.ResponseStatus.License_is_expired
      ElseIf (Not CustomerNumberMatches(customerNumber, jk.CustomerNumber)) Then
        returnedStatus = Enums.ResponseStatus.Customer_does_not_match
      Else
        '#### FIRSTLY COUNT THE NUMBER OF REGISTERED PHONE_IDs AND CHECK IF THE SPECIFIC PHONE_ID HAS BEEN REGISTERED BEFORE
        Dim phoneCount As Integer = 0
        Dim dbPhone As JugglerKey.JugglerKeyPhoneID = Nothing
        ' Counts every registered phone of the key, including the asking phone if it is already
        ' registered, and remembers the row for this phone id.
        For Each jkPhoneID As JugglerKey.JugglerKeyPhoneID In jk.PhoneIDs
          If (jkPhoneID.PhoneStatus = Enums.PhoneStatus.Registered) Then
            phoneCount += 1
          End If
          If (jkPhoneID.PhoneID = phoneId) Then
            dbPhone = jkPhoneID
          End If
        Next
        ' This flag skips every status and count check, so even a banned phone gets the
        ' re-registration result.
        If (dontCheckLicenseCount) Then
          returnedStatus = Enums.ResponseStatus.Phone_reregisteration_succeeded
        ElseIf (dbPhone Is Nothing) Then
          ' A new phone fits only while the registered count is below LicenseCounter; with
          ' LicenseCounter 3 and 3 phones registered, a fourth gets the maximum-reached result.
          If (phoneCount < jk.LicenseCounter) Then
            returnedStatus = Enums.ResponseStatus.Phone_new_registeration_succeeded
          Else
            returnedStatus = Enums.ResponseStatus.Max_number_of_licenses_reached
          End If
        Else
          ' A stored status other than the three named ones leaves the result as NotSet.
          If (dbPhone.PhoneStatus = Enums.PhoneStatus.Registered) Then
            returnedStatus = Enums.ResponseStatus.Phone_already_registered
          ElseIf (dbPhone.PhoneStatus = Enums.PhoneStatus.Banned) Then
            returnedStatus = Enums.ResponseStatus.Phone_banned
          ElseIf (dbPhone.PhoneStatus = Enums.PhoneStatus.Unregistered) Then
            If (phoneCount < jk.LicenseCounter) Then
              returnedStatus = Enums.ResponseStatus.Phone_reregisteration_succeeded
            Else
              returnedStatus = Enums.ResponseStatus.Max_number_of_licenses_reached
            End If
          End If
        End If
      End If
      Return returnedStatus
    End Function

    ''' <summary>
    ''' Forwards all arguments unchanged to the shorter SaveKeyJuggler overload.
    ''' </summary>
    Public Function SetJugglerKey(ByVal customerNumber As String,
                                  ByVal articleGUID As String,
                                  ByVal licenseKey As String,
                                  ByVal licenseCounter As Integer,
                                  ByVal isActive As Boolean,
                                  ByVal licenseDate As Date,
                                  ByVal validUntil As Date,
                                  ByVal isTestKey As Boolean) As Boolean
      Return SaveKeyJuggler(customerNumber,
                            articleGUID,
                            licenseKey,
                            licenseCounter,
                            isActive,
                            licenseDate,
                            validUntil,
                            isTestKey)
    End Function

    ''' <summary>
    ''' Inserts a license row under a freshly generated GUID with Factor fixed at 1.0; the customer,
    ''' invoice and shop columns of the longer overload are not set.
    ''' </summary>
    Public Function SaveKeyJuggler(ByVal customerNumber As String,
                                   ByVal articleGUID As String,
                                   ByVal licenseKey As String,
                                   ByVal licenseCounter As Integer,
                                   ByVal isActive As Boolean,
                                   ByVal licenseDate As Date,
                                   ByVal validUntil As Date,
                                   ByVal isTestKey As Boolean) As Boolean
      Dim fieldValues As New List(Of FieldValue)
      Dim invoiceGUID As String = HelpersBrileVia.Common.NewGUID(32)
      ' An unset expiry date is stored as the 1899 placeholder, which the readers above treat as
      ' no expiry.
      If (validUntil = Date.MinValue) Then
        validUntil = New Date(1899, 12, 31)
      End If
      Dim factor As Double = 1.0
      fieldValues.Add(New FieldValue("CustomerNumber", customerNumber))
      fieldValues.Add(New FieldValue("ArticleGUID", articleGUID))
      fieldValues.Add(New FieldValue("LicenseKey", licenseKey))
      fieldValues.Add(New FieldValue("LicenseCounter", licenseCounter))
      fieldValues.Add(New FieldValue("Factor", factor))
      ' Booleans are stored as 1 or 0, the same form the JugglerKey constructor reads back through
      ' CBool.
      fieldValues.Add(New FieldValue("IsActive", IIf(isActive, 1, 0)))
      fieldValues.Add(New FieldValue("IsTestKey", IIf(isTestKey, 1, 0)))
      fieldValues.Add(New FieldValue("LicenseDate", licenseDate))
      fieldValues.Add(New FieldValue("ValidUntil", validUntil))
      Return SaveRow(_dbTableLicenseCodes, fieldValues, "GUID", invoiceGUID, False)
    End Function

    ''' <summary>
    ''' Looks up a key already issued for the same shop customer, invoice, article, customer number
    ''' and invoice number; customerGUID is not part of the match.
    ''' </summary>
    Public Function GetExistingLicenseKey(ByVal customerGUID As String,
                                           ByVal shopCustomerGUID As String,
                                           ByVal shopInvoiceGUID As String,
                                           ByVal shopArticleGUID As String,
                                           ByVal customerNumber As String,
                                           ByVal invoiceNumber As String) As String
      Dim sb As New Text.StringBuilder
      sb.AppendFormat("SELECT LicenseKey FROM {0}", _dbTableLicenseCodes)
      sb.AppendFormat(" WHERE ShopCustomerGUID='{0}'", SqlEscape(shopCustomerGUID))
      sb.AppendFormat(" AND ShopInvoiceGUID='{0}'", SqlEscape(shopInvoiceGUID))
      sb.AppendFormat(" AND ShopArticleGUID='{0}'", SqlEscape(shopArticleGUID))
      sb.AppendFormat(" AND CustomerNumber='{0}'", SqlEscape(customerNumber))
      sb.AppendFormat(" AND InvoiceNumber='{0}'", SqlEscape(invoiceNumber))
      ' Rows are ordered by CreatedDate ascending, and the value is whatever
      ' SELECT_SCALAR_FROM_TABLE returns for that ordered query.
      sb.Append(" ORDER BY CreatedDate ASC")
      Return CStr(SELECT_SCALAR_FROM_TABLE(sb.ToString, GetType(String)))
    End Function

    ''' <summary>
    ''' Inserts a full license row with shop, scheme, brand and buyer details under a newly
    ''' generated GUID and records the request time.
    ''' </summary>
    Public Function SaveKeyJuggler(ByVal customerGUID As String,
                                   ByVal shopCustomerGUID As String,
                                   ByVal shopInvoiceGUID As String,
                                   ByVal shopArticleGUID As String,
                                   ByVal customerNumber As String,
                                   ByVal invoiceNumber As String,
                                   ByVal schemeGUID As String,
                                   ByVal brandID As Integer,
                                   ByVal licenseKey As String,
                                   ByVal licenseCounter As Integer,
                                   ByVal factor As Double,
                                   ByVal isActive As Boolean,
                                   ByVal licenseDate As Date,
                                   ByVal validUntil As Date,
                                   ByVal isTrialKey As Boolean,
                                   ByVal shopFirstname As String,
                                   ByVal shopLastname As String,
                                   ByVal shopCompany As String,
                                   ByVal shopCustomerNumber2 As String) As Boolean

      Dim fieldValues As New List(Of FieldValue)
      Dim invoiceGUID As String = HelpersBrileVia.Common.NewGUID(32)
      ' Same placeholder rule as the shorter overload, so both save paths store no expiry the same
      ' way.
      If (validUntil = Date.MinValue) Then
        validUntil = New Date(1899, 12, 31)
      End If
      fieldValues.Add(New FieldValue("CustomerGUID", customerGUID))
      fieldValues.Add(New FieldValue("ShopCustomerGUID", shopCustomerGUID))
      fieldValues.Add(New FieldValue("ShopInvoiceGUID", shopInvoiceGUID))
      fieldValues.Add(New FieldValue("ShopArticleGUID", shopArticleGUID))
      fieldValues.Add(New FieldValue("CustomerNumber", customerNumber))
      fieldValues.Add(New FieldValue("InvoiceNumber", invoiceNumber))
      fieldValues.Add(New FieldValue("SchemeGUID", schemeGUID))
      fieldValues.Add(New FieldValue("BrandID", brandID))
      fieldValues.Add(New FieldValue("RequestedOn", Date.Now))
      fieldValues.Add(New FieldValue("LicenseKey", licenseKey))
      fieldValues.Add(New FieldValue("LicenseCounter", licenseCounter))
      ' Unlike the shorter overload, the factor comes from the caller, for example from GetFactor,
      ' and the JugglerKey constructor multiplies it into the counter for keys with no expiry.
      fieldValues.Add(New FieldValue("Factor", factor))
      fieldValues.Add(New FieldValue("IsActive", IIf(isActive, 1, 0)))
      fieldValues.Add(New FieldValue("IsTestKey", IIf(isTrialKey, 1, 0)))
      fieldValues.Add(New FieldValue("LicenseDate", licenseDate))
      fieldValues.Add(New FieldValue("ValidUntil", validUntil))
      fieldValues.Add(New FieldValue("Firstname", shopFirstname))
      fieldValues.Add(New FieldValue("Lastname", shopLastname))
      fieldValues.Add(New FieldValue("Company", shopCompany))
      fieldValues.Add(New FieldValue("CustomerNumber2", shopCustomerNumber2))
      Return SaveRow(_dbTableLicenseCodes, fieldValues, "GUID", invoiceGUID, False)
    End Function

    ''' <summary>
    ''' Unregisters a phone after the same old-to-new phone id rename step as RegPhone; expiry and
    ''' customer number are not checked here, only IsActive.
    ''' </summary>
    Public Function UnregisterPhone(ByVal licenseKey As String, ByVal licid As String, ByVal licid_left As String) As Enums.ResponseStatus
      Dim returnedStatus As Enums.ResponseStatus = Enums.ResponseStatus.NotSet
      Dim jk As JugglerKey = GetJugglerKey(licenseKey)
      If (jk.IsActive) Then
        '#### TOO CHECK IF THE TO_BE_REMOVED PHONEID EXISTS
        Dim jkPhoneID As JugglerKey.JugglerKeyPhoneID = Nothing
        '#### FIRST, SEARCH FOR NEW PHONEID, THEN OLD ONE
        jkPhoneID = jk.PhoneIDs.Find(Function(x) (x.PhoneID = licid))
        If (jkPhoneID Is Nothing) Then
          jkPhoneID = jk.PhoneIDs.Find(Function(x) (x.PhoneID = licid_left))
          If (jkPhoneID IsNot Nothing) Then
            ' The row is renamed to licid only when the database update succeeds; otherwise the
            ' status change below still applies to the old row.
            If (HelpersAutoprov.Queries.Licensing.UpdatePhoneID(jkPhoneID.GUID, licid)) Then
              jkPhoneID.PhoneID = licid
            End If
          End If
        End If
        ' Banned and already unregistered phones are reported without writing; only a registered
        ' phone is changed.
        If (jkPhoneID IsNot Nothing) Then
          If (jkPhoneID.PhoneStatus = Enums.PhoneStatus.Banned) Then
            returnedStatus = Enums.ResponseStatus.Phone_banned
          ElseIf (jkPhoneID.PhoneStatus = Enums.PhoneStatus.Unregistered) Then
            returnedStatus = Enums.ResponseStatus.Phone_already_deregistered

          ElseIf (jkPhoneID.PhoneStatus = Enums.PhoneStatus.Registered) Then
            Dim fieldValuesJugglerPhoneID As New List(Of FieldValue)
            Dim newPhoneStatus As Enums.PhoneStatus = Enums.PhoneStatus.Unregistered
            fieldValuesJugglerPhoneID.Add(New FieldValue("PhoneStatus", CInt(newPhoneStatus)))
            ' If saving the new status fails, the result stays NotSet.
            If (SaveRow(_dbTableLicenseCodesPhoneIds, fieldValuesJugglerPhoneID, "GUID", jkPhoneID.GUID, False)) Then
              returnedStatus = Enums.ResponseStatus.Phone_deregisteration_succeeded
            End If
          End If
        Else
          ' Reached when neither the new nor the old phone id is attached to this key.
          returnedStatus = Enums.ResponseStatus.Phone_license_combination_not_found
        End If
      Else
        returnedStatus = Enums.ResponseStatus.License_is_not_active
      End If
      Return returnedStatus
    End Function

    ''' <summary>
    ''' Inserts a row with raw status 1 for the key and phone without looking up the key or any
    ''' existing phone row; NotSet is returned if the save fails.
    ''' </summary>
    Public Function UnregisterPhoneForceAdd(ByVal licenseKey As String, ByVal phoneId As String) As Enums.ResponseStatus
      Dim returnedStatus As Enums.ResponseStatus = Enums.ResponseStatus.NotSet
      '### FORCE INSERT NEW DEREG KEY
      Dim fieldValues As New List(Of FieldValue)
      fieldValues.Add(New FieldValue("LicenseKey", licenseKey))
      fieldValues.Add(New FieldValue("PhoneId", phoneId))
      fieldValues.Add(New FieldValue("MD5", HelpersBrileVia.Crypt.MD5.MD5Hash(phoneId)))
      fieldValues.Add(New FieldValue("PhoneStatus", 1))
      ' This is the only save here that passes True as the last SaveRow argument, and the row gets
      ' a freshly generated GUID.
      If (SaveRow(_dbTableLicenseCodesPhoneIds, fieldValues, "GUID", HelpersBrileVia.Common.NewGUID(32), True)) Then
        returnedStatus = Enums.ResponseStatus.Phone_deregisteration_succeeded
      End If
      Return returnedStatus
    End Function

    ''' <summary>
    ''' Finds the key a phone is registered under for a given customer number by joining license
    ''' rows to phone rows on LicenseKey.
    ''' </summary>
    Public Function GetLicenseKey(ByVal customerNumber As String, ByVal phoneId As String) As String
      ' Nothing also compares equal to an empty string here, so a missing customer number or phone
      ' id returns an empty string without querying.
      If (customerNumber = "") Or (phoneId = "") Then
        Return ""
      End If
      Dim sb As New Text.StringBuilder
      ' The String array is passed to AppendFormat as its parameter array, so {0} and {1} receive
      ' the license and phone table names.
      Dim table As String() = {_dbTableLicenseCodes, _dbTableLicenseCodesPhoneIds}
      sb.Append("SELECT KJP.LicenseKey")
      sb.AppendFormat(" FROM {0} as KJ, {1} KJP", table)
      sb.AppendFormat(" WHERE KJ.CustomerNumber = '{0}'", SqlEscape(customerNumber))
      sb.Append(" AND KJ.LicenseKey = KJP.LicenseKey")
      sb.Append(" AND LENGTH(KJP.PhoneId)>0")
      sb.AppendFormat(" AND KJP.PhoneId='{0}'", SqlEscape(phoneId))
      ' Phone rows are ordered newest RoboTimeStamp first, and the value is whatever the scalar
      ' helper returns for that ordered query.
      sb.Append(" ORDER BY KJP.RoboTimeStamp DESC")
      Return CStr(SELECT_SCALAR_FROM_TABLE(sb.ToString, GetType(String)))
    End Function

  End Class

  ''' <summary>
  ''' Returns the multiplier for a key's phone counter: 1.0 for test keys, otherwise larger for
  ''' small counters, e.g. 2 gives 2.0, 4 gives 1.5, 10 gives 1.35, 11 gives 1.2 and 25 gives 1.1.
  ''' </summary>
  Public Shared Function GetFactor(ByVal isTestKey As Boolean, ByVal licenseCounter As Integer) As Double
    ' NO DISCOUNT IN TEST PERIOD
    Dim factor As Double = 1.0
    If (Not isTestKey) Then
      ' The tiers are checked from smallest upward, so each counter falls into the first bound it
      ' is below.
      If (licenseCounter < 3) Then
        factor = 2.0
      ElseIf (licenseCounter < 6) Then
        factor = 1.5
      ElseIf (licenseCounter < 11) Then
        factor = 1.35
      ElseIf (licenseCounter < 21) Then
        factor = 1.2
      Else
        factor = 1.1
      End If
    End If
    Return factor
  End Function

End Class
End Namespace
