/*
 * Matches three figures from one saved game result against range tables kept per simulator. Each
 * matching range row goes to UpdateWinloseRange, and each figure that fits no row is written to
 * TestRange. The three public methods run the same steps and differ only in the table suffix "_4",
 * "_5" or "_6". Each first finds the simulator from the save ID. It then handles the win/loss
 * amount at itemList[1], the highest amount at itemList[9] and the lowest amount at itemList[8],
 * in that order. All database work shares the class's con connection and one command, which the
 * data adapter also uses as its select command.
 */
using System;
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using DataLayer;

namespace BusinessLayer
{
    public partial class SaveGameResultLogic
    {
        #region Methods 

        public void InsertIntoRange_4(ArrayList itemList, long SetID, short cntGame, String SessionId)
        {
        
            Int64 simulatorID;
            SqlCommand cmd = new SqlCommand();
            // The adapter is built on cmd, so whatever CommandText and parameters cmd holds when
            // da.Fill runs is the query that fills the table. The same command later carries the
            // TestRange inserts.
            SqlDataAdapter da = new SqlDataAdapter(cmd);
            StrategyObject strategyobj = new StrategyObject();
            // Each section fills its own fresh table. Fill appends to the rows a table already
            // holds, so separate tables keep the win/loss, highest and lowest rows apart.
            DataTable dtWinLose = new DataTable();
            DataTable dtSimID = new DataTable();
            DataTable dtHighest = new DataTable();
            DataTable dtLowest = new DataTable();
            double startRange, endRange;
            double lowest = 0;
            double highest = 0;
            double winLose = 0;
            string winLoseSign = "", winLoseBandSign = "";
            string highestSign = "", highestBandSign = "";
            string lowestSign = "", lowestBandSign = "";
            // A flag becomes 1 as soon as any row matches its figure and is never reset in the
            // method. While it is still 0, the row-21 fallback runs, and then the TestRange
            // insert.
            int winLoseMatched = 0, highestMatched = 0, lowestMatched = 0;

            #region Execution

            // con may be left open by an earlier call. It is closed first because
            // SqlConnection.Open throws on a connection that is already open.
            if (con.State == ConnectionState.Open)
                con.Close();

            con.Open();
            cmd.Parameters.Clear();
            // The save ID leads through its settings row to Simulator_Id. That ID selects the rows
            // of every range table queried below.
            cmd.CommandText = "select  US.Simulator_Id from Blackjack_Simulator_SaveResult SR inner join Blackjack_Simulator_UserSettings US on US.Settings_ID = SR.Settings_ID where SR.Save_ID =@SetID";
            cmd.Parameters.AddWithValue("@SetID", SetID);
            cmd.Connection = con;
            // Closing and reopening just before Fill means the select runs on an open connection.
            // Fill leaves a connection it finds open still open, so each later section closes it
            // in its finally block.
            con.Close();
            con.Open();
            da.Fill(dtSimID);
            // Only the first returned row is used. With no matching save, Rows[0] throws
            // IndexOutOfRangeException here, outside every try block, so the exception reaches the
            // caller and no section runs.
            simulatorID = Convert.ToInt64(dtSimID.Rows[0]["Simulator_Id"].ToString());
            #region WinLoss Range

            // Each of the three sections has its own try block. A failure in one section, such as
            // a parse error, ends the method, and its catch hands the error on to the caller. Too
            // few range rows end only that section.
            try
            {
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();
                // Clearing removes the parameters of the previous statement on this shared
                // command, so each statement is sent with only its own parameter.
                cmd.Parameters.Clear();
                cmd.CommandText = "SELECT Start_Range,End_Range FROM Blackjack_Simulator_WinLose_Range_4 WHERE Simulator_Id = @SimulatorID";
                cmd.Parameters.AddWithValue("@SimulatorID", simulatorID);

                cmd.Connection = con;
                con.Close();
                con.Open();
                // The SELECT has no ORDER BY, so the rows arrive in whatever order the server
                // returns them. That order decides which row sits at index 21 for the fallback
                // below.
                da.Fill(dtWinLose);

                winLose = 0;
                winLose = (Convert.ToDouble(itemList[1].ToString().Replace(",", string.Empty)));
                // The sign is read from the text, not the number, so "-0" gives sign "-" with
                // winLose 0. The winLose != 0 test below then keeps that value out of every
                // negative row.
                winLoseSign = itemList[1].ToString().Replace(",", string.Empty).Substring(0, 1);

                // Negative amounts are compared only with rows whose Start_Range text begins with
                // "-", and other amounts only with the remaining rows. A band from -100 to 100 is
                // therefore never tried for an amount of 50.
                if (winLoseSign == "-")
                {
                    foreach (DataRow dr1 in dtWinLose.Rows)
                    {
                        // Convert.ToString gives "-500" for -500 and "0" for 0, so a zero
                        // Start_Range counts as non-negative. A null Start_Range gives an empty
                        // string, and Substring then throws.
                        winLoseBandSign = (Convert.ToString(dr1["Start_Range"])).Substring(0, 1);
                        if (winLoseBandSign == "-")
                        {

                            if (winLose != 0)
                            {
                                // Both bounds are inclusive and the loop keeps going after a
                                // match. With rows -200 to -100 and -100 to 0, an amount of -100
                                // updates both rows.
                                if (winLose >= Convert.ToDouble(dr1["Start_Range"]) && winLose <= Convert.ToDouble(dr1["End_Range"]))
                                {
                                    winLoseMatched = 1;
                                    startRange = 0;
                                    endRange = 0;
                                    startRange = Convert.ToDouble(dr1["Start_Range"]);
                                    endRange = Convert.ToDouble(dr1["End_Range"]);
                                    UpdateWinloseRange(startRange, endRange, "Blackjack_Simulator_WinLose_Range_4", simulatorID);
                                }
                            }
                        }
                        winLoseBandSign = "";

                    }
                }
                else
                {
                    foreach (DataRow dr1 in dtWinLose.Rows)
                    {
                        winLoseBandSign = (Convert.ToString(dr1["Start_Range"])).Substring(0, 1);
                        if (winLoseBandSign != "-")
                        {
                            // This branch has no zero test, so an amount of 0 can match a row such
                            // as 0 to 100.
                            if (winLose >= Convert.ToDouble(dr1["Start_Range"]) && winLose <= Convert.ToDouble(dr1["End_Range"]))
                            {
                                winLoseMatched = 1;
                                startRange = 0;
                                endRange = 0;
                                startRange = Convert.ToDouble(dr1["Start_Range"]);
                                endRange = Convert.ToDouble(dr1["End_Range"]);
                                UpdateWinloseRange(startRange, endRange, "Blackjack_Simulator_WinLose_Range_4", simulatorID);
                            }
                        }
                        winLoseBandSign = "";

                    }
                }
                // The fallback compares in the other direction from the loops: the amount must lie
                // from End_Range up to Start_Range. With Start_Range 5000 and End_Range 1000, an
                // amount of 3000 matches, but a row stored as 1000 to 5000 matches nothing here.
                if (winLoseMatched == 0)
                {

                    // This line needs at least 22 rows for the simulator. With fewer rows, the
                    // index throws and this section counts nothing.
                    if (winLose <= Convert.ToDouble(dtWinLose.Rows[21]["Start_Range"].ToString()) && winLose >= Convert.ToDouble(dtWinLose.Rows[21]["End_Range"].ToString()))
                    {
                        startRange = 0;
                        endRange = 0;
                        startRange = Convert.ToDouble(dtWinLose.Rows[21]["Start_Range"].ToString());
                        endRange = Convert.ToDouble(dtWinLose.Rows[21]["End_Range"]);
                        UpdateWinloseRange(startRange, endRange, "Blackjack_Simulator_WinLose_Range_4", simulatorID);
                        winLoseMatched = 1;
                    }
                    // An amount that fits no row, such as 1,000,000 above every range, is written
                    // to TestRange with the tag 'Winlose_Range'.
                    if (winLoseMatched == 0)
                    {
                        // Fill left the connection open, so it is closed here and opened again
                        // after the command is set up. ExecuteNonQuery needs an open connection.
                        con.Close();
                        cmd.Parameters.Clear();
                        cmd.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@Value,'Winlose_Range')";
                        // The amount is stored as double.ToString() text in the current culture,
                        // for example -1250.5 rather than the original "-1,250.50".
                        cmd.Parameters.AddWithValue("@Value", winLose.ToString());
                        cmd.Connection = con;
                        con.Open();
                        cmd.ExecuteNonQuery();
                    }
                }
            }
            catch (IndexOutOfRangeException) { }
            catch (Exception e)
            {
                throw;
            }
            finally
            {
                // This runs after success, after a swallowed row-21 failure and before a rethrow,
                // so the highest section starts with a closed connection.
                con.Close();
            }

