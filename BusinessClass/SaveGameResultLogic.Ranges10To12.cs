/*
 * Matches a saved session's win/loss, highest and lowest values against range rows stored per
 * simulator, passing each range that contains a value to UpdateWinloseRange and logging a value
 * that no range contains to TestRange. The three methods differ only in the table suffix (_10,
 * _11, _12). Each one first looks up Simulator_Id from the Save_ID, then runs the win/loss,
 * highest and lowest sections in that order. They share the class's con connection and a single
 * SqlCommand per call, which the SqlDataAdapter also uses to select, so each section sets
 * CommandText and parameters before it calls Fill.
 */
#region Using
using System;
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using DataLayer;
#endregion

namespace BusinessLayer
{
    public partial class SaveGameResultLogic
    {
        /// <summary>
        /// Records one saved session against the "_10" range tables for its simulator. The
        /// session's win/loss, lowest and highest balances are read from itemList[1], itemList[8]
        /// and itemList[9] as text, possibly with thousands separators. Each of the three sections
        /// is in its own try block, whose catch hands a failure on to the caller.
        /// </summary>
        public void InsertIntoRange_10(ArrayList itemList, long SetID, Int16 cntGame, string SessionId)
        {
            long SimulatorId;
            // This one command carries every select and insert in the method, so its parameters
            // are cleared each time it is reused for a new statement.
            SqlCommand cmd = new SqlCommand();
            // The adapter wraps this same command as its select command, so each Fill runs
            // whatever CommandText and parameters cmd holds at that moment.
            SqlDataAdapter da = new SqlDataAdapter(cmd);
            StrategyObject objSR = new StrategyObject();
            // Each section fills its own table because Fill appends rows to a table that already
            // has some, which would shift the row positions the row-21 test depends on.
            DataTable dt_WinLoseRange = new DataTable();
            DataTable dt_SimulatorId = new DataTable();
            DataTable dt_HighestRange = new DataTable();
            DataTable dt_LowestRange = new DataTable();
            double startValue, endValue;
            double Highest_Range = 0.0;
            double Lowest_Range = 0.0;
            double Winlosss = 0.0;
            string winValString = "";
            string negativeString = "";
            string str_Highest = "";
            string str_Highest1 = "";
            string str_Lowest = "";
            string str_Lowest1 = "";
            // flag, flag1 and flag2 record whether the win/loss, highest and lowest sections found
            // a matching row. Each one stays 0 until a match, and 0 at the end of its section
            // leads to the TestRange insert or the row-21 test.
            int flag = 0;
            int flag1 = 0;
            int flag2 = 0;
            // SqlConnection.Open throws on a connection that is already open, so an open
            // connection is closed first.
            if (con.State == ConnectionState.Open)
                con.Close();
            con.Open();
            // Resolves the simulator that owns the saved session: the Save_ID leads to its
            // settings row, which carries Simulator_Id.
            cmd.CommandText = "select  US.Simulator_Id from Blackjack_Simulator_SaveResult SR inner join " +
                "Blackjack_Simulator_UserSettings US on US.Settings_ID = SR.Settings_ID where SR.Save_ID =@Save_ID";
            cmd.Parameters.AddWithValue("@Save_ID", SetID);
            cmd.Connection = con;
            con.Close();
            con.Open();
            // Fill runs on the connection that is already open and leaves it open. The finally
            // blocks below close it.
            da.Fill(dt_SimulatorId);
            // Only the first row is read. If the join returns nothing, Rows[0] throws, and because
            // this lookup sits outside the try blocks, the error goes straight to the caller and
            // no section runs.
            SimulatorId = Convert.ToInt64(dt_SimulatorId.Rows[0]["Simulator_Id"].ToString());

            //Get the max and min range from the Database for update..
            try
            {
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();
                // Loads all win/loss range rows for this simulator in whatever order the server
                // returns them, since the query has no ORDER BY. The row-21 test below reads a row
                // by its position.
                cmd.CommandText = "SELECT Start_Range,End_Range FROM Blackjack_Simulator_WinLose_Range_10" +
                              " WHERE Simulator_Id = @Simulator_Id";
                // Clear removes the @Save_ID parameter left over from the lookup, which this query
                // does not use.
                cmd.Parameters.Clear();
                cmd.Parameters.AddWithValue("@Simulator_Id", SimulatorId);
                cmd.Connection = con;
                con.Close();
                con.Open();
                da.Fill(dt_WinLoseRange);
                Winlosss = 0.0;
                // Commas are removed before parsing, so "1,250.50" becomes 1250.5. Parsing follows
                // the current culture. An empty or non-numeric value throws here, and the catch
                // below hands the error on to the caller.
                Winlosss = Convert.ToDouble((itemList[1]).ToString().Replace(",", string.Empty));
                // The sign is taken from the first character of the comma-stripped text, not from
                // the parsed number, so the text "-0" takes the negative branch even though it
                // parses to zero.
                winValString = Convert.ToString((itemList[1]).ToString().Replace(",", string.Empty)).Substring(0, 1);

                // A negative result is compared only with rows whose Start_Range text begins with
                // a minus sign, and any other result only with the remaining rows. A row that runs
                // from a negative start into positive values is therefore tried only for
                // non-negative results.
                if (winValString == "-")
                {
                    foreach (DataRow dr in dt_WinLoseRange.Rows)
                        {
                            negativeString = Convert.ToString(dr["Start_Range"]).Substring(0, 1);
                            if (negativeString == "-")
                            {
                                // A negative text that parses to zero, such as "-0", skips the
                                // comparison here and moves on to the row-21 test.
                                if (Winlosss != 0.0)
                                {
                                    // Both bounds are inclusive, and every row that contains the
                                    // value is passed on, not only the first. For example, -350
                                    // against a row from -500 to -250 sends (-500, -250) with this
                                    // table's name.
                                    if (Winlosss >= Convert.ToDouble(dr["Start_Range"]) && Winlosss <= Convert.ToDouble(dr["End_Range"]))
                                    {
                                        flag = 1;
                                        startValue = 0.0;
                                        endValue = 0.0;
                                        startValue = Convert.ToDouble(dr["Start_Range"]);
                                        endValue = Convert.ToDouble(dr["End_Range"]);
                                        UpdateWinloseRange(startValue, endValue, "Blackjack_Simulator_WinLose_Range_10", SimulatorId);
                                    }
                                }
                            }
                            negativeString = "";
                        }
                }
                else
                {
                    foreach (DataRow dr in dt_WinLoseRange.Rows)
                    {
                        negativeString = Convert.ToString(dr["Start_Range"]).Substring(0, 1);
                        if (negativeString != "-")
                        {
                            // Zero is compared here, unlike in the negative branch. For example,
                            // 1250.5 against a row with Start 1000 and End 1500 matches, and
                            // (1000, 1500) are passed along.
                            if (Winlosss >= Convert.ToDouble(dr["Start_Range"]) && Winlosss <= Convert.ToDouble(dr["End_Range"]))
                            {
                                flag = 1;
                                startValue = 0.0;
                                endValue = 0.0;
                                startValue = Convert.ToDouble(dr["Start_Range"]);
                                endValue = Convert.ToDouble(dr["End_Range"]);
                                UpdateWinloseRange(startValue, endValue, "Blackjack_Simulator_WinLose_Range_10", SimulatorId);
                            }
                        }
                        negativeString = "";
                    }
                }
                if (flag == 0)
                {
                    // If fewer than 22 rows are returned, this index throws, and the section
                    // counts nothing.
                    if (Winlosss <= Convert.ToDouble((dt_WinLoseRange.Rows[21]["Start_Range"]).ToString()) && Winlosss >= Convert.ToDouble((dt_WinLoseRange.Rows[21]["End_Range"]).ToString()))
                    {
                        startValue = 0.0;
                        endValue = 0.0;
                        startValue = Convert.ToDouble((dt_WinLoseRange.Rows[21]["Start_Range"]).ToString());
                        endValue = Convert.ToDouble(dt_WinLoseRange.Rows[21]["End_Range"]);
                        UpdateWinloseRange(startValue, endValue, "Blackjack_Simulator_WinLose_Range_10", SimulatorId);
                        // Setting the flag here is what keeps a value matched by row 21 out of the
                        // TestRange insert below.
                        flag = 1;
                    }
                    if (flag == 0)
                    {
                        // Only a value that no row and not row 21 contains reaches this point. The
                        // connection is closed and reopened so the insert starts from a known
                        // state, and the value is stored as text formatted in the current culture,
                        // labelled 'Winlose_Range'.
                        con.Close();
                        cmd.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@Winlosss,'Winlose_Range')";
                        cmd.Parameters.Clear();
                        cmd.Parameters.AddWithValue("@Winlosss", Winlosss.ToString());
                        cmd.Connection = con;
                        con.Open();
                        cmd.ExecuteNonQuery();
                    }
                }
            }
            catch (IndexOutOfRangeException) { }
            catch (System.Exception)
            {
                throw;
            }
            finally
            {
                // Closing the connection on every exit lets the next section start from a closed
                // connection, whichever way this one ended.
                con.Close();
            }

