/*
 * Sorts one saved simulator result into stored brackets for three bracket sets, _7, _8 and _9, one
 * InsertIntoRange method per set. Each method first maps the saved result to its Simulator_Id
 * through the settings table. It then runs three sections in turn for the win/loss,
 * highest-balance and lowest-balance values. Each section loads that simulator's bracket rows,
 * calls UpdateWinloseRange with the bounds of each bracket whose sign group and inclusive bounds
 * hold the value, and writes the value to TestRange with a section label when none does. All three
 * methods use the class's shared con connection, reopen it before each query and close it in every
 * section's finally block.
 */
using System;
using System.Collections;
using System.Linq;
using DataLayer;
using System.Data.SqlClient;
using System.Data;

namespace BusinessLayer
{
    public partial class SaveGameResultLogic
    {
        /// <summary>
        /// Finds the win/loss, highest-balance and lowest-balance brackets of one saved result in
        /// the _7 bracket tables and passes each matched bracket to UpdateWinloseRange. itemList[1]
        /// holds the win/loss, itemList[8] the lowest balance and itemList[9] the highest balance,
        /// as text that may contain thousands separators. The three sections run one after another,
        /// each in its own try block; an exception in one section reaches the caller.
        /// </summary>
        public void InsertIntoRange_7(ArrayList itemList, Int64 SetID, Int16 cntGame, string SessionId)
        {
            Int64 Simulator_Id;
            // The adapter wraps this command, so each later change to cmd.CommandText and its
            // parameters changes what ad.Fill runs. The same command object also carries the
            // TestRange inserts.
            SqlCommand cmd = new SqlCommand();
            SqlDataAdapter ad = new SqlDataAdapter(cmd);
            StrategyObject strObj = new StrategyObject();
            DataTable dtWinloseRange = new DataTable();
            DataTable dtTableId = new DataTable();
            DataTable dtHighest_Range = new DataTable();
            DataTable dtLowest_Range = new DataTable();
            double startrange, endrange;
            double Highest_Range = 0, Lowest_Range = 0, WinLossColumn = 0.00;
            string WinLossColumnSign = "", TableIdRangesign = "", datasign = "", Highest_Rangesign = "", Lowest_Rangesign = "";
            int flag = 0, flag1 = 0, flag2 = 0;
            // con is the class-level connection. Closing it first keeps Open from throwing if an
            // earlier call left it open.
            con.Close();
            con.Open();
            // Joins the saved result to its settings row to reach the simulator. Only the first
            // returned row is read below.
            cmd.CommandText = "select  US.Simulator_Id from Blackjack_Simulator_SaveResult SR inner join Blackjack_Simulator_UserSettings US on US.Settings_ID = SR.Settings_ID where SR.Save_ID = @SetID";
            cmd.Parameters.Clear();
            cmd.Parameters.AddWithValue("@SetID", SetID);
            cmd.Connection = con;
            con.Close();
            con.Open();
            ad.Fill(dtTableId);

            // This lookup sits outside every try block. If the saved result has no settings row,
            // Rows[0] throws before any bracket is read and the error reaches the caller. Going
            // through ToString turns a NULL Simulator_Id into an empty string, which
            // Convert.ToInt64 rejects.
            Simulator_Id = Convert.ToInt64(dtTableId.Rows[0]["Simulator_Id"].ToString());
            try
            {
                #region Winlose Range
                if (con.State == System.Data.ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();
                // Loads every win/loss bracket of this simulator from the _7 table in the order
                // the server returns them, which the row-21 fallback below relies on.
                cmd.CommandText = "SELECT Start_Range,End_Range FROM Blackjack_Simulator_WinLose_Range_7 WHERE Simulator_Id = @Simulator_Id";
                cmd.Parameters.Clear();
                cmd.Parameters.AddWithValue("@Simulator_Id", Simulator_Id);
                cmd.Connection = con;
                con.Close();
                con.Open();
                ad.Fill(dtWinloseRange);

                WinLossColumn = 0;
                // Commas are stripped before parsing, so "-1,250.50" becomes -1250.5. A blank or
                // non-numeric value throws here, and the catch hands the error on to the caller.
                WinLossColumn = Convert.ToDouble(itemList[1].ToString().Replace(",", string.Empty));
                // The sign is taken from the first character of the text, not from the parsed
                // number. "0" and "0.00" therefore count as non-negative. An empty string throws
                // on Substring, and the error reaches the caller.
                WinLossColumnSign = itemList[1].ToString().Replace(",", string.Empty).Substring(0, 1);

                // A negative value is tested only against brackets whose Start_Range text begins
                // with "-", and a non-negative value only against the rest. Example: -1250.5 with
                // a bracket from -2000 to -1000 passes both bound checks, so
                // UpdateWinloseRange(-2000, -1000, ...) is called.
                if (WinLossColumnSign == "-")
                {
                    // The loop does not stop at a match. Every bracket holding the value is passed
                    // on, so with inclusive bounds a value on a shared edge, such as -1000 in both
                    // -2000..-1000 and -1000..-500, triggers two updates.
                    foreach (DataRow dr in dtWinloseRange.Rows)
                    {
                        // Convert.ToString gives an empty string for a NULL Start_Range. Substring
                        // then throws ArgumentOutOfRangeException, which is not swallowed and
                        // reaches the caller.
                        datasign = Convert.ToString(dr["Start_Range"]).Substring(0, 1);
                        if (datasign == "-")
                        {
                            // Text such as "-0" starts with "-" but parses to zero. It skips every
                            // negative bracket here and moves on to the fallback.
                            if (WinLossColumn != 0)
                            {
                                if (WinLossColumn >= Convert.ToDouble(dr["Start_Range"]) && WinLossColumn <= Convert.ToDouble(dr["End_Range"]))
                                {
                                    flag = 1;
                                    startrange = 0;
                                    endrange = 0;
                                    startrange = Convert.ToDouble(dr["Start_Range"]);
                                    endrange = Convert.ToDouble(dr["End_Range"]);

                                    UpdateWinloseRange(startrange, endrange, "Blackjack_Simulator_WinLose_Range_7", Simulator_Id);
                                }
                            }
                        }
                        datasign = "";

                    }
                }
                else
                {
                    // Non-negative branch: zero is tested like any other value, so 0 lands in a
                    // bracket that starts at 0 if there is one.
                    foreach (DataRow dr in dtWinloseRange.Rows)
                    {
                        datasign = Convert.ToString(dr["Start_Range"]).Substring(0, 1);
                        if (datasign != "-")
                        {
                            if (WinLossColumn >= Convert.ToDouble(dr["Start_Range"]) && WinLossColumn <= Convert.ToDouble(dr["End_Range"]))
                            {
                                flag = 1;
                                startrange = 0;
                                endrange = 0;
                                startrange = Convert.ToDouble(dr["Start_Range"]);
                                endrange = Convert.ToDouble(dr["End_Range"]);

                                UpdateWinloseRange(startrange, endrange, "Blackjack_Simulator_WinLose_Range_7", Simulator_Id);
                            }
                        }
                        datasign = "";
                    }
                }
                // Reached only when no bracket of the matching sign group held the value.
                if (flag == 0)
                {
                    // Row 21, the 22nd row in query order, is compared with the bounds reversed:
                    // the value must be at most Start_Range and at least End_Range. That fits a
                    // bracket stored with Start_Range above End_Range, which the ordinary test
                    // above can never match. The query has no ORDER BY, so which row comes 22nd
                    // depends on the order SQL Server returns. With fewer than 22 rows this
                    // throws and the section counts nothing.
                    if (WinLossColumn <= Convert.ToDouble(dtWinloseRange.Rows[21]["Start_Range"].ToString()) && WinLossColumn >= Convert.ToDouble(dtWinloseRange.Rows[21]["End_Range"].ToString()))
                    {
                        startrange = 0; endrange = 0;
                        startrange = Convert.ToDouble(dtWinloseRange.Rows[21]["Start_Range"].ToString());
                        endrange = Convert.ToDouble(dtWinloseRange.Rows[21]["End_Range"]);
                        UpdateWinloseRange(startrange, endrange, "Blackjack_Simulator_WinLose_Range_7", Simulator_Id);
                        flag = 1;
                    }
                    // Still unmatched after the fallback: instead of going to a bracket, the value
                    // is recorded in TestRange under the label Winlose_Range.
                    if (flag == 0)
                    {
                        con.Close();
                        cmd.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@Winlosss,'Winlose_Range')";
                        cmd.Parameters.Clear();
                        // The value goes in as the text from double.ToString, so -1250.5 is stored
                        // as a string, not as a number.
                        cmd.Parameters.AddWithValue("@Winlosss", WinLossColumn.ToString());
                        cmd.Connection = con;
                        con.Open();
                        cmd.ExecuteNonQuery();
                    }
                }
                #endregion
            }
            catch (IndexOutOfRangeException) { }
            catch (Exception ex)
            {
                // Every other exception, including parse and SQL errors, is rethrown unchanged.
                // Only IndexOutOfRangeException, such as the one from a missing row 21, is
                // swallowed, after which the method goes on to the highest-balance section.
                throw;
            }
            finally
            {
                // Runs on success, on the swallowed exception and on a rethrow alike, so the next
                // section always starts from a closed connection.
                con.Close();
            }
            try
            {
                #region Highest_Range
                Highest_Range = 0;
                // itemList[9] is parsed before the bracket query, so a blank or non-numeric
                // highest balance throws before this section reads the database, and the error
                // reaches the caller.
                Highest_Range = Convert.ToDouble(itemList[9].ToString().Replace(",", string.Empty));
                if (con.State == System.Data.ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();
                // Highest-balance brackets for this simulator from the _7 table.
                cmd.CommandText = "SELECT Start_Range,End_Range FROM Blackjack_Simulator_Highest_Range_7 WHERE Simulator_Id = @Simulator_Id";
                cmd.Parameters.Clear();
                cmd.Parameters.AddWithValue("@Simulator_Id", Simulator_Id);
                cmd.Connection = con;
                con.Close();
                con.Open();
                ad.Fill(dtHighest_Range);

                Highest_Rangesign = itemList[9].ToString().Replace(",", string.Empty).Substring(0, 1);
                // Only a non-negative highest balance is matched, and only against brackets whose
                // Start_Range does not begin with "-". This section has no row-21 fallback, so a
                // negative highest balance always ends in TestRange. Example: "3,400" becomes 3400
                // and matches a bracket from 3000 to 3999.
                if (Highest_Rangesign != "-")
                {
                    foreach (DataRow dr in dtHighest_Range.Rows)
                    {
                        datasign = Convert.ToString(dr["Start_Range"]).Substring(0, 1);
                        if (datasign != "-")
                        {
                            // A highest balance of exactly 0 is never matched here and is written
                            // to TestRange below.
                            if (Highest_Range != 0)
                            {
                                if (Highest_Range >= Convert.ToDouble(dr["Start_Range"]) && Highest_Range <= Convert.ToDouble(dr["End_Range"]))
                                {
                                    flag1 = 1;
                                    startrange = 0;
                                    endrange = 0;
                                    startrange = Convert.ToDouble(dr["Start_Range"]);
                                    endrange = Convert.ToDouble(dr["End_Range"]);

                                    UpdateWinloseRange(startrange, endrange, "Blackjack_Simulator_Highest_Range_7", Simulator_Id);
                                }
                            }
                        }

                        datasign = "";
                    }
                }
                else
                {
                    // Parses itemList[9] again to the same number it already holds and leaves
                    // flag1 at 0.
                    Highest_Range = Convert.ToDouble(itemList[9].ToString().Replace(",", string.Empty));
                }
                // No bracket matched: the value is logged in TestRange under the label
                // Highest_range, spelled with a lowercase r unlike the other two labels.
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
                #endregion
            }
            catch (Exception ex)
            {
                // This section has no separate IndexOutOfRangeException catch. Any error here is
                // rethrown, the finally closes the connection, and the lowest-balance section does
                // not run.
                throw;
            }
            finally
            {
                con.Close();
            }
            try
            {
                #region Lowest_Range
                Lowest_Range = 0;
                // itemList[8] holds the lowest balance. It is parsed before the query, so text
                // that cannot be parsed throws before the read.
                Lowest_Range = Convert.ToDouble(itemList[8].ToString().Replace(",", string.Empty));


                if (con.State == System.Data.ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();
                // Lowest-balance brackets for this simulator from the _7 table.
                cmd.CommandText = "SELECT Start_Range,End_Range FROM Blackjack_Simulator_Lowest_Range_7 WHERE Simulator_Id = @Simulator_Id";
                cmd.Parameters.Clear();
                cmd.Parameters.AddWithValue("@Simulator_Id", Simulator_Id);
                cmd.Connection = con;
                con.Close();
                con.Open();
                ad.Fill(dtLowest_Range);

                Lowest_Rangesign = itemList[8].ToString().Replace(",", string.Empty).Substring(0, 1);
                // Mirrors the highest section: only a negative lowest balance is tested in this
                // loop, and only against brackets whose Start_Range begins with "-". Example:
                // "-75" falls in a bracket from -100 to -50, which is then passed to
                // UpdateWinloseRange.
                if (Lowest_Rangesign == "-")
                {
                    foreach (DataRow dr in dtLowest_Range.Rows)
                    {

                        datasign = Convert.ToString(dr["Start_Range"]).Substring(0, 1);
                        if (datasign == "-")
                        {
                            // Bounds are read through ToString() before conversion. A NULL
                            // End_Range becomes an empty string and throws, and the error reaches
                            // the caller.
                            if (Lowest_Range >= Convert.ToDouble(dr["Start_Range"].ToString()) && Lowest_Range <= Convert.ToDouble(dr["End_Range"].ToString()))
                            {
                                flag2 = 1;
                                startrange = 0;
                                endrange = 0;
                                startrange = Convert.ToDouble(dr["Start_Range"].ToString());
                                endrange = Convert.ToDouble(dr["End_Range"].ToString());

                                UpdateWinloseRange(startrange, endrange, "Blackjack_Simulator_Lowest_Range_7", Simulator_Id);
                            }
                        }
                        datasign = "";
                    }
                }
                else
                {
                }
                // A non-negative lowest balance always reaches this point, because the empty else
                // above tests it against no bracket. Example: "250" skips the loop and matches
                // only if row 21 has a Start_Range of at least 250 and an End_Range of at most
                // 250.
                if (flag2 == 0)
                {
                    // As in the win/loss section, the 22nd row is tested with reversed bounds: the
                    // value must be at most Start_Range and at least End_Range. With fewer than 22
                    // rows this throws and the section counts nothing.
                    if (Lowest_Range <= Convert.ToDouble(dtLowest_Range.Rows[21]["Start_Range"].ToString()) && Lowest_Range >= Convert.ToDouble(dtLowest_Range.Rows[21]["End_Range"].ToString()))
                    {
                        startrange = 0; endrange = 0;
                        startrange = Convert.ToDouble(dtLowest_Range.Rows[21]["Start_Range"].ToString());
                        endrange = Convert.ToDouble(dtLowest_Range.Rows[21]["End_Range"].ToString());
                        UpdateWinloseRange(startrange, endrange, "Blackjack_Simulator_Lowest_Range_7", Simulator_Id);
                        flag2 = 1;
                    }
                    if (flag2 == 0)
                    {
                        con.Close();
                        cmd.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@Winlosss,'Lowest_Range')";
                        cmd.Parameters.Clear();
                        cmd.Parameters.AddWithValue("@Winlosss", Lowest_Range.ToString());
                        cmd.Connection = con;
                        con.Open();
                        cmd.ExecuteNonQuery();
                    }
                }
                #endregion
            }
            catch (IndexOutOfRangeException) { }
            catch
            {
                // As in the win/loss section, only IndexOutOfRangeException is swallowed and the
                // bare catch rethrows everything else.
                throw;
            }
            finally
            {
                // Leaves the shared connection closed when the method returns or throws from this
                // section.
                con.Close();
            }

        }
        /// <summary>
        /// Same steps, guards and fallbacks as InsertIntoRange_7, reading and passing the
        /// WinLose_Range_8, Highest_Range_8 and Lowest_Range_8 tables. The TestRange labels match
        /// those of the _7 method, so a TestRange row does not show which set it came from.
        /// </summary>
        public void InsertIntoRange_8(ArrayList itemList, Int64 SetID, Int16 cntGame, string SessionId)
        {
            Int64 Simulator_Id;
            SqlCommand cmd = new SqlCommand();
            // The adapter runs whatever cmd holds when Fill is called, so the command text must be
            // set before each Fill.
            SqlDataAdapter ad = new SqlDataAdapter(cmd);
            StrategyObject strObj = new StrategyObject();
            DataTable dtWinloseRange = new DataTable();
            DataTable dtTableId = new DataTable();
            DataTable dtHighest_Range = new DataTable();
            DataTable dtLowest_Range = new DataTable();
            double startrange, endrange;
            double Highest_Range = 0, Lowest_Range = 0, WinLossColumn = 0.00;
            string WinLossColumnSign = "", TableIdRangesign = "", datasign = "", Highest_Rangesign = "", Lowest_Rangesign = "";
            int flag = 0, flag1 = 0, flag2 = 0;
            // Close before Open so a connection left open by an earlier call does not make Open
            // throw.
            con.Close();
            con.Open();
            cmd.CommandText = "select  US.Simulator_Id from Blackjack_Simulator_SaveResult SR inner join Blackjack_Simulator_UserSettings US on US.Settings_ID = SR.Settings_ID where SR.Save_ID = @SetID";
            cmd.Parameters.Clear();
            cmd.Parameters.AddWithValue("@SetID", SetID);
            cmd.Connection = con;
            con.Close();
            con.Open();
            ad.Fill(dtTableId);

            // Outside any try block: a saved result with no settings row throws here, and the
            // caller gets the error before any _8 bracket is read.
            Simulator_Id = Convert.ToInt64(dtTableId.Rows[0]["Simulator_Id"].ToString());
            try
            {
                #region Winlose Range
                if (con.State == System.Data.ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();
                // The row order returned here decides which bracket the row-21 fallback below
                // tests.
                cmd.CommandText = "SELECT Start_Range,End_Range FROM Blackjack_Simulator_WinLose_Range_8 WHERE Simulator_Id = @Simulator_Id";
                cmd.Parameters.Clear();
                cmd.Parameters.AddWithValue("@Simulator_Id", Simulator_Id);
                cmd.Connection = con;
                con.Close();
                con.Open();
                ad.Fill(dtWinloseRange);

                WinLossColumn = 0;
                // Example: "1,000" loses its comma and parses to 1000, and its first character "1"
                // puts it in the non-negative branch.
                WinLossColumn = Convert.ToDouble(itemList[1].ToString().Replace(",", string.Empty));
                WinLossColumnSign = itemList[1].ToString().Replace(",", string.Empty).Substring(0, 1);

                // The text's first character picks the bracket group: negative values meet only
                // brackets whose Start_Range starts with "-".
                if (WinLossColumnSign == "-")
                {
                    // Each bracket that holds the value gets its own UpdateWinloseRange call,
                    // since the loop does not break.
                    foreach (DataRow dr in dtWinloseRange.Rows)
                    {
                        // A NULL Start_Range converts to an empty string and Substring throws,
                        // which the caller receives.
                        datasign = Convert.ToString(dr["Start_Range"]).Substring(0, 1);
                        if (datasign == "-")
                        {
                            // A value such as "-0.00" parses to zero and skips this group, moving
                            // on to the fallback.
                            if (WinLossColumn != 0)
                            {
                                if (WinLossColumn >= Convert.ToDouble(dr["Start_Range"]) && WinLossColumn <= Convert.ToDouble(dr["End_Range"]))
                                {
                                    flag = 1;
                                    startrange = 0;
                                    endrange = 0;
                                    startrange = Convert.ToDouble(dr["Start_Range"]);
                                    endrange = Convert.ToDouble(dr["End_Range"]);

                                    UpdateWinloseRange(startrange, endrange, "Blackjack_Simulator_WinLose_Range_8", Simulator_Id);
                                }
                            }
                        }
                        datasign = "";

                    }
                }
                else
                {
                    // Zero and positive values are tested here, against brackets whose Start_Range
                    // does not begin with "-".
                    foreach (DataRow dr in dtWinloseRange.Rows)
                    {
                        datasign = Convert.ToString(dr["Start_Range"]).Substring(0, 1);
                        if (datasign != "-")
                        {
                            if (WinLossColumn >= Convert.ToDouble(dr["Start_Range"]) && WinLossColumn <= Convert.ToDouble(dr["End_Range"]))
                            {
                                flag = 1;
                                startrange = 0;
                                endrange = 0;
                                startrange = Convert.ToDouble(dr["Start_Range"]);
                                endrange = Convert.ToDouble(dr["End_Range"]);

                                UpdateWinloseRange(startrange, endrange, "Blackjack_Simulator_WinLose_Range_8", Simulator_Id);
                            }
                        }
                        datasign = "";
                    }
                }
                // Only when no bracket in the value's sign group matched.
                if (flag == 0)
                {
                    // The row-21 reversed-bounds fallback needs at least 22 rows in
                    // Blackjack_Simulator_WinLose_Range_8 for this simulator. Otherwise this
                    // throws and the section counts nothing.
                    if (WinLossColumn <= Convert.ToDouble(dtWinloseRange.Rows[21]["Start_Range"].ToString()) && WinLossColumn >= Convert.ToDouble(dtWinloseRange.Rows[21]["End_Range"].ToString()))
                    {
                        startrange = 0; endrange = 0;
                        startrange = Convert.ToDouble(dtWinloseRange.Rows[21]["Start_Range"].ToString());
                        endrange = Convert.ToDouble(dtWinloseRange.Rows[21]["End_Range"]);
                        UpdateWinloseRange(startrange, endrange, "Blackjack_Simulator_WinLose_Range_8", Simulator_Id);
                        flag = 1;
                    }
                    // After both the loop and the fallback miss, the value is stored in TestRange
                    // with the label Winlose_Range.
                    if (flag == 0)
                    {
                        con.Close();
                        cmd.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@Winlosss,'Winlose_Range')";
                        cmd.Parameters.Clear();
                        cmd.Parameters.AddWithValue("@Winlosss", WinLossColumn.ToString());
                        cmd.Connection = con;
                        con.Open();
                        cmd.ExecuteNonQuery();
                    }
                }
                #endregion
            }
            catch (IndexOutOfRangeException) { }
            catch (Exception ex)
            {
                // Rethrows everything except the swallowed IndexOutOfRangeException, so only a
                // short bracket table lets the method go on to the next section.
                throw;
            }
            finally
            {
                // Each section closes the shared connection however it ends.
                con.Close();
            }
            try
            {
                #region Highest_Range
                Highest_Range = 0;
                // Parsing comes before the query, so a bad itemList[9] throws before this section
                // touches the _8 table.
                Highest_Range = Convert.ToDouble(itemList[9].ToString().Replace(",", string.Empty));
                if (con.State == System.Data.ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();
                // Highest-balance brackets for this simulator from the _8 table.
                cmd.CommandText = "SELECT Start_Range,End_Range FROM Blackjack_Simulator_Highest_Range_8 WHERE Simulator_Id = @Simulator_Id";
                cmd.Parameters.Clear();
                cmd.Parameters.AddWithValue("@Simulator_Id", Simulator_Id);
                cmd.Connection = con;
                con.Close();
                con.Open();
                ad.Fill(dtHighest_Range);

                Highest_Rangesign = itemList[9].ToString().Replace(",", string.Empty).Substring(0, 1);
                // A negative highest balance skips matching entirely and, with no fallback in this
                // section, always goes to TestRange.
                if (Highest_Rangesign != "-")
                {
                    foreach (DataRow dr in dtHighest_Range.Rows)
                    {
                        datasign = Convert.ToString(dr["Start_Range"]).Substring(0, 1);
                        if (datasign != "-")
                        {
                            // A highest balance of 0 is never placed in a bracket and ends in
                            // TestRange.
                            if (Highest_Range != 0)
                            {
                                if (Highest_Range >= Convert.ToDouble(dr["Start_Range"]) && Highest_Range <= Convert.ToDouble(dr["End_Range"]))
                                {
                                    flag1 = 1;
                                    startrange = 0;
                                    endrange = 0;
                                    startrange = Convert.ToDouble(dr["Start_Range"]);
                                    endrange = Convert.ToDouble(dr["End_Range"]);

                                    UpdateWinloseRange(startrange, endrange, "Blackjack_Simulator_Highest_Range_8", Simulator_Id);
                                }
                            }
                        }

                        datasign = "";
                    }
                }
                else
                {
                    // Same parse as at the top of the section, so the value does not change.
                    Highest_Range = Convert.ToDouble(itemList[9].ToString().Replace(",", string.Empty));
                }
                // Unmatched highest balance is logged in TestRange under the label Highest_range.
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
                #endregion
            }
            catch (Exception ex)
            {
                // Any error here ends the method after the finally, so the lowest-balance section
                // is skipped.
                throw;
            }
            finally
            {
                con.Close();
            }
            try
            {
                #region Lowest_Range
                Lowest_Range = 0;
                // itemList[8] is the lowest balance, stripped of commas and parsed before the
                // query.
                Lowest_Range = Convert.ToDouble(itemList[8].ToString().Replace(",", string.Empty));


                if (con.State == System.Data.ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();
                // Lowest-balance brackets for this simulator from the _8 table.
                cmd.CommandText = "SELECT Start_Range,End_Range FROM Blackjack_Simulator_Lowest_Range_8 WHERE Simulator_Id = @Simulator_Id";
                cmd.Parameters.Clear();
                cmd.Parameters.AddWithValue("@Simulator_Id", Simulator_Id);
                cmd.Connection = con;
                con.Close();
                con.Open();
                ad.Fill(dtLowest_Range);

                Lowest_Rangesign = itemList[8].ToString().Replace(",", string.Empty).Substring(0, 1);
                // Only a negative lowest balance is matched in this loop, against brackets whose
                // Start_Range begins with "-". A non-negative one goes straight to the fallback.
                if (Lowest_Rangesign == "-")
                {
                    foreach (DataRow dr in dtLowest_Range.Rows)
                    {

                        datasign = Convert.ToString(dr["Start_Range"]).Substring(0, 1);
                        if (datasign == "-")
                        {
                            // Reading through ToString means a NULL End_Range becomes an empty
                            // string and the conversion throws.
                            if (Lowest_Range >= Convert.ToDouble(dr["Start_Range"].ToString()) && Lowest_Range <= Convert.ToDouble(dr["End_Range"].ToString()))
                            {
                                flag2 = 1;
                                startrange = 0;
                                endrange = 0;
                                startrange = Convert.ToDouble(dr["Start_Range"].ToString());
                                endrange = Convert.ToDouble(dr["End_Range"].ToString());

                                UpdateWinloseRange(startrange, endrange, "Blackjack_Simulator_Lowest_Range_8", Simulator_Id);
                            }
                        }
                        datasign = "";
                    }
                }
                else
                {
                }
                // Any non-negative lowest balance reaches this point untested, along with any
                // negative one that no bracket held.
                if (flag2 == 0)
                {
                    // The fallback reads row 21 with reversed bounds and needs at least 22 _8
                    // lowest-balance rows. With fewer, it throws and the catch below swallows the
                    // error.
                    if (Lowest_Range <= Convert.ToDouble(dtLowest_Range.Rows[21]["Start_Range"].ToString()) && Lowest_Range >= Convert.ToDouble(dtLowest_Range.Rows[21]["End_Range"].ToString()))
                    {
                        startrange = 0; endrange = 0;
                        startrange = Convert.ToDouble(dtLowest_Range.Rows[21]["Start_Range"].ToString());
                        endrange = Convert.ToDouble(dtLowest_Range.Rows[21]["End_Range"].ToString());
                        UpdateWinloseRange(startrange, endrange, "Blackjack_Simulator_Lowest_Range_8", Simulator_Id);
                        flag2 = 1;
                    }
                    if (flag2 == 0)
                    {
                        // Still unmatched: the value goes to TestRange under the label
                        // Lowest_Range.
                        con.Close();
                        cmd.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@Winlosss,'Lowest_Range')";
                        cmd.Parameters.Clear();
                        cmd.Parameters.AddWithValue("@Winlosss", Lowest_Range.ToString());
                        cmd.Connection = con;
                        con.Open();
                        cmd.ExecuteNonQuery();
                    }
                }
                #endregion
            }
            catch (IndexOutOfRangeException) { }
            catch
            {
                // Only IndexOutOfRangeException was swallowed above, and every other error is
                // rethrown here.
                throw;
            }
            finally
            {
                // Leaves the shared connection closed before the method returns or the error
                // propagates.
                con.Close();
            }

        }
        /// <summary>
        /// Same steps, guards and fallbacks as InsertIntoRange_7, reading and passing the
        /// WinLose_Range_9, Highest_Range_9 and Lowest_Range_9 tables, with the same TestRange
        /// labels.
        /// </summary>
        public void InsertIntoRange_9(ArrayList itemList, Int64 SetID, Int16 cntGame, string SessionId)
        {
            Int64 Simulator_Id;
            SqlCommand cmd = new SqlCommand();
            // Fill runs whatever SQL and parameters cmd holds at the time, since the adapter is
            // built on it.
            SqlDataAdapter ad = new SqlDataAdapter(cmd);
            StrategyObject strObj = new StrategyObject();
            DataTable dtWinloseRange = new DataTable();
            DataTable dtTableId = new DataTable();
            DataTable dtHighest_Range = new DataTable();
            DataTable dtLowest_Range = new DataTable();
            double startrange, endrange;
            double Highest_Range = 0, Lowest_Range = 0, WinLossColumn = 0.00;
            string WinLossColumnSign = "", TableIdRangesign = "", datasign = "", Highest_Rangesign = "", Lowest_Rangesign = "";
            int flag = 0, flag1 = 0, flag2 = 0;
            // Closing first lets Open succeed even if the shared connection was left open.
            con.Close();
            con.Open();
            cmd.CommandText = "select  US.Simulator_Id from Blackjack_Simulator_SaveResult SR inner join Blackjack_Simulator_UserSettings US on US.Settings_ID = SR.Settings_ID where SR.Save_ID = @SetID";
            cmd.Parameters.Clear();
            cmd.Parameters.AddWithValue("@SetID", SetID);
            cmd.Connection = con;
            con.Close();
            con.Open();
            ad.Fill(dtTableId);

            // A missing settings row throws here, outside the sections' try blocks, and the caller
            // gets the error.
            Simulator_Id = Convert.ToInt64(dtTableId.Rows[0]["Simulator_Id"].ToString());
            try
            {
                #region Winlose Range
                if (con.State == System.Data.ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();
                // Win/loss brackets for this simulator from the _9 table, in server order.
                cmd.CommandText = "SELECT Start_Range,End_Range FROM Blackjack_Simulator_WinLose_Range_9 WHERE Simulator_Id = @Simulator_Id";
                cmd.Parameters.Clear();
                cmd.Parameters.AddWithValue("@Simulator_Id", Simulator_Id);
                cmd.Connection = con;
                con.Close();
                con.Open();
                ad.Fill(dtWinloseRange);

                WinLossColumn = 0;
                WinLossColumn = Convert.ToDouble(itemList[1].ToString().Replace(",", string.Empty));
                // The sign comes from the comma-stripped text, so "-3,000" gives "-" and the value
                // -3000.
                WinLossColumnSign = itemList[1].ToString().Replace(",", string.Empty).Substring(0, 1);

                // Negative values are tested only against brackets starting with "-", and the
                // others only against the remaining brackets.
                if (WinLossColumnSign == "-")
                {
                    // Every bracket that holds the value is passed to UpdateWinloseRange, not just
                    // the first.
                    foreach (DataRow dr in dtWinloseRange.Rows)
                    {
                        // A NULL Start_Range makes Substring throw on the empty string, and the
                        // caller receives the error.
                        datasign = Convert.ToString(dr["Start_Range"]).Substring(0, 1);
                        if (datasign == "-")
                        {
                            // A negative-looking text that parses to zero skips this group and
                            // falls to the fallback.
                            if (WinLossColumn != 0)
                            {
                                if (WinLossColumn >= Convert.ToDouble(dr["Start_Range"]) && WinLossColumn <= Convert.ToDouble(dr["End_Range"]))
                                {
                                    flag = 1;
                                    startrange = 0;
                                    endrange = 0;
                                    startrange = Convert.ToDouble(dr["Start_Range"]);
                                    endrange = Convert.ToDouble(dr["End_Range"]);

                                    UpdateWinloseRange(startrange, endrange, "Blackjack_Simulator_WinLose_Range_9", Simulator_Id);
                                }
                            }
                        }
                        datasign = "";

                    }
                }
                else
                {
                    // Non-negative values, zero included, are compared with the inclusive bounds
                    // of each non-negative bracket.
                    foreach (DataRow dr in dtWinloseRange.Rows)
                    {
                        datasign = Convert.ToString(dr["Start_Range"]).Substring(0, 1);
                        if (datasign != "-")
                        {
                            if (WinLossColumn >= Convert.ToDouble(dr["Start_Range"]) && WinLossColumn <= Convert.ToDouble(dr["End_Range"]))
                            {
                                flag = 1;
                                startrange = 0;
                                endrange = 0;
                                startrange = Convert.ToDouble(dr["Start_Range"]);
                                endrange = Convert.ToDouble(dr["End_Range"]);

                                UpdateWinloseRange(startrange, endrange, "Blackjack_Simulator_WinLose_Range_9", Simulator_Id);
                            }
                        }
                        datasign = "";
                    }
                }
                // Only when neither loop branch found a bracket for the value.
                if (flag == 0)
                {
                    // The row-21 reversed-bounds fallback needs at least 22 rows in
                    // Blackjack_Simulator_WinLose_Range_9 for this simulator. Otherwise this
                    // throws and the section counts nothing.
                    if (WinLossColumn <= Convert.ToDouble(dtWinloseRange.Rows[21]["Start_Range"].ToString()) && WinLossColumn >= Convert.ToDouble(dtWinloseRange.Rows[21]["End_Range"].ToString()))
                    {
                        startrange = 0; endrange = 0;
                        startrange = Convert.ToDouble(dtWinloseRange.Rows[21]["Start_Range"].ToString());
                        endrange = Convert.ToDouble(dtWinloseRange.Rows[21]["End_Range"]);
                        UpdateWinloseRange(startrange, endrange, "Blackjack_Simulator_WinLose_Range_9", Simulator_Id);
                        flag = 1;
                    }
                    // No bracket and no fallback match: the value is written to TestRange under
                    // the label Winlose_Range.
                    if (flag == 0)
                    {
                        con.Close();
                        cmd.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@Winlosss,'Winlose_Range')";
                        cmd.Parameters.Clear();
                        cmd.Parameters.AddWithValue("@Winlosss", WinLossColumn.ToString());
                        cmd.Connection = con;
                        con.Open();
                        cmd.ExecuteNonQuery();
                    }
                }
                #endregion
            }
            catch (IndexOutOfRangeException) { }
            catch (Exception ex)
            {
                // Only the swallowed IndexOutOfRangeException lets the method continue after a
                // failure, and every other exception is rethrown.
                throw;
            }
            finally
            {
                // The shared connection is closed however the section ended.
                con.Close();
            }
            try
            {
                #region Highest_Range
                Highest_Range = 0;
                // Parsed before the query, so bad highest-balance text throws before the _9 table
                // is read.
                Highest_Range = Convert.ToDouble(itemList[9].ToString().Replace(",", string.Empty));
                if (con.State == System.Data.ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();
                // Highest-balance brackets for this simulator from the _9 table.
                cmd.CommandText = "SELECT Start_Range,End_Range FROM Blackjack_Simulator_Highest_Range_9 WHERE Simulator_Id = @Simulator_Id";
                cmd.Parameters.Clear();
                cmd.Parameters.AddWithValue("@Simulator_Id", Simulator_Id);
                cmd.Connection = con;
                con.Close();
                con.Open();
                ad.Fill(dtHighest_Range);

                Highest_Rangesign = itemList[9].ToString().Replace(",", string.Empty).Substring(0, 1);
                // Matching happens only for a non-negative highest balance. This section has no
                // row-21 fallback, so a negative value always reaches TestRange.
                if (Highest_Rangesign != "-")
                {
                    foreach (DataRow dr in dtHighest_Range.Rows)
                    {
                        datasign = Convert.ToString(dr["Start_Range"]).Substring(0, 1);
                        if (datasign != "-")
                        {
                            // Zero is never placed in a bracket and is logged instead.
                            if (Highest_Range != 0)
                            {
                                if (Highest_Range >= Convert.ToDouble(dr["Start_Range"]) && Highest_Range <= Convert.ToDouble(dr["End_Range"]))
                                {
                                    flag1 = 1;
                                    startrange = 0;
                                    endrange = 0;
                                    startrange = Convert.ToDouble(dr["Start_Range"]);
                                    endrange = Convert.ToDouble(dr["End_Range"]);

                                    UpdateWinloseRange(startrange, endrange, "Blackjack_Simulator_Highest_Range_9", Simulator_Id);
                                }
                            }
                        }

                        datasign = "";
                    }
                }
                else
                {
                    // Repeats the parse above, and the value stays the same.
                    Highest_Range = Convert.ToDouble(itemList[9].ToString().Replace(",", string.Empty));
                }
                // Unmatched highest balance is recorded in TestRange under the label
                // Highest_range.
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
                #endregion
            }
            catch (Exception ex)
            {
                // Every error is rethrown here, and the lowest-balance section then never runs.
                throw;
            }
            finally
            {
                con.Close();
            }
            try
            {
                #region Lowest_Range
                Lowest_Range = 0;
                // Lowest balance from itemList[8], parsed before the query.
                Lowest_Range = Convert.ToDouble(itemList[8].ToString().Replace(",", string.Empty));


                if (con.State == System.Data.ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();
                // Lowest-balance brackets for this simulator from the _9 table.
                cmd.CommandText = "SELECT Start_Range,End_Range FROM Blackjack_Simulator_Lowest_Range_9 WHERE Simulator_Id = @Simulator_Id";
                cmd.Parameters.Clear();
                cmd.Parameters.AddWithValue("@Simulator_Id", Simulator_Id);
                cmd.Connection = con;
                con.Close();
                con.Open();
                ad.Fill(dtLowest_Range);

                Lowest_Rangesign = itemList[8].ToString().Replace(",", string.Empty).Substring(0, 1);
                // Only a negative lowest balance is tested in this loop, and only against brackets
                // whose Start_Range starts with "-".
                if (Lowest_Rangesign == "-")
                {
                    foreach (DataRow dr in dtLowest_Range.Rows)
                    {

                        datasign = Convert.ToString(dr["Start_Range"]).Substring(0, 1);
                        if (datasign == "-")
                        {
                            // A NULL bound turns into an empty string through ToString and the
                            // conversion throws to the caller.
                            if (Lowest_Range >= Convert.ToDouble(dr["Start_Range"].ToString()) && Lowest_Range <= Convert.ToDouble(dr["End_Range"].ToString()))
                            {
                                flag2 = 1;
                                startrange = 0;
                                endrange = 0;
                                startrange = Convert.ToDouble(dr["Start_Range"].ToString());
                                endrange = Convert.ToDouble(dr["End_Range"].ToString());

                                UpdateWinloseRange(startrange, endrange, "Blackjack_Simulator_Lowest_Range_9", Simulator_Id);
                            }
                        }
                        datasign = "";
                    }
                }
                else
                {
                }
                // A non-negative lowest balance always arrives here, since the empty else tests no
                // bracket for it.
                if (flag2 == 0)
                {
                    // Row 21 is compared with reversed bounds, so the value must lie between
                    // End_Range and Start_Range. A table with fewer than 22 rows throws here, and
                    // the catch below swallows the error.
                    if (Lowest_Range <= Convert.ToDouble(dtLowest_Range.Rows[21]["Start_Range"].ToString()) && Lowest_Range >= Convert.ToDouble(dtLowest_Range.Rows[21]["End_Range"].ToString()))
                    {
                        startrange = 0; endrange = 0;
                        startrange = Convert.ToDouble(dtLowest_Range.Rows[21]["Start_Range"].ToString());
                        endrange = Convert.ToDouble(dtLowest_Range.Rows[21]["End_Range"].ToString());
                        UpdateWinloseRange(startrange, endrange, "Blackjack_Simulator_Lowest_Range_9", Simulator_Id);
                        flag2 = 1;
                    }
                    // After both the loop and row 21 miss, the value is stored in TestRange under
                    // the label Lowest_Range.
                    if (flag2 == 0)
                    {
                        con.Close();
                        cmd.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@Winlosss,'Lowest_Range')";
                        cmd.Parameters.Clear();
                        cmd.Parameters.AddWithValue("@Winlosss", Lowest_Range.ToString());
                        cmd.Connection = con;
                        con.Open();
                        cmd.ExecuteNonQuery();
                    }
                }
                #endregion
            }
            catch (IndexOutOfRangeException) { }
            catch
            {
                // Rethrows every error except the IndexOutOfRangeException swallowed above.
                throw;
            }
            finally
            {
                // The connection ends closed whether the method returns normally or throws.
                con.Close();
            }

        }

    }
}
