/*
 * Reads and writes blackjack strategy and simulation records in SQL Server. Each method runs a
 * stored procedure, and Get_Strategy_ByUser_NF then runs inline SQL for each returned row. All
 * methods share one SqlConnection field and one DataTable field, and every command opens the
 * shared connection and closes it in a finally block, so one instance serves one call at a time.
 * Strategy_Insert writes the new id into the StrategyObject, and Insert_Range, Insert_Range2 and
 * Insert_Range3 read that id to build three range tables for it. Strategy_Insert, Strategy_Update,
 * InsertSimulateDetails and the range-building inserts rethrow failures; the other methods drop
 * them, and those returning tables then return an empty or partly filled one.
 */
using System;
using DataLayer;
using System.Data;
using System.Data.SqlClient;
using System.Configuration;
using System.Web;


namespace BusinessLayer
{
    public partial class StrategyLogic : IStrategyLogic
    {

        /// <summary>
        /// Each table-returning method replaces this field with a new DataTable and returns that
        /// same object, so the table a caller holds is also the one referenced here until the next
        /// such call on this instance.
        /// </summary>
        DataTable dt;
        /// <summary>
        /// One connection for the whole instance, built from the BlackJackConnection app setting
        /// when the object is created. Methods open it before executing and close it in finally, so
        /// a second call running at the same time on this instance would find it already open or
        /// have it closed underneath it.
        /// </summary>
        SqlConnection con = new SqlConnection(System.Configuration.ConfigurationManager.AppSettings["BlackJackConnection"]);