            //get the highest range from the DB and do the needful
            try
            {
                Highest_Range = 0.0;
                // This is parsed before the range query, so a value that cannot be parsed ends
                // the method before the range query, and the error reaches the caller.
                Highest_Range = Convert.ToDouble((itemList[9]).ToString().Replace(",", string.Empty));

                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();
                // Highest-value rows for the same simulator, filled into a table of their own.
                cmd.CommandText = "SELECT Start_Range,End_Range FROM Blackjack_Simulator_Highest_Range_10" +
                              " WHERE Simulator_Id = @Simulator_Id";
                cmd.Parameters.Clear();
                cmd.Parameters.AddWithValue("@Simulator_Id", SimulatorId);
                cmd.Connection = con;
                con.Close();
                con.Open();
                da.Fill(dt_HighestRange);
                // As in the win/loss section, the sign is read from the first character of the
                // stripped text.
                str_Highest = Convert.ToString((itemList[9]).ToString().Replace(",", string.Empty)).Substring(0, 1);

                // Only a value whose text does not begin with a minus sign is matched here, and
                // only against rows with a non-negative Start_Range. A negative highest value
                // skips matching entirely.
                if (str_Highest != "-")
                {
                    foreach (DataRow dr in dt_HighestRange.Rows)
                    {
                        str_Highest1 = Convert.ToString(dr["Start_Range"]).Substring(0, 1);

                        if (str_Highest1 != "-")
                        {
                            // A highest value of exactly zero never matches, so it always reaches
                            // the TestRange insert.
                            if (Highest_Range != 0.0)
                            {
                                // Inclusive on both ends. For example, 800 against a row from 500
                                // to 1000 matches, and any overlapping row that also contains 800
                                // is passed on as well.
                                if (Highest_Range >= Convert.ToDouble(dr["Start_Range"]) && Highest_Range <= Convert.ToDouble(dr["End_Range"]))
                                {
                                    flag1 = 1;
                                    startValue = 0.0;
                                    endValue = 0.0;
                                    startValue = Convert.ToDouble(dr["Start_Range"]);
                                    endValue = Convert.ToDouble(dr["End_Range"]);
                                    UpdateWinloseRange(startValue, endValue, "Blackjack_Simulator_Highest_Range_10", SimulatorId);
                                }
                            }
                        }
                        str_Highest1 = "";
                    }
                }
                else
                {
                    // The same text is parsed again, which gives the value Highest_Range already
                    // holds.
                    Highest_Range = Convert.ToDouble((itemList[9]).ToString().Replace(",", string.Empty));
                }
                // This section has no row-21 test: any unmatched value, including every negative
                // one, is written to TestRange labelled 'Highest_range'.
                if (flag1 == 0)
                {
                    con.Close();
                    cmd.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@Winlosss,'Highest_range')";
                    cmd.Parameters.Clear();
                    cmd.Parameters.AddWithValue("@Winlosss", Highest_Range.ToString());
                    cmd.Connection = con;
                    con.Open();
                    cmd.ExecuteNonQuery();
                }
            }
            catch (System.Exception)
            {
                throw;
            }
            finally
            {
                con.Close();
            }

