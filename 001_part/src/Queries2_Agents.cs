using System;
using System.Collections;
using System.Data;
using HelpersBrileVia;
using HelpersAutoprov;
using AutoprovConsts;

public partial class Queries2
{
    public class Agents
    {
        /// <summary>
        /// Lists the agents that are not deleted and not super admins (these see every scheme), by
        /// last name, as Name ("Firstname Lastname") and GUID.
        /// </summary>
        public static DataTable GetAgents_NamesList()
        {
            DataTable dAgents = SQL2.SELECT_FROM_TABLE(DB.GetTableName(dbTables.ninja_agents), "GUID, Firstname, Lastname", "Lastname",
                SQL2.OrderBY.ASC, "Deleted=0 AND IsSuperAdmin=0");
            DataTable dTable = new DataTable();
            dTable.Columns.Add("Name", typeof(string));
            dTable.Columns.Add("GUID", typeof(string));
            foreach (DataRow row in dAgents.Rows)
                dTable.Rows.Add(string.Format("{0} {1}", row["Firstname"], row["Lastname"]).Trim(), row["GUID"]);
            return dTable;
        }

        /// <summary>
        /// Stores the agent's scheme list, the scheme GUIDs joined by ";".
        /// </summary>
        public static bool UpdateSchemes(string agentGUID, string schemes)
        {
            ArrayList aParams = new ArrayList();
            aParams.Add(new SQL2.FieldValue("Schemes", schemes));
            return SQL2.SaveRow(DB.GetTableName(dbTables.ninja_agents), aParams, "GUID", agentGUID, false);
        }
    }
}
