Imports System.Text

''' <summary>
''' Small shared helpers: GUIDs, null-safe values, list and string conversions, dates in each
''' database's literal form, random strings and input checks.
''' </summary>
Public Class Common

    ''' <summary>A random key of hex digits, length characters long (32 = a GUID without dashes).</summary>
    Public Shared Function NewGUID(length As Integer) As String
        ' The "N" format gives 32 lowercase hex digits per GUID, so the loop appends whole GUIDs
        ' until there are enough and then cuts and uppercases. For length 40, two GUIDs (64
        ' digits) are joined and the first 40 kept; length 0 gives an empty string.
        Dim sb As New StringBuilder
        While sb.Length < length
            sb.Append(Guid.NewGuid.ToString("N"))
        End While
        Return sb.ToString.Substring(0, length).ToUpper
    End Function

    ''' <summary>The value as the given type; Nothing or DBNull gives that type's empty value.</summary>
    Public Shared Function NotNullValue(value As Object, valueType As Type) As Object
        ' The 31 Dec 1899 placeholder for Date is the value FormatDate later shows as empty, so
        ' the two must stay in step. Other value types get their zero value, and other reference
        ' types get Nothing.
        If value Is Nothing OrElse IsDBNull(value) Then
            If valueType Is GetType(String) Then Return ""
            If valueType Is GetType(Date) Then Return New Date(1899, 12, 31)
            If valueType Is GetType(Boolean) Then Return False
            If valueType.IsValueType Then Return Activator.CreateInstance(valueType)
            Return Nothing
        End If
        ' A value already of the wanted type, or any value when Object is wanted, is returned as
        ' it is, without conversion.
        If valueType Is GetType(Object) OrElse valueType.IsInstanceOfType(value) Then Return value
        ' Database flags often arrive as text: "TRUE" in any case or "1" gives True, and any other
        ' text, such as "yes", gives False.
        If valueType Is GetType(Boolean) AndAlso TypeOf value Is String Then Return StringsEqual(value, "true") Or value = "1"
        ' A failed conversion falls back to the type's empty value instead of throwing, so "abc"
        ' asked for as Integer gives 0.
        Try
            Return Convert.ChangeType(value, valueType)
        Catch ex As Exception
            Return NotNullValue(Nothing, valueType)
        End Try
    End Function

    ''' <summary>
    ''' Empty items are dropped and each other item goes through NotNullValue: "5,,x" with "," and
    ''' Integer gives the list 5, 0.
    ''' </summary>
    Public Shared Function StringToArrayList(value As String, separator As String, itemType As Type) As ArrayList
        Dim list As New ArrayList
        If String.IsNullOrEmpty(value) Then Return list
        For Each item As String In Split(value, separator)
            If item <> "" Then list.Add(NotNullValue(item, itemType))
        Next
        Return list
    End Function

    Public Shared Function ArrayToString(list As IEnumerable, separator As String) As String
        Return ArrayToString(list, separator, "", "")
    End Function

    ''' <summary>Joins the items, each between its opening and closing quote: 'a','b'.</summary>
    Public Shared Function ArrayToString(list As IEnumerable, separator As String, openQuote As String, closeQuote As String) As String
        ' A list that is Nothing gives an empty string rather than an error.
        Dim items As New List(Of String)
        If list IsNot Nothing Then
            For Each item As Object In list
                items.Add(openQuote & CStr(item) & closeQuote)
            Next
        End If
        Return String.Join(separator, items)
    End Function

    ''' <summary>
    ''' Nothing counts as "", so StringsEqual(Nothing, "") is True; the comparison is ordinal and
    ''' ignores case.
    ''' </summary>
    Public Shared Function StringsEqual(a As String, b As String) As Boolean
        Return String.Equals(If(a, ""), If(b, ""), StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' An empty or Nothing part is always found, because IndexOf of "" returns 0.
    ''' </summary>
    Public Shared Function StringsContains(value As String, part As String) As Boolean
        Return If(value, "").IndexOf(If(part, ""), StringComparison.OrdinalIgnoreCase) >= 0
    End Function

    ''' <summary>
    ''' The invariant culture keeps the server's regional settings from changing the digits or
    ''' separators in the SQL literal.
    ''' </summary>
    Public Shared Function MySqlDate(value As Date, withTime As Boolean) As String
        Return value.ToString(If(withTime, "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd"), Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>The date as Access writes it between #: MM/dd/yyyy.</summary>
    Public Shared Function OleDbDate(value As Date, withTime As Boolean) As String
        ' The slashes are escaped so they stay "/" in every culture, because an unescaped "/"
        ' would be replaced by the culture's date separator.
        Return value.ToString(If(withTime, "MM\/dd\/yyyy HH:mm:ss", "MM\/dd\/yyyy"), Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>SQLite keeps dates as Julian day numbers.</summary>
    Public Shared Function SQLiteDate(value As Date) As String
        ' The Julian number is written with the invariant culture, so it does not depend on the
        ' server's number format.
        Return Converts.DateToJulian(value).ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

    Public Shared Function FormatDate(value As Date, withTime As Boolean) As String
        ' Both the default Date and NotNullValue's 1899 placeholder show as empty text rather than
        ' as a date.
        If value = Nothing OrElse value.Year = 1899 Then Return ""
        Return value.ToString(If(withTime, "dd.MM.yyyy HH:mm", "dd.MM.yyyy"))
    End Function

    Public Shared Function GetRandomString(length As Integer, randomType As Enums.RamdomType) As String
        Dim chars As String
        Select Case randomType
            Case Enums.RamdomType.Numeric : chars = "0123456789"
            Case Enums.RamdomType.Alpha : chars = "abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ"
            Case Enums.RamdomType.Hexadecimal : chars = "0123456789ABCDEF"
            Case Enums.RamdomType.LowerAlphanumeric : chars = "abcdefghijklmnopqrstuvwxyz0123456789"
            Case Enums.RamdomType.UpperAlphaNumeric : chars = "ABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789"
            Case Enums.RamdomType.LowerAlpha : chars = "abcdefghijklmnopqrstuvwxyz"
            Case Else : chars = "abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789"
        End Select
        ' Each random byte picks one character by modulo: byte 200 with the hex set gives 200 Mod
        ' 16 = 8, so "8". A length of 0 gives an empty array and an empty string.
        Dim bytes(length - 1) As Byte
        Security.Cryptography.RandomNumberGenerator.Create.GetBytes(bytes)
        Dim sb As New StringBuilder
        For Each b As Byte In bytes
            sb.Append(chars(b Mod chars.Length))
        Next
        Return sb.ToString
    End Function

    Public Shared Function CheckInput(value As String, inputType As Enums.CheckInputType) As Boolean
        Dim pattern As String
        Select Case inputType
            ' One decimal part is allowed, after a dot or a comma: "3,5" passes, while "3." and
            ' ".5" fail.
            Case Enums.CheckInputType.numeric : pattern = "^[0-9]+([.,][0-9]+)?$"
            Case Enums.CheckInputType.intNumber, Enums.CheckInputType.licid : pattern = "^[0-9]+(-[0-9]+)*$" ' phone ids: 123 or 123-0007
            Case Enums.CheckInputType.alphaNumeric : pattern = "^[a-zA-Z0-9]+$"
            Case Enums.CheckInputType.lowerAlphaNumeric : pattern = "^[a-z0-9]+$"
            Case Enums.CheckInputType.upperAlphaNumeric : pattern = "^[A-Z0-9]+$"
            ' The address needs exactly one "@", no whitespace and a dot somewhere after the "@".
            Case Enums.CheckInputType.email : pattern = "^[^@\s]+@[^@\s]+\.[^@\s]+$"
            Case Enums.CheckInputType.phone : pattern = "^\+?[0-9 ()/-]+$"
            ' Any other type accepts any non-empty text without whitespace. Every pattern needs at
            ' least one character, so Nothing or "" fails them all.
            Case Else : pattern = "^\S+$"
        End Select
        Return Text.RegularExpressions.Regex.IsMatch(If(value, ""), pattern)
    End Function

End Class