            //get the lowest range from the DB and do the needful
            try
            {
                Lowest_Range = 0.0;
                // Parsing happens before the query here as well, so a value that cannot be parsed
                // reaches the caller as an error before the query runs.
                Lowest_Range = Convert.ToDouble((itemList[8]).ToString().Replace(",", string.Empty));
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();
                // Lowest-value rows for this simulator, filled into their own table.
                cmd.CommandText = "SELECT Start_Range,End_Range FROM Blackjack_Simulator_Lowest_Range_10" +
                              " WHERE Simulator_Id = @Simulator_Id";
                cmd.Parameters.Clear();
                cmd.Parameters.AddWithValue("@Simulator_Id", SimulatorId);
                cmd.Connection = con;
                con.Close();
                con.Open();
                da.Fill(dt_LowestRange);

                str_Lowest = Convert.ToString((itemList[8]).ToString().Replace(",", string.Empty)).Substring(0, 1);

                // Only a negative lowest value is matched in the loop, and only against rows whose
                // Start_Range begins with a minus sign. A zero or positive value goes straight to
                // the row-21 test.
                if (str_Lowest == "-")
                {
                    foreach (DataRow dr in dt_LowestRange.Rows)
                    {
                        str_Lowest1 = Convert.ToString(dr["Start_Range"]).Substring(0, 1);

                        if (str_Lowest1 == "-")
                        {
                            // Inclusive bounds. For example, -120 falls in a row from -200 to
                            // -100, which sends (-200, -100) on.
                            if (Lowest_Range >= Convert.ToDouble(dr["Start_Range"].ToString()) && Lowest_Range <= Convert.ToDouble(dr["End_Range"].ToString()))
                            {
                                flag2 = 1;
                                startValue = 0.0;
                                endValue = 0.0;
                                startValue = Convert.ToDouble(dr["Start_Range"].ToString());
                                endValue = Convert.ToDouble(dr["End_Range"].ToString());
                                UpdateWinloseRange(startValue, endValue, "Blackjack_Simulator_Lowest_Range_10", SimulatorId);
                            }
                        }

                        str_Lowest1 = "";
                    }
                }
                else
                {
                }
                // This uses the same reversed-bounds check on row 21 as the win/loss section. For
                // example, a lowest balance of 5 matches if row 21 has Start 10 and End 0. If
                // there are fewer than 22 rows, the section counts nothing.
                if (flag2 == 0)
                {
                    if (Lowest_Range <= Convert.ToDouble((dt_LowestRange.Rows[21]["Start_Range"]).ToString()) && Lowest_Range >= Convert.ToDouble((dt_LowestRange.Rows[21]["End_Range"]).ToString()))
                    {
                        startValue = 0.0;
                        endValue = 0.0;
                        startValue = Convert.ToDouble((dt_LowestRange.Rows[21]["Start_Range"]).ToString());
                        endValue = Convert.ToDouble((dt_LowestRange.Rows[21]["End_Range"]).ToString());
                        UpdateWinloseRange(startValue, endValue, "Blackjack_Simulator_Lowest_Range_10", SimulatorId);
                        flag2 = 1;
                    }

                    if (flag2 == 0)
                    {
                        // A lowest value that no row contains is logged to TestRange labelled
                        // 'Lowest_Range'.
                        con.Close();
                        cmd.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@Winlosss,'Lowest_Range')";
                        cmd.Parameters.Clear();
                        cmd.Parameters.AddWithValue("@Winlosss", Lowest_Range.ToString());
                        cmd.Connection = con;
                        con.Open();
                        cmd.ExecuteNonQuery();
                    }
                }
            }
            catch (IndexOutOfRangeException) { }
            catch
            {
                throw;
            }
            finally
            {
                // The connection is closed on every exit, including the index error that was
                // swallowed.
                con.Close();
            }
        }
        /// <summary>
        /// Runs the same steps as InsertIntoRange_10 against the tables suffixed _11. It reads the
        /// win/loss value from itemList[1], the highest from itemList[9] and the lowest from
        /// itemList[8], and passes matches to UpdateWinloseRange or logs them to TestRange.
        /// </summary>
        public void InsertIntoRange_11(ArrayList itemList, long SetID, Int16 cntGame, string SessionId)
        {
            long SimulatorId;
            SqlCommand cmd = new SqlCommand();
            SqlDataAdapter da = new SqlDataAdapter(cmd);
            StrategyObject objSR = new StrategyObject();
            DataTable dt_WinLoseRange = new DataTable();
            DataTable dt_SimulatorId = new DataTable();
            DataTable dt_HighestRange = new DataTable();
            DataTable dt_LowestRange = new DataTable();
            double startValue, endValue;
            double Highest_Range = 0.0;
            double Lowest_Range = 0.0;
            double Winlosss = 0.0;
            string winValString = "";
            string negativeString = "";
            string str_Highest = "";
            string str_Highest1 = "";
            string str_Lowest = "";
            string str_Lowest1 = "";
            int flag = 0;
            int flag1 = 0;
            int flag2 = 0;
            if (con.State == ConnectionState.Open)
                con.Close();
            con.Open();
            cmd.CommandText = "select  US.Simulator_Id from Blackjack_Simulator_SaveResult SR inner join " +
                "Blackjack_Simulator_UserSettings US on US.Settings_ID = SR.Settings_ID where SR.Save_ID =@Save_ID";
            cmd.Parameters.AddWithValue("@Save_ID", SetID);
            cmd.Connection = con;
            con.Close();
            con.Open();
            da.Fill(dt_SimulatorId);
            // Simulator_Id comes from the first joined row, so a Save_ID without a settings row
            // stops the method before any _11 table is read.
            SimulatorId = Convert.ToInt64(dt_SimulatorId.Rows[0]["Simulator_Id"].ToString());

            //Get the max and min range from the Database for update..
            try
            {
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();
                // Every table name in this method carries the _11 suffix, both in the selects and
                // in the UpdateWinloseRange calls. A changed suffix has to be changed in all of
                // them, or the matches will be sent to another variant's table.
                cmd.CommandText = "SELECT Start_Range,End_Range FROM Blackjack_Simulator_WinLose_Range_11" +
                              " WHERE Simulator_Id = @Simulator_Id";
                cmd.Parameters.Clear();
                cmd.Parameters.AddWithValue("@Simulator_Id", SimulatorId);
                cmd.Connection = con;
                con.Close();
                con.Open();
                da.Fill(dt_WinLoseRange);
                Winlosss = 0.0;
                // Separators are stripped before parsing, so "-2,000" becomes -2000. Text that
                // cannot be parsed is rethrown before any range is compared.
                Winlosss = Convert.ToDouble((itemList[1]).ToString().Replace(",", string.Empty));
                winValString = Convert.ToString((itemList[1]).ToString().Replace(",", string.Empty)).Substring(0, 1);

                // The comparison is split by the first character of the text: negative values are
                // matched against negative-start rows and the rest against the others.
                if (winValString == "-")
                {
                    foreach (DataRow dr in dt_WinLoseRange.Rows)
                    {
                        negativeString = Convert.ToString(dr["Start_Range"]).Substring(0, 1);
                        if (negativeString == "-")
                        {
                            if (Winlosss != 0.0)
                            {
                                if (Winlosss >= Convert.ToDouble(dr["Start_Range"]) && Winlosss <= Convert.ToDouble(dr["End_Range"]))
                                {
                                    flag = 1;
                                    startValue = 0.0;
                                    endValue = 0.0;
                                    startValue = Convert.ToDouble(dr["Start_Range"]);
                                    endValue = Convert.ToDouble(dr["End_Range"]);
                                    UpdateWinloseRange(startValue, endValue, "Blackjack_Simulator_WinLose_Range_11", SimulatorId);
                                }
                            }
                        }
                        negativeString = "";
                    }
                }
                else
                {
                    foreach (DataRow dr in dt_WinLoseRange.Rows)
                    {
                        negativeString = Convert.ToString(dr["Start_Range"]).Substring(0, 1);
                        if (negativeString != "-")
                        {
                            // Inclusive comparison. A value equal to a shared boundary, such as
                            // 500 with rows 0–500 and 500–1000, matches both rows and is passed on
                            // twice.
                            if (Winlosss >= Convert.ToDouble(dr["Start_Range"]) && Winlosss <= Convert.ToDouble(dr["End_Range"]))
                            {
                                flag = 1;
                                startValue = 0.0;
                                endValue = 0.0;
                                startValue = Convert.ToDouble(dr["Start_Range"]);
                                endValue = Convert.ToDouble(dr["End_Range"]);
                                UpdateWinloseRange(startValue, endValue, "Blackjack_Simulator_WinLose_Range_11", SimulatorId);
                            }
                        }
                        negativeString = "";
                    }
                }
                // The fallback uses the 22nd returned row, with Start_Range as the upper bound. If
                // there are fewer rows, the section counts nothing.
                if (flag == 0)
                {
                    if (Winlosss <= Convert.ToDouble((dt_WinLoseRange.Rows[21]["Start_Range"]).ToString()) && Winlosss >= Convert.ToDouble((dt_WinLoseRange.Rows[21]["End_Range"]).ToString()))
                    {
                        startValue = 0.0;
                        endValue = 0.0;
                        startValue = Convert.ToDouble((dt_WinLoseRange.Rows[21]["Start_Range"]).ToString());
                        endValue = Convert.ToDouble(dt_WinLoseRange.Rows[21]["End_Range"]);
                        UpdateWinloseRange(startValue, endValue, "Blackjack_Simulator_WinLose_Range_11", SimulatorId);
                        flag = 1;
                    }
                    if (flag == 0)
                    {
                        // The win/loss value is logged here only when neither the loop nor row 21
                        // contained it.
                        con.Close();
                        cmd.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@Winlosss,'Winlose_Range')";
                        cmd.Parameters.Clear();
                        cmd.Parameters.AddWithValue("@Winlosss", Winlosss.ToString());
                        cmd.Connection = con;
                        con.Open();
                        cmd.ExecuteNonQuery();
                    }
                }
            }
            catch (IndexOutOfRangeException) { }
            catch (System.Exception)
            {
                throw;
            }
            finally
            {
                con.Close();
            }

            //get the highest range from the DB and do the needful
            try
            {
                Highest_Range = 0.0;
                // Parsed before the query, so text that cannot be parsed aborts the method before
                // the _11 highest table is read.
                Highest_Range = Convert.ToDouble((itemList[9]).ToString().Replace(",", string.Empty));

                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();
                cmd.CommandText = "SELECT Start_Range,End_Range FROM Blackjack_Simulator_Highest_Range_11" +
                              " WHERE Simulator_Id = @Simulator_Id";
                cmd.Parameters.Clear();
                cmd.Parameters.AddWithValue("@Simulator_Id", SimulatorId);
                cmd.Connection = con;
                con.Close();
                con.Open();
                da.Fill(dt_HighestRange);
                str_Highest = Convert.ToString((itemList[9]).ToString().Replace(",", string.Empty)).Substring(0, 1);

                // Negative highest values skip matching and always reach the TestRange insert,
                // because this section has no row-21 test.
                if (str_Highest != "-")
                {
                    foreach (DataRow dr in dt_HighestRange.Rows)
                    {
                        str_Highest1 = Convert.ToString(dr["Start_Range"]).Substring(0, 1);

                        if (str_Highest1 != "-")
                        {
                            // A zero highest value is excluded from matching and is logged to
                            // TestRange.
                            if (Highest_Range != 0.0)
                            {
                                if (Highest_Range >= Convert.ToDouble(dr["Start_Range"]) && Highest_Range <= Convert.ToDouble(dr["End_Range"]))
                                {
                                    flag1 = 1;
                                    startValue = 0.0;
                                    endValue = 0.0;
                                    startValue = Convert.ToDouble(dr["Start_Range"]);
                                    endValue = Convert.ToDouble(dr["End_Range"]);
                                    UpdateWinloseRange(startValue, endValue, "Blackjack_Simulator_Highest_Range_11", SimulatorId);

                                }
                            }
                        }
                        str_Highest1 = "";
                    }
                }
                else
                {
                    Highest_Range = Convert.ToDouble((itemList[9]).ToString().Replace(",", string.Empty));
                }
                // Logged labelled 'Highest_range' whenever no row matched.
                if (flag1 == 0)
                {
                    con.Close();
                    cmd.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@Winlosss,'Highest_range')";
                    cmd.Parameters.Clear();
                    cmd.Parameters.AddWithValue("@Winlosss", Highest_Range.ToString());
                    cmd.Connection = con;
                    con.Open();
                    cmd.ExecuteNonQuery();
                }
            }
            catch (System.Exception)
            {
                throw;
            }
            finally
            {
                con.Close();
            }

            //get the lowest range from the DB and do the needful
            try
            {
                Lowest_Range = 0.0;
                // The lowest value comes from itemList[8], parsed with its commas removed.
                Lowest_Range = Convert.ToDouble((itemList[8]).ToString().Replace(",", string.Empty));
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();
                cmd.CommandText = "SELECT Start_Range,End_Range FROM Blackjack_Simulator_Lowest_Range_11" +
                              " WHERE Simulator_Id = @Simulator_Id";
                cmd.Parameters.Clear();
                cmd.Parameters.AddWithValue("@Simulator_Id", SimulatorId);
                cmd.Connection = con;
                con.Close();
                con.Open();
                da.Fill(dt_LowestRange);

                str_Lowest = Convert.ToString((itemList[8]).ToString().Replace(",", string.Empty)).Substring(0, 1);

                // Only negative lowest values are matched in this loop. Others rely entirely on
                // the row-21 test below.
                if (str_Lowest == "-")
                {
                    foreach (DataRow dr in dt_LowestRange.Rows)
                    {
                        str_Lowest1 = Convert.ToString(dr["Start_Range"]).Substring(0, 1);

                        if (str_Lowest1 == "-")
                        {
                            // Both bounds inclusive, against negative-start rows only.
                            if (Lowest_Range >= Convert.ToDouble(dr["Start_Range"].ToString()) && Lowest_Range <= Convert.ToDouble(dr["End_Range"].ToString()))
                            {
                                flag2 = 1;
                                startValue = 0.0;
                                endValue = 0.0;
                                startValue = Convert.ToDouble(dr["Start_Range"].ToString());
                                endValue = Convert.ToDouble(dr["End_Range"].ToString());
                                UpdateWinloseRange(startValue, endValue, "Blackjack_Simulator_Lowest_Range_11", SimulatorId);
                            }
                        }

                        str_Lowest1 = "";
                    }
                }
                else
                {
                }
                // A positive lowest value can only match here. For example, 50 matches when row 21
                // has Start 100 and End 0, and (100, 0) are passed on.
                if (flag2 == 0)
                {
                    if (Lowest_Range <= Convert.ToDouble((dt_LowestRange.Rows[21]["Start_Range"]).ToString()) && Lowest_Range >= Convert.ToDouble((dt_LowestRange.Rows[21]["End_Range"]).ToString()))
                    {
                        startValue = 0.0;
                        endValue = 0.0;
                        startValue = Convert.ToDouble((dt_LowestRange.Rows[21]["Start_Range"]).ToString());
                        endValue = Convert.ToDouble((dt_LowestRange.Rows[21]["End_Range"]).ToString());
                        UpdateWinloseRange(startValue, endValue, "Blackjack_Simulator_Lowest_Range_11", SimulatorId);
                        flag2 = 1;
                    }

                    if (flag2 == 0)
                    {
                        // Reached only when neither the loop nor row 21 contained the lowest
                        // value.
                        con.Close();
                        cmd.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@Winlosss,'Lowest_Range')";
                        cmd.Parameters.Clear();
                        cmd.Parameters.AddWithValue("@Winlosss", Lowest_Range.ToString());
                        cmd.Connection = con;
                        con.Open();
                        cmd.ExecuteNonQuery();
                    }
                }
            }
            catch (IndexOutOfRangeException) { }
            catch
            {
                throw;
            }
            finally
            {
                // Closing in finally covers the normal, swallowed and rethrown exits alike.
                con.Close();
            }
        }
        /// <summary>
        /// Runs the same three sections as InsertIntoRange_10 against the tables suffixed _12,
        /// using the same itemList positions and the same TestRange labels.
        /// </summary>
        public void InsertIntoRange_12(ArrayList itemList, long SetID, Int16 cntGame, string SessionId)
        {
            long SimulatorId;
            SqlCommand cmd = new SqlCommand();
            SqlDataAdapter da = new SqlDataAdapter(cmd);
            StrategyObject objSR = new StrategyObject();
            DataTable dt_WinLoseRange = new DataTable();
            DataTable dt_SimulatorId = new DataTable();
            DataTable dt_HighestRange = new DataTable();
            DataTable dt_LowestRange = new DataTable();
            double startValue, endValue;
            double Highest_Range = 0.0;
            double Lowest_Range = 0.0;
            double Winlosss = 0.0;
            string winValString = "";
            string negativeString = "";
            string str_Highest = "";
            string str_Highest1 = "";
            string str_Lowest = "";
            string str_Lowest1 = "";
            int flag = 0;
            int flag1 = 0;
            int flag2 = 0;
            if (con.State == ConnectionState.Open)
                con.Close();
            con.Open();
            cmd.CommandText = "select  US.Simulator_Id from Blackjack_Simulator_SaveResult SR inner join " +
                "Blackjack_Simulator_UserSettings US on US.Settings_ID = SR.Settings_ID where SR.Save_ID =@Save_ID";
            cmd.Parameters.AddWithValue("@Save_ID", SetID);
            cmd.Connection = con;
            con.Close();
            con.Open();
            da.Fill(dt_SimulatorId);
            // The _12 sections all use this Simulator_Id, taken from the first joined row.
            SimulatorId = Convert.ToInt64(dt_SimulatorId.Rows[0]["Simulator_Id"].ToString());

            //Get the max and min range from the Database for update..
            try
            {
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();
                cmd.CommandText = "SELECT Start_Range,End_Range FROM Blackjack_Simulator_WinLose_Range_12" +
                              " WHERE Simulator_Id = @Simulator_Id";
                cmd.Parameters.Clear();
                cmd.Parameters.AddWithValue("@Simulator_Id", SimulatorId);
                cmd.Connection = con;
                con.Close();
                con.Open();
                da.Fill(dt_WinLoseRange);
                Winlosss = 0.0;
                // Current-culture parse of the comma-stripped win/loss text. Failures reach the
                // caller and skip the later sections.
                Winlosss = Convert.ToDouble((itemList[1]).ToString().Replace(",", string.Empty));
                winValString = Convert.ToString((itemList[1]).ToString().Replace(",", string.Empty)).Substring(0, 1);

                // Branches on the first character of the text, as in the other variants.
                if (winValString == "-")
                {
                    foreach (DataRow dr in dt_WinLoseRange.Rows)
                    {
                        negativeString = Convert.ToString(dr["Start_Range"]).Substring(0, 1);
                        if (negativeString == "-")
                        {
                            if (Winlosss != 0.0)
                            {
                                if (Winlosss >= Convert.ToDouble(dr["Start_Range"]) && Winlosss <= Convert.ToDouble(dr["End_Range"]))
                                {
                                    flag = 1;
                                    startValue = 0.0;
                                    endValue = 0.0;
                                    startValue = Convert.ToDouble(dr["Start_Range"]);
                                    endValue = Convert.ToDouble(dr["End_Range"]);
                                    UpdateWinloseRange(startValue, endValue, "Blackjack_Simulator_WinLose_Range_12", SimulatorId);
                                }
                            }
                        }
                        negativeString = "";
                    }
                }
                else
                {
                    foreach (DataRow dr in dt_WinLoseRange.Rows)
                    {
                        negativeString = Convert.ToString(dr["Start_Range"]).Substring(0, 1);
                        if (negativeString != "-")
                        {
                            // Every non-negative-start row that contains the value is sent to
                            // UpdateWinloseRange with the _12 table name.
                            if (Winlosss >= Convert.ToDouble(dr["Start_Range"]) && Winlosss <= Convert.ToDouble(dr["End_Range"]))
                            {
                                flag = 1;
                                startValue = 0.0;
                                endValue = 0.0;
                                startValue = Convert.ToDouble(dr["Start_Range"]);
                                endValue = Convert.ToDouble(dr["End_Range"]);
                                UpdateWinloseRange(startValue, endValue, "Blackjack_Simulator_WinLose_Range_12", SimulatorId);
                            }
                        }
                        negativeString = "";
                    }
                }
                // The fallback uses the 22nd returned row, with Start_Range as the upper bound.
                // With fewer rows, the section counts nothing.
                if (flag == 0)
                {
                    // Reversed bounds on the 22nd row. For example, 3000 matches when Start is
                    // 4000 and End is 2500.
                    if (Winlosss <= Convert.ToDouble((dt_WinLoseRange.Rows[21]["Start_Range"]).ToString()) && Winlosss >= Convert.ToDouble((dt_WinLoseRange.Rows[21]["End_Range"]).ToString()))
                    {
                        startValue = 0.0;
                        endValue = 0.0;
                        startValue = Convert.ToDouble((dt_WinLoseRange.Rows[21]["Start_Range"]).ToString());
                        endValue = Convert.ToDouble(dt_WinLoseRange.Rows[21]["End_Range"]);
                        UpdateWinloseRange(startValue, endValue, "Blackjack_Simulator_WinLose_Range_12", SimulatorId);
                        flag = 1;
                    }
                    if (flag == 0)
                    {
                        con.Close();
                        cmd.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@Winlosss,'Winlose_Range')";
                        cmd.Parameters.Clear();
                        cmd.Parameters.AddWithValue("@Winlosss", Winlosss.ToString());
                        cmd.Connection = con;
                        con.Open();
                        cmd.ExecuteNonQuery();
                    }
                }
            }
            catch (IndexOutOfRangeException) { }
            catch (System.Exception)
            {
                throw;
            }
            finally
            {
                con.Close();
            }

            //get the highest range from the DB and do the needful
            try
            {
                Highest_Range = 0.0;
                Highest_Range = Convert.ToDouble((itemList[9]).ToString().Replace(",", string.Empty));

                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();
                cmd.CommandText = "SELECT Start_Range,End_Range FROM Blackjack_Simulator_Highest_Range_12" +
                              " WHERE Simulator_Id = @Simulator_Id";
                cmd.Parameters.Clear();
                cmd.Parameters.AddWithValue("@Simulator_Id", SimulatorId);
                cmd.Connection = con;
                con.Close();
                con.Open();
                da.Fill(dt_HighestRange);
                str_Highest = Convert.ToString((itemList[9]).ToString().Replace(",", string.Empty)).Substring(0, 1);

                // Only non-negative, non-zero highest values can match a row. All others are
                // logged.
                if (str_Highest != "-")
                {
                    foreach (DataRow dr in dt_HighestRange.Rows)
                    {
                        str_Highest1 = Convert.ToString(dr["Start_Range"]).Substring(0, 1);

                        if (str_Highest1 != "-")
                        {
                            if (Highest_Range != 0.0)
                            {
                                if (Highest_Range >= Convert.ToDouble(dr["Start_Range"]) && Highest_Range <= Convert.ToDouble(dr["End_Range"]))
                                {
                                    flag1 = 1;
                                    startValue = 0.0;
                                    endValue = 0.0;
                                    startValue = Convert.ToDouble(dr["Start_Range"]);
                                    endValue = Convert.ToDouble(dr["End_Range"]);
                                    UpdateWinloseRange(startValue, endValue, "Blackjack_Simulator_Highest_Range_12", SimulatorId);

                                }
                            }
                        }
                        str_Highest1 = "";
                    }
                }
                else
                {
                    Highest_Range = Convert.ToDouble((itemList[9]).ToString().Replace(",", string.Empty));
                }
                // No row-21 test for highest values, so an unmatched value goes straight to
                // TestRange.
                if (flag1 == 0)
                {
                    con.Close();
                    cmd.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@Winlosss,'Highest_range')";
                    cmd.Parameters.Clear();
                    cmd.Parameters.AddWithValue("@Winlosss", Highest_Range.ToString());
                    cmd.Connection = con;
                    con.Open();
                    cmd.ExecuteNonQuery();
                }
            }
            catch (System.Exception)
            {
                throw;
            }
            finally
            {
                con.Close();
            }

            //get the lowest range from the DB and do the needful
            try
            {
                Lowest_Range = 0.0;
                Lowest_Range = Convert.ToDouble((itemList[8]).ToString().Replace(",", string.Empty));
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();
                cmd.CommandText = "SELECT Start_Range,End_Range FROM Blackjack_Simulator_Lowest_Range_12" +
                              " WHERE Simulator_Id = @Simulator_Id";
                cmd.Parameters.Clear();
                cmd.Parameters.AddWithValue("@Simulator_Id", SimulatorId);
                cmd.Connection = con;
                con.Close();
                con.Open();
                da.Fill(dt_LowestRange);

                str_Lowest = Convert.ToString((itemList[8]).ToString().Replace(",", string.Empty)).Substring(0, 1);

                // Negative lowest values are compared with negative-start rows, and the others
                // wait for the row-21 test.
                if (str_Lowest == "-")
                {
                    foreach (DataRow dr in dt_LowestRange.Rows)
                    {
                        str_Lowest1 = Convert.ToString(dr["Start_Range"]).Substring(0, 1);

                        if (str_Lowest1 == "-")
                        {
                            if (Lowest_Range >= Convert.ToDouble(dr["Start_Range"].ToString()) && Lowest_Range <= Convert.ToDouble(dr["End_Range"].ToString()))
                            {
                                flag2 = 1;
                                startValue = 0.0;
                                endValue = 0.0;
                                startValue = Convert.ToDouble(dr["Start_Range"].ToString());
                                endValue = Convert.ToDouble(dr["End_Range"].ToString());
                                UpdateWinloseRange(startValue, endValue, "Blackjack_Simulator_Lowest_Range_12", SimulatorId);
                            }
                        }

                        str_Lowest1 = "";
                    }
                }
                else
                {
                }
                if (flag2 == 0)
                {
                    // Uses the same reversed-bounds test on row 21 as the win/loss section.
                    if (Lowest_Range <= Convert.ToDouble((dt_LowestRange.Rows[21]["Start_Range"]).ToString()) && Lowest_Range >= Convert.ToDouble((dt_LowestRange.Rows[21]["End_Range"]).ToString()))
                    {
                        startValue = 0.0;
                        endValue = 0.0;
                        startValue = Convert.ToDouble((dt_LowestRange.Rows[21]["Start_Range"]).ToString());
                        endValue = Convert.ToDouble((dt_LowestRange.Rows[21]["End_Range"]).ToString());
                        UpdateWinloseRange(startValue, endValue, "Blackjack_Simulator_Lowest_Range_12", SimulatorId);
                        flag2 = 1;
                    }

                    if (flag2 == 0)
                    {
                        // Logged labelled 'Lowest_Range' only when nothing, row 21 included,
                        // contained the value.
                        con.Close();
                        cmd.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@Winlosss,'Lowest_Range')";
                        cmd.Parameters.Clear();
                        cmd.Parameters.AddWithValue("@Winlosss", Lowest_Range.ToString());
                        cmd.Connection = con;
                        con.Open();
                        cmd.ExecuteNonQuery();
                    }
                }
            }
            catch (IndexOutOfRangeException) { }
            catch
            {
                throw;
            }
            finally
            {
                con.Close();
            }
        }
    }
}
