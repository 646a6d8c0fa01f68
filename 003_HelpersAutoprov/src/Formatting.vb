''' <summary>
''' Formats dates as yyyy-MM-ddTHH-mm-ss, writing an unset date as 1899-12-31T00-00-00.
''' </summary>
Public Class Formatting
    Public Shared Function AprDate(ByVal inDate As Date) As String
        Const dateFormat As String = "yyyy-MM-ddTHH-mm-ss"
        If inDate = Nothing Then inDate = New Date(1899, 12, 31)
        Return Format(inDate, dateFormat)
    End Function

End Class
