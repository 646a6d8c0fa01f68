using System.Data;
using HelpersBrileVia;
using HelpersAutoprov;
using AutoprovConsts;

public partial class Queries2
{
    public class Files
    {
        /// <summary>
        /// Returns the scheme's files by name. FileBytes is read only when withFileBytes is true;
        /// otherwise the list holds the names, sizes and dates.
        /// </summary>
        public static DataTable GetFiles(string schemeGUID, bool withFileBytes)
        {
            string columns = withFileBytes ? "*" : "GUID, SchemeGUID, FileName, FileSize, CreatedDate";
            return SQL2.SELECT_FROM_TABLE(DB.GetTableName(dbTables.Files), columns, "FileName", SQL2.OrderBY.ASC,
                string.Format("SchemeGUID='{0}'", EscapeSqlValue(schemeGUID)));
        }
    }
}