        public void Strategy_Insert(StrategyObject obj)
        {
            try
            {

                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = "SP_Blackjack_Simulators_IUD";
                // The id and count inputs are sent as empty strings here; the id to use comes back
                // through @Sim_Id instead.
                cmd.Parameters.AddWithValue("@Simulator_Id", "");
                cmd.Parameters.AddWithValue("@Simulator_Name", obj.Simulator_Name);
                cmd.Parameters.AddWithValue("@Simulator_Description", obj.Simulator_Description);
                cmd.Parameters.AddWithValue("@ModeType", "I");
                cmd.Parameters.AddWithValue("@Count", "");
                // A variable-length output parameter needs an explicit size, here 1000 characters,
                // for SqlClient to return its value; it starts as an empty string.
                SqlParameter returnValue = new SqlParameter("@Sim_Id", SqlDbType.VarChar, 1000);
                returnValue.Direction = ParameterDirection.Output;
                returnValue.Value = "";
                cmd.Parameters.Add(returnValue);
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Connection = con;
                con.Open();
                cmd.ExecuteNonQuery();
                // Convert.ToString turns a DBNull output into an empty string, so a call that
                // returns no id leaves Simulator_Id empty, and a later Insert_Range on this object
                // would then throw when converting it to a number.
                obj.Simulator_Id = Convert.ToString(cmd.Parameters["@Sim_Id"].Value);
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

        /// <summary>
        /// Sends a simulation id and a round count to SP_Blackjack_updatesimulatedetails. Any
        /// exception is caught and dropped, so the caller cannot tell whether the update ran.
        /// </summary>
        public void updatesimulatedetails(int simulationid, long OnOfrounds)
        {
            dt = new DataTable();
            try
            {
                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = "SP_Blackjack_updatesimulatedetails";
                cmd.Parameters.AddWithValue("@simulationid", simulationid);
                cmd.Parameters.AddWithValue("@OnOfrounds", OnOfrounds);
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Connection = con;
                con.Open();
                cmd.ExecuteNonQuery();
            }
            catch 
            {
            }
            finally
            {
                con.Close();
            }

        }

        /// <summary>
        /// Runs the delete procedure through a data adapter rather than ExecuteNonQuery, so
        /// whatever result set the procedure selects comes back as the table. With no result set,
        /// or on any error, the table returned has no rows.
        /// </summary>
        public DataTable DeleteSimulateDetailsByid(int simulationid)
        {
            dt = new DataTable();
            try
            {
                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = "Sp_BlackJack_DeleteSimulateDetailsByid";
                cmd.Parameters.AddWithValue("@Simulationid", simulationid);
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Connection = con;
                con.Open();
                SqlDataAdapter da = new SqlDataAdapter(cmd);
                da.Fill(dt);
            }
            catch 
            {
            }
            finally
            {
                con.Close();
            }
            return dt;
        }
        /// <summary>
        /// Fills a table for one simulation id from GetnoofRoundById; any error is dropped and
        /// yields an empty table.
        /// </summary>
        public DataTable GetnoofRoundById(int simulationid)
        {
            dt = new DataTable();
            try
            {
                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = "GetnoofRoundById";
                cmd.Parameters.AddWithValue("@Simulationid", simulationid);
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Connection = con;
                con.Open();
                SqlDataAdapter da = new SqlDataAdapter(cmd);
                da.Fill(dt);
            }
            catch 
            {
            }
            finally
            {
                con.Close();
            }
            return dt;
        }

        /// <summary>
        /// Looks up rows for a user name through SP_Blackjack_GetUsernameWiseUserid; a failure is
        /// hidden and returns an empty table.
        /// </summary>
        public DataTable GetUsernameWiseUserid(string username)
        {
            dt = new DataTable();
            try
            {
                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = "SP_Blackjack_GetUsernameWiseUserid";
                cmd.Parameters.AddWithValue("@username", username);
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Connection = con;
                con.Open();
                SqlDataAdapter da = new SqlDataAdapter(cmd);
                da.Fill(dt);
            }
            catch 
            {
            }
            finally
            {
                con.Close();
            }
            return dt;
        }

        /// <summary>
        /// Passes the user id and the type string straight to Sp_GetSimulatorDetails; which rows
        /// the type selects is decided inside the procedure. Errors give an empty table.
        /// </summary>
        public DataTable GetSimulatorDetails(long userid,string type)
        {
            dt = new DataTable();
            try
            {
                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = "Sp_GetSimulatorDetails";
                cmd.Parameters.AddWithValue("@userid", userid);
                cmd.Parameters.AddWithValue("@Type", type);
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Connection = con;
                con.Open();
                SqlDataAdapter da = new SqlDataAdapter(cmd);
                da.Fill(dt);
            }
            catch 
            {
            }
            finally
            {
                con.Close();
            }
            return dt;
        }

        /// <summary>
        /// Records one simulation run for a user or admin (UandAid), together with its strategy,
        /// name, round count and number of games. A failure reaches the caller.
        /// </summary>
        public void InsertSimulateDetails(long UandAid, string username, string Rolename, long strategy, string simulatorname, long OnOfrounds, string description, int NoofGames)
        {
            dt = new DataTable();
            try
            {
                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = "SP_Blackjack_InsertSimulatorDetails";
                // The eight arguments are passed to the procedure unchanged, one parameter each.
                cmd.Parameters.AddWithValue("@UandAid", UandAid);
                cmd.Parameters.AddWithValue("@username", username);
                cmd.Parameters.AddWithValue("@Rolename", Rolename);
                cmd.Parameters.AddWithValue("@strategy", strategy);
                cmd.Parameters.AddWithValue("@simulatorname", simulatorname);
                cmd.Parameters.AddWithValue("@OnOfrounds", OnOfrounds);
                cmd.Parameters.AddWithValue("@Description", description);
                cmd.Parameters.AddWithValue("@NoofGames", NoofGames);
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Connection = con;
                con.Open();
                // ExecuteNonQuery is used, so no rows the procedure might select reach the caller;
                // the dt reset above does not receive any.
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

        /// <summary>
        /// Reads role names for a priority value through Sp_GetRolename; errors give an empty
        /// table.
        /// </summary>
        public DataTable getuserRoleNamebypriority(long priority)
        {
                dt = new DataTable();
                try
                {
                    SqlCommand cmd = new SqlCommand();
                    cmd.CommandText = "Sp_GetRolename";
                    cmd.Parameters.AddWithValue("@priority", priority);
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Connection = con;
                    con.Open();
                    SqlDataAdapter da = new SqlDataAdapter(cmd);
                    da.Fill(dt);
                }
                catch 
                {
                }
                finally
                {
                    con.Close();
                }
                return dt;
            
        }

        public DataTable getUserNamebyAdminid(long userid)
        {
                dt = new DataTable();
                try
                {
                    SqlCommand cmd = new SqlCommand();
                    cmd.CommandText = "Sp_GetUsername";
                    cmd.Parameters.AddWithValue("@userid", userid);
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Connection = con;
                    con.Open();
                    SqlDataAdapter da = new SqlDataAdapter(cmd);
                    da.Fill(dt);
                }
                catch 
                {
                }
                finally
                {
                    con.Close();
                }
                return dt;
            
        }

        /// <summary>
        /// Builds the first win/loss range table for a strategy from Simulator_BetAmount_HL. It
        /// writes 22 rows: one open top band, 20 contiguous bands stepping down by one tenth of the
        /// top value, and one open bottom band. Rows are written one by one, so a failure partway
        /// through leaves the earlier rows in place, writes no later row and reaches the caller.
        /// </summary>
        public void Insert_Range(StrategyObject obj)
        {

            // This conversion runs before the try, so text that is not a number, such as an empty
            // id, throws here and no row is written; Strategy_Insert must have stored the id
            // first.
            long Simulator_Id = Convert.ToInt64(obj.Simulator_Id);
            double From1, To1, From2, To2;
            
            try
            {                
                double TmpFr, TmpTo, From__1, To__1;
                long TempInput, WL_Range_CPA, MultipleValue, BetValue;
                BetValue = Convert.ToInt64(obj.Simulator_BetAmount_HL);
                MultipleValue = 5;
                long simulationType = 1000;
                long inputvalue;
                // Example with BetValue 10: 10 × 5 × 1000 × 2 = 100000, and TempInput below
                // becomes 100000 × 2 / 10 = 20000. In general TempInput is BetValue × 2000.
                Double hundreadAmt = (BetValue * MultipleValue * simulationType) * 2;
                TempInput = Convert.ToInt64((hundreadAmt * 2) / 10);
                WL_Range_CPA = TempInput * (-1);
                // The band width is one tenth of TempInput by integer division: 2000 when
                // TempInput is 20000.
                inputvalue = TempInput / 10;
                From2 = TempInput ;
                // Open top band: it starts at TempInput and ends at (TempInput − 1) × 1000, so
                // 20000 to 19,999,000 in the example, far above every other bound.
                To2 = (From2 - 1) * 1000;
                Insert_Into_Range_Table(Simulator_Id, From2, To2);
                // First regular band sits just under the top band: 18000 to 19999 in the example,
                // one step wide and ending one below TempInput.
                From1 = TempInput - inputvalue;
                To1 = TempInput - 1;
                Insert_Into_Range_Table(Simulator_Id, From1, To1);

                TmpFr = From1;
                TmpTo = To1;
                // Nineteen more bands, each shifted down one step, making 20 regular bands with
                // the first. In the example the last is -20000 to -18001, so together the bands
                // cover -20000 to 19999 with no gap or overlap.
                for (int i = 1; i < 20; i++)
                {
                    TmpFr = TmpFr - inputvalue;
                    TmpTo = TmpTo - inputvalue;
                    Insert_Into_Range_Table(Simulator_Id, TmpFr, TmpTo);
                }
                // Open bottom band: it starts one below the lowest band and ends at (From − 1) ×
                // 1000, here -20001 to -20,002,000, so its From is the larger value.
                From__1 = TmpFr - 1;
                To__1 = (From__1 - 1) * 1000;
                Insert_Into_Range_Table(Simulator_Id, From__1, To__1);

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

        /// <summary>
        /// Writes one band through SP_Blackjack_Simulator_Insert_Into_Range in mode "I" with a zero
        /// count, opening and closing the shared connection for this single row. A failure is
        /// rethrown, which stops Insert_Range at this row.
        /// </summary>
        void Insert_Into_Range_Table(long Settings_Id, double Record_From, double Record_To)
        {
            try
            {
                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = "SP_Blackjack_Simulator_Insert_Into_Range";
                cmd.Parameters.AddWithValue("@Simulator_Id", Settings_Id);
                cmd.Parameters.AddWithValue("@Record_From", Record_From);
                cmd.Parameters.AddWithValue("@Record_To", Record_To);
                cmd.Parameters.AddWithValue("@Count_Range", 0);
                cmd.Parameters.AddWithValue("@ModeType", "I");
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Connection = con;
                con.Open();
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

        /// <summary>
        /// Same band layout as Insert_Range, but sized from Simulator_BetAmount_HL2 and written
        /// through the _2 procedure, so a second set of 22 rows is stored for the same
        /// Simulator_Id; with BetValue 10 the rows match the Insert_Range example.
        /// </summary>
        public void Insert_Range2(StrategyObject obj)
        {

            long Simulator_Id = Convert.ToInt64(obj.Simulator_Id);
            double From1, To1, From2, To2;
            
            try
            {                
                double TmpFr, TmpTo, From__1, To__1;
                long TempInput, WL_Range_CPA, MultipleValue, BetValue;
                BetValue = Convert.ToInt64(obj.Simulator_BetAmount_HL2);
                MultipleValue = 5;
                long simulationType = 1000;
                long inputvalue;
                Double hundreadAmt = (BetValue * MultipleValue * simulationType) * 2;
                TempInput = Convert.ToInt64((hundreadAmt * 2)/ 10);
                WL_Range_CPA = TempInput * (-1);
                inputvalue = TempInput /10;
                From2 = TempInput ;
                To2 = (From2 - 1) * 1000;
                Insert_Into_Range_Table2(Simulator_Id, From2, To2);
                From1 = TempInput - inputvalue;
                To1 = TempInput - 1;
                Insert_Into_Range_Table2(Simulator_Id, From1, To1);

                TmpFr = From1;
                TmpTo = To1;
                for (int i = 1; i < 20; i++)
                {
                    TmpFr = TmpFr - inputvalue;
                    TmpTo = TmpTo - inputvalue;
                    Insert_Into_Range_Table2(Simulator_Id, TmpFr, TmpTo);
                }
                From__1 = TmpFr - 1;
                To__1 = (From__1 - 1) * 1000;
                Insert_Into_Range_Table2(Simulator_Id, From__1, To__1);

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

        /// <summary>
        /// Counterpart of Insert_Into_Range_Table that writes to the _2 procedure with the same
        /// parameters, the same per-row connection use and the same rethrow.
        /// </summary>
        void Insert_Into_Range_Table2(long Settings_Id, double Record_From, double Record_To)
        {
            try
            {
                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = "SP_Blackjack_Simulator_Insert_Into_Range_2";
                cmd.Parameters.AddWithValue("@Simulator_Id", Settings_Id);
                cmd.Parameters.AddWithValue("@Record_From", Record_From);
                cmd.Parameters.AddWithValue("@Record_To", Record_To);
                cmd.Parameters.AddWithValue("@Count_Range", 0);
                cmd.Parameters.AddWithValue("@ModeType", "I");
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Connection = con;
                con.Open();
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

        /// <summary>
        /// Same layout sized from Simulator_BetAmount_HL3, but each band is one fifth of TempInput
        /// wide instead of one tenth, so the 20 regular bands reach four times TempInput below the
        /// top rather than twice.
        /// </summary>
        public void Insert_Range3(StrategyObject obj)
        {

            long Simulator_Id = Convert.ToInt64(obj.Simulator_Id);
            double From1, To1, From2, To2;
            
            try
            {
                double TmpFr, TmpTo, From__1, To__1;
                long TempInput, WL_Range_CPA, MultipleValue, BetValue;
                BetValue = Convert.ToInt64(obj.Simulator_BetAmount_HL3);
                MultipleValue = 5;
                long simulationType = 1000;
                long inputvalue;
                Double hundreadAmt = (BetValue * MultipleValue * simulationType) * 2;
                TempInput = Convert.ToInt64((hundreadAmt * 2)/ 10);
                WL_Range_CPA = TempInput * (-1);
                // Example with BetValue 10: TempInput 20000 and step 20000 × 2 / 10 = 4000, giving
                // bands 16000–19999, 12000–15999 and so on down to -60000 to -56001, then a bottom
                // band -60001 to -60,002,000.
                inputvalue = TempInput * 2 / 10;
                From2 = TempInput ;
                To2 = (From2 - 1) * 1000;
                Insert_Into_Range_Table3(Simulator_Id, From2, To2);
                From1 = TempInput - inputvalue;
                To1 = TempInput - 1;
                Insert_Into_Range_Table3(Simulator_Id, From1, To1);

                TmpFr = From1;
                TmpTo = To1;
                for (int i = 1; i < 20; i++)
                {
                    TmpFr = TmpFr - inputvalue;
                    TmpTo = TmpTo - inputvalue;
                    Insert_Into_Range_Table3(Simulator_Id, TmpFr, TmpTo);
                }
                From__1 = TmpFr - 1;
                To__1 = (From__1 - 1) * 1000;
                Insert_Into_Range_Table3(Simulator_Id, From__1, To__1);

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

        /// <summary>
        /// Counterpart of Insert_Into_Range_Table for the _3 procedure, with the same parameters
        /// and rethrow.
        /// </summary>
        void Insert_Into_Range_Table3(long Settings_Id, double Record_From, double Record_To)
        {
            try
            {
                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = "SP_Blackjack_Simulator_Insert_Into_Range_3";
                cmd.Parameters.AddWithValue("@Simulator_Id", Settings_Id);
                cmd.Parameters.AddWithValue("@Record_From", Record_From);
                cmd.Parameters.AddWithValue("@Record_To", Record_To);
                cmd.Parameters.AddWithValue("@Count_Range", 0);
                cmd.Parameters.AddWithValue("@ModeType", "I");
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Connection = con;
                con.Open();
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

        public int Insert_Strategy_Of_Admin(UserObject obj)
        {
            int ret = 0;
            if (con.State == ConnectionState.Open)
                con.Close();
            con.Open();

            try
            {

                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = "SP_Blackjack_Simulator_Insert_AdminStrategyByUser";
                cmd.Parameters.AddWithValue("@User_Id", obj.User_ID);
                // SqlClient matches stored procedure parameters by name, so this name must keep
                // exactly the spelling the procedure declares.
                cmd.Parameters.AddWithValue("@Simulatior_Id", obj.Simulator_Id);
                cmd.Parameters.AddWithValue("@Checked", obj.AdStrategyChecked);

                SqlParameter returnValue = new SqlParameter("@ReturnVal", SqlDbType.VarChar, 1000);
                returnValue.Direction = ParameterDirection.Output;
                returnValue.Value = "";
                cmd.Parameters.Add(returnValue);


                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Connection = con;

                cmd.ExecuteNonQuery();
                ret = Convert.ToInt32(cmd.Parameters["@ReturnVal"].Value);
            }
            catch 
            {
            }
            finally
            {
                con.Close();
            }
            return ret;
        }

        public DataTable Strategy_Select()
        {
            dt = new DataTable();
            try
            {

                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = "SP_Blackjack_Simulators_Select";
                cmd.Parameters.AddWithValue("@Simulator_Id", DBNull.Value);
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Connection = con;
                con.Open();
                SqlDataAdapter da = new SqlDataAdapter(cmd);
                da.Fill(dt);
            }
            catch 
            {
            }
            finally
            {
                con.Close();
            }
            return dt;
        }

        /// <summary>
        /// Fills rows for a user id and role id pair; errors return an empty table.
        /// </summary>
        public DataTable Get_Strategy_ByAdmin(UserObject obj)
        {
            dt = new DataTable();
            try
            {

                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = "SP_Blackjack_Simulator_Admin_User_BasedStrategy";
                cmd.Parameters.AddWithValue("@User_Id", obj.User_ID);
                cmd.Parameters.AddWithValue("@Role_Id", obj.Role_ID);
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Connection = con;
                con.Open();
                SqlDataAdapter da = new SqlDataAdapter(cmd);
                da.Fill(dt);
            }
            catch 
            {
            }
            finally
            {
                con.Close();
            }
            return dt;
        }

        /// <summary>
        /// Loads the strategies visible to a user, then for each row runs three inline queries
        /// keyed by its Settings_ID: one fills in zero statistics from alternate data, one computes
        /// a round-weighted average EV into AVERAGEEV, and one gathers casino names into
        /// CasinoName. The rows are edited in place and the same table is returned.
        /// </summary>
        public DataTable Get_Strategy_ByUser_NF(UserObject obj)
        {
            dt = new DataTable();
            try
            {

                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = "SP_Blackjack_Simulator_User_AllAdmin_Strategy";
                cmd.Parameters.AddWithValue("@User_Id", obj.User_ID);

                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Connection = con;
                con.Open();
                SqlDataAdapter da = new SqlDataAdapter(cmd);
                da.Fill(dt);

                // da1 is given cmd as its SelectCommand below and keeps that reference, so each
                // later change to cmd.CommandText changes what da1.Fill runs.
                SqlDataAdapter da1 = new SqlDataAdapter();
                // The parameter is added once and only its value is reset for each row; @User_Id
                // stays attached, but the text queries refer only to @Settings_ID.
                SqlParameter settingParam = cmd.Parameters.AddWithValue("@Settings_ID", DBNull.Value);
                foreach (DataRow dr in dt.Rows)
                {
                    // Convert.ToString sends the id as text, and a DBNull Settings_ID becomes an
                    // empty string.
                    string settingId = Convert.ToString(dr["Settings_ID"]);
                    settingParam.Value = settingId;
                    cmd.CommandType = CommandType.Text;
                    // Sums the dealer's rounds for this settings id and carries the seven stored
                    // alternate figures as group columns; the id and dealer filter sit in HAVING,
                    // so they apply after grouping.
                    cmd.CommandText = "SELECT SUM(Blackjack_Simulator_SaveResult.CRounds) as TotalRoundg, " +
                                        "Blackjack_Simulator_SaveResult.Settings_ID,Blackjack_ResultFinal.Player_Seq, " +
                                        "Blackjack_Simulator_AlternateData.Sim_Dealer_Ern_Per_round AS SDEPR," +
                                        "Blackjack_Simulator_AlternateData.PerHour AS PerHour," +
                                        "Blackjack_Simulator_AlternateData.Per_Hour_Per_Player AS PerHourPerPlayer," +
                                        "Blackjack_Simulator_AlternateData.PerRound AS PerRound," +
                                        "Blackjack_Simulator_AlternateData.PerHand PerHand," +
                                        "Blackjack_Simulator_AlternateData.TotalRound TotalRound," +
                                        "Blackjack_Simulator_AlternateData.Simulated_New_Dealer_Earning_Per_Hour AS Simulatednewdealerearningperhour" +
                                        " FROM  Blackjack_ResultFinal " +
                                        "INNER JOIN Blackjack_Simulator_SaveResult ON Blackjack_ResultFinal.Save_ID = Blackjack_Simulator_SaveResult.Save_ID " +
                                        "INNER JOIN Blackjack_Simulator_UserSettings ON Blackjack_Simulator_SaveResult.Settings_ID = Blackjack_Simulator_UserSettings.Settings_ID" +
                                        " INNER JOIN Blackjack_Simulator_Players ON Blackjack_Simulator_UserSettings.Player_Id = Blackjack_Simulator_Players.Player_Id   " +
                                        "INNER JOIN Blackjack_Simulator_AlternateData ON  Blackjack_Simulator_AlternateData.Settings_ID =  Blackjack_Simulator_UserSettings.Settings_ID" +
                                        "             " +
                                        "GROUP BY Blackjack_Simulator_SaveResult.Settings_ID, Blackjack_ResultFinal.Player_Seq,Blackjack_Simulator_UserSettings.HandsPerRound, " +
                                        "Blackjack_Simulator_Players.Players," +
                                        "Blackjack_Simulator_AlternateData.Sim_Dealer_Ern_Per_round," +
                                        "Blackjack_Simulator_AlternateData.PerHour," +
                                        "Blackjack_Simulator_AlternateData.Per_Hour_Per_Player," +
                                        "Blackjack_Simulator_AlternateData.PerRound," +
                                        "Blackjack_Simulator_AlternateData.PerHand," +
                                        "Blackjack_Simulator_AlternateData.TotalRound," +
                                        "Blackjack_Simulator_AlternateData.Simulated_New_Dealer_Earning_Per_Hour" +
                                        " HAVING (Blackjack_Simulator_SaveResult.Settings_ID = @Settings_ID) AND (Blackjack_ResultFinal.Player_Seq = N'Dealer')";
                    da1.SelectCommand = cmd;

                    DataTable dt_AltData = new DataTable();
                    da1.Fill(dt_AltData);
                    // A cell is replaced with the first result row's value only when its text is
                    // exactly "0.00"; any other text, including the empty text of a DBNull, keeps
                    // the procedure's value.
                    if (dt_AltData.Rows.Count > 0)
                    {
                        if (dr["SDEPR"].ToString() == "0.00")
                        {
                            dr["SDEPR"] = dt_AltData.Rows[0]["SDEPR"];
                        }
                        if (dr["TotalRound"].ToString() == "0.00")
                        {
                            dr["TotalRound"] = dt_AltData.Rows[0]["TotalRound"];
                        }
                        if (dr["PerHand"].ToString() == "0.00")
                        {
                            dr["PerHand"] = dt_AltData.Rows[0]["PerHand"];
                        }
                        if (dr["PerRound"].ToString() == "0.00")
                        {
                            dr["PerRound"] = dt_AltData.Rows[0]["PerRound"];
                        }
                        if (dr["PerHour"].ToString() == "0.00")
                        {
                            dr["PerHour"] = dt_AltData.Rows[0]["PerHour"];
                        }
                        if (dr["PerHourPerPlayer"].ToString() == "0.00")
                        {
                            dr["PerHourPerPlayer"] = dt_AltData.Rows[0]["PerHourPerPlayer"];
                        }
                        if (dr["Simulatednewdealerearningperhour"].ToString() == "0.00")
                        {
                            dr["Simulatednewdealerearningperhour"] = dt_AltData.Rows[0]["Simulatednewdealerearningperhour"];
                        }
                    }
                    DataTable dt_temp = new DataTable();
                    // Lists each saved dealer result for the settings id with its rounds and EV ×
                    // rounds, so the average below weights each result by its rounds.
                    cmd.CommandText = "SELECT SR.CRounds as TotalRound ,RF.EV * SR.CRounds as EVRound\r\n" +
                    "                    FROM Blackjack_ResultFinal AS RF INNER JOIN\r\n" +
                    "                    Blackjack_Simulator_SaveResult AS SR ON RF.Save_ID = SR.Save_ID\r\n" +
                    "                    where (SR.Settings_ID = @Settings_ID) AND (RF.Player_Seq = N'Dealer')";
                    cmd.Connection = con;
                    con.Close();
                    con.Open();
                    da1.Fill(dt_temp);

                    double Totalround = 0, EVRound = 0, totalEV = 0;
                    // The average is computed only when the first query found a dealer row;
                    // otherwise AVERAGEEV is set to the text "0.00".
                    if (dt_AltData.Rows.Count > 0)
                    {
                        for (int i = 0; i < dt_temp.Rows.Count; i++)
                        {
                            // Rows whose total or EV prints as empty, as DBNull does, are skipped
                            // and add nothing to either sum.
                            if (dt_temp.Rows[i]["TotalRound"].ToString() != "" && dt_temp.Rows[i]["EVRound"].ToString() != "")
                            {
                                Totalround = Totalround + Convert.ToDouble(dt_temp.Rows[i]["TotalRound"].ToString());
                                EVRound = EVRound + Convert.ToDouble(dt_temp.Rows[i]["EVRound"].ToString());
                            }
                        }
                        // Example: 2000 rounds with EVRound 30 and 1000 rounds with EVRound 10
                        // give 40 / 3000 ≈ 0.0133, stored as 0.01. If either sum is 0 the division
                        // is skipped and AVERAGEEV keeps the procedure's value.
                        if (EVRound != 0 && Totalround != 0)
                        {
                            totalEV = EVRound / Totalround;
                            dr["AVERAGEEV"] = Math.Round(totalEV, 2);

                        }
                    }
                    else
                    {
                        dr["AVERAGEEV"] = "0.00";
                    }

                    // Get Casino Names
                    cmd.CommandText = "SELECT dbo.Blackjack_Simulators.Simulator_Id, dbo.Blackjack_Simulators.Simulator_Name, dbo.Blackjack_Simulator_Casino.Casino_Name, \r\n" +
                           "                    dbo.Blackjack_Simulator_UserSettings.Settings_ID\r\n" +
                           "                    FROM dbo.Blackjack_Simulators INNER JOIN\r\n" +
                           "                    dbo.Blackjack_Simulator_CasinoMapping ON dbo.Blackjack_Simulators.Simulator_Id = dbo.Blackjack_Simulator_CasinoMapping.Simulator_Id INNER JOIN\r\n" +
                           "                    dbo.Blackjack_Simulator_Casino ON dbo.Blackjack_Simulator_CasinoMapping.Casino_Id = dbo.Blackjack_Simulator_Casino.Casino_Id INNER JOIN\r\n" +
                           "                    dbo.Blackjack_Simulator_UserSettings ON dbo.Blackjack_Simulators.Simulator_Id = dbo.Blackjack_Simulator_UserSettings.Simulator_Id\r\n" +
                           "                    WHERE (dbo.Blackjack_Simulator_UserSettings.Settings_ID = @Settings_ID)";
                    DataTable dt_casino = new DataTable();
                    cmd.Connection = con;
                    con.Close();
                    con.Open();
                    da1.Fill(dt_casino);
                    // Names are joined with "<br/>" between them, so casinos A and B become
                    // "A<br/>B"; with no mapping rows the text stays empty.
                    String casinoname = "";
                    if (dt_casino.Rows.Count > 0)
                    {
                        for (int j = 0; j < dt_casino.Rows.Count; j++)
                        {
                            if (j > 0)
                            {
                                casinoname = casinoname + "<br/>";
                            }
                            casinoname = casinoname + dt_casino.Rows[j]["Casino_Name"].ToString();
                        }
                    }
                    // The joined names are written only when CasinoName holds the literal text
                    // "NULL"; a DBNull prints as an empty string and is left as it is.
                    if (dr["CasinoName"].ToString() == "NULL")
                    {
                        dr["CasinoName"] = casinoname;
                    }
                }
                // Marks every edited row unchanged, so the filled-in values read as original data
                // to later row-state checks or adapter updates. An exception inside the loop skips
                // this, leaving the rows edited so far marked as modified and the rest as the
                // procedure returned them.
                dt.AcceptChanges();
            }
            catch 
            {
            }
            finally
            {
                con.Close();
            }
            return dt;


        }

        /// <summary>
        /// Calls the same select procedure as Strategy_Select with obj.Simulator_Id as the filter
        /// value; errors give an empty table.
        /// </summary>
        public DataTable Strategy_SelectByStrageyID(StrategyObject obj)
        {
            dt = new DataTable();
            try
            {

                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = "SP_Blackjack_Simulators_Select";
                cmd.Parameters.AddWithValue("@Simulator_Id", obj.Simulator_Id);
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Connection = con;
                con.Open();
                SqlDataAdapter da = new SqlDataAdapter(cmd);
                da.Fill(dt);
            }
            catch 
            {
            }
            finally
            {
                con.Close();
            }
            return dt;
        }

        public void Strategy_Update(StrategyObject obj)
        {
            try
            {

                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = "SP_Blackjack_Simulators_IUD";
                cmd.Parameters.AddWithValue("@Sim_Id", System.DBNull.Value);
                cmd.Parameters.AddWithValue("@Simulator_Id", obj.Simulator_Id);
                cmd.Parameters.AddWithValue("@Simulator_Name", obj.Simulator_Name);
                cmd.Parameters.AddWithValue("@Simulator_Description", obj.Simulator_Description);

                cmd.Parameters.AddWithValue("@ModeType", "U");
                cmd.Parameters.AddWithValue("@Count", 0);
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Connection = con;
                con.Open();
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

        /// <summary>
        /// This method and the two after it each run one range update procedure for a simulator id,
        /// differing only in the _2 or _3 suffix of the procedure name; errors are dropped.
        /// </summary>
        public void Update_RangeTables(long Simulator_Id)
        {

            try
            {

                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = "SP_Blackjack_Simulator_Update_WL_Hgst_Lwst_Range";
                cmd.Parameters.AddWithValue("@Simulator_Id", Simulator_Id);
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Connection = con;
                con.Open();
                cmd.ExecuteNonQuery();
            }
            catch 
            {
            }
            finally
            {
                con.Close();
            }

        }

        public void Update_RangeTables_2(long Simulator_Id)
        {

            try
            {

                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = "SP_Blackjack_Simulator_Update_WL_Hgst_Lwst_Range_2";
                cmd.Parameters.AddWithValue("@Simulator_Id", Simulator_Id);
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Connection = con;
                con.Open();
                cmd.ExecuteNonQuery();
            }
            catch 
            {
            }
            finally
            {
                con.Close();
            }

        }

        public void Update_RangeTables_3(long Simulator_Id)
        {

            try
            {

                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = "SP_Blackjack_Simulator_Update_WL_Hgst_Lwst_Range_3";
                cmd.Parameters.AddWithValue("@Simulator_Id", Simulator_Id);
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Connection = con;
                con.Open();
                cmd.ExecuteNonQuery();
            }
            catch 
            {
            }
            finally
            {
                con.Close();
            }

        }    

        /// <summary>
        /// Runs mode "D" with only the id set, while name and description go as DBNull. Unlike
        /// Strategy_Update, a failure here is dropped, so the caller gets no sign that the row was
        /// not deleted.
        /// </summary>
        public void Strategy_Delete(StrategyObject obj)
        {
            try
            {

                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = "SP_Blackjack_Simulators_IUD";
                cmd.Parameters.AddWithValue("@Sim_Id", System.DBNull.Value);
                cmd.Parameters.AddWithValue("@Simulator_Id", obj.Simulator_Id);
                cmd.Parameters.AddWithValue("@Simulator_Name", System.DBNull.Value);
                cmd.Parameters.AddWithValue("@Simulator_Description", System.DBNull.Value);
                cmd.Parameters.AddWithValue("@ModeType", "D");
                cmd.Parameters.AddWithValue("@Count", 0);
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Connection = con;
                con.Open();
                cmd.ExecuteNonQuery();
            }
            catch 
            {
            }
            finally
            {
                con.Close();
            }
        }

        /// <summary>
        /// This method and the three after it each run a parameterless select procedure and return
        /// its rows, or an empty table on failure.
        /// </summary>
        public DataTable Strategy_FetchInsurance()
        {
            dt = new DataTable();
            try
            {

                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = "SP_Blackjack_Simulator_Insurance_S";
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Connection = con;
                con.Open();
                SqlDataAdapter da = new SqlDataAdapter(cmd);
                da.Fill(dt);
            }
            catch 
            {
            }
            finally
            {
                con.Close();
            }
            return dt;
        }

        public DataTable Strategy_FetchDecks()
        {
            dt = new DataTable();
            try
            {

                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = "SP_Blackjack_Simulator_Decks_S";
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Connection = con;
                con.Open();
                SqlDataAdapter da = new SqlDataAdapter(cmd);
                da.Fill(dt);
            }
            catch 
            {
            }
            finally
            {
                con.Close();
            }
            return dt;
        }

        public DataTable Strategy_FetchDLRHIT()
        {
            dt = new DataTable();
            try
            {

                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = "SP_Blackjack_Simulator_DLRHIT_S";
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Connection = con;
                con.Open();
                SqlDataAdapter da = new SqlDataAdapter(cmd);
                da.Fill(dt);
            }
            catch 
            {
            }
            finally
            {
                con.Close();
            }
            return dt;
        }

        public DataTable Strategy_DoubleAfterSplit()
        {
            dt = new DataTable();
            try
            {

                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = "SP_Blackjack_Simulator_Double_After_S";
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Connection = con;
                con.Open();
                SqlDataAdapter da = new SqlDataAdapter(cmd);
                da.Fill(dt);
            }
            catch 
            {
            }
            finally
            {
                con.Close();
            }
            return dt;
        }
    }
}
