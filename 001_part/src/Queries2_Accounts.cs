using Microsoft.VisualBasic;
using System.Collections;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Data;
using System.Text;
using HelpersBrileVia;
using HelpersAutoprov;
using AutoprovConsts;
using Structures;

public partial class Queries2
{
    public partial class Accounts
    {
        /// <summary>
        /// These table names are resolved once, when the class is first used.
        /// </summary>
        static string tableNameGroups = DB.GetTableName(dbTables.Groups);
        static string tableNameAccounts = DB.GetTableName(dbTables.Accounts);
        static string tableNameCredentials = DB.GetTableName(dbTables.Credentials);

        /// <summary>
        /// Saves an account row keyed by GUID. The password is written only when saveIntPassword is
        /// true, and Deleted only when saveDeleted is true; otherwise the stored values are kept.
        /// </summary>
        public static bool Save(string accountGUID, string schemeGUID, string groupGUID,
            int active, string description, Polls pollIndex, string intUsername, string intPassword, string pcInfo, 
            string costUnit, bool saveIntPassword, int deleted, bool saveDeleted)
        {
            ArrayList aParams = new ArrayList();
            aParams.Add(new SQL2.FieldValue("GUID", accountGUID));
            aParams.Add(new SQL2.FieldValue("SchemeGUID", schemeGUID));
            aParams.Add(new SQL2.FieldValue("GroupGUID", groupGUID));
            aParams.Add(new SQL2.FieldValue("active", active));
            aParams.Add(new SQL2.FieldValue("description", description));
            aParams.Add(new SQL2.FieldValue("pollIndex", (int)pollIndex));           
            aParams.Add(new SQL2.FieldValue("intUsername", intUsername));
            if (saveIntPassword)
                aParams.Add(new SQL2.FieldValue("intPassword", intPassword));
            aParams.Add(new SQL2.FieldValue("pcInfo", pcInfo));
            aParams.Add(new SQL2.FieldValue("CostUnit", costUnit));
            if (saveDeleted)
            {
                aParams.Add(new SQL2.FieldValue("deleted", deleted));
            }            
            bool booReturn = SQL2.SaveRow(DB.GetTableName(dbTables.Accounts), aParams, "GUID", accountGUID, false);
            return booReturn;
        }
        /// <summary>
        /// Returns the accounts matching both the scheme and the group, including deleted ones,
        /// since Deleted is not part of the filter.
        /// </summary>
        public static DataTable getAccounts(string schemeGUID, string groupGUID)
        {
            DataTable dTable;
            StringBuilder sbFilter = new StringBuilder();
            sbFilter.AppendFormat("SELECT * FROM {0} WHERE SchemeGUID='{1}' AND GroupGUID='{2}'",
                DB.GetTableName(dbTables.Accounts), EscapeSqlValue(schemeGUID), EscapeSqlValue(groupGUID));
            dTable = SQL2.GetDataTable(sbFilter.ToString());
            return dTable;
        }
    }
}
