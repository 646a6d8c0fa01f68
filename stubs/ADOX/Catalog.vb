' Stand-in for ADOX.Catalog (COM, Microsoft ADO Ext.): creating an Access database needs the Jet
' engine, which no machine here has, so Create always fails with a clear message.
Public Class Catalog
    Public Function Create(connectionString As String) As Object
        Throw New PlatformNotSupportedException("ADOX.Catalog: no Jet/Access engine on this machine")
    End Function
End Class
