/*
 * Reads blackjack simulator option lists and rebate settings from SQL Server stored procedures,
 * and writes rebate settings back. Every method builds a SqlCommand on the shared connection con,
 * opens it, runs one procedure, and closes it in a finally block, so con must be closed when any
 * method starts. The list loaders take no parameters, put their rows in a new table held in the
 * shared dt field, and hide errors. The lookup, detail, save and update methods bind parameters
 * and pass failures on to the caller. Save and update send the same 23 values and differ only in
 * the procedure they call.
 */
using System.Data;
using DataLayer;

namespace BusinessLayer
{
    public partial class StrategyLogic : IStrategyLogic
    {
        /// <summary>
        /// Loads the option list for even money on an ace. Like the other option lists here, it
        /// returns a table that is new on each call and has no rows if the query fails. The
        /// exception is swallowed by the empty catch.
        /// </summary>
        public System.Data.DataTable Strategy_EvenMoneyOnA()
        {
            // dt is a class member, not a local. It is replaced here so rows from an earlier call
            // never carry over. After the return it still refers to the table just handed back,
            // until the next loader or lookup replaces it.
            dt = new System.Data.DataTable();
            try
            {
                // A new command is built on each call and bound to the shared con. Across the list
                // loaders in this file, only the procedure name changes.
                System.Data.SqlClient.SqlCommand sc = new System.Data.SqlClient.SqlCommand();
                sc.CommandText = "SP_Blackjack_Simulator_EvenMoney_S";
                // StoredProcedure makes CommandText be read as a procedure name, not as SQL text.
                // Since no parameters are added, the procedure must be callable without any.
                sc.CommandType = CommandType.StoredProcedure;
                sc.Connection = con;
                // Open throws if con is already open. Here that lands in the empty catch, and the
                // caller gets back the new empty table without any sign of the cause.
                con.Open();
                // Fill finds the connection already open and leaves it open, so the finally block
                // is what closes it.
                System.Data.SqlClient.SqlDataAdapter da = new System.Data.SqlClient.SqlDataAdapter(sc);
                da.Fill(dt);
            }
            catch
            {

            }
            finally
            {
                // Close runs on success and on failure alike. Closing an already closed
                // SqlConnection does not throw, so this line is harmless when Open itself failed.
                con.Close();
            }
            // On failure this is the new empty table, so callers get a table and never null.
            return dt;
        }

