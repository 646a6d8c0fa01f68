' Turns pipe-separated name=value strings into AprParam lists, merges three such levels and
' serializes the result back. Lookups and updates match names case-insensitively and use the first
' matching entry. A special "\SkipList" param holds a "::"-separated list of name=VALUE entries.
' SetAprSkipValue parses that list into AprSkipParam objects, changes or adds one entry and writes
' the list back. GetDbAprParams is the entry point: it takes strings or DataRows and goes through
' MergeParams, which parses each string with StringToAprParams.
Imports System.Text

Public Class PhoneParams
    Public Class AprParam
        Public Name As String
        Public Value As String

        Sub New(_name As String, _value As String)
            Name = _name
            Value = _value
            ' Name > "" is false for both "" and Nothing, so those skip the trim. Only one
            ' trailing "=" is removed, e.g. "vol==" becomes "vol=".
            If Name > "" AndAlso Name.EndsWith("=") Then
                Name = Name.Substring(0, Name.Length - 1)
            End If
        End Sub

    End Class

    Public Class AprSkipParam
        Public Name As String
        Public SkipValueString As String
        Public SkipValueType As Enums.SkipListValue

        Sub New(_name As String, _value As String)
            Name = _name
            If Name > "" AndAlso Name.EndsWith("=") Then
                Name = Name.Substring(0, Name.Length - 1)
            End If

            SkipValueString = _value
            ' The value is matched case-insensitively against the enum names. An empty or
            ' unmatched value leaves SkipValueType at the enum's default value, while
            ' SkipValueString keeps the raw text.
            If SkipValueString > "" Then
                For Each item In [Enum].GetValues(GetType(Enums.SkipListValue))
                    If SkipValueString.ToUpper = [Enum].GetName(GetType(Enums.SkipListValue), item).ToUpper Then
                        SkipValueType = CType(item, Enums.SkipListValue)
                        Exit For
                    End If
                Next
            End If
        End Sub

    End Class

    ''' <summary>
    '''     Gets merged params from three param strings
    ''' </summary>
    Public Shared Function GetDbAprParams(params01 As String, params02 As String, params03 As String) As List(Of AprParam)
        Return MergeParams(params01, params02, params03)
    End Function

    Public Shared Function GetDbAprParams(ByVal drParams01 As DataRow, drParams02 As DataRow, drParams03 As DataRow) As List(Of AprParam)
        '----- init data rows for validity check
        Dim params01 As String = ""
        Dim params02 As String = ""
        Dim params03 As String = ""

        ' A missing row counts as an empty string, so passing only the first row gives that row's
        ' params unchanged by any override.
        If Not drParams01 Is Nothing Then params01 = drParams01.Item("params")
        If Not drParams02 Is Nothing Then params02 = drParams02.Item("params")
        If Not drParams03 Is Nothing Then params03 = drParams03.Item("params")

        Return MergeParams(params01, params02, params03)
    End Function

    ''' <summary>
    '''     Deserializes strParams
    ''' </summary>
    Public Shared Function StringToAprParams(strParams As String, Optional isGroupParams As Boolean = False) As List(Of AprParam)
        Dim AprParams As New List(Of AprParam)

        ' Params.GetCleanParams runs before splitting and receives isGroupParams.
        strParams = Params.GetCleanParams(strParams, isGroupParams)

        For Each nameValuePair As String In Split(strParams, "|")
            ' Entries with no "=" or that start with ";" are dropped. The name is the text before
            ' the first "=" and the value is everything after it. For example, a cleaned
            ' "a=1|;b=2|c=x=y|d" gives a="1" and c="x=y".
            If nameValuePair > "" AndAlso (nameValuePair.IndexOf("=") > -1 And Not nameValuePair.StartsWith(";")) Then
                Dim paramName As String = nameValuePair.Substring(0, nameValuePair.IndexOf("="))
                Dim paramValue As String = nameValuePair.Substring(nameValuePair.IndexOf("=") + 1)
                AprParams.Add(New AprParam(paramName, paramValue))
            End If
        Next

        Return AprParams
    End Function

    Public Shared Function MergeParams(params01 As String, params02 As String, params03 As String) As List(Of AprParam)
        ' Each string is parsed with isGroupParams left False.
        Dim aprParams01 As List(Of AprParam) = StringToAprParams(params01)
        Dim aprParams02 As List(Of AprParam) = StringToAprParams(params02)
        Dim aprParams03 As List(Of AprParam) = StringToAprParams(params03)

        Return MergeParams(aprParams01, aprParams02, aprParams03)
    End Function

    Public Shared Function MergeParams(aprParams01 As List(Of AprParam), aprParams02 As List(Of AprParam), aprParams03 As List(Of AprParam)) As List(Of AprParam)

        'needs aprParams01 to aprParams02, aprParams02 to aprParams03
        Dim mergedParams As New List(Of AprParam)

        ' Names from the first list come first, in their order. Each takes its value from the
        ' third list if present, else from the second, else keeps its own. For example, 01
        ' "a=1|b=2", 02 "b=5|c=6" and 03 "a=9|d=4" merge to a=9, b=5, d=4, c=6.
        For Each baseAprParam As AprParam In aprParams01
            Dim aprParamValue As String = baseAprParam.Value
            Dim aprParamNewOverride As AprParam = GetAprParam(aprParams03, baseAprParam.Name)
            Dim aprParamOldOverRide As AprParam = GetAprParam(aprParams02, baseAprParam.Name)
            If Not aprParamNewOverride Is Nothing Then
                aprParamValue = aprParamNewOverride.Value
            ElseIf Not aprParamOldOverRide Is Nothing Then
                aprParamValue = aprParamOldOverRide.Value
            End If
            mergedParams.Add(New AprParam(baseAprParam.Name, aprParamValue))
        Next

        ' Names missing from the first list are appended, third-list entries before second-list
        ' ones. They are the same instances, not copies, so later edits through the merged list
        ' also change the source lists.
        For Each newAprParam As AprParam In aprParams03
            If GetAprParam(mergedParams, newAprParam.Name) Is Nothing Then mergedParams.Add(newAprParam)
        Next

        For Each oldAprParam As AprParam In aprParams02
            If GetAprParam(mergedParams, oldAprParam.Name) Is Nothing Then mergedParams.Add(oldAprParam)
        Next

        Return mergedParams
    End Function

    Friend Shared Function GetAprParam(ByVal aprParams As List(Of AprParam), ByVal paramName As String) As AprParam
        Dim foundAprParam As AprParam = Nothing

        For Each xAprParam As AprParam In aprParams
            ' Entries with an empty or Nothing name never match. The first match wins and Nothing
            ' is returned if none matches.
            If xAprParam.Name > "" AndAlso xAprParam.Name.ToLower = paramName.ToLower Then
                foundAprParam = xAprParam
                Exit For
            End If
        Next

        Return foundAprParam
    End Function

    Shared Function GetAprParamValue(ByVal aprParams As List(Of AprParam), ByVal paramName As String) As String
        ' A missing name and an empty value both return "".
        Dim aprParamValue As String = ""

        For Each xAprParam As AprParam In aprParams
            If xAprParam.Name > "" AndAlso xAprParam.Name.ToLower = paramName.ToLower Then
                aprParamValue = xAprParam.Value
                Exit For
            End If
        Next

        Return aprParamValue
    End Function

    Shared Sub SetAprParamValue(ByRef aprParams As List(Of AprParam), ByVal paramName As String, ByVal paramValue As String)
        Dim isSetValue As Boolean = False

        For Each xAprParam As AprParam In aprParams
            If xAprParam.Name > "" AndAlso xAprParam.Name.ToLower = paramName.ToLower Then
                xAprParam.Value = paramValue
                isSetValue = True
                Exit For
            End If
        Next

        ' An unmatched name is appended at the end of the list.
        If Not isSetValue Then aprParams.Add(New AprParam(paramName, paramValue))

    End Sub

    ''' <summary>
    '''     Serializes a list of AprList as name_value(key=value|key=value) - 22:34 2014-01-26(added code to edit output to avoid empty params)
    ''' </summary>
    Shared Function SerializeAprParams(ByVal aprParams As List(Of AprParam)) As String
        Dim paramsSb As New StringBuilder

        For Each xAprParam As AprParam In aprParams
            paramsSb.AppendFormat("{0}={1}{2}", xAprParam.Name, xAprParam.Value, "|")
        Next

        ' Drops the last "|", so an empty list gives "" and [a=1, b=2] gives "a=1|b=2".
        If paramsSb.Length > 0 Then paramsSb.Remove(paramsSb.Length - "|".Length, "|".Length)
        Return paramsSb.ToString
    End Function

    Friend Shared Function StringToAprSkipParams(SkipListValue As String) As List(Of AprSkipParam)
        Dim aprSkipParams As New List(Of AprSkipParam)

        ' Unlike StringToAprParams, entries starting with ";" are kept here.
        For Each nameValuePair As String In Split(SkipListValue, "::")
            If nameValuePair > "" AndAlso nameValuePair.IndexOf("=") > -1 Then
                Dim paramName As String = nameValuePair.Substring(0, nameValuePair.IndexOf("="))
                Dim paramValue As String = nameValuePair.Substring(nameValuePair.IndexOf("=") + 1)
                aprSkipParams.Add(New AprSkipParam(paramName, paramValue))
            End If
        Next

        Return aprSkipParams
    End Function

    Shared Sub SetAprSkipValue(ByRef aprParams As List(Of AprParam), ByVal paramName As String, skipValue As Enums.SkipListValue)
        ' NotSet leaves the params untouched.
        If skipValue = Enums.SkipListValue.NotSet Then Exit Sub

        ' A missing "\SkipList" reads as "", which yields an empty list.
        Dim aprSkipParams As List(Of AprSkipParam) = StringToAprSkipParams(GetAprParamValue(aprParams, "\SkipList"))
        Dim skipListParams As New StringBuilder
        Dim isSetValue As Boolean = False
        For Each xAprSkipParam As AprSkipParam In aprSkipParams
            ' There is no Exit For, so every entry with this name is updated.
            If xAprSkipParam.Name > "" AndAlso xAprSkipParam.Name.ToLower = paramName.ToLower Then
                xAprSkipParam.SkipValueString = [Enum].GetName(GetType(Enums.SkipListValue), skipValue).ToUpper
                xAprSkipParam.SkipValueType = skipValue
                isSetValue = True
            End If
            ' Untouched entries are written back with their raw SkipValueString text and original
            ' name casing.
            skipListParams.AppendFormat("{0}={1}{2}", xAprSkipParam.Name, xAprSkipParam.SkipValueString, "::")
        Next
        ' For example, "a=x" with paramName "b" gives "a=x::b=" followed by the upper-cased enum
        ' name.
        If Not isSetValue Then skipListParams.AppendFormat("{0}={1}{2}", paramName, [Enum].GetName(GetType(Enums.SkipListValue), skipValue).ToUpper, "::")

        If skipListParams.Length > 0 Then skipListParams.Remove(skipListParams.Length - "::".Length, "::".Length)
        ' This stores the rebuilt string, adding a "\SkipList" param if none existed.
        SetAprParamValue(aprParams, "\SkipList", skipListParams.ToString)
    End Sub

End Class
