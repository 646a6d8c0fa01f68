''' <summary>
''' Nests the phone activation status enum, where NotSet is -1 and the other four states run from 0
''' to 3.
''' </summary>
Public Class Enums

#Region "Cellphone"
    Public Class ActivationKey
        Public Enum PhoneActivationStatus
            NotSet = -1
            Registered = 0
            Unregistered = 1
            TestLicense = 2
            Expired = 3
        End Enum
    End Class
#End Region

End Class
