Namespace Global.AutoprovLibs.Consts

    Public Class Config

        Public Class ConfigAppVariables
            ''' <summary>Application state key of the cached config object.</summary>
            Public Const configObj As String = "Application_Configuration"
        End Class

        Public Class ConfigGeneral
            ''' <summary>Root element of the config file.</summary>
            Public Const ConfigXmlRoot As String = "NinjaAutoprov"
        End Class

        Public Class Sync

            ''' <summary>Defaults of the phone licence sync entry of a new config.</summary>
            Public Class PhoneLicenses
                Public Const TimeStamp As Date = #12/31/1899#
                Public Const Description As String = "Phone licenses"
                Public Const XmlResultsFolder As String = "C:\NinjaAutoprovAppData\SyncResults\"
            End Class

        End Class

    End Class

End Namespace
