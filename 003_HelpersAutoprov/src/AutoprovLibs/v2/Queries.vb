Namespace Global.AutoprovLibs.v2
    Public Class Queries

        Public Class Scheme

            ''' <summary>
            ''' The scheme row of that GUID; with none found, an empty Scheme (GUID "").
            ''' </summary>
            Public Shared Function GetScheme(ByVal schemeGUID As String) As Structures.DB.Scheme
                Dim row As DataRow = HelpersBrileVia.SQL2.SELECT_ROW_FROM_TABLE(HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.ninja_schemes), If(schemeGUID, ""))
                If row Is Nothing Then Return New Structures.DB.Scheme
                Return HelpersBrileVia.Data.DataRowToGeneric(Of Structures.DB.Scheme)(row)
            End Function

        End Class

    End Class
End Namespace
