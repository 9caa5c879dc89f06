/*
 * Sorts one saved game result into per-simulator range tables. There is one method for each table
 * set, with the suffixes _13, _14 and _15, and the three differ only in their table names. Each
 * method first finds the simulator through the SaveResult and UserSettings join. It then runs
 * three regions in order: the win/loss value, the highest value and the lowest value. In each
 * region it loads the simulator's Start_Range/End_Range bands, picks bands by the sign of the
 * value and passes every matching band to UpdateWinloseRange. A value that matches no band is
 * written to TestRange instead. All regions share the class connection con and one SqlCommand that
 * the adapter also uses, and a rethrown failure in one region stops the regions after it.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Collections;
using DataLayer;

namespace BusinessLayer
{
    public partial class SaveGameResultLogic
    {
        /// <summary>
        /// Tallies one saved result into the three range tables with the _13 suffix, for the
        /// simulator that owns the save. itemList[1] holds the win/loss value, itemList[9] the
        /// highest value and itemList[8] the lowest value, each as text that may contain comma
        /// group separators. Each region is wrapped on its own, and its catch hands a failure on to
        /// the caller.
        /// </summary>
        public void InsertIntoRange_13(ArrayList itemList, long SetID, short cntGame, string SessionId)
        {
            // Read once from the save. It is the only filter applied to all three range tables
            // below.
            long l_Simulator_Id;
            // One command object serves every query and insert in the method. Each step replaces
            // its text and clears its parameters before adding new ones, so a parameter from an
            // earlier step never carries into the next.
            SqlCommand insertCommand = new SqlCommand();

            StrategyObject StrategyObj = new StrategyObject();

            DataTable dtRange = new DataTable();

            // con is the class's shared connection. Closing it first lets the Open below succeed
            // even when an earlier call left it open, because opening an already open
            // SqlConnection throws.
            if (con.State == ConnectionState.Open)
                con.Close();

            con.Open();

            insertCommand.CommandText = "select  US.Simulator_Id from Blackjack_Simulator_SaveResult SR inner join Blackjack_Simulator_UserSettings US on US.Settings_ID = SR.Settings_ID where SR.Save_ID = @Save_ID";
            insertCommand.Parameters.Clear();
            insertCommand.Parameters.AddWithValue("@Save_ID", SetID);
            insertCommand.Connection = con;
            // The adapter keeps insertCommand as its select command. Every later Fill in this
            // method therefore runs whatever text and parameters insertCommand holds at that
            // moment, so each region must set them before it calls Fill.
            SqlDataAdapter daRange = new SqlDataAdapter(insertCommand);
            // The connection is reopened just before Fill. Fill leaves an already open connection
            // open, so con is still open after the simulator lookup.
            con.Close();
            con.Open();
            daRange.Fill(dtRange);
            // Only the first row of the join is read, and any further rows for the same save are
            // ignored. The value goes through its text form before Convert.ToInt64.
            l_Simulator_Id = Convert.ToInt64(dtRange.Rows[0]["Simulator_Id"].ToString());

            #region "Win Lose Range."

            // Any exception but a missing band row reaches the caller through the catch, and the
            // finally closes the shared connection. A parse error or a missing row means the value is
            // neither counted nor logged to TestRange.
            try
            {
                //Update Blackjack_Simulator_WinLose_Range_13 Table
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();

                // Fill appends rows to the table it is given. Each region therefore fills a new
                // table, which keeps the bands of different range tables apart.
                DataTable dtWinLoseRange = new DataTable();

                //fetch the Start range and End range.
                insertCommand.CommandText = "SELECT Start_Range,End_Range FROM Blackjack_Simulator_WinLose_Range_13 WHERE Simulator_Id = @Simulator_Id" ?? "";
                insertCommand.Parameters.Clear();
                insertCommand.Parameters.AddWithValue("@Simulator_Id", l_Simulator_Id);
                insertCommand.Connection = con;
                con.Close();
                con.Open();
                // This Fill runs the WinLose _13 band query, because daRange still points at
                // insertCommand, which now holds that text and the @Simulator_Id parameter.
                daRange.Fill(dtWinLoseRange);

                //Variable Declaration.
                double l_WinLose_Value = 0;

                double l_WinLose_ValueStart = 0;
                double l_WinLose_ValueEnd = 0;

                string F_Val_WL = "";

                // Set to 1 as soon as any band takes the value. While it stays 0, the row-21
                // fallback and then the TestRange log run.
                int WinLoseflag = 0;
                l_WinLose_Value = 0;
                // Group commas are stripped before parsing with the current culture, so "1,250.5"
                // becomes 1250.5. Empty or non-numeric text throws a FormatException, which the
                // general catch rethrows.
                l_WinLose_Value = Convert.ToDouble(itemList[1].ToString().Replace(",", string.Empty));
                //Make Check For neagative Value For WinLose Value.
                F_Val_WL = itemList[1].ToString().Replace(",", string.Empty).Substring(0, 1);
                // The branch is chosen from the first character of the comma-free text, not from
                // the parsed number. "-1,200" takes the negative branch, while "0" and "350" both
                // take the positive one.
                if (F_Val_WL == "-")
                {
                    //Check For negative Range.
                    string First_WLS = "";
                    // For a negative value, only bands whose Start_Range text begins with "-" are
                    // tried. A null Start_Range converts to an empty string, and Substring then
                    // throws an ArgumentOutOfRangeException, which is rethrown rather than
                    // swallowed.
                    foreach (DataRow drWS in dtWinLoseRange.Rows)
                    {
                        First_WLS = Convert.ToString(drWS["Start_Range"]).Substring(0, 1);
                        if (First_WLS == "-")
                        {
                            // Text that starts with "-" parses to zero only for forms such as
                            // "-0". Such a value skips every band and goes on to the fallback
                            // test.
                            if (l_WinLose_Value == 0)
                            { }
                            else
                            {
                                //Check Whether Actual value falls within the start and end range.
                                if (l_WinLose_Value >= Convert.ToDouble(drWS["Start_Range"]) && l_WinLose_Value <= Convert.ToDouble(drWS["End_Range"]))
                                {
                                    // The loop does not stop at the first match, and both bounds
                                    // are inclusive. A value on a shared edge is therefore passed
                                    // on once for each band. For example, 100 with bands 0 to 100
                                    // and 100 to 200 is counted in both.
                                    WinLoseflag = 1;
                                    l_WinLose_ValueStart = 0;
                                    l_WinLose_ValueEnd = 0;
                                    l_WinLose_ValueStart = Convert.ToDouble(drWS["Start_Range"]);
                                    l_WinLose_ValueEnd = Convert.ToDouble(drWS["End_Range"]);

                                    // Passes the bounds exactly as read from the matched row,
                                    // together with the _13 win/loss table name and the simulator
                                    // id.
                                    UpdateWinloseRange(l_WinLose_ValueStart, l_WinLose_ValueEnd, "Blackjack_Simulator_WinLose_Range_13", l_Simulator_Id);
                                }
                            }
                        }

                        First_WLS = "";
                    }
                }
                else
                {
                    //calculate for positives numbers.
                    string First_WL = "";
                    // A non-negative value, including 0, is tried only against bands whose
                    // Start_Range does not begin with "-". A band from -100 to 100 is therefore
                    // never tried for 50, although the negative branch would try it for -50.
                    foreach (DataRow drWL in dtWinLoseRange.Rows)
                    {
                        First_WL = Convert.ToString(drWL["Start_Range"]).Substring(0, 1);
                        if (First_WL != "-")
                        {
                            //Check Whether Actual value Falls Within the Start And End Range.
                            if (l_WinLose_Value >= Convert.ToDouble(drWL["Start_Range"]) && l_WinLose_Value <= Convert.ToDouble(drWL["End_Range"]))
                            {
                                WinLoseflag = 1;
                                l_WinLose_ValueStart = 0;
                                l_WinLose_ValueEnd = 0;
                                l_WinLose_ValueStart = Convert.ToDouble(drWL["Start_Range"]);
                                l_WinLose_ValueEnd = Convert.ToDouble(drWL["End_Range"]);

                                UpdateWinloseRange(l_WinLose_ValueStart, l_WinLose_ValueEnd, "Blackjack_Simulator_WinLose_Range_13", l_Simulator_Id);
                            }
                        }

                        First_WL = "";
                    }
                }
                // The fallback looks only at the 22nd row, and its test has the bounds reversed:
                // the value must be at most Start_Range and at least End_Range. For example, a row
                // with Start_Range -5000 and End_Range -10000 takes the value -7000. With fewer
                // than 22 rows, the index throws and the region counts nothing.
                if (WinLoseflag == 0)
                {
                    if (l_WinLose_Value <= Convert.ToDouble(dtWinLoseRange.Rows[21]["Start_Range"].ToString()) && l_WinLose_Value >= Convert.ToDouble(dtWinLoseRange.Rows[21]["End_Range"].ToString()))
                    {                        
                        // Row 21 can take the value only when its Start_Range is at least its
                        // End_Range. Its bounds are passed on in that stored order.
                        l_WinLose_ValueStart = 0;
                        l_WinLose_ValueEnd = 0;
                        l_WinLose_ValueStart = Convert.ToDouble(dtWinLoseRange.Rows[21]["Start_Range"].ToString());
                        l_WinLose_ValueEnd = Convert.ToDouble(dtWinLoseRange.Rows[21]["End_Range"]);

                        UpdateWinloseRange(l_WinLose_ValueStart, l_WinLose_ValueEnd, "Blackjack_Simulator_WinLose_Range_13", l_Simulator_Id);
                        WinLoseflag = 1;


                    }
                    // Reached only when neither the same-sign bands nor row 21 took the value.
                    if (WinLoseflag == 0)
                    {
                        // The earlier Fill left con open. It is closed here and reopened once the
                        // insert is set up, because ExecuteNonQuery needs an open connection.
                        con.Close();
                        insertCommand.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@Winlosss,'Winlose_Range')";
                        insertCommand.Parameters.Clear();
                        // The parsed double is logged, not the original text. Under a culture that
                        // uses "." for decimals, "1,250.50" is stored as "1250.5".
                        insertCommand.Parameters.AddWithValue("@Winlosss", Convert.ToString(l_WinLose_Value));
                        insertCommand.Connection = con;
                        con.Open();
                        insertCommand.ExecuteNonQuery();                                               
                    }
                }
            }//Try Catch Finish.
            catch (IndexOutOfRangeException) { }
            catch (Exception ex)
            {
                // The bare throw keeps the original stack trace. The finally still closes con
                // first, and the highest and lowest regions do not run.
                throw;
            }
            finally
            {
                // Leaves con closed between regions, however this region ended.
                con.Close();
            }
            #endregion

            #region "Highest Range."

            double l_Highest_Value;
            l_Highest_Value = 0;
            // Unlike the win/loss region, this one has no row-21 fallback and no
            // IndexOutOfRangeException catch. Every failure here reaches the caller, and an empty
            // band table only leads to a TestRange log.
            try
            {
                //calculating Highest range
                l_Highest_Value = Convert.ToDouble(itemList[9].ToString().Replace(",", string.Empty));

                DataTable dtHighestRange = new DataTable();
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();
                insertCommand.CommandText = "SELECT Start_Range,End_Range FROM Blackjack_Simulator_Highest_Range_13 WHERE Simulator_Id = @Simulator_Id" ?? "";
                insertCommand.Parameters.Clear();
                insertCommand.Parameters.AddWithValue("@Simulator_Id", l_Simulator_Id);
                insertCommand.Connection = con;
                con.Close();
                con.Open();
                // The adapter's shared command now holds the Highest _13 query, so this Fill loads
                // that table's bands for the simulator.
                daRange.Fill(dtHighestRange);

                int Highestflag = 0;
                string F_Val_H = "";

                //update as per own values.
                {

                    //update Values And Make Check Whether Actual Value Falls in Start And End Range.
                    string F_L = "";
                    // Only a highest value whose text does not begin with "-" is tried against
                    // bands. A negative highest value is never counted and always ends in the
                    // TestRange log below.
                    F_Val_H = itemList[9].ToString().Replace(",", string.Empty).Substring(0, 1);

                    if (F_Val_H != "-")
                    {
                        foreach (DataRow drH in dtHighestRange.Rows)
                        {
                            F_L = Convert.ToString(drH["Start_Range"]).Substring(0, 1);
                            if (F_L != "-")
                            {
                                // A highest value of exactly 0 skips every band. "0" is logged to
                                // TestRange even when a band from 0 to 100 exists.
                                if (l_Highest_Value == 0)
                                { }
                                else
                                {
                                    //Check Whether Actual value falls within the start and end range.
                                    if (l_Highest_Value >= Convert.ToDouble(drH["Start_Range"]) && l_Highest_Value <= Convert.ToDouble(drH["End_Range"]))
                                    {
                                        // The loop keeps going after a match, so every
                                        // non-negative band that holds the value is passed on. The
                                        // flag only records that at least one matched.
                                        Highestflag = 1;
                                        double l_Highest_Start = 0;
                                        double l_Highest_End = 0;
                                        l_Highest_Start = Convert.ToDouble(drH["Start_Range"]);
                                        l_Highest_End = Convert.ToDouble(drH["End_Range"]);

                                        UpdateWinloseRange(l_Highest_Start, l_Highest_End, "Blackjack_Simulator_Highest_Range_13", l_Simulator_Id);
                                    }
                                }

                            }

                            F_L = "";
                        }
                    }
                    else
                    {
                        // Parses the same text again, so the value stays as parsed above, and this
                        // negative value is the one that gets logged.
                        l_Highest_Value = Convert.ToDouble(itemList[9].ToString().Replace(",", string.Empty));
                    }
                }

                // Logs with the label 'Highest_range' when no band took the value. That happens
                // for a negative value, for zero, or for a value outside every non-negative band.
                if (Highestflag == 0)
                {
                    con.Close();
                    insertCommand.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@Winlosss,'Highest_range')";
                    insertCommand.Parameters.Clear();
                    insertCommand.Parameters.AddWithValue("@Winlosss", Convert.ToString(l_Highest_Value));
                    insertCommand.Connection = con;
                    con.Open();
                    insertCommand.ExecuteNonQuery();
                }
            }//for Main try
            catch (Exception ex)
            {
                // Rethrown after the finally closes con. The lowest region is then skipped, and
                // tallies already passed on for win/loss and highest are not undone here.
                throw;
            }
            finally
            {
                con.Close();
            }
            #endregion

            #region "Lowest Range"

            double l_Lowest_Value;
            l_Lowest_Value = 0;
            // Mirrors the win/loss region, but only negative values reach the band loop. A lowest
            // value that does not begin with "-" can be counted only by the row-21 fallback.
            try
            {


                //calculating Lowest range
                l_Lowest_Value = Convert.ToDouble(itemList[8].ToString().Replace(",", string.Empty));

                // A new table for the lowest bands, because Fill would otherwise append to rows
                // from an earlier query.
                DataTable dtLowestRange = new DataTable();
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();
                insertCommand.CommandText = "SELECT Start_Range,End_Range FROM Blackjack_Simulator_Lowest_Range_13 WHERE Simulator_Id = @Simulator_Id" ?? "";
                insertCommand.Parameters.Clear();
                insertCommand.Parameters.AddWithValue("@Simulator_Id", l_Simulator_Id);
                insertCommand.Connection = con;
                con.Close();
                con.Open();
                // The adapter's shared command now holds the Lowest _13 query with the same
                // @Simulator_Id value.
                daRange.Fill(dtLowestRange);

                int Lowestflag = 0;
                //update as per own values.
                {
                    string F_L = "";

                    string F_Val_L = "";
                    // The same first-character sign test is used here. An empty itemList[8] throws
                    // and the catch below hands the error on to the caller.
                    F_Val_L = itemList[8].ToString().Replace(",", string.Empty).Substring(0, 1);

                    if (F_Val_L == "-")
                    {
                        // Only bands whose Start_Range text begins with "-" are tried, with both
                        // bounds inclusive. A lowest value of -250 is taken by a band from -300 to
                        // -200.
                        foreach (DataRow drL in dtLowestRange.Rows)
                        {
                            F_L = Convert.ToString(drL["Start_Range"]).Substring(0, 1);
                            if (F_L == "-")
                            {
                                //Check Whether Actual value falls within the start and end range.
                                //Check whether 1) For Negative: -100 >= - 100
                                //2) For positive : 100 >= -100 and 100 <= 900.
                                if (l_Lowest_Value >= Convert.ToDouble(drL["Start_Range"].ToString()) && l_Lowest_Value <= Convert.ToDouble(drL["End_Range"].ToString()))
                                {
                                    Lowestflag = 1;
                                    double l_Lowerst_Start = 0;
                                    double l_Lowerst_End = 0;
                                    l_Lowerst_Start = Convert.ToDouble(drL["Start_Range"].ToString());
                                    l_Lowerst_End = Convert.ToDouble(drL["End_Range"].ToString());

                                    // Every matching negative band is passed on, because the loop
                                    // does not stop at the first match.
                                    UpdateWinloseRange(l_Lowerst_Start, l_Lowerst_End, "Blackjack_Simulator_Lowest_Range_13", l_Simulator_Id);
                                }
                            }

                            F_L = "";
                        }
                    }
                    else
                    {
                    }

                }

                // The same reversed-bound test on row index 21 as in the win/loss region. For a
                // non-negative lowest value it is the only way in: a row 21 with Start_Range 1000
                // and End_Range 500 would take 700.
                if (Lowestflag == 0)
                {
                    if (l_Lowest_Value <= Convert.ToDouble(dtLowestRange.Rows[21]["Start_Range"].ToString()) && l_Lowest_Value >= Convert.ToDouble(dtLowestRange.Rows[21]["End_Range"].ToString()))
                    {
                        double l_Lowest_Start = 0;
                        double l_Lowest_End = 0;
                        l_Lowest_Start = Convert.ToDouble(dtLowestRange.Rows[21]["Start_Range"].ToString());
                        l_Lowest_End = Convert.ToDouble(dtLowestRange.Rows[21]["End_Range"].ToString());

                        UpdateWinloseRange(l_Lowest_Start, l_Lowest_End, "Blackjack_Simulator_Lowest_Range_13", l_Simulator_Id);
                        Lowestflag = 1;
                    }
                    if (Lowestflag == 0)
                    {
                        // The earlier Fill left con open, so it is closed and then reopened for
                        // the insert. The value is logged with the label 'Lowest_Range'.
                        con.Close();
                        insertCommand.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@Winlosss,'Lowest_Range')";
                        insertCommand.Parameters.Clear();
                        insertCommand.Parameters.AddWithValue("@Winlosss", Convert.ToString(l_Lowest_Value));
                        insertCommand.Connection = con;
                        con.Open();
                        insertCommand.ExecuteNonQuery();
                    }

                }
            }
            catch (IndexOutOfRangeException) { }
            catch
            {
                // Every error except a missing row 21 is rethrown after the finally. A missing row
                // 21 ends the method quietly, with the lowest value neither counted nor logged.
                throw;
            }
            finally
            {
                con.Close();
            }
            #endregion

        }

        /// <summary>
        /// Runs the same three regions as InsertIntoRange_13, with the same item positions, sign
        /// tests and row-21 fallbacks, against the tables with the _14 suffix. The simulator is
        /// found from the save in the same way.
        /// </summary>
        public void InsertIntoRange_14(ArrayList itemList, long SetID, short cntGame, string SessionId)
        {
            long l_Simulator_Id;
            SqlCommand insertCommand = new SqlCommand();

            StrategyObject StrategyObj = new StrategyObject();

            DataTable dtRange = new DataTable();

            // As in the other methods, con is closed first so that the Open below does not meet an
            // already open connection.
            if (con.State == ConnectionState.Open)
                con.Close();

            con.Open();

            insertCommand.CommandText = "select  US.Simulator_Id from Blackjack_Simulator_SaveResult SR inner join Blackjack_Simulator_UserSettings US on US.Settings_ID = SR.Settings_ID where SR.Save_ID = @Save_ID";
            insertCommand.Parameters.Clear();
            insertCommand.Parameters.AddWithValue("@Save_ID", SetID);
            insertCommand.Connection = con;
            // Binds the adapter to insertCommand, so the later band queries run through this same
            // adapter once their text is swapped in.
            SqlDataAdapter daRange = new SqlDataAdapter(insertCommand);
            con.Close();
            con.Open();
            daRange.Fill(dtRange);
            // Reads the simulator from the first joined row. A save with no row throws here,
            // before any region and outside every catch.
            l_Simulator_Id = Convert.ToInt64(dtRange.Rows[0]["Simulator_Id"].ToString());

            #region "Win Lose Range."

            // Order inside the region: load the _14 bands, parse itemList[1], try bands of the
            // same sign, try row index 21, then log to TestRange. A missing row 21 is swallowed by
            // the first catch below.
            try
            {
                //Update Blackjack_Simulator_WinLose_Range_14 Table
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();

                DataTable dtWinLoseRange = new DataTable();

                //fetch the Start range and End range.
                insertCommand.CommandText = "SELECT Start_Range,End_Range FROM Blackjack_Simulator_WinLose_Range_14 WHERE Simulator_Id = @Simulator_Id" ?? "";
                insertCommand.Parameters.Clear();
                insertCommand.Parameters.AddWithValue("@Simulator_Id", l_Simulator_Id);
                insertCommand.Connection = con;
                con.Close();
                con.Open();
                // Loads the WinLose _14 bands through the shared adapter command.
                daRange.Fill(dtWinLoseRange);

                //Variable Declaration.
                double l_WinLose_Value = 0;

                double l_WinLose_ValueStart = 0;
                double l_WinLose_ValueEnd = 0;

                string F_Val_WL = "";

                int WinLoseflag = 0;
                l_WinLose_Value = 0;
                // "-2,500" becomes -2500 and takes the negative branch below. A value with no
                // digits throws a FormatException, which is rethrown.
                l_WinLose_Value = Convert.ToDouble(itemList[1].ToString().Replace(",", string.Empty));
                //Make Check For neagative Value For WinLose Value.
                F_Val_WL = itemList[1].ToString().Replace(",", string.Empty).Substring(0, 1);
                if (F_Val_WL == "-")
                {
                    //Check For negative Range.
                    string First_WLS = "";
                    foreach (DataRow drWS in dtWinLoseRange.Rows)
                    {
                        First_WLS = Convert.ToString(drWS["Start_Range"]).Substring(0, 1);
                        // A band from -3000 to -2000 takes -2500. A band whose Start_Range begins
                        // with "-" but whose End_Range is positive is tried only for negative
                        // values.
                        if (First_WLS == "-")
                        {
                            if (l_WinLose_Value == 0)
                            { }
                            else
                            {
                                //Check Whether Actual value falls within the start and end range.
                                if (l_WinLose_Value >= Convert.ToDouble(drWS["Start_Range"]) && l_WinLose_Value <= Convert.ToDouble(drWS["End_Range"]))
                                {
                                    WinLoseflag = 1;
                                    l_WinLose_ValueStart = 0;
                                    l_WinLose_ValueEnd = 0;
                                    l_WinLose_ValueStart = Convert.ToDouble(drWS["Start_Range"]);
                                    l_WinLose_ValueEnd = Convert.ToDouble(drWS["End_Range"]);

                                    UpdateWinloseRange(l_WinLose_ValueStart, l_WinLose_ValueEnd, "Blackjack_Simulator_WinLose_Range_14", l_Simulator_Id);
                                }
                            }
                        }

                        First_WLS = "";
                    }
                }
                else
                {
                    //calculate for positives numbers.
                    string First_WL = "";
                    foreach (DataRow drWL in dtWinLoseRange.Rows)
                    {
                        First_WL = Convert.ToString(drWL["Start_Range"]).Substring(0, 1);
                        // Positive and zero values are tried only against bands whose start text
                        // has no leading "-". In this branch, 0 is counted by a band from 0 to
                        // 100.
                        if (First_WL != "-")
                        {
                            //Check Whether Actual value Falls Within the Start And End Range.
                            if (l_WinLose_Value >= Convert.ToDouble(drWL["Start_Range"]) && l_WinLose_Value <= Convert.ToDouble(drWL["End_Range"]))
                            {
                                WinLoseflag = 1;
                                l_WinLose_ValueStart = 0;
                                l_WinLose_ValueEnd = 0;
                                l_WinLose_ValueStart = Convert.ToDouble(drWL["Start_Range"]);
                                l_WinLose_ValueEnd = Convert.ToDouble(drWL["End_Range"]);

                                UpdateWinloseRange(l_WinLose_ValueStart, l_WinLose_ValueEnd, "Blackjack_Simulator_WinLose_Range_14", l_Simulator_Id);
                            }
                        }

                        First_WL = "";
                    }
                }
                // If no band took the value, row index 21 is tested with Start_Range as the upper
                // bound and End_Range as the lower one. With fewer than 22 rows, the indexer
                // throws and the region ends without counting or logging.
                if (WinLoseflag == 0)
                {
                    if (l_WinLose_Value <= Convert.ToDouble(dtWinLoseRange.Rows[21]["Start_Range"].ToString()) && l_WinLose_Value >= Convert.ToDouble(dtWinLoseRange.Rows[21]["End_Range"].ToString()))
                    {
                        l_WinLose_ValueStart = 0;
                        l_WinLose_ValueEnd = 0;
                        l_WinLose_ValueStart = Convert.ToDouble(dtWinLoseRange.Rows[21]["Start_Range"].ToString());
                        l_WinLose_ValueEnd = Convert.ToDouble(dtWinLoseRange.Rows[21]["End_Range"]);

                        UpdateWinloseRange(l_WinLose_ValueStart, l_WinLose_ValueEnd, "Blackjack_Simulator_WinLose_Range_14", l_Simulator_Id);
                        WinLoseflag = 1;


                    }
                    if (WinLoseflag == 0)
                    {
                        // Closes and reopens con around the insert, because the earlier Fill left
                        // it open and ExecuteNonQuery needs it open.
                        con.Close();
                        insertCommand.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@Winlosss,'Winlose_Range')";
                        insertCommand.Parameters.Clear();
                        insertCommand.Parameters.AddWithValue("@Winlosss", Convert.ToString(l_WinLose_Value));
                        insertCommand.Connection = con;
                        con.Open();
                        insertCommand.ExecuteNonQuery();
                    }
                }
            }//Try Catch Finish.
            catch (IndexOutOfRangeException) { }
            catch (Exception ex)
            {
                // Rethrown after the finally closes con, and the _14 highest and lowest regions
                // are skipped.
                throw;
            }
            finally
            {
                con.Close();
            }
            #endregion

            #region "Highest Range."

            double l_Highest_Value;
            l_Highest_Value = 0;
            // Same rules as the _13 highest region: no fallback row, and every exception reaches
            // the caller.
            try
            {
                //calculating Highest range
                l_Highest_Value = Convert.ToDouble(itemList[9].ToString().Replace(",", string.Empty));

                DataTable dtHighestRange = new DataTable();
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();
                insertCommand.CommandText = "SELECT Start_Range,End_Range FROM Blackjack_Simulator_Highest_Range_14 WHERE Simulator_Id = @Simulator_Id" ?? "";
                insertCommand.Parameters.Clear();
                insertCommand.Parameters.AddWithValue("@Simulator_Id", l_Simulator_Id);
                insertCommand.Connection = con;
                con.Close();
                con.Open();
                daRange.Fill(dtHighestRange);

                int Highestflag = 0;
                string F_Val_H = "";

                //update as per own values.
                {

                    //update Values And Make Check Whether Actual Value Falls in Start And End Range.
                    string F_L = "";
                    // The sign of the highest value is taken from the first character of the
                    // comma-free text.
                    F_Val_H = itemList[9].ToString().Replace(",", string.Empty).Substring(0, 1);

                    if (F_Val_H != "-")
                    {
                        foreach (DataRow drH in dtHighestRange.Rows)
                        {
                            F_L = Convert.ToString(drH["Start_Range"]).Substring(0, 1);
                            if (F_L != "-")
                            {
                                // Zero is skipped here, so a highest value of 0 is logged rather
                                // than counted.
                                if (l_Highest_Value == 0)
                                { }
                                else
                                {
                                    //Check Whether Actual value falls within the start and end range.
                                    if (l_Highest_Value >= Convert.ToDouble(drH["Start_Range"]) && l_Highest_Value <= Convert.ToDouble(drH["End_Range"]))
                                    {
                                        Highestflag = 1;
                                        double l_Highest_Start = 0;
                                        double l_Highest_End = 0;
                                        l_Highest_Start = Convert.ToDouble(drH["Start_Range"]);
                                        l_Highest_End = Convert.ToDouble(drH["End_Range"]);

                                        UpdateWinloseRange(l_Highest_Start, l_Highest_End, "Blackjack_Simulator_Highest_Range_14", l_Simulator_Id);
                                    }
                                }

                            }

                            F_L = "";
                        }
                    }
                    else
                    {
                        l_Highest_Value = Convert.ToDouble(itemList[9].ToString().Replace(",", string.Empty));
                    }
                }

                // Logs the parsed highest value with the 'Highest_range' label when no
                // non-negative band took it.
                if (Highestflag == 0)
                {
                    con.Close();
                    insertCommand.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@Winlosss,'Highest_range')";
                    insertCommand.Parameters.Clear();
                    insertCommand.Parameters.AddWithValue("@Winlosss", Convert.ToString(l_Highest_Value));
                    insertCommand.Connection = con;
                    con.Open();
                    insertCommand.ExecuteNonQuery();
                }
            }//for Main try
            catch (Exception ex)
            {
                throw;
            }
            finally
            {
                con.Close();
            }
            #endregion

            #region "Lowest Range"

            double l_Lowest_Value;
            l_Lowest_Value = 0;
            // Same rules as the _13 lowest region, against the _14 lowest table.
            try
            {


                //calculating Lowest range
                l_Lowest_Value = Convert.ToDouble(itemList[8].ToString().Replace(",", string.Empty));

                DataTable dtLowestRange = new DataTable();
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();
                insertCommand.CommandText = "SELECT Start_Range,End_Range FROM Blackjack_Simulator_Lowest_Range_14 WHERE Simulator_Id = @Simulator_Id" ?? "";
                insertCommand.Parameters.Clear();
                insertCommand.Parameters.AddWithValue("@Simulator_Id", l_Simulator_Id);
                insertCommand.Connection = con;
                con.Close();
                con.Open();
                daRange.Fill(dtLowestRange);

                int Lowestflag = 0;
                //update as per own values.
                {
                    string F_L = "";

                    string F_Val_L = "";
                    // Only the first character decides the branch. "-40" is tried against negative
                    // bands, while "40" goes straight to the row-21 test.
                    F_Val_L = itemList[8].ToString().Replace(",", string.Empty).Substring(0, 1);

                    if (F_Val_L == "-")
                    {
                        foreach (DataRow drL in dtLowestRange.Rows)
                        {
                            F_L = Convert.ToString(drL["Start_Range"]).Substring(0, 1);
                            if (F_L == "-")
                            {
                                //Check Whether Actual value falls within the start and end range.
                                //Check whether 1) For Negative: -100 >= - 100
                                //2) For positive : 100 >= -100 and 100 <= 900.
                                if (l_Lowest_Value >= Convert.ToDouble(drL["Start_Range"].ToString()) && l_Lowest_Value <= Convert.ToDouble(drL["End_Range"].ToString()))
                                {
                                    Lowestflag = 1;
                                    double l_Lowerst_Start = 0;
                                    double l_Lowerst_End = 0;
                                    l_Lowerst_Start = Convert.ToDouble(drL["Start_Range"].ToString());
                                    l_Lowerst_End = Convert.ToDouble(drL["End_Range"].ToString());

                                    UpdateWinloseRange(l_Lowerst_Start, l_Lowerst_End, "Blackjack_Simulator_Lowest_Range_14", l_Simulator_Id);
                                }
                            }

                            F_L = "";
                        }
                    }
                    else
                    {
                    }

                }

                if (Lowestflag == 0)
                {
                    // Row index 21 is read even when the band table is shorter. The
                    // IndexOutOfRangeException that follows is caught below, and the value is then
                    // neither counted nor logged.
                    if (l_Lowest_Value <= Convert.ToDouble(dtLowestRange.Rows[21]["Start_Range"].ToString()) && l_Lowest_Value >= Convert.ToDouble(dtLowestRange.Rows[21]["End_Range"].ToString()))
                    {
                        double l_Lowest_Start = 0;
                        double l_Lowest_End = 0;
                        l_Lowest_Start = Convert.ToDouble(dtLowestRange.Rows[21]["Start_Range"].ToString());
                        l_Lowest_End = Convert.ToDouble(dtLowestRange.Rows[21]["End_Range"].ToString());

                        UpdateWinloseRange(l_Lowest_Start, l_Lowest_End, "Blackjack_Simulator_Lowest_Range_14", l_Simulator_Id);
                        Lowestflag = 1;
                    }
                    if (Lowestflag == 0)
                    {
                        con.Close();
                        insertCommand.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@Winlosss,'Lowest_Range')";
                        insertCommand.Parameters.Clear();
                        insertCommand.Parameters.AddWithValue("@Winlosss", Convert.ToString(l_Lowest_Value));
                        insertCommand.Connection = con;
                        con.Open();
                        // Logs the parsed lowest value with the 'Lowest_Range' label when neither
                        // the bands nor row 21 took it.
                        insertCommand.ExecuteNonQuery();
                    }

                }
            }
            catch (IndexOutOfRangeException) { }
            catch
            {
                // Any other failure goes to the caller after con is closed in the finally.
                throw;
            }
            finally
            {
                con.Close();
            }
            #endregion

        }

        /// <summary>
        /// Runs the same three regions as InsertIntoRange_13, with identical matching and logging
        /// rules, against the tables with the _15 suffix.
        /// </summary>
        public void InsertIntoRange_15(ArrayList itemList, long SetID, short cntGame, string SessionId)
        {
            long l_Simulator_Id;
            SqlCommand insertCommand = new SqlCommand();

            StrategyObject StrategyObj = new StrategyObject();

            DataTable dtRange = new DataTable();

            if (con.State == ConnectionState.Open)
                con.Close();

            con.Open();

            // A missing save throws here, before any region runs and outside the catch blocks.
            insertCommand.CommandText = "select  US.Simulator_Id from Blackjack_Simulator_SaveResult SR inner join Blackjack_Simulator_UserSettings US on US.Settings_ID = SR.Settings_ID where SR.Save_ID = @Save_ID";
            insertCommand.Parameters.Clear();
            insertCommand.Parameters.AddWithValue("@Save_ID", SetID);
            insertCommand.Connection = con;
            SqlDataAdapter daRange = new SqlDataAdapter(insertCommand);
            con.Close();
            con.Open();
            daRange.Fill(dtRange);
            // Only the first joined row supplies the simulator, and all three _15 range tables are
            // then filtered by that id.
            l_Simulator_Id = Convert.ToInt64(dtRange.Rows[0]["Simulator_Id"].ToString());

            #region "Win Lose Range."

            // Errors other than a missing row 21 leave this region through the rethrow below. The
            // finally closes con, and the highest and lowest regions are skipped.
            try
            {
                //Update Blackjack_Simulator_WinLose_Range_15 Table
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();

                DataTable dtWinLoseRange = new DataTable();

                //fetch the Start range and End range.
                insertCommand.CommandText = "SELECT Start_Range,End_Range FROM Blackjack_Simulator_WinLose_Range_15 WHERE Simulator_Id = @Simulator_Id" ?? "";
                insertCommand.Parameters.Clear();
                insertCommand.Parameters.AddWithValue("@Simulator_Id", l_Simulator_Id);
                insertCommand.Connection = con;
                con.Close();
                con.Open();
                // Loads the WinLose _15 bands through the adapter that still wraps insertCommand.
                daRange.Fill(dtWinLoseRange);

                //Variable Declaration.
                double l_WinLose_Value = 0;

                double l_WinLose_ValueStart = 0;
                double l_WinLose_ValueEnd = 0;

                string F_Val_WL = "";

                int WinLoseflag = 0;
                l_WinLose_Value = 0;
                l_WinLose_Value = Convert.ToDouble(itemList[1].ToString().Replace(",", string.Empty));
                //Make Check For neagative Value For WinLose Value.
                F_Val_WL = itemList[1].ToString().Replace(",", string.Empty).Substring(0, 1);
                // The sign test on the text picks which bands are eligible. A negative value never
                // meets a band whose Start_Range is non-negative.
                if (F_Val_WL == "-")
                {
                    //Check For negative Range.
                    string First_WLS = "";
                    foreach (DataRow drWS in dtWinLoseRange.Rows)
                    {
                        First_WLS = Convert.ToString(drWS["Start_Range"]).Substring(0, 1);
                        if (First_WLS == "-")
                        {
                            if (l_WinLose_Value == 0)
                            { }
                            else
                            {
                                //Check Whether Actual value falls within the start and end range.
                                if (l_WinLose_Value >= Convert.ToDouble(drWS["Start_Range"]) && l_WinLose_Value <= Convert.ToDouble(drWS["End_Range"]))
                                {
                                    WinLoseflag = 1;
                                    l_WinLose_ValueStart = 0;
                                    l_WinLose_ValueEnd = 0;
                                    l_WinLose_ValueStart = Convert.ToDouble(drWS["Start_Range"]);
                                    l_WinLose_ValueEnd = Convert.ToDouble(drWS["End_Range"]);

                                    UpdateWinloseRange(l_WinLose_ValueStart, l_WinLose_ValueEnd, "Blackjack_Simulator_WinLose_Range_15", l_Simulator_Id);
                                }
                            }
                        }

                        First_WLS = "";
                    }
                }
                else
                {
                    //calculate for positives numbers.
                    string First_WL = "";
                    foreach (DataRow drWL in dtWinLoseRange.Rows)
                    {
                        First_WL = Convert.ToString(drWL["Start_Range"]).Substring(0, 1);
                        if (First_WL != "-")
                        {
                            //Check Whether Actual value Falls Within the Start And End Range.
                            if (l_WinLose_Value >= Convert.ToDouble(drWL["Start_Range"]) && l_WinLose_Value <= Convert.ToDouble(drWL["End_Range"]))
                            {
                                WinLoseflag = 1;
                                l_WinLose_ValueStart = 0;
                                l_WinLose_ValueEnd = 0;
                                l_WinLose_ValueStart = Convert.ToDouble(drWL["Start_Range"]);
                                l_WinLose_ValueEnd = Convert.ToDouble(drWL["End_Range"]);

                                UpdateWinloseRange(l_WinLose_ValueStart, l_WinLose_ValueEnd, "Blackjack_Simulator_WinLose_Range_15", l_Simulator_Id);
                            }
                        }

                        First_WL = "";
                    }
                }
                // The fallback reads row index 21 with reversed bounds. With fewer rows the region
                // counts nothing.
                if (WinLoseflag == 0)
                {
                    if (l_WinLose_Value <= Convert.ToDouble(dtWinLoseRange.Rows[21]["Start_Range"].ToString()) && l_WinLose_Value >= Convert.ToDouble(dtWinLoseRange.Rows[21]["End_Range"].ToString()))
                    {
                        l_WinLose_ValueStart = 0;
                        l_WinLose_ValueEnd = 0;
                        l_WinLose_ValueStart = Convert.ToDouble(dtWinLoseRange.Rows[21]["Start_Range"].ToString());
                        l_WinLose_ValueEnd = Convert.ToDouble(dtWinLoseRange.Rows[21]["End_Range"]);

                        UpdateWinloseRange(l_WinLose_ValueStart, l_WinLose_ValueEnd, "Blackjack_Simulator_WinLose_Range_15", l_Simulator_Id);
                        WinLoseflag = 1;


                    }
                    if (WinLoseflag == 0)
                    {
                        con.Close();
                        // Logs the win/loss value with the 'Winlose_Range' label when no band and
                        // not row 21 took it.
                        insertCommand.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@Winlosss,'Winlose_Range')";
                        insertCommand.Parameters.Clear();
                        insertCommand.Parameters.AddWithValue("@Winlosss", Convert.ToString(l_WinLose_Value));
                        insertCommand.Connection = con;
                        con.Open();
                        insertCommand.ExecuteNonQuery();
                    }
                }
            }//Try Catch Finish.
            catch (IndexOutOfRangeException) { }
            catch (Exception ex)
            {
                // Rethrown after the finally closes con.
                throw;
            }
            finally
            {
                con.Close();
            }
            #endregion

            #region "Highest Range."

            double l_Highest_Value;
            l_Highest_Value = 0;
            // No row-21 fallback here, so an empty Highest _15 band table only leads to the
            // TestRange log.
            try
            {
                //calculating Highest range
                l_Highest_Value = Convert.ToDouble(itemList[9].ToString().Replace(",", string.Empty));

                DataTable dtHighestRange = new DataTable();
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();
                insertCommand.CommandText = "SELECT Start_Range,End_Range FROM Blackjack_Simulator_Highest_Range_15 WHERE Simulator_Id = @Simulator_Id" ?? "";
                insertCommand.Parameters.Clear();
                insertCommand.Parameters.AddWithValue("@Simulator_Id", l_Simulator_Id);
                insertCommand.Connection = con;
                con.Close();
                con.Open();
                daRange.Fill(dtHighestRange);

                int Highestflag = 0;
                string F_Val_H = "";

                //update as per own values.
                {

                    //update Values And Make Check Whether Actual Value Falls in Start And End Range.
                    string F_L = "";
                    // Negative highest values skip the band loop and are always logged.
                    F_Val_H = itemList[9].ToString().Replace(",", string.Empty).Substring(0, 1);

                    if (F_Val_H != "-")
                    {
                        foreach (DataRow drH in dtHighestRange.Rows)
                        {
                            F_L = Convert.ToString(drH["Start_Range"]).Substring(0, 1);
                            if (F_L != "-")
                            {
                                // A highest value of 0 is never counted here.
                                if (l_Highest_Value == 0)
                                { }
                                else
                                {
                                    //Check Whether Actual value falls within the start and end range.
                                    if (l_Highest_Value >= Convert.ToDouble(drH["Start_Range"]) && l_Highest_Value <= Convert.ToDouble(drH["End_Range"]))
                                    {
                                        Highestflag = 1;
                                        double l_Highest_Start = 0;
                                        double l_Highest_End = 0;
                                        l_Highest_Start = Convert.ToDouble(drH["Start_Range"]);
                                        l_Highest_End = Convert.ToDouble(drH["End_Range"]);

                                        UpdateWinloseRange(l_Highest_Start, l_Highest_End, "Blackjack_Simulator_Highest_Range_15", l_Simulator_Id);
                                    }
                                }

                            }

                            F_L = "";
                        }
                    }
                    else
                    {
                        l_Highest_Value = Convert.ToDouble(itemList[9].ToString().Replace(",", string.Empty));
                    }
                }

                // Reached for a negative value, for zero, or for a value that fits no non-negative
                // band.
                if (Highestflag == 0)
                {
                    con.Close();
                    insertCommand.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@Winlosss,'Highest_range')";
                    insertCommand.Parameters.Clear();
                    insertCommand.Parameters.AddWithValue("@Winlosss", Convert.ToString(l_Highest_Value));
                    insertCommand.Connection = con;
                    con.Open();
                    insertCommand.ExecuteNonQuery();
                }
            }//for Main try
            catch (Exception ex)
            {
                // Rethrown after the finally closes con, and the lowest region is skipped.
                throw;
            }
            finally
            {
                con.Close();
            }
            #endregion

            #region "Lowest Range"

            double l_Lowest_Value;
            l_Lowest_Value = 0;
            // A non-negative lowest value skips the band loop and is tested only against row index
            // 21.
            try
            {


                //calculating Lowest range
                l_Lowest_Value = Convert.ToDouble(itemList[8].ToString().Replace(",", string.Empty));

                DataTable dtLowestRange = new DataTable();
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();
                insertCommand.CommandText = "SELECT Start_Range,End_Range FROM Blackjack_Simulator_Lowest_Range_15 WHERE Simulator_Id = @Simulator_Id" ?? "";
                insertCommand.Parameters.Clear();
                insertCommand.Parameters.AddWithValue("@Simulator_Id", l_Simulator_Id);
                insertCommand.Connection = con;
                con.Close();
                con.Open();
                daRange.Fill(dtLowestRange);

                int Lowestflag = 0;
                //update as per own values.
                {
                    string F_L = "";

                    string F_Val_L = "";
                    // An empty itemList[8] has already thrown a FormatException at the parse
                    // above, so this Substring always sees at least one character.
                    F_Val_L = itemList[8].ToString().Replace(",", string.Empty).Substring(0, 1);

                    if (F_Val_L == "-")
                    {
                        foreach (DataRow drL in dtLowestRange.Rows)
                        {
                            F_L = Convert.ToString(drL["Start_Range"]).Substring(0, 1);
                            if (F_L == "-")
                            {
                                //Check Whether Actual value falls within the start and end range.
                                //Check whether 1) For Negative: -100 >= - 100
                                //2) For positive : 100 >= -100 and 100 <= 900.
                                if (l_Lowest_Value >= Convert.ToDouble(drL["Start_Range"].ToString()) && l_Lowest_Value <= Convert.ToDouble(drL["End_Range"].ToString()))
                                {
                                    Lowestflag = 1;
                                    double l_Lowerst_Start = 0;
                                    double l_Lowerst_End = 0;
                                    l_Lowerst_Start = Convert.ToDouble(drL["Start_Range"].ToString());
                                    l_Lowerst_End = Convert.ToDouble(drL["End_Range"].ToString());

                                    UpdateWinloseRange(l_Lowerst_Start, l_Lowerst_End, "Blackjack_Simulator_Lowest_Range_15", l_Simulator_Id);
                                }
                            }

                            F_L = "";
                        }
                    }
                    else
                    {
                    }

                }

                if (Lowestflag == 0)
                {
                    // Reversed-bound test on row index 21. A value is taken only if it is at most
                    // Start_Range and at least End_Range.
                    if (l_Lowest_Value <= Convert.ToDouble(dtLowestRange.Rows[21]["Start_Range"].ToString()) && l_Lowest_Value >= Convert.ToDouble(dtLowestRange.Rows[21]["End_Range"].ToString()))
                    {
                        double l_Lowest_Start = 0;
                        double l_Lowest_End = 0;
                        l_Lowest_Start = Convert.ToDouble(dtLowestRange.Rows[21]["Start_Range"].ToString());
                        l_Lowest_End = Convert.ToDouble(dtLowestRange.Rows[21]["End_Range"].ToString());

                        UpdateWinloseRange(l_Lowest_Start, l_Lowest_End, "Blackjack_Simulator_Lowest_Range_15", l_Simulator_Id);
                        Lowestflag = 1;
                    }
                    if (Lowestflag == 0)
                    {
                        con.Close();
                        insertCommand.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@Winlosss,'Lowest_Range')";
                        insertCommand.Parameters.Clear();
                        insertCommand.Parameters.AddWithValue("@Winlosss", Convert.ToString(l_Lowest_Value));
                        insertCommand.Connection = con;
                        con.Open();
                        // Logs the lowest value with the 'Lowest_Range' label.
                        insertCommand.ExecuteNonQuery();
                    }

                }
            }
            catch (IndexOutOfRangeException) { }
            catch
            {
                // A missing row 21 is swallowed by the first catch, and any other error is
                // rethrown after the finally closes con.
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
