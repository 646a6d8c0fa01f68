''' <summary>
''' Params are stored as "name=value" lines; cleaned, they are "name=value" entries joined by "|".
''' </summary>
Public Class Params

    ''' <summary>
    ''' What separates the entries of a params string: a line break (stored params; 006 calls it
    ''' newLine) or the "|" of cleaned params.
    ''' </summary>
    Public Enum paramsListDelimiter
        LineBreak
        ParamsSeparator
        newLine = LineBreak
    End Enum

    Private Const ParamsSeparatorString As String = "|"

    ''' <summary>
    ''' Turns stored params (lines, CR LF or LF) into "|"-joined entries, leaving out empty lines.
    ''' Group params are stored the same way, so isGroupParams changes nothing here.
    ''' </summary>
    Public Shared Function GetCleanParams(ByVal params As String, ByVal isGroupParams As Boolean) As String
        Dim entries As New List(Of String)
        For Each line As String In Split(Replace(If(params, ""), vbCr, ""), vbLf)
            If line.Trim > "" Then entries.Add(line.Trim)
        Next
        Return String.Join(ParamsSeparatorString, entries)
    End Function

    ''' <summary>
    ''' The value of the first entry named paramName (the name compared without case), or "".
    ''' </summary>
    Public Shared Function GetParamValue(ByVal params As String, ByVal paramName As String, ByVal delimiter As paramsListDelimiter) As String
        Dim entries As String()
        If delimiter = paramsListDelimiter.ParamsSeparator Then
            entries = Split(If(params, ""), ParamsSeparatorString)
        Else
            entries = Split(Replace(If(params, ""), vbCr, ""), vbLf)
        End If

        For Each entry As String In entries
            Dim i As Integer = entry.IndexOf("=")
            If i > -1 AndAlso String.Equals(entry.Substring(0, i).Trim, paramName, StringComparison.OrdinalIgnoreCase) Then
                Return entry.Substring(i + 1)
            End If
        Next
        Return ""
    End Function

End Class
