/*
 * Stores and reads blackjack simulator results through one shared SqlConnection, con, which each
 * method opens for its own work and closes before it returns normally. Write methods pass a
 * settings id, plus values from a StrategyObject or a DataTable, to stored procedures. Read
 * methods fill a new DataTable from a procedure or from inline SELECT text.
 * InsertAlternateRoutineCount is the one method that groups several writes into a transaction.
 * GetSelectedData and GetSelectedDataFor_SummaryofCount run a summary query and then, only when it
 * returns a row, run aggregate queries on the same command and adapter and append the results as
 * columns of that first row. Because con is shared, one call must finish before the next starts.
 */
using System;
using DataLayer;
using System.Data;
using System.Data.SqlClient;

namespace BusinessLayer
{
    public partial class SaveGameResultLogic
    {
        #region "Insert Simmulation Result"
        /// <summary>
        /// Sends the settings id and ten result values from obj to the alternate-data insert
        /// procedure in a single ExecuteNonQuery call. AddWithValue takes each parameter's SQL type
        /// from the runtime type of the property it is given.
        /// </summary>
        public void InsertAlternateData(StrategyObject obj)
        {
            try
            {
                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = "SP_Blackjack_Simulator_InsertAlternatedate";
                cmd.Parameters.AddWithValue("@Settings_ID", obj.Simulator_SettingId);
                cmd.Parameters.AddWithValue("@HandsPerRound", obj.Simulator_Handsperround);
                cmd.Parameters.AddWithValue("@Tips_Per_Hour", obj.Simulator_Tips_Per_Hour);
                cmd.Parameters.AddWithValue("@Expense_Income", obj.Simulator_Income_Expense);
                cmd.Parameters.AddWithValue("@Sim_Dealer_Ern_Per_round", obj.Simulator_DealerEarningPerRound);
                cmd.Parameters.AddWithValue("@PerHour", obj.Simulator_PerHour);
                cmd.Parameters.AddWithValue("@PerRound", obj.Simulator_PerRound);
                cmd.Parameters.AddWithValue("@PerHand", obj.Simulator_Perhand);
                cmd.Parameters.AddWithValue("@TotalRound", obj.Simulator_TotalRound);
                cmd.Parameters.AddWithValue("@Simulated_New_Dealer_Earning_Per_Hour", obj.Simulator_Simulated_New_Dealer_Earning_Per_Hour);
                cmd.Parameters.AddWithValue("@Per_Hour_Per_Player",obj.Simulator_Per_Hour_Per_Player);
                 // CommandType must be StoredProcedure before ExecuteNonQuery, so that CommandText
                 // is run as a procedure name and the parameters are sent as its arguments.
                 // Setting it after the parameters makes no difference.
                 cmd.CommandType = CommandType.StoredProcedure;
                cmd.Connection = con;
                // No state check comes before Open here. If con is already open, Open throws
                // InvalidOperationException, the catch rethrows it, and the finally block closes
                // con.
                con.Open();
                cmd.ExecuteNonQuery();
            }
            catch (Exception ex)
            {
                // A bare throw passes the same exception on with its stack trace intact, so
                // callers see the original SqlException or InvalidOperationException.
                throw;
            }
            finally
            {
                // Runs on success and after the rethrow. Calling Close on a connection that is
                // already closed does nothing, so this is harmless when Open itself failed.
                con.Close();

            }
        }
        /// <summary>
        /// Only two properties of obj are read: Simulator_SettingId and Simulator_No_Of_Game. They
        /// are passed to the no-of-games insert procedure.
        /// </summary>
        public void InsertNoOfGames(StrategyObject obj)
        {
            try
            {
                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = "SP_Blackjack_Simulator_Insert_No_Of_Games";
                cmd.Parameters.AddWithValue("@Settings_Id", obj.Simulator_SettingId);
                cmd.Parameters.AddWithValue("@Totalgame1", obj.Simulator_No_Of_Game);
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Connection = con;
                con.Open();
                cmd.ExecuteNonQuery();
            }
            catch (Exception ex)
            {
                throw;
            }
            finally
            {
                con.Close();

            }
        }


        /// <summary>
        /// Passes nothing but the settings id. The columns that change, and how, are decided
        /// entirely inside the procedure.
        /// </summary>
        public void UpdateNoofGames(long SettingsId)
        {
            try
            {
                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = "SP_Blackjack_Simulator_Update_No_Of_Games";
                cmd.Parameters.AddWithValue("@Settings_Id", SettingsId);
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Connection = con;
                con.Open();
                cmd.ExecuteNonQuery();
            }
            catch (Exception ex)
            {
                throw;
            }
            finally
            {
                con.Close();

            }
        }

