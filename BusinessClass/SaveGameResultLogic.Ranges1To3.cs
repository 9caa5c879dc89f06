/*
 * Classifies three figures from a saved game's result list against per-simulator band tables in
 * the database. Each of the three methods does the same work against its own set of band tables:
 * the unsuffixed ones, the _2 ones and the _3 ones. First it looks up the Simulator_Id behind the
 * save ID. Then it runs three sections in a fixed order: win/lose from itemList[1], highest from
 * itemList[9] and lowest from itemList[8]. Each section loads that simulator's bands and passes
 * every band that holds the value to UpdateWinloseRange; if no band matches, it writes the value
 * to TestRange instead. All sections share the connection field con and one command/adapter pair
 * per method, and each section closes the connection in its finally block before the next one
 * reopens it.
 */
using System;
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using DataLayer;

namespace BusinessLayer
{
    public partial class SaveGameResultLogic
    {
        /// <summary>
        /// Works against the unsuffixed band tables. Only positions 1, 9 and 8 of itemList are
        /// read, each as text with commas removed. A list with 2 to 9 entries gets through the
        /// win/lose section and then throws ArgumentOutOfRangeException at itemList[9]. That
        /// exception is not an IndexOutOfRangeException, so it reaches the caller after the first
        /// section's work is already done.
        /// </summary>
        public void InsertIntoRange(ArrayList itemList, long SetID, Int16 cntGame,string SessionId)
        {
            // The adapter is built around this one command, so each later change to
            // cmd.CommandText and cmd.Parameters decides what the next da.Fill runs. The same
            // command serves the lookup, three band queries and up to three inserts.
            SqlCommand cmd = new SqlCommand();
            SqlDataAdapter da = new SqlDataAdapter(cmd);

            StrategyObject strtObj = new StrategyObject();
            DataTable dt_Winlose = new DataTable();

            DataTable dt_SimulatorId = new DataTable();
            DataTable dt_Highest = new DataTable();
            DataTable dt_Lowest = new DataTable();

             Double start_value, end_value;
            Double LowWinLose = 0.0;
            Double Highest = 0.0;
            Double Lowest = 0.0;

            string LWLSign = "";

            string LowestRangeSign = "";
            string HighestRangeSign = "";
            string LowestWinLoseRangeSign = "";

            Int32 RangeWordLose = 0;
            Int32 RangeWordHighest = 0;
            Int32 RangeWordLowest = 0;

            Int64 Simulator_Id = 0;


            // Closing first means Open is never called on a connection that is already open, which
            // would throw InvalidOperationException.
            if (con.State == ConnectionState.Open)
                con.Close();

            con.Open();

            // Maps the save ID to its simulator through the settings row. Only the first returned
            // row's Simulator_Id is used.
            cmd.CommandText = "select  US.Simulator_Id from Blackjack_Simulator_SaveResult SR inner join Blackjack_Simulator_UserSettings US on US.Settings_ID = SR.Settings_ID where SR.Save_ID = @SetID";
            cmd.Parameters.AddWithValue("@SetID", SetID);
            cmd.Connection = con;
            // The connection is closed and opened again before the fill, so Fill finds it open and
            // leaves it open.
            con.Close();

            con.Open();

            da.Fill(dt_SimulatorId);

            // This lookup sits outside every try block. When the save ID matches no row, Rows[0]
            // throws and the method stops before any band table is read. A null Simulator_Id turns
            // into an empty string here, which Convert.ToInt64 rejects with FormatException.
            Simulator_Id = Convert.ToInt64 (dt_SimulatorId.Rows[0]["Simulator_Id"].ToString());
            //////=======Save Winlose Range

            try
            {
                // Win/lose section: loads this simulator's bands from
                // Blackjack_Simulator_WinLose_Range and matches itemList[1] against them.
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();
                // The command still carries @SetID from the lookup; clearing it means each
                // statement sends only the parameters its own text names.
                cmd.Parameters.Clear();
                cmd.Parameters.AddWithValue("@Simulator_Id", Simulator_Id);
                cmd.CommandText = "SELECT Start_Range,End_Range FROM Blackjack_Simulator_WinLose_Range WHERE Simulator_Id = @Simulator_Id";

                cmd.Connection = con;
                con.Close();
                con.Open();

                // dt_Winlose is a fresh table, so it holds only this simulator's bands. They come
                // in whatever order the server returns, since the query has no ORDER BY, and the
                // row-21 test further down relies on that order.
                da.Fill(dt_Winlose);

                LowWinLose = 0.0;
                // The value is parsed before the sign test, under the current culture. A value
                // such as "-1,250.5" becomes -1250.5. Text that is not a number throws
                // FormatException, which the rethrowing catch hands to the caller.
                LowWinLose = Convert.ToDouble(itemList[1].ToString().Replace(",", string.Empty));

                // The sign is taken from the first character of the text, not from the parsed
                // number, so "-0" counts as negative here. An empty value throws on Substring, and
                // the catch hands the error on to the caller.
                LowestWinLoseRangeSign = itemList[1].ToString().Replace(",", string.Empty).Substring(0, 1);

                // Negative values are compared only with bands whose Start_Range text begins with
                // "-", and non-negative values only with the others. A band that starts below zero
                // and ends above it can therefore only be matched by negative values.
                if (LowestWinLoseRangeSign == "-")
                {
                    foreach (DataRow dr in dt_Winlose.Rows)
                    {
                        // A band's sign is read from the first character of its Start_Range text,
                        // the same way the value's sign is read. Empty Start_Range text makes
                        // Substring throw ArgumentOutOfRangeException, which reaches the caller.
                        LWLSign = Convert.ToString(dr["Start_Range"]).Substring(0, 1);
                        if (LWLSign == "-")
                        {
                            if (itemList[1].ToString().Replace(",", string.Empty) != "0")
                            {
                                // Both bounds are inclusive. For example, a value of -300 and a
                                // band with Start_Range -500 and End_Range -200 match, since -300
                                // >= -500 and -300 <= -200. The loop has no break, so if two bands
                                // share the edge -200, a value of -200 is passed on for both.
                                if (Convert.ToDouble(itemList[1].ToString().Replace(",", string.Empty)) >= Convert.ToDouble(dr["Start_Range"]) && Convert.ToDouble(itemList[1].ToString().Replace(",", string.Empty)) <= Convert.ToDouble(dr["End_Range"]))
                                {
                                    // RangeWordLose only ever goes from 0 to 1. Once set, it turns
                                    // off both the row-21 test and the TestRange insert for this
                                    // section.
                                    RangeWordLose = 1;
                                    start_value = 0.0;
                                    end_value = 0.0;
                                    start_value = Convert.ToDouble(dr["Start_Range"]);
                                    end_value = Convert.ToDouble(dr["End_Range"]);


                                    // Passes the matched band's bounds, the table name and the
                                    // simulator to UpdateWinloseRange. The table name is what ties
                                    // this call to the win/lose band set.
                                    UpdateWinloseRange(start_value, end_value, "Blackjack_Simulator_WinLose_Range", Simulator_Id);
                                }
                               
                            }
                        }
                        LWLSign = "";
                    }
                }
                else
                {
                    foreach (DataRow dr in dt_Winlose.Rows)
                    {
                        LWLSign = Convert.ToString(dr["Start_Range"]).Substring(0, 1);
                        if (LWLSign != "-")
                        {
                            // A parsed value of exactly zero skips every band in this branch and
                            // goes on to the row-21 test instead. Both "0" and "0.00" parse to 0.0
                            // and take this path.
                            if (LowWinLose != 0.0)
                            {
                                // This is the same inclusive test as in the negative branch. A
                                // value of 150 falls in a band from 100 to 200, and 200 falls in
                                // both 100–200 and 200–300 when both exist.
                                if (Convert.ToDouble(itemList[1].ToString().Replace(",", string.Empty)) >= Convert.ToDouble(dr["Start_Range"]) && Convert.ToDouble(itemList[1].ToString().Replace(",", string.Empty)) <= Convert.ToDouble(dr["End_Range"]))
                                {
                                        RangeWordLose = 1;
                                        start_value = 0.0;
                                        end_value = 0.0;
                                        start_value = Convert.ToDouble(dr["Start_Range"]);
                                        end_value = Convert.ToDouble(dr["End_Range"]);


                                        UpdateWinloseRange(start_value, end_value, "Blackjack_Simulator_WinLose_Range", Simulator_Id);
                                    }
                                }
                        }
                        LWLSign = "";
                        
                    }
                }



                // This runs only when no band matched in the loop above. With fewer than 22
                // rows in dt_Winlose, the index throws and this step counts nothing.
                if (RangeWordLose == 0)
                {
                    // Unlike the loop, this test treats Start_Range as the upper limit and
                    // End_Range as the lower one: it matches when Start_Range >= value >=
                    // End_Range. For example, if row 21 holds Start_Range 0 and End_Range -50, a
                    // zero value skipped above matches here, since 0 <= 0 and 0 >= -50.
                    if (Convert.ToDouble(itemList[1].ToString().Replace(",", string.Empty)) <= Convert.ToDouble(dt_Winlose.Rows[21]["Start_Range"].ToString()) && Convert.ToDouble(itemList[1].ToString().Replace(",", string.Empty)) >= Convert.ToDouble(dt_Winlose.Rows[21]["End_Range"].ToString()))
                    {
                        start_value = 0.0;
                        end_value = 0.0;
                        start_value = Convert.ToDouble(dt_Winlose.Rows[21]["Start_Range"].ToString());
                        end_value = Convert.ToDouble(dt_Winlose.Rows[21]["End_Range"]);


                        UpdateWinloseRange(start_value, end_value, "Blackjack_Simulator_WinLose_Range", Simulator_Id);
                        // The flag is set after the call so that the next test skips the TestRange
                        // insert.
                        RangeWordLose = 1;
                    }
                    if (RangeWordLose == 0)
                    {
                        // Reached only when neither the loop nor row 21 matched. The value is
                        // written as text under the label 'Winlose_Range'. Convert.ToString uses
                        // the current culture, so -1250.5 may be stored as "-1250.5" or "-1250,5".
                        con.Close();
                        cmd.Parameters.Clear();
                        cmd.Parameters.AddWithValue("@Value", Convert.ToString(LowWinLose));
                        cmd.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@Value,'Winlose_Range')";
                        cmd.Connection = con;
                        con.Open();
                        cmd.ExecuteNonQuery();
                    }
                }


                //////End
            }
            catch (IndexOutOfRangeException) { }
            catch (System.Exception exr)
            {
                // Any other error is rethrown unchanged, including FormatException from parsing
                // and ArgumentOutOfRangeException from Substring or a short itemList. The finally
                // block still closes the connection, and the highest and lowest sections do not
                // run. An IndexOutOfRangeException, such as one from Rows[21], is swallowed by the
                // empty handler above, and the highest section still runs.
                throw;
            }
            finally
            {
                // The shared connection is left closed between sections, whether the section ends
                // normally, through a swallowed index error or through a rethrow.
                con.Close();
            }

