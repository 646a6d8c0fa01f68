Public Class Formatting
    Public Shared Function AprDate(ByVal inDate As Date) As String
        Const dateFormat As String = "yyyy-MM-ddTHH-mm-ss"
        Dim outValue As String
        If inDate = Nothing Then inDate = New Date(1899, 12, 31)
        outValue = Format(inDate, dateFormat)
        Return outValue
    End Function

End Class