            #endregion

            #region Hightest Range

            try
            {
                highest = 0;
                // The highest amount is parsed before its select runs, so a value in itemList[9]
                // that cannot be parsed fails before any highest-range rows are read.
                highest = (Convert.ToDouble(itemList[9].ToString().Replace(",", string.Empty)));
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();
                cmd.Parameters.Clear();
                cmd.CommandText = "SELECT Start_Range,End_Range FROM Blackjack_Simulator_Highest_Range_4 WHERE Simulator_Id = @SimulatorID";
                cmd.Parameters.AddWithValue("@SimulatorID", simulatorID);
                cmd.Connection = con;
                con.Close();
                con.Open();
                da.Fill(dtHighest);


                highestSign = itemList[9].ToString().Replace(",", string.Empty).Substring(0, 1);
                // Only non-negative highest amounts go through the loop, and they are tried only
                // against rows whose Start_Range does not begin with "-".
                if (highestSign != "-")
                {
                    foreach (DataRow dr1 in dtHighest.Rows)
                    {

                        highestBandSign = (Convert.ToString(dr1["Start_Range"])).Substring(0, 1);
                        if (highestBandSign != "-")
                        {
                            // A highest amount of exactly 0 passes the sign test but is skipped
                            // here, so 0 is always written to TestRange.
                            if (highest != 0)
                            {
                                // The bounds are inclusive and every matching row is updated, so
                                // 500 updates both a 0 to 500 row and a 500 to 1000 row.
                                if (highest >= Convert.ToDouble(dr1["Start_Range"]) && highest <= Convert.ToDouble(dr1["End_Range"]))
                                {

                                    highestMatched = 1;
                                    startRange = 0;
                                    endRange = 0;
                                    startRange = Convert.ToDouble(dr1["Start_Range"]);
                                    endRange = Convert.ToDouble(dr1["End_Range"]);
                                    UpdateWinloseRange(startRange, endRange, "Blackjack_Simulator_Highest_Range_4", simulatorID);
                                }
                            }
                        }
                        highestBandSign = "";


                    }
                }
                else
                {
                    // Negative highest amounts are not matched against any range. highestMatched
                    // stays 0, so they always go to TestRange.
                    highest = (Convert.ToDouble(itemList[9].ToString().Replace(",", string.Empty)));
                }
                // This section has no row-21 fallback. Every unmatched highest amount goes
                // straight to TestRange with the tag 'Highest_range'.
                if (highestMatched == 0)
                {
                    con.Close();
                    cmd.Parameters.Clear();
                    cmd.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@Value,'Highest_range')";
                    cmd.Parameters.AddWithValue("@Value", highest.ToString());
                    cmd.Connection = con;
                    con.Open();
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception e)
            {
                // This section swallows no exception type, so any failure here, including an empty
                // itemList[9] string, ends the method before the lowest amount is handled.
                throw;
            }
            finally
            {
                con.Close();
            }

