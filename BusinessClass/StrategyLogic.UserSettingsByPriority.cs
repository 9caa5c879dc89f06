/*
 * Builds the rows behind the saved-settings listings and handles several small lookups and writes
 * for the blackjack simulator tables. Each of the two listing methods runs a filter procedure into
 * the shared dt field. For every returned row, it then rewrites one SqlCommand, which now carries
 * only @Settings_Id, to run seven follow-up queries whose results patch or fill that row's dealer
 * figures, average EV, casino names, game count, average bets, win/loss and total bets. The other
 * methods each build their own command on the shared con connection and either fill dt, return a
 * count, or execute a procedure. Methods that open con themselves close it in finally, while the
 * count and role readers let Fill open and close it.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using DataLayer;
using BusinessLayer;

namespace BusinessLayer
{
    /// <summary>
    /// Data access for saved table-rule settings: listing them with dealer figures, counting
    /// settings and saved results, reading roles, and mapping or removing casinos. Every method
    /// shares the one connection field, and most of them replace the shared table field, so one
    /// instance should not serve two calls at once.
    /// </summary>
    public partial class StrategyLogic : IStrategyLogic 
    {
            

        #region Get Fetch_From_UserSetting_WithUserId_ByPriority in saved table
        /// <summary>
        /// Lists the user's saved settings through the filter procedure, then fills in dealer
        /// earnings, average EV, casino names, game count, average bets, win/loss and total bets
        /// for each row. Any exception reaches the caller after the connection is closed.
        /// </summary>
        public DataTable Strategy_Fetch_From_UserSetting_WithUserId_ByPriority(StrategyObject obj)
        {
            
             // Assigning a new table to the shared dt field does not touch any table returned by
             // an earlier call. Those callers keep their own reference, and the field now points
             // here.
             dt = new DataTable();
            try
            {
                // One command object serves the whole method. It first runs the filter procedure
                // and is then rewritten in place for every follow-up query, and both adapters
                // below point at it.
                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = "SP_Blackjack_Simulator_UserSettings_FORFILTER";
                // AddWithValue infers each SQL type from the .NET type of the property value. A
                // property holding a C# null, rather than DBNull.Value, is treated by SQL Server
                // as a parameter that was not supplied.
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
                cmd.Parameters.AddWithValue("@Priroty", obj.Simulator_UserPriority);
                cmd.Parameters.AddWithValue("@BetAmount", obj.Simulator_String_BetAmount);
                cmd.Parameters.AddWithValue("@DoubleOnTwoCards", obj.Simulator_DoubleOnTwoCards);
                // @StrategyType is sent only by this listing. The admin listing further down calls
                // a different procedure without it.
                cmd.Parameters.AddWithValue("@StrategyType", obj.Simulator_Strategy_Type);
                // The command type is set after the parameters. It is switched to Text inside the
                // loop, because the same command object is reused there.
                cmd.CommandType = System.Data.CommandType.StoredProcedure;
                cmd.Connection = con;
                   
                // The connection is opened before the first Fill, so Fill leaves it open
                // afterwards. The dealer query at the top of the first loop pass runs on this same
                // open connection.
                con.Open();
                
                // Because the adapter is built on cmd, its SelectCommand is that very object. Each
                // later sda.Fill in the loop therefore runs the CommandText and parameters cmd
                // holds at that moment.
                SqlDataAdapter sda = new SqlDataAdapter(cmd);
                // The procedure's result must contain Settings_ID, SDEPR, TotalRound, PerHand,
                // PerRound, PerHour, PerHourPerPlayer, Simulatednewdealerearningperhour,
                // AVERAGEEV, CasinoName, TotalNoOfGame, AverageBets, WinLose and TotalBets. Each
                // of these is read or written below by name.
                sda.Fill(dt);

                // This adapter takes the reused command as its select command on each pass of the
                // loop.
                SqlDataAdapter sda1 = new SqlDataAdapter();
               // Only field values are changed inside the loop, never the Rows collection, which
               // is what lets foreach run over dt.Rows while it is edited. When the procedure
               // returns no rows, the loop is skipped and the empty table is returned with the
               // procedure's columns.
               foreach(DataRow dr in dt.Rows)  
               {
                   // Convert.ToString gives an empty string for DBNull. The id is sent to every
                   // follow-up query as a string parameter.
                   String Settings_Id = Convert.ToString(dr["Settings_ID"]);
                   // Clearing the parameters drops all the filter parameters, so every query that
                   // follows runs with @Settings_Id alone.
                   cmd.Parameters.Clear();
                   cmd.Parameters.AddWithValue("@Settings_Id", Settings_Id);
                   
                   // Text is needed for the SELECT statements below. Left as StoredProcedure, the
                   // command would treat the SQL text as a procedure name.
                   cmd.CommandType = CommandType.Text;
                   // This query returns dealer rows only (Player_Seq = N'Dealer') for one setting.
                   // The HAVING clause does the filtering after grouping, so the result has one
                   // row per group, and only the first row is read.
                   cmd.CommandText = "SELECT SUM(Blackjack_Simulator_SaveResult.CRounds) as TotalRoundg, "
                                            + " Blackjack_Simulator_SaveResult.Settings_ID,Blackjack_ResultFinal.Player_Seq,"
                                            + " Blackjack_Simulator_AlternateData.Sim_Dealer_Ern_Per_round AS SDEPR,"
                                            + " Blackjack_Simulator_AlternateData.PerHour AS PerHour,"

                                            + " Blackjack_Simulator_AlternateData.Per_Hour_Per_Player AS PerHourPerPlayer,"
                                            + " Blackjack_Simulator_AlternateData.PerRound AS PerRound,"
                                            + " Blackjack_Simulator_AlternateData.PerHand PerHand,"
                                            + " Blackjack_Simulator_AlternateData.TotalRound TotalRound,"
                                            + " Blackjack_Simulator_AlternateData.Simulated_New_Dealer_Earning_Per_Hour"
                                            + " AS Simulatednewdealerearningperhour"

                                            + " FROM  Blackjack_ResultFinal "
                                            + " INNER JOIN Blackjack_Simulator_SaveResult ON Blackjack_ResultFinal.Save_ID = Blackjack_Simulator_SaveResult.Save_ID "

                                            + " INNER JOIN Blackjack_Simulator_UserSettings ON Blackjack_Simulator_SaveResult.Settings_ID = Blackjack_Simulator_UserSettings.Settings_ID"

                                            + " INNER JOIN Blackjack_Simulator_Players ON Blackjack_Simulator_UserSettings.Player_Id = Blackjack_Simulator_Players.Player_Id    "

                                            + " INNER JOIN Blackjack_Simulator_AlternateData ON  Blackjack_Simulator_AlternateData.Settings_ID =  Blackjack_Simulator_UserSettings.Settings_ID              "

                                            + " GROUP BY Blackjack_Simulator_SaveResult.Settings_ID, Blackjack_ResultFinal.Player_Seq,Blackjack_Simulator_UserSettings.HandsPerRound, "
                                            + " Blackjack_Simulator_Players.Players,"
                                            + " Blackjack_Simulator_AlternateData.Sim_Dealer_Ern_Per_round,"
                                            + " Blackjack_Simulator_AlternateData.PerHour,"
                                            + " Blackjack_Simulator_AlternateData.Per_Hour_Per_Player,"
                                            + " Blackjack_Simulator_AlternateData.PerRound,"
                                            + " Blackjack_Simulator_AlternateData.PerHand,"
                                            + " Blackjack_Simulator_AlternateData.TotalRound,"
                                            + " Blackjack_Simulator_AlternateData.Simulated_New_Dealer_Earning_Per_Hour "
                                            + " HAVING (Blackjack_Simulator_SaveResult.Settings_ID = @Settings_Id) AND (Blackjack_ResultFinal.Player_Seq = N'Dealer')";                    
                                            
                   
                   // SelectCommand is set again on every pass, but it is the same cmd object each
                   // time, so the adapter always runs the current text.
                   sda1.SelectCommand = cmd;
                   DataTable dt_DealerCal = new DataTable();
                   // On the first pass this runs on the connection left open by the procedure
                   // fill. On later passes it runs on the connection reopened for the previous
                   // row's last query, so Fill leaves it open either way.
                   sda1.Fill(dt_DealerCal);
                   // With no dealer row for this setting, the seven figures keep whatever the
                   // procedure returned, including any "0.00".
                   if (dt_DealerCal.Rows.Count > 0)
                   {
                       // A stored figure is replaced only when its text is exactly "0.00". A zero
                       // that formats differently, such as "0", or a null, keeps its value.
                       if (dr["SDEPR"].ToString() == "0.00")
                       {
                           // The lookup value is copied as an object. A DBNull there replaces the
                           // "0.00" with a null rather than a zero.
                           dr["SDEPR"] = dt_DealerCal.Rows[0]["SDEPR"];
                       }
                       if (dr["TotalRound"].ToString() == "0.00")
                       {
                           dr["TotalRound"] = dt_DealerCal.Rows[0]["TotalRound"];
                       }
                       if (dr["PerHand"].ToString() == "0.00")
                       {
                           dr["PerHand"] = dt_DealerCal.Rows[0]["PerHand"];
                       }
                       if (dr["PerRound"].ToString() == "0.00")
                       {
                           dr["PerRound"] = dt_DealerCal.Rows[0]["PerRound"];
                       }
                       if (dr["PerHour"].ToString() == "0.00")
                       {
                           dr["PerHour"] = dt_DealerCal.Rows[0]["PerHour"];
                       }
                       if (dr["PerHourPerPlayer"].ToString() == "0.00")
                       {
                           dr["PerHourPerPlayer"] = dt_DealerCal.Rows[0]["PerHourPerPlayer"];
                       }
                       if (dr["Simulatednewdealerearningperhour"].ToString() == "0.00")
                       {
                           dr["Simulatednewdealerearningperhour"] =
                               dt_DealerCal.Rows[0]["Simulatednewdealerearningperhour"];
                       }
                        
                       
                      
                   }          
                    // Every result table is created fresh on each pass, so a setting with no
                    // matching rows never sees the previous setting's values.
                    DataTable dtAverageEV = new DataTable();

                    // Weights each dealer EV by its round count, so longer runs count for more in
                    // the average.
                    cmd.CommandText = "SELECT SR.CRounds as TotalRound ,RF.EV * SR.CRounds as EVRound"
                                    + " FROM Blackjack_ResultFinal AS RF INNER JOIN "
                                    + " Blackjack_Simulator_SaveResult AS SR ON RF.Save_ID = SR.Save_ID "
                                 + " where (SR.Settings_ID = @Settings_Id) AND (RF.Player_Seq = N'Dealer')";
                     // The connection is closed and reopened before each Fill in this loop. The
                     // first adapter was built on the same command object, so it runs whatever
                     // text the command holds at that moment.
                     cmd.Connection = con;
                    // Close followed by Open hands the next Fill an open connection, which Fill
                    // leaves open. The finally block closes it when the method ends.
                    con.Close();
                    con.Open();
                    
                    sda.Fill(dtAverageEV);
                    // The sums are declared inside the loop, so they start at zero for every
                    // settings row.
                    double TotalRound = 0, EVRound = 0, AverageEV = 0;
                    // The average is computed only when the dealer lookup above found a row.
                    // Otherwise it is forced to "0.00".
                    if (dt_DealerCal.Rows.Count > 0)
                    {
                        for (int i = 0; i < dtAverageEV.Rows.Count; i++)
                        {
                            // A DBNull cell formats as an empty string, so a row missing either
                            // CRounds or EV is left out of both sums rather than counted as zero.
                            // Example: rows (1000, 500) and (2000, null) give TotalRound 1000 and
                            // EVRound 500, an average of 0.5.
                            if (dtAverageEV.Rows[i]["TotalRound"].ToString() != "" && dtAverageEV.Rows[i]["EVRound"].ToString() != "")
                            {
                                TotalRound = TotalRound + Convert.ToDouble(dtAverageEV.Rows[i]["TotalRound"].ToString());
                                EVRound = EVRound + Convert.ToDouble(dtAverageEV.Rows[i]["EVRound"].ToString());
                            }
                        }
                        // If either sum is zero, AVERAGEEV keeps the value the procedure gave.
                        // Example: 1000 rounds at EV 0.5 plus 3000 rounds at EV 0.1 gives 500 +
                        // 300 = 800, and 800 / 4000 = 0.2.
                        if (EVRound != 0 && TotalRound != 0)
                        {
                            AverageEV = EVRound / TotalRound;
                            // Math.Round with two digits rounds halves to the even digit. An exact
                            // 0.125 is stored as 0.12, and 0.375 is stored as 0.38.
                            dr["AVERAGEEV"] = Math.Round(AverageEV, 2);                           
                        }
                    }
                    else
                    {
                        // Any value the procedure gave is replaced here, even a nonzero one.
                        dr["AVERAGEEV"] = "0.00";
                    }
                    DataTable CasinoName = new DataTable();
                    // The join reaches casino names through the simulator that owns the setting,
                    // so every casino mapped to that simulator is listed. There is no ORDER BY, so
                    // the order of the names is whatever the server returns.
                    cmd.CommandText = "SELECT dbo.Blackjack_Simulators.Simulator_Id, dbo.Blackjack_Simulators.Simulator_Name, dbo.Blackjack_Simulator_Casino.Casino_Name, "
                    +"dbo.Blackjack_Simulator_UserSettings.Settings_ID"
                    +" FROM dbo.Blackjack_Simulators INNER JOIN"
                    +" dbo.Blackjack_Simulator_CasinoMapping ON dbo.Blackjack_Simulators.Simulator_Id = dbo.Blackjack_Simulator_CasinoMapping.Simulator_Id INNER JOIN"
                    +" dbo.Blackjack_Simulator_Casino ON dbo.Blackjack_Simulator_CasinoMapping.Casino_Id = dbo.Blackjack_Simulator_Casino.Casino_Id INNER JOIN"
                    +" dbo.Blackjack_Simulator_UserSettings ON dbo.Blackjack_Simulators.Simulator_Id = dbo.Blackjack_Simulator_UserSettings.Simulator_Id"
                    +" WHERE (dbo.Blackjack_Simulator_UserSettings.Settings_ID = @Settings_Id)";
                    
                    // This second new table replaces the one created just above before anything
                    // reads it.
                    CasinoName = new DataTable();
                    cmd.Connection = con;
                    con.Close();
                    con.Open();
                    
                    sda.Fill(CasinoName);
                    
                    // Casino names are joined with an HTML line break for display, for example
                    // "A<br/>B". With no mapping the string stays empty.
                    String CasinoNames = "";
                    // The loop alone would also leave CasinoNames empty for zero rows. The guard
                    // changes nothing in that case.
                    if (CasinoName.Rows.Count > 0)
                    {
                        for (int i = 0; i < CasinoName.Rows.Count; i++)
                        {
                            if (i > 0)
                            {
                                CasinoNames = CasinoNames + "<br/>";
                            }
                            CasinoNames = CasinoNames + CasinoName.Rows[i]["Casino_Name"].ToString();
                        }
                    }
                    // The joined names are written only when the column holds the literal text
                    // "NULL". A real database null formats as an empty string and is left alone.
                    if (dr["CasinoName"].ToString() == "NULL")
                    {
                        // When the column holds "NULL" and the simulator has no mapped casino, the
                        // cell becomes an empty string.
                        dr["CasinoName"] = CasinoNames;
                    }
                    DataTable dtTotalNoOfGames = new DataTable();
                    // The inner join to user settings means a game count is found only while its
                    // setting row exists.
                    cmd.CommandText = "SELECT BSNOG.No_Of_Game AS TotalNoOfGame"
                                    + " FROM dbo.Blackjack_Simulator_UserSettings AS BSUS"
                                    + " INNER JOIN dbo.Blackjack_Simulator_No_Of_Game AS BSNOG ON BSUS.Settings_ID = BSNOG.Settings_Id"
                                    + " WHERE (BSUS.Settings_ID = @Settings_Id)";
                    dtTotalNoOfGames = new DataTable();
                    cmd.Connection = con;
                    con.Close();
                    con.Open();
                    // The shared adapter runs the game-count query here, because cmd now holds
                    // that text.
                    sda.Fill(dtTotalNoOfGames);
                    if (dtTotalNoOfGames.Rows.Count > 0)
                    {
                        // Only the first game-count row is used, and the value is stored as text.
                        dr["TotalNoOfGame"] = dtTotalNoOfGames.Rows[0]["TotalNoOfGame"].ToString();
                    }
                    DataTable dtAverageBets = new DataTable();
                    // The grouping includes CRounds, so each distinct round count makes its own
                    // row. Only the first row's ratio is stored.
                    cmd.CommandText = " SELECT SUM(RF.TOTAL_BETS)/SUM(SR.CRounds) AS AverageBets"
                                    + " FROM dbo.Blackjack_Simulator_SaveResult AS SR INNER JOIN"
                                    + " dbo.Blackjack_ResultFinal AS RF ON SR.Save_ID = RF.Save_ID"                                    
                                    + " GROUP BY SR.Settings_ID, SR.CRounds,RF.Player_Seq"
                                    + " HAVING (SR.Settings_ID = @Settings_Id) AND (RF.Player_Seq = N'Dealer')";
                    // As with the casino table, the table created above is replaced before use.
                    dtAverageBets = new DataTable();
                    cmd.Connection = con;
                    con.Close();
                    con.Open();
                    sda.Fill(dtAverageBets);
                    if (dtAverageBets.Rows.Count > 0)
                    {
                        // Example: dealer bets summing to 5000 over 1000 rounds in the first group
                        // give a ratio of 5, stored as text.
                        dr["AverageBets"] = dtAverageBets.Rows[0]["AverageBets"].ToString();                        
                    }
                    // The win/loss sum is divided by 1000, so a sum of 250000 is shown as 250.
                    // With no dealer rows, the ISNULL gives 0 instead of null.
                    cmd.CommandText = "SELECT ISNULL(ISNULL(SUM(RF.Win_Lost_Amount),0),0)/1000 As WinLose"
                                    +" FROM   dbo.Blackjack_ResultFinal AS RF" 
                                    +" INNER JOIN dbo.Blackjack_Simulator_SaveResult AS SR ON SR.Save_ID = RF.Save_ID"
			                        + " WHERE (SR.Settings_ID = @Settings_Id) AND (RF.Player_Seq = N'Dealer')";

                    // An aggregate query without GROUP BY returns exactly one row even when no
                    // dealer results match. This table therefore always has a row, and in that
                    // case the value is 0.
                    DataTable dtWinLose = new DataTable();
                    cmd.Connection = con;
                    con.Close();
                    con.Open();
                    sda.Fill(dtWinLose);

                    if (dtWinLose.Rows.Count > 0)
                    {
                        dr["WinLose"] = Convert.ToDouble(dtWinLose.Rows[0]["WinLose"]);
                    }
                    // Total bets are scaled by 1000 in the same way, and the ISNULL guards make an
                    // empty result yield 0.
                    cmd.CommandText = "SELECT ISNULL((ISNULL(SUM(ISNUll(RF.TOTAL_BETS,0)),0))/1000,0) As TotalBets"
                                    +" FROM dbo.Blackjack_ResultFinal AS RF INNER JOIN"
                                    +" dbo.Blackjack_Simulator_SaveResult AS SR ON RF.Save_ID = SR.Save_ID"
                                    +" WHERE (SR.Settings_ID = @Settings_Id) AND (RF.Player_Seq = N'Dealer')";

                    // The ungrouped aggregate again returns exactly one row, so the check below
                    // always passes.
                    DataTable dtTotalBets = new DataTable();
                    cmd.Connection = con;
                    con.Close();
                    con.Open();
                    sda.Fill(dtTotalBets);
                    if (dtTotalBets.Rows.Count > 0)
                    {
                        // Stored as a double here, while the admin listing stores a whole number.
                        dr["TotalBets"] = Convert.ToDouble(dtTotalBets.Rows[0]["TotalBets"]);

                    }
              } 
               // Marks the filled-in values as unchanged, so the returned table does not look
               // modified to callers.
               dt.AcceptChanges();
            }

            catch
            {
                // A bare throw rethrows the original exception with its stack trace. The finally
                // block still closes the connection before it leaves the method.
                throw;
            }

            finally
            {
                // This runs on success and on failure, closing the connection opened at the start
                // and reopened throughout the loop.
                con.Close();
            }
            // The same table object also stays in the dt field until the next call replaces it.
            return dt;
        }
        #endregion


        /// <summary>
        /// Counts the user's active settings. Fill opens and closes the connection itself when it
        /// is closed. On any error the method returns 0.
        /// </summary>
        public int GetUserCount(StrategyObject obj)
        {
            // Cnt stays 0 if the query or the parse fails, so a failure returns the same value as
            // a user with no active settings.
            int Cnt = 0;
            dt = new DataTable();
            try
            {
                SqlCommand cmd = new SqlCommand();

                cmd.CommandText = "SELECT COUNT(UserId) AS UId FROM "
                                + "Blackjack_Simulator_UserSettings WHERE UserId = @UserId"
                                + " AND Is_Active= 1";
                // A null user id matches no row and gives 0. Example: three setting rows for the
                // user, two of them with Is_Active = 1, give 2.
                cmd.Parameters.AddWithValue("@UserId", obj.Simulator_UserId);
                cmd.CommandType = CommandType.Text;
                cmd.Connection = con;

                SqlDataAdapter sda = new SqlDataAdapter(cmd);
                sda.Fill(dt);
                // COUNT always returns exactly one row, so row 0 exists whenever the query
                // succeeds.
                Cnt = Convert.ToInt32(dt.Rows[0]["UId"].ToString());
            }

            catch
            {
            }

            finally
            {

            }

            return Cnt;
        }

        /// <summary>
        /// Returns the role rows joined to the given user, all columns from both tables. The table
        /// is empty when the user is not found or the query fails.
        /// </summary>
        public DataTable GetRoleByuserId(UserObject obj)
        {
            // The roles table comes first in SELECT *. Where both tables share a column name such
            // as Role_Id, the adapter keeps the first under its own name and gives the later one a
            // number suffix, such as Role_Id1.
            dt = new DataTable();
            try
            {
                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = "SELECT * FROM Blackjack_Roles BR " 
	                                +"Inner join Blackjack_Simulator_User as BU on BR.Role_Id = BU.Role_Id "
	                                + "WHERE BU.[User_ID] = @User_ID ";
                // The inner join returns nothing for a user whose role id has no row in the roles
                // table.
                cmd.Parameters.AddWithValue("@User_ID", obj.User_ID);
                cmd.CommandType = CommandType.Text;
                cmd.Connection = con;

                SqlDataAdapter sda = new SqlDataAdapter(cmd);
                // The connection is closed at this point, so Fill opens and closes it around the
                // query.
                sda.Fill(dt);
            }
        
               

            catch
            {
                
            }

            finally
            {
               

            }
            return dt;
        }
        /// <summary>
        /// Counts the saved results for one setting. The setting id is taken from Simulator_Id. On
        /// any error the method returns 0.
        /// </summary>
        public int GetUserCount_Maxgame_Played(StrategyObject obj)
        {
            int Cnt = 0;
            // The table is only a holder for the single count row. It also replaces the shared dt
            // field.
            dt = new DataTable();
            try
            {
               SqlCommand cmd = new SqlCommand();
               
                   
                cmd.CommandText = "SELECT COUNT(Settings_ID) AS SId FROM "
                                + "Blackjack_Simulator_SaveResult SR WHERE Settings_ID = @Settings_ID";
                cmd.Parameters.AddWithValue("@Settings_ID", obj.Simulator_Id);
                cmd.CommandType = CommandType.Text;
                cmd.Connection = con;
                
                SqlDataAdapter sda = new SqlDataAdapter(cmd);
                sda.Fill(dt);
                // Example: four saved results for the setting give SId 4. A setting with none
                // gives 0, because COUNT still returns one row.
                Cnt = Convert.ToInt32(dt.Rows[0]["SId"].ToString());
            }

            catch
            {
            }

            finally
            {

            }
            return Cnt;
        }

        #region GetStrategyByUser
        /// <summary>
        /// Runs the per-simulator strategy procedure. The connection is closed again on every
        /// path.
        /// </summary>
        public DataTable GetStrategyByUser(StrategyObject obj)
        {
            dt = new DataTable();
            try
            {
                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = "SP_BlackJack_Simulator_GetStrategyByUser";
                cmd.Parameters.AddWithValue("@Simulator_Id", obj.Simulator_Id);
                cmd.CommandType = System.Data.CommandType.StoredProcedure;
                cmd.Connection = con;
                // Opening before Fill means Fill leaves the connection open, so the catch or
                // finally block is what closes it.
                con.Open();
                SqlDataAdapter sda = new SqlDataAdapter(cmd);
                sda.Fill(dt);
            }

            catch
            {
                // The exception is swallowed here, and the caller gets dt as far as Fill got,
                // often empty, with no sign of the error. The finally block then calls Close
                // again, which has no effect on a closed connection.
                con.Close();
            }

            finally
            {
                con.Close();
            }
            
            // The returned table is also the one now held in the dt field.
            return dt;
        }
        #endregion
        #region Casino_MapWithSimulator

        /// <summary>
        /// Inserts one casino mapping for a simulator. Mode "I" is sent, and a null map id is
        /// passed for the new row. Errors reach the caller, and the connection is always closed.
        /// </summary>
        public void Casino_MapWithSimulator(StrategyObject obj)
        {
            try
            {
                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = "SP_Blackjack_Simulator_CasinoMapping_ID";
                // DBNull.Value is passed explicitly so the parameter is sent as SQL NULL. A C#
                // null would count as not supplied.
                cmd.Parameters.AddWithValue("@Casino_MapId", DBNull.Value);
                cmd.Parameters.AddWithValue("@Simulator_Id", obj.Simulator_Id);
                cmd.Parameters.AddWithValue("@Casino_Id", obj.Simulator_Casino);
                cmd.Parameters.AddWithValue("@ModeType", "I");
                cmd.CommandType = System.Data.CommandType.StoredProcedure;
                cmd.Connection = con;
                // The connection is opened by hand, because ExecuteNonQuery, unlike Fill, does not
                // open it.
                con.Open();
                // The affected-row count is discarded, so only an exception tells the caller that
                // nothing was inserted.
                cmd.ExecuteNonQuery();
            }
            catch
            {
                throw;
            }
            finally
            {
                con.Close();
            }
            
        }
        #endregion

        /// <summary>
        /// Removes the casino mappings of a simulator through its procedure. Errors are rethrown to
        /// the caller, and the connection is closed either way.
        /// </summary>
        public void Delete_Casino_By_Strategy_ID(StrategyObject obj)
        {
            try
            {
                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = "SP_Blackjack_Simulator_DeleteCasino_By_SID";
                // The simulator id is the only input. How many mappings go, including none when
                // the simulator has no mappings, is decided by the procedure.
                cmd.Parameters.AddWithValue("@Simulator_Id", obj.Simulator_Id);
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Connection = con;
                con.Open();
                // No result is read. The method returns nothing whether rows were removed or not.
                cmd.ExecuteNonQuery();
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                con.Close();
            }
        }






        //==================================Delete All Simulation Details from Dashboard======================================//
        public void DeleteAllSimulationDetails()
        {
            // Runs a procedure that takes no parameters, so whatever it deletes is not narrowed by
            // any user, setting or simulator passed from here. The connection is opened for the
            // call and closed in finally, and errors reach the caller.
            try
            {
                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = "SP_Blackjack_DeleteAllSimulationDetails";               
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Connection = con;
                con.Open();
                cmd.ExecuteNonQuery();
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                con.Close();
            }
        }






        #region Get Fetch_From_UserSetting_WithUserId_ByPriority in saved table
        /// <summary>
        /// Builds the same enriched listing as the user version, but starts from the admin strategy
        /// procedure, which takes the same filter values except the strategy type. Each returned
        /// row then goes through the same seven follow-up queries on the one reused command. Here
        /// win/loss and total bets are stored as whole numbers rather than doubles. Exceptions
        /// reach the caller after the connection is closed.
        /// </summary>
        public DataTable Strategy_Fetch_From_UserSetting_WithUserId_AndAdmin_ByPriority(StrategyObject obj)
        {
            
             // As in the user listing, the shared field is reassigned, filled and returned.
             dt = new DataTable();
            try
            {
                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = "SP_Blackjack_Simulator_User_AllAdmin_Strategy";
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
                cmd.Parameters.AddWithValue("@Priroty", obj.Simulator_UserPriority);
                cmd.Parameters.AddWithValue("@BetAmount", obj.Simulator_String_BetAmount);
                cmd.Parameters.AddWithValue("@DoubleOnTwoCards", obj.Simulator_DoubleOnTwoCards);
                cmd.CommandType = System.Data.CommandType.StoredProcedure;
                cmd.Connection = con;
                   
                // Opening first keeps the connection open across the procedure fill and the first
                // dealer query.
                con.Open();
                
                SqlDataAdapter sda = new SqlDataAdapter(cmd);
                // The procedure's result must carry the same columns the loop reads and writes by
                // name, starting with Settings_ID.
                sda.Fill(dt);

                SqlDataAdapter sda1 = new SqlDataAdapter();
               // An empty procedure result skips the loop and returns a table with no rows.
               foreach(DataRow dr in dt.Rows)  
               {
                   String Settings_Id = Convert.ToString(dr["Settings_ID"]);
                   // As in the user listing, every later query in the loop runs with @Settings_Id
                   // only.
                   cmd.Parameters.Clear();
                   cmd.Parameters.AddWithValue("@Settings_Id", Settings_Id);
                   
                   cmd.CommandType = CommandType.Text;
                   cmd.CommandText = "SELECT SUM(Blackjack_Simulator_SaveResult.CRounds) as TotalRoundg, "
                                            + " Blackjack_Simulator_SaveResult.Settings_ID,Blackjack_ResultFinal.Player_Seq,"
                                            + " Blackjack_Simulator_AlternateData.Sim_Dealer_Ern_Per_round AS SDEPR,"
                                            + " Blackjack_Simulator_AlternateData.PerHour AS PerHour,"

                                            + " Blackjack_Simulator_AlternateData.Per_Hour_Per_Player AS PerHourPerPlayer,"
                                            + " Blackjack_Simulator_AlternateData.PerRound AS PerRound,"
                                            + " Blackjack_Simulator_AlternateData.PerHand PerHand,"
                                            + " Blackjack_Simulator_AlternateData.TotalRound TotalRound,"
                                            + " Blackjack_Simulator_AlternateData.Simulated_New_Dealer_Earning_Per_Hour"
                                            + " AS Simulatednewdealerearningperhour"

                                            + " FROM  Blackjack_ResultFinal "
                                            + " INNER JOIN Blackjack_Simulator_SaveResult ON Blackjack_ResultFinal.Save_ID = Blackjack_Simulator_SaveResult.Save_ID "

                                            + " INNER JOIN Blackjack_Simulator_UserSettings ON Blackjack_Simulator_SaveResult.Settings_ID = Blackjack_Simulator_UserSettings.Settings_ID"

                                            + " INNER JOIN Blackjack_Simulator_Players ON Blackjack_Simulator_UserSettings.Player_Id = Blackjack_Simulator_Players.Player_Id    "

                                            + " INNER JOIN Blackjack_Simulator_AlternateData ON  Blackjack_Simulator_AlternateData.Settings_ID =  Blackjack_Simulator_UserSettings.Settings_ID              "

                                            + " GROUP BY Blackjack_Simulator_SaveResult.Settings_ID, Blackjack_ResultFinal.Player_Seq,Blackjack_Simulator_UserSettings.HandsPerRound, "
                                            + " Blackjack_Simulator_Players.Players,"
                                            + " Blackjack_Simulator_AlternateData.Sim_Dealer_Ern_Per_round,"
                                            + " Blackjack_Simulator_AlternateData.PerHour,"
                                            + " Blackjack_Simulator_AlternateData.Per_Hour_Per_Player,"
                                            + " Blackjack_Simulator_AlternateData.PerRound,"
                                            + " Blackjack_Simulator_AlternateData.PerHand,"
                                            + " Blackjack_Simulator_AlternateData.TotalRound,"
                                            + " Blackjack_Simulator_AlternateData.Simulated_New_Dealer_Earning_Per_Hour "
                                            + " HAVING (Blackjack_Simulator_SaveResult.Settings_ID = @Settings_Id) AND (Blackjack_ResultFinal.Player_Seq = N'Dealer')";                    
                                            
                   
                   sda1.SelectCommand = cmd;
                   DataTable dt_DealerCal = new DataTable();
                   // This adapter runs the dealer query through the same cmd object that the
                   // procedure used.
                   sda1.Fill(dt_DealerCal);
                   // Fallback values are copied only when dealer rows exist for this setting.
                   if (dt_DealerCal.Rows.Count > 0)
                   {
                       if (dr["SDEPR"].ToString() == "0.00")
                       {
                           dr["SDEPR"] = dt_DealerCal.Rows[0]["SDEPR"];
                       }
                       if (dr["TotalRound"].ToString() == "0.00")
                       {
                           dr["TotalRound"] = dt_DealerCal.Rows[0]["TotalRound"];
                       }
                       if (dr["PerHand"].ToString() == "0.00")
                       {
                           dr["PerHand"] = dt_DealerCal.Rows[0]["PerHand"];
                       }
                       if (dr["PerRound"].ToString() == "0.00")
                       {
                           dr["PerRound"] = dt_DealerCal.Rows[0]["PerRound"];
                       }
                       if (dr["PerHour"].ToString() == "0.00")
                       {
                           dr["PerHour"] = dt_DealerCal.Rows[0]["PerHour"];
                       }
                       if (dr["PerHourPerPlayer"].ToString() == "0.00")
                       {
                           dr["PerHourPerPlayer"] = dt_DealerCal.Rows[0]["PerHourPerPlayer"];
                       }
                       if (dr["Simulatednewdealerearningperhour"].ToString() == "0.00")
                       {
                           dr["Simulatednewdealerearningperhour"] =
                               dt_DealerCal.Rows[0]["Simulatednewdealerearningperhour"];
                       }
                        
                       
                      
                   }          
                    DataTable dtAverageEV = new DataTable();

                    cmd.CommandText = "SELECT SR.CRounds as TotalRound ,RF.EV * SR.CRounds as EVRound"
                                    + " FROM Blackjack_ResultFinal AS RF INNER JOIN "
                                    + " Blackjack_Simulator_SaveResult AS SR ON RF.Save_ID = SR.Save_ID "
                                 + " where (SR.Settings_ID = @Settings_Id) AND (RF.Player_Seq = N'Dealer')";
                     cmd.Connection = con;
                    // Each reopen leaves an open connection for the next Fill, which keeps it
                    // open. The finally block closes it at the end.
                    con.Close();
                    con.Open();
                    
                    // This adapter shares the reused command, so it runs the average-EV query set
                    // just above.
                    sda.Fill(dtAverageEV);
                    // The sums are reset for each settings row because they are declared inside
                    // the loop.
                    double TotalRound = 0, EVRound = 0, AverageEV = 0;
                    if (dt_DealerCal.Rows.Count > 0)
                    {
                        for (int i = 0; i < dtAverageEV.Rows.Count; i++)
                        {
                            // Rows where CRounds or EV is null format as empty text and are left
                            // out of both sums.
                            if (dtAverageEV.Rows[i]["TotalRound"].ToString() != "" && dtAverageEV.Rows[i]["EVRound"].ToString() != "")
                            {
                                TotalRound = TotalRound + Convert.ToDouble(dtAverageEV.Rows[i]["TotalRound"].ToString());
                                EVRound = EVRound + Convert.ToDouble(dtAverageEV.Rows[i]["EVRound"].ToString());
                            }
                        }
                        // Both sums must be nonzero. Otherwise AVERAGEEV keeps the procedure's
                        // value.
                        if (EVRound != 0 && TotalRound != 0)
                        {
                            AverageEV = EVRound / TotalRound;
                            // Example: an average of 0.2349 is stored as 0.23.
                            dr["AVERAGEEV"] = Math.Round(AverageEV, 2);                           
                        }
                    }
                    else
                    {
                        // The procedure's value is overwritten whenever no dealer row exists.
                        dr["AVERAGEEV"] = "0.00";
                    }
                    DataTable CasinoName = new DataTable();
                    // Casino names again come through the setting's simulator and its casino
                    // mappings, in no fixed order.
                    cmd.CommandText = "SELECT dbo.Blackjack_Simulators.Simulator_Id, dbo.Blackjack_Simulators.Simulator_Name, dbo.Blackjack_Simulator_Casino.Casino_Name, "
                    +"dbo.Blackjack_Simulator_UserSettings.Settings_ID"
                    +" FROM dbo.Blackjack_Simulators INNER JOIN"
                    +" dbo.Blackjack_Simulator_CasinoMapping ON dbo.Blackjack_Simulators.Simulator_Id = dbo.Blackjack_Simulator_CasinoMapping.Simulator_Id INNER JOIN"
                    +" dbo.Blackjack_Simulator_Casino ON dbo.Blackjack_Simulator_CasinoMapping.Casino_Id = dbo.Blackjack_Simulator_Casino.Casino_Id INNER JOIN"
                    +" dbo.Blackjack_Simulator_UserSettings ON dbo.Blackjack_Simulators.Simulator_Id = dbo.Blackjack_Simulator_UserSettings.Simulator_Id"
                    +" WHERE (dbo.Blackjack_Simulator_UserSettings.Settings_ID = @Settings_Id)";
                    
                    CasinoName = new DataTable();
                    cmd.Connection = con;
                    con.Close();
                    con.Open();
                    
                    sda.Fill(CasinoName);
                    
                    // Names are joined with "<br/>" between them, so one casino gives its bare
                    // name and three give two separators.
                    String CasinoNames = "";
                    if (CasinoName.Rows.Count > 0)
                    {
                        for (int i = 0; i < CasinoName.Rows.Count; i++)
                        {
                            if (i > 0)
                            {
                                CasinoNames = CasinoNames + "<br/>";
                            }
                            CasinoNames = CasinoNames + CasinoName.Rows[i]["Casino_Name"].ToString();
                        }
                    }
                    // This checks for the literal text "NULL", not for a database null.
                    if (dr["CasinoName"].ToString() == "NULL")
                    {
                        // A real database null formats as an empty string, so it does not match
                        // "NULL" and stays as it is.
                        dr["CasinoName"] = CasinoNames;
                    }
                    DataTable dtTotalNoOfGames = new DataTable();
                    cmd.CommandText = "SELECT BSNOG.No_Of_Game AS TotalNoOfGame"
                                    + " FROM dbo.Blackjack_Simulator_UserSettings AS BSUS"
                                    + " INNER JOIN dbo.Blackjack_Simulator_No_Of_Game AS BSNOG ON BSUS.Settings_ID = BSNOG.Settings_Id"
                                    + " WHERE (BSUS.Settings_ID = @Settings_Id)";
                    dtTotalNoOfGames = new DataTable();
                    cmd.Connection = con;
                    con.Close();
                    con.Open();
                    // The shared adapter runs whatever text cmd holds, here the game-count query.
                    sda.Fill(dtTotalNoOfGames);
                    if (dtTotalNoOfGames.Rows.Count > 0)
                    {
                        // Only the first game-count row is read, and its value is stored as text.
                        dr["TotalNoOfGame"] = dtTotalNoOfGames.Rows[0]["TotalNoOfGame"].ToString();
                    }
                    DataTable dtAverageBets = new DataTable();
                    cmd.CommandText = " SELECT SUM(RF.TOTAL_BETS)/SUM(SR.CRounds) AS AverageBets"
                                    + " FROM dbo.Blackjack_Simulator_SaveResult AS SR INNER JOIN"
                                    + " dbo.Blackjack_ResultFinal AS RF ON SR.Save_ID = RF.Save_ID"                                    
                                    + " GROUP BY SR.Settings_ID, SR.CRounds,RF.Player_Seq"
                                    + " HAVING (SR.Settings_ID = @Settings_Id) AND (RF.Player_Seq = N'Dealer')";
                    dtAverageBets = new DataTable();
                    cmd.Connection = con;
                    con.Close();
                    con.Open();
                    sda.Fill(dtAverageBets);
                    // Only the first group's ratio is kept, as in the user listing.
                    if (dtAverageBets.Rows.Count > 0)
                    {
                        dr["AverageBets"] = dtAverageBets.Rows[0]["AverageBets"].ToString();                        
                    }
                    cmd.CommandText = "SELECT ISNULL(ISNULL(SUM(RF.Win_Lost_Amount),0),0)/1000 As WinLose"
                                    +" FROM   dbo.Blackjack_ResultFinal AS RF" 
                                    +" INNER JOIN dbo.Blackjack_Simulator_SaveResult AS SR ON SR.Save_ID = RF.Save_ID"
			                        + " WHERE (SR.Settings_ID = @Settings_Id) AND (RF.Player_Seq = N'Dealer')";

                    DataTable dtWinLose = new DataTable();
                    cmd.Connection = con;
                    con.Close();
                    con.Open();
                    // The ungrouped aggregate returns one row even for a setting with no dealer
                    // results, so the branch below always runs and stores 0 in that case.
                    sda.Fill(dtWinLose);

                    if (dtWinLose.Rows.Count > 0)
                    {
                        // Convert.ToInt64 rounds to the nearest whole number, with ties going to
                        // the even number. For example, 2.5 becomes 2 and 3.5 becomes 4, so
                        // fractional thousands are dropped from the display.
                        dr["WinLose"] = Convert.ToInt64(dtWinLose.Rows[0]["WinLose"]);
                    }
                    cmd.CommandText = "SELECT ISNULL((ISNULL(SUM(ISNUll(RF.TOTAL_BETS,0)),0))/1000,0) As TotalBets"
                                    +" FROM dbo.Blackjack_ResultFinal AS RF INNER JOIN"
                                    +" dbo.Blackjack_Simulator_SaveResult AS SR ON RF.Save_ID = SR.Save_ID"
                                    +" WHERE (SR.Settings_ID = @Settings_Id) AND (RF.Player_Seq = N'Dealer')";

                    DataTable dtTotalBets = new DataTable();
                    cmd.Connection = con;
                    con.Close();
                    con.Open();
                    // This query too always yields one row, with 0 when nothing matches.
                    sda.Fill(dtTotalBets);
                    if (dtTotalBets.Rows.Count > 0)
                    {
                        // The same rounding applies here. A scaled total of 12.7 is stored as 13.
                        dr["TotalBets"] = Convert.ToInt64(dtTotalBets.Rows[0]["TotalBets"]);

                    }
              } 
                // Clears the row states left by the edits above, so every returned row reads as
                // Unchanged.
                dt.AcceptChanges();
            }

            catch
            {
                // The original exception is rethrown after the finally block closes the
                // connection.
                throw;
            }

            finally
            {
                // Runs on every exit path, so the connection never stays open after the method.
                con.Close();
            }
            // The returned table is the same object now held in the dt field.
            return dt;
        }
        #endregion
    }
}
