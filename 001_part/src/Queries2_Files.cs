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
            return SqlTable(string.Format("SELECT {0} FROM {1} WHERE SchemeGUID=@p0 ORDER BY FileName ASC", columns, DB.GetTableName(dbTables.Files)),
                schemeGUID);
        }
    }
}