            #endregion

            #region Lowest Range

            try
            {
                lowest = 0;
                // In this section, lowest holds itemList[8], the lowest amount.
                lowest = (Convert.ToDouble(itemList[8].ToString().Replace(",", string.Empty)));
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();
                cmd.Parameters.Clear();
                cmd.CommandText = "SELECT Start_Range,End_Range FROM Blackjack_Simulator_Lowest_Range_4 WHERE Simulator_Id = @SimulatorID";
                cmd.Parameters.AddWithValue("@SimulatorID", simulatorID);
                cmd.Connection = con;
                con.Close();
                con.Open();
                da.Fill(dtLowest);


                lowestSign = itemList[8].ToString().Replace(",", string.Empty).Substring(0, 1);
                // Only negative lowest amounts go through the loop, against rows whose Start_Range
                // begins with "-". A zero or positive lowest goes straight to the row-21 test.
                if (lowestSign == "-")
                {
                    foreach (DataRow dr1 in dtLowest.Rows)
                    {

                        lowestBandSign = (Convert.ToString(dr1["Start_Range"])).Substring(0, 1);

                        if (lowestBandSign == "-")
                        {
                            // This loop has no zero test, so a lowest of "-0" parses to 0 and
                            // still matches a row from -100 to 0. Every matching row is updated,
                            // so -50 updates both -100 to -50 and -50 to 0.
                            if (lowest >= Convert.ToDouble(dr1["Start_Range"].ToString()) && lowest <= Convert.ToDouble(dr1["End_Range"].ToString()))
                            {
                                lowestMatched = 1;
                                startRange = 0;
                                endRange = 0;
                                startRange = Convert.ToDouble(dr1["Start_Range"].ToString());
                                endRange = Convert.ToDouble(dr1["End_Range"].ToString());
                                UpdateWinloseRange(startRange, endRange, "Blackjack_Simulator_Lowest_Range_4", simulatorID);
                            }
                        }
                        lowestBandSign = "";

                    }
                }
                else
                {
                }
                // The row-21 test is reversed here too: the amount must lie from End_Range up to
                // Start_Range. For example, 0 matches a row with Start_Range 100 and End_Range
                // -100.
                if (lowestMatched == 0)
                {
                    // This check needs at least 22 rows in the "_4" lowest table. With fewer rows,
                    // the index throws and this section counts nothing.
                    if (lowest <= Convert.ToDouble(dtLowest.Rows[21]["Start_Range"].ToString()) && lowest >= Convert.ToDouble(dtLowest.Rows[21]["End_Range"].ToString()))
                    {
                        startRange = 0;
                        endRange = 0;
                        startRange = Convert.ToDouble(dtLowest.Rows[21]["Start_Range"].ToString());
                        endRange = Convert.ToDouble(dtLowest.Rows[21]["End_Range"].ToString());
                        UpdateWinloseRange(startRange, endRange, "Blackjack_Simulator_Lowest_Range_4", simulatorID);
                        lowestMatched = 1;
                    }
                    // Rows written here carry the tag 'Lowest_Range'. A positive lowest such as
                    // 250 lands here unless row 21 spans it.
                    if (lowestMatched == 0)
                    {
                        con.Close();
                        cmd.Parameters.Clear();
                        cmd.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@Value,'Lowest_Range')";
                        cmd.Parameters.AddWithValue("@Value", lowest.ToString());
                        cmd.Connection = con;
                        con.Open();
                        cmd.ExecuteNonQuery();
                    }
                }
            }
            catch (IndexOutOfRangeException) { }
            catch
            {
                // A failure other than the row-21 index, such as an itemList[8] that cannot be
                // parsed or a null Start_Range, reaches the caller after the finally block closes
                // the connection.
                throw;
            }
            finally
            {
                con.Close();
            }

