Imports System.IO
Imports System.Net
Imports System.Net.Sockets

''' <summary>The licence-server client against the refusing stand-in, and against no server at all.</summary>
Public Class LicenserTests
    Implements IDisposable

    Private ReadOnly serverLog As New StringWriter
    Private ReadOnly server As LicenseServer.Service
    Private ReadOnly serverURI As String

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test and disposes it afterwards, so every
    ''' test gets its own server on its own port, with its own log.
    ''' </summary>
    Public Sub New()
        Dim port As Integer = FreePort()
        server = New LicenseServer.Service(port, serverLog)
        server.Start()
        serverURI = "http://127.0.0.1:" & port
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        server.Stop()
    End Sub

    ''' <summary>
    ''' Binding to port 0 lets the operating system pick an unused loopback port; the listener is
    ''' stopped at once so the caller can bind that port itself.
    ''' </summary>
    Private Shared Function FreePort() As Integer
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Return port
    End Function

    <Fact>
    Public Sub GetLicenseCodes_Refused_GivesEmptyList()
        Dim codes As List(Of Structures.LicenseCode) = New Licenser.CustomerLicenseCodes.GET(serverURI).GetLicenseCodes(Guid.NewGuid.ToString)

        Assert.NotNull(codes)
        Assert.Empty(codes)
        Assert.Contains("GetCustomerLicenseCodes", serverLog.ToString)
    End Sub

    <Fact>
    Public Sub UpdateLicenseKey_Refused_GivesFalse()
        Dim updated As Boolean = New Licenser.CustomerLicenseCodes.SET(serverURI & "/").UpdateLicenseKey(Guid.NewGuid.ToString, Guid.NewGuid.ToString, Guid.NewGuid.ToString, Today, 5)

        Assert.False(updated)
        Assert.Contains("UpdateLicenseCode", serverLog.ToString)
    End Sub

    <Fact>
    Public Sub NoServer_GivesNothingAndFalse()
        ' Nothing is started on this freshly freed port, so both clients meet a refused connection
        ' and must answer Nothing and False instead of throwing.
        Dim noServerURI As String = "http://127.0.0.1:" & FreePort()

        Assert.Null(New Licenser.CustomerLicenseCodes.GET(noServerURI).GetLicenseCode(Guid.NewGuid.ToString, Guid.NewGuid.ToString, Guid.NewGuid.ToString))
        Assert.False(New Licenser.CustomerLicenseCodes.SET(noServerURI).UnregisterPhone(Guid.NewGuid.ToString, Guid.NewGuid.ToString))
    End Sub

End Class
