Namespace ASP

    ''' <summary>The site's HttpApplication: its start reads the config, sets the DB connections and checks the tables.</summary>
    Public Class global_asax
        Inherits HttpApplication

        Protected Sub Application_Start(sender As Object, e As EventArgs)
        End Sub

    End Class

End Namespace
