using Microsoft.VisualBasic;
using System;
using System.Collections;
using System.Data;
using HelpersBrileVia;
using HelpersAutoprov;
using AutoprovConsts;

public partial class Queries2
{
    public class Polling
    {
        /// <summary>
        /// Asks the phones of a scheme, of a group's accounts or of one account to reload at their
        /// next poll. All rows of one call share a new PollActionID and stay valid for the longest
        /// poll timer in minutes (the licence's one or the largest of the valid schemes), so every
        /// phone polls once before PollDateLimit.
        /// </summary>
        public static bool SetReloadPoll(string schemeGUID, string groupGUID, string accountGUID, int pollTimer)
        {
            DateTime pollDateLimit = DateAndTime.Now.AddMinutes(Math.Max(pollTimer, Schemes.GetMaxPollTimer()));
            string pollActionID = HelpersBrileVia.Common.NewGUID(32);
            ArrayList accountGUIDs = new ArrayList();
            if (accountGUID == "" && groupGUID != "")
            {
                foreach (DataRow row in Accounts.getAccounts(schemeGUID, groupGUID).Rows)
                    accountGUIDs.Add(row["GUID"]);
            }
            else
                accountGUIDs.Add(accountGUID);
            ArrayList aRows = new ArrayList();
            foreach (object guid in accountGUIDs)
            {
                ArrayList aParams = new ArrayList();
                aParams.Add(new SQL2.FieldValue("SchemeGUID", schemeGUID));
                aParams.Add(new SQL2.FieldValue("PollActionID", pollActionID));
                aParams.Add(new SQL2.FieldValue("AccountGUID", guid));
                aParams.Add(new SQL2.FieldValue("PollDateLimit", pollDateLimit));
                aRows.Add(aParams);
            }
            int savedRows = 0;
            return SQL2.SaveMultiRow(DB.GetTableName(dbTables.ninja_poll_reload), aRows, "GUID", typeof(string), ref savedRows);
        }
    }
}
