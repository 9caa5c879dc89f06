/*
 * Loads blackjack simulator settings and their Dealer result figures from SQL Server into
 * DataTables. The two summary fetches first load settings rows through a stored procedure. For
 * each row they then reuse one SqlCommand, switched to text with an @SID parameter, to fill or
 * overwrite figures such as earnings per round, hour and player, average EV, casino names and
 * totals. The remaining methods each run a single stored procedure and return its rows. All
 * methods replace the shared dt member and use the class's connection, opening it themselves and
 * closing it in finally, so each expects that connection to be closed when called.
 */
using DataLayer;
using System;
using System.Data.SqlClient;
using System.Data;


namespace BusinessLayer
{
    public partial class StrategyLogic : IStrategyLogic
    {
        /// <summary>
        /// Loads every saved setting row and then fills in, row by row, the derived figures that
        /// came back as "0.00", along with average EV, casino names, game count, average bet,
        /// win/loss and total bets, using the Dealer result rows for that setting. Any exception
        /// reaches the caller after the connection is closed.
        /// </summary>
        public DataTable Strategy_Fetch_FromUserSetting()
        {
            // A new table is assigned on every call, so a table handed back by an earlier call is
            // not refilled or changed here.
            dt = new DataTable();
            StrategyObject obj = new StrategyObject();

            try
            {
                SqlCommand cmd = new SqlCommand();

                cmd.CommandText = "SP_Blackjack_Simulator_UserSettings_S";
                // The id goes to the procedure as SQL NULL rather than a specific setting, so no
                // single setting is asked for.
                cmd.Parameters.AddWithValue("@Settings_ID", DBNull.Value);
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Connection = con;
                // The connection is opened before Fill; Fill leaves a connection it finds open
                // still open, so later fills in the loop run on it.
                con.Open();
                // This adapter keeps cmd as its select command, so each later da.Fill runs
                // whatever text and parameters cmd holds at that moment, not this procedure call.
                SqlDataAdapter da = new SqlDataAdapter(cmd);
                da.Fill(dt);


                SqlDataAdapter objsqldataadapter1 = new SqlDataAdapter();
                foreach (DataRow item in dt.Rows)
                {
                    // The row's id is read as text and sent as the @SID value for every query run
                    // for this row.
                    string SID = Convert.ToString(item["Settings_ID"]);
                    cmd.CommandType = CommandType.Text;
                    // Clearing first drops the procedure's @Settings_ID and the previous row's
                    // @SID, so @SID with the current row's value is the only parameter the text
                    // queries see.
                    cmd.Parameters.Clear();
                    cmd.Parameters.AddWithValue("@SID", SID);
                    // Groups the Dealer result rows of this setting, summing CRounds, and carries
                    // the figures stored for the setting alongside; HAVING keeps only the group
                    // for @SID and Player_Seq 'Dealer', so zero rows come back when that setting
                    // has no Dealer results.
                    cmd.CommandText = @"SELECT SUM(Blackjack_Simulator_SaveResult.CRounds) as TotalRound, 
                                        Blackjack_Simulator_SaveResult.Settings_ID,Blackjack_ResultFinal.Player_Seq,                                                                          
                                        Blackjack_Simulator_AlternateData.Sim_Dealer_Ern_Per_round AS SDEPR,
                                        Blackjack_Simulator_AlternateData.PerHour AS PerHour,
                                        Blackjack_Simulator_AlternateData.Per_Hour_Per_Player AS PerHourPerPlayer,
                                        Blackjack_Simulator_AlternateData.PerRound AS PerRound,
                                        Blackjack_Simulator_AlternateData.PerHand AS PerHand,
                                        Blackjack_Simulator_AlternateData.TotalRound AS TotalRound,
                                        Blackjack_Simulator_AlternateData.Simulated_New_Dealer_Earning_Per_Hour AS Simulatednewdealerearningperhour

                                        FROM  Blackjack_ResultFinal 
                                        INNER JOIN Blackjack_Simulator_SaveResult ON Blackjack_ResultFinal.Save_ID = Blackjack_Simulator_SaveResult.Save_ID 

                                        INNER JOIN Blackjack_Simulator_UserSettings ON Blackjack_Simulator_SaveResult.Settings_ID = Blackjack_Simulator_UserSettings.Settings_ID

                                        INNER JOIN Blackjack_Simulator_Players ON Blackjack_Simulator_UserSettings.Player_Id = Blackjack_Simulator_Players.Player_Id    

                                        INNER JOIN Blackjack_Simulator_AlternateData ON  Blackjack_Simulator_AlternateData.Settings_ID =  Blackjack_Simulator_UserSettings.Settings_ID              

                                        GROUP BY Blackjack_Simulator_SaveResult.Settings_ID, Blackjack_ResultFinal.Player_Seq,Blackjack_Simulator_UserSettings.HandsPerRound, 
                                        Blackjack_Simulator_Players.Players,
                                        Blackjack_Simulator_AlternateData.Sim_Dealer_Ern_Per_round,
                                        Blackjack_Simulator_AlternateData.PerHour,
                                        Blackjack_Simulator_AlternateData.Per_Hour_Per_Player,
                                        Blackjack_Simulator_AlternateData.PerRound,
                                        Blackjack_Simulator_AlternateData.PerHand,
                                        Blackjack_Simulator_AlternateData.TotalRound,
                                        Blackjack_Simulator_AlternateData.Simulated_New_Dealer_Earning_Per_Hour
                                        HAVING (Blackjack_Simulator_SaveResult.Settings_ID = @SID) AND (Blackjack_ResultFinal.Player_Seq = N'Dealer')";


                    SqlDataAdapter objsqldataadapter = new SqlDataAdapter();
                    objsqldataadapter.SelectCommand = cmd;
                    DataTable dt1 = new DataTable();


                    // A second adapter is wrapped around the same cmd, so this fill runs the
                    // grouped query just set above.
                    objsqldataadapter.Fill(dt1);
                    // Only the first returned row is used; with no row every loaded figure is left
                    // as it came from the procedure.
                    if (dt1.Rows.Count>0)
                    {
                        // A figure is replaced only when its text form is exactly "0.00"; for
                        // example a loaded 0.00 becomes the query's SDEPR, while 12.50 or a value
                        // printing as "0" stays unchanged.
                        if (item["SDEPR"].ToString() == "0.00")
                        {
                            item["SDEPR"] = dt1.Rows[0]["SDEPR"];
                        }
                        if (item["TotalRound"].ToString() == "0.00")
                        {
                            item["TotalRound"] = dt1.Rows[0]["TotalRound"];
                        }
                        if (item["PerHand"].ToString() == "0.00")
                        {
                            item["PerHand"] = dt1.Rows[0]["PerHand"];
                        }
                        if (item["PerRound"].ToString() == "0.00")
                        {
                            item["PerRound"] = dt1.Rows[0]["PerRound"];
                        }
                        if (item["PerHour"].ToString() == "0.00")
                        {
                            item["PerHour"] = dt1.Rows[0]["PerHour"];
                        }
                        if (item["PerHourPerPlayer"].ToString() == "0.00")
                        {
                            item["PerHourPerPlayer"] = dt1.Rows[0]["PerHourPerPlayer"];
                        }
                        if (item["Simulatednewdealerearningperhour"].ToString() == "0.00")
                        {
                            item["Simulatednewdealerearningperhour"] = dt1.Rows[0]["Simulatednewdealerearningperhour"];
                        }
                    }

                    DataTable dt2 = new DataTable();
                    // Lists each Dealer result for the setting with its rounds and EV weighted by
                    // those rounds, feeding the average EV below; da runs it because it shares
                    // cmd.
                    cmd.CommandText = @"SELECT SR.CRounds as TotalRound ,RF.EV * SR.CRounds as EVRound
                    FROM Blackjack_ResultFinal AS RF INNER JOIN
                    Blackjack_Simulator_SaveResult AS SR ON RF.Save_ID = SR.Save_ID
                    where (SR.Settings_ID =@SID) AND (RF.Player_Seq = N'Dealer')";
                    cmd.Connection = con;
                    // Closing and reopening gives the next fill a freshly opened connection while
                    // cmd stays bound to it.
                    con.Close();
                    con.Open();       
                    da.Fill(dt2);
                    double totalround = 0;
                    double totalevround = 0;
                    double averageev = 0;
                    // The average is computed only when the grouped query above found a Dealer
                    // row; otherwise the else branch writes the text "0.00".
                    if (dt1.Rows.Count > 0)
                    {
                        for (int i = 0; i < dt2.Rows.Count; i++)
                        {
                            // A DBNull cell prints as empty text, so rows missing rounds or
                            // weighted EV are left out of both totals.
                            if (dt2.Rows[i]["TotalRound"].ToString() != "" && dt2.Rows[i]["EVRound"].ToString() != "")
                            {
                                totalround = totalround + Convert.ToDouble(dt2.Rows[i]["TotalRound"].ToString());
                                totalevround = totalevround + Convert.ToDouble(dt2.Rows[i]["EVRound"].ToString());

                            }


                        }
                        // Both totals must be non-zero before dividing; if either is zero,
                        // AVERAGEEV keeps the value the procedure returned.
                        if (totalevround!=0 && totalround !=0)
                        {
                            // A round-weighted mean: rows of 100 rounds at EV -0.05 and 300 rounds
                            // at EV -0.01 give -8 over 400 rounds, so AVERAGEEV becomes -0.02.
                            averageev = totalevround / totalround;
                            item["AVERAGEEV"] = Math.Round(averageev, 2);
                        }
                        
                    }
                    else
                    {
                        // Written as text rather than a number.
                        item["AVERAGEEV"] = "0.00";
                    }

                    // Joins the setting's simulator to every casino mapped to it, giving one row
                    // per casino name.
                    cmd.CommandText = @"SELECT dbo.Blackjack_Simulators.Simulator_Id, dbo.Blackjack_Simulators.Simulator_Name, dbo.Blackjack_Simulator_Casino.Casino_Name, 
                    dbo.Blackjack_Simulator_UserSettings.Settings_ID
                    FROM dbo.Blackjack_Simulators INNER JOIN
                    dbo.Blackjack_Simulator_CasinoMapping ON dbo.Blackjack_Simulators.Simulator_Id = dbo.Blackjack_Simulator_CasinoMapping.Simulator_Id INNER JOIN
                    dbo.Blackjack_Simulator_Casino ON dbo.Blackjack_Simulator_CasinoMapping.Casino_Id = dbo.Blackjack_Simulator_Casino.Casino_Id INNER JOIN
                    dbo.Blackjack_Simulator_UserSettings ON dbo.Blackjack_Simulators.Simulator_Id = dbo.Blackjack_Simulator_UserSettings.Simulator_Id
                    WHERE (dbo.Blackjack_Simulator_UserSettings.Settings_ID = @SID)";
                    DataTable dtCasiono = new DataTable();
                    cmd.Connection = con;
                    con.Close();
                    con.Open();
                    da.Fill(dtCasiono);
                    // Starts empty, so a setting with no mapped casino produces an empty string.
                    string CasinoNames = "";
                    if (dtCasiono.Rows.Count > 0)
                    {
                        for (int i = 0; i < dtCasiono.Rows.Count; i++)
                        {
                            if (i>0)
                            {
                                // The separator is added before every name but the first, so names
                                // A and B become "A<br/>B".
                                CasinoNames = CasinoNames + "<br/>";
                            }
                            CasinoNames = CasinoNames + dtCasiono.Rows[i]["Casino_Name"].ToString() ;
                        }
                    }
                    //Assign casino only when there is no defined in database
                    if (item["CasinoName"].ToString() == "NULL")
                    {
                        // The test compares with the literal text "NULL"; a DBNull cell prints as
                        // empty text and so does not match and is left as it is.
                        item["CasinoName"] = CasinoNames;
                    }



                    // Reads the game count stored for this setting; only the first row is copied,
                    // as text, and the loaded value stays when there is none.
                    cmd.CommandText = @"SELECT BSNOG.No_Of_Game AS TotalNoOfGame
                                        FROM dbo.Blackjack_Simulator_UserSettings AS BSUS
                                        INNER JOIN dbo.Blackjack_Simulator_No_Of_Game AS BSNOG ON BSUS.Settings_ID = BSNOG.Settings_Id
                                        WHERE (BSUS.Settings_ID = @SID)";
                    DataTable dt3 = new DataTable();
                    cmd.Connection = con;
                    con.Close();
                    con.Open();
                    da.Fill(dt3);
                    if (dt3.Rows.Count > 0)
                    {
                        item["TotalNoOfGame"] = dt3.Rows[0]["TotalNoOfGame"].ToString();
                    }


                    // Because CRounds is in the GROUP BY, one row comes back per distinct CRounds
                    // value of the setting's Dealer results, and only the first of them is copied
                    // below.
                    cmd.CommandText = @"SELECT SUM(RF.TOTAL_BETS)/SUM(SR.CRounds) AS AverageBets
	                                    FROM dbo.Blackjack_Simulator_SaveResult AS SR INNER JOIN
                                        dbo.Blackjack_ResultFinal AS RF ON SR.Save_ID = RF.Save_ID						 
                                        GROUP BY SR.Settings_ID, SR.CRounds,RF.Player_Seq
                                        HAVING (SR.Settings_ID = @SID) AND (RF.Player_Seq = N'Dealer')";
                    DataTable dt4 = new DataTable();
                    cmd.Connection = con;
                    con.Close();
                    con.Open();
                    da.Fill(dt4);
                    if (dt4.Rows.Count > 0)
                    {
                        // Stored as text; when no row matches, the loaded AverageBets stays.
                        item["AverageBets"] = dt4.Rows[0]["AverageBets"].ToString();
                    }

                    // An aggregate without GROUP BY returns one row even when nothing matches, and
                    // ISNULL turns that empty sum into 0, so WinLose becomes 0 rather than DBNull;
                    // a summed amount of 25000 gives 25.
                    cmd.CommandText = @"SELECT ISNULL(ISNULL(SUM(RF.Win_Lost_Amount),0),0)/1000 As WinLose
                                        FROM   dbo.Blackjack_ResultFinal AS RF
                                        INNER JOIN dbo.Blackjack_Simulator_SaveResult AS SR ON SR.Save_ID = RF.Save_ID
			                            WHERE (SR.Settings_ID = @SID) AND (RF.Player_Seq = N'Dealer')";
                    DataTable dt5 = new DataTable();
                    cmd.Connection = con;
                    con.Close();
                    con.Open();
                    da.Fill(dt5);
                    if (dt5.Rows.Count > 0)
                    {
                        // Converted to double so the column receives a number rather than the
                        // reader's decimal or integer type.
                        double WinLose = Convert.ToDouble(dt5.Rows[0]["WinLose"]);
                        item["WinLose"] = WinLose;
                    }

                    // The inner ISNULL counts a missing TOTAL_BETS as 0 for that row, and the
                    // outer ones make an empty match yield 0, so this always returns one numeric
                    // row; bets summing to 40000 give 40.
                    cmd.CommandText = @"SELECT ISNULL((ISNULL(SUM(ISNUll(RF.TOTAL_BETS,0)),0))/1000,0) As TotalBets
                                                   FROM dbo.Blackjack_ResultFinal AS RF INNER JOIN
                                                   dbo.Blackjack_Simulator_SaveResult AS SR ON RF.Save_ID = SR.Save_ID
                                            WHERE (SR.Settings_ID = @SID) AND (RF.Player_Seq = N'Dealer')";
                    DataTable dt6 = new DataTable();
                    cmd.Connection = con;
                    con.Close();
                    con.Open();
                    da.Fill(dt6);
                    if (dt6.Rows.Count > 0)
                    {
                        double TotalBets = Convert.ToDouble(dt6.Rows[0]["TotalBets"]);
                        item["TotalBets"] = TotalBets;
                    }

                }

                // Marks every filled-in figure as unchanged, so the returned rows carry no pending
                // edits.
                dt.AcceptChanges();
            }
            catch
            {
                // Rethrows with the original stack trace; the finally block still closes the
                // connection first.
                throw;
            }
            finally
            {
                // Runs on success and on an exception alike, so the shared connection is closed
                // before the table is returned or the error reaches the caller.
                con.Close();
            }

            // Returned only when no exception occurred, with every settings row updated in place.
            return dt;
        }