        /// <summary>
        /// This inserts one count-range row per DataTable row for a single settings id, in one
        /// transaction: a failed row rolls back the rows before it.
        /// </summary>
        public void InsertAlternateRoutineCount(DataTable dt, long Settings_ID)
        {
            // Declared outside the try so the catch can tell whether BeginTransaction was reached.
            // It stays null when Open or BeginTransaction fails.
            SqlTransaction tran = null;
            try
            {
                // An open con is closed first so that Open succeeds and the transaction starts on
                // a freshly opened connection.
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();
                // A local transaction needs an open connection. While it is pending, SqlClient
                // refuses to run any command on con whose Transaction property is not set to it,
                // so each command in the loop is bound to tran.
                tran = con.BeginTransaction();
                // With zero rows the loop runs no procedure, and the empty transaction is still
                // committed.
                for (int i = 0; i < dt.Rows.Count; i++)
                {
                   SqlCommand cmd = new SqlCommand();
                    cmd.Transaction = tran;
                    cmd.CommandText = "SP_Blackjack_Simulator_InsertRoutineCount";
                    cmd.Parameters.AddWithValue("@Settings_ID", Settings_ID);
                    // Row values are passed as objects, so a DBNull cell reaches the procedure as
                    // SQL NULL. A column name missing from dt makes the DataRow indexer throw
                    // ArgumentException, which rolls back every earlier row.
                    cmd.Parameters.AddWithValue("@Save_Id",dt.Rows[i]["Save_Id"]);
                    cmd.Parameters.AddWithValue("@Save_Cards", dt.Rows[i]["Save_Cards"]);
                    cmd.Parameters.AddWithValue("@Save_From",dt.Rows[i]["Save_From"]);
                    cmd.Parameters.AddWithValue("@Save_To",dt.Rows[i]["Save_To"]);
                    cmd.Parameters.AddWithValue("@Save_Occurs",dt.Rows[i]["Save_Occurs"]);
                    cmd.Parameters.AddWithValue("@Save_OccursPercent",dt.Rows[i]["Save_OccursPercent"]);
                    cmd.Parameters.AddWithValue("@Save_EV",dt.Rows[i]["Save_EV"]);
                    // The last three DataTable columns have different names from their parameters:
                    // simulator_name, simulator_desc and sum_round feed @Simulator_Name,
                    // @Simulator_Description and @GRounds.
                    cmd.Parameters.AddWithValue("@Simulator_Name",dt.Rows[i]["simulator_name"]);
                    cmd.Parameters.AddWithValue("@Simulator_Description",dt.Rows[i]["simulator_desc"]);
                    cmd.Parameters.AddWithValue("@GRounds", dt.Rows[i]["sum_round"]);
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Connection = con;
                    cmd.ExecuteNonQuery();
                    cmd.Dispose();
                }
                // Commit is reached only after every row's call has succeeded. For example, with
                // five rows where the fourth fails, none of the five is kept.
                tran.Commit();
            }
            catch (Exception ex)
            {
                // Rollback runs only when a transaction exists. The exception is then rethrown
                // unchanged.
                if (tran != null) tran.Rollback();
                throw;
            }
            finally
            {
                // Runs after either Commit or the rollback and rethrow, so con is closed on both
                // paths.
                con.Close();

            }
        }

