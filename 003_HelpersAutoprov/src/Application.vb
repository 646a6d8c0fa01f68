' Caches shared objects in ASP.NET application state under string keys: a list of DB connections,
' tool and license objects, config values and query results. SetDbConnectionsII fills
' "AppDbConnections" when it is missing or a reset is forced. SetApplicationGlobalVariable builds
' the value for a known key and stores it under the application lock. Before that, it checks a
' cached "Application_PollData" DataSet and discards it if it looks incomplete.
' GetApplicationGlobalVariable reads a key and, for some keys, builds a fresh value when none is
' stored. Each method reads HttpContext.Current, so it only works while that is set.
Imports System.Web

Public Class Application

    ''' <summary>
    '''     gets a list of DB_Connection objects(B)
    ''' </summary>
    ''' <param name="forceReset"></param>
    Public Shared Sub SetDbConnectionsII(forceReset As Boolean)

        Try
            '----- init HttpContext
            Dim ctx As HttpContext = HttpContext.Current
            Dim ap As HttpApplicationState = ctx.Application

            ' Because of Or, forceReset rebuilds the list even when one is cached, and forceReset
            ' is also passed to ConvertDbConnections. The list is built before the lock is taken,
            ' so the lock covers only the store.
            If ap("AppDbConnections") Is Nothing Or forceReset = True Then
                Dim AppDbConnections As List(Of HelpersBrileVia.SQL2.DB_Connection) = AutoprovLibs.v2.Config.GenericConverters.ConvertDbConnections(forceReset)
                ap.Lock()
                ap.Set("AppDbConnections", AppDbConnections)
                ap.UnLock()
            End If

        Catch ex As Exception
            ' Any failure is logged with its message only and is not rethrown, and any existing
            ' entry stays unchanged. This includes the NullReferenceException raised when there is
            ' no current HttpContext.
            Log.WriteLog("SetDbConnectionsII", ex.Message)
        End Try

    End Sub

    ''' <summary>
    '''     Gets a global application variable object(08:35 AM 12/28/2012 - 0.1.10) - 11:44 PM 7/22/2013(modified code to cast application object if not null)
    ''' </summary>
    Public Shared Function GetApplicationGlobalVariable(ByVal varName As String) As Object
        ' Read without locking, and a stored value is returned as it is.
        Dim returnValue As Object = HttpContext.Current.Application(varName)
        ' For the listed keys a new object is built and returned but never written back, so each
        ' call on a missing entry builds another one. Any other missing key returns Nothing.
        If returnValue Is Nothing Then
            Select Case varName
                Case "Application_NinjaToolsHelper"
                    returnValue = New NinjaTools.NinjaComTools()
                Case "Application_License"
                    ' Stores the tools helper entry first, but only if it is absent, because
                    ' reloadValue is False.
                    SetApplicationGlobalVariable("Application_NinjaToolsHelper", False)
                    returnValue = New XLicense.Lic(False, True, "")
                Case "Application_AutoBackup"
                    returnValue = AutoprovLibs.v2.Config.GetConfig(False).AutoBackup
                Case "Application_AutoBackupTimer"
                    returnValue = AutoprovLibs.v2.Config.GetConfig(False).AutoBackupTimer
                Case "Application_PollCounterTimer"
                    returnValue = AutoprovLibs.v2.Config.GetConfig(False).PollCounterTimer
            End Select
        End If

        Return returnValue
    End Function

    ''' <summary>
    '''     Sets application global variables(12:01:41 AM 2/14/2013 - 0.1.12)
    ''' </summary>
    ''' <param name="varName">the varible name to set</param>
    ''' <param name="reloadValue">Will define if to set value or not</param>
    Public Shared Sub SetApplicationGlobalVariable(ByVal varName As String, ByVal reloadValue As Boolean)
        Dim appState As HttpApplicationState = HttpContext.Current.Application
        Try


            If varName = "Application_PollData" Then
                '----- patch due to the application crashing as the dataset turns out to have empty tables for some reason...
                If appState(varName) IsNot Nothing AndAlso TypeOf appState(varName) Is DataSet Then
                    Dim tDS As DataSet = CType(appState(varName), DataSet)
                    ' Clearing the entry makes the Nothing check below rebuild it. For example, a
                    ' cached DataSet with 5 tables, or with 6 tables where one has zero columns,
                    ' is replaced by a fresh GetPollData result.
                    If tDS.Tables.Count < 6 Then
                        appState(varName) = Nothing
                    Else
                        For Each dt As DataTable In tDS.Tables
                            If dt.Columns.Count = 0 Then
                                appState(varName) = Nothing : Exit For
                            End If
                        Next
                    End If
                End If
            End If

            ' The missing check runs before the lock is taken. reloadValue True rebuilds even a
            ' value that is present.
            If appState(varName) Is Nothing Or reloadValue Then
                Dim xObject As Object = Nothing

                ' The lock is held while the value is built, including the query calls, so other
                ' writers to application state wait. It is released after the store or in the
                ' Catch block.
                appState.Lock()
                Select Case varName
                    Case "Application_NinjaToolsHelper"
                        xObject = New NinjaTools.NinjaComTools()
                    Case "Application_License"
                        xObject = New XLicense.Lic(False, True, "")
                    Case "AppAllowCloseDbConnection"
                        xObject = True
                    Case "Application_AutoBackup"
                        xObject = AutoprovLibs.v2.Config.GetConfig(False).AutoBackup
                    Case "Application_AutoBackupTimer"
                        xObject = AutoprovLibs.v2.Config.GetConfig(False).AutoBackupTimer
                    Case "Application_PollCounterTimer"
                        xObject = AutoprovLibs.v2.Config.GetConfig(False).PollCounterTimer
                    Case "Application_Context"
                        ' Stores the HttpContext of whichever request triggers this build.
                        xObject = HttpContext.Current
                    Case "Application_PollData"
                        xObject = Queries.GlobalQueries.GetPollData()
                    Case "Application_BrandParamSalts"
                        xObject = Queries.GlobalQueries.GetBrandsParamSalts()
                    Case "Application_Profiles"
                        xObject = Queries.GlobalQueries.GetAllProfiles()
                End Select
                ' A key not listed above leaves xObject as Nothing, so the entry is stored as
                ' Nothing.
                appState(varName) = xObject
                appState.UnLock()
            End If
        Catch ex As Exception
            ' A lookup inside the lock failed: release it (a no-op when this thread holds none).
            appState.UnLock()
            ' The error is logged, not rethrown, and the entry keeps whatever value it had before
            ' the failure.
            Log.WriteLog("SetApplicationGlobalVariable", String.Format("Application({0}). Error: {1}", varName, ex.Message))
        End Try
    End Sub
End Class
