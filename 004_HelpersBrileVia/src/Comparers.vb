''' <summary>
''' Supplies IComparer classes that sort IO.FileInfo objects by creation time, oldest or newest
''' first, or by length in bytes, for sorts such as Array.Sort that take an IComparer. Each Compare
''' casts both arguments to IO.FileInfo, so any other element type throws InvalidCastException. Each
''' answers with 1, -1 or 0 from two comparisons instead of subtracting, so large lengths cannot
''' overflow the Integer result.
''' </summary>
Public Class Comparers

    Public Class FileInfo
        Public Class CreationTime_ASC
            Implements IComparer

            Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer _
                Implements IComparer.Compare
                Dim X1 As IO.FileInfo = CType(x, IO.FileInfo)
                Dim Y1 As IO.FileInfo = CType(y, IO.FileInfo)
                If X1.CreationTime > Y1.CreationTime Then Return 1
                If X1.CreationTime < Y1.CreationTime Then Return -1
                Return 0
            End Function
        End Class

        Public Class CreationTime_DESC
            Implements IComparer

            Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer _
                Implements IComparer.Compare
                Dim X1 As IO.FileInfo = CType(x, IO.FileInfo)
                Dim Y1 As IO.FileInfo = CType(y, IO.FileInfo)
                ' The tests are mirrored from the ascending class, so newer files sort first.
                If X1.CreationTime < Y1.CreationTime Then Return 1
                If X1.CreationTime > Y1.CreationTime Then Return -1
                Return 0
            End Function
        End Class

        Public Class Size
            Implements IComparer

            Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer _
                Implements IComparer.Compare
                Dim X1 As IO.FileInfo = CType(x, IO.FileInfo)
                Dim Y1 As IO.FileInfo = CType(y, IO.FileInfo)
                If X1.Length > Y1.Length Then Return 1
                If X1.Length < Y1.Length Then Return -1
                Return 0
            End Function
        End Class
    End Class
End Class