        /// <summary>
        /// Select the Datas of Routine Count
        /// </summary>
        /// <param name="Settings_ID"></param>
        /// <returns></returns>
        public System.Data.DataTable GetRoutineCount(long Settings_ID)
        {
            
            // The connection is opened here and closed again once the fill is done or has failed.
            SqlCommand cmd = new SqlCommand();
            cmd.CommandText = "SP_Blackjack_Simulator_GetRoutineCount";
            cmd.Parameters.AddWithValue("@Settings_ID", Settings_ID);
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.Connection = con;
            con.Open();
            DataTable dt = new DataTable();
            // The adapter runs cmd as its SelectCommand. Fill leaves a connection open if it was
            // already open when Fill began, so the finally block below closes con itself.
            SqlDataAdapter da = new SqlDataAdapter(cmd);
            try
            {
                da.Fill(dt);
            }
            finally
            {
                con.Close();
            }
            // When nothing matches, the caller gets an empty table rather than null.
            return dt;
        }
        /// <summary>
        /// Get Simulation Name And Descriptions and Other Related Simulator Details (Condition1)
        /// </summary>
        /// <param name="Simulator_Id"></param>
        /// <returns></returns>
        public System.Data.DataTable GetSimulatorName_Desc_RangeDetails_1(long Simulator_Id)
        {
            // A read method whose fill failed may leave the shared connection open. Closing it
            // first lets Open succeed here.
            if (con.State==ConnectionState.Open)
                con.Close(); 
            con.Open();
            SqlCommand cmd = new SqlCommand();
            // The three RangeDetails methods differ only in the procedure name. Each takes the
            // simulator id and follows the same close, open, fill and close sequence.
            cmd.CommandText = "SP_Blackjack_Simulator_GetSimulatorName_Desc_RangeDetails_1";
            cmd.Parameters.AddWithValue("@Simulator_Id", Simulator_Id);
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.Connection = con;
            DataTable dt = new DataTable();
            SqlDataAdapter da = new SqlDataAdapter(cmd);
            try
            {
                da.Fill(dt);
            }
            finally
            {
                con.Close();
            }
            return dt;
        }
        /// <summary>
        /// Get Simulation Name And Descriptions and Other Related Simulator Details (Condition2)
        /// </summary>
        /// <param name="Simulator_Id"></param>
        /// <returns></returns>
        public System.Data.DataTable GetSimulatorName_Desc_RangeDetails_2(long Simulator_Id)
        {
            // Same sequence as the _1 variant. con is closed in the finally block even when Fill
            // throws.
            if (con.State == ConnectionState.Open)
                con.Close(); 
            con.Open();
            SqlCommand cmd = new SqlCommand();

            cmd.CommandText = "SP_Blackjack_Simulator_GetSimulatorName_Desc_RangeDetails_2";
            cmd.Parameters.AddWithValue("@Simulator_Id", Simulator_Id);
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.Connection = con;
            DataTable dt = new DataTable();
            SqlDataAdapter da = new SqlDataAdapter(cmd);
            try
            {
                da.Fill(dt);
            }
            finally
            {
                con.Close();
            }
            return dt;
        }
        /// <summary>
        /// Get Simulation Name And Descriptions and Other Related Simulator Details (Condition3)
        /// </summary>
        /// <param name="Simulator_Id"></param>
        /// <returns></returns>
        public System.Data.DataTable GetSimulatorName_Desc_RangeDetails_3(long Simulator_Id)
        {
            if (con.State == ConnectionState.Open)
                con.Close(); 
            con.Open();
            SqlCommand cmd = new SqlCommand();
            // Only the _3 procedure name differs from the two methods above.
            cmd.CommandText = "SP_Blackjack_Simulator_GetSimulatorName_Desc_RangeDetails_3";
            cmd.Parameters.AddWithValue("@Simulator_Id", Simulator_Id);
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.Connection = con;
            DataTable dt = new DataTable();
            SqlDataAdapter da = new SqlDataAdapter(cmd);
            try
            {
                da.Fill(dt);
            }
            finally
            {
                con.Close();
            }
            return dt;
        }
        //Retrieve The Data Related to Save_ID , and Settings_Id
        /// <summary>
        /// Gets the Combied RoutineCount
        /// </summary>
        /// <param name="Settings_ID"></param>
        /// <param name="Save_ID"></param>
        /// <returns></returns>
        public System.Data.DataTable GetCombinedRoutineCount(string Settings_ID, long Save_ID)
        {
            // A connection left open by an earlier failure is closed so that Open below succeeds.
            if (con.State == ConnectionState.Open)
                con.Close(); 
            con.Open();
            SqlCommand cmd = new SqlCommand();
            cmd.CommandText = "SP_Blackjack_Simulator_GetCombined_RoutineCount";
            // Settings_ID arrives as a string while Save_ID is a long. AddWithValue sends the
            // string as nvarchar, and any conversion to the procedure's declared type happens on
            // the server.
            cmd.Parameters.AddWithValue("@Settings_ID", Settings_ID);
            cmd.Parameters.AddWithValue("@Save_Id", Save_ID);
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.Connection = con;
            DataTable dt = new DataTable();
            SqlDataAdapter da = new SqlDataAdapter(cmd);
            // Fill and Close are not wrapped in try/finally here. If Fill throws, con stays open
            // until a later method checks its state and closes it.
            da.Fill(dt);
            con.Close();
            return dt;
        }
		//Select the Bet  in unit( ROUTINECOUNT FIELD)
	 public System.Data.DataTable GetBet_in_Units(string i, string Settings_ID)
        {
            if (con.State == ConnectionState.Open)
                con.Close(); 
            con.Open();
            SqlCommand cmd = new SqlCommand();
            cmd.CommandText = "SP_Blackjack_BetinUnits";
            // Both parameters are strings. i is forwarded unchanged, and how the procedure uses it
            // is decided on the server.
            cmd.Parameters.AddWithValue("@i", i);
            cmd.Parameters.AddWithValue("@Settings_ID", Settings_ID);
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.Connection = con;
            DataTable dt = new DataTable();
            SqlDataAdapter da = new SqlDataAdapter(cmd);
            da.Fill(dt);
            con.Close();
            return dt;
        }

/// <summary>
/// Fills a table from the summary procedure for one settings id passed as a string. con is opened
/// without a state check, so it must be closed on entry, and it stays open if Fill throws.
/// </summary>
public DataTable GetSavedSummary(string Settings_ID)
        {

            SqlCommand cmd = new SqlCommand();
            cmd.CommandText = "SP_Blackjack_Summary_BYSaveID";

            cmd.Parameters.AddWithValue("@Settings_ID", Settings_ID);
           


            cmd.CommandType = CommandType.StoredProcedure;
            cmd.Connection = con;
            con.Open();

            DataTable dt = new DataTable();
            SqlDataAdapter da = new SqlDataAdapter(cmd);
            da.Fill(dt);
            con.Close();
            return dt;
        }

