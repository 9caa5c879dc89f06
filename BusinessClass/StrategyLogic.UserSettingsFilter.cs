/*
 * Loads blackjack simulator settings rows through a filter stored procedure, then enriches each
 * row with several per-row SQL queries keyed on its Settings_ID, and returns the filled table. The
 * first method passes the caller's user id to one procedure. The second passes DBNull for @UserId
 * and @Priroty to a different procedure and otherwise repeats the same per-row steps. Both methods
 * share the class fields dt and con. The returned table is also the one held in dt. Each method
 * reuses one SqlCommand and one adapter for every query, so each query must set CommandText and
 * its parameter before the next Fill. The connection is closed and reopened between queries, and
 * the finally block always closes it.
 */
using System;
using System.Data.SqlClient;

using System.Data;
using BusinessLayer;
using DataLayer;


namespace BusinessLayer
{
    public partial class StrategyLogic:IStrategyLogic
    {
        /// <summary>
        /// Loads the settings that match the filter for obj.Simulator_UserId, then fills each row
        /// with dealer figures, average EV, casino names, game count, average bet, win/loss and
        /// total bets. All of it is written into the returned table.
        /// </summary>
        public DataTable Strategy_Fetch_FromUserSettingForFilter(StrategyObject obj)
        {
           
            // dt is a class field and is replaced on every call, so a table from an earlier call
            // is no longer held here.
            dt = new DataTable();
            try
            {

                // One SqlCommand serves the procedure call and every per-row query that follows.
                // Between uses only its CommandType, parameters and CommandText change.
                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = "SP_Blackjack_Simulator_UserSettings_S_FORFILTER";
                // AddWithValue infers each SQL parameter type from the runtime type of the
                // property value. A property holding a C# null is treated by ADO.NET as a
                // parameter not supplied, unlike DBNull.Value, so the procedure then falls back to
                // its own default or fails.
                cmd.Parameters.AddWithValue("@UserId", obj.Simulator_UserId);
                cmd.Parameters.AddWithValue("@Simulator_Name", obj.Simulator_Name);
                cmd.Parameters.AddWithValue("@Decks_Size", obj.Simulator_Decks);
                cmd.Parameters.AddWithValue("@Blackjack_Pay", obj.Simulator_BJPay);
                cmd.Parameters.AddWithValue("@Counting_Name", obj.Simulator_Count);
                cmd.Parameters.AddWithValue("@Split_Aces_Allowed", obj.Simulator_SplitAce_Allow);
                cmd.Parameters.AddWithValue("@Max_Split", obj.Simulator_MaxSplit_Allow);
                cmd.Parameters.AddWithValue("@Insurance", obj.Simulator_InsuranceA);
                cmd.Parameters.AddWithValue("@Even_Money", obj.Simulator_Even_MoneyA);
                cmd.Parameters.AddWithValue("@Dlr_Hit_Soft", obj.Simulator_DLR_Hit_Name);
                cmd.Parameters.AddWithValue("@Shuffle_AT", obj.Simulator_Suffle_Percent);
                cmd.Parameters.AddWithValue("@Players", obj.Simulator_Player_Count);
                cmd.Parameters.AddWithValue("@Surrender", obj.Simulator_Surrender_Name);
                // The bet amount is passed as the object's string property, so the procedure
                // receives text rather than a number.
                cmd.Parameters.AddWithValue("@BetAmount", obj.Simulator_String_BetAmount);
                cmd.Parameters.AddWithValue("@DoubleOnTwoCards", obj.Simulator_DoubleOnTwoCards);
                cmd.Parameters.AddWithValue("@StrategyType", obj.Simulator_Strategy_Type);
                
                // StoredProcedure makes CommandText be read as a procedure name. The loop later
                // switches the same command to Text for its ad hoc queries.
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Connection = con;
                // Opened before the first Fill. A data adapter leaves an already open connection
                // open, so con is still open when the loop's first query runs.
                con.Open();
                SqlDataAdapter da = new SqlDataAdapter(cmd);
                // The procedure's result set fixes dt's columns. The loop indexes Settings_ID,
                // SDEPR, TotalRound, PerHand, PerRound, PerHour, PerHourPerPlayer,
                // Simulatednewdealerearningperhour, AVERAGEEV, CasinoName, TotalNoOfGame,
                // AverageBets, WinLose and TotalBets by name. A missing column throws when
                // indexed.
                da.Fill(dt);
                
                // Created without a command. It gets cmd at the first per-row query and is reused
                // for every Fill after that.
                SqlDataAdapter da1=new SqlDataAdapter();
                // Changing column values while enumerating dt.Rows is allowed, because no row is
                // added or removed. If the procedure returned no rows, the loop never runs and an
                // empty table is returned.
                foreach(DataRow drow in dt.Rows)
                {
                    // Convert.ToString turns a DBNull id into an empty string. The id is then
                    // bound as a string parameter, not as a number.
                    string SQL_ID = Convert.ToString(drow["Settings_ID"]);
                    // Switches the shared command from a procedure call to plain SQL text for
                    // every query below.
                    cmd.CommandType = CommandType.Text;
                    // Clears the stored procedure's filter parameters, so each per-row query binds
                    // only @Settings_ID.
                    cmd.Parameters.Clear();
                    cmd.Parameters.AddWithValue("@Settings_ID", SQL_ID);
                    // Runs once per settings row, so each match costs several queries. Rows whose
                    // SaveResult, ResultFinal, Players or AlternateData link is missing drop out
                    // of the inner joins and give an empty dtAlternateData.
                    cmd.CommandText = @"SELECT SUM(Blackjack_Simulator_SaveResult.CRounds) as TotalRoundg, 
                                        Blackjack_Simulator_SaveResult.Settings_ID,Blackjack_ResultFinal.Player_Seq,                                                                          
                                        Blackjack_Simulator_AlternateData.Sim_Dealer_Ern_Per_round AS SDEPR,
                                        Blackjack_Simulator_AlternateData.PerHour AS PerHour,
                                        Blackjack_Simulator_AlternateData.Per_Hour_Per_Player AS PerHourPerPlayer,
                                        Blackjack_Simulator_AlternateData.PerRound AS PerRound,
                                        Blackjack_Simulator_AlternateData.PerHand PerHand,
                                        Blackjack_Simulator_AlternateData.TotalRound TotalRound,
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
                                        HAVING (Blackjack_Simulator_SaveResult.Settings_ID = @Settings_ID) AND (Blackjack_ResultFinal.Player_Seq = N'Dealer')";
                    // The adapter holds a reference to cmd, not a copy of its text. Each later
                    // Fill therefore runs whatever CommandText cmd has at that moment.
                    da1.SelectCommand = cmd;
                    DataTable dtAlternateData = new DataTable();
                    // For the first row, con is still open from before the loop. For later rows it
                    // was reopened before the previous row's last query, so this Fill never has to
                    // open it.
                    da1.Fill(dtAlternateData);
                    // Only the first returned row is read. The GROUP BY also includes
                    // HandsPerRound and Players, so one settings id could give more than one row,
                    // and the extra rows are ignored.
                    if(dtAlternateData.Rows.Count>0)
                    {
                    // A value is replaced only when its text is exactly "0.00". A null, "0", "0.0"
                    // or any other zero form is left as it is.
                    if(drow["SDEPR"].ToString()=="0.00")
                    {
                        // The query's raw object is copied into the row. A DBNull there would
                        // replace the "0.00" with a null.
                        drow["SDEPR"] = dtAlternateData.Rows[0]["SDEPR"];
                    }
                    if (drow["TotalRound"].ToString() == "0.00")
                    {
                        drow["TotalRound"] = dtAlternateData.Rows[0]["TotalRound"];
                    }
                    if (drow["PerHand"].ToString() == "0.00")
                    {
                        drow["PerHand"] = dtAlternateData.Rows[0]["PerHand"];
                    }
                    if (drow["PerRound"].ToString() == "0.00")
                    {
                        drow["PerRound"] = dtAlternateData.Rows[0]["PerRound"];
                    }
                    if (drow["PerHour"].ToString() == "0.00")
                    {
                        drow["PerHour"] = dtAlternateData.Rows[0]["PerHour"];
                    }
                    if (drow["PerHourPerPlayer"].ToString() == "0.00")
                    {
                        drow["PerHourPerPlayer"] = dtAlternateData.Rows[0]["PerHourPerPlayer"];
                    }
                    if (drow["Simulatednewdealerearningperhour"].ToString() == "0.00")
                    {
                        drow["Simulatednewdealerearningperhour"] = dtAlternateData.Rows[0]["Simulatednewdealerearningperhour"];
                    }
                    
                    }
                    // Holds one row per saved dealer result, used for the round-weighted average
                    // EV below.
                    DataTable dtSAvedRoundResult = new DataTable();
                    // Each saved result gives its round count and its EV weighted by rounds.
                    // Summing both and dividing gives a round-weighted mean, e.g. 1000 rounds at
                    // EV 2 and 3000 at EV 1 give (2000+3000)/4000 = 1.25.
                    cmd.CommandText = @"SELECT SR.CRounds as TotalRound ,RF.EV * SR.CRounds as EVRound
                    FROM Blackjack_ResultFinal AS RF INNER JOIN
                    Blackjack_Simulator_SaveResult AS SR ON RF.Save_ID = SR.Save_ID
                    where (SR.Settings_ID =@Settings_ID) AND (RF.Player_Seq = N'Dealer')";
                    // cmd already points at con. This assignment keeps the same connection.
                    cmd.Connection = con;
                    // The connection is closed and reopened before each later query. The adapter
                    // only opens a connection it finds closed, so it can never find one left open.
                    con.Close();
                    con.Open();
                    // da1 still has cmd as its SelectCommand, so changing CommandText alone points
                    // the adapter at the next query with the same @Settings_ID.
                    da1.Fill(dtSAvedRoundResult);
                    // The accumulators start at zero for every settings row, so totals never carry
                    // over from the previous row.
                    double dTotalRound = 0;
                    double dEVTotalRound = 0;
                    double dEVTotalbyTotalRound = 0;
                    // The average is only worked out when the dealer query found a row. Without
                    // one, AVERAGEEV is set to "0.00".
                    if (dtAlternateData.Rows.Count > 0)
                    {
                        // An empty result leaves both totals at 0. The guard below then skips the
                        // division, and AVERAGEEV keeps its procedure value.
                        for (int i = 0; i < dtSAvedRoundResult.Rows.Count; i++)
                        {
                            // Rows with a null round count or null EV are skipped, so they add to
                            // neither the rounds nor the EV total.
                            if (dtSAvedRoundResult.Rows[i]["TotalRound"].ToString() != "" && dtSAvedRoundResult.Rows[i]["EVRound"].ToString() != "")
                            {
                                dTotalRound = dTotalRound + Convert.ToDouble(dtSAvedRoundResult.Rows[i]["TotalRound"].ToString());
                                dEVTotalRound = dEVTotalRound + Convert.ToDouble(dtSAvedRoundResult.Rows[i]["EVRound"].ToString());
                            }
                        }
                        // If the weighted EV sums to exactly 0, AVERAGEEV keeps the value the
                        // stored procedure returned. This also keeps the division from running
                        // with zero rounds.
                        if (dEVTotalRound != 0 && dTotalRound != 0)
                        {
                            dEVTotalbyTotalRound = dEVTotalRound / dTotalRound;
                            // Math.Round with a digit count uses round-half-to-even. For example
                            // 1.125 becomes 1.12 and 1.135 would be rounded from its nearest
                            // double. The double is written into AVERAGEEV whatever that column's
                            // declared type is.
                            drow["AVERAGEEV"] = Math.Round(dEVTotalbyTotalRound,2);
                        }
                        
                    }
                    else
                    {
                        // Without a dealer row, the stored procedure's AVERAGEEV is replaced by
                        // the text "0.00" even if it held another value.
                        drow["AVERAGEEV"] = "0.00";
                    }
                    // Lists every casino mapped to the simulator of this setting, one row per
                    // mapping.
                    DataTable dtCasino = new DataTable();
                    cmd.CommandText = @"SELECT dbo.Blackjack_Simulators.Simulator_Id, dbo.Blackjack_Simulators.Simulator_Name, dbo.Blackjack_Simulator_Casino.Casino_Name, 
                    dbo.Blackjack_Simulator_UserSettings.Settings_ID
                    FROM dbo.Blackjack_Simulators INNER JOIN
                    dbo.Blackjack_Simulator_CasinoMapping ON dbo.Blackjack_Simulators.Simulator_Id = dbo.Blackjack_Simulator_CasinoMapping.Simulator_Id INNER JOIN
                    dbo.Blackjack_Simulator_Casino ON dbo.Blackjack_Simulator_CasinoMapping.Casino_Id = dbo.Blackjack_Simulator_Casino.Casino_Id INNER JOIN
                    dbo.Blackjack_Simulator_UserSettings ON dbo.Blackjack_Simulators.Simulator_Id = dbo.Blackjack_Simulator_UserSettings.Simulator_Id
                    WHERE (dbo.Blackjack_Simulator_UserSettings.Settings_ID = @Settings_ID)";
                    cmd.Connection = con;
                    con.Close();
                    con.Open();
                    da1.Fill(dtCasino);
                    string strCasino = "";
                    // No mapping leaves strCasino as "". A "NULL" CasinoName below then becomes an
                    // empty string.
                    if (dtCasino.Rows.Count > 0)
                    {
                        for (int i = 0; i < dtCasino.Rows.Count; i++)
                        {
                            // Names are joined with "<br/>" for HTML display. For example, two
                            // casinos "A" and "B" give "A<br/>B".
                            if(i > 0)
                            {
                                strCasino += "<br/>";
                            }
                            // Names are joined in the order the query returns them, and the query
                            // has no ORDER BY.
                            strCasino += dtCasino.Rows[i]["Casino_Name"].ToString();
                        }
                    }
                    // The joined names are used only when the column holds the literal text
                    // "NULL". A database null renders as "" and is not replaced.
                    if(drow["CasinoName"].ToString()=="NULL")
                    {
                        drow["CasinoName"] = strCasino;    
                    }
                    // Looks up the stored game count for this settings id.
                    cmd.CommandText = @"SELECT BSNOG.No_Of_Game AS TotalNoOfGame
                                        FROM dbo.Blackjack_Simulator_UserSettings AS BSUS
                                        INNER JOIN dbo.Blackjack_Simulator_No_Of_Game AS BSNOG ON BSUS.Settings_ID = BSNOG.Settings_Id
                                        WHERE (BSUS.Settings_ID = @Settings_ID)";
                    DataTable dtTotalNoOfGame = new DataTable();
                    cmd.Connection = con;
                    con.Close();
                    con.Open();
                    // Reuses the adapter, which runs the game-count text now set on cmd.
                    da1.Fill(dtTotalNoOfGame);
                    if (dtTotalNoOfGame.Rows.Count > 0)
                    {
                        // Only the first row is used when a settings id has more than one
                        // No_Of_Game row.
                        drow["TotalNoOfGame"] = dtTotalNoOfGame.Rows[0]["TotalNoOfGame"].ToString();
                    }

                    // Grouping by CRounds gives one row per distinct round count. Only the first
                    // group's ratio is used. Integer columns would make this an integer division.
                    cmd.CommandText =  @"SELECT SUM(RF.TOTAL_BETS)/SUM(SR.CRounds) AS AverageBets
	                                    FROM dbo.Blackjack_Simulator_SaveResult AS SR INNER JOIN
                                        dbo.Blackjack_ResultFinal AS RF ON SR.Save_ID = RF.Save_ID						 
                                        GROUP BY SR.Settings_ID, SR.CRounds,RF.Player_Seq
                                        HAVING (SR.Settings_ID = @Settings_ID) AND (RF.Player_Seq = N'Dealer')";
                    DataTable dtAvgBetPerGame = new DataTable();
                    cmd.Connection = con;
                    con.Close();
                    con.Open();
                    // If the sum of CRounds in the first group is 0, SQL Server raises a
                    // divide-by-zero error, which Fill throws as a SqlException and the catch
                    // rethrows.
                    da1.Fill(dtAvgBetPerGame);
                    if (dtAvgBetPerGame.Rows.Count > 0)
                    {
                        // The ratio is stored as text. With no matching group, AverageBets keeps
                        // the procedure's value.
                        drow["AverageBets"] = dtAvgBetPerGame.Rows[0]["AverageBets"].ToString();
                    }

                    // The sum is divided by 1000 in SQL. An aggregate with no WHERE matches still
                    // returns one row, so the ISNULL makes the result 0 rather than null.
                    cmd.CommandText = @"SELECT ISNULL(ISNULL(SUM(RF.Win_Lost_Amount),0),0)/1000 As WinLose
                                        FROM   dbo.Blackjack_ResultFinal AS RF
                                        INNER JOIN dbo.Blackjack_Simulator_SaveResult AS SR ON SR.Save_ID = RF.Save_ID
			                            WHERE (SR.Settings_ID = @Settings_ID) AND (RF.Player_Seq = N'Dealer')";
                    DataTable dtSUMGameWL = new DataTable();
                    cmd.Connection = con;
                    con.Close();
                    con.Open();
                    // The aggregate always returns one row, so the Rows.Count check below always
                    // passes for this query.
                    da1.Fill(dtSUMGameWL);
                    if (dtSUMGameWL.Rows.Count > 0)
                    {
                        double dWinLose = Convert.ToDouble(dtSUMGameWL.Rows[0]["WinLose"]);
                        drow["WinLose"] = dWinLose;
                    }

                    // Null bets count as 0, and the total is shown in thousands, e.g. 250000 in
                    // bets gives 250. Integer columns would cut off the remainder.
                    cmd.CommandText = @"SELECT ISNULL((ISNULL(SUM(ISNUll(RF.TOTAL_BETS,0)),0))/1000,0) As TotalBets
                                                   FROM dbo.Blackjack_ResultFinal AS RF INNER JOIN
                                                   dbo.Blackjack_Simulator_SaveResult AS SR ON RF.Save_ID = SR.Save_ID
                                            WHERE (SR.Settings_ID = @Settings_ID) AND (RF.Player_Seq = N'Dealer')";
                    DataTable dtSUMGameTB = new DataTable();
                    cmd.Connection = con;
                    con.Close();
                    con.Open();
                    // Like the win/loss query, this aggregate returns one row even when no dealer
                    // result matches, giving 0.
                    da1.Fill(dtSUMGameTB);
                    if (dtSUMGameTB.Rows.Count > 0)
                    {
                        // Stored as a double. For example, a sum of 1,234,000 in bets is written
                        // as 1234.
                        double dTotalBets = Convert.ToDouble(dtSUMGameTB.Rows[0]["TotalBets"]);
                        drow["TotalBets"] = dTotalBets;
                    }

                }
                // Marks the filled-in values as unchanged, so the returned table shows no pending
                // edits.
                dt.AcceptChanges();
            }
            catch (Exception)
            {
                // Rethrows the caught exception unchanged with its original stack trace. The
                // finally block still runs first and closes con.
                throw;
            }
            finally
            {
                // Closes the shared connection on every path, including after a failure.
                con.Close();
            }
            
        // The table returned is the same object held in dt until the next call to either method
        // replaces it.
        return dt;
        }