            #endregion

            #endregion
        }

        /// <summary>
        /// Runs the steps of InsertIntoRange_4 against the tables ending in "_5", with the same
        /// simulator lookup, section order and match rules. A change to the matching rules has to
        /// be made in all three methods to keep their counts consistent.
        /// </summary>
        public void InsertIntoRange_5(ArrayList itemList, long SetID, short cntGame, String SessionId)
        {
            Int64 simulatorID;
            SqlCommand cmd = new SqlCommand();
            // The adapter keeps cmd as its select command, so each Fill below runs the CommandText
            // set just before it.
            SqlDataAdapter da = new SqlDataAdapter(cmd);
            StrategyObject strategyobj = new StrategyObject();
            DataTable dtWinLose = new DataTable();
            DataTable dtSimID = new DataTable();
            DataTable dtHighest = new DataTable();
            DataTable dtLowest = new DataTable();

            double startRange, endRange;
            double lowest = 0;
            double highest = 0;
            double winLose = 0;
            string winLoseSign = "", winLoseBandSign = "";
            string highestSign = "", highestBandSign = "";
            string lowestSign = "", lowestBandSign = "";
            int winLoseMatched = 0, highestMatched = 0, lowestMatched = 0;

            #region Execution

            // The shared connection is closed first when open, since opening an already open
            // SqlConnection throws.
            if (con.State == ConnectionState.Open)
                con.Close();

            con.Open();
            cmd.Parameters.Clear();
            cmd.CommandText = "select  US.Simulator_Id from Blackjack_Simulator_SaveResult SR inner join Blackjack_Simulator_UserSettings US on US.Settings_ID = SR.Settings_ID where SR.Save_ID =@SetID";
            cmd.Parameters.AddWithValue("@SetID", SetID);
            cmd.Connection = con;
            con.Close();
            con.Open();
            da.Fill(dtSimID);
            // The ID goes through text before Convert.ToInt64. A null Simulator_Id becomes an
            // empty string, which Convert.ToInt64 rejects with a FormatException that reaches the
            // caller.
            simulatorID = Convert.ToInt64(dtSimID.Rows[0]["Simulator_Id"].ToString());
            #region WinLoss Range

            try
            {
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();
                // The simulator lookup left @SetID on the command. Clearing it means the select
                // carries only @SimulatorID.
                cmd.Parameters.Clear();
                cmd.CommandText = "SELECT Start_Range,End_Range FROM Blackjack_Simulator_WinLose_Range_5 WHERE Simulator_Id = @SimulatorID";
                cmd.Parameters.AddWithValue("@SimulatorID", simulatorID);

                cmd.Connection = con;
                con.Close();
                con.Open();
                da.Fill(dtWinLose);

                winLose = 0;
                winLose = (Convert.ToDouble(itemList[1].ToString().Replace(",", string.Empty)));
                // For "-0" the sign is "-" while the parsed value is 0, so the zero test below
                // skips every negative row and the amount reaches the fallback.
                winLoseSign = itemList[1].ToString().Replace(",", string.Empty).Substring(0, 1);

                // The text sign chooses which group of rows is searched. Rows whose Start_Range
                // begins with "-" serve negative amounts only.
                if (winLoseSign == "-")
                {
                    foreach (DataRow dr1 in dtWinLose.Rows)
                    {
                        winLoseBandSign = (Convert.ToString(dr1["Start_Range"])).Substring(0, 1);
                        if (winLoseBandSign == "-")
                        {

                            if (winLose != 0)
                            {
                                // Start and end are both inclusive, and a value on a shared
                                // boundary updates each row that contains it.
                                if (winLose >= Convert.ToDouble(dr1["Start_Range"]) && winLose <= Convert.ToDouble(dr1["End_Range"]))
                                {
                                    winLoseMatched = 1;
                                    startRange = 0;
                                    endRange = 0;
                                    startRange = Convert.ToDouble(dr1["Start_Range"]);
                                    endRange = Convert.ToDouble(dr1["End_Range"]);
                                    UpdateWinloseRange(startRange, endRange, "Blackjack_Simulator_WinLose_Range_5", simulatorID);
                                }
                            }
                        }
                        winLoseBandSign = "";

                    }
                }
                else
                {
                    foreach (DataRow dr1 in dtWinLose.Rows)
                    {
                        winLoseBandSign = (Convert.ToString(dr1["Start_Range"])).Substring(0, 1);
                        if (winLoseBandSign != "-")
                        {
                            // Without a zero test, 0 matches a non-negative row that starts at 0.
                            if (winLose >= Convert.ToDouble(dr1["Start_Range"]) && winLose <= Convert.ToDouble(dr1["End_Range"]))
                            {
                                winLoseMatched = 1;
                                startRange = 0;
                                endRange = 0;
                                startRange = Convert.ToDouble(dr1["Start_Range"]);
                                endRange = Convert.ToDouble(dr1["End_Range"]);
                                UpdateWinloseRange(startRange, endRange, "Blackjack_Simulator_WinLose_Range_5", simulatorID);
                            }
                        }
                        winLoseBandSign = "";

                    }
                }
                // Reached only when neither loop matched. The twenty-second row is tested with the
                // amount between End_Range and Start_Range, so 3000 fits Start_Range 5000 with
                // End_Range 1000.
                if (winLoseMatched == 0)
                {

                    // Index 21 must exist in the "_5" win/loss rows. Otherwise this section counts
                    // nothing.
                    if (winLose <= Convert.ToDouble(dtWinLose.Rows[21]["Start_Range"].ToString()) && winLose >= Convert.ToDouble(dtWinLose.Rows[21]["End_Range"].ToString()))
                    {
                        startRange = 0;
                        endRange = 0;
                        startRange = Convert.ToDouble(dtWinLose.Rows[21]["Start_Range"].ToString());
                        endRange = Convert.ToDouble(dtWinLose.Rows[21]["End_Range"]);
                        UpdateWinloseRange(startRange, endRange, "Blackjack_Simulator_WinLose_Range_5", simulatorID);
                        winLoseMatched = 1;
                    }
                    // An amount still unmatched after the fallback is written to TestRange with
                    // the tag 'Winlose_Range'.
                    if (winLoseMatched == 0)
                    {
                        con.Close();
                        cmd.Parameters.Clear();
                        cmd.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@Value,'Winlose_Range')";
                        cmd.Parameters.AddWithValue("@Value", winLose.ToString());
                        cmd.Connection = con;
                        con.Open();
                        cmd.ExecuteNonQuery();
                    }
                }
            }
            catch (IndexOutOfRangeException) { }
            catch (Exception e)
            {
                // Rethrowing keeps the stack trace. An IndexOutOfRangeException from row 21 never
                // gets here because the handler before this one swallows it.
                throw;
            }
            finally
            {
                con.Close();
            }

            #endregion

            #region Hightest Range

            try
            {
                highest = 0;
                // Parsing happens before the select, so a bad itemList[9] stops the method without
                // reading the "_5" highest rows.
                highest = (Convert.ToDouble(itemList[9].ToString().Replace(",", string.Empty)));
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();
                cmd.Parameters.Clear();
                cmd.CommandText = "SELECT Start_Range,End_Range FROM Blackjack_Simulator_Highest_Range_5 WHERE Simulator_Id = @SimulatorID";
                cmd.Parameters.AddWithValue("@SimulatorID", simulatorID);
                cmd.Connection = con;
                con.Close();
                con.Open();
                da.Fill(dtHighest);


                highestSign = itemList[9].ToString().Replace(",", string.Empty).Substring(0, 1);
                if (highestSign != "-")
                {
                    foreach (DataRow dr1 in dtHighest.Rows)
                    {

                        highestBandSign = (Convert.ToString(dr1["Start_Range"])).Substring(0, 1);
                        if (highestBandSign != "-")
                        {
                            // An amount of 0 matches no row and so is written to TestRange.
                            if (highest != 0)
                            {
                                if (highest >= Convert.ToDouble(dr1["Start_Range"]) && highest <= Convert.ToDouble(dr1["End_Range"]))
                                {

                                    highestMatched = 1;
                                    startRange = 0;
                                    endRange = 0;
                                    startRange = Convert.ToDouble(dr1["Start_Range"]);
                                    endRange = Convert.ToDouble(dr1["End_Range"]);
                                    UpdateWinloseRange(startRange, endRange, "Blackjack_Simulator_Highest_Range_5", simulatorID);
                                }
                            }
                        }
                        highestBandSign = "";


                    }
                }
                else
                {
                    // Reading itemList[9] again yields the value already parsed, so a negative
                    // highest such as -300 is stored in TestRange as "-300".
                    highest = (Convert.ToDouble(itemList[9].ToString().Replace(",", string.Empty)));
                }
                // With no fallback row in this section, any highest amount that missed the loop is
                // inserted at once.
                if (highestMatched == 0)
                {
                    con.Close();
                    cmd.Parameters.Clear();
                    cmd.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@Value,'Highest_range')";
                    cmd.Parameters.AddWithValue("@Value", highest.ToString());
                    cmd.Connection = con;
                    con.Open();
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception e)
            {
                // Every exception is rethrown here, so the lowest section of this call does not
                // run after a failure.
                throw;
            }
            finally
            {
                con.Close();
            }

            #endregion

            #region Lowest Range

            try
            {
                lowest = 0;
                lowest = (Convert.ToDouble(itemList[8].ToString().Replace(",", string.Empty)));
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();
                cmd.Parameters.Clear();
                cmd.CommandText = "SELECT Start_Range,End_Range FROM Blackjack_Simulator_Lowest_Range_5 WHERE Simulator_Id = @SimulatorID";
                cmd.Parameters.AddWithValue("@SimulatorID", simulatorID);
                cmd.Connection = con;
                con.Close();
                con.Open();
                da.Fill(dtLowest);


                lowestSign = itemList[8].ToString().Replace(",", string.Empty).Substring(0, 1);
                // A zero or positive lowest skips the loop and depends on row 21 alone.
                if (lowestSign == "-")
                {
                    foreach (DataRow dr1 in dtLowest.Rows)
                    {

                        lowestBandSign = (Convert.ToString(dr1["Start_Range"])).Substring(0, 1);

                        if (lowestBandSign == "-")
                        {
                            if (lowest >= Convert.ToDouble(dr1["Start_Range"].ToString()) && lowest <= Convert.ToDouble(dr1["End_Range"].ToString()))
                            {
                                lowestMatched = 1;
                                startRange = 0;
                                endRange = 0;
                                startRange = Convert.ToDouble(dr1["Start_Range"].ToString());
                                endRange = Convert.ToDouble(dr1["End_Range"].ToString());
                                UpdateWinloseRange(startRange, endRange, "Blackjack_Simulator_Lowest_Range_5", simulatorID);
                            }
                        }
                        lowestBandSign = "";

                    }
                }
                else
                {
                }
                // The fallback uses the reversed comparison. With fewer than 22 "_5" lowest rows,
                // the index throws, and neither the update nor the TestRange insert happens.
                if (lowestMatched == 0)
                {
                    if (lowest <= Convert.ToDouble(dtLowest.Rows[21]["Start_Range"].ToString()) && lowest >= Convert.ToDouble(dtLowest.Rows[21]["End_Range"].ToString()))
                    {
                        startRange = 0;
                        endRange = 0;
                        startRange = Convert.ToDouble(dtLowest.Rows[21]["Start_Range"].ToString());
                        endRange = Convert.ToDouble(dtLowest.Rows[21]["End_Range"].ToString());
                        UpdateWinloseRange(startRange, endRange, "Blackjack_Simulator_Lowest_Range_5", simulatorID);
                        lowestMatched = 1;
                    }
                    if (lowestMatched == 0)
                    {
                        con.Close();
                        cmd.Parameters.Clear();
                        // The lowest amount is tagged 'Lowest_Range' and stored as double text,
                        // such as "-75.5".
                        cmd.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@Value,'Lowest_Range')";
                        cmd.Parameters.AddWithValue("@Value", lowest.ToString());
                        cmd.Connection = con;
                        con.Open();
                        cmd.ExecuteNonQuery();
                    }
                }
            }
            catch (IndexOutOfRangeException) { }
            catch
            {
                // Failures other than the row-21 index reach the caller. By then the win/loss and
                // highest sections have already written their results.
                throw;
            }
            finally
            {
                con.Close();
            }

            #endregion

            #endregion
        }

        /// <summary>
        /// Repeats InsertIntoRange_4 against the tables ending in "_6", with identical lookup,
        /// section order and comparison rules.
        /// </summary>
        public void InsertIntoRange_6(ArrayList itemList, long SetID, short cntGame, String SessionId)
        {
            Int64 simulatorID;
            SqlCommand cmd = new SqlCommand();
            // Built on cmd, so the CommandText that cmd holds at each Fill is the query the
            // adapter runs.
            SqlDataAdapter da = new SqlDataAdapter(cmd);
            StrategyObject strategyobj = new StrategyObject();
            DataTable dtWinLose = new DataTable();
            DataTable dtSimID = new DataTable();
            DataTable dtHighest = new DataTable();
            DataTable dtLowest = new DataTable();

            double startRange, endRange;
            double lowest = 0;
            double highest = 0;
            double winLose = 0;
            string winLoseSign = "", winLoseBandSign = "";
            string highestSign = "", highestBandSign = "";
            string lowestSign = "", lowestBandSign = "";
            int winLoseMatched = 0, highestMatched = 0, lowestMatched = 0;

            #region Execution

            // Closed first if still open, so the following Open does not throw.
            if (con.State == ConnectionState.Open)
                con.Close();

            con.Open();
            cmd.Parameters.Clear();
            cmd.CommandText = "select  US.Simulator_Id from Blackjack_Simulator_SaveResult SR inner join Blackjack_Simulator_UserSettings US on US.Settings_ID = SR.Settings_ID where SR.Save_ID =@SetID";
            cmd.Parameters.AddWithValue("@SetID", SetID);
            cmd.Connection = con;
            con.Close();
            con.Open();
            da.Fill(dtSimID);
            // Only the first row of the lookup counts. An unknown save ID throws here, before any
            // "_6" table is read.
            simulatorID = Convert.ToInt64(dtSimID.Rows[0]["Simulator_Id"].ToString());
            #region WinLoss Range

            try
            {
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();
                // Clearing drops the lookup's @SetID before @SimulatorID is added for the range
                // select.
                cmd.Parameters.Clear();
                cmd.CommandText = "SELECT Start_Range,End_Range FROM Blackjack_Simulator_WinLose_Range_6 WHERE Simulator_Id = @SimulatorID";
                cmd.Parameters.AddWithValue("@SimulatorID", simulatorID);

                cmd.Connection = con;
                con.Close();
                con.Open();
                da.Fill(dtWinLose);

                winLose = 0;
                winLose = (Convert.ToDouble(itemList[1].ToString().Replace(",", string.Empty)));
                // The first character after comma removal gives the sign, so "-1,000" yields "-"
                // and -1000.
                winLoseSign = itemList[1].ToString().Replace(",", string.Empty).Substring(0, 1);

                if (winLoseSign == "-")
                {
                    foreach (DataRow dr1 in dtWinLose.Rows)
                    {
                        winLoseBandSign = (Convert.ToString(dr1["Start_Range"])).Substring(0, 1);
                        if (winLoseBandSign == "-")
                        {

                            // A "-0" amount parses to 0 and is kept out of every negative row by
                            // this test.
                            if (winLose != 0)
                            {
                                if (winLose >= Convert.ToDouble(dr1["Start_Range"]) && winLose <= Convert.ToDouble(dr1["End_Range"]))
                                {
                                    winLoseMatched = 1;
                                    startRange = 0;
                                    endRange = 0;
                                    startRange = Convert.ToDouble(dr1["Start_Range"]);
                                    endRange = Convert.ToDouble(dr1["End_Range"]);
                                    UpdateWinloseRange(startRange, endRange, "Blackjack_Simulator_WinLose_Range_6", simulatorID);
                                }
                            }
                        }
                        winLoseBandSign = "";

                    }
                }
                else
                {
                    foreach (DataRow dr1 in dtWinLose.Rows)
                    {
                        winLoseBandSign = (Convert.ToString(dr1["Start_Range"])).Substring(0, 1);
                        if (winLoseBandSign != "-")
                        {
                            // The bounds are inclusive, so 0 to 100 matches both 0 and 100, and
                            // every matching row is updated.
                            if (winLose >= Convert.ToDouble(dr1["Start_Range"]) && winLose <= Convert.ToDouble(dr1["End_Range"]))
                            {
                                winLoseMatched = 1;
                                startRange = 0;
                                endRange = 0;
                                startRange = Convert.ToDouble(dr1["Start_Range"]);
                                endRange = Convert.ToDouble(dr1["End_Range"]);
                                UpdateWinloseRange(startRange, endRange, "Blackjack_Simulator_WinLose_Range_6", simulatorID);
                            }
                        }
                        winLoseBandSign = "";

                    }
                }
                // When no row matched, the twenty-second row is checked with End_Range at most
                // winLose and winLose at most Start_Range.
                if (winLoseMatched == 0)
                {

                    // Index 21 must exist in the "_6" win/loss rows. With a shorter table this section
                    // counts nothing.
                    if (winLose <= Convert.ToDouble(dtWinLose.Rows[21]["Start_Range"].ToString()) && winLose >= Convert.ToDouble(dtWinLose.Rows[21]["End_Range"].ToString()))
                    {
                        startRange = 0;
                        endRange = 0;
                        startRange = Convert.ToDouble(dtWinLose.Rows[21]["Start_Range"].ToString());
                        endRange = Convert.ToDouble(dtWinLose.Rows[21]["End_Range"]);
                        UpdateWinloseRange(startRange, endRange, "Blackjack_Simulator_WinLose_Range_6", simulatorID);
                        winLoseMatched = 1;
                    }
                    if (winLoseMatched == 0)
                    {
                        // Fill left the connection open, so it is closed and then opened again
                        // just before ExecuteNonQuery.
                        con.Close();
                        cmd.Parameters.Clear();
                        cmd.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@Value,'Winlose_Range')";
                        cmd.Parameters.AddWithValue("@Value", winLose.ToString());
                        cmd.Connection = con;
                        con.Open();
                        cmd.ExecuteNonQuery();
                    }
                }
            }
            catch (IndexOutOfRangeException) { }
            catch (Exception e)
            {
                // The rethrow keeps the original stack trace, and the finally block closes the
                // connection before the exception leaves the method.
                throw;
            }
            finally
            {
                con.Close();
            }

            #endregion

            #region Hightest Range

            try
            {
                highest = 0;
                highest = (Convert.ToDouble(itemList[9].ToString().Replace(",", string.Empty)));
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();
                cmd.Parameters.Clear();
                cmd.CommandText = "SELECT Start_Range,End_Range FROM Blackjack_Simulator_Highest_Range_6 WHERE Simulator_Id = @SimulatorID";
                cmd.Parameters.AddWithValue("@SimulatorID", simulatorID);
                cmd.Connection = con;
                con.Close();
                con.Open();
                da.Fill(dtHighest);


                highestSign = itemList[9].ToString().Replace(",", string.Empty).Substring(0, 1);
                if (highestSign != "-")
                {
                    foreach (DataRow dr1 in dtHighest.Rows)
                    {

                        highestBandSign = (Convert.ToString(dr1["Start_Range"])).Substring(0, 1);
                        if (highestBandSign != "-")
                        {
                            // A zero highest is never matched, so it ends up in TestRange.
                            if (highest != 0)
                            {
                                if (highest >= Convert.ToDouble(dr1["Start_Range"]) && highest <= Convert.ToDouble(dr1["End_Range"]))
                                {

                                    highestMatched = 1;
                                    startRange = 0;
                                    endRange = 0;
                                    startRange = Convert.ToDouble(dr1["Start_Range"]);
                                    endRange = Convert.ToDouble(dr1["End_Range"]);
                                    UpdateWinloseRange(startRange, endRange, "Blackjack_Simulator_Highest_Range_6", simulatorID);
                                }
                            }
                        }
                        highestBandSign = "";


                    }
                }
                else
                {
                    highest = (Convert.ToDouble(itemList[9].ToString().Replace(",", string.Empty)));
                }
                // This section has no fallback, so each unmatched highest, including every
                // negative one, gets a TestRange row tagged 'Highest_range'.
                if (highestMatched == 0)
                {
                    con.Close();
                    cmd.Parameters.Clear();
                    cmd.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@Value,'Highest_range')";
                    cmd.Parameters.AddWithValue("@Value", highest.ToString());
                    cmd.Connection = con;
                    con.Open();
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception e)
            {
                // Every failure in this section ends the method before the lowest amount is
                // processed.
                throw;
            }
            finally
            {
                con.Close();
            }

            #endregion

            #region Lowest Range

            try
            {
                lowest = 0;
                lowest = (Convert.ToDouble(itemList[8].ToString().Replace(",", string.Empty)));
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();
                cmd.Parameters.Clear();
                cmd.CommandText = "SELECT Start_Range,End_Range FROM Blackjack_Simulator_Lowest_Range_6 WHERE Simulator_Id = @SimulatorID";
                cmd.Parameters.AddWithValue("@SimulatorID", simulatorID);
                cmd.Connection = con;
                con.Close();
                con.Open();
                da.Fill(dtLowest);


                lowestSign = itemList[8].ToString().Replace(",", string.Empty).Substring(0, 1);
                // Only negative lowest amounts are tried against negative rows. Other amounts rely
                // on row 21.
                if (lowestSign == "-")
                {
                    foreach (DataRow dr1 in dtLowest.Rows)
                    {

                        lowestBandSign = (Convert.ToString(dr1["Start_Range"])).Substring(0, 1);

                        if (lowestBandSign == "-")
                        {
                            // The bounds are read as text and converted, and all rows that contain
                            // the amount are updated.
                            if (lowest >= Convert.ToDouble(dr1["Start_Range"].ToString()) && lowest <= Convert.ToDouble(dr1["End_Range"].ToString()))
                            {
                                lowestMatched = 1;
                                startRange = 0;
                                endRange = 0;
                                startRange = Convert.ToDouble(dr1["Start_Range"].ToString());
                                endRange = Convert.ToDouble(dr1["End_Range"].ToString());
                                UpdateWinloseRange(startRange, endRange, "Blackjack_Simulator_Lowest_Range_6", simulatorID);
                            }
                        }
                        lowestBandSign = "";

                    }
                }
                else
                {
                }
                // The fallback needs at least 22 "_6" lowest rows and the reversed comparison,
                // with End_Range at most the amount and the amount at most Start_Range.
                if (lowestMatched == 0)
                {
                    if (lowest <= Convert.ToDouble(dtLowest.Rows[21]["Start_Range"].ToString()) && lowest >= Convert.ToDouble(dtLowest.Rows[21]["End_Range"].ToString()))
                    {
                        startRange = 0;
                        endRange = 0;
                        startRange = Convert.ToDouble(dtLowest.Rows[21]["Start_Range"].ToString());
                        endRange = Convert.ToDouble(dtLowest.Rows[21]["End_Range"].ToString());
                        UpdateWinloseRange(startRange, endRange, "Blackjack_Simulator_Lowest_Range_6", simulatorID);
                        lowestMatched = 1;
                    }
                    if (lowestMatched == 0)
                    {
                        con.Close();
                        cmd.Parameters.Clear();
                        // An unmatched lowest is recorded with the tag 'Lowest_Range' as double
                        // text.
                        cmd.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@Value,'Lowest_Range')";
                        cmd.Parameters.AddWithValue("@Value", lowest.ToString());
                        cmd.Connection = con;
                        con.Open();
                        cmd.ExecuteNonQuery();
                    }
                }
            }
            catch (IndexOutOfRangeException) { }
            catch
            {
                // Failures other than the row-21 index reach the caller after the win/loss and
                // highest sections have written their results.
                throw;
            }
            finally
            {
                // The connection is closed on every path out of the last section.
                con.Close();
            }

            #endregion

            #endregion
        }

        #endregion
    }
}
