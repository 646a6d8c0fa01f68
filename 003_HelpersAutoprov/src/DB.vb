Public Class DB

    ''' <summary>
    ''' The database name of a table: its ninja_ name, also for the short names 001 and 006 use.
    ''' </summary>
    Public Shared Function GetTableName(ByVal dbTable As AutoprovConsts.dbTables) As String
        For Each name As String In [Enum].GetNames(GetType(AutoprovConsts.dbTables))
            If name.StartsWith("ninja_") AndAlso [Enum].Parse(GetType(AutoprovConsts.dbTables), name) = dbTable Then Return name
        Next
        Return ""
    End Function

End Class
