' Creates IIS application pools and assigns virtual directories to them through metabase
' DirectoryEntry objects. CreateApplicationPool checks the path, asks AppPoolExists whether the
' pool is already there, and adds and commits the pool only if it is not. AssignVDirToAppPool
' checks the entry's schema class, then runs AppCreate3 before it sets AppIsolated and commits.
' Both public methods rethrow every error as a new Exception that carries only the original
' message.
Imports System.DirectoryServices

Public Class Installer
    Public Shared Sub CreateApplicationPool(ByVal strMetabasePath As String, ByVal strAppPoolName As String)
        Try
            ' EndsWith is case-sensitive here. A non-matching path reaches the Throw below, whose
            ' exception is then caught and wrapped by this method's own Catch.
            If strMetabasePath.EndsWith("/W3SVC/AppPools") Then
                Dim blnExists As Boolean = AppPoolExists(strMetabasePath, strAppPoolName)
                If blnExists = False Then
                    ' If the pool already exists nothing is changed and no error is raised. The
                    ' Using block disposes both entries.
                    Using AppPools As New DirectoryEntry(strMetabasePath), NewPool As DirectoryEntry = AppPools.Children.Add(strAppPoolName, "IIsApplicationPool")
                        NewPool.CommitChanges()
                    End Using
                End If
            Else
                Throw New Exception("Application pools can only be created in the */W3SVC/AppPools node.")
            End If
        Catch ex As Exception
            Throw New Exception("Failed in CreateAppPool with the following exception: " & ex.Message)
        End Try
    End Sub

    Public Shared Sub AssignVDirToAppPool(ByVal strMetabasePath As String, ByVal strAppPoolName As String)
        Try
            Using objVDir As New DirectoryEntry(strMetabasePath)
                Dim strType As String = objVDir.SchemaClassName
                ' Only entries whose schema class name ends with "VirtualDir" are accepted. Any
                ' other entry reaches the Throw, which the Catch below wraps.
                If strType.EndsWith("VirtualDir") Then
                    Dim varParameters(2) As Object
                    varParameters(0) = 0
                    varParameters(1) = strAppPoolName
                    varParameters(2) = True
                    objVDir.Invoke("AppCreate3", varParameters) 'this one needs to be run prior to changing the App Pool...

                    'need to set the AppPool here.
                    objVDir.Properties("AppIsolated")(0) = "2"
                    objVDir.CommitChanges()
                Else
                    Throw New Exception("Only virtual directories can be assigned to application pools")
                End If
            End Using
        Catch ex As Exception
            Throw New Exception("Failed in AssignVDirToAppPool with the following exception: " & ex.Message)
        End Try
    End Sub

    Private Shared Function AppPoolExists(ByVal strMetabasePath As String, ByVal strAppPoolName As String) As Boolean
        ' For example, ".../W3SVC/AppPools" with "Pool1" becomes ".../W3SVC/AppPools/Pool1", which
        ' the static Exists checks without opening an entry.
        strMetabasePath = strMetabasePath & "/" & strAppPoolName
        Dim blnExists As Boolean = False
        If System.DirectoryServices.DirectoryEntry.Exists(strMetabasePath) Then
            blnExists = True
        End If
        Return blnExists
    End Function

End Class
