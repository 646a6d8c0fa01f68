' Holds parameter lists built from name=value pairs and looks entries up by name through
' Common.StringsEqual. AprParams keeps editable Params and Skips lists, with get, set and
' boolean-test helpers. PhoneParams parses raw text lines into AprParam and AprSkipParam entries.
' Nothing here creates the lists, so callers must assign them before any lookup; a list left as
' Nothing makes Find throw.
Imports HelpersBrileVia
Imports Enums = HelpersAutoprov.Enums

Public Class AprParams

    Public Class Param
        Public Property Name As String
        Public Property Value As String
    End Class

    Public Class Skip
        Public Property Name As String
        Public Property Value As String
    End Class

    Public Property Params As List(Of Param)

    Public Property Skips As List(Of Skip)

    ''' <summary>
    ''' Find returns the first name match. A missing name yields "", and a found entry whose Value
    ''' is Nothing yields Nothing.
    ''' </summary>
    Public Function GetParamValue(paramName As String) As String
        Dim p As Param = Params.Find(Function(x As Param) Common.StringsEqual(x.Name, paramName))
        If p IsNot Nothing Then Return p.Value
        Return ""
    End Function

    Public Function ParamValueIsTrue(paramName As String) As Boolean
        Dim p As Param = Params.Find(Function(x As Param) Common.StringsEqual(x.Name, paramName))
        ' Only "1" or a StringsEqual match of "true" counts as true. For example, "yes", "0" or a
        ' missing name all give False.
        If p IsNot Nothing Then Return p.Value = "1" Or Common.StringsEqual(p.Value, "true")
        Return False
    End Function

    ''' <summary>
    ''' Unlike SetSkipValue, this never adds an entry: an unknown name is silently ignored.
    ''' </summary>
    Public Sub SetParamValue(paramName As String, value As String)
        Dim p As Param = Params.Find(Function(x As Param) Common.StringsEqual(x.Name, paramName))
        If p IsNot Nothing Then p.Value = value
    End Sub

    ''' <summary>
    ''' Updates the first matching skip. If none matches, a new one is appended only when forceAdd
    ''' is True.
    ''' </summary>
    Public Sub SetSkipValue(paramName As String, value As String, forceAdd As Boolean)
        Dim s As Skip = Skips.Find(Function(x As Skip) Common.StringsEqual(x.Name, paramName))
        If s IsNot Nothing Then
            s.Value = value
        ElseIf forceAdd Then
            Skips.Add(New Skip With {.Name = paramName, .Value = value})
        End If
    End Sub

End Class

Public Class PhoneParams

    Public Class AprParam

        Public Property Name As String
        Public Property Value As String

        Public Sub New(dbParamLine As String)

            ' In VB a Nothing string compares as "", so both Nothing and "" leave Name and Value
            ' as Nothing.
            If dbParamLine > "" Then
                If dbParamLine.IndexOf("=") > -1 Then
                    ' The line is split at the first "=", so "a=b=c" gives Name "a" and Value
                    ' "b=c". A line with no "=" becomes a Name with Value Nothing.
                    Name = dbParamLine.Substring(0, dbParamLine.IndexOf("="))
                    Value = dbParamLine.Substring(dbParamLine.IndexOf("=") + 1)
                Else
                    Name = dbParamLine
                End If
            End If

        End Sub

    End Class

    Public Class AprSkipParam

        Public Property Name As String
        Public Property SkipValueString As String
        Public Property SkipValueType As Enums.SkipListValue

        Public Sub New(dbParamSkipLine As String)

            If dbParamSkipLine > "" Then
                If dbParamSkipLine.IndexOf("=") > -1 Then
                    Name = dbParamSkipLine.Substring(0, dbParamSkipLine.IndexOf("="))
                    Dim skipValue As String = dbParamSkipLine.Substring(dbParamSkipLine.IndexOf("=") + 1)
                    ' Parsing ignores case, and the stored string is the enum member's own name in
                    ' upper case. If parsing fails, SkipValueType is left at the enum's default
                    ' and SkipValueString stays Nothing. A line with no "=" sets nothing at all.
                    If [Enum].TryParse(skipValue, True, SkipValueType) Then
                        SkipValueString = [Enum].GetName(GetType(Enums.SkipListValue), SkipValueType).ToUpper()
                    End If
                End If
            End If

        End Sub

    End Class

    Public Property AprParams As List(Of AprParam)

    Public Property AprSkipParams As List(Of AprSkipParam)

    ''' <summary>
    ''' Works the same way as AprParams.GetParamValue: first match by name, "" when absent.
    ''' </summary>
    Public Function GetParamValue(paramName As String) As String
        Dim p As PhoneParams.AprParam = Me.AprParams.Find(Function(x As PhoneParams.AprParam) Common.StringsEqual(x.Name, paramName))
        If p IsNot Nothing Then Return p.Value
        Return ""
    End Function

End Class
