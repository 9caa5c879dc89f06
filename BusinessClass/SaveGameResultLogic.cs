/*
 * Stores and reads blackjack simulator results in SQL Server through the shared connection field
 * con, which the methods open and close around their commands. A run is saved by first inserting a
 * result head with FetchResultOfHead or FetchResultOfHead_Mod. The SetID that comes back keys the
 * per-player rows written by InsertIntoResultFinal and the card-count rows written by
 * SaveCountResult. A failed head insert returns 0, which SaveCountResult rejects. Reads fill a new
 * table into the shared dt field and either return it or render it as HTML table markup; the count
 * report also uses the Player, Betamount, Roundperhour and settings_id fields. Delete methods and
 * SaveCountResult let errors reach the caller, while most reads and inserts swallow them and
 * return empty or zero results.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Data.SqlClient;
using System.Data.SqlTypes;
using System.Data;
using DataLayer;
using BusinessLayer;
using Microsoft.VisualBasic;
using System.Web;

namespace BusinessLayer
{
    public partial class SaveGameResultLogic
    {

        public Int64 FetchResultOfHead(string ConcatString, string settingId)
        {
            Int64 Result = 0;
            try
            {
                SqlCommand SqlCmd = new SqlCommand();
                SqlCmd.CommandText = "SP_Blackjack_Simulator_SaveResult_IU";
                SqlCmd.CommandType = CommandType.StoredProcedure;
                SqlCmd.Parameters.AddWithValue("@Save_ID", DBNull.Value);
                SqlCmd.Parameters.AddWithValue("@Settings_ID", settingId);
                SqlCmd.Parameters.AddWithValue("@Configration_Name", ConcatString);
                SqlCmd.Parameters.AddWithValue("@ModeType", "I");
                SqlCmd.Parameters.AddWithValue("@SetID", SqlDbType.BigInt).Direction = ParameterDirection.Output;
                SqlCmd.Connection = con;
                con.Open();
                SqlCmd.ExecuteNonQuery();
                // The output value is read only after ExecuteNonQuery has filled it in. If the
                // output is DBNull, Convert.ToInt64 throws, and the catch turns that into 0.
                Result = Convert.ToInt64(SqlCmd.Parameters["@SetID"].Value);
            }
            catch
            {
                Result = 0;
            }
            finally
            {
                // Runs on success and on failure, so the shared connection is closed before the
                // next method opens it. Opening a connection that is already open would throw.
                con.Close();
            }
            return Result;
        }

        /// <summary>
        /// Same head insert as FetchResultOfHead, but through the _Mod procedure, and it also sends
        /// the round count and the simulator's name and description. A failure likewise returns 0.
        /// </summary>
        public Int64 FetchResultOfHead_Mod(string ConcatString, string settingId, Int64 round, string Simulator_Name, string Simulator_Description)
        {
            Int64 Result = 0;
            try
            {
                SqlCommand SqlCmd = new SqlCommand();
                SqlCmd.CommandText = "SP_Blackjack_Simulator_SaveResult_IU_Mod";
                SqlCmd.CommandType = CommandType.StoredProcedure;
                SqlCmd.Parameters.AddWithValue("@round", round);
                SqlCmd.Parameters.AddWithValue("@Save_ID", DBNull.Value);
                SqlCmd.Parameters.AddWithValue("@Settings_ID", settingId);
                SqlCmd.Parameters.AddWithValue("@Configration_Name", ConcatString);
                SqlCmd.Parameters.AddWithValue("@Simulator_Name", Simulator_Name);
                SqlCmd.Parameters.AddWithValue("Simulator_Description", Simulator_Description);
                SqlCmd.Parameters.AddWithValue("@ModeType", "I");
                SqlCmd.Parameters.AddWithValue("@SetID", SqlDbType.BigInt).Direction = ParameterDirection.Output;
                SqlCmd.Connection = con;
                con.Open();
                SqlCmd.ExecuteNonQuery();
                Result = Convert.ToInt64(SqlCmd.Parameters["@SetID"].Value);
            }
            catch
            {
                Result = 0;
            }
            finally
            {
                con.Close();
            }
            return Result;
        }

        /// <summary>
        /// Writes one final result row under save id SetID. itemList is read by position: 0
        /// Player_Seq, 1 Win_Lost_Amount, 2 EV, 3 TOTAL_BETS, 4 BUST, 5 BLACKJACK, 6 WORST_STRIKE,
        /// 7 BEST_STRIKE, 8 LOWEST, 9 HIGHEST. A list shorter than ten items throws
        /// ArgumentOutOfRangeException. The empty catch swallows it, so nothing is written and the
        /// caller is not told.
        /// </summary>
        public void InsertIntoResultFinal(ArrayList itemList, Int64 SetID, Int16 cntGame, string SessionId)
        {
            try
            {
                SqlCommand SqlCmd = new SqlCommand();
                SqlCmd.CommandText = "SP_Blackjack_ResultFinal_IU";
                SqlCmd.CommandType = CommandType.StoredProcedure;
                SqlCmd.Parameters.AddWithValue("@Save_ID", SetID);
                SqlCmd.Parameters.AddWithValue("@Player_Seq", Convert.ToString(itemList[0]));
                SqlCmd.Parameters.AddWithValue("@Player_dealer_flag", DBNull.Value);
                // Thousands separators are removed, so "1,250" is sent as "1250". A null item here
                // throws and is swallowed like any other error.
                SqlCmd.Parameters.AddWithValue("@Win_Lost_Amount", itemList[1].ToString().Replace(",", String.Empty));
                SqlCmd.Parameters.AddWithValue("@EV", Convert.ToString(itemList[2]));
                SqlCmd.Parameters.AddWithValue("@TOTAL_BETS", Convert.ToString(itemList[3]));
                SqlCmd.Parameters.AddWithValue("@BUST", Convert.ToString(itemList[4]));
                SqlCmd.Parameters.AddWithValue("@BLACKJACK", Convert.ToString(itemList[5]));
                SqlCmd.Parameters.AddWithValue("@WORST_STRIKE", Convert.ToString(itemList[6]));
                SqlCmd.Parameters.AddWithValue("@BEST_STRIKE", Convert.ToString(itemList[7]));
                SqlCmd.Parameters.AddWithValue("@LOWEST", Convert.ToString(itemList[8]));
                SqlCmd.Parameters.AddWithValue("@HIGHEST", Convert.ToString(itemList[9]));
                // Rows are stored as active; FetchResult_BySettingId later keeps only rows with
                // Active = 1.
                SqlCmd.Parameters.AddWithValue("@Active", 1);
                SqlCmd.Parameters.AddWithValue("@Countupto", cntGame);
                SqlCmd.Parameters.AddWithValue("@Session_Id", SessionId);
                SqlCmd.Parameters.AddWithValue("@ModeType", "I");
                SqlCmd.Parameters.AddWithValue("@Result_Id", SqlDbType.BigInt).Direction = ParameterDirection.Output;
                SqlCmd.Connection = con;
                con.Open();
                SqlCmd.ExecuteNonQuery();
            }
            catch
            {

            }
            finally
            {
                con.Close();
            }
        }

        /// <summary>
        /// Calls the same save procedure as FetchResultOfHead in insert mode, with an empty
        /// settings id and name and no output parameter, so no id comes back. Errors are swallowed.
        /// </summary>
        public void UpdateIntoResultFinal()
        {
            try
            {
                SqlCommand SqlCmd = new SqlCommand();
                SqlCmd.CommandText = "SP_Blackjack_Simulator_SaveResult_IU";
                SqlCmd.CommandType = CommandType.StoredProcedure;
                SqlCmd.Parameters.AddWithValue("@Save_ID", DBNull.Value);
                SqlCmd.Parameters.AddWithValue("@Settings_ID", "");
                SqlCmd.Parameters.AddWithValue("@Configration_Name", "");
                SqlCmd.Parameters.AddWithValue("@ModeType", "I");
                SqlCmd.Connection = con;
                con.Open();
                SqlCmd.ExecuteNonQuery();
            }
            catch
            {

            }
            finally
            {
                con.Close();
            }
        }

        /// <summary>
        /// Reads every final result row for one save and renders the rows as HTML. The text starts
        /// with the first row's Configration_Name, then each row adds an opening table tag and one
        /// row of cells. Player rows and Dealer rows differ only in background and in how EV is
        /// shown. A read error leaves dt empty, so an empty StringBuilder is returned.
        /// </summary>
        public StringBuilder FetchResult_ForUser(string SaveID)
        {
            StringBuilder Table = new StringBuilder();
            dt = new DataTable();
            try
            {
                // A connection left open by an earlier call is closed first, because Open on an
                // open connection throws.
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();
                SqlCommand SqlCmd = new SqlCommand();
                SqlCmd.CommandText = "SP_Blackjack_ResultFinal_SBYSaveID";
                SqlCmd.CommandType = CommandType.StoredProcedure;
                SqlCmd.Parameters.AddWithValue("@Save_ID", SaveID);
                SqlCmd.Connection = con;
                SqlDataAdapter sda = new SqlDataAdapter(SqlCmd);
                // Fill leaves an already open connection open; the finally below closes it.
                sda.Fill(dt);
            }
            catch
            {

            }
            finally
            {
                con.Close();
            }
            if (dt.Rows.Count > 0)
            {
                // Inside this block the local string con hides the connection field, so the
                // connection cannot be reached by that name here.
                string con = dt.Rows[0]["Configration_Name"].ToString();
                if (con != null && con != "")
                    con.Replace("</table>", " ");

                Table.Append(con);

                for (int i = 0; i < dt.Rows.Count; i++)
                {

                    // Runs before each row is appended and strips every closing table tag gathered
                    // so far, including any in the configuration text. As a result, the output
                    // holds only opening table tags.
                    Table.Replace("</table>", "");
                    // Any sequence other than the exact text Dealer, after trimming, is drawn as a
                    // player row.
                    if (dt.Rows[i]["Player_Seq"].ToString().Trim() != "Dealer")
                    {

                        Table.Append("<table border=1 cellpadding=1 width=70%>");
                        Table.Append("");

                        Table.Append("<tr bgcolor=#F0F8FF><td width=10%>" + HttpUtility.HtmlEncode(dt.Rows[i]["Player_Seq"].ToString()) + "</td>");
                        // n0 rounds to a whole number with group separators, so 12345.6 shows as
                        // 12,346 in a culture that uses commas. A value that is not numeric throws
                        // here, outside the try, and reaches the caller.
                        Table.Append("<td width=11%><b>$" + String.Format("{0:n0}", Convert.ToDecimal(dt.Rows[i]["Win_Lost_Amount"])) + "</b></td>");
                        Table.Append("<td width=12%><b>" + HttpUtility.HtmlEncode(dt.Rows[i]["EV"].ToString()) + "%</b></td>");
                        Table.Append("<td width=11%>$" + String.Format("{0:n0}", Convert.ToDecimal(dt.Rows[i]["TOTAL_BETS"].ToString())) + "</td>");
                        Table.Append("<td width=11%>" + HttpUtility.HtmlEncode(dt.Rows[i]["BUST"].ToString()) + "%</td>");
                        Table.Append("<td width=11%> " + HttpUtility.HtmlEncode(dt.Rows[i]["BLACKJACK"].ToString()) + "%</td>");
                        Table.Append("<td width=11%>" + HttpUtility.HtmlEncode(dt.Rows[i]["WORST_STRIKE"].ToString()) + "</td>");
                        Table.Append("<td width=11%>" + HttpUtility.HtmlEncode(dt.Rows[i]["BEST_STRIKE"].ToString()) + "</td>");
                        // The argument given to n0 is already a string such as "$500", so the
                        // format leaves it unchanged. An empty column gives an empty cell rather
                        // than a lone dollar sign.
                        Table.Append("<td width=11%>" + HttpUtility.HtmlEncode(String.Format("{0:n0}", ((dt.Rows[i]["LOWEST"].ToString() == "") ? "" : (Convert.ToString("$" + dt.Rows[i]["LOWEST"]))))) + "</td>");
                        Table.Append("<td width=11%>" + HttpUtility.HtmlEncode(String.Format("{0:n0}", ((dt.Rows[i]["HIGHEST"].ToString() == "") ? "" : (Convert.ToString("$" + dt.Rows[i]["HIGHEST"]))))) + "</td>");

                    }
                    else
                    {
                        Table.Append("<table border=1 cellpadding=1 width=70%>");
                        Table.Append("");

                        Table.Append("");
                        Table.Append("");
                        Table.Append("<tr bgcolor=#E8E8E8><td width=10%>" + HttpUtility.HtmlEncode(dt.Rows[i]["Player_Seq"].ToString()) + "</td>");
                        Table.Append("<td width=11%><b>$" + String.Format("{0:n0}", Convert.ToDecimal(dt.Rows[i]["Win_Lost_Amount"])) + "</b></td>");
                        // Dealer EV is parsed as a decimal and shown with two places, so -0.5
                        // appears as -0.50; player EV above is written as stored.
                        Table.Append("<td width=12%><b>" + String.Format("{0:n2}", Convert.ToDecimal(dt.Rows[i]["EV"].ToString())) + "%</td>");
                        Table.Append("<td width=11%>$" + String.Format("{0:n0}", Convert.ToDecimal(dt.Rows[i]["TOTAL_BETS"].ToString())) + "</td>");
                        Table.Append("<td width=11%> " + HttpUtility.HtmlEncode(dt.Rows[i]["BUST"].ToString()) + "%</td>");
                        Table.Append("<td width=11%> " + HttpUtility.HtmlEncode(dt.Rows[i]["BLACKJACK"].ToString()) + "%</td>");
                        Table.Append("<td width=11%>" + HttpUtility.HtmlEncode(dt.Rows[i]["WORST_STRIKE"].ToString()) + "</td>");
                        Table.Append("<td width=11%>" + HttpUtility.HtmlEncode(dt.Rows[i]["BEST_STRIKE"].ToString()) + "</td>");
                        Table.Append("<td width=11%>" + HttpUtility.HtmlEncode(String.Format("{0:n0}", ((dt.Rows[i]["LOWEST"].ToString() == "") ? "" : (Convert.ToString("$" + dt.Rows[i]["LOWEST"]))))) + "</td>");
                        Table.Append("<td width=11%>" + HttpUtility.HtmlEncode(String.Format("{0:n0}", ((dt.Rows[i]["HIGHEST"].ToString() == "") ? "" : (Convert.ToString("$" + dt.Rows[i]["HIGHEST"]))))) + "</td>");
                    }
                }

            }

            return Table;

        }
        /// <summary>
        /// Returns the raw count rows for a save from the same procedure that
        /// FetchResult_ForUserWithCount renders. On error the returned table is empty. The result
        /// is also left in the dt field.
        /// </summary>
        public DataTable FetchResult_ForUserWithCount_ForSummeryOfCount(string SaveID)
        {
            StringBuilder Table = new StringBuilder();
            dt = new DataTable();
            try
            {
                SqlCommand SqlCmd = new SqlCommand();
                SqlCmd.CommandText = "SP_Blackjack_Simulator_ResultCount_SBYSaveID";
                SqlCmd.CommandType = CommandType.StoredProcedure;
                SqlCmd.Parameters.AddWithValue("@Save_ID", SaveID);
                SqlCmd.Connection = con;
                con.Open();
                SqlDataAdapter sda = new SqlDataAdapter(SqlCmd);
                sda.Fill(dt);
            }
            catch
            {

            }
            finally
            {
                con.Close();
            }

            return dt;

        }
        /// <summary>
        /// Lists the Save_ID of every saved result for a settings id through a parameterized query.
        /// A null id is sent as DBNull, and under default null handling the equality test matches
        /// no rows for it.
        /// </summary>
        public DataTable FetchAllResult_BySettingId(string Settings_ID)
        {
            StringBuilder Table = new StringBuilder();
            dt = new DataTable();
            try
            {
                SqlCommand SqlCmd = new SqlCommand();
                SqlCmd.CommandText = "select Save_ID from Blackjack_Simulator_SaveResult where Settings_ID=@Settings_ID ";
                SqlCmd.Parameters.AddWithValue("@Settings_ID", (object)Settings_ID ?? DBNull.Value);
                SqlCmd.Connection = con;
                con.Open();
                SqlDataAdapter sda = new SqlDataAdapter(SqlCmd);
                sda.Fill(dt);
            }
            catch
            {

            }
            finally
            {
                con.Close();
            }
            return dt;
        }

        /// <summary>
        /// Looks up settings for a save id through a stored procedure; the columns returned are
        /// whatever the procedure selects. Errors leave the table empty.
        /// </summary>
        public DataTable Fetch_SettingsIdBySaveId(Int64 Save_Id)
        {
            dt = new DataTable();
            try
            {
                SqlCommand SqlCmd = new SqlCommand();
                SqlCmd.CommandText = "SP_Blackjack_Suimulator_GetSettings_ID";
                SqlCmd.CommandType = CommandType.StoredProcedure;
                SqlCmd.Parameters.AddWithValue("@Save_Id", Save_Id);
                SqlCmd.Connection = con;
                con.Open();
                SqlDataAdapter sda = new SqlDataAdapter(SqlCmd);
                sda.Fill(dt);
            }
            catch
            {
            }
            finally
            {
                con.Close();
            }

            return dt;
        }

        public double CalculaterGRounds(string id)
        {
            double grounds = 0;
            if (con.State == ConnectionState.Open)
                con.Close();
            con.Open();
            // id is converted to Int64 before it is joined into the SQL text, so a non-numeric id
            // throws FormatException here instead of being sent.
            SqlCommand cmn = new SqlCommand("select isnull(grounds,0) from Blackjack_Simulator_SaveResult where save_id=" + Convert.ToInt64(id) + "", con);
            grounds = Convert.ToDouble(cmn.ExecuteScalar());
            con.Close();
            return grounds;
        }
        /// <summary>
        /// Renders the card-count statistics of one save as an HTML table, with one row per count
        /// range plus a total row. Each row's bet units are looked up by its Save_Cards value and
        /// combined with the Player, Betamount and Roundperhour fields to give hourly earnings. The
        /// settings id used for these lookups comes from the settings_id field, not from SaveID. No
        /// rows read means empty output.
        /// </summary>
        public StringBuilder FetchResult_ForUserWithCount(string SaveID)
        {
            StringBuilder Table = new StringBuilder();
            dt = new DataTable();
            try
            {
                SqlCommand SqlCmd = new SqlCommand();
                SqlCmd.CommandText = "SP_Blackjack_Simulator_ResultCount_SBYSaveID";
                SqlCmd.CommandType = CommandType.StoredProcedure;
                SqlCmd.Parameters.AddWithValue("@Save_ID", SaveID);
                SqlCmd.Connection = con;
                con.Open();
                SqlDataAdapter sda = new SqlDataAdapter(SqlCmd);
                sda.Fill(dt);
            }
            catch
            {
            }
            finally
            {
                con.Close();
            }
            if (dt.Rows.Count > 0)
            {
                Table.Append("<table border=1 cellpadding=1 width=70%>");

                Table.Append("");
                Table.Append("<tr bgcolor=#F5F5DC><td colspan=12> <font size=4<b>Cards Counting Statistics</b></font> </td> </tr>");
                Table.Append("");
                Table.Append("<tr bgcolor=#F5F5DC><td colspan=12> <font size=4<b>Method:True Count </b></font> </td> </tr>");
                Table.Append("");
                Table.Append("<tr bgcolor=#F5F5DC><td> From </td> <td> To </td><td>Occurs</td> <td >%Occurs</td><td >EV(%Win)</td></td><td>BetinUnits</td><td>Original bets</td><td>Occurs per hour</td><td>Total earning per hour</td><td>Per bet</td><td>Percentage of earning</td></tr>");
                Table.Append("");
                double totEarninBets = 0, totEarninPhour = 0;
                DataTable routineCount = GetRoutineCount(Convert.ToInt64(settings_id));
                // The extra BetinUnits column is added to the fetched table so the loops below can
                // read bet units per row like any stored column.
                DataColumn newDataBetCol = new DataColumn();
                newDataBetCol.ColumnName = "BetinUnits";
                dt.Columns.Add(newDataBetCol);
                DataTable betInUnits = new DataTable();
                foreach (DataRow dr in dt.Rows)
                {
                    // Save_Cards is matched against 1 to 24, and bet units are fetched for the
                    // matching value. The BetAmt in row 0 of that lookup becomes this row's
                    // BetinUnits.
                    for (int t = 1; t <= 24; t++)
                    {
                        if (Convert.ToInt32(dr["Save_Cards"].ToString()) == t)
                        {
                            betInUnits = GetBet_in_Units(t.ToString(), settings_id);

                        }

                    }
                    dr["BetinUnits"] = betInUnits.Rows[0]["BetAmt"].ToString();

                }

                // This first pass only totals hourly earnings over all rows. It must finish before
                // the rendering pass, because that pass divides each row's earnings by this total.
                for (int j = 0; j < dt.Rows.Count; j++)
                {
                    // Hourly earnings = EV × (stake × occurrences per hour / 100), where stake =
                    // BetinUnits × Player × Betamount and occurrences per hour =
                    // Save_OccursPercent × Roundperhour / 100. Example: EV 2, 4 units, 1 player,
                    // bet 10, 25 percent and 100 rounds per hour give a stake of 40, 25
                    // occurrences and 2 × (40 × 25 / 100) = 20.
                    totEarninBets = Convert.ToDouble(Convert.ToDouble(dt.Rows[j]["Save_EV"].ToString()) * ((Convert.ToDouble(dt.Rows[j]["BetinUnits"].ToString()) * Player * Betamount) * ((Convert.ToDouble(dt.Rows[j]["Save_OccursPercent"].ToString()) * Roundperhour / 100)) / 100));
                    totEarninPhour += totEarninBets;

                }
                for (int j = 0; j < dt.Rows.Count; j++)
                {
                    
                    // The same formula is recomputed for the row being drawn; the running total
                    // from the first pass is left untouched.
                    totEarninBets = Convert.ToDouble(Convert.ToDouble(dt.Rows[j]["Save_EV"].ToString()) * ((Convert.ToDouble(dt.Rows[j]["BetinUnits"].ToString()) * Player * Betamount) * ((Convert.ToDouble(dt.Rows[j]["Save_OccursPercent"].ToString()) * Roundperhour / 100)) / 100));
                   
                    // Even and odd rows differ only in background colour; the cells are built the
                    // same way.
                    if (j % 2 == 0)
                    {
                        // The last cell is this row's share of the hourly total: a row earning 20
                        // of a total of 80 shows 25%. A zero total makes the double division give
                        // NaN or infinity instead of throwing. The per-bet cell is EV × stake /
                        // 100, rounded to a whole number by its format.
                        Table.Append("<tr bgcolor=#F0F8FF><td>" + HttpUtility.HtmlEncode(dt.Rows[j]["Save_From"].ToString()) + "</td><td>" + HttpUtility.HtmlEncode(dt.Rows[j]["Save_To"].ToString()) + "</td><td>" + Convert.ToDouble(dt.Rows[j]["Save_Occurs"]).ToString("#,###.##") + "</td><td >" + Convert.ToDouble(dt.Rows[j]["Save_OccursPercent"]) + "%</td><td >" + string.Format("{0:0.00}", dt.Rows[j]["Save_EV"]) + "%</td><td>" + Convert.ToDouble(dt.Rows[j]["BetinUnits"]).ToString("###,###,###") + "</td><td>$" + Convert.ToDouble(dt.Rows[j]["BetinUnits"].ToString()) * Player * Betamount + "</td><td>" + (Convert.ToDouble(dt.Rows[j]["Save_OccursPercent"].ToString()) * Roundperhour / 100) + "</td><td>$" + Math.Round(totEarninBets, 2).ToString("#,###.##") + "</td> <td>$" + Convert.ToDouble(Convert.ToDouble(dt.Rows[j]["Save_EV"].ToString()) * Convert.ToDouble(dt.Rows[j]["BetinUnits"].ToString()) * Player * Betamount / 100).ToString("###,###,###") + " </td><td>" + Convert.ToDouble(totEarninBets / totEarninPhour * 100).ToString("#,###.##") + "%</td></tr>");
                        Table.Append("");
                    }
                    else
                    {
                        Table.Append("<tr bgcolor=#E8E8E8 ><td>" + HttpUtility.HtmlEncode(dt.Rows[j]["Save_From"].ToString()) + "</td><td>" + HttpUtility.HtmlEncode(dt.Rows[j]["Save_To"].ToString()) + "</td><td>" + Convert.ToDouble(dt.Rows[j]["Save_Occurs"]).ToString("#,###.##") + "</td><td >" + Convert.ToDouble(dt.Rows[j]["Save_OccursPercent"]) + "%</td><td >" + string.Format("{0:0.00}", dt.Rows[j]["Save_EV"]) + "%</td><td>" + Convert.ToDouble(dt.Rows[j]["BetinUnits"]).ToString("###,###,###") + "</td><td>$" + Convert.ToDouble(dt.Rows[j]["BetinUnits"].ToString()) * Player * Betamount + "</td><td>" + (Convert.ToDouble(dt.Rows[j]["Save_OccursPercent"].ToString()) * Roundperhour / 100) + "</td><td>$" + Math.Round(totEarninBets, 2).ToString("#,###.##") + "</td> <td>$" + Convert.ToDouble(Convert.ToDouble(dt.Rows[j]["Save_EV"].ToString()) * Convert.ToDouble(dt.Rows[j]["BetinUnits"].ToString()) * Player * Betamount / 100).ToString("###,###,###") + " </td><td>" + Convert.ToDouble(totEarninBets / totEarninPhour * 100).ToString("#,###.##") + "%</td></tr>");

                        Table.Append("");
                    }
                }
                // The totals row sums occurrences and occurrence percent with DataTable.Compute
                // and derives hourly occurrences from that percent sum. It also shows the earnings
                // total from the first pass.
                Table.Append("<tr bgcolor=#E8E8E8 ><td>Total</td><td></td><td>" + Convert.ToDouble(dt.Compute("Sum(Save_Occurs)", "")).ToString("###,###,###") + "</td><td >" + Convert.ToString(Convert.ToDouble(dt.Compute("Sum(Save_OccursPercent)", ""))) + "%</td><td ></td><td></td><td></td><td>" + ((Convert.ToDouble(dt.Compute("Sum(Save_OccursPercent)", ""))) * Roundperhour / 100).ToString("#,###.##") + "</td><td>" + totEarninPhour.ToString("#,###.##") + "</td><td></td><td></td></tr>");
                Table.Append("");
                Table.Append("</table>");
                Table.Append("");

            }
            return Table;

        }
        
        /// <summary>
        /// Returns active Dealer rows of every saved result under one settings id, joined with the
        /// save and the user settings. AVERAGEEV is the save's CRounds times the row's EV.
        /// Filtering happens in HAVING, after grouping on the selected columns. Errors leave the
        /// table empty.
        /// </summary>
        public DataTable FetchResult_BySettingId(string Settings_ID)
        {
            StringBuilder Table = new StringBuilder();
            dt = new DataTable();
            try
            {

                SqlCommand SqlCmd = new SqlCommand();
                SqlCmd.CommandText = "SELECT SR.Settings_ID, SR.Configration_Name, SR.Start_Time, SR.End_Time, US.UserId, US.UserName,SR.CRounds,SR.CRounds,SR.Simulator_Name,SR.Simulator_Description, \r\nRF.Result_Id, RF.Save_ID, RF.Player_Seq, RF.Player_dealer_flag, RF.Win_Lost_Amount, RF.EV, RF.TOTAL_BETS,RF.BUST,RF.BLACKJACK,RF.WORST_STRIKE, \r\nRF.BEST_STRIKE,RF.LOWEST,RF.HIGHEST, SR.CRounds * RF.EV  AS AVERAGEEV,RF.RecordType\r\nFROM Blackjack_ResultFinal AS RF INNER JOIN\r\nBlackjack_Simulator_SaveResult AS SR ON RF.Save_ID = SR.Save_ID INNER JOIN\r\nBlackjack_Simulator_UserSettings AS US ON SR.Settings_ID = US.Settings_ID\r\nGROUP BY SR.Settings_ID, SR.Configration_Name, SR.Start_Time, SR.End_Time, US.UserId, US.UserName, SR.CRounds,SR.Simulator_Name, SR.Simulator_Description, \r\nRF.Result_Id, RF.Save_ID, RF.Player_Seq, RF.Player_dealer_flag, RF.Win_Lost_Amount, RF.EV, RF.TOTAL_BETS, RF.BUST, RF.BLACKJACK, RF.WORST_STRIKE, \r\nRF.BEST_STRIKE, RF.LOWEST, RF.HIGHEST,RF.Active,RF.RecordType,SR.CRounds\r\nHAVING (SR.Settings_ID = @Settings_ID) AND (RF.Player_Seq = N'Dealer') AND(RF.Active = 1)";
                SqlCmd.Parameters.AddWithValue("@Settings_ID", (object)Settings_ID ?? DBNull.Value);
                SqlCmd.Connection = con;
                con.Open();
                SqlDataAdapter sda = new SqlDataAdapter(SqlCmd);
                sda.Fill(dt);
            }
            catch
            {

            }
            finally
            {
                con.Close();
            }


            return dt;

        }

        /// <summary>
        /// Session wise EV display: results of all players and the dealer for the given settings.
        /// </summary>
        /// <param name="Settings_ID">Settings_ID</param>
        /// <returns>Result</returns>
        public DataTable FetchResult_BySettingId_ForAllPlayer(string Settings_ID)
        {
            StringBuilder Table = new StringBuilder();
            dt = new DataTable();
            try
            {

                SqlCommand SqlCmd = new SqlCommand();
                // AVERAGEEV divides each group's CRounds × EV by the group's summed CRounds. No
                // Player_Seq or Active filter applies here, unlike FetchResult_BySettingId.
                SqlCmd.CommandText = "\r\nSELECT        SR.Settings_ID, SR.Configration_Name, SR.Start_Time, SR.End_Time, US.UserId, US.UserName, SR.CRounds, RF.Result_Id, RF.Save_ID, RF.Player_Seq, \r\n                         RF.Player_dealer_flag, RF.Win_Lost_Amount, RF.EV, RF.TOTAL_BETS, RF.BUST, RF.BLACKJACK, RF.WORST_STRIKE, RF.BEST_STRIKE, RF.LOWEST, \r\n                         RF.HIGHEST, SR.CRounds * RF.EV / SUM(SR.CRounds) AS AVERAGEEV\r\nFROM            dbo.Blackjack_ResultFinal AS RF INNER JOIN\r\n                         dbo.Blackjack_Simulator_SaveResult AS SR ON RF.Save_ID = SR.Save_ID INNER JOIN\r\n                         dbo.Blackjack_Simulator_UserSettings AS US ON SR.Settings_ID = US.Settings_ID\r\nGROUP BY SR.Configration_Name, SR.End_Time, SR.Start_Time, US.UserId, US.UserName, SR.CRounds, RF.Result_Id, RF.Save_ID, RF.Player_Seq, RF.Player_dealer_flag, \r\n                         RF.Win_Lost_Amount, RF.EV, RF.TOTAL_BETS, RF.BUST, RF.BLACKJACK, RF.WORST_STRIKE, RF.BEST_STRIKE, RF.LOWEST, RF.HIGHEST, SR.Settings_ID, \r\n                         SR.CRounds * RF.EV\r\nHAVING        (SR.Settings_ID = @Settings_ID)";
                SqlCmd.Parameters.AddWithValue("@Settings_ID", (object)Settings_ID ?? DBNull.Value);
                SqlCmd.Connection = con;
                con.Open();
                SqlDataAdapter sda = new SqlDataAdapter(SqlCmd);
                sda.Fill(dt);
            }
            catch
            {
            }
            finally
            {
                con.Close();
            }
            return dt;
        }

        /// <summary>
        /// Deletes one saved result through the delete procedure in D mode. Errors are passed on to
        /// the caller, and the finally closes the connection either way.
        /// </summary>
        public void DeleteSavedResult(Int64 saveId)
        {
            try
            {
                SqlCommand SqlCmd = new SqlCommand();
                SqlCmd.CommandText = "SP_Blackjack_Result_D";
                SqlCmd.Parameters.AddWithValue("@Save_ID", saveId);
                SqlCmd.Parameters.AddWithValue("@ModeType", "D");
                SqlCmd.CommandType = CommandType.StoredProcedure;
                SqlCmd.Connection = con;
                con.Open();
                SqlCmd.ExecuteNonQuery();
            }
            catch (Exception Ex)
            {
                throw Ex;
            }
            finally
            {
                con.Close();
            }
        }

         public void DeleteResultBySaveId(Int64 SimID)
        {
            try
            {
                SqlCommand SqlCmd = new SqlCommand();
                SqlCmd.CommandText = "SP_Blackjack_Simulator_DeleteRoutineCountBySaveId";
                SqlCmd.Parameters.AddWithValue("@SimID", SimID);
                SqlCmd.CommandType = CommandType.StoredProcedure;
                SqlCmd.Connection = con;
                con.Open();
                SqlCmd.ExecuteNonQuery();
            }
            catch (Exception Ex)
            {
                throw Ex;
            }
            finally
            {
                con.Close();
            }
        }

        /// <summary>
        /// Deletes every saved result under a settings id in a single procedure call; errors reach
        /// the caller.
        /// </summary>
        public void DeleteAllSavedResult(Int64 SettingsId)
        {
            try
            {
                SqlCommand SqlCmd = new SqlCommand();
                SqlCmd.CommandText = "SP_Blackjack_Result_DeleteAll";
                SqlCmd.Parameters.AddWithValue("@SettingsId", SettingsId);
                SqlCmd.CommandType = CommandType.StoredProcedure;
                SqlCmd.Connection = con;
                con.Open();
                SqlCmd.ExecuteNonQuery();
            }
            catch (Exception Ex)
            {
                throw Ex;
            }
            finally
            {
                con.Close();
            }
        }

        /// <summary>
        /// Clears range rows for a simulator; the _2 and _3 methods below do the same through the
        /// Range2 and Range3 procedures. Each is a separate call that opens and closes the
        /// connection, so running all three is not atomic.
        /// </summary>
        public void DeleteRangeBySimulatorId(Int64 Simulator_Id)
        {
            try
            {
                SqlCommand SqlCmd = new SqlCommand();
                SqlCmd.CommandText = "SP_Blackjack_Range_DeleteAll";
                SqlCmd.Parameters.AddWithValue("@Simulator_Id", Simulator_Id);
                SqlCmd.CommandType = CommandType.StoredProcedure;
                SqlCmd.Connection = con;
                con.Open();
                SqlCmd.ExecuteNonQuery();
            }
            catch (Exception Ex)
            {
                throw Ex;
            }
            finally
            {
                con.Close();
            }
        }

        public void DeleteRangeBySimulatorId_2(Int64 Simulator_Id)
        {
            try
            {
                SqlCommand SqlCmd = new SqlCommand();
                SqlCmd.CommandText = "SP_Blackjack_Range2_DeleteAll";
                SqlCmd.Parameters.AddWithValue("@Simulator_Id", Simulator_Id);
                SqlCmd.CommandType = CommandType.StoredProcedure;
                SqlCmd.Connection = con;
                con.Open();
                SqlCmd.ExecuteNonQuery();
            }
            catch (Exception Ex)
            {
                throw Ex;
            }
            finally
            {
                con.Close();
            }
        }
        public void DeleteRangeBySimulatorId_3(Int64 Simulator_Id)
        {
            try
            {
                SqlCommand SqlCmd = new SqlCommand();
                SqlCmd.CommandText = "SP_Blackjack_Range3_DeleteAll";
                SqlCmd.Parameters.AddWithValue("@Simulator_Id", Simulator_Id);
                SqlCmd.CommandType = CommandType.StoredProcedure;
                SqlCmd.Connection = con;
                con.Open();
                SqlCmd.ExecuteNonQuery();
            }
            catch (Exception Ex)
            {
                throw Ex;
            }
            finally
            {
                con.Close();
            }
        }
        /// <summary>
        /// Inserts card-count rows for save SetID inside one transaction, so either all rows are
        /// stored or none. Each ArrayList entry must be a List&lt;string&gt; in the order
        /// Save_Cards, Save_From, Save_To, Save_Occurs, Save_OccursPercent, Save_EV; empty lists
        /// are skipped. Any failure rolls back and rethrows, and the connection is closed in every
        /// case.
        /// </summary>
        public void SaveCountResult(ArrayList dt, Int64 SetID)
        {
            // Opened outside the try: if Open throws, no transaction exists yet and the exception
            // goes straight to the caller.
            con.Open();
            SqlTransaction SqlTrans = con.BeginTransaction();
            try
            {
                // The foreach casts each element to List<string>; any other element type throws
                // InvalidCastException and rolls everything back.
                foreach (List<string> item in dt)
                {
                    if (item.Count > 0)
                    {
                        SqlCommand SqlCmd = new SqlCommand();
                        // Every command must carry the transaction, because a command on this
                        // connection without it fails while the transaction is open.
                        SqlCmd.Transaction = SqlTrans;
                        // A zero save id means the result head was not saved: no row may be
                        // stored under it, nor under another save's id.
                        if (SetID == 0)
                        {
                            // The check runs only once a non-empty item is reached. An input with
                            // no non-empty items therefore commits nothing and raises no error,
                            // even when SetID is 0.
                            throw new ArgumentException("The result head was not saved: no save id.", "SetID");

                        }
                        SqlCmd.CommandText = "SP_Blackjack_Simulator_ResultCount_IU";
                        SqlCmd.CommandType = CommandType.StoredProcedure;
                        SqlCmd.Parameters.AddWithValue("@Save_ID", SetID);
                        SqlCmd.Parameters.AddWithValue("@Save_Cards", Convert.ToString(item[0]));
                        SqlCmd.Parameters.AddWithValue("@Save_From", Convert.ToString(item[1]));
                        SqlCmd.Parameters.AddWithValue("@Save_To", Convert.ToString(item[2]));
                        SqlCmd.Parameters.AddWithValue("@Save_Occurs", Convert.ToString(item[3]));
                        SqlCmd.Parameters.AddWithValue("@Save_OccursPercent", Convert.ToString(item[4]));
                        SqlCmd.Parameters.AddWithValue("@Save_EV", Convert.ToString(item[5]));
                        SqlCmd.Parameters.AddWithValue("@ModeType", "I");
                        SqlCmd.Connection = con;
                        SqlCmd.ExecuteNonQuery();
                    }
                }
                SqlTrans.Commit();
            }
            catch
            {
                // Rolls back before rethrowing, so rows inserted earlier in the loop are
                // discarded; throw without an argument keeps the original stack trace.
                SqlTrans.Rollback();
                throw;
            }
            finally
            {
                con.Close();
            }
        }
        /// <summary>
        /// Returns the simulator name and description for a settings id as a two-item array. With
        /// no matching row both items stay null; if several rows come back, the last one read wins.
        /// There is no catch, so errors reach the caller.
        /// </summary>
        public string[] GetSimulatorName(string settingId)
        {

            if (con.State == ConnectionState.Open)
                con.Close();
            con.Open();
            SqlCommand cmd = new SqlCommand("select * from Blackjack_Simulators where simulator_id=(select simulator_id from Blackjack_Simulator_UserSettings where settings_id=@settings_id)", con);
            cmd.Parameters.AddWithValue("@settings_id", (object)settingId ?? DBNull.Value);
            SqlDataReader dr = cmd.ExecuteReader();
            string[] strArr = new string[2];
            while (dr.Read())
            {
                strArr[0] = Convert.ToString(dr["simulator_name"]);
                strArr[1] = Convert.ToString(dr["simulator_description"]);
            }
            dr.Close();
            con.Close();
            return strArr;
        }

    }
}