        public DataTable Strategy_Fetch_From_UserSetting_WithoutUserId(StrategyObject obj) 
        {
            // Replaces the shared dt field, so a table returned earlier by either method is no
            // longer the one held in it.
            dt = new DataTable();
            try
            {

                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = "SP_Blackjack_Simulator_UserSettings_FORFILTER";
                // DBNull.Value is sent as an explicit SQL NULL, unlike a C# null, which would drop
                // the parameter from the call.
                cmd.Parameters.AddWithValue("@UserId", System.DBNull.Value);
                cmd.Parameters.AddWithValue("@Simulator_Name", obj.Simulator_Name);
                cmd.Parameters.AddWithValue("@Decks_Size", obj.Simulator_Decks);
                cmd.Parameters.AddWithValue("@Blackjack_Pay", obj.Simulator_BJPay);
                cmd.Parameters.AddWithValue("@Counting_Name", obj.Simulator_Count);
                cmd.Parameters.AddWithValue("@Split_Aces_Allowed", obj.Simulator_SplitAce_Allow);
                cmd.Parameters.AddWithValue("@Max_Split", obj.Simulator_MaxSplit_Allow);
                cmd.Parameters.AddWithValue("@Insurance", obj.Simulator_InsuranceA);
                cmd.Parameters.AddWithValue("@Even_Money", obj.Simulator_Even_MoneyA);
                cmd.Parameters.AddWithValue("@Dlr_Hit_Soft", obj.Simulator_DLR_Hit_Name);
                cmd.Parameters.AddWithValue("@Shuffle_AT", obj.Simulator_Suffle_Percent);
                cmd.Parameters.AddWithValue("@Players", obj.Simulator_Player_Count);
                cmd.Parameters.AddWithValue("@Surrender", obj.Simulator_Surrender_Name);
                // @Priroty is passed only to this procedure and is always NULL.
                cmd.Parameters.AddWithValue("@Priroty", System.DBNull.Value);
                cmd.Parameters.AddWithValue("@BetAmount", obj.Simulator_String_BetAmount);
                cmd.Parameters.AddWithValue("@DoubleOnTwoCards", obj.Simulator_DoubleOnTwoCards);
                cmd.Parameters.AddWithValue("@StrategyType", obj.Simulator_Strategy_Type);
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Connection = con;
                // Closes con first in case an earlier use left it open, since Open on an open
                // connection throws.
                con.Close();
                con.Open();
                // Fills dt with the filtered settings rows. The same column names as in the first
                // method are indexed in the loop below.
                SqlDataAdapter da = new SqlDataAdapter(cmd);
                da.Fill(dt);

                // The adapter for all per-row queries. It gets cmd as its SelectCommand at the
                // first query and keeps it from then on.
                SqlDataAdapter da2 = new SqlDataAdapter();
                foreach (DataRow drow in dt.Rows)
                {
                    // Convert.ToString gives "" for a DBNull id. The query is still run and then
                    // matches no settings row.
                    string SQL_ID = Convert.ToString(drow["Settings_ID"]);
                    cmd.CommandType = CommandType.Text;
                    // Removes every procedure parameter so that @Settings_ID is the only one bound
                    // to each ad hoc query.
                    cmd.Parameters.Clear();
                    cmd.Parameters.AddWithValue("@Settings_ID", SQL_ID);
                    // If the inner joins find no dealer row, dtTotalround comes back empty. The
                    // fill-in steps below are then skipped and AVERAGEEV is set to "0.00".
                    cmd.CommandText =  @"SELECT SUM(Blackjack_Simulator_SaveResult.CRounds) as TotalRoundg, 
                                        Blackjack_Simulator_SaveResult.Settings_ID,Blackjack_ResultFinal.Player_Seq,                                                                          
                                        Blackjack_Simulator_AlternateData.Sim_Dealer_Ern_Per_round AS SDEPR,
                                        Blackjack_Simulator_AlternateData.PerHour AS PerHour,
                                        Blackjack_Simulator_AlternateData.Per_Hour_Per_Player AS PerHourPerPlayer,
                                        Blackjack_Simulator_AlternateData.PerRound AS PerRound,
                                        Blackjack_Simulator_AlternateData.PerHand PerHand,
                                        Blackjack_Simulator_AlternateData.TotalRound TotalRound,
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
                                        HAVING (Blackjack_Simulator_SaveResult.Settings_ID = @Settings_ID) AND (Blackjack_ResultFinal.Player_Seq = N'Dealer')";
                    // From here on, changing cmd.CommandText is enough to point the adapter at the
                    // next query.
                    da2.SelectCommand = cmd;
                    DataTable dtTotalround = new DataTable();
                    // con is still open here, either from before the loop or from the previous
                    // row's last reopen.
                    da2.Fill(dtTotalround);
                    
                    // Only the first row of dtTotalround supplies values. Every later row is
                    // ignored.
                    if(dtTotalround.Rows.Count>0)
                    {
                    // A value is replaced only when its text is exactly "0.00". Any other form of
                    // zero, or a null, is left unchanged.
                    if(drow["SDEPR"].ToString()=="0.00")
                    {
                        // Copies the raw value, so a null in the alternate data replaces the
                        // "0.00".
                        drow["SDEPR"] = dtTotalround.Rows[0]["SDEPR"];
                    }
                    if(drow["TotalRound"].ToString()=="0.00")
                    {
                        drow["TotalRound"]=dtTotalround.Rows[0]["TotalRound"];
                    }
                    if(drow["PerHand"].ToString()=="0.00")
                    {
                        drow["PerHand"]=dtTotalround.Rows[0]["PerHand"];
                    }
                    if (drow["PerRound"].ToString() == "0.00")
                    {
                        drow["PerRound"] = dtTotalround.Rows[0]["PerRound"];
                    }
                    if (drow["PerHour"].ToString() == "0.00")
                    {
                        drow["PerHour"] = dtTotalround.Rows[0]["PerHour"];
                    }
                    if (drow["PerHourPerPlayer"].ToString() == "0.00")
                    {
                        drow["PerHourPerPlayer"] = dtTotalround.Rows[0]["PerHourPerPlayer"];
                    }
                    if (drow["Simulatednewdealerearningperhour"].ToString() == "0.00")
                    {
                        drow["Simulatednewdealerearningperhour"] = dtTotalround.Rows[0]["Simulatednewdealerearningperhour"];
                    }
                    
                    }
                    // Saved dealer results for this setting, each giving its round count and EV
                    // multiplied by its rounds.
                    DataTable dtSavedRoundResult = new DataTable();
                    // Gives a round-weighted EV. For example, 500 rounds at EV -1 and 1500 rounds
                    // at EV 3 give (-500 + 4500) / 2000 = 2.
                    cmd.CommandText = @"SELECT SR.CRounds as TotalRound ,RF.EV * SR.CRounds as EVRound
                    FROM Blackjack_ResultFinal AS RF INNER JOIN
                    Blackjack_Simulator_SaveResult AS SR ON RF.Save_ID = SR.Save_ID
                    where (SR.Settings_ID =@Settings_ID) AND (RF.Player_Seq = N'Dealer')";
                    cmd.Connection = con;
                    con.Close();
                    // Reopened after closing, as for every query below, so each Fill starts on a
                    // freshly opened connection.
                    con.Open();
                    da2.Fill(dtSavedRoundResult);
                    // Reset for each settings row, so no totals leak from one row into the next.
                    double dTotalRound = 0;
                    double dEVTotalRound = 0;
                    double dEVTotalbyTotalRound = 0;
                    if (dtTotalround.Rows.Count > 0)
                    {
                        // An empty result keeps both totals at zero. The guard below then leaves
                        // AVERAGEEV as the procedure returned it.
                        for (int i = 0; i < dtSavedRoundResult.Rows.Count; i++)
                        {
                            // Rows with a null round count or null EV are left out of both totals,
                            // so they do not skew the weighted mean.
                            if (dtSavedRoundResult.Rows[i]["TotalRound"].ToString() != "" && dtSavedRoundResult.Rows[i]["EVRound"].ToString() != "")
                            {
                                // Values are converted from their string form with the current
                                // culture.
                                dTotalRound = dTotalRound + Convert.ToDouble(dtSavedRoundResult.Rows[i]["TotalRound"].ToString());
                                dEVTotalRound = dEVTotalRound + Convert.ToDouble(dtSavedRoundResult.Rows[i]["EVRound"].ToString());
                            }
                        }
                        // An EV total of exactly 0 leaves the AVERAGEEV value from the stored
                        // procedure in place, and avoids dividing by zero rounds.
                        if (dEVTotalRound != 0 && dTotalRound != 0)
                        {
                            dEVTotalbyTotalRound = dEVTotalRound / dTotalRound;
                            // Rounded to two places with round-half-to-even, which is Math.Round's
                            // default mode.
                            drow["AVERAGEEV"] = Math.Round(dEVTotalbyTotalRound,2);
                        }
                        
                    }
                    else
                    {
                        // Without a dealer row, any AVERAGEEV the procedure returned is
                        // overwritten with "0.00".
                        drow["AVERAGEEV"] = "0.00";
                    }

                    // Gets every casino mapped to the simulator of this setting.
                    DataTable dtCasino = new DataTable();
                    cmd.CommandText = @"SELECT dbo.Blackjack_Simulators.Simulator_Id, dbo.Blackjack_Simulators.Simulator_Name, dbo.Blackjack_Simulator_Casino.Casino_Name, 
                    dbo.Blackjack_Simulator_UserSettings.Settings_ID
                    FROM dbo.Blackjack_Simulators INNER JOIN
                    dbo.Blackjack_Simulator_CasinoMapping ON dbo.Blackjack_Simulators.Simulator_Id = dbo.Blackjack_Simulator_CasinoMapping.Simulator_Id INNER JOIN
                    dbo.Blackjack_Simulator_Casino ON dbo.Blackjack_Simulator_CasinoMapping.Casino_Id = dbo.Blackjack_Simulator_Casino.Casino_Id INNER JOIN
                    dbo.Blackjack_Simulator_UserSettings ON dbo.Blackjack_Simulators.Simulator_Id = dbo.Blackjack_Simulator_UserSettings.Simulator_Id
                    WHERE (dbo.Blackjack_Simulator_UserSettings.Settings_ID = @Settings_ID)";
                    cmd.Connection = con;
                    con.Close();
                    con.Open();
                    da2.Fill(dtCasino);
                    // Stays empty when no casino is mapped.
                    string strCasino = "";
                    if (dtCasino.Rows.Count > 0)
                    {
                        // For example, three names "A", "B" and "C" become "A<br/>B<br/>C", with
                        // the separator only between names.
                        for (int i = 0; i < dtCasino.Rows.Count; i++)
                        {
                            if (i > 0)
                            {
                                strCasino += "<br/>";
                            }
                            strCasino += dtCasino.Rows[i]["Casino_Name"].ToString();
                        }
                    }
                    // The value is replaced only when it is the literal text "NULL", not when it
                    // is a database null.
                    if (drow["CasinoName"].ToString() == "NULL")
                    {
                        // When no casino matched, a "NULL" CasinoName becomes an empty string.
                        drow["CasinoName"] = strCasino;
                    }
                    // The stored game count for this settings id.
                    cmd.CommandText = @"SELECT BSNOG.No_Of_Game AS TotalNoOfGame
                                        FROM dbo.Blackjack_Simulator_UserSettings AS BSUS
                                        INNER JOIN dbo.Blackjack_Simulator_No_Of_Game AS BSNOG ON BSUS.Settings_ID = BSNOG.Settings_Id
                                        WHERE (BSUS.Settings_ID = @Settings_ID)";
                    DataTable dtTotalNoOfGame = new DataTable();
                    cmd.Connection = con;
                    con.Close();
                    con.Open();
                    da2.Fill(dtTotalNoOfGame);
                    if (dtTotalNoOfGame.Rows.Count > 0)
                    {
                        // Only the first row is used. With no row, TotalNoOfGame keeps the
                        // procedure's value.
                        drow["TotalNoOfGame"] = dtTotalNoOfGame.Rows[0]["TotalNoOfGame"].ToString();
                    }

                    // One row per distinct CRounds. Only the first row's ratio is kept.
                    cmd.CommandText = @"SELECT SUM(RF.TOTAL_BETS)/SUM(SR.CRounds) AS AverageBets
	                                    FROM dbo.Blackjack_Simulator_SaveResult AS SR INNER JOIN
                                        dbo.Blackjack_ResultFinal AS RF ON SR.Save_ID = RF.Save_ID						 
                                        GROUP BY SR.Settings_ID, SR.CRounds,RF.Player_Seq
                                        HAVING (SR.Settings_ID = @Settings_ID) AND (RF.Player_Seq = N'Dealer')";
                    DataTable dtAvgBetPerGame = new DataTable();
                    cmd.Connection = con;
                    con.Close();
                    con.Open();
                    // A zero CRounds sum in a group makes SQL Server raise a divide-by-zero error.
                    // Fill throws it, and the catch rethrows it.
                    da2.Fill(dtAvgBetPerGame);
                    if (dtAvgBetPerGame.Rows.Count > 0)
                    {
                        // Stored as the text of the first group's ratio.
                        drow["AverageBets"] = dtAvgBetPerGame.Rows[0]["AverageBets"].ToString();
                    }

                    // The dealer's win/loss is summed and divided by 1000. If Win_Lost_Amount is
                    // an integer column, a sum of -12500 gives -12, because the division
                    // truncates. Otherwise it gives -12.5.
                    cmd.CommandText = @"SELECT ISNULL(ISNULL(SUM(RF.Win_Lost_Amount),0),0)/1000 As WinLose
                                        FROM   dbo.Blackjack_ResultFinal AS RF
                                        INNER JOIN dbo.Blackjack_Simulator_SaveResult AS SR ON SR.Save_ID = RF.Save_ID
			                            WHERE (SR.Settings_ID = @Settings_ID) AND (RF.Player_Seq = N'Dealer')";
                    DataTable dtSUMGameWL = new DataTable();
                    cmd.Connection = con;
                    con.Close();
                    con.Open();
                    da2.Fill(dtSUMGameWL);
                    // This aggregate always returns exactly one row, so this branch always runs.
                    if (dtSUMGameWL.Rows.Count > 0)
                    {
                        // Never DBNull, because of the ISNULL in the query.
                        double dWinLose = Convert.ToDouble(dtSUMGameWL.Rows[0]["WinLose"]);
                        drow["WinLose"] = dWinLose;
                    }

                    // The result is in thousands, and null bets count as zero.
                    cmd.CommandText = @"SELECT ISNULL((ISNULL(SUM(ISNUll(RF.TOTAL_BETS,0)),0))/1000,0) As TotalBets
                                                   FROM dbo.Blackjack_ResultFinal AS RF INNER JOIN
                                                   dbo.Blackjack_Simulator_SaveResult AS SR ON RF.Save_ID = SR.Save_ID
                                            WHERE (SR.Settings_ID = @Settings_ID) AND (RF.Player_Seq = N'Dealer')";
                    DataTable dtSUMGameTB = new DataTable();
                    cmd.Connection = con;
                    con.Close();
                    con.Open();
                    // Like the win/loss query, it returns one row with 0 when nothing matches.
                    da2.Fill(dtSUMGameTB);
                    if (dtSUMGameTB.Rows.Count > 0)
                    {
                        // For example, bets summing to 250000 are written as 250.
                        double dTotalBets = Convert.ToDouble(dtSUMGameTB.Rows[0]["TotalBets"]);
                        drow["TotalBets"] = dTotalBets;
                    }
                }
                // Clears the row states set by the edits above, so every row reads as Unchanged.
                dt.AcceptChanges();

            }
            catch (Exception)
            {
                // Rethrows unchanged with the original stack trace, after finally has closed con.
                throw;
            }
            finally
            {
                // Closes the shared connection on both the success path and the failure path.
                con.Close();
            }

            // Returns the same table object that dt now holds.
            return dt;
        }

        
    }
}