        /// <summary>
        /// Loads the rows for one setting through the alternate-table procedure and fills them like
        /// the all-settings fetch, except that the per-round, per-hand and per-hour figures are
        /// computed from the summed Dealer win/loss instead of read from stored data, and the
        /// simulated dealer earning per hour is always overwritten when it can be computed.
        /// </summary>
        public DataTable Strategy_Fetch_FromAlternateTable(int Settings_ID)
        {
            dt = new DataTable();
            StrategyObject obj = new StrategyObject();
            try
            {

                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = "SP_Blackjack_Simulator_UserSettings_For_Alternate_Table";
                // Unlike the all-settings fetch, a concrete id is passed, so only the rows the
                // procedure returns for that setting are processed.
                cmd.Parameters.AddWithValue("@Settings_ID", Settings_ID);
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Connection = con;
                con.Open();
                SqlDataAdapter da = new SqlDataAdapter(cmd);
                da.Fill(dt);

                SqlDataAdapter objsqldataadapter1 = new SqlDataAdapter();
                foreach (DataRow item in dt.Rows)
                {
                    string SID = Convert.ToString(item["Settings_ID"]);
                    cmd.CommandType = CommandType.Text;
                    cmd.Parameters.Clear();
                    // Each row's own Settings_ID is used as @SID even though the loaded rows were
                    // already selected by Settings_ID.
                    cmd.Parameters.AddWithValue("@SID", SID);
                    // All figures derive from summed win/loss over summed rounds: -5000 over 1000
                    // rounds gives SDEPR and PerRound -5, times HandsPerRound 60 gives PerHour
                    // -300, and divided by 5 players gives PerHand -1 and PerHourPerPlayer -60.
                    cmd.CommandText = @"SELECT SUM(Blackjack_Simulator_SaveResult.CRounds) as TotalRound, Blackjack_Simulator_SaveResult.Settings_ID,Blackjack_ResultFinal.Player_Seq, 
                                                        SUM(Blackjack_ResultFinal.Win_Lost_Amount) / SUM(Blackjack_Simulator_SaveResult.CRounds) AS SDEPR, 
                                                        (SUM(Blackjack_ResultFinal.Win_Lost_Amount) /SUM(Blackjack_Simulator_SaveResult.CRounds)) / Blackjack_Simulator_Players.Players AS PerHand, 
                                                        SUM(Blackjack_ResultFinal.Win_Lost_Amount) /SUM(Blackjack_Simulator_SaveResult.CRounds) AS PerRound, 
                                                        (SUM(Blackjack_ResultFinal.Win_Lost_Amount) /SUM(Blackjack_Simulator_SaveResult.CRounds)) * Blackjack_Simulator_UserSettings.HandsPerRound As PerHour, 
                                                        ((SUM(Blackjack_ResultFinal.Win_Lost_Amount) / SUM(Blackjack_Simulator_SaveResult.CRounds)) * Blackjack_Simulator_UserSettings.HandsPerRound)/ Blackjack_Simulator_Players.Players AS PerHourPerPlayer
                                                        FROM  Blackjack_ResultFinal
                                                        INNER JOIN Blackjack_Simulator_SaveResult ON Blackjack_ResultFinal.Save_ID = Blackjack_Simulator_SaveResult.Save_ID 

                                                        INNER JOIN Blackjack_Simulator_UserSettings ON Blackjack_Simulator_SaveResult.Settings_ID =  Blackjack_Simulator_UserSettings.Settings_ID

                                                        INNER JOIN Blackjack_Simulator_Players  ON Blackjack_Simulator_UserSettings.Player_Id = Blackjack_Simulator_Players.Player_Id

                                                        GROUP BY Blackjack_Simulator_SaveResult.Settings_ID, Blackjack_ResultFinal.Player_Seq,Blackjack_Simulator_UserSettings.HandsPerRound, 
                                                        Blackjack_Simulator_Players.Players
                                                        HAVING (Blackjack_Simulator_SaveResult.Settings_ID =  @SID) AND (Blackjack_ResultFinal.Player_Seq = N'Dealer')";

                    SqlDataAdapter objsqldataadapter = new SqlDataAdapter();
                    objsqldataadapter.SelectCommand = cmd;
                    DataTable dt1 = new DataTable();


                    objsqldataadapter.Fill(dt1);
                    // As in the all-settings fetch, only figures whose text is exactly "0.00" are
                    // replaced, and only from the first returned row.
                    if (dt1.Rows.Count > 0)
                    {
                        if (item["SDEPR"].ToString() == "0.00")
                        {
                            item["SDEPR"] = dt1.Rows[0]["SDEPR"];
                        }
                        if (item["TotalRound"].ToString() == "0.00")
                        {
                            item["TotalRound"] = dt1.Rows[0]["TotalRound"];
                        }
                        if (item["PerHand"].ToString() == "0.00")
                        {
                            item["PerHand"] = dt1.Rows[0]["PerHand"];
                        }
                        if (item["PerRound"].ToString() == "0.00")
                        {
                            item["PerRound"] = dt1.Rows[0]["PerRound"];
                        }
                        if (item["PerHour"].ToString() == "0.00")
                        {
                            item["PerHour"] = dt1.Rows[0]["PerHour"];
                        }
                        if (item["PerHourPerPlayer"].ToString() == "0.00")
                        {
                            item["PerHourPerPlayer"] = dt1.Rows[0]["PerHourPerPlayer"];
                        }
                    }
                    // Dealer earning per hour is the negated hourly result minus tips and expense:
                    // SDEPR -5 with HandsPerRound 60 gives 300, and with 20 tips and 30 expense
                    // the result is 250.
                    cmd.CommandText = @"SELECT Blackjack_Simulator_SaveResult.Settings_ID, Blackjack_ResultFinal.Player_Seq, SUM(Blackjack_ResultFinal.Win_Lost_Amount)/ SUM(Blackjack_Simulator_SaveResult.CRounds) AS SDEPR, 
                         SUM(Blackjack_ResultFinal.Win_Lost_Amount)/ SUM(Blackjack_Simulator_SaveResult.CRounds) AS PerRound, 
                         Blackjack_Simulator_UserSettings.Expense_Income, Blackjack_Simulator_UserSettings.Tips_Per_Hour, 
                         (((SUM(Blackjack_ResultFinal.Win_Lost_Amount) /SUM(Blackjack_Simulator_SaveResult.CRounds)) * Blackjack_Simulator_UserSettings.HandsPerRound)*-1)-Blackjack_Simulator_UserSettings.Tips_Per_Hour-Blackjack_Simulator_UserSettings.Expense_Income As Simulatednewdealerearningperhour                         
                        FROM Blackjack_ResultFinal INNER JOIN
                        Blackjack_Simulator_SaveResult ON Blackjack_ResultFinal.Save_ID = Blackjack_Simulator_SaveResult.Save_ID INNER JOIN
                        Blackjack_Simulator_UserSettings ON Blackjack_Simulator_SaveResult.Settings_ID = Blackjack_Simulator_UserSettings.Settings_ID INNER JOIN
                        Blackjack_SimulatorMapping ON Blackjack_Simulator_UserSettings.Simulator_Id = Blackjack_SimulatorMapping.Simulator_Id
                        GROUP BY Blackjack_Simulator_SaveResult.Settings_ID, Blackjack_ResultFinal.Player_Seq, Blackjack_Simulator_UserSettings.Expense_Income, 
                        Blackjack_Simulator_UserSettings.Tips_Per_Hour,Blackjack_Simulator_UserSettings.HandsPerRound
                        HAVING (Blackjack_Simulator_SaveResult.Settings_ID = @SID) AND (Blackjack_ResultFinal.Player_Seq = N'Dealer')";

                    // The same adapter is pointed at cmd again; since cmd's text has changed, this
                    // fill runs the earning query.
                    objsqldataadapter.SelectCommand = cmd;
                    DataTable dt4 = new DataTable();


                    objsqldataadapter.Fill(dt4);
                    if (dt4.Rows.Count > 0)
                    {
                        // A DBNull cell is not a C# null, but it prints as empty text, so the
                        // second test is what keeps a missing result from replacing the loaded
                        // value.
                        if (dt4.Rows[0]["Simulatednewdealerearningperhour"] != null && dt4.Rows[0]["Simulatednewdealerearningperhour"].ToString() != "")
                        {
                            // Unlike the other figures, this one is overwritten regardless of what
                            // the row held.
                            item["Simulatednewdealerearningperhour"] = dt4.Rows[0]["Simulatednewdealerearningperhour"];
                        }

                    }

                   
                    DataTable dt2 = new DataTable();
                    // Same round-weighted EV input as the all-settings fetch, run through da
                    // because it shares cmd.
                    cmd.CommandText = @"SELECT SR.CRounds as TotalRound ,RF.EV * SR.CRounds as EVRound
                    FROM Blackjack_ResultFinal AS RF INNER JOIN
                    Blackjack_Simulator_SaveResult AS SR ON RF.Save_ID = SR.Save_ID
                    where (SR.Settings_ID =@SID) AND (RF.Player_Seq = N'Dealer')";
                    cmd.Connection = con;
                    con.Close();
                    con.Open();
                    da.Fill(dt2);
                    double totalround = 0;
                    double totalevround = 0;
                    double averageev = 0;
                    // Depends on the first grouped query having found a Dealer row; otherwise
                    // AVERAGEEV is set to the text "0.00".
                    if (dt1.Rows.Count > 0)
                    {
                        for (int i = 0; i < dt2.Rows.Count; i++)
                        {
                            if (dt2.Rows[i]["TotalRound"].ToString() != "" && dt2.Rows[i]["EVRound"].ToString() != "")
                            {
                                totalround = totalround + Convert.ToDouble(dt2.Rows[i]["TotalRound"].ToString());
                                totalevround = totalevround + Convert.ToDouble(dt2.Rows[i]["EVRound"].ToString());

                            }


                        }
                        if (totalevround != 0 && totalround != 0)
                        {
                            averageev = totalevround / totalround;
                            // Rounded to two places; if either total is zero, the loaded AVERAGEEV
                            // is kept.
                            item["AVERAGEEV"] = Math.Round(averageev, 2);
                        }

                    }
                    else
                    {
                        item["AVERAGEEV"] = "0.00";
                    }


                }

                // Clears the row edit state so the returned table shows no pending changes.
                dt.AcceptChanges();
            }
            catch
            {
            }
            finally
            {
                con.Close();
            }



            // The empty catch lets any exception end the work silently, so the caller receives
            // whatever rows were loaded and updated up to that point, or an empty table.
            return dt;
        }

