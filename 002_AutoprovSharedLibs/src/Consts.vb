''' <summary>
''' Holds the shared key that licensing requests and responses are serialized with.
''' </summary>
Public Class Consts

#Region "Security"
    Public Class Security
        Public Const RequestSaltKey As String = "REQUEST_SALT_KEY_PLACEHOLDER"
    End Class
#End Region

End Class
