using System.Data;
using HelpersBrileVia;
using HelpersAutoprov;
using AutoprovConsts;

public partial class Queries2
{
    public class ImportExport
    {
        /// <summary>
        /// Adds to ds the scheme's rows of the schemes, params, files, groups, accounts and
        /// credentials tables, deleted rows included, each DataTable named as its DB table.
        /// </summary>
        public static bool ExportSchemes(ref DataSet ds, string schemeGUID)
        {
            string guid = EscapeSqlValue(schemeGUID);
            string bySchemeGUID = string.Format("SchemeGUID='{0}'", guid);
            AddTable(ds, dbTables.Schemes, string.Format("GUID='{0}'", guid));
            AddTable(ds, dbTables.Params, bySchemeGUID);
            AddTable(ds, dbTables.Files, bySchemeGUID);
            AddTable(ds, dbTables.Groups, bySchemeGUID);
            AddTable(ds, dbTables.Accounts, bySchemeGUID);
            AddTable(ds, dbTables.Credentials, string.Format("AccountGUID IN (SELECT GUID FROM {0} WHERE {1})",
                DB.GetTableName(dbTables.Accounts), bySchemeGUID));
            return ds.Tables[DB.GetTableName(dbTables.Schemes)].Rows.Count > 0;
        }

        private static void AddTable(DataSet ds, dbTables dbTable, string condition)
        {
            DataTable dTable = SQL2.SELECT_FROM_TABLE(DB.GetTableName(dbTable), condition);
            dTable.TableName = DB.GetTableName(dbTable);
            ds.Tables.Add(dTable);
        }
    }
}
