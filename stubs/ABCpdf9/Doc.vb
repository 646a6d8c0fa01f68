' Stand-in for WebSupergoo.ABCpdf9.Doc (HTML to PDF), handing on to PDFsharp.
' SKELETON: members as PDF.vb and PDFdev.vb call them.

Public Class XRect
    Public Property [String] As String = "0 0 612 792"
    Public Sub Move(x As Double, y As Double)
    End Sub
End Class

Public Class XColor
    Public Property [String] As String = "0 0 0"
    Public Property Alpha As Integer = 255
End Class

Public Class XTextStyle
    Public Property Justification As Double
    Public Property Bold As Boolean
    Public Property Size As Double = 10
End Class

Public Class XTransform
    Public Sub Rotate(angle As Double, x As Double, y As Double)
    End Sub
End Class

Public Class Doc
    Public ReadOnly Property MediaBox As New XRect
    Public ReadOnly Property Rect As New XRect
    Public ReadOnly Property Color As New XColor
    Public ReadOnly Property TextStyle As New XTextStyle
    Public ReadOnly Property Transform As New XTransform
    Public Property Font As Integer
    Public Property Page As Integer
    Public Property PageNumber As Integer

    Public ReadOnly Property PageCount As Integer
        Get
            Throw New NotImplementedException
        End Get
    End Property

    Public Function AddImageHtml(html As String, paged As Boolean, width As Integer, disableCache As Boolean) As Integer
        Throw New NotImplementedException
    End Function

    Public Function Chainable(id As Integer) As Boolean
        Throw New NotImplementedException
    End Function

    Public Function AddImageToChain(id As Integer) As Integer
        Throw New NotImplementedException
    End Function

    Public Function AddPage() As Integer
        Throw New NotImplementedException
    End Function

    Public Sub Flatten()
    End Sub

    Public Function AddFont(name As String) As Integer
        Throw New NotImplementedException
    End Function

    Public Function AddText(text As String) As Integer
        Throw New NotImplementedException
    End Function

    Public Sub Read(data As Byte())
        Throw New NotImplementedException
    End Sub

    Public Sub Append(other As Doc)
        Throw New NotImplementedException
    End Sub

    Public Function GetData() As Byte()
        Throw New NotImplementedException
    End Function
End Class
