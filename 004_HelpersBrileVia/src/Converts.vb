''' <summary>
''' Gathers stand-alone conversions that share no state: whole millimetres to other units, dates to
''' Unix seconds and to Julian day numbers and back, checks and base changes for binary, decimal and
''' hex strings, enums to a DataTable or an extension list, language tags to Enums.Language, and
''' lenient date-string parsing. Several report failure through a return value instead of an
''' exception. Hex2Dec and Bin2Dec return -1, and JulianToDate on 0 and StringToDate return a fixed
''' fallback date.
''' </summary>
Public Class Converts

    Public Enum StringValidation
        Bin = 0
        Dec = 1
        Hex = 2
    End Enum

    Public Shared Function MilimeterToDidot(ByVal size As Integer) As Integer
        ' Integer in and out, so the product is rounded with Math.Round's default to-even rule; 3
        ' mm gives exactly 8.
        Return CInt(Math.Round(size * 2.6666666666666665, 0))
    End Function

    Public Shared Function MilimeterToPikaDot(ByVal size As Integer) As Integer
        Return CInt(Math.Round(size * 2.8490028490028494, 0))
    End Function

    Public Shared Function MilimeterToInch(ByVal size As Integer) As Integer
        ' Small sizes round to 0: 10 mm gives about 0.39, so 0.
        Return CInt(Math.Round(size * 0.03937007874015748, 0))
    End Function

    Public Shared Function DateToUnixTimestamp(ByVal inDate As DateTime) As Integer
        ' The input is turned into UTC before it is measured from the epoch. A Utc Kind stays as
        ' it is; Local and Unspecified are read as this machine's local time.
        inDate = inDate.ToUniversalTime()
        Dim sTime As New DateTime(1970, 1, 1, 0, 0, 0, 0)
        ' TotalSeconds is a Double; the implicit narrowing to Integer rounds to whole seconds with
        ' halves to even, so 90.5 becomes 90. DateTime subtraction ignores Kind, so only the UTC
        ' conversion above decides the offset.
        Dim iUnixTimestamp As Integer = (inDate - sTime).TotalSeconds
        Return iUnixTimestamp
    End Function

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '
    ' Diese Function konvertiert das eingegebene Datum in ein Julian Datum
    '
    ' Input:    Datum im Date Format
    ' Output:   Julian Datum im Double Format
    ' Demo:     Output = Msgbox(DateToJulian(Date))
    '
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    Public Shared Function DateToJulian(inDate As Date) As Double
        Dim cc As Double
        Dim dD As Double
        Dim Jahr As Double
        Dim Monat As Double

        ' Milliseconds and Kind are ignored. A time of 06:00 gives 21600 / 86400 = 0.25 of a day.
        Dim dayFraction As Double = (inDate.Hour * 60 * 60 + inDate.Minute * 60 + inDate.Second) / 86400
        dD = inDate.Day + dayFraction

        Monat = inDate.Month
        Jahr = inDate.Year

        ' January and February count as months 13 and 14 of the year before, so the leap day falls
        ' at the end of the counted year.
        If Monat < 3 Then
            Monat = Monat + 12
            Jahr = Jahr - 1
        End If

        cc = 2 - Math.Floor(Jahr / 100) + Math.Floor(Jahr / 400)
        ' cc is the Gregorian century correction, and the 1524.5 offset makes Julian days start at
        ' noon, so midnight ends in .5. Trace with counted year 1999, month 13 and day 1.0: cc = 2
        ' - 19 + 4 = -13, then 2452653 + 428 + 1 - 13 - 1524.5 = 2451544.5.
        Return Math.Floor(1461 * (Jahr + 4716) / 4) + Math.Floor(153 * (Monat + 1) / 5) + dD + cc - 1524.5
    End Function

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '
    ' Diese Function konvertiert das Eingegebene Julian Datum ins Datum
    '
    ' Input:    Datum im Julian-Double Format
    ' Output:   Datum im Datum Format
    ' Demo:     Output = Msgbox(JulianToDate(2455029.8694444))
    '
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    Public Shared Function JulianToDate(inJulian As Double) As Date
        ' Only an exact 0 takes this branch, and the algorithm below is skipped.
        If (inJulian = 0) Then
            Return New DateTime(1899, 12, 31)
        Else
            Dim Julian As Double
            Dim Gregorianisch As Double
            Dim DayDuration As Double
            Dim inter As Double
            Dim JulianGregorianDays As Double
            Dim JulianGregorianCenturies As Double
            Dim JulianGregorianCenturyDays As Double
            Dim Counter As Double
            Dim GregorianYear As Double
            Dim GregorianMonthDays As Double
            Dim GregorianMonth As Double
            Dim GregorianYearOffset As Double
            Dim GregorianMonths As Double

            Julian = inJulian

            ' Adding 0.5 before flooring moves the noon day start to midnight, so inter is the day
            ' number of the calendar date.
            inter = Math.Floor(Julian + 0.5)
            JulianGregorianDays = inter + 68569

            JulianGregorianCenturies = Math.Floor(4 * JulianGregorianDays / 146097)
            JulianGregorianCenturyDays = JulianGregorianDays - Math.Floor((146097 * JulianGregorianCenturies + 3) / 4)

            Counter = Math.Floor(4000 * (JulianGregorianCenturyDays + 1) / 1461001)
            GregorianYear = JulianGregorianCenturyDays - Math.Floor(1461 * Counter / 4) + 31
            GregorianMonths = Math.Floor(80 * GregorianYear / 2447)
            GregorianMonthDays = GregorianYear - Math.Floor(2447 * GregorianMonths / 80)
            GregorianYearOffset = Math.Floor(GregorianMonths / 11)
            GregorianMonth = GregorianMonths + 2 - 12 * GregorianYearOffset
            ' Julian is reused here as the calendar year. For 2451544.5 the steps give centuries
            ' 68, Counter 99 and offset 1, so the year is 100 * 19 + 99 + 1 = 2000 with month 1
            ' and day 1, inverting the DateToJulian trace.
            Julian = 100 * (JulianGregorianCenturies - 49) + Counter + GregorianYearOffset
            ' Day of month plus time of day. The fraction is split off and added back as days
            ' after DateSerial, so an input ending in .0 lands at 12:00.
            Gregorianisch = GregorianMonthDays + inJulian - inter + 0.5
            DayDuration = Gregorianisch - Math.Floor(Gregorianisch)
            Gregorianisch = Gregorianisch - DayDuration
            JulianToDate = DateSerial(CInt(Julian), CInt(GregorianMonth), CInt(Gregorianisch))
            JulianToDate = JulianToDate.AddDays(DayDuration)
            Return JulianToDate
        End If
    End Function

    '' ***************************************************
    ''' <summary>
    ''' Prüft einen String ab, ob er nur gültige Zeichen enthält (Bin: 0..1, Dec: 0..9, Hex: 0..9, a..f)
    ''' </summary>
    ''' <param name="inString">inString = String der geprüft werden soll</param>
    ''' <param name="validationType">validationType = Art der gültigen Zeichen</param>
    ''' <returns>Gibt True zurück, wenn der String nur gültige Zeichen enthält sonst False</returns>
    Public Shared Function StringContainsValidChars(ByVal inString As String, ByVal validationType As StringValidation) As Boolean
        Dim validCharString As String = ""

        ' An unknown StringValidation value leaves the list empty, so any non-empty string fails.
        ' An empty inString passes for every type because the loop never runs.
        Select Case validationType
            Case StringValidation.Bin
                validCharString = "01"
                Exit Select
            Case StringValidation.Dec
                validCharString = "0123456789"
                Exit Select
            Case StringValidation.Hex
                validCharString = "0123456789abcdefABCDEF"
                Exit Select
        End Select

        Dim validChars As Char() = validCharString.ToCharArray()
        Dim testChars As Char() = inString.ToCharArray()

        For index As Integer = 0 To testChars.Length - 1
            If (Array.IndexOf(validChars, testChars(index)) < 0) Then
                Return False 'enthält andere Zeichen
            End If
        Next
        Return True 'enthält nur Zeichen aus der validChars Liste
    End Function

    Public Shared Function Hex2Dec(ByVal hex As String) As Int64
        ' The empty check matters because StringContainsValidChars accepts an empty string.
        ' Convert.ToInt64 reads 16 hex digits as two's complement, so a value with its top bit set
        ' comes back negative, and longer input throws OverflowException.
        If hex <> "" AndAlso StringContainsValidChars(hex, StringValidation.Hex) Then
            Return Convert.ToInt64(hex, 16)
        Else
            Return -1
        End If
    End Function

    Public Shared Function Bin2Dec(ByVal bin As String) As Integer
        If StringContainsValidChars(bin, StringValidation.Bin) Then
            Dim result As Integer = 0
            For i As Integer = 0 To bin.Length - 1
                ' There is no empty check here, so an empty string returns 0. Each digit shifts
                ' the total one bit left and adds itself: "101" gives 1, 2, then 5.
                result = (result << 1) + Int32.Parse(bin.Substring(i, 1))
            Next
            Return result
        Else
            Return -1
        End If
    End Function

    Public Shared Function Dec2Bin(ByVal dec As Integer) As String
        ' Negative input comes out as 32-bit two's complement, so -1 gives thirty-two 1s.
        Return Convert.ToString(dec, 2)
    End Function

    ''' <summary>
    ''' inEnum must be an enum Type, and GetValues is sorted so rows follow ascending value. A
    ''' member named notset in any case is dropped unless addNotSet is True, and when kept its name
    ''' column is empty. Values pass through CInt, so they must fit in Integer.
    ''' </summary>
    Public Shared Function EnumToDataTable(ByVal inEnum As Object, ByVal addNotSet As Boolean) As DataTable
        Dim result As New DataTable
        result.Columns.Add(New DataColumn("value", GetType(Integer)))
        result.Columns.Add(New DataColumn("name", GetType(String)))

        Dim enumValues As Array = [Enum].GetValues(CType(inEnum, Type))
        Array.Sort(enumValues)

        Dim name As String
        Dim enumValue As Integer
        For Each item As Object In enumValues
            enumValue = CInt(item)
            name = [Enum].GetName(CType(inEnum, Type), enumValue)
            If addNotSet = True Or name.ToLower <> "notset" Then
                Dim rw As DataRow = result.NewRow
                If name.ToLower = "notset" Then name = ""
                rw.Item("value") = enumValue
                rw.Item("name") = name
                result.Rows.Add(rw)
            End If
        Next
        Return result
    End Function

    Public Shared Function EnumToFileExtensions(ByVal inEnum As Object) As String()
        Dim names As String() = [Enum].GetNames(CType(inEnum, Type))
        Dim result As String() = New String(names.Length - 1) {}
        For i As Integer = 0 To names.Length - 1
            result(i) = String.Format(".{0}", names(i))
        Next
        Return result
    End Function

    Public Shared Function LanguageStringToCode(ByVal lang As String) As Enums.Language
        Dim result As Enums.Language = Enums.Language.eng
        ' Matching ignores case, and unmatched text, including an empty string, falls back to eng,
        ' while Nothing throws on ToLower.
        Select Case lang.ToLower
            Case "de", "deu", "ger"
                result = Enums.Language.deu
                Exit Select
            Case "fr", "fra"
                result = Enums.Language.fra
                Exit Select
        End Select
        Return result
    End Function

    Public Class [Date]
        ''' <summary>
        ''' Takes a date with an optional time, joined by T or a space, with date fields split by /,
        ''' . or -. A four-character first field means year-month-day and anything else
        ''' day-month-year, so first field 03 and second 04 give day 3, month 4. Fields are assigned
        ''' as strings to Integer variables. Non-numeric text, a missing field or an invalid date
        ''' therefore throws into the Catch, and the fallback result is returned unchanged.
        ''' </summary>
        Public Shared Function StringToDate(ByVal str As String) As DateTime
            Dim result As New DateTime(1899, 12, 31)
            Dim year As Integer = 1899
            Dim month As Integer = 12
            Dim day As Integer = 31

            Dim hours As Integer = 0
            Dim minutes As Integer = 0
            Dim seconds As Integer = 0

            Try
                Dim spliter As String = (IIf(str.Contains("T"), "T", " "))
                Dim dateParts As String() = Split(str, spliter)
                Dim separator As String = IIf(dateParts(0).Contains("/"), "/", IIf(dateParts(0).Contains("."), ".", "-"))
                Dim parts As String() = Split(dateParts(0), separator)
                If parts(0).Length = 4 Then
                    year = parts(0)
                    month = parts(1)
                    day = parts(2)
                Else
                    year = parts(2)
                    month = parts(1)
                    day = parts(0)
                End If
                If dateParts.Length > 1 Then
                    ' Once a time part exists, hours and minutes are both required; a lone hour
                    ' throws at timeParts(1).
                    Dim timeParts As String() = Split(dateParts(1), ":")
                    hours = timeParts(0)
                    minutes = timeParts(1)
                    ' Fractional seconds are cut off, not rounded. A time without seconds keeps 0.
                    If timeParts.Length > 2 AndAlso timeParts(2).Contains(".") Then
                        timeParts(2) = timeParts(2).Substring(0, timeParts(2).IndexOf("."))
                    End If
                    If timeParts.Length > 2 Then seconds = timeParts(2)
                End If
                result = New DateTime(year, month, day, hours, minutes, seconds)
            Catch ex As Exception

            End Try

            Return result
        End Function
    End Class
End Class
