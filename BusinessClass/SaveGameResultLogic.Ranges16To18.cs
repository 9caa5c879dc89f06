/*
 * Three methods, one per table set (16, 17 and 18), take one saved game result and find its
 * simulator through the SaveResult and UserSettings join. Each then sorts three of the result's
 * values into bands read from that set's WinLose, Highest and Lowest range tables. Every band that
 * contains a value goes to UpdateWinloseRange with its bounds, the table name and the simulator
 * id, and values that find no band are logged as text in TestRange. All queries in a method run on
 * one SqlCommand bound to one SqlDataAdapter over the class's shared con field. Each step
 * therefore sets CommandText and parameters before its Fill or ExecuteNonQuery, and each section
 * opens and closes con itself.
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
        /// <summary>
        /// Sorts one saved result into the stored ranges for the _16 tables. itemList[1] holds the
        /// net win/loss, itemList[9] the highest balance and itemList[8] the lowest balance. Each
        /// may be a string with thousands separators, e.g. "-1,250.50". For each value, every
        /// matching range row is passed to UpdateWinloseRange. A value that matches nothing is
        /// written to TestRange with a label saying which value it was. The three values are
        /// handled in three separate try blocks; a failure in one reaches the caller.
        /// </summary>
        public void InsertIntoRange_16(ArrayList itemList, long SetID, Int16 cntGame, string SessionId)
        {
            // Winlose_UpdateFlag becomes 1 once the win/loss value lands in any band, either in
            // the loops or in the Rows[21] fallback. Only while it is still 0 is the value written
            // to TestRange.
            int Winlose_UpdateFlag = 0;
            // rangeCommand serves every query and insert in this method. da1 is built on it as its
            // SelectCommand, so each Fill runs whatever CommandText and parameters rangeCommand
            // holds at that moment.
            SqlCommand rangeCommand = new SqlCommand();
            // da1 is reused for all four Fill calls. Fill adds rows to the table it is given, so
            // the simulator lookup and each range section get a DataTable of their own.
            SqlDataAdapter da1 = new SqlDataAdapter(rangeCommand);
            StrategyObject stratobj = new StrategyObject();
            DataTable DTWinLose = new DataTable();
            DataTable DTSimulatorID = new DataTable();
            DataTable DTHighest = new DataTable();
            DataTable DTLowest = new DataTable();
            // StartRange and EndRange are reset and then copied from the matched row just before
            // each UpdateWinloseRange call, so nothing carries over from one match to the next.
            double StartRange, EndRange;


            long SimulatorID;

            double winlose = 0.000;
            double Highest = 0.000;
            double Lowest = 0.000;

            // The _Escape strings hold the first character of a value's text after commas are
            // removed, and "-" picks the negative path: "-1,250.50" gives "-", "1,250.50" gives
            // "1". The sign comes from the text, not from the parsed number.
            string Winlose_Escape = "";
            string Highest_Escape = "";
            string Lowest_Escape = "";

            // The _temp strings hold the first character of a band's Start_Range text. A band
            // counts as negative only when its start is written with a leading minus, so for a
            // band from -100 to 50, a positive 20 is never tested against it.
            string Winlose_temp = "";
            string Highest_temp = "";
            string Lowest_temp = "";

            // These two flags play the same role for the highest and lowest sections as
            // Winlose_UpdateFlag does for win/loss.
            int Highest_UpdateFlag = 0;
            int Lowest_UpdateFlag = 0;


            // con is shared by the whole class, so its state on entry depends on earlier calls.
            // Closing it when open and opening again gives this method a known open connection.
            if (con.State == ConnectionState.Open)
                con.Close();

            con.Open(); 


            // The range tables are keyed by Simulator_Id, while the caller passes a Save_ID, so
            // the saved result is joined to its user settings to find the simulator first.
            rangeCommand.CommandText = " select  US.Simulator_Id from " +
                                             "Blackjack_Simulator_SaveResult SR inner join " +
                                             "Blackjack_Simulator_UserSettings US " +
                                             "on US.Settings_ID = SR.Settings_ID " +
                                             "where SR.Save_ID = @SetID";
            // Parameters are cleared before each new query, so only the one named in the current
            // CommandText stays on the shared command.
            rangeCommand.Parameters.Clear();
            rangeCommand.Parameters.AddWithValue("@SetID", SetID);
            rangeCommand.Connection = con;
            // This close-and-reopen before a Fill recurs throughout. Fill leaves an already open
            // connection open, so con stays open until the next explicit Close.
            con.Close();
            con.Open();
            da1.Fill(DTSimulatorID);
            // If the join returns several rows, only Rows[0] is used. With no row, the
            // IndexOutOfRangeException is thrown here, outside the try blocks, so it reaches the
            // caller before any range table is read.
            SimulatorID = Convert.ToInt64(DTSimulatorID.Rows[0]["Simulator_Id"].ToString());


      
            #region  Winlose Range...

            // Any exception but a missing band row reaches the caller through the catch. The
            // finally still closes con.
            try
            {
                // Opening an already open SqlConnection throws, and the lookup's Fill left con
                // open, so it is closed before this Open.
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();//db connection state open
                // Every win/loss band of this simulator in set 16 is loaded at once, then tested
                // in memory.
                rangeCommand.CommandText = "SELECT Start_Range,End_Range"
                + " FROM Blackjack_Simulator_WinLose_Range_16 WHERE"
                + " Simulator_Id = @SimulatorID";
                rangeCommand.Parameters.Clear();
                rangeCommand.Parameters.AddWithValue("@SimulatorID", SimulatorID);
                rangeCommand.Connection = con;
                con.Close();
                con.Open();//db connection state open
                da1.Fill(DTWinLose);


                //Winlose

                winlose = 0.000;
                // Commas are stripped before parsing, so "1,234.5" parses as 1234.5. A value that
                // cannot be parsed throws, and the error reaches the caller.
                winlose = Convert.ToDouble(itemList[1].ToString().Replace(",", string.Empty));

                Winlose_Escape = itemList[1].ToString().Replace(",", string.Empty).Substring(0, 1);


                // Traced: -1250.5 against a band from -2000 to -1000 passes both tests (-1250.5 >=
                // -2000 and <= -1000) and is counted. Bands whose start has no minus are skipped
                // without a test.
                if (Winlose_Escape == "-")
                {

                    foreach (DataRow dr1 in DTWinLose.Rows)
                    {

                        Winlose_temp = Convert.ToString(dr1["Start_Range"]).Substring(0, 1);
                        if (Winlose_temp == "-")
                        {
                            // Negative text that parses to zero, such as "-0.00", skips every band
                            // here. It leaves the flag at 0 and goes on to the fallback.
                            if (winlose != 0.000)
                            {
                                // Both bounds are inclusive, so a value on a shared edge matches
                                // two bands. -1000 lies in -2000..-1000 and in -1000..-500, and
                                // each band is passed on.
                                if (winlose >= Convert.ToDouble(dr1["Start_Range"]) && winlose <= Convert.ToDouble(dr1["End_Range"]))
                                {
                                    Winlose_UpdateFlag = 1;

                                    StartRange = 0.000;
                                    EndRange = 0.000;

                                    StartRange = Convert.ToDouble(dr1["Start_Range"]);
                                    EndRange = Convert.ToDouble(dr1["End_Range"]);


                                    // The loop does not stop at a match. UpdateWinloseRange is
                                    // called once per matching row, with that row's bounds, the
                                    // table name and the simulator id.
                                    UpdateWinloseRange(StartRange, EndRange, "Blackjack_Simulator_WinLose_Range_16", SimulatorID);

                                    // upd winlose range

                                }
                            }
                        }

                        Winlose_temp = "";
                    }
                }
                else
                {

                    // Non-negative path: only bands whose start text lacks a minus are tried. Zero
                    // is allowed here, so 0 matches a band from 0 to 100.
                    foreach (DataRow dr1 in DTWinLose.Rows)
                    {


                        Winlose_temp = Convert.ToString(dr1["Start_Range"]).Substring(0, 1);
                        if (Winlose_temp != "-")
                        {
                            // This is the same inclusive test as on the negative path. 100 matches
                            // both 0..100 and 100..200 when both bands exist.
                            if (winlose >= Convert.ToDouble(dr1["Start_Range"]) && winlose <= Convert.ToDouble(dr1["End_Range"]))
                            {
                                Winlose_UpdateFlag = 1;

                                StartRange = 0.000;
                                EndRange = 0.000;

                                StartRange = Convert.ToDouble(dr1["Start_Range"]);
                                EndRange = Convert.ToDouble(dr1["End_Range"]);


                                UpdateWinloseRange(StartRange, EndRange, "Blackjack_Simulator_WinLose_Range_16", SimulatorID);

                                // upd winlose range

                            }
                        }
                        Winlose_temp = "";

                    }
                }

                // Winlose_UpdateFlag stays 0 only when no row matched in either loop.
                if (Winlose_UpdateFlag == 0)
                {


                    // This is a fallback check against the 22nd row, Rows[21], by position. With
                    // fewer than 22 rows this throws, and the section counts nothing. The
                    // comparison is reversed from the loops above. It matches only
                    // when the value is at most Start_Range and at least End_Range. Row order is
                    // whatever the SELECT returns, because it has no ORDER BY.
                    if (winlose <= Convert.ToDouble(DTWinLose.Rows[21]["Start_Range"].ToString()) && winlose >= Convert.ToDouble(DTWinLose.Rows[21]["End_Range"].ToString()))
                    {
                        // Traced: if Rows[21] holds Start 500 and End 100, the loop test (value >=
                        // 500 and <= 100) can never pass, but here 300 passes (300 <= 500 and >=
                        // 100). A row with Start below End matches here only when both bounds
                        // equal the value.
                        StartRange = 0.000;
                        EndRange = 0.000;

                        StartRange = Convert.ToDouble(DTWinLose.Rows[21]["Start_Range"].ToString());
                        EndRange = Convert.ToDouble(DTWinLose.Rows[21]["End_Range"]);

                        // The fallback band is reported to the same table and simulator as the
                        // loop matches.
                        UpdateWinloseRange(StartRange, EndRange, "Blackjack_Simulator_WinLose_Range_16", SimulatorID);

                        Winlose_UpdateFlag = 1;
                    }

                    // This insert runs only when Rows[21] exists. With fewer rows, the swallowed
                    // IndexOutOfRangeException skips it, so the value is neither counted nor
                    // logged.
                    if (Winlose_UpdateFlag == 0)
                    {
                        // ExecuteNonQuery needs an open connection, and closing first avoids
                        // opening one that Fill left open.
                        con.Close();
                        // The value is stored as text from Convert.ToString(double), so -1250.5
                        // becomes "-1250.5" without separators. The label naming the section is a
                        // literal in the SQL.
                        rangeCommand.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@Value,'Winlose_Range')";
                        rangeCommand.Parameters.Clear();
                        rangeCommand.Parameters.AddWithValue("@Value", Convert.ToString(winlose));
                        rangeCommand.Connection = con;
                        con.Open();
                        rangeCommand.ExecuteNonQuery();
                    }


                }

            }
            catch (IndexOutOfRangeException) { }
            catch (Exception ex)
            {
                // The bare throw keeps the original stack trace, so a parse error, a missing
                // itemList entry or a SqlException reaches the caller unchanged, and the highest
                // and lowest sections do not run.
                throw;
            }

            finally
            {
                con.Close();
            }
            #endregion

            #region  Highest Range...

            // This block uses DTHighest, its own table. Rows from the win/loss step therefore
            // cannot mix in.
            try
            {
                // The value is parsed before the query, so text that does not parse throws before
                // this section touches the database. itemList needs at least ten items: on a
                // shorter list the ArrayList indexer throws ArgumentOutOfRangeException for index
                // 9, and that is rethrown.
                Highest = 0.000;
                Highest = Convert.ToDouble(itemList[9].ToString().Replace(",", string.Empty));
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();//db connection state open
                rangeCommand.CommandText = "SELECT Start_Range,End_Range"
                    + " FROM Blackjack_Simulator_Highest_Range_16 WHERE"
                    + " Simulator_Id = @SimulatorID";
                rangeCommand.Parameters.Clear();
                rangeCommand.Parameters.AddWithValue("@SimulatorID", SimulatorID);
                rangeCommand.Connection = con;
                con.Close();
                con.Open();//db connection state open
                da1.Fill(DTHighest);

                // The sign is read from the text as in the win/loss section. Here it only decides
                // whether any band is tried at all.
                Highest_Escape = itemList[9].ToString().Replace(",", string.Empty).Substring(0, 1);


                // This reverses the win/loss choice: only non-negative text is sorted, and only
                // against bands whose start text lacks a minus. 1250.5 falls in a band from 1000
                // to 1500.
                if (Highest_Escape != "-")
                {


                    foreach (DataRow dr1 in DTHighest.Rows)
                    {

                        Highest_temp = Convert.ToString(dr1["Start_Range"]).Substring(0, 1);
                        if (Highest_temp != "-")
                        {

                            // A highest value of zero tries no band, so it always ends up in
                            // TestRange.
                            if (Highest != 0.000)
                            {
                                if (Highest >= Convert.ToDouble(dr1["Start_Range"]) && Highest <= Convert.ToDouble(dr1["End_Range"]))
                                {
                                    Highest_UpdateFlag = 1;

                                    StartRange = 0.000;
                                    EndRange = 0.000;

                                    StartRange = Convert.ToDouble(dr1["Start_Range"]);
                                    EndRange = Convert.ToDouble(dr1["End_Range"]);


                                    // Each matching band is passed, inclusive at both ends, as in
                                    // the win/loss loops.
                                    UpdateWinloseRange(StartRange, EndRange, "Blackjack_Simulator_Highest_Range_16", SimulatorID);
                                    // upd Highest range
                                }

                            }


                        }
                        Highest_temp = "";

                    }
                }
                else
                {
                    // This branch only parses the same text again and tries no band. The flag
                    // stays 0, so every negative highest value is logged in TestRange.
                    Highest = Convert.ToDouble(itemList[9].ToString().Replace(",", string.Empty));

                }


                // This section has no Rows[21] fallback and no IndexOutOfRangeException catch, so
                // any value that matched no band is logged here.
                if (Highest_UpdateFlag == 0)
                {
                    con.Close();
                    // The label is spelled 'Highest_range', with a lower-case r unlike the other
                    // two labels. Anything that filters on Forwhich must use this exact text.
                    rangeCommand.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@Value,'Highest_range')";
                    rangeCommand.Parameters.Clear();
                    rangeCommand.Parameters.AddWithValue("@Value", Convert.ToString(Highest));
                    rangeCommand.Connection = con;
                    con.Open();
                    rangeCommand.ExecuteNonQuery();
                }


            }
            catch (Exception ex)
            {
                // A failure here, including one from the TestRange insert, reaches the caller, and
                // the lowest section never runs.
                throw;
            }

            finally
            {
                con.Close();
            }
            #endregion

            #region Lowest Range...

            // This block has the same structure as the win/loss block, but reads itemList[8] into
            // DTLowest.
            try
            {
                Lowest = 0.000;
                // As with the highest value, parsing comes first, so unparsable text throws before
                // the query.
                Lowest = Convert.ToDouble(itemList[8].ToString().Replace(",", string.Empty));
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();//db connection state open
                rangeCommand.CommandText = "SELECT Start_Range,End_Range"
                + " FROM Blackjack_Simulator_Lowest_Range_16 WHERE"
                + " Simulator_Id = @SimulatorID";
                rangeCommand.Parameters.Clear();
                rangeCommand.Parameters.AddWithValue("@SimulatorID", SimulatorID);
                rangeCommand.Connection = con;
                con.Close();
                con.Open();//db connection state open
                da1.Fill(DTLowest);


                // Only the first character of the stripped text is kept. It decides whether the
                // band loop runs at all.
                Lowest_Escape = itemList[8].ToString().Replace(",", string.Empty).Substring(0, 1);

                // Only negative text runs the loop, against bands whose start text begins with a
                // minus. There is no zero check as in the win/loss loop, so "-0" parses as 0 and
                // can match a band such as -100..0.
                if (Lowest_Escape == "-")
                {

                    foreach (DataRow dr1 in DTLowest.Rows)
                    {

                        Lowest_temp = Convert.ToString(dr1["Start_Range"]).Substring(0, 1);
                        if (Lowest_temp == "-")
                        {

                            // Traced: -75 in a band from -100 to -50 gives -75 >= -100 and -75 <=
                            // -50, so the band is counted. Because edges are inclusive, -50 would
                            // match both -100..-50 and -50..0.
                            if (Lowest >= Convert.ToDouble(dr1["Start_Range"].ToString()) && Lowest <= Convert.ToDouble(dr1["End_Range"].ToString()))
                            {
                                Lowest_UpdateFlag = 1;
                                StartRange = 0.000;
                                EndRange = 0.000;
                                StartRange = Convert.ToDouble(dr1["Start_Range"].ToString());
                                EndRange = Convert.ToDouble(dr1["End_Range"].ToString());

                                // Every matching row is passed, not only the first.
                                UpdateWinloseRange(StartRange, EndRange, "Blackjack_Simulator_Lowest_Range_16", SimulatorID);

                                //upd Lowest range

                            }

                        }
                        Lowest_temp = "";

                    }
                }



                // This fallback follows the same rule as the win/loss one. It uses the 22nd row by
                // position, with the reversed comparison, and with fewer than 22 rows the section
                // counts nothing.
                if (Lowest_UpdateFlag == 0)
                {

                    // A non-negative lowest value arrives here without any band tried. For it,
                    // this row is the only band that can count it before TestRange.
                    if (Lowest <= Convert.ToDouble(DTLowest.Rows[21]["Start_Range"].ToString()) && Lowest >= Convert.ToDouble(DTLowest.Rows[21]["End_Range"].ToString()))
                    {
                        StartRange = 0.000;
                        EndRange = 0.000;

                        StartRange = Convert.ToDouble(DTLowest.Rows[21]["Start_Range"].ToString());
                        EndRange = Convert.ToDouble(DTLowest.Rows[21]["End_Range"].ToString());

                        UpdateWinloseRange(StartRange, EndRange, "Blackjack_Simulator_Lowest_Range_16", SimulatorID);

                        Lowest_UpdateFlag = 1;

                    }

                    // As in the win/loss section, this runs only when Rows[21] exists. Otherwise
                    // the swallowed exception leaves the value uncounted and unlogged.
                    if (Lowest_UpdateFlag == 0)
                    {


                        con.Close();
                        // The value is logged under the label 'Lowest_Range' as Convert.ToString
                        // of the parsed double.
                        rangeCommand.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@Value,'Lowest_Range')";
                        rangeCommand.Parameters.Clear();
                        rangeCommand.Parameters.AddWithValue("@Value", Convert.ToString(Lowest));
                        rangeCommand.Connection = con;
                        con.Open();
                        rangeCommand.ExecuteNonQuery();
                    }

                }

            }
            catch (IndexOutOfRangeException) { }
            catch (Exception ex)
            {
                // This is the last section, so whatever the earlier sections passed to
                // UpdateWinloseRange or wrote to TestRange has already happened. The method opens
                // no transaction around the sections.
                throw;
            }

            finally
            {
                con.Close();
            }
            #endregion
        }

        /// <summary>
        /// Runs the same three sections as InsertIntoRange_16, in the same order and with the same
        /// matching rules, against the WinLose, Highest and Lowest tables with the _17 suffix.
        /// TestRange rows written here carry the same three labels as the other sets, so a
        /// TestRange row does not show which set produced it.
        /// </summary>
        public void InsertIntoRange_17(ArrayList itemList, long SetID, Int16 cntGame, string SessionId)
        {
            int Winlose_UpdateFlag = 0;
            SqlCommand rangeCommand = new SqlCommand();
            SqlDataAdapter da1 = new SqlDataAdapter(rangeCommand);
            StrategyObject stratobj = new StrategyObject();
            DataTable DTWinLose = new DataTable();
            DataTable DTSimulatorID = new DataTable();
            DataTable DTHighest = new DataTable();
            DataTable DTLowest = new DataTable();
            double StartRange, EndRange;


            long SimulatorID;

            double winlose = 0.000;
            double Highest = 0.000;
            double Lowest = 0.000;

            string Winlose_Escape = "";
            string Highest_Escape = "";
            string Lowest_Escape = "";

            string Winlose_temp = "";
            string Highest_temp = "";
            string Lowest_temp = "";

            int Highest_UpdateFlag = 0;
            int Lowest_UpdateFlag = 0;


            if (con.State == ConnectionState.Open)
                con.Close();

            con.Open(); 


            rangeCommand.CommandText = " select  US.Simulator_Id from " +
                                             "Blackjack_Simulator_SaveResult SR inner join " +
                                             "Blackjack_Simulator_UserSettings US " +
                                             "on US.Settings_ID = SR.Settings_ID " +
                                             "where SR.Save_ID = @SetID";
            rangeCommand.Parameters.Clear();
            rangeCommand.Parameters.AddWithValue("@SetID", SetID);
            rangeCommand.Connection = con;
            con.Close();
            con.Open();
            da1.Fill(DTSimulatorID);
            // This is the same Save_ID-to-Simulator_Id lookup as for set 16. A Save_ID with no
            // joined row throws here and reaches the caller.
            SimulatorID = Convert.ToInt64(DTSimulatorID.Rows[0]["Simulator_Id"].ToString());


         
            #region  Winlose Range...

            // Exceptions but a missing band row reach the caller. The finally closes con.
            try
            {
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();//db connection state open
                rangeCommand.CommandText = "SELECT Start_Range,End_Range"
                + " FROM Blackjack_Simulator_WinLose_Range_17 WHERE"
                + " Simulator_Id = @SimulatorID";
                rangeCommand.Parameters.Clear();
                rangeCommand.Parameters.AddWithValue("@SimulatorID", SimulatorID);
                rangeCommand.Connection = con;
                con.Close();
                con.Open();//db connection state open
                da1.Fill(DTWinLose);


                //Winlose

                winlose = 0.000;
                // Commas are stripped as in set 16, so "12,345.6" becomes 12345.6. The parsed
                // number is what gets compared, and the stripped text only supplies the sign.
                winlose = Convert.ToDouble(itemList[1].ToString().Replace(",", string.Empty));

                Winlose_Escape = itemList[1].ToString().Replace(",", string.Empty).Substring(0, 1);


                // Traced for set 17: "-40" takes this path and is tried only against bands whose
                // start begins with a minus, such as -50..-25. "40" takes the else path.
                if (Winlose_Escape == "-")
                {

                    foreach (DataRow dr1 in DTWinLose.Rows)
                    {

                        Winlose_temp = Convert.ToString(dr1["Start_Range"]).Substring(0, 1);
                        if (Winlose_temp == "-")
                        {
                            // A negative text that parses to 0 skips all bands here and ends in
                            // the fallback or TestRange.
                            if (winlose != 0.000)
                            {
                                if (winlose >= Convert.ToDouble(dr1["Start_Range"]) && winlose <= Convert.ToDouble(dr1["End_Range"]))
                                {
                                    Winlose_UpdateFlag = 1;

                                    StartRange = 0.000;
                                    EndRange = 0.000;

                                    StartRange = Convert.ToDouble(dr1["Start_Range"]);
                                    EndRange = Convert.ToDouble(dr1["End_Range"]);


                                    UpdateWinloseRange(StartRange, EndRange, "Blackjack_Simulator_WinLose_Range_17", SimulatorID);

                                    // upd winlose range

                                }
                            }
                        }

                        Winlose_temp = "";
                    }
                }
                else
                {

                    foreach (DataRow dr1 in DTWinLose.Rows)
                    {


                        Winlose_temp = Convert.ToString(dr1["Start_Range"]).Substring(0, 1);
                        if (Winlose_temp != "-")
                        {
                            // Bounds are inclusive, so a value on an edge between two non-negative
                            // bands is counted in both.
                            if (winlose >= Convert.ToDouble(dr1["Start_Range"]) && winlose <= Convert.ToDouble(dr1["End_Range"]))
                            {
                                Winlose_UpdateFlag = 1;

                                StartRange = 0.000;
                                EndRange = 0.000;

                                StartRange = Convert.ToDouble(dr1["Start_Range"]);
                                EndRange = Convert.ToDouble(dr1["End_Range"]);


                                UpdateWinloseRange(StartRange, EndRange, "Blackjack_Simulator_WinLose_Range_17", SimulatorID);

                                // upd winlose range

                            }
                        }
                        Winlose_temp = "";

                    }
                }

                // A 0 here means no loop matched, including a "-0" value that the zero check
                // skipped.
                if (Winlose_UpdateFlag == 0)
                {


                    // Rows[21] is picked by position, from a SELECT with no ORDER BY. The
                    // comparison is reversed (value <= Start_Range and >= End_Range). With fewer than
                    // 22 rows the section counts nothing.
                    if (winlose <= Convert.ToDouble(DTWinLose.Rows[21]["Start_Range"].ToString()) && winlose >= Convert.ToDouble(DTWinLose.Rows[21]["End_Range"].ToString()))
                    {
                        StartRange = 0.000;
                        EndRange = 0.000;

                        StartRange = Convert.ToDouble(DTWinLose.Rows[21]["Start_Range"].ToString());
                        EndRange = Convert.ToDouble(DTWinLose.Rows[21]["End_Range"]);

                        UpdateWinloseRange(StartRange, EndRange, "Blackjack_Simulator_WinLose_Range_17", SimulatorID);

                        Winlose_UpdateFlag = 1;
                    }

                    if (Winlose_UpdateFlag == 0)
                    {
                        con.Close();
                        rangeCommand.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@Value,'Winlose_Range')";
                        rangeCommand.Parameters.Clear();
                        rangeCommand.Parameters.AddWithValue("@Value", Convert.ToString(winlose));
                        rangeCommand.Connection = con;
                        con.Open();
                        rangeCommand.ExecuteNonQuery();
                    }


                }

            }
            catch (IndexOutOfRangeException) { }
            catch (Exception ex)
            {
                // The rethrow keeps the original exception, and the remaining two sections are
                // skipped.
                throw;
            }

            finally
            {
                con.Close();
            }
            #endregion

            #region  Highest Range...

            // Unlike the other two sections, this try has no IndexOutOfRangeException catch,
            // because nothing here indexes table rows by position.
            try
            {
                Highest = 0.000;
                Highest = Convert.ToDouble(itemList[9].ToString().Replace(",", string.Empty));
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();//db connection state open
                rangeCommand.CommandText = "SELECT Start_Range,End_Range"
                    + " FROM Blackjack_Simulator_Highest_Range_17 WHERE"
                    + " Simulator_Id = @SimulatorID";
                rangeCommand.Parameters.Clear();
                rangeCommand.Parameters.AddWithValue("@SimulatorID", SimulatorID);
                rangeCommand.Connection = con;
                con.Close();
                con.Open();//db connection state open
                da1.Fill(DTHighest);

                Highest_Escape = itemList[9].ToString().Replace(",", string.Empty).Substring(0, 1);


                // Only non-negative text tries bands. For example, 800 is counted in a band from
                // 500 to 1000 in the _17 table.
                if (Highest_Escape != "-")
                {


                    foreach (DataRow dr1 in DTHighest.Rows)
                    {

                        Highest_temp = Convert.ToString(dr1["Start_Range"]).Substring(0, 1);
                        if (Highest_temp != "-")
                        {

                            if (Highest != 0.000)
                            {
                                if (Highest >= Convert.ToDouble(dr1["Start_Range"]) && Highest <= Convert.ToDouble(dr1["End_Range"]))
                                {
                                    Highest_UpdateFlag = 1;

                                    StartRange = 0.000;
                                    EndRange = 0.000;

                                    StartRange = Convert.ToDouble(dr1["Start_Range"]);
                                    EndRange = Convert.ToDouble(dr1["End_Range"]);


                                    UpdateWinloseRange(StartRange, EndRange, "Blackjack_Simulator_Highest_Range_17", SimulatorID);
                                    // upd Highest range
                                }

                            }


                        }
                        Highest_temp = "";

                    }
                }
                else
                {
                    // Negative highest values are parsed again but never compared, so they always
                    // reach the TestRange insert below.
                    Highest = Convert.ToDouble(itemList[9].ToString().Replace(",", string.Empty));

                }


                // Zero, negative and unmatched positive highest values all arrive here with the
                // flag at 0.
                if (Highest_UpdateFlag == 0)
                {
                    con.Close();
                    rangeCommand.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@Value,'Highest_range')";
                    rangeCommand.Parameters.Clear();
                    rangeCommand.Parameters.AddWithValue("@Value", Convert.ToString(Highest));
                    rangeCommand.Connection = con;
                    con.Open();
                    rangeCommand.ExecuteNonQuery();
                }


            }
            catch (Exception ex)
            {
                throw;
            }

            finally
            {
                con.Close();
            }
            #endregion

            #region Lowest Range...

            // This section has the same shape as the set-16 lowest section. Negative text loops
            // over negative bands, anything unmatched goes to Rows[21], and then to TestRange.
            try
            {
                Lowest = 0.000;
                Lowest = Convert.ToDouble(itemList[8].ToString().Replace(",", string.Empty));
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();//db connection state open
                rangeCommand.CommandText = "SELECT Start_Range,End_Range"
                + " FROM Blackjack_Simulator_Lowest_Range_17 WHERE"
                + " Simulator_Id = @SimulatorID";
                rangeCommand.Parameters.Clear();
                rangeCommand.Parameters.AddWithValue("@SimulatorID", SimulatorID);
                rangeCommand.Connection = con;
                con.Close();
                con.Open();//db connection state open
                da1.Fill(DTLowest);


                Lowest_Escape = itemList[8].ToString().Replace(",", string.Empty).Substring(0, 1);

                if (Lowest_Escape == "-")
                {

                    foreach (DataRow dr1 in DTLowest.Rows)
                    {

                        Lowest_temp = Convert.ToString(dr1["Start_Range"]).Substring(0, 1);
                        if (Lowest_temp == "-")
                        {

                            // There is no zero check before this test, unlike the win/loss loop.
                            if (Lowest >= Convert.ToDouble(dr1["Start_Range"].ToString()) && Lowest <= Convert.ToDouble(dr1["End_Range"].ToString()))
                            {
                                Lowest_UpdateFlag = 1;
                                StartRange = 0.000;
                                EndRange = 0.000;
                                StartRange = Convert.ToDouble(dr1["Start_Range"].ToString());
                                EndRange = Convert.ToDouble(dr1["End_Range"].ToString());

                                UpdateWinloseRange(StartRange, EndRange, "Blackjack_Simulator_Lowest_Range_17", SimulatorID);

                                //upd Lowest range

                            }

                        }
                        Lowest_temp = "";

                    }
                }



                // Non-negative lowest values come straight here, since they skipped the loop.
                if (Lowest_UpdateFlag == 0)
                {

                    // Traced reversed test: a Rows[21] with Start 0 and End -20 counts -10,
                    // because -10 <= 0 and -10 >= -20.
                    if (Lowest <= Convert.ToDouble(DTLowest.Rows[21]["Start_Range"].ToString()) && Lowest >= Convert.ToDouble(DTLowest.Rows[21]["End_Range"].ToString()))
                    {
                        StartRange = 0.000;
                        EndRange = 0.000;

                        StartRange = Convert.ToDouble(DTLowest.Rows[21]["Start_Range"].ToString());
                        EndRange = Convert.ToDouble(DTLowest.Rows[21]["End_Range"].ToString());

                        UpdateWinloseRange(StartRange, EndRange, "Blackjack_Simulator_Lowest_Range_17", SimulatorID);

                        Lowest_UpdateFlag = 1;

                    }

                    // This runs only if Rows[21] exists. A shorter table throws first, and the
                    // catch above ends the section silently.
                    if (Lowest_UpdateFlag == 0)
                    {


                        con.Close();
                        rangeCommand.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@Value,'Lowest_Range')";
                        rangeCommand.Parameters.Clear();
                        rangeCommand.Parameters.AddWithValue("@Value", Convert.ToString(Lowest));
                        rangeCommand.Connection = con;
                        con.Open();
                        rangeCommand.ExecuteNonQuery();
                    }

                }

            }
            catch (IndexOutOfRangeException) { }
            catch (Exception ex)
            {
                // A failure in this final section reaches the caller after the earlier sections
                // have already done their work.
                throw;
            }

            finally
            {
                // con is closed at the end of every block, including after an exception.
                con.Close();
            }
            #endregion
        }

        /// <summary>
        /// Only the table names differ from InsertIntoRange_16 and InsertIntoRange_17. A change to
        /// the matching rules must be repeated in all three methods to keep the sets consistent.
        /// </summary>
        public void InsertIntoRange_18(ArrayList itemList, long SetID, Int16 cntGame, string SessionId)
        {
            int Winlose_UpdateFlag = 0;
            SqlCommand rangeCommand = new SqlCommand();
            SqlDataAdapter da1 = new SqlDataAdapter(rangeCommand);
            StrategyObject stratobj = new StrategyObject();
            DataTable DTWinLose = new DataTable();
            DataTable DTSimulatorID = new DataTable();
            DataTable DTHighest = new DataTable();
            DataTable DTLowest = new DataTable();
            double StartRange, EndRange;


            long SimulatorID;

            double winlose = 0.000;
            double Highest = 0.000;
            double Lowest = 0.000;

            string Winlose_Escape = "";
            string Highest_Escape = "";
            string Lowest_Escape = "";

            string Winlose_temp = "";
            string Highest_temp = "";
            string Lowest_temp = "";

            int Highest_UpdateFlag = 0;
            int Lowest_UpdateFlag = 0;


            if (con.State == ConnectionState.Open)
                con.Close();

            con.Open();


            rangeCommand.CommandText = " select  US.Simulator_Id from " +
                                             "Blackjack_Simulator_SaveResult SR inner join " +
                                             "Blackjack_Simulator_UserSettings US " +
                                             "on US.Settings_ID = SR.Settings_ID " +
                                             "where SR.Save_ID = @SetID";
            rangeCommand.Parameters.Clear();
            rangeCommand.Parameters.AddWithValue("@SetID", SetID);
            rangeCommand.Connection = con;
            con.Close();
            con.Open();
            da1.Fill(DTSimulatorID);
            // Rows[0] of the lookup decides which simulator's _18 bands are read. An empty result
            // throws here, before any try block.
            SimulatorID = Convert.ToInt64(DTSimulatorID.Rows[0]["Simulator_Id"].ToString());


     
            #region  Winlose Range...

            // Exceptions but a missing band row reach the caller. The finally closes con.
            try
            {
                // con is still open from the lookup's Fill, so it is closed before the Open.
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();//db connection state open
                rangeCommand.CommandText = "SELECT Start_Range,End_Range"
                + " FROM Blackjack_Simulator_WinLose_Range_18 WHERE"
                + " Simulator_Id = @SimulatorID";
                rangeCommand.Parameters.Clear();
                rangeCommand.Parameters.AddWithValue("@SimulatorID", SimulatorID);
                rangeCommand.Connection = con;
                con.Close();
                con.Open();//db connection state open
                da1.Fill(DTWinLose);


                //Winlose

                winlose = 0.000;
                // An entry such as "-1,250.50" parses to -1250.5. A null entry throws on ToString
                // and is rethrown by the catch below.
                winlose = Convert.ToDouble(itemList[1].ToString().Replace(",", string.Empty));

                Winlose_Escape = itemList[1].ToString().Replace(",", string.Empty).Substring(0, 1);


                // The first character of the stripped text picks between the negative and
                // non-negative band loops.
                if (Winlose_Escape == "-")
                {

                    foreach (DataRow dr1 in DTWinLose.Rows)
                    {

                        Winlose_temp = Convert.ToString(dr1["Start_Range"]).Substring(0, 1);
                        if (Winlose_temp == "-")
                        {
                            // The zero check exists only on this negative path. On the else path,
                            // zero is compared like any other value.
                            if (winlose != 0.000)
                            {
                                if (winlose >= Convert.ToDouble(dr1["Start_Range"]) && winlose <= Convert.ToDouble(dr1["End_Range"]))
                                {
                                    Winlose_UpdateFlag = 1;

                                    StartRange = 0.000;
                                    EndRange = 0.000;

                                    StartRange = Convert.ToDouble(dr1["Start_Range"]);
                                    EndRange = Convert.ToDouble(dr1["End_Range"]);


                                    UpdateWinloseRange(StartRange, EndRange, "Blackjack_Simulator_WinLose_Range_18", SimulatorID);

                                    // upd winlose range

                                }
                            }
                        }

                        Winlose_temp = "";
                    }
                }
                else
                {

                    foreach (DataRow dr1 in DTWinLose.Rows)
                    {


                        Winlose_temp = Convert.ToString(dr1["Start_Range"]).Substring(0, 1);
                        if (Winlose_temp != "-")
                        {
                            // The test is inclusive at both ends, and every matching band is
                            // passed, so overlapping bands are each counted.
                            if (winlose >= Convert.ToDouble(dr1["Start_Range"]) && winlose <= Convert.ToDouble(dr1["End_Range"]))
                            {
                                Winlose_UpdateFlag = 1;

                                StartRange = 0.000;
                                EndRange = 0.000;

                                StartRange = Convert.ToDouble(dr1["Start_Range"]);
                                EndRange = Convert.ToDouble(dr1["End_Range"]);


                                UpdateWinloseRange(StartRange, EndRange, "Blackjack_Simulator_WinLose_Range_18", SimulatorID);

                                // upd winlose range

                            }
                        }
                        Winlose_temp = "";

                    }
                }

                // Reached only when both loops found nothing for this value.
                if (Winlose_UpdateFlag == 0)
                {


                    // The fallback uses the 22nd row by position, with the reversed comparison. With
                    // fewer than 22 rows the section counts nothing.
                    if (winlose <= Convert.ToDouble(DTWinLose.Rows[21]["Start_Range"].ToString()) && winlose >= Convert.ToDouble(DTWinLose.Rows[21]["End_Range"].ToString()))
                    {
                        StartRange = 0.000;
                        EndRange = 0.000;

                        StartRange = Convert.ToDouble(DTWinLose.Rows[21]["Start_Range"].ToString());
                        EndRange = Convert.ToDouble(DTWinLose.Rows[21]["End_Range"]);

                        UpdateWinloseRange(StartRange, EndRange, "Blackjack_Simulator_WinLose_Range_18", SimulatorID);

                        Winlose_UpdateFlag = 1;
                    }

                    if (Winlose_UpdateFlag == 0)
                    {
                        con.Close();
                        // The unmatched win/loss value is logged with the same 'Winlose_Range'
                        // label the other sets use.
                        rangeCommand.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@Value,'Winlose_Range')";
                        rangeCommand.Parameters.Clear();
                        rangeCommand.Parameters.AddWithValue("@Value", Convert.ToString(winlose));
                        rangeCommand.Connection = con;
                        con.Open();
                        rangeCommand.ExecuteNonQuery();
                    }


                }

            }
            catch (IndexOutOfRangeException) { }
            catch (Exception ex)
            {
                // The original exception is rethrown, and the highest and lowest sections for set
                // 18 do not run.
                throw;
            }

            finally
            {
                con.Close();
            }
            #endregion

            #region  Highest Range...

            // An ArgumentOutOfRangeException from a short itemList, or a FormatException from the
            // parse, goes through the general catch to the caller.
            try
            {
                Highest = 0.000;
                Highest = Convert.ToDouble(itemList[9].ToString().Replace(",", string.Empty));
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();//db connection state open
                rangeCommand.CommandText = "SELECT Start_Range,End_Range"
                    + " FROM Blackjack_Simulator_Highest_Range_18 WHERE"
                    + " Simulator_Id = @SimulatorID";
                rangeCommand.Parameters.Clear();
                rangeCommand.Parameters.AddWithValue("@SimulatorID", SimulatorID);
                rangeCommand.Connection = con;
                con.Close();
                con.Open();//db connection state open
                da1.Fill(DTHighest);

                Highest_Escape = itemList[9].ToString().Replace(",", string.Empty).Substring(0, 1);


                // Only non-negative text is sorted into bands. Negative text goes to the else
                // branch and is logged.
                if (Highest_Escape != "-")
                {


                    foreach (DataRow dr1 in DTHighest.Rows)
                    {

                        Highest_temp = Convert.ToString(dr1["Start_Range"]).Substring(0, 1);
                        if (Highest_temp != "-")
                        {

                            // Zero tries no band and is logged in TestRange.
                            if (Highest != 0.000)
                            {
                                if (Highest >= Convert.ToDouble(dr1["Start_Range"]) && Highest <= Convert.ToDouble(dr1["End_Range"]))
                                {
                                    Highest_UpdateFlag = 1;

                                    StartRange = 0.000;
                                    EndRange = 0.000;

                                    StartRange = Convert.ToDouble(dr1["Start_Range"]);
                                    EndRange = Convert.ToDouble(dr1["End_Range"]);


                                    UpdateWinloseRange(StartRange, EndRange, "Blackjack_Simulator_Highest_Range_18", SimulatorID);
                                    // upd Highest range
                                }

                            }


                        }
                        Highest_temp = "";

                    }
                }
                else
                {
                    // The same text is parsed again without any band test, so the flag stays 0.
                    Highest = Convert.ToDouble(itemList[9].ToString().Replace(",", string.Empty));

                }


                // Every value that matched no band is logged here, since this section has no
                // fallback row.
                if (Highest_UpdateFlag == 0)
                {
                    con.Close();
                    rangeCommand.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@Value,'Highest_range')";
                    rangeCommand.Parameters.Clear();
                    rangeCommand.Parameters.AddWithValue("@Value", Convert.ToString(Highest));
                    rangeCommand.Connection = con;
                    con.Open();
                    rangeCommand.ExecuteNonQuery();
                }


            }
            catch (Exception ex)
            {
                throw;
            }

            finally
            {
                con.Close();
            }
            #endregion

            #region Lowest Range...

            // This section is parsed and queried in the same order as the highest section: value
            // first, then bands.
            try
            {
                Lowest = 0.000;
                Lowest = Convert.ToDouble(itemList[8].ToString().Replace(",", string.Empty));
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();//db connection state open
                rangeCommand.CommandText = "SELECT Start_Range,End_Range"
                + " FROM Blackjack_Simulator_Lowest_Range_18 WHERE"
                + " Simulator_Id = @SimulatorID";
                rangeCommand.Parameters.Clear();
                rangeCommand.Parameters.AddWithValue("@SimulatorID", SimulatorID);
                rangeCommand.Connection = con;
                con.Close();
                con.Open();//db connection state open
                da1.Fill(DTLowest);


                Lowest_Escape = itemList[8].ToString().Replace(",", string.Empty).Substring(0, 1);

                // Negative text loops over negative bands. Non-negative text skips straight to the
                // Rows[21] test.
                if (Lowest_Escape == "-")
                {

                    foreach (DataRow dr1 in DTLowest.Rows)
                    {

                        Lowest_temp = Convert.ToString(dr1["Start_Range"]).Substring(0, 1);
                        if (Lowest_temp == "-")
                        {

                            // For example, -300 in a band from -500 to -250 passes both inclusive
                            // tests and is counted.
                            if (Lowest >= Convert.ToDouble(dr1["Start_Range"].ToString()) && Lowest <= Convert.ToDouble(dr1["End_Range"].ToString()))
                            {
                                Lowest_UpdateFlag = 1;
                                StartRange = 0.000;
                                EndRange = 0.000;
                                StartRange = Convert.ToDouble(dr1["Start_Range"].ToString());
                                EndRange = Convert.ToDouble(dr1["End_Range"].ToString());

                                UpdateWinloseRange(StartRange, EndRange, "Blackjack_Simulator_Lowest_Range_18", SimulatorID);

                                //upd Lowest range

                            }

                        }
                        Lowest_temp = "";

                    }
                }



                if (Lowest_UpdateFlag == 0)
                {

                    // Same row-21 rule as above. With fewer than 22 rows the section counts nothing.
                    if (Lowest <= Convert.ToDouble(DTLowest.Rows[21]["Start_Range"].ToString()) && Lowest >= Convert.ToDouble(DTLowest.Rows[21]["End_Range"].ToString()))
                    {
                        StartRange = 0.000;
                        EndRange = 0.000;

                        StartRange = Convert.ToDouble(DTLowest.Rows[21]["Start_Range"].ToString());
                        EndRange = Convert.ToDouble(DTLowest.Rows[21]["End_Range"].ToString());

                        // The fallback match is reported to the _18 lowest table, like the loop
                        // matches.
                        UpdateWinloseRange(StartRange, EndRange, "Blackjack_Simulator_Lowest_Range_18", SimulatorID);

                        Lowest_UpdateFlag = 1;

                    }

                    // Reached only when Rows[21] exists and did not contain the value.
                    if (Lowest_UpdateFlag == 0)
                    {


                        con.Close();
                        rangeCommand.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@Value,'Lowest_Range')";
                        rangeCommand.Parameters.Clear();
                        rangeCommand.Parameters.AddWithValue("@Value", Convert.ToString(Lowest));
                        rangeCommand.Connection = con;
                        con.Open();
                        rangeCommand.ExecuteNonQuery();
                    }

                }

            }
            catch (IndexOutOfRangeException) { }
            catch (Exception ex)
            {
                // This is the last section, so earlier updates and TestRange rows from this call
                // remain in place when the exception reaches the caller.
                throw;
            }

            finally
            {
                con.Close();
            }
            #endregion
        }


    }
}
