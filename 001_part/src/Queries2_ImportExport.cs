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
            string bySchemeGUID = "SchemeGUID=@p0";
            AddTable(ds, dbTables.Schemes, "GUID=@p0", schemeGUID);
            AddTable(ds, dbTables.Params, bySchemeGUID, schemeGUID);
            AddTable(ds, dbTables.Files, bySchemeGUID, schemeGUID);
            AddTable(ds, dbTables.Groups, bySchemeGUID, schemeGUID);
            AddTable(ds, dbTables.Accounts, bySchemeGUID, schemeGUID);
            AddTable(ds, dbTables.Credentials, string.Format("AccountGUID IN (SELECT GUID FROM {0} WHERE {1})",
                DB.GetTableName(dbTables.Accounts), bySchemeGUID), schemeGUID);
            return ds.Tables[DB.GetTableName(dbTables.Schemes)].Rows.Count > 0;
        }

        private static void AddTable(DataSet ds, dbTables dbTable, string condition, string schemeGUID)
        {
            DataTable dTable = SqlTable(string.Format("SELECT * FROM {0} WHERE {1}", DB.GetTableName(dbTable), condition), schemeGUID);
            dTable.TableName = DB.GetTableName(dbTable);
            ds.Tables.Add(dTable);
        }
    }
}