        /// <summary>
        /// Returns the game style options by the same open, fill and close steps as the even money
        /// list. On any error it also returns an empty table.
        /// </summary>
        public System.Data.DataTable Strategy_GameStyle()
        {
            dt = new System.Data.DataTable();
            try
            {
                System.Data.SqlClient.SqlCommand sc = new System.Data.SqlClient.SqlCommand();
                sc.CommandText = "SP_Blackjack_Simulator_GameStyle_S";
                sc.CommandType = CommandType.StoredProcedure;
                sc.Connection = con;
                con.Open();
                System.Data.SqlClient.SqlDataAdapter da = new System.Data.SqlClient.SqlDataAdapter(sc);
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
        /// Returns the hands options. Like every loader here it reassigns dt, so after two loaders
        /// run in turn, dt points at the second table while the first caller keeps its own
        /// reference.
        /// </summary>
        public System.Data.DataTable Strategy_Hands()
        {
            dt = new System.Data.DataTable();
            try
            {
                System.Data.SqlClient.SqlCommand sc = new System.Data.SqlClient.SqlCommand();
                sc.CommandText = "SP_Blackjack_Simulator_Hands_S";
                sc.CommandType = CommandType.StoredProcedure;
                sc.Connection = con;
                con.Open();
                System.Data.SqlClient.SqlDataAdapter da = new System.Data.SqlClient.SqlDataAdapter(sc);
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
        /// Returns the max split options through its own procedure. A failure gives an empty table
        /// instead of an exception.
        /// </summary>
        public System.Data.DataTable Strategy_MaxSplit()
        {
            dt = new System.Data.DataTable();
            try
            {
                System.Data.SqlClient.SqlCommand sc = new System.Data.SqlClient.SqlCommand();
                sc.CommandText = "SP_Blackjack_Simulator_MaxSplit_S";
                sc.CommandType = CommandType.StoredProcedure;
                sc.Connection = con;
                con.Open();
                System.Data.SqlClient.SqlDataAdapter da = new System.Data.SqlClient.SqlDataAdapter(sc);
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
        /// Returns the pay options. The procedure name must match the database exactly, because it
        /// is sent as the name to call.
        /// </summary>
        public System.Data.DataTable Strategy_Pay()
        {
            dt = new System.Data.DataTable();
            try
            {
                System.Data.SqlClient.SqlCommand sc = new System.Data.SqlClient.SqlCommand();
                sc.CommandText = "SP_Blackjack_Simulator_Pay_S";
                sc.CommandType = CommandType.StoredProcedure;
                sc.Connection = con;
                con.Open();
                System.Data.SqlClient.SqlDataAdapter da = new System.Data.SqlClient.SqlDataAdapter(sc);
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
        /// Returns the penetration options, with the same connection rule as the others: con must
        /// be closed on entry, or the result is empty.
        /// </summary>
        public System.Data.DataTable Strategy_Penetration()
        {
            dt = new System.Data.DataTable();
            try
            {
                System.Data.SqlClient.SqlCommand sc = new System.Data.SqlClient.SqlCommand();
                sc.CommandText = "SP_Blackjack_Simulator_Penetration_S";
                sc.CommandType = CommandType.StoredProcedure;
                sc.Connection = con;
                con.Open();
                System.Data.SqlClient.SqlDataAdapter da = new System.Data.SqlClient.SqlDataAdapter(sc);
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
        /// Returns the player options. The procedure it calls uses the plural Players_S, unlike the
        /// method name, so a rename on either side must keep that spelling.
        /// </summary>
        public System.Data.DataTable Strategy_Player()
        {
            dt = new System.Data.DataTable();
            try
            {
                System.Data.SqlClient.SqlCommand sc = new System.Data.SqlClient.SqlCommand();
                sc.CommandText = "SP_Blackjack_Simulator_Players_S";
                sc.CommandType = CommandType.StoredProcedure;
                sc.Connection = con;
                con.Open();
                System.Data.SqlClient.SqlDataAdapter da = new System.Data.SqlClient.SqlDataAdapter(sc);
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
        /// Returns the shuffled options by the same fill-into-dt pattern. Errors are hidden.
        /// </summary>
        public System.Data.DataTable Strategy_Shuffled()
        {
            dt = new System.Data.DataTable();
            try
            {
                System.Data.SqlClient.SqlCommand sc = new System.Data.SqlClient.SqlCommand();
                sc.CommandText = "SP_Blackjack_Simulator_Shuffled_S";
                sc.CommandType = CommandType.StoredProcedure;
                sc.Connection = con;
                con.Open();
                System.Data.SqlClient.SqlDataAdapter da = new System.Data.SqlClient.SqlDataAdapter(sc);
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
        /// Returns the split aces options. The procedure name is SplitAces_S, plural, while the
        /// method is SplitAce.
        /// </summary>
        public System.Data.DataTable Strategy_SplitAce()
        {
            dt = new System.Data.DataTable();
            try
            {
                System.Data.SqlClient.SqlCommand sc = new System.Data.SqlClient.SqlCommand();
                sc.CommandText = "SP_Blackjack_Simulator_SplitAces_S";
                sc.CommandType = CommandType.StoredProcedure;
                sc.Connection = con;
                con.Open();
                System.Data.SqlClient.SqlDataAdapter da = new System.Data.SqlClient.SqlDataAdapter(sc);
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
        /// Returns the surrender options. This procedure is separate from the one
        /// Strategy_SurrenderGame calls, so the two lists can differ.
        /// </summary>
        public System.Data.DataTable Strategy_Surrender()
        {
            dt = new System.Data.DataTable();
            try
            {
                System.Data.SqlClient.SqlCommand sc = new System.Data.SqlClient.SqlCommand();
                sc.CommandText = "SP_Blackjack_Simulator_Surrender_S";
                sc.CommandType = CommandType.StoredProcedure;
                sc.Connection = con;
                con.Open();
                System.Data.SqlClient.SqlDataAdapter da = new System.Data.SqlClient.SqlDataAdapter(sc);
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
        /// Returns the split options. This procedure is distinct from the max split and split aces
        /// procedures above.
        /// </summary>
        public System.Data.DataTable Strategy_Split()
        {
            dt = new System.Data.DataTable();
            try
            {
                System.Data.SqlClient.SqlCommand sc = new System.Data.SqlClient.SqlCommand();
                sc.CommandText = "SP_Blackjack_Simulator_Split_S";
                sc.CommandType = CommandType.StoredProcedure;
                sc.Connection = con;
                con.Open();
                System.Data.SqlClient.SqlDataAdapter da = new System.Data.SqlClient.SqlDataAdapter(sc);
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
        /// Returns the hard double options through its own procedure. Any failure yields an empty
        /// table.
        /// </summary>
        public System.Data.DataTable Strategy_DoubleHard()
        {
            dt = new System.Data.DataTable();
            try
            {
                System.Data.SqlClient.SqlCommand sc = new System.Data.SqlClient.SqlCommand();
                sc.CommandText = "SP_Blackjack_Simulator_DoubleHard_S";
                sc.CommandType = CommandType.StoredProcedure;
                sc.Connection = con;
                con.Open();
                System.Data.SqlClient.SqlDataAdapter da = new System.Data.SqlClient.SqlDataAdapter(sc);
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
        /// Returns the DoubleHitSoft options, with the same open, fill, close sequence and the same
        /// empty result on error.
        /// </summary>
        public System.Data.DataTable Strategy_DoubleHitSoft()
        {
            dt = new System.Data.DataTable();
            try
            {
                System.Data.SqlClient.SqlCommand sc = new System.Data.SqlClient.SqlCommand();
                sc.CommandText = "SP_Blackjack_Simulator_DoubleHitSoft_S";
                sc.CommandType = CommandType.StoredProcedure;
                sc.Connection = con;
                con.Open();
                System.Data.SqlClient.SqlDataAdapter da = new System.Data.SqlClient.SqlDataAdapter(sc);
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
        /// Returns the hit options. Like the other loaders, a caller that needs to tell an error
        /// from an empty list cannot do so from this method.
        /// </summary>
        public System.Data.DataTable Strategy_Hit()
        {
            dt = new System.Data.DataTable();
            try
            {
                System.Data.SqlClient.SqlCommand sc = new System.Data.SqlClient.SqlCommand();
                sc.CommandText = "SP_Blackjack_Simulator_Hit_S";
                sc.CommandType = CommandType.StoredProcedure;
                sc.Connection = con;
                con.Open();
                System.Data.SqlClient.SqlDataAdapter da = new System.Data.SqlClient.SqlDataAdapter(sc);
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
        /// Returns the surrender game options, read separately from Strategy_Surrender through
        /// SurrenderGame_S.
        /// </summary>
        public System.Data.DataTable Strategy_SurrenderGame()
        {
            dt = new System.Data.DataTable();
            try
            {
                System.Data.SqlClient.SqlCommand sc = new System.Data.SqlClient.SqlCommand();
                sc.CommandText = "SP_Blackjack_Simulator_SurrenderGame_S";
                sc.CommandType = CommandType.StoredProcedure;
                sc.Connection = con;
                con.Open();
                System.Data.SqlClient.SqlDataAdapter da = new System.Data.SqlClient.SqlDataAdapter(sc);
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
        /// Returns the bet amount options by the same pattern, with errors swallowed.
        /// </summary>
        public System.Data.DataTable Strategy_BetAmount()
        {
            dt = new System.Data.DataTable();
            try
            {
                System.Data.SqlClient.SqlCommand sc = new System.Data.SqlClient.SqlCommand();
                sc.CommandText = "SP_Blackjack_Simulator_BetAmount_S";
                sc.CommandType = CommandType.StoredProcedure;
                sc.Connection = con;
                con.Open();
                System.Data.SqlClient.SqlDataAdapter da = new System.Data.SqlClient.SqlDataAdapter(sc);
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
        /// Returns the casino list. Its procedure name has no trailing _S, unlike every other
        /// loader here, so copying this method for a new list must not carry that name over
        /// unchanged.
        /// </summary>
        public System.Data.DataTable Strategy_FetchCasino()
        {
            dt = new System.Data.DataTable();
            try
            {
                System.Data.SqlClient.SqlCommand sc = new System.Data.SqlClient.SqlCommand();
                sc.CommandText = "SP_Blackjack_Simulator_Casino";
                sc.CommandType = CommandType.StoredProcedure;
                sc.Connection = con;
                con.Open();
                System.Data.SqlClient.SqlDataAdapter da = new System.Data.SqlClient.SqlDataAdapter(sc);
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
        /// Looks up simulator rows for one settings id. The long value goes to the procedure as a
        /// bigint. If no row matches, the caller gets a table with no rows; a failed call throws.
        /// </summary>
        public System.Data.DataTable GetSmulatorIdBySettingsId(long settingid)
        {
            // Like the loaders, this replaces the shared dt field. Unlike them, it lets an error
            // escape, and then dt is left as a new, empty table.
            dt = new System.Data.DataTable();
            try
            {
                System.Data.SqlClient.SqlCommand sc = new System.Data.SqlClient.SqlCommand();
                sc.CommandText = "SP_Blackjack_GetSmulatorIdBySettingsId";
                // The parameter name must match the procedure's declared name. Parameters travel
                // by name, so their position among the command settings does not matter.
                sc.Parameters.AddWithValue("@settingid", settingid);
                sc.CommandType = CommandType.StoredProcedure;
                sc.Connection = con;
                // If con is already open, Open throws. This method rethrows that error after the
                // finally block closes the connection.
                con.Open();
                System.Data.SqlClient.SqlDataAdapter da = new System.Data.SqlClient.SqlDataAdapter(sc);
                da.Fill(dt);
            }
            catch
            {
                // A bare throw passes on the same exception with its original stack trace. The
                // finally block still runs first, on the way out.
                throw;
            }
            finally
            {
                con.Close();
            }
            return dt;
        }
        /// <summary>
        /// Loads the rebate detail rows for one simulator id, sent to the procedure as a bigint. No
        /// matching row gives a table with no rows. Any failure, including an already open
        /// connection, is rethrown once the connection has been closed.
        /// </summary>
        public System.Data.DataTable getstrategyRebateDetails(long Simulatorid)
        {
            dt = new System.Data.DataTable();
            try
            {
                System.Data.SqlClient.SqlCommand sc = new System.Data.SqlClient.SqlCommand();
                sc.CommandText = "SP_Blackjack_getstrategyRebateDetailsBySimulatorid";
                // The long value maps to bigint through AddWithValue's type inference. The
                // procedure's parameter must be named @Simulatorid, spelled exactly this way.
                sc.Parameters.AddWithValue("@Simulatorid", Simulatorid);
                sc.CommandType = CommandType.StoredProcedure;
                sc.Connection = con;
                con.Open();
                System.Data.SqlClient.SqlDataAdapter da = new System.Data.SqlClient.SqlDataAdapter(sc);
                da.Fill(dt);
            }
            catch
            {
                // A bare throw keeps the original exception and stack trace for the caller.
                throw;
            }
            finally
            {
                // Runs on success and on failure, so the shared connection is closed again before
                // the next method needs to open it.
                con.Close();
            }
            return dt;
        }

        /// <summary>
        /// Sends one StrategyObject's rebate settings to the save procedure as 23 named parameters.
        /// These are the simulator id, three start, end and percentage groups for rebate, three for
        /// percentage of win, the two betting cost values, and the start and end role-to-view
        /// values.
        /// </summary>
        public void Strategy_Rebate(StrategyObject obj)
        {
            try
            {
                System.Data.SqlClient.SqlCommand sc = new System.Data.SqlClient.SqlCommand();
                sc.CommandText = "SP_Blackjack_Strategy_Rebate";
                // AddWithValue takes each SQL type from the property's .NET type. Changing a
                // property's type in StrategyObject therefore changes what the procedure receives.
                sc.Parameters.AddWithValue("@Simulator_Id", obj.Simulator_Id);
                sc.Parameters.AddWithValue("@RebateStart1", obj.RebateStart1);
                sc.Parameters.AddWithValue("@RebateEnd1", obj.RebateEnd1);
                sc.Parameters.AddWithValue("@RebatePercentage1", obj.RebatePercentage1);
                sc.Parameters.AddWithValue("@RebateStart2", obj.RebateStart2);
                sc.Parameters.AddWithValue("@RebateEnd2", obj.RebateEnd2);
                sc.Parameters.AddWithValue("@RebatePercentage2", obj.RebatePercentage2);
                sc.Parameters.AddWithValue("@RebateStart3", obj.RebateStart3);
                sc.Parameters.AddWithValue("@RebateEnd3", obj.RebateEnd3);
                sc.Parameters.AddWithValue("@RebatePercentage3", obj.RebatePercentage3); 
                // The percentage-of-win groups follow the same start, end, percentage order as the
                // rebate groups. Each name must match a procedure parameter exactly.
                sc.Parameters.AddWithValue("@PercOfWinStart1", obj.PercOfWinStart1);
                sc.Parameters.AddWithValue("@PercOfWinEnd1", obj.PercOfWinEnd1);
                sc.Parameters.AddWithValue("@PercOfWinPercentage1", obj.PercOfWinPercentage1);
                sc.Parameters.AddWithValue("@PercOfWinStart2", obj.PercOfWinStart2);
                sc.Parameters.AddWithValue("@PercOfWinEnd2", obj.PercOfWinEnd2);
                sc.Parameters.AddWithValue("@PercOfWinPercentage2", obj.PercOfWinPercentage2);
                sc.Parameters.AddWithValue("@PercOfWinStart3", obj.PercOfWinStart3);
                sc.Parameters.AddWithValue("@PercOfWinEnd3", obj.PercOfWinEnd3);
                sc.Parameters.AddWithValue("@PercOfWinPercentage3", obj.PercOfWinPercentage3);
                // These last four values stand apart from the three-part groups. Each is still
                // bound by name, so the procedure must declare all of them.
                sc.Parameters.AddWithValue("@PercCompCostOfBetting", obj.PercCompCostOfBetting);
                sc.Parameters.AddWithValue("@PlayerExpenseOfBetting", obj.PlayerExpenseOfBetting);
                sc.Parameters.AddWithValue("@StartRoleToView", obj.StartRoleToView);
                sc.Parameters.AddWithValue("@EndRoleToView", obj.EndRoleToView);
                // Because parameters are sent by name, the order of the AddWithValue calls above
                // does not need to follow the procedure's declaration order.
                sc.CommandType = CommandType.StoredProcedure;
                sc.Connection = con;
                // The same precondition as the loaders applies: con must be closed here. Otherwise
                // Open throws, and the exception reaches the caller.
                con.Open();
                // Nothing is returned; an exception reaches the caller after the connection is
                // closed below.
                sc.ExecuteNonQuery();
            }
            catch
            {
                // A bare throw passes the original exception on, with its stack trace, after the
                // finally block has run.
                throw;
            }
            finally
            {
                // Closes the shared connection whether the save worked or not, so later calls can
                // open it again.
                con.Close();
            }
        }

        /// <summary>
        /// Sends the same 23 values, under the same names, as Strategy_Rebate, but to the update
        /// procedure. When a field is added, both parameter lists must change together, since each
        /// procedure receives exactly the names listed.
        /// </summary>
        public void RebateUpdate(StrategyObject obj)
        {
            try
            {
                System.Data.SqlClient.SqlCommand sc = new System.Data.SqlClient.SqlCommand();
                sc.CommandText = "SP_Blackjack_RebateUpdate";
                // The simulator id travels with the values, like every other parameter, and is the
                // only value here that identifies the simulator.
                sc.Parameters.AddWithValue("@Simulator_Id", obj.Simulator_Id);
                sc.Parameters.AddWithValue("@RebateStart1", obj.RebateStart1);
                sc.Parameters.AddWithValue("@RebateEnd1", obj.RebateEnd1);
                sc.Parameters.AddWithValue("@RebatePercentage1", obj.RebatePercentage1);
                sc.Parameters.AddWithValue("@RebateStart2", obj.RebateStart2);
                sc.Parameters.AddWithValue("@RebateEnd2", obj.RebateEnd2);
                sc.Parameters.AddWithValue("@RebatePercentage2", obj.RebatePercentage2);
                sc.Parameters.AddWithValue("@RebateStart3", obj.RebateStart3);
                sc.Parameters.AddWithValue("@RebateEnd3", obj.RebateEnd3);
                sc.Parameters.AddWithValue("@RebatePercentage3", obj.RebatePercentage3);
                sc.Parameters.AddWithValue("@PercOfWinStart1", obj.PercOfWinStart1);
                sc.Parameters.AddWithValue("@PercOfWinEnd1", obj.PercOfWinEnd1);
                sc.Parameters.AddWithValue("@PercOfWinPercentage1", obj.PercOfWinPercentage1);
                sc.Parameters.AddWithValue("@PercOfWinStart2", obj.PercOfWinStart2);
                sc.Parameters.AddWithValue("@PercOfWinEnd2", obj.PercOfWinEnd2);
                sc.Parameters.AddWithValue("@PercOfWinPercentage2", obj.PercOfWinPercentage2);
                sc.Parameters.AddWithValue("@PercOfWinStart3", obj.PercOfWinStart3);
                sc.Parameters.AddWithValue("@PercOfWinEnd3", obj.PercOfWinEnd3);
                sc.Parameters.AddWithValue("@PercOfWinPercentage3", obj.PercOfWinPercentage3);
                sc.Parameters.AddWithValue("@PercCompCostOfBetting", obj.PercCompCostOfBetting);
                sc.Parameters.AddWithValue("@PlayerExpenseOfBetting", obj.PlayerExpenseOfBetting);
                sc.Parameters.AddWithValue("@StartRoleToView", obj.StartRoleToView);
                sc.Parameters.AddWithValue("@EndRoleToView", obj.EndRoleToView);
                sc.CommandType = CommandType.StoredProcedure;
                sc.Connection = con;
                // Open throws if con is already open, and that error reaches the caller like any
                // other failure.
                con.Open();
                // As with the save, a failure reaches the caller.
                sc.ExecuteNonQuery();
            }
            catch
            {
                // A bare throw keeps the original exception and its stack trace.
                throw;
            }
            finally
            {
                // Closes the connection on every path, leaving con closed as the next method
                // expects.
                con.Close();
            }
        }

    }
}