            /////====highest Range
            try
            {
                // Highest section: matches itemList[9] against the
                // Blackjack_Simulator_Highest_Range bands.
                Highest = 0.0;
                // The highest value is parsed before the band query. If it cannot be parsed, the
                // band table is never read and the error reaches the caller.
                Highest = Convert.ToDouble(itemList[9].ToString().Replace(",", string.Empty));

                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();
                cmd.Parameters.Clear();
                cmd.Parameters.AddWithValue("@Simulator_Id", Simulator_Id);
                cmd.CommandText = "SELECT Start_Range,End_Range FROM Blackjack_Simulator_Highest_Range WHERE Simulator_Id = @Simulator_Id";

                cmd.Connection = con;
                con.Close();
                con.Open();

                // This section has no row-21 test and no IndexOutOfRangeException handler. A value
                // that fits no band goes straight to the TestRange insert.
                da.Fill(dt_Highest);


                HighestRangeSign = itemList[9].ToString().Replace(",", string.Empty).Substring(0, 1);
                // Only non-negative highest values are compared with bands, and only with bands
                // whose Start_Range text does not begin with "-". A negative value such as "-40"
                // skips the loop entirely.
                if (HighestRangeSign != "-")
                {
                    foreach (DataRow dr in dt_Highest.Rows)
                    {
                        LWLSign = Convert.ToString(dr["Start_Range"]).Substring(0, 1);
                        if (LWLSign != "-")
                        {
                            // Zero is skipped here, so a highest value of 0 always ends in the
                            // TestRange insert.
                            if (Highest != 0.0)
                            {
                                // Bounds are inclusive. For example, a value of 75 in itemList[9]
                                // matches a band from 50 to 100, and every band that holds the
                                // value is passed on.
                                if (Convert.ToDouble(itemList[9].ToString().Replace(",", string.Empty)) >= Convert.ToDouble(dr["Start_Range"]) && Convert.ToDouble(itemList[9].ToString().Replace(",", string.Empty)) <= Convert.ToDouble(dr["End_Range"]))
                                  {
                                    RangeWordHighest = 1;
                                    start_value = 0.0;
                                    end_value = 0.0;
                                    start_value = Convert.ToDouble(dr["Start_Range"]);
                                    end_value = Convert.ToDouble(dr["End_Range"]);
                                    UpdateWinloseRange(start_value, end_value, "Blackjack_Simulator_Highest_Range", Simulator_Id);

                                }
                            }
                             
                        }
                        LWLSign = "";
                    }
                }
                else
                {

                    // This parses the same text again, so Highest keeps its value and the negative
                    // number reaches the insert below.
                    Highest = Convert.ToDouble(itemList[9].ToString().Replace(",", string.Empty));
                }
                // Runs for a negative value, for zero, and for a positive value outside every
                // non-negative band. The stored label is 'Highest_range'.
                if (RangeWordHighest == 0)
                {
                    con.Close();
                    cmd.Parameters.Clear();
                    cmd.Parameters.AddWithValue("@Value", Convert.ToString(Highest));
                    cmd.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@Value,'Highest_range')";

                    cmd.Connection = con;
                    con.Open();
                    cmd.ExecuteNonQuery();
                }
                ///End
            }
            catch (System.Exception exc)
            {
                // Errors here, including a failure to parse itemList[9] before any query, go to
                // the caller and stop the lowest section from running. The finally block closes
                // the connection first.
                throw;
            }
            finally
            {
                con.Close();
            }
            /////====Lowest
            try
            {
                // Lowest section: matches itemList[8] against the Blackjack_Simulator_Lowest_Range
                // bands. As in the highest section, the value is parsed before the connection is
                // opened.
                Lowest = 0.0;
                Lowest = Convert.ToDouble(itemList[8].ToString().Replace(",", string.Empty));
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();
                cmd.Parameters.Clear();
                cmd.Parameters.AddWithValue("@Simulator_Id", Simulator_Id);
                cmd.CommandText = "SELECT Start_Range,End_Range FROM Blackjack_Simulator_Lowest_Range WHERE Simulator_Id = @Simulator_Id";

                cmd.Connection = con;
                con.Close();
                con.Open();

                // dt_Lowest is filled fresh for this simulator; the row-21 test below reads it in
                // the order the server returned the rows.
                da.Fill(dt_Lowest);

                // The sign comes from the first character of itemList[8]. An empty string throws
                // here and the error reaches the caller.
                LowestWinLoseRangeSign = itemList[8].ToString().Replace(",", string.Empty).Substring(0, 1);
                // Only negative lowest values go through the band loop. A zero or positive value
                // skips it and is tested only against row 21 below.
                if (LowestWinLoseRangeSign == "-")
                {
                    foreach (DataRow dr in dt_Lowest.Rows)
                    {
                        // Only bands whose Start_Range text begins with "-" are compared.
                        LowestRangeSign = Convert.ToString(dr["Start_Range"]).Substring(0, 1);
                        if (LowestRangeSign == "-")
                        {
                            if (itemList[8].ToString().Replace(",", string.Empty) != "0")
                            {
                                // Bounds are converted from their text form, and both limits are
                                // inclusive. For example, -75 matches a band from -100 to -50, and
                                // every band that holds the value is passed on.
                                if (Convert.ToDouble(itemList[8].ToString().Replace(",", string.Empty)) >= Convert.ToDouble(dr["Start_Range"].ToString()) && Convert.ToDouble(itemList[8].ToString().Replace(",", string.Empty)) <= Convert.ToDouble(dr["End_Range"].ToString()))
                                {
                                    RangeWordLowest = 1;
                                    start_value = 0.0;
                                    end_value = 0.0;
                                    start_value = Convert.ToDouble(dr["Start_Range"].ToString());
                                    end_value = Convert.ToDouble(dr["End_Range"].ToString());
                                    UpdateWinloseRange(start_value, end_value, "Blackjack_Simulator_Lowest_Range", Simulator_Id);
                                  }
                            }
                        }
                        LowestRangeSign = "";
                    }
                }
                // This needs at least 22 lowest bands. With fewer, indexing throws and this step
                // counts nothing.
                if (RangeWordLowest == 0)
                {
                    // This is the same reversed test as the win/lose fallback: a match needs
                    // Start_Range >= value >= End_Range on row 21. For example, Start_Range 20 and
                    // End_Range 0 accept a lowest value of 5, which the negative-only loop never
                    // compared.
                    if (Convert.ToDouble(itemList[8].ToString().Replace(",", string.Empty)) <= Convert.ToDouble(dt_Lowest.Rows[21]["Start_Range"].ToString()) && Convert.ToDouble(itemList[8].ToString().Replace(",", string.Empty)) >= Convert.ToDouble(dt_Lowest.Rows[21]["End_Range"].ToString()))

                    {
                        start_value = 0.0;
                        end_value = 0.0;
                        start_value = Convert.ToDouble(dt_Lowest.Rows[21]["Start_Range"].ToString());
                        end_value = Convert.ToDouble(dt_Lowest.Rows[21]["End_Range"].ToString());
                        UpdateWinloseRange(start_value, end_value, "Blackjack_Simulator_Lowest_Range", Simulator_Id);
                        RangeWordLowest = 1;
                    }
                    if (RangeWordLowest == 0)
                    {
                        // Reached when neither the loop nor row 21 matched. Lowest is stored as
                        // current-culture text under the label 'Lowest_Range'.
                        con.Close();
                        cmd.Parameters.Clear();
                        cmd.Parameters.AddWithValue("@Value", Convert.ToString(Lowest));
                        cmd.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@Value,'Lowest_Range')";

                        cmd.Connection = con;
                        con.Open();
                        cmd.ExecuteNonQuery();
                    }
                }
                ////End
                
            }
            catch (IndexOutOfRangeException) { }
            catch
            {
                // The bare catch rethrows everything except the IndexOutOfRangeException swallowed
                // above. This is the last section, so no later work is skipped.
                throw;
            }
            finally
            {
                // The method returns with the connection closed, however this section ends.
                con.Close();
            }
        }


        #region SimulatorRange
        /// <summary>
        /// Same steps as InsertIntoRange, but every band query and every UpdateWinloseRange call
        /// names the _2 tables. The Simulator_Id lookup and the TestRange inserts, with the same
        /// labels, are shared with it. Unmatched values from both methods therefore land in
        /// TestRange under the same Forwhich values.
        /// </summary>
        public void InsertIntoRange_2(ArrayList itemList, long SetID, Int16 cntGame,string SessionId)
        {
            // As in InsertIntoRange, the adapter wraps this command, so each Fill runs whatever
            // text and parameters the command holds at that moment.
            SqlCommand cmd = new SqlCommand();
            SqlDataAdapter da = new SqlDataAdapter(cmd);

            StrategyObject strtObj = new StrategyObject();
            DataTable dt_Winlose = new DataTable();

            DataTable dt_SimulatorId = new DataTable();
            DataTable dt_Highest = new DataTable();
            DataTable dt_Lowest = new DataTable();

            Double start_value, end_value;
            Double LowWinLose = 0.0;
            Double Highest = 0.0;
            Double Lowest = 0.0;

            string LWLSign = "";

            string LowestRangeSign = "";
            string HighestRangeSign = "";
            string LowestWinLoseRangeSign = "";

            Int32 RangeWordLose = 0;
            Int32 RangeWordHighest = 0;
            Int32 RangeWordLowest = 0;

            Int64 Simulator_Id = 0;


            if (con.State == ConnectionState.Open)
                con.Close();

            con.Open();

            // Same save-to-simulator lookup as in InsertIntoRange, so both methods classify a
            // saved result under the same Simulator_Id.
            cmd.CommandText = "select  US.Simulator_Id from Blackjack_Simulator_SaveResult SR inner join Blackjack_Simulator_UserSettings US on US.Settings_ID = SR.Settings_ID where SR.Save_ID = @SetID";
            cmd.Parameters.AddWithValue("@SetID", SetID);
            cmd.Connection = con;
            con.Close();

            con.Open();

            da.Fill(dt_SimulatorId);

            // An empty lookup result throws here, outside the try blocks, before any _2 table is
            // read.
            Simulator_Id = Convert.ToInt64(dt_SimulatorId.Rows[0]["Simulator_Id"].ToString());
            //////=======Save Winlose Range

            try
            {
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();
                cmd.Parameters.Clear();
                cmd.Parameters.AddWithValue("@Simulator_Id", Simulator_Id);
                // Win/lose bands come from the _2 table; the row-21 fallback below reads row 21 of
                // this result.
                cmd.CommandText = "SELECT Start_Range,End_Range FROM Blackjack_Simulator_WinLose_Range_2 WHERE Simulator_Id = @Simulator_Id";

                cmd.Connection = con;
                con.Close();
                con.Open();

                da.Fill(dt_Winlose);

                LowWinLose = 0.0;
                LowWinLose = Convert.ToDouble(itemList[1].ToString().Replace(",", string.Empty));

                LowestWinLoseRangeSign = itemList[1].ToString().Replace(",", string.Empty).Substring(0, 1);

                // The sign split works as in InsertIntoRange: negative values meet only bands
                // whose Start_Range text begins with "-".
                if (LowestWinLoseRangeSign == "-")
                {
                    foreach (DataRow dr in dt_Winlose.Rows)
                    {
                        LWLSign = Convert.ToString(dr["Start_Range"]).Substring(0, 1);
                        if (LWLSign == "-")
                        {
                            if (itemList[1].ToString().Replace(",", string.Empty) != "0")
                            {
                                // Inclusive on both ends, with no break. For example, -300 matches
                                // a band from -500 to -200, and matches twice if an overlapping
                                // band also holds it.
                                if (Convert.ToDouble(itemList[1].ToString().Replace(",", string.Empty)) >= Convert.ToDouble(dr["Start_Range"]) && Convert.ToDouble(itemList[1].ToString().Replace(",", string.Empty)) <= Convert.ToDouble(dr["End_Range"]))
                                {
                                    RangeWordLose = 1;
                                    start_value = 0.0;
                                    end_value = 0.0;
                                    start_value = Convert.ToDouble(dr["Start_Range"]);
                                    end_value = Convert.ToDouble(dr["End_Range"]);


                                    UpdateWinloseRange(start_value, end_value, "Blackjack_Simulator_WinLose_Range_2", Simulator_Id);
                                }
                               
                            }
                        }
                        LWLSign = "";
                    }
                }
                else
                {
                    foreach (DataRow dr in dt_Winlose.Rows)
                    {
                        LWLSign = Convert.ToString(dr["Start_Range"]).Substring(0, 1);
                        if (LWLSign != "-")
                        {
                            // As in InsertIntoRange, a zero win/lose value is kept away from the
                            // non-negative bands and left to the row-21 test.
                            if (LowWinLose != 0.0)
                            {
                                if (Convert.ToDouble(itemList[1].ToString().Replace(",", string.Empty)) >= Convert.ToDouble(dr["Start_Range"]) && Convert.ToDouble(itemList[1].ToString().Replace(",", string.Empty)) <= Convert.ToDouble(dr["End_Range"]))
                                {
                                        RangeWordLose = 1;
                                        start_value = 0.0;
                                        end_value = 0.0;
                                        start_value = Convert.ToDouble(dr["Start_Range"]);
                                        end_value = Convert.ToDouble(dr["End_Range"]);


                                        UpdateWinloseRange(start_value, end_value, "Blackjack_Simulator_WinLose_Range_2", Simulator_Id);
                                    }
                                }
                        }
                        LWLSign = "";
                        
                    }
                }



                if (RangeWordLose == 0)
                {
                    // The 22nd band of the _2 set acts as the fallback, with its limits read in
                    // reverse: Start_Range as the upper limit and End_Range as the lower one. For
                    // example, row 21 with Start_Range 10 and End_Range -10 accepts a value of 0.
                    if (Convert.ToDouble(itemList[1].ToString().Replace(",", string.Empty)) <= Convert.ToDouble(dt_Winlose.Rows[21]["Start_Range"].ToString()) && Convert.ToDouble(itemList[1].ToString().Replace(",", string.Empty)) >= Convert.ToDouble(dt_Winlose.Rows[21]["End_Range"].ToString()))
                    {
                        start_value = 0.0;
                        end_value = 0.0;
                        start_value = Convert.ToDouble(dt_Winlose.Rows[21]["Start_Range"].ToString());
                        end_value = Convert.ToDouble(dt_Winlose.Rows[21]["End_Range"]);


                        UpdateWinloseRange(start_value, end_value, "Blackjack_Simulator_WinLose_Range_2", Simulator_Id);
                        RangeWordLose = 1;
                    }
                    if (RangeWordLose == 0)
                    {
                        con.Close();
                        cmd.Parameters.Clear();
                        cmd.Parameters.AddWithValue("@Value", Convert.ToString(LowWinLose));
                        // Unmatched values get the same 'Winlose_Range' label as in the other two
                        // methods, so the label alone does not show which table set was searched.
                        cmd.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@Value,'Winlose_Range')";
                        cmd.Connection = con;
                        con.Open();
                        cmd.ExecuteNonQuery();
                    }
                }


                //////End
            }
            catch (IndexOutOfRangeException) { }
            catch (System.Exception exr)
            {
                // Other errors reach the caller after the finally block closes the connection; the
                // _2 highest and lowest sections then do not run.
                throw;
            }
            finally
            {
                con.Close();
            }

            /////====highest Range
            try
            {
                Highest = 0.0;
                // Parsed before the _2 highest query. A failure here stops this method before the
                // lowest section.
                Highest = Convert.ToDouble(itemList[9].ToString().Replace(",", string.Empty));

                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();
                cmd.Parameters.Clear();
                cmd.Parameters.AddWithValue("@Simulator_Id", Simulator_Id);
                cmd.CommandText = "SELECT Start_Range,End_Range FROM Blackjack_Simulator_Highest_Range_2 WHERE Simulator_Id = @Simulator_Id";

                cmd.Connection = con;
                con.Close();
                con.Open();

                da.Fill(dt_Highest);


                HighestRangeSign = itemList[9].ToString().Replace(",", string.Empty).Substring(0, 1);
                // Only non-negative highest values are compared, and only with non-negative _2
                // bands. A negative value always ends in the TestRange insert.
                if (HighestRangeSign != "-")
                {
                    foreach (DataRow dr in dt_Highest.Rows)
                    {
                        LWLSign = Convert.ToString(dr["Start_Range"]).Substring(0, 1);
                        if (LWLSign != "-")
                        {
                            // Zero skips every band, so a highest value of 0 is always written to
                            // TestRange.
                            if (Highest != 0.0)
                            {
                                if (Convert.ToDouble(itemList[9].ToString().Replace(",", string.Empty)) >= Convert.ToDouble(dr["Start_Range"]) && Convert.ToDouble(itemList[9].ToString().Replace(",", string.Empty)) <= Convert.ToDouble(dr["End_Range"]))
                                {
                                    RangeWordHighest = 1;
                                    start_value = 0.0;
                                    end_value = 0.0;
                                    start_value = Convert.ToDouble(dr["Start_Range"]);
                                    end_value = Convert.ToDouble(dr["End_Range"]);
                                    UpdateWinloseRange(start_value, end_value, "Blackjack_Simulator_Highest_Range_2", Simulator_Id);
                                }
                            }
                             
                        }
                        LWLSign = "";
                    }
                }
                else
                {

                    Highest = Convert.ToDouble(itemList[9].ToString().Replace(",", string.Empty));
                }
                if (RangeWordHighest == 0)
                {
                    con.Close();
                    cmd.Parameters.Clear();
                    cmd.Parameters.AddWithValue("@Value", Convert.ToString(Highest));
                    // Uses the same 'Highest_range' label as InsertIntoRange.
                    cmd.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@Value,'Highest_range')";

                    cmd.Connection = con;
                    con.Open();
                    cmd.ExecuteNonQuery();
                }
                ///End
            }
            catch (System.Exception exc)
            {
                throw;
            }
            finally
            {
                con.Close();
            }
            /////====Lowest
            try
            {
                Lowest = 0.0;
                // Lowest section for the _2 set: itemList[8] is parsed before the query, so bad
                // text throws FormatException without reading any band.
                Lowest = Convert.ToDouble(itemList[8].ToString().Replace(",", string.Empty));
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();
                cmd.Parameters.Clear();
                cmd.Parameters.AddWithValue("@Simulator_Id", Simulator_Id);
                cmd.CommandText = "SELECT Start_Range,End_Range FROM Blackjack_Simulator_Lowest_Range_2 WHERE Simulator_Id = @Simulator_Id";

                cmd.Connection = con;
                con.Close();
                con.Open();

                da.Fill(dt_Lowest);
                LowestWinLoseRangeSign = itemList[8].ToString().Replace(",", string.Empty).Substring(0, 1);
                // Only negative lowest values reach the loop; the others go straight to the row-21
                // test.
                if (LowestWinLoseRangeSign == "-")
                {
                    foreach (DataRow dr in dt_Lowest.Rows)
                    {
                        LowestRangeSign = Convert.ToString(dr["Start_Range"]).Substring(0, 1);
                        if (LowestRangeSign == "-")
                        {
                            if (itemList[8].ToString().Replace(",", string.Empty) != "0")
                            {
                                if (Convert.ToDouble(itemList[8].ToString().Replace(",", string.Empty)) >= Convert.ToDouble(dr["Start_Range"].ToString()) && Convert.ToDouble(itemList[8].ToString().Replace(",", string.Empty)) <= Convert.ToDouble(dr["End_Range"].ToString()))
                                {
                                    RangeWordLowest = 1;
                                    start_value = 0.0;
                                    end_value = 0.0;
                                    start_value = Convert.ToDouble(dr["Start_Range"].ToString());
                                    end_value = Convert.ToDouble(dr["End_Range"].ToString());
                                    UpdateWinloseRange(start_value, end_value, "Blackjack_Simulator_Lowest_Range_2", Simulator_Id);
                                  }
                            }
                        }
                        LowestRangeSign = "";
                    }
                }
                if (RangeWordLowest == 0)
                {
                    // Row 21 of the _2 lowest bands is the fallback. If the table has 21 rows or
                    // fewer, the index error is swallowed below and neither UpdateWinloseRange nor
                    // the TestRange insert runs.
                    if (Convert.ToDouble(itemList[8].ToString().Replace(",", string.Empty)) <= Convert.ToDouble(dt_Lowest.Rows[21]["Start_Range"].ToString()) && Convert.ToDouble(itemList[8].ToString().Replace(",", string.Empty)) >= Convert.ToDouble(dt_Lowest.Rows[21]["End_Range"].ToString()))

                    {
                        start_value = 0.0;
                        end_value = 0.0;
                        start_value = Convert.ToDouble(dt_Lowest.Rows[21]["Start_Range"].ToString());
                        end_value = Convert.ToDouble(dt_Lowest.Rows[21]["End_Range"].ToString());
                        UpdateWinloseRange(start_value, end_value, "Blackjack_Simulator_Lowest_Range_2", Simulator_Id);
                        RangeWordLowest = 1;
                    }
                    if (RangeWordLowest == 0)
                    {
                        con.Close();
                        cmd.Parameters.Clear();
                        // Stored as current-culture text under the label 'Lowest_Range', as in the
                        // other methods.
                        cmd.Parameters.AddWithValue("@Value", Convert.ToString(Lowest));
                        cmd.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@Value,'Lowest_Range')";

                        cmd.Connection = con;
                        con.Open();
                        cmd.ExecuteNonQuery();
                    }
                }
            }
            catch (IndexOutOfRangeException) { }
            catch
            {
                // Everything except an IndexOutOfRangeException is rethrown after the finally
                // block closes the connection.
                throw;
            }
            finally
            {
                con.Close();
            }
        }

        /// <summary>
        /// Same steps against the _3 tables, with two differences in the win/lose loops. The
        /// negative branch tests the parsed value for zero instead of comparing its text with "0",
        /// and the non-negative branch has no zero test at all.
        /// </summary>
        public void InsertIntoRange_3(ArrayList itemList, long SetID, Int16 cntGame,string SessionId)
        {
            SqlCommand cmd = new SqlCommand();
            SqlDataAdapter da = new SqlDataAdapter(cmd);

            StrategyObject strtObj = new StrategyObject();
            DataTable dt_Winlose = new DataTable();

            DataTable dt_SimulatorId = new DataTable();
            DataTable dt_Highest = new DataTable();
            DataTable dt_Lowest = new DataTable();

            Double start_value, end_value;
            Double LowWinLose = 0.0;
            Double Highest = 0.0;
            Double Lowest = 0.0;

            string LWLSign = "";

            string LowestRangeSign = "";
            string HighestRangeSign = "";
            string LowestWinLoseRangeSign = "";

            Int32 RangeWordLose = 0;
            Int32 RangeWordHighest = 0;
            Int32 RangeWordLowest = 0;

            Int64 Simulator_Id = 0;


            if (con.State == ConnectionState.Open)
                con.Close();

            con.Open();

            // Same save-to-simulator lookup as the other two methods; no rows or a null
            // Simulator_Id stops the method before any _3 table is read.
            cmd.CommandText = "select  US.Simulator_Id from Blackjack_Simulator_SaveResult SR inner join Blackjack_Simulator_UserSettings US on US.Settings_ID = SR.Settings_ID where SR.Save_ID = @SetID";
            cmd.Parameters.AddWithValue("@SetID", SetID);
            cmd.Connection = con;
            con.Close();

            con.Open();

            da.Fill(dt_SimulatorId);

            Simulator_Id = Convert.ToInt64(dt_SimulatorId.Rows[0]["Simulator_Id"].ToString());
            //////=======Save Winlose Range

            try
            {
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();
                cmd.Parameters.Clear();
                cmd.Parameters.AddWithValue("@Simulator_Id", Simulator_Id);
                // Win/lose bands for this simulator come from the _3 table.
                cmd.CommandText = "SELECT Start_Range,End_Range FROM Blackjack_Simulator_WinLose_Range_3 WHERE Simulator_Id = @Simulator_Id";

                cmd.Connection = con;
                con.Close();
                con.Open();

                da.Fill(dt_Winlose);

                LowWinLose = 0.0;
                LowWinLose = Convert.ToDouble(itemList[1].ToString().Replace(",", string.Empty));

                LowestWinLoseRangeSign = itemList[1].ToString().Replace(",", string.Empty).Substring(0, 1);

                if (LowestWinLoseRangeSign == "-")
                {
                    foreach (DataRow dr in dt_Winlose.Rows)
                    {
                        LWLSign = Convert.ToString(dr["Start_Range"]).Substring(0, 1);
                        if (LWLSign == "-")
                        {
                            // Tests the parsed number rather than the text. So "-0" and "-0.00",
                            // which parse to zero, skip every negative band here and go to the
                            // row-21 test.
                            if (LowWinLose != 0.0)
                            {
                                if (Convert.ToDouble(itemList[1].ToString().Replace(",", string.Empty)) >= Convert.ToDouble(dr["Start_Range"]) && Convert.ToDouble(itemList[1].ToString().Replace(",", string.Empty)) <= Convert.ToDouble(dr["End_Range"]))
                                {
                                    RangeWordLose = 1;
                                    start_value = 0.0;
                                    end_value = 0.0;
                                    start_value = Convert.ToDouble(dr["Start_Range"]);
                                    end_value = Convert.ToDouble(dr["End_Range"]);


                                    UpdateWinloseRange(start_value, end_value, "Blackjack_Simulator_WinLose_Range_3", Simulator_Id);
                                }

                            }
                        }
                        LWLSign = "";
                    }
                }
                else
                {
                    foreach (DataRow dr in dt_Winlose.Rows)
                    {
                        LWLSign = Convert.ToString(dr["Start_Range"]).Substring(0, 1);
                        if (LWLSign != "-")
                        {
                            // With no zero test, a value of 0 is compared with every band whose
                            // Start_Range text is not negative. For example, 0 matches a band from
                            // 0 to 100, sets RangeWordLose and skips the row-21 fallback, which
                            // the other two methods never do for zero.
                            if (Convert.ToDouble(itemList[1].ToString().Replace(",", string.Empty)) >= Convert.ToDouble(dr["Start_Range"]) && Convert.ToDouble(itemList[1].ToString().Replace(",", string.Empty)) <= Convert.ToDouble(dr["End_Range"]))
                            {
                                RangeWordLose = 1;
                                start_value = 0.0;
                                end_value = 0.0;
                                start_value = Convert.ToDouble(dr["Start_Range"]);
                                end_value = Convert.ToDouble(dr["End_Range"]);


                                UpdateWinloseRange(start_value, end_value, "Blackjack_Simulator_WinLose_Range_3", Simulator_Id);
                            }

                        }
                        LWLSign = "";
                    }
                }



                if (RangeWordLose == 0)
                {
                    // Fallback on row 21 of the _3 bands, with reversed limits: a match needs
                    // Start_Range >= value >= End_Range. With 21 rows or fewer, the index error is
                    // swallowed by the handler below.
                    if (Convert.ToDouble(itemList[1].ToString().Replace(",", string.Empty)) <= Convert.ToDouble(dt_Winlose.Rows[21]["Start_Range"].ToString()) && Convert.ToDouble(itemList[1].ToString().Replace(",", string.Empty)) >= Convert.ToDouble(dt_Winlose.Rows[21]["End_Range"].ToString()))
                    {
                        start_value = 0.0;
                        end_value = 0.0;
                        start_value = Convert.ToDouble(dt_Winlose.Rows[21]["Start_Range"].ToString());
                        end_value = Convert.ToDouble(dt_Winlose.Rows[21]["End_Range"]);


                        UpdateWinloseRange(start_value, end_value, "Blackjack_Simulator_WinLose_Range_3", Simulator_Id);
                        RangeWordLose = 1;
                    }
                    if (RangeWordLose == 0)
                    {
                        con.Close();
                        cmd.Parameters.Clear();
                        cmd.Parameters.AddWithValue("@Value", Convert.ToString(LowWinLose));
                        // Unmatched values go to the same TestRange table and 'Winlose_Range'
                        // label as in the other two methods.
                        cmd.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@Value,'Winlose_Range')";
                        cmd.Connection = con;
                        con.Open();
                        cmd.ExecuteNonQuery();
                    }
                }


                //////End
            }
            catch (IndexOutOfRangeException) { }
            catch (System.Exception exr)
            {
                // Rethrows after the finally block closes the connection; the highest and lowest
                // sections are skipped.
                throw;
            }
            finally
            {
                con.Close();
            }

            /////====highest Range
            try
            {
                Highest = 0.0;
                // Highest section for the _3 set, parsed before the query as in the other methods.
                Highest = Convert.ToDouble(itemList[9].ToString().Replace(",", string.Empty));

                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();
                cmd.Parameters.Clear();
                cmd.Parameters.AddWithValue("@Simulator_Id", Simulator_Id);
                cmd.CommandText = "SELECT Start_Range,End_Range FROM Blackjack_Simulator_Highest_Range_3 WHERE Simulator_Id = @Simulator_Id";

                cmd.Connection = con;
                con.Close();
                con.Open();

                da.Fill(dt_Highest);


                HighestRangeSign = itemList[9].ToString().Replace(",", string.Empty).Substring(0, 1);
                // Negative highest values skip the loop and are always written to TestRange.
                if (HighestRangeSign != "-")
                {
                    foreach (DataRow dr in dt_Highest.Rows)
                    {
                        LWLSign = Convert.ToString(dr["Start_Range"]).Substring(0, 1);
                        if (LWLSign != "-")
                        {
                            // Zero is kept out of the bands here, unlike in the _3 win/lose loop,
                            // so a highest value of 0 is always written to TestRange.
                            if (Highest != 0.0)
                            {
                                if (Convert.ToDouble(itemList[9].ToString().Replace(",", string.Empty)) >= Convert.ToDouble(dr["Start_Range"]) && Convert.ToDouble(itemList[9].ToString().Replace(",", string.Empty)) <= Convert.ToDouble(dr["End_Range"]))
                                {
                                    RangeWordHighest = 1;
                                    start_value = 0.0;
                                    end_value = 0.0;
                                    start_value = Convert.ToDouble(dr["Start_Range"]);
                                    end_value = Convert.ToDouble(dr["End_Range"]);
                                    UpdateWinloseRange(start_value, end_value, "Blackjack_Simulator_Highest_Range_3", Simulator_Id);


                                }
                            }
                             
                        }
                        LWLSign = "";
                    }
                }
                else
                {

                    Highest = Convert.ToDouble(itemList[9].ToString().Replace(",", string.Empty));
                }
                if (RangeWordHighest == 0)
                {
                    con.Close();
                    cmd.Parameters.Clear();
                    cmd.Parameters.AddWithValue("@Value", Convert.ToString(Highest));
                    // Uses the same 'Highest_range' label as the other two methods.
                    cmd.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@Value,'Highest_range')";

                    cmd.Connection = con;
                    con.Open();
                    cmd.ExecuteNonQuery();
                }
                ///End
            }
            catch (System.Exception exc)
            {
                throw;
            }
            finally
            {
                con.Close();
            }
            /////====Lowest
            try
            {
                Lowest = 0.0;
                // Lowest section for the _3 set; the parse comes before the connection is opened.
                Lowest = Convert.ToDouble(itemList[8].ToString().Replace(",", string.Empty));
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();
                cmd.Parameters.Clear();
                cmd.Parameters.AddWithValue("@Simulator_Id", Simulator_Id);
                cmd.CommandText = "SELECT Start_Range,End_Range FROM Blackjack_Simulator_Lowest_Range_3 WHERE Simulator_Id = @Simulator_Id";

                cmd.Connection = con;
                con.Close();
                con.Open();

                da.Fill(dt_Lowest);

                LowestWinLoseRangeSign = itemList[8].ToString().Replace(",", string.Empty).Substring(0, 1);
                // Only negative lowest values are compared with the negative _3 bands.
                if (LowestWinLoseRangeSign == "-")
                {
                    foreach (DataRow dr in dt_Lowest.Rows)
                    {
                        LowestRangeSign = Convert.ToString(dr["Start_Range"]).Substring(0, 1);
                        if (LowestRangeSign == "-")
                        {
                            if (itemList[8].ToString().Replace(",", string.Empty) != "0")
                            {
                                // Inclusive limits, with bounds taken from their text. For
                                // example, -75 matches a band from -100 to -50.
                                if (Convert.ToDouble(itemList[8].ToString().Replace(",", string.Empty)) >= Convert.ToDouble(dr["Start_Range"].ToString()) && Convert.ToDouble(itemList[8].ToString().Replace(",", string.Empty)) <= Convert.ToDouble(dr["End_Range"].ToString()))
                                {
                                    RangeWordLowest = 1;
                                    start_value = 0.0;
                                    end_value = 0.0;
                                    start_value = Convert.ToDouble(dr["Start_Range"].ToString());
                                    end_value = Convert.ToDouble(dr["End_Range"].ToString());
                                    UpdateWinloseRange(start_value, end_value, "Blackjack_Simulator_Lowest_Range_3", Simulator_Id);
                                }
                            }
                        }
                        LowestRangeSign = "";
                    }
                }
                // With fewer than 22 lowest bands, this throws and the step counts nothing.
                if (RangeWordLowest == 0)
                {
                    // Reversed limits on row 21. For example, Start_Range 20 and End_Range 0
                    // accept a lowest value of 5, which the negative-only loop never compared.
                    if (Convert.ToDouble(itemList[8].ToString().Replace(",", string.Empty)) <= Convert.ToDouble(dt_Lowest.Rows[21]["Start_Range"].ToString()) && Convert.ToDouble(itemList[8].ToString().Replace(",", string.Empty)) >= Convert.ToDouble(dt_Lowest.Rows[21]["End_Range"].ToString()))

                    {
                        start_value = 0.0;
                        end_value = 0.0;
                        start_value = Convert.ToDouble(dt_Lowest.Rows[21]["Start_Range"].ToString());
                        end_value = Convert.ToDouble(dt_Lowest.Rows[21]["End_Range"].ToString());
                        UpdateWinloseRange(start_value, end_value, "Blackjack_Simulator_Lowest_Range_3", Simulator_Id);
                        RangeWordLowest = 1;
                    }
                    if (RangeWordLowest == 0)
                    {
                        con.Close();
                        cmd.Parameters.Clear();
                        cmd.Parameters.AddWithValue("@Value", Convert.ToString(Lowest));
                        // Stored under 'Lowest_Range' as current-culture text.
                        cmd.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@Value,'Lowest_Range')";

                        cmd.Connection = con;
                        con.Open();
                        cmd.ExecuteNonQuery();
                    }
                }
            }
            catch (IndexOutOfRangeException) { }
            catch
            {
                // Rethrows all but the swallowed IndexOutOfRangeException.
                throw;
            }
            finally
            {
                // The method returns with the connection closed, as the other two methods do.
                con.Close();
            }



        }
        #endregion

      
    }
}