        /// <summary>
        /// Returns the raw procedure rows for the setting id carried in obj, with none of the
        /// derived figures filled in; any failure yields an empty or partly filled table without an
        /// error.
        /// </summary>
        public DataTable Strategy_Fetch_FromUserSettingBySettingID(StrategyObject obj)
        {
            dt = new DataTable();
            try
            {
                SqlCommand cmd = new SqlCommand();

                cmd.CommandText = "SP_Blackjack_Simulator_UserSettings_S";
                // The same procedure as the all-settings fetch, but given obj's setting id instead
                // of NULL.
                cmd.Parameters.AddWithValue("@Settings_ID", obj.Simulator_SettingId);
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Connection = con;
                con.Open();
                SqlDataAdapter da = new SqlDataAdapter(cmd);
                da.Fill(dt);
            }
            catch
            {
            }
            finally
            {
                con.Close();
            }

            // The connection is already closed by finally here, whether or not the fill succeeded.
            return dt;
        }

        /// <summary>
        /// Returns the casino rows the procedure gives for obj's setting id; errors are discarded
        /// and leave the table empty or partly filled.
        /// </summary>
        public DataTable CasinoName_Fetch_ByStrategyId(StrategyObject obj)
        {
            dt = new DataTable();
            try
            {
                SqlCommand cmd = new SqlCommand();

                cmd.CommandText = "SP_Blackjack_CasinoName_SID";
                // This procedure's parameter is spelled @Settings_Id, which must match its
                // declaration on the server.
                cmd.Parameters.AddWithValue("@Settings_Id", obj.Simulator_SettingId);
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Connection = con;
                con.Open();
                SqlDataAdapter da = new SqlDataAdapter(cmd);
                da.Fill(dt);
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
        /// Returns every row of the count start/end procedure, which takes no parameters; on
        /// failure the table comes back empty or partly filled.
        /// </summary>
        public DataTable Strategy_Fetch_FromCountStartEnd()
        {
            dt = new DataTable();
            StrategyObject obj = new StrategyObject();
            try
            {
                SqlCommand cmd = new SqlCommand();

                cmd.CommandText = "SP_Blackjack_Simulator_CountStartEnd_S";
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Connection = con;
                con.Open();
                SqlDataAdapter da = new SqlDataAdapter(cmd);
                da.Fill(dt);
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
        /// Returns every row of the bet amount procedure, run with no parameters; any exception is
        /// discarded and the connection closed.
        /// </summary>
        public DataTable Strategy_Fetch_FromBetAmount()
        {
            dt = new DataTable();
            StrategyObject obj = new StrategyObject();
            try
            {
                SqlCommand cmd = new SqlCommand();

                cmd.CommandText = "SP_Blackjack_Simulator_BetAmount_S";
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Connection = con;
                con.Open();
                SqlDataAdapter da = new SqlDataAdapter(cmd);
                da.Fill(dt);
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
        /// Returns every row of the include-double procedure, run with no parameters; errors are
        /// discarded.
        /// </summary>
        public DataTable Strategy_Fetch_FromIncludeDouble()
        {
            dt = new DataTable();
            StrategyObject obj = new StrategyObject();
            try
            {
                SqlCommand cmd = new SqlCommand();

                cmd.CommandText = "SP_Blackjack_Simulator_IncludeDouble_S";
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Connection = con;
                con.Open();
                SqlDataAdapter da = new SqlDataAdapter(cmd);
                da.Fill(dt);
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
        /// Returns every row of the card counting procedure, run with no parameters; errors are
        /// discarded.
        /// </summary>
        public DataTable Strategy_Fetch_FromCardCounting()
        {
            dt = new DataTable();
            StrategyObject obj = new StrategyObject();
            try
            {
                SqlCommand cmd = new SqlCommand();

                cmd.CommandText = "SP_Blackjack_Simulator_CardCounting_S";
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Connection = con;
                con.Open();
                SqlDataAdapter da = new SqlDataAdapter(cmd);
                da.Fill(dt);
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
        /// Returns every row of the procedure behind the 20Cards lookup, run with no parameters;
        /// errors are discarded.
        /// </summary>
        public DataTable Strategy_Fetch_From20Cards()
        {
            dt = new DataTable();
            StrategyObject obj = new StrategyObject();
            try
            {
                SqlCommand cmd = new SqlCommand();

                cmd.CommandText = "SP_Blackjack_Simulator_20Cards_S";
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Connection = con;
                con.Open();
                SqlDataAdapter da = new SqlDataAdapter(cmd);
                da.Fill(dt);
            }
            catch
            {
            }
            finally
            {
                // Closed here on every path so the next fetch can open the shared connection
                // again.
                con.Close();
            }

            return dt;
        }
    }
}