        //select the data for display simulator summary
        /// <summary>
        /// Display Simulator Summary
        /// </summary>
        /// <param name="Settings_ID"></param>
        /// <returns></returns>
        public System.Data.DataTable GetSelectedData(long Settings_ID)
        {
            // sSettingsID is joined directly into the HAVING and WHERE text of the queries below.
            // A long converts to plain digits; for example, 42 becomes the text 42.
            string sSettingsID = Convert.ToString(Settings_ID);


            SqlCommand cmd = new SqlCommand();           
              // Only groups for the given settings id whose Player_Seq is Dealer pass the HAVING.
              // Because the GROUP BY also lists columns that are not selected, several
              // AlternateData rows for one settings id give several output rows. The aggregate
              // columns added below receive values only in the first row; later rows hold DBNull.
              cmd.CommandText = "SELECT  Blackjack_Simulator_UserSettings.Settings_ID AS Settings_ID,\r\n                                        Blackjack_Simulator_AlternateData.PerHour AS PerHour,\r\n                                        Blackjack_Simulator_AlternateData.TotalRound AS TotalRound,\r\n                                        Blackjack_Simulator_AlternateData.Simulated_New_Dealer_Earning_Per_Hour AS SimulatedNetPlayerEarningPerHour,\r\n                                        Blackjack_Simulator_CardCounting.Counting_Name AS  Counting_Name\r\n                                        \r\n                                        FROM  Blackjack_ResultFinal \r\n                                        INNER JOIN Blackjack_Simulator_SaveResult ON Blackjack_ResultFinal.Save_ID = Blackjack_Simulator_SaveResult.Save_ID \r\n\r\n                                        INNER JOIN Blackjack_Simulator_UserSettings ON Blackjack_Simulator_SaveResult.Settings_ID = Blackjack_Simulator_UserSettings.Settings_ID\r\n\r\n                                        INNER JOIN Blackjack_Simulator_Players ON Blackjack_Simulator_UserSettings.Player_Id = Blackjack_Simulator_Players.Player_Id    \r\n\r\n                                        INNER JOIN Blackjack_Simulator_AlternateData ON  Blackjack_Simulator_AlternateData.Settings_ID =  Blackjack_Simulator_UserSettings.Settings_ID \r\n                                        INNER JOIN dbo.Blackjack_Simulator_CardCounting ON Blackjack_Simulator_UserSettings.Card_Counting_Id = Blackjack_Simulator_CardCounting.Card_Counting_Id                        \r\n\r\n                                        GROUP BY Blackjack_Simulator_SaveResult.Settings_ID, Blackjack_ResultFinal.Player_Seq,Blackjack_Simulator_UserSettings.HandsPerRound, \r\n                                        Blackjack_Simulator_Players.Players,\r\n                                        Blackjack_Simulator_AlternateData.Sim_Dealer_Ern_Per_round,\r\n                                        Blackjack_Simulator_AlternateData.PerHour,\r\n                                        Blackjack_Simulator_AlternateData.Per_Hour_Per_Player,\r\n                                        Blackjack_Simulator_AlternateData.PerRound,\r\n                                        Blackjack_Simulator_AlternateData.PerHand,\r\n                                        Blackjack_Simulator_AlternateData.TotalRound,\r\n                                        Blackjack_Simulator_AlternateData.Simulated_New_Dealer_Earning_Per_Hour,\r\n                                        Blackjack_Simulator_CardCounting.Counting_Name,\r\n                                        Blackjack_Simulator_UserSettings.Settings_ID\r\n                                       \r\n                                        HAVING (Blackjack_Simulator_SaveResult.Settings_ID = " + sSettingsID + ") AND (Blackjack_ResultFinal.Player_Seq = N'Dealer')";

            // CommandType keeps its default of Text, so each CommandText assigned to cmd runs as
            // an ad hoc batch.
            cmd.Connection = con;
            con.Open();


            DataTable dt = new DataTable();

            // The adapter keeps a reference to cmd. Each later change to cmd.CommandText therefore
            // changes what the next da.Fill runs, and this one adapter serves all five queries in
            // the method.
            SqlDataAdapter da = new SqlDataAdapter(cmd);

            da.Fill(dt);

            // Every added value is written into dt.Rows[0], so the aggregate queries run only when
            // the summary found a row. With no row, dt is returned with only the summary columns.
            if (dt.Rows.Count > 0)
            {



                DataTable dt1 = new DataTable();
                // Returns one row per dealer result, with the save's CRounds and EV multiplied by
                // CRounds. The long Settings_ID converts to the same digits as sSettingsID.
                cmd.CommandText = "SELECT SR.CRounds as TotalRound ,RF.EV * SR.CRounds as EVRound\r\n                    FROM Blackjack_ResultFinal AS RF INNER JOIN\r\n                    Blackjack_Simulator_SaveResult AS SR ON RF.Save_ID = SR.Save_ID\r\n                    where (SR.Settings_ID =" + Settings_ID + ") AND (RF.Player_Seq = N'Dealer')";
                cmd.Connection = con;
                // con is still open after the first Fill. Closing and reopening it before each
                // Fill means con stays open afterward too, and only the Close at the end of the
                // method shuts it.
                con.Close();
                con.Open();
                da.Fill(dt1);
                double Round = 0;
                double EV = 0;
                double Average = 0;

                if (dt.Rows.Count > 0)
                {
                    // Round sums CRounds and EV sums EV times CRounds, so EV / Round is the mean
                    // EV weighted by rounds. For example, saves with 1000 rounds at EV 0.5 and
                    // 3000 rounds at EV -0.1 give (500 - 300) / 4000 = 0.05.
                    for (int j = 0; j < dt1.Rows.Count; j++)
                    {
                        // DBNull.ToString() returns an empty string, so any row with a NULL in
                        // either column is left out of both sums.
                        if (dt1.Rows[j]["TotalRound"].ToString() != "" && dt1.Rows[j]["EVRound"].ToString() != "")
                        {
                            Round = Round + Convert.ToDouble(dt1.Rows[j]["TotalRound"].ToString());
                            EV = EV + Convert.ToDouble(dt1.Rows[j]["EVRound"].ToString());
                        }
                    }

                    // If either sum is zero, including when every row was skipped, the else branch
                    // stores 0 instead of dividing. This means AVERAGEEV exists whenever dt has a
                    // row.
                    if (EV != 0 && Round != 0)
                    {
                        // average EV is given with two decimal places
                        Average = Convert.ToDouble(Math.Round((EV / Round), 2));
                        dt.Columns.Add("AVERAGEEV", typeof(double));
                        // Math.Round with two digits rounds a midpoint to even by default. For
                        // example, 0.056 gives 0.06 and 0.125 gives 0.12.
                        dt.Rows[0]["AVERAGEEV"] = Math.Round(Average, 2);
                    }
                    else
                    {
                        dt.Columns.Add("AVERAGEEV", typeof(double));
                        dt.Rows[0]["AVERAGEEV"] = Convert.ToDouble(0);
                    }
                }
                #region to be charged

                // Sums Win_Lost_Amount over the dealer rows of this settings id and divides by
                // 1000. The ISNULL calls turn NULL amounts and an empty sum into 0. An aggregate
                // with no GROUP BY returns exactly one row, so the Rows.Count check holds whenever
                // the query succeeds.
                cmd.CommandText = "SELECT ISNULL((ISNULL(SUM(ISNUll(RF.Win_Lost_Amount,0)),0))/1000,0) As WinLose\r\n                                        FROM   dbo.Blackjack_ResultFinal AS RF\r\n                                        INNER JOIN dbo.Blackjack_Simulator_SaveResult AS SR ON SR.Save_ID = RF.Save_ID\r\n\t\t\t                            WHERE (SR.Settings_ID = " + sSettingsID + ") AND (RF.Player_Seq = N'Dealer')";
                DataTable PlayerWISEtable = new DataTable();
                cmd.Connection = con;
                con.Close();
                con.Open();
                da.Fill(PlayerWISEtable);
                if (PlayerWISEtable.Rows.Count > 0)
                {
                    double winlose = Convert.ToDouble(PlayerWISEtable.Rows[0]["WinLose"].ToString());
                    // Callers must read this column by its name as written, including the space.
                    dt.Columns.Add("Win Lose", typeof(double));
                    dt.Rows[0]["Win Lose"] = winlose;
                }
                // Same pattern as the win/lose query, applied to TOTAL_BETS. The result is 0 when
                // there are no bets or all of them are NULL.
                cmd.CommandText = "SELECT ISNULL((ISNULL(SUM(ISNUll(RF.TOTAL_BETS,0)),0))/1000,0) As TotalBets\r\n                                                   FROM dbo.Blackjack_ResultFinal AS RF INNER JOIN\r\n                                                   dbo.Blackjack_Simulator_SaveResult AS SR ON RF.Save_ID = SR.Save_ID\r\n                                            WHERE (SR.Settings_ID = " + sSettingsID + ") AND (RF.Player_Seq = N'Dealer')";

                DataTable TotalBetstable = new DataTable();
                cmd.Connection = con;
                con.Close();
                con.Open();


                da.Fill(TotalBetstable);
                if (TotalBetstable.Rows.Count > 0)
                {
                    double TotalBets = Convert.ToDouble(TotalBetstable.Rows[0]["TotalBets"].ToString());
                    dt.Columns.Add("Total Bets", typeof(double));
                    dt.Rows[0]["Total Bets"] = TotalBets;
                }
                // This query has no ISNULL. If every TOTAL_BETS is NULL, the result is NULL and
                // Convert.ToInt64 on DBNull throws InvalidCastException. A zero SUM(SR.CRounds)
                // makes SQL Server raise a divide-by-zero error.
                cmd.CommandText = "SELECT SUM(RF.TOTAL_BETS)/SUM(SR.CRounds) AS AverageBets\r\n\t                                    FROM dbo.Blackjack_Simulator_SaveResult AS SR INNER JOIN\r\n                                        dbo.Blackjack_ResultFinal AS RF ON SR.Save_ID = RF.Save_ID\t\t\t\t\t\t \r\n                                        Where  (SR.Settings_ID = " + sSettingsID + ") AND (RF.Player_Seq = N'Dealer')";
                DataTable RoundAverageTable = new DataTable();

                cmd.Connection = con;
                con.Close();
                con.Open();
                da.Fill(RoundAverageTable);
                if (RoundAverageTable.Rows.Count > 0)
                {
                    // A fractional result is rounded to the nearest whole number, with halves
                    // going to even: 12.5 gives 12 and 13.5 gives 14. The whole number is then
                    // stored in a double column.
                    long RoundAverage = Convert.ToInt64(RoundAverageTable.Rows[0]["AverageBets"]);
                    dt.Columns.Add("Average Bets", typeof(double));
                    dt.Rows[0]["Average Bets"] = RoundAverage;
                }

                #endregion
            }
            // Marks the added columns' values as accepted, so the returned rows report RowState
            // Unchanged.
            dt.AcceptChanges();
            // This Close sits outside any try block, so an exception from any Fill or conversion
            // above leaves con open.
            con.Close();
            return dt;



        }
        /// <summary>
        /// Follows the same sequence as GetSelectedData. The summary query also returns Bet_Amount,
        /// HandsPerRound under the name RoundperHour, and Players under the name Player.
        /// </summary>
        public System.Data.DataTable GetSelectedDataFor_SummaryofCount(long Settings_ID)
        {
            string sSettingsID = Convert.ToString(Settings_ID);


            SqlCommand cmd = new SqlCommand();
            // Bet_Amount and HandsPerRound appear in the GROUP BY as well as the select list,
            // because SQL Server requires every non-aggregated selected column to be grouped.
            // Players was already grouped.
            cmd.CommandText = "SELECT  Blackjack_Simulator_UserSettings.Settings_ID AS Settings_ID,\r\n                                        Blackjack_Simulator_AlternateData.PerHour AS PerHour,\r\n                                        Blackjack_Simulator_AlternateData.TotalRound AS TotalRound,\r\n                                        Blackjack_Simulator_AlternateData.Simulated_New_Dealer_Earning_Per_Hour AS SimulatedNetPlayerEarningPerHour,\r\n                                        Blackjack_Simulator_CardCounting.Counting_Name AS  Counting_Name,\r\n                                        Blackjack_Simulator_UserSettings.Bet_Amount AS Bet_Amount,\r\n                                        Blackjack_Simulator_UserSettings.HandsPerRound AS RoundperHour,\r\n                                        Blackjack_Simulator_Players.Players AS Player\r\n                                        \r\n                                        FROM  Blackjack_ResultFinal \r\n                                        INNER JOIN Blackjack_Simulator_SaveResult ON Blackjack_ResultFinal.Save_ID = Blackjack_Simulator_SaveResult.Save_ID \r\n\r\n                                        INNER JOIN Blackjack_Simulator_UserSettings ON Blackjack_Simulator_SaveResult.Settings_ID = Blackjack_Simulator_UserSettings.Settings_ID\r\n\r\n                                        INNER JOIN Blackjack_Simulator_Players ON Blackjack_Simulator_UserSettings.Player_Id = Blackjack_Simulator_Players.Player_Id    \r\n\r\n                                        INNER JOIN Blackjack_Simulator_AlternateData ON  Blackjack_Simulator_AlternateData.Settings_ID =  Blackjack_Simulator_UserSettings.Settings_ID \r\n                                        INNER JOIN dbo.Blackjack_Simulator_CardCounting ON Blackjack_Simulator_UserSettings.Card_Counting_Id = Blackjack_Simulator_CardCounting.Card_Counting_Id   \r\n                                        \r\n\r\n                                        GROUP BY Blackjack_Simulator_SaveResult.Settings_ID, Blackjack_ResultFinal.Player_Seq,Blackjack_Simulator_UserSettings.HandsPerRound, \r\n                                        Blackjack_Simulator_Players.Players,\r\n                                        Blackjack_Simulator_AlternateData.Sim_Dealer_Ern_Per_round,\r\n                                        Blackjack_Simulator_AlternateData.PerHour,\r\n                                        Blackjack_Simulator_AlternateData.Per_Hour_Per_Player,\r\n                                        Blackjack_Simulator_AlternateData.PerRound,\r\n                                        Blackjack_Simulator_AlternateData.PerHand,\r\n                                        Blackjack_Simulator_AlternateData.TotalRound,\r\n                                        Blackjack_Simulator_AlternateData.Simulated_New_Dealer_Earning_Per_Hour,\r\n                                        Blackjack_Simulator_CardCounting.Counting_Name,\r\n                                        Blackjack_Simulator_UserSettings.Settings_ID,\r\n                                        Blackjack_Simulator_UserSettings.Bet_Amount,\r\n                                        Blackjack_Simulator_UserSettings.HandsPerRound \r\n                                        \r\n                                       \r\n                                        HAVING (Blackjack_Simulator_SaveResult.Settings_ID = " + sSettingsID + ") AND (Blackjack_ResultFinal.Player_Seq = N'Dealer')";
            cmd.Connection = con;
            con.Open();

            DataTable dt = new DataTable();

            SqlDataAdapter da = new SqlDataAdapter(cmd);

            da.Fill(dt);

            if (dt.Rows.Count > 0)
            {



                DataTable dt1 = new DataTable();
                cmd.CommandText = "SELECT SR.CRounds as TotalRound ,RF.EV * SR.CRounds as EVRound\r\n                    FROM Blackjack_ResultFinal AS RF INNER JOIN\r\n                    Blackjack_Simulator_SaveResult AS SR ON RF.Save_ID = SR.Save_ID\r\n                    where (SR.Settings_ID =" + Settings_ID + ") AND (RF.Player_Seq = N'Dealer')";
                cmd.Connection = con;
                con.Close();
                con.Open();
                da.Fill(dt1);
                double Round = 0;
                double EV = 0;
                double Average = 0;

                if (dt.Rows.Count > 0)
                {
                    for (int j = 0; j < dt1.Rows.Count; j++)
                    {
                        if (dt1.Rows[j]["TotalRound"].ToString() != "" && dt1.Rows[j]["EVRound"].ToString() != "")
                        {
                            Round = Round + Convert.ToDouble(dt1.Rows[j]["TotalRound"].ToString());
                            EV = EV + Convert.ToDouble(dt1.Rows[j]["EVRound"].ToString());
                        }
                    }
                    // There is no else branch here. When either sum is zero, dt gets no AVERAGEEV
                    // column at all, so code reading this table must check that the column exists.
                    if (EV != 0 && Round != 0)
                    {
                        Average = Convert.ToDouble(Math.Round((EV / Round), 2));
                        dt.Columns.Add("AVERAGEEV", typeof(double));
                        dt.Rows[0]["AVERAGEEV"] = Math.Round(Average, 2);
                    }
                }
                #region to be charged

                cmd.CommandText = "SELECT ISNULL((ISNULL(SUM(ISNUll(RF.Win_Lost_Amount,0)),0))/1000,0) As WinLose\r\n                                        FROM   dbo.Blackjack_ResultFinal AS RF\r\n                                        INNER JOIN dbo.Blackjack_Simulator_SaveResult AS SR ON SR.Save_ID = RF.Save_ID\r\n\t\t\t                            WHERE (SR.Settings_ID = " + sSettingsID + ") AND (RF.Player_Seq = N'Dealer')";
                DataTable PlayerWISEtable = new DataTable();
                cmd.Connection = con;
                con.Close();
                con.Open();
                da.Fill(PlayerWISEtable);
                if (PlayerWISEtable.Rows.Count > 0)
                {
                    double winlose = Convert.ToDouble(PlayerWISEtable.Rows[0]["WinLose"].ToString());
                    dt.Columns.Add("Win Lose", typeof(double));
                    dt.Rows[0]["Win Lose"] = winlose;
                }

                cmd.CommandText = "SELECT ISNULL((ISNULL(SUM(ISNUll(RF.TOTAL_BETS,0)),0))/1000,0) As TotalBets\r\n                                                   FROM dbo.Blackjack_ResultFinal AS RF INNER JOIN\r\n                                                   dbo.Blackjack_Simulator_SaveResult AS SR ON RF.Save_ID = SR.Save_ID\r\n                                            WHERE (SR.Settings_ID = " + sSettingsID + ") AND (RF.Player_Seq = N'Dealer')";

                DataTable TotalBetstable = new DataTable();
                cmd.Connection = con;
                con.Close();
                con.Open();
                da.Fill(TotalBetstable);
                if (TotalBetstable.Rows.Count > 0)
                {
                    double TotalBets = Convert.ToDouble(TotalBetstable.Rows[0]["TotalBets"].ToString());
                    dt.Columns.Add("Total Bets", typeof(double));
                    dt.Rows[0]["Total Bets"] = TotalBets;
                }
                // The same rules as in GetSelectedData apply: NULL sums or zero rounds make this
                // step throw, and a fractional average is rounded to a whole number.
                cmd.CommandText = "SELECT SUM(RF.TOTAL_BETS)/SUM(SR.CRounds) AS AverageBets\r\n\t                                    FROM dbo.Blackjack_Simulator_SaveResult AS SR INNER JOIN\r\n                                        dbo.Blackjack_ResultFinal AS RF ON SR.Save_ID = RF.Save_ID\t\t\t\t\t\t \r\n                                        Where  (SR.Settings_ID = " + sSettingsID + ") AND (RF.Player_Seq = N'Dealer')";
                DataTable RoundAverageTable = new DataTable();

                cmd.Connection = con;
                con.Close();
                con.Open();
                da.Fill(RoundAverageTable);
                if (RoundAverageTable.Rows.Count > 0)
                {
                    long RoundAverage = Convert.ToInt64(RoundAverageTable.Rows[0]["AverageBets"]);
                    dt.Columns.Add("Average Bets", typeof(double));
                    dt.Rows[0]["Average Bets"] = RoundAverage;
                }

                #endregion
            }
            dt.AcceptChanges();
            con.Close();
            return dt;



        }
		//Delete the Records  SettingsID
        public void DeleteRoutineCount(long Settings_ID)
        {
            try
            {
                // Runs the routine-count delete procedure for one settings id. Like the other
                // write methods, it opens con without checking its state first.
                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = "SP_Blackjack_Simulator_Delete_RoutineCount";
                cmd.Parameters.AddWithValue("@Settings_ID", Settings_ID);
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
        /// <summary>
        /// Runs the no-of-games delete procedure for one settings id. con must be closed on entry,
        /// and the finally block closes it again.
        /// </summary>
        public void DeleteTotalNoOfgames(long Settings_ID)
        {
            try
            {

                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = "SP_Blackjack_Simulator_DeleteTotalNoofGames";
                cmd.Parameters.AddWithValue("@Settings_ID", Settings_ID);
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

        /// <summary>
        /// Runs the alternate-data delete procedure, not the routine-count procedure that
        /// InsertAlternateRoutineCount calls. The settings id is the only parameter.
        /// </summary>
        public void DeleteAlternateRoutineCount(long Settings_ID)
        {
            try
            {
                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = "SP_Blackjack_Simulator_DeleteAlternateData";
                cmd.Parameters.AddWithValue("@Settings_ID", Settings_ID);
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Connection = con;
                con.Open();
                cmd.ExecuteNonQuery();
            }
            catch (Exception ex)
            {
                throw;
            }
            finally
            {
                con.Close();

            }

        }
       /// <summary>
       /// Runs the win/lose range procedure for a simulator id with ExecuteNonQuery. Any rows the
       /// procedure selects are never read, and nothing is returned. An exception from Open or the
       /// call is caught here without being rethrown, and con is still closed in finally.
       /// </summary>
       public void Select_Range_Winlose(long Simulator_Id)
        {
            try
            {
                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = "SP_BlackJack_Simulator_GetWinLose_Range";
                cmd.Parameters.AddWithValue("@Simulator_Id", Simulator_Id);
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Connection = con;
                con.Open();
                cmd.ExecuteNonQuery();
            }
            catch (Exception ex)
            {
            }
            finally
            {
                con.Close();

            }

        }

        #endregion
    }

}
