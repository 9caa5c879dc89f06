/*
 * Counts saved blackjack simulation results into per-simulator band tables, and reads band and
 * round data back. Each InsertIntoRange method looks up the simulator for a save ID. It then
 * converts three formatted figures from the result list to numbers and compares each one with band
 * rows, choosing the rows by the sign of the figure and of each band's Start_Range.
 * UpdateWinloseRange then adds one to Count_Range for each band that holds the figure, and a
 * figure that fits no band is written to TestRange instead. Every method uses the class's con
 * connection and closes it before opening it again, because opening an already open SqlConnection
 * throws. The getters and Fetch_CroundsBySaveId return stored-procedure results as DataTables.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using DataLayer;
using System.Collections;


namespace BusinessLayer
{
    public partial class SaveGameResultLogic
    {
        #region InsertIntoRange
        /// <summary>
        /// Records one saved simulation result into the "_19" range tables. It first resolves
        /// Simulator_Id from SetID, then runs three independent sections: win/loss, highest bank
        /// and lowest bank. Each section has its own try/finally, and a failure in one reaches the
        /// caller. itemList[1] is the net profit, itemList[9] the highest bank and itemList[8]
        /// the lowest bank, all as formatted text that may contain thousands separators. A value
        /// that matches no band is written to TestRange instead of raising a counter. cntGame,
        /// SessionId and objsq are not read here.
        /// </summary>
        public void InsertIntoRange_19(ArrayList itemList, long SetID, Int16 cntGame, String SessionId)
        {

                // Simulator_id is taken from the save's user settings, and it keys every band
                // SELECT and every count update below.
                long Simulator_id;
                // com serves every query in this method. Parameters added to it are never removed,
                // so each later command also carries @Save_ID and any values added before it.
                SqlCommand com = new SqlCommand();
                // da was built on com, so each da.Fill runs whatever CommandText com holds at that
                // moment. That is why CommandText is set just before each Fill.
                SqlDataAdapter da = new SqlDataAdapter(com);
                StrategyObject objsq = new StrategyObject();
                // The band tables each receive one SELECT of Start_Range and End_Range rows. They
                // are only read after filling, and changes to counts go through
                // UpdateWinloseRange.
                DataTable win_bands = new DataTable();
                DataTable sim_Id = new DataTable();
                DataTable highest_bands = new DataTable();
                DataTable lowest_bands = new DataTable();

            double start_range, end_range;
            double highest_rangevalue = 0;
            double lowest_rangevalue = 0;
            double win_rangevalue = 0;

            string Net_Profit = "";
            string startvalue = "";
            string highestvalue = "";
            string lowestvalue = "";
            string HRvalue = "";
            string LRvalue = "";

            int win = 0;
            int highest = 0;
            int lowest = 0;
            // SqlConnection.Open throws on an already open connection, so con is closed first if
            // an earlier call left it open.
            if (con.State == ConnectionState.Open)
                con.Close();
            con.Open();
            // Joins the saved result to its user settings to find which simulator's bands apply to
            // this save.
            com.CommandText = "select  US.Simulator_Id from Blackjack_Simulator_SaveResult SR inner join Blackjack_Simulator_UserSettings US on US.Settings_ID = SR.Settings_ID where SR.Save_ID = @Save_ID";
            com.Parameters.AddWithValue("@Save_ID", SetID);
            com.Connection = con;
            // After the close and reopen con is open, and da.Fill leaves an open connection open
            // rather than closing it afterwards.
            con.Close();
            con.Open();
            // This lookup runs outside every try. An error here, such as Rows[0] throwing when
            // SetID has no saved result, reaches the caller before any band is counted.
            da.Fill(sim_Id);
            // If the join returns several rows, only the first row's Simulator_Id is used.
            Simulator_id = Convert.ToInt64(sim_Id.Rows[0]["Simulator_Id"].ToString());
            // This parameter is added once and serves all three band SELECTs below, since they
            // reuse com.
            com.Parameters.AddWithValue("@Simulator_Id", Simulator_id);
            #region PlayerWinLoss_Range_Insert .....
            try
            {

                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();
                // The rows are kept in the order the database returns them. The index-21 fallback
                // below depends on that order.
                com.CommandText = "SELECT Start_Range,End_Range FROM Blackjack_Simulator_WinLose_Range_19 WHERE Simulator_Id = @Simulator_Id";
                com.Connection = con;
                con.Close();
                con.Open();
                da.Fill(win_bands);
                win_rangevalue = 0;
                win_rangevalue = Convert.ToDouble(itemList[1].ToString().Replace(",",string.Empty));
                // Substring(0, 1) throws on an empty string. The catch then hands the error on to
                // the caller.
                Net_Profit = itemList[1].ToString().Replace(",", string.Empty).Substring(0, 1);

                // The first character of the profit text decides which bands are tried. A leading
                // "-" checks only rows whose Start_Range text begins with "-". For example, -1250
                // matches a band of -2000 to -1000, and both bounds are inclusive.
                if (Net_Profit == "-")
                {
                    foreach (DataRow row in win_bands.Rows)
                    {
                        // The band's sign is read from its text form, not its numeric value, so
                        // Start_Range must render as at least one character.
                        startvalue = Convert.ToString(row["Start_Range"]).Substring(0, 1);
                        if (startvalue == "-")
                        {
                            // The text began with "-", so this guard only drops a value that
                            // parsed to zero, such as "-0".
                            if(win_rangevalue != 0)
                            if (win_rangevalue >= Convert.ToDouble(row["Start_Range"]) && win_rangevalue <= Convert.ToDouble(row["End_Range"]))
                            {
                                win = 1;

                                start_range = 0;
                                end_range = 0;
                                start_range = Convert.ToDouble(row["Start_Range"]);
                                end_range = Convert.ToDouble(row["End_Range"]);
                                // UpdateWinloseRange returns with con open. That is why the
                                // TestRange insert below closes con before opening it.
                                UpdateWinloseRange(start_range, end_range, "Blackjack_Simulator_WinLose_Range_19", Simulator_id);
                            }

                        }
                        startvalue = "";
                    }
                }
                else
                {
                        // A zero or positive profit is compared only with bands whose Start_Range
                        // text does not begin with "-". This branch has no zero guard, so a profit
                        // of 0 can count here.
                        foreach (DataRow row in win_bands.Rows)
                        {
                            startvalue = Convert.ToString(row["Start_Range"]).Substring(0, 1);
                            if (startvalue != "-")
                            {
                                // For example, 300 fits both a band of 0 to 500 and a band of 300
                                // to 600, and both counts rise.
                                if (win_rangevalue >= Convert.ToDouble(row["Start_Range"]) && win_rangevalue <= Convert.ToDouble(row["End_Range"]))
                                {
                                    win = 1;

                                    start_range = 0;
                                    end_range = 0;
                                    start_range = Convert.ToDouble(row["Start_Range"]);
                                    end_range = Convert.ToDouble(row["End_Range"]);
                                    UpdateWinloseRange(start_range, end_range, "Blackjack_Simulator_WinLose_Range_19", Simulator_id);

                                }

                            }
                            startvalue = "";
                        }
                }

                // win is 1 once any band has been counted, so the fallback and the TestRange
                // record run only for a value that no band matched.
                if (win == 0)
                {
                    // This is the fallback when no band matched. It uses the row at index 21, the
                    // 22nd row returned, and compares with the bounds reversed, so it matches only
                    // when End_Range <= value <= Start_Range. For example, with Start_Range 5000
                    // and End_Range 1000, a value of 3000 matches. If fewer than 22 rows come
                    // back, the index throws and the section counts nothing.
                    if (win_rangevalue <= Convert.ToDouble(win_bands.Rows[21]["Start_Range"].ToString()) && win_rangevalue >= Convert.ToDouble(win_bands.Rows[21]["End_Range"].ToString()))
                    {
                        start_range = 0;
                        end_range = 0;
                        start_range = Convert.ToDouble(win_bands.Rows[21]["Start_Range"].ToString());
                        end_range = Convert.ToDouble(win_bands.Rows[21]["End_Range"]);
                        UpdateWinloseRange(start_range, end_range, "Blackjack_Simulator_WinLose_Range_19", Simulator_id);
                        win = 1;
                    }
                    if (win == 0)
                    {
                        // con may be open from the SELECT, so it is closed first and Open does not
                        // throw.
                        con.Close();
                        // The unmatched value is saved as text with the label 'Winlose_Range'. No
                        // band count changes for it.
                        com.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@WinValue,'Winlose_Range')";
                        com.Parameters.AddWithValue("@WinValue", win_rangevalue.ToString());
                        com.Connection = con;
                        con.Open();
                        com.ExecuteNonQuery();
                    }
                }

            }
            catch (IndexOutOfRangeException) { }
            catch (Exception Ex)
            {
                // Any other error here, such as a failed parse or an empty profit string, leaves
                // the method at this point, so the highest and lowest sections never run.
                throw;
            }
            finally
            {
                // This close runs on every exit, including the discarded row-index error, so the
                // highest section starts from a closed connection.
                con.Close();
            }
            #endregion

            #region PlayerHighestRange_Insert .....
            try
            {
                highest_rangevalue = 0;
                // The value is parsed before the range SELECT. A value that cannot be parsed ends
                // the method with its error, before the SELECT runs.
                highest_rangevalue = Convert.ToDouble(itemList[9].ToString().Replace(",", string.Empty));
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();
                com.CommandText = "SELECT Start_Range,End_Range FROM Blackjack_Simulator_Highest_Range_19 WHERE Simulator_Id = @Simulator_Id";
                com.Connection = con;
                con.Close();
                con.Open();
                da.Fill(highest_bands);
                HRvalue = itemList[9].ToString().Replace(",", string.Empty).Substring(0, 1);

                // Only a highest bank without a leading "-" is compared with bands. A negative one
                // goes straight to TestRange, because the else branch only parses the same text
                // again.
                if (HRvalue != "-")
                {
                    foreach (DataRow row in highest_bands.Rows)
                    {
                        highestvalue = Convert.ToString(row["Start_Range"]).Substring(0, 1);
                        if (highestvalue != "-")
                        {
                            // With the sign check above, this guard means a highest bank of
                            // exactly 0 is never counted and always goes to TestRange.
                            if(highest_rangevalue != 0)
                            if (highest_rangevalue >= Convert.ToDouble(row["Start_Range"]) && highest_rangevalue <= Convert.ToDouble(row["End_Range"]))
                            {

                                highest = 1;

                                start_range = 0;
                                end_range = 0;
                                start_range = Convert.ToDouble(row["Start_Range"]);
                                end_range = Convert.ToDouble(row["End_Range"]);
                                UpdateWinloseRange(start_range, end_range, "Blackjack_Simulator_Highest_Range_19", Simulator_id);

                            }

                        }
                        highestvalue = "";
                    }
                }
                else
                {
                    // This parses the same text that was parsed above, so the value stays the
                    // same.
                    highest_rangevalue = Convert.ToDouble(itemList[9].ToString().Replace(",", string.Empty));
                }

                #region Insert into Highest_Range_ID
                // Unlike the other two sections, an unmatched highest bank goes straight to
                // TestRange without trying row 21.
                if (highest == 0)
                {
                    con.Close();
                    com.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@HighestValue,'Highest_range')";
                    com.Parameters.AddWithValue("@HighestValue", highest_rangevalue.ToString());
                    com.Connection = con;
                    con.Open();
                    com.ExecuteNonQuery();
                }
                #endregion
            }
            catch (Exception Ex)
            {
                // This section has no IndexOutOfRangeException handler, so any error here reaches
                // the caller and the lowest section is skipped.
                throw;
            }
            finally
            {
                con.Close();
            }
            #endregion

            #region PlayerLowestRange_Insert...
            try
            {

                lowest_rangevalue = 0;
                // itemList[8] is read as the lowest bank. Commas are removed the same way as for
                // the other figures.
                lowest_rangevalue = Convert.ToDouble(itemList[8].ToString().Replace(",", string.Empty));
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();
                com.CommandText = "SELECT Start_Range,End_Range FROM Blackjack_Simulator_Lowest_Range_19 WHERE Simulator_Id = @Simulator_Id";
                com.Connection = con;
                con.Close();
                con.Open();
                da.Fill(lowest_bands);
                LRvalue = itemList[8].ToString().Replace(",", string.Empty).Substring(0, 1);
                // Only a lowest bank whose text starts with "-" is compared in the loop, against
                // bands whose Start_Range text also begins with "-". A zero or positive lowest
                // bank goes straight to the row-21 check.
                if (LRvalue == "-")
                {
                    foreach (DataRow row in lowest_bands.Rows)
                    {
                        lowestvalue = Convert.ToString(row["Start_Range"]).Substring(0, 1);
                        if (lowestvalue == "-")
                        {
                            // This comparison has no zero guard, unlike the other two sections.
                            // For example, "-3,500" becomes -3500 and fits a band of -4000 to
                            // -3000.
                            if (lowest_rangevalue >= Convert.ToDouble(row["Start_Range"].ToString()) && lowest_rangevalue <= Convert.ToDouble(row["End_Range"].ToString()))
                            {
                                lowest = 1;
                                start_range = 0;
                                end_range = 0;
                                start_range = Convert.ToDouble(row["Start_Range"].ToString());
                                end_range = Convert.ToDouble(row["End_Range"].ToString());
                                UpdateWinloseRange(start_range, end_range, "Blackjack_Simulator_Lowest_Range_19", Simulator_id);

                            }
                        }
                        lowestvalue = "";
                    }
                }

                #region Insert into Lowest_Range_ID
                // This uses the same index-21 check with reversed bounds as the win/loss section.
                // For example, a lowest bank of 250 counts only if row 21 has Start_Range at least
                // 250 and End_Range at most 250.
                if (lowest == 0)
                {
                    if (lowest_rangevalue <= Convert.ToDouble(lowest_bands.Rows[21]["Start_Range"].ToString()) && lowest_rangevalue >= Convert.ToDouble(lowest_bands.Rows[21]["End_Range"].ToString()))
                    {
                        start_range = 0;
                        end_range = 0;
                        start_range = Convert.ToDouble(lowest_bands.Rows[21]["Start_Range"].ToString());
                        end_range = Convert.ToDouble(lowest_bands.Rows[21]["End_Range"].ToString());
                        UpdateWinloseRange(start_range, end_range, "Blackjack_Simulator_Lowest_Range_19", Simulator_id);
                        lowest = 1;
                    }
                    if (lowest == 0)
                    {
                        // con is still open from the SELECT, so it is closed before Open.
                        con.Close();
                        // The unmatched value is saved as text with the label 'Lowest_Range'. A
                        // table with fewer than 22 rows never reaches this insert, because the
                        // index above throws first and the catch discards the error.
                        com.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@LowestValue,'Lowest_Range')";
                        com.Parameters.AddWithValue("@LowestValue", lowest_rangevalue.ToString());
                        com.Connection = con;
                        con.Open();
                        com.ExecuteNonQuery();
                    }
                }
                #endregion

            }
            catch (IndexOutOfRangeException) { }
            catch (Exception Ex)
            {
                throw;
            }
            finally
            {
                con.Close();
            }
            #endregion

        }
        /// <summary>
        /// Runs the same steps as InsertIntoRange_19 against the "_20" tables. It resolves
        /// Simulator_Id from SetID, counts the net profit, highest bank and lowest bank into their
        /// _20 band tables, and writes unmatched values to TestRange. Each of the three methods
        /// holds its own copy of these matching rules.
        /// </summary>
        public void InsertIntoRange_20(ArrayList itemList, long SetID, Int16 cntGame, String SessionId)
        {

                long Simulator_id;
                // As in the _19 method, com accumulates every parameter added here, and da.Fill
                // runs whatever com's CommandText is at the time.
                SqlCommand com = new SqlCommand();
                SqlDataAdapter da = new SqlDataAdapter(com);
                StrategyObject objsq = new StrategyObject();
                DataTable win_bands = new DataTable();
                DataTable sim_Id = new DataTable();
                DataTable highest_bands = new DataTable();
                DataTable lowest_bands = new DataTable();

            double start_range, end_range;
            double highest_rangevalue = 0;
            double lowest_rangevalue = 0;
            double win_rangevalue = 0;

            string Net_Profit = "";
            string startvalue = "";
            string highestvalue = "";
            string lowestvalue = "";
            string HRvalue = "";
            string LRvalue = "";

            int win = 0;
            int highest = 0;
            int lowest = 0;
            if (con.State == ConnectionState.Open)
                con.Close();
            con.Open();
            com.CommandText = "select  US.Simulator_Id from Blackjack_Simulator_SaveResult SR inner join Blackjack_Simulator_UserSettings US on US.Settings_ID = SR.Settings_ID where SR.Save_ID = @Save_ID";
            com.Parameters.AddWithValue("@Save_ID", SetID);
            com.Connection = con;
            con.Close();
            con.Open();
            // A SetID without a saved result makes Rows[0] throw outside any try, so the caller
            // gets the error and no section runs.
            da.Fill(sim_Id);
            Simulator_id = Convert.ToInt64(sim_Id.Rows[0]["Simulator_Id"].ToString());
            com.Parameters.AddWithValue("@Simulator_Id", Simulator_id);
            #region PlayerWinLoss_Range_Insert .....
            try
            {

                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();
                // Loads this simulator's win/loss bands from the _20 table. The row order matters
                // for the index-21 fallback.
                com.CommandText = "SELECT Start_Range,End_Range FROM Blackjack_Simulator_WinLose_Range_20 WHERE Simulator_Id = @Simulator_Id";
                com.Connection = con;
                con.Close();
                con.Open();
                da.Fill(win_bands);
                win_rangevalue = 0;
                // For example, "2,750" becomes 2750 and its first character "2" selects the
                // non-negative bands.
                win_rangevalue = Convert.ToDouble(itemList[1].ToString().Replace(",", string.Empty));
                Net_Profit = itemList[1].ToString().Replace(",", string.Empty).Substring(0, 1);

                if (Net_Profit == "-")
                {
                    foreach (DataRow row in win_bands.Rows)
                    {
                        startvalue = Convert.ToString(row["Start_Range"]).Substring(0, 1);
                        if (startvalue == "-")
                        {
                            // This guard only affects text such as "-0", which parses to zero even
                            // though it starts with "-".
                            if (win_rangevalue != 0)
                            if (win_rangevalue >= Convert.ToDouble(row["Start_Range"]) && win_rangevalue <= Convert.ToDouble(row["End_Range"]))
                            {
                                win = 1;

                                start_range = 0;
                                end_range = 0;
                                start_range = Convert.ToDouble(row["Start_Range"]);
                                end_range = Convert.ToDouble(row["End_Range"]);
                                UpdateWinloseRange(start_range, end_range, "Blackjack_Simulator_WinLose_Range_20", Simulator_id);
                            }

                        }
                        startvalue = "";
                    }
                }
                else
                {
                        foreach (DataRow row in win_bands.Rows)
                        {
                            startvalue = Convert.ToString(row["Start_Range"]).Substring(0, 1);
                            if (startvalue != "-")
                            {
                                // Bounds are inclusive, so a value equal to End_Range of one band
                                // and Start_Range of the next counts in both.
                                if (win_rangevalue >= Convert.ToDouble(row["Start_Range"]) && win_rangevalue <= Convert.ToDouble(row["End_Range"]))
                                {
                                    win = 1;

                                    start_range = 0;
                                    end_range = 0;
                                    start_range = Convert.ToDouble(row["Start_Range"]);
                                    end_range = Convert.ToDouble(row["End_Range"]);
                                    UpdateWinloseRange(start_range, end_range, "Blackjack_Simulator_WinLose_Range_20", Simulator_id);

                                }

                            }
                            startvalue = "";
                        }
                }

                // This uses the same reversed-bound check on the 22nd row as the _19 method. If
                // the table has fewer rows, IndexOutOfRangeException is thrown and the catch below
                // discards it.
                if (win == 0)
                {
                    if (win_rangevalue <= Convert.ToDouble(win_bands.Rows[21]["Start_Range"].ToString()) && win_rangevalue >= Convert.ToDouble(win_bands.Rows[21]["End_Range"].ToString()))
                    {
                        start_range = 0;
                        end_range = 0;
                        start_range = Convert.ToDouble(win_bands.Rows[21]["Start_Range"].ToString());
                        end_range = Convert.ToDouble(win_bands.Rows[21]["End_Range"]);
                        UpdateWinloseRange(start_range, end_range, "Blackjack_Simulator_WinLose_Range_20", Simulator_id);
                        win = 1;
                    }
                    if (win == 0)
                    {
                        // con is open after the SELECT and any count update, and it must be closed
                        // before Open.
                        con.Close();
                        com.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@WinValue,'Winlose_Range')";
                        com.Parameters.AddWithValue("@WinValue", win_rangevalue.ToString());
                        com.Connection = con;
                        con.Open();
                        com.ExecuteNonQuery();
                    }
                }

            }
            catch (IndexOutOfRangeException) { }
            catch (Exception Ex)
            {
                // Errors other than a row-index error reach the caller, and the remaining sections
                // are skipped.
                throw;
            }
            finally
            {
                con.Close();
            }
            #endregion

            #region PlayerHighestRange_Insert .....
            try
            {
                highest_rangevalue = 0;
                // A highest bank that cannot be parsed ends the method here, before its bands are
                // loaded.
                highest_rangevalue = Convert.ToDouble(itemList[9].ToString().Replace(",", string.Empty));
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();
                com.CommandText = "SELECT Start_Range,End_Range FROM Blackjack_Simulator_Highest_Range_20 WHERE Simulator_Id = @Simulator_Id";
                com.Connection = con;
                con.Close();
                con.Open();
                da.Fill(highest_bands);
                HRvalue = itemList[9].ToString().Replace(",", string.Empty).Substring(0, 1);

                // Only a non-negative highest bank is compared with bands. A negative one is
                // recorded in TestRange.
                if (HRvalue != "-")
                {
                    foreach (DataRow row in highest_bands.Rows)
                    {
                        highestvalue = Convert.ToString(row["Start_Range"]).Substring(0, 1);
                        if (highestvalue != "-")
                        {
                            // This guard keeps a highest bank of 0 out of every band, so 0 always
                            // ends up in TestRange.
                            if (highest_rangevalue != 0)
                            if (highest_rangevalue >= Convert.ToDouble(row["Start_Range"]) && highest_rangevalue <= Convert.ToDouble(row["End_Range"]))
                            {

                                highest = 1;

                                start_range = 0;
                                end_range = 0;
                                start_range = Convert.ToDouble(row["Start_Range"]);
                                end_range = Convert.ToDouble(row["End_Range"]);
                                UpdateWinloseRange(start_range, end_range, "Blackjack_Simulator_Highest_Range_20", Simulator_id);

                            }

                        }
                        highestvalue = "";
                    }
                }
                else
                {
                    highest_rangevalue = Convert.ToDouble(itemList[9].ToString().Replace(",", string.Empty));
                }

                #region Insert into Highest_Range_ID
                // Unmatched highest banks are saved as text labelled 'Highest_range', with no
                // row-21 check.
                if (highest == 0)
                {
                    con.Close();
                    com.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@HighestValue,'Highest_range')";
                    com.Parameters.AddWithValue("@HighestValue", highest_rangevalue.ToString());
                    com.Connection = con;
                    con.Open();
                    com.ExecuteNonQuery();
                }
                #endregion
            }
            catch (Exception Ex)
            {
                throw;
            }
            finally
            {
                con.Close();
            }
            #endregion

            #region PlayerLowestRange_Insert...
            try
            {

                lowest_rangevalue = 0;
                // The lowest bank comes from itemList[8], which is a different position from the
                // highest bank at itemList[9].
                lowest_rangevalue = Convert.ToDouble(itemList[8].ToString().Replace(",", string.Empty));
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();
                com.CommandText = "SELECT Start_Range,End_Range FROM Blackjack_Simulator_Lowest_Range_20 WHERE Simulator_Id = @Simulator_Id";
                com.Connection = con;
                con.Close();
                con.Open();
                da.Fill(lowest_bands);
                LRvalue = itemList[8].ToString().Replace(",", string.Empty).Substring(0, 1);
                // Only a lowest bank starting with "-" is compared with the negative bands in the
                // loop.
                if (LRvalue == "-")
                {
                    foreach (DataRow row in lowest_bands.Rows)
                    {
                        lowestvalue = Convert.ToString(row["Start_Range"]).Substring(0, 1);
                        if (lowestvalue == "-")
                        {
                            if (lowest_rangevalue >= Convert.ToDouble(row["Start_Range"].ToString()) && lowest_rangevalue <= Convert.ToDouble(row["End_Range"].ToString()))
                            {
                                lowest = 1;
                                start_range = 0;
                                end_range = 0;
                                start_range = Convert.ToDouble(row["Start_Range"].ToString());
                                end_range = Convert.ToDouble(row["End_Range"].ToString());
                                UpdateWinloseRange(start_range, end_range, "Blackjack_Simulator_Lowest_Range_20", Simulator_id);

                            }
                        }
                        lowestvalue = "";
                    }
                }

                #region Insert into Lowest_Range_ID
                // A zero or positive lowest bank reaches this point with lowest still 0, so only
                // row 21 can count it.
                if (lowest == 0)
                {
                    if (lowest_rangevalue <= Convert.ToDouble(lowest_bands.Rows[21]["Start_Range"].ToString()) && lowest_rangevalue >= Convert.ToDouble(lowest_bands.Rows[21]["End_Range"].ToString()))
                    {
                        start_range = 0;
                        end_range = 0;
                        start_range = Convert.ToDouble(lowest_bands.Rows[21]["Start_Range"].ToString());
                        end_range = Convert.ToDouble(lowest_bands.Rows[21]["End_Range"].ToString());
                        UpdateWinloseRange(start_range, end_range, "Blackjack_Simulator_Lowest_Range_20", Simulator_id);
                        lowest = 1;
                    }
                    if (lowest == 0)
                    {
                        // Closing first prevents Open from throwing on the connection the SELECT
                        // left open.
                        con.Close();
                        com.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@LowestValue,'Lowest_Range')";
                        com.Parameters.AddWithValue("@LowestValue", lowest_rangevalue.ToString());
                        com.Connection = con;
                        con.Open();
                        com.ExecuteNonQuery();
                    }
                }
                #endregion

            }
            catch (IndexOutOfRangeException) { }
            catch (Exception Ex)
            {
                throw;
            }
            finally
            {
                con.Close();
            }
            #endregion

        }
        /// <summary>
        /// Repeats the InsertIntoRange_19 steps against the "_21" band tables, with the same
        /// itemList positions, sign rules, row-21 fallbacks and TestRange records.
        /// </summary>
        public void InsertIntoRange_21(ArrayList itemList, long SetID, Int16 cntGame, String SessionId)
        {

                long Simulator_id;
                SqlCommand com = new SqlCommand();
                SqlDataAdapter da = new SqlDataAdapter(com);
                StrategyObject objsq = new StrategyObject();
                DataTable win_bands = new DataTable();
                DataTable sim_Id = new DataTable();
                DataTable highest_bands = new DataTable();
                DataTable lowest_bands = new DataTable();

            double start_range, end_range;
            double highest_rangevalue = 0;
            double lowest_rangevalue = 0;
            double win_rangevalue = 0;

            string Net_Profit = "";
            string startvalue = "";
            string highestvalue = "";
            string lowestvalue = "";
            string HRvalue = "";
            string LRvalue = "";

            int win = 0;
            int highest = 0;
            int lowest = 0;
            if (con.State == ConnectionState.Open)
                con.Close();
            con.Open();
            com.CommandText = "select  US.Simulator_Id from Blackjack_Simulator_SaveResult SR inner join Blackjack_Simulator_UserSettings US on US.Settings_ID = SR.Settings_ID where SR.Save_ID = @Save_ID";
            com.Parameters.AddWithValue("@Save_ID", SetID);
            com.Connection = con;
            con.Close();
            con.Open();
            da.Fill(sim_Id);
            // Simulator_Id is converted through its text form, and only the first row of the
            // lookup is used.
            Simulator_id = Convert.ToInt64(sim_Id.Rows[0]["Simulator_Id"].ToString());
            com.Parameters.AddWithValue("@Simulator_Id", Simulator_id);
            #region PlayerWinLoss_Range_Insert .....
            try
            {

                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();
                // Loads the _21 win/loss bands. da.Fill adds these rows to the otherwise empty
                // win_bands table.
                com.CommandText = "SELECT Start_Range,End_Range FROM Blackjack_Simulator_WinLose_Range_21 WHERE Simulator_Id = @Simulator_Id";
                com.Connection = con;
                con.Close();
                con.Open();
                da.Fill(win_bands);
                win_rangevalue = 0;
                win_rangevalue = Convert.ToDouble(itemList[1].ToString().Replace(",", string.Empty));
                // The first character of the comma-stripped text decides the branch. An empty
                // profit string makes Substring throw, and that error reaches the caller.
                Net_Profit = itemList[1].ToString().Replace(",", string.Empty).Substring(0, 1);

                if (Net_Profit == "-")
                {
                    foreach (DataRow row in win_bands.Rows)
                    {
                        startvalue = Convert.ToString(row["Start_Range"]).Substring(0, 1);
                        if (startvalue == "-")
                        {
                            // A negative profit is matched only against bands whose Start_Range
                            // text begins with "-". Every band that holds it is counted, because
                            // the loop does not stop.
                            if (win_rangevalue != 0)
                            if (win_rangevalue >= Convert.ToDouble(row["Start_Range"]) && win_rangevalue <= Convert.ToDouble(row["End_Range"]))
                            {
                                win = 1;

                                start_range = 0;
                                end_range = 0;
                                start_range = Convert.ToDouble(row["Start_Range"]);
                                end_range = Convert.ToDouble(row["End_Range"]);
                                UpdateWinloseRange(start_range, end_range, "Blackjack_Simulator_WinLose_Range_21", Simulator_id);
                            }

                        }
                        startvalue = "";
                    }
                }
                else
                {
                        foreach (DataRow row in win_bands.Rows)
                        {
                            startvalue = Convert.ToString(row["Start_Range"]).Substring(0, 1);
                            if (startvalue != "-")
                            {
                                // For example, 0 fits a band of 0 to 100, since this branch counts
                                // a zero profit.
                                if (win_rangevalue >= Convert.ToDouble(row["Start_Range"]) && win_rangevalue <= Convert.ToDouble(row["End_Range"]))
                                {
                                    win = 1;

                                    start_range = 0;
                                    end_range = 0;
                                    start_range = Convert.ToDouble(row["Start_Range"]);
                                    end_range = Convert.ToDouble(row["End_Range"]);
                                    UpdateWinloseRange(start_range, end_range, "Blackjack_Simulator_WinLose_Range_21", Simulator_id);

                                }

                            }
                            startvalue = "";
                        }
                }

                if (win == 0)
                {
                    // If no band matched, the 22nd row is tried with reversed bounds. A shorter
                    // table throws IndexOutOfRangeException, which is discarded, and then no
                    // TestRange record is written.
                    if (win_rangevalue <= Convert.ToDouble(win_bands.Rows[21]["Start_Range"].ToString()) && win_rangevalue >= Convert.ToDouble(win_bands.Rows[21]["End_Range"].ToString()))
                    {
                        start_range = 0;
                        end_range = 0;
                        start_range = Convert.ToDouble(win_bands.Rows[21]["Start_Range"].ToString());
                        end_range = Convert.ToDouble(win_bands.Rows[21]["End_Range"]);
                        UpdateWinloseRange(start_range, end_range, "Blackjack_Simulator_WinLose_Range_21", Simulator_id);
                        win = 1;
                    }
                    if (win == 0)
                    {
                        // The TestRange insert needs a fresh Open, so con is closed first.
                        con.Close();
                        com.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@WinValue,'Winlose_Range')";
                        com.Parameters.AddWithValue("@WinValue", win_rangevalue.ToString());
                        com.Connection = con;
                        con.Open();
                        com.ExecuteNonQuery();
                    }
                }

            }
            catch (IndexOutOfRangeException) { }
            catch (Exception Ex)
            {
                throw;
            }
            finally
            {
                con.Close();
            }
            #endregion

            #region PlayerHighestRange_Insert .....
            try
            {
                highest_rangevalue = 0;
                // The highest bank is parsed before its bands are loaded, so a bad value stops the
                // method before the SELECT.
                highest_rangevalue = Convert.ToDouble(itemList[9].ToString().Replace(",", string.Empty));
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();
                com.CommandText = "SELECT Start_Range,End_Range FROM Blackjack_Simulator_Highest_Range_21 WHERE Simulator_Id = @Simulator_Id";
                com.Connection = con;
                con.Close();
                con.Open();
                da.Fill(highest_bands);
                HRvalue = itemList[9].ToString().Replace(",", string.Empty).Substring(0, 1);

                // Negative highest banks skip the band loop and are recorded in TestRange.
                if (HRvalue != "-")
                {
                    foreach (DataRow row in highest_bands.Rows)
                    {
                        highestvalue = Convert.ToString(row["Start_Range"]).Substring(0, 1);
                        if (highestvalue != "-")
                        {
                            // This guard sends a highest bank of 0 to TestRange instead of any
                            // band.
                            if (highest_rangevalue != 0)
                            if (highest_rangevalue >= Convert.ToDouble(row["Start_Range"]) && highest_rangevalue <= Convert.ToDouble(row["End_Range"]))
                            {

                                highest = 1;

                                start_range = 0;
                                end_range = 0;
                                start_range = Convert.ToDouble(row["Start_Range"]);
                                end_range = Convert.ToDouble(row["End_Range"]);
                                UpdateWinloseRange(start_range, end_range, "Blackjack_Simulator_Highest_Range_21", Simulator_id);

                            }

                        }
                        highestvalue = "";
                    }
                }
                else
                {
                    highest_rangevalue = Convert.ToDouble(itemList[9].ToString().Replace(",", string.Empty));
                }

                #region Insert into Highest_Range_ID
                // No row-21 check is made here, and every unmatched highest bank is written to
                // TestRange.
                if (highest == 0)
                {
                    con.Close();
                    com.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@HighestValue,'Highest_range')";
                    com.Parameters.AddWithValue("@HighestValue", highest_rangevalue.ToString());
                    com.Connection = con;
                    con.Open();
                    com.ExecuteNonQuery();
                }
                #endregion
            }
            catch (Exception Ex)
            {
                throw;
            }
            finally
            {
                con.Close();
            }
            #endregion

            #region PlayerLowestRange_Insert...
            try
            {

                lowest_rangevalue = 0;
                // The lowest bank is itemList[8] with commas removed, for example "-900" parsed as
                // -900.
                lowest_rangevalue = Convert.ToDouble(itemList[8].ToString().Replace(",", string.Empty));
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                con.Open();
                com.CommandText = "SELECT Start_Range,End_Range FROM Blackjack_Simulator_Lowest_Range_21 WHERE Simulator_Id = @Simulator_Id";
                com.Connection = con;
                con.Close();
                con.Open();
                da.Fill(lowest_bands);
                LRvalue = itemList[8].ToString().Replace(",", string.Empty).Substring(0, 1);
                // Only lowest banks whose text starts with "-" go through the loop. Others fall
                // through to the row-21 check.
                if (LRvalue == "-")
                {
                    foreach (DataRow row in lowest_bands.Rows)
                    {
                        lowestvalue = Convert.ToString(row["Start_Range"]).Substring(0, 1);
                        if (lowestvalue == "-")
                        {
                            // The bounds are inclusive and there is no zero guard in this
                            // comparison.
                            if (lowest_rangevalue >= Convert.ToDouble(row["Start_Range"].ToString()) && lowest_rangevalue <= Convert.ToDouble(row["End_Range"].ToString()))
                            {
                                lowest = 1;
                                start_range = 0;
                                end_range = 0;
                                start_range = Convert.ToDouble(row["Start_Range"].ToString());
                                end_range = Convert.ToDouble(row["End_Range"].ToString());
                                UpdateWinloseRange(start_range, end_range, "Blackjack_Simulator_Lowest_Range_21", Simulator_id);

                            }
                        }
                        lowestvalue = "";
                    }
                }

                #region Insert into Lowest_Range_ID
                if (lowest == 0)
                {
                    // This is the same reversed-bound check on row 21 as in the other range
                    // methods. A shorter table throws, and the catch below discards the error.
                    if (lowest_rangevalue <= Convert.ToDouble(lowest_bands.Rows[21]["Start_Range"].ToString()) && lowest_rangevalue >= Convert.ToDouble(lowest_bands.Rows[21]["End_Range"].ToString()))
                    {
                        start_range = 0;
                        end_range = 0;
                        start_range = Convert.ToDouble(lowest_bands.Rows[21]["Start_Range"].ToString());
                        end_range = Convert.ToDouble(lowest_bands.Rows[21]["End_Range"].ToString());
                        UpdateWinloseRange(start_range, end_range, "Blackjack_Simulator_Lowest_Range_21", Simulator_id);
                        lowest = 1;
                    }
                    if (lowest == 0)
                    {
                        // con is open from the SELECT, so it is closed before the insert opens it
                        // again.
                        con.Close();
                        com.CommandText = "Insert into TestRange(Winlosss,Forwhich) values(@LowestValue,'Lowest_Range')";
                        com.Parameters.AddWithValue("@LowestValue", lowest_rangevalue.ToString());
                        com.Connection = con;
                        con.Open();
                        com.ExecuteNonQuery();
                    }
                }
                #endregion

            }
            catch (IndexOutOfRangeException) { }
            catch (Exception Ex)
            {
                throw;
            }
            finally
            {
                // This runs last on every path, so con is closed when the method returns normally
                // or with a discarded row-index error.
                con.Close();
            }
            #endregion

        }
        /// <summary>
        /// Adds one to Count_Range for the row in tblname with exactly these bounds and this
        /// simulator. It reads the count first and writes count + 1 in a second statement. tblname
        /// is joined into the SQL text, while the bounds and the id go in as parameters. If no row
        /// matches, the UPDATE changes nothing and no row is inserted. con is left open on return.
        /// </summary>
        private void UpdateWinloseRange(double Start_range, double End_Range, string tblname, long Simulator_id)
        {
            // con may already be open from the caller's SELECT, and Open would throw, so it is
            // closed first.
            if (con.State == ConnectionState.Open)
                con.Close();
            con.Open();
            long WinCount_value = 0;

            #region Update_Range_Details
            SqlCommand com1 = new SqlCommand();
            // The bounds are compared for equality with doubles read from the band row, so they
            // match the row they were taken from.
            com1.CommandText = "SELECT Count_Range FROM " + tblname + "  where Start_range = @Start_range AND End_Range = @End_Range and Simulator_Id=@Simulator_Id";
            com1.Parameters.AddWithValue("@Start_range", Start_range);
            com1.Parameters.AddWithValue("@End_Range", End_Range);
            com1.Parameters.AddWithValue("@Simulator_Id", Simulator_id);

            DataTable dt1 = new DataTable();
            SqlDataAdapter da1 = new SqlDataAdapter(com1);
            com1.Connection = con;
            da1.Fill(dt1);

            if (dt1.Rows.Count > 0)
            {
                // "Count_range" finds the Count_Range column because DataTable column lookups
                // ignore case when only one column fits. Only the first row's count is used.
                WinCount_value = Convert.ToInt64(dt1.Rows[0]["Count_range"].ToString());
            }
            else
            {
                WinCount_value = 0;
            }


            // For example, a stored count of 4 is read as 4 and written back as 5. A band with no
            // row gives 1, but the UPDATE below then changes no rows.
            WinCount_value++;

            #endregion

            #region Update_TableDetals

            // com1 still holds the three WHERE parameters from the SELECT, so only @Count_Range is
            // added.
            com1.CommandText = "Update " + tblname + " SET Count_Range = @Count_Range where Start_range = @Start_range AND End_Range = @End_Range and Simulator_Id=@Simulator_Id";
            com1.Parameters.AddWithValue("@Count_Range", WinCount_value);
            com1.Connection = con;
            // If several rows share these bounds and simulator, all of them get the same new
            // count, taken from the first row.
            com1.ExecuteNonQuery();

            #endregion

        }
        #endregion
        #region GetDataFrom_ID..

        #region GetCroundsBySaveId..
        /// <summary>
        /// Runs the round stored procedure for one save and returns its rows in the class's dt
        /// member, replacing the table dt held before. Errors are swallowed, so the caller gets an
        /// empty or partly filled table with no sign of failure.
        /// </summary>
        public DataTable Fetch_CroundsBySaveId(long Save_Id)
        {
            dt = new DataTable();

            try
            {
                SqlCommand com = new SqlCommand();
                com.CommandText = "SP_Blackjack_SaveResult_CRoundBYSaveID";
                com.CommandType = CommandType.StoredProcedure;
                com.Parameters.AddWithValue("@Save_Id", Save_Id);
                com.Connection = con;
                // Open has no state check. If con is already open, it throws, the catch discards
                // the error, and an empty table is returned.
                con.Open();
                SqlDataAdapter da = new SqlDataAdapter(com);
                da.Fill(dt);
            }
            catch
            {

            }
            finally
            {
                // Runs on every path, so con is closed even after a failed fill.
                con.Close();
            }
            // The returned table is the same object that the class's dt now refers to.
            return dt;


        }
        #endregion
        #endregion
        #region GetDropData From WinLoss_Range..
        /// <summary>
        /// Returns the win/loss band rows for a simulator from a stored procedure. The connection
        /// is opened here and closed again once the table is filled.
        /// </summary>
        public DataTable GetWinLose_Range_Value(long Simulator_ID)
        {

            SqlCommand com = new SqlCommand();
            com.CommandText = "SP_Blackjack_Simulator_GetWinLose_RangeValue";
            com.Parameters.AddWithValue("@Simulator_Id", Simulator_ID);
            com.CommandType = CommandType.StoredProcedure;
            com.Connection = con;
            // con must be closed on entry, because Open throws on an open connection. There is no
            // try/finally, so an error from Open or Fill reaches the caller without the Close
            // below running.
            con.Open();

            DataTable dt = new DataTable();
            SqlDataAdapter ad = new SqlDataAdapter(com);
            // Fill leaves the already open con open, so the explicit Close that follows is what
            // closes it.
            ad.Fill(dt);
            con.Close();
            return dt;
        }
        /// <summary>
        /// This is the same pattern through the "2" stored procedure.
        /// </summary>
        public DataTable GetWinLose_Range_Value2(long Simulator_ID)
        {

            SqlCommand com = new SqlCommand();
            // This method differs from GetWinLose_Range_Value only in the stored procedure name,
            // and con must likewise be closed on entry.
            com.CommandText = "SP_Blackjack_Simulator_GetWinLose_RangeValue2";
            com.Parameters.AddWithValue("@Simulator_Id", Simulator_ID);
            com.CommandType = CommandType.StoredProcedure;
            com.Connection = con;
            con.Open();

            DataTable dt = new DataTable();
            SqlDataAdapter ad = new SqlDataAdapter(com);
            ad.Fill(dt);
            con.Close();
            return dt;
        }
        /// <summary>
        /// This is the same pattern through the "3" stored procedure.
        /// </summary>
        public DataTable GetWinLose_Range_Value3(long Simulator_ID)
        {

            SqlCommand com = new SqlCommand();
            // Only the stored procedure name changes. The closed-connection precondition and the
            // lack of error handling are the same.
            com.CommandText = "SP_Blackjack_Simulator_GetWinLose_RangeValue3";
            com.Parameters.AddWithValue("@Simulator_Id", Simulator_ID);
            com.CommandType = CommandType.StoredProcedure;
            com.Connection = con;
            con.Open();

            DataTable dt = new DataTable();
            SqlDataAdapter ad = new SqlDataAdapter(com);
            ad.Fill(dt);
            con.Close();
            return dt;
        }
        #endregion
        #region GetDropData From Highest_Range..
        /// <summary>
        /// Returns the highest-bank band rows for a simulator. Like the win/loss getters, it closes
        /// con again.
        /// </summary>
        public DataTable GetHighest_Range_Value(long Simulator_ID)
        {

            SqlCommand com = new SqlCommand();
            com.CommandText = "SP_Blackjack_Simulator_GetHighest_RangeValue";
            com.Parameters.AddWithValue("@Simulator_Id", Simulator_ID);
            com.CommandType = CommandType.StoredProcedure;
            com.Connection = con;
            // Open throws if con is already open, and an error here or in Fill reaches the caller
            // before con is closed.
            con.Open();

            DataTable dt = new DataTable();
            SqlDataAdapter ad = new SqlDataAdapter(com);
            ad.Fill(dt);
            con.Close();
            return dt;
        }
        /// <summary>
        /// This is the "2" variant of the highest-bank lookup.
        /// </summary>
        public DataTable GetHighest_Range_Value2(long Simulator_ID)
        {

            SqlCommand com = new SqlCommand();
            // Apart from the stored procedure name, this matches GetHighest_Range_Value, including
            // the need for a closed con.
            com.CommandText = "SP_Blackjack_Simulator_GetHighest_RangeValue2";
            com.Parameters.AddWithValue("@Simulator_Id", Simulator_ID);
            com.CommandType = CommandType.StoredProcedure;
            com.Connection = con;
            con.Open();

            DataTable dt = new DataTable();
            SqlDataAdapter ad = new SqlDataAdapter(com);
            ad.Fill(dt);
            con.Close();
            return dt;
        }
        /// <summary>
        /// This is the "3" variant of the highest-bank lookup.
        /// </summary>
        public DataTable GetHighest_Range_Value3(long Simulator_ID)
        {

            SqlCommand com = new SqlCommand();
            // Apart from the stored procedure name, this matches GetHighest_Range_Value, and any
            // error reaches the caller.
            com.CommandText = "SP_Blackjack_Simulator_GetHighest_RangeValue3";
            com.Parameters.AddWithValue("@Simulator_Id", Simulator_ID);
            com.CommandType = CommandType.StoredProcedure;
            com.Connection = con;
            con.Open();

            DataTable dt = new DataTable();
            SqlDataAdapter ad = new SqlDataAdapter(com);
            ad.Fill(dt);
            con.Close();
            return dt;
        }

        #endregion

    }
}
