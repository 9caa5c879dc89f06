/*
 * Manages roles and their links to simulators through stored procedures. SP_Blackjack_Roles_IUD
 * inserts, updates or deletes a role by @ModeType "I", "U" or "D". SP_Blackjack_Roles_Select and
 * SP_Blackjack_Role_SelectByPriority read roles, and SP_Blackjack_SimulatorMapping_ID adds ("I")
 * or removes ("R") role–simulator links. Role writes rethrow errors, but reads and link writes
 * swallow them, so a failed read returns an empty or partial table and a failed link write gives
 * no signal. GetPriority returns an integer output parameter as text.
 */
using System;
using System.Linq;
using System.Data;
using System.Data.SqlClient;
using DataLayer;
namespace BusinessLayer
{
    public class RoleLogics:IRoleLogics
    {
        #region Declaration
        /// <summary>
        /// Each method opens and closes this itself, except GetMinimumPriority. Since Open throws
        /// on an already-open connection, calls on one instance must run one at a time.
        /// </summary>
        SqlConnection con = ConnectionClass.ConnectionSql();
        /// <summary>
        /// Each read replaces it with a new table, which is also the object returned.
        /// </summary>
        DataTable dt = null;
        #endregion
        public void Role_Insert(Role obj)
        {
            try
            {
                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = ("SP_Blackjack_Roles_IUD");
                cmd.Parameters.AddWithValue("@Role_Id", obj.Role_Id);
                cmd.Parameters.AddWithValue("@Role_Name", obj.Role_Name);
                cmd.Parameters.AddWithValue("@Role_Description", obj.Role_Desc);
                cmd.Parameters.AddWithValue("@Priroty", obj.Priroty);
                // Mode "I" picks this call's operation in the shared procedure.
                // Role_UpdateByRoleId and Role_DeleteByRoleId send the same parameters with "U"
                // and "D".
                cmd.Parameters.AddWithValue("@ModeType", "I");
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Connection = con;
                con.Open();
                cmd.ExecuteNonQuery();

            }
            catch
            {
                // Rethrows after finally closes the connection, so insert failures reach the
                // caller.
                throw;
            }
            finally
            {
                con.Close();
            }

        }
        public DataTable Role_Select()
        {
            dt = new DataTable();
            try
            {
                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = ("SP_Blackjack_Roles_Select");
                // Sends a database null in place of an id. Role_Select_ByRoleID and Role_Select1
                // call the same procedure with a concrete id.
                cmd.Parameters.AddWithValue("@Role_Id", DBNull.Value);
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
        public DataTable Role_Select_ByRoleID(Role obj)
        {
            dt = new DataTable();
            try
            {
                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = ("SP_Blackjack_Roles_Select");
                cmd.Parameters.AddWithValue("@Role_Id", obj.Role_Id);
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
        /// Sends the same five parameters as Role_Insert; only the mode value differs.
        /// </summary>
        public void Role_UpdateByRoleId(Role obj)
        {
            try
            {
                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = ("SP_Blackjack_Roles_IUD");
                cmd.Parameters.AddWithValue("@Role_Id", obj.Role_Id);
                cmd.Parameters.AddWithValue("@Role_Name", obj.Role_Name);
                cmd.Parameters.AddWithValue("@Role_Description", obj.Role_Desc);
                cmd.Parameters.AddWithValue("@Priroty", obj.Priroty);
                cmd.Parameters.AddWithValue("@ModeType", "U");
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
        public void Role_DeleteByRoleId(Role obj)
        {
            try
            {
                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = ("SP_Blackjack_Roles_IUD");
                cmd.Parameters.AddWithValue("@Role_Id", obj.Role_Id);
                // For the delete, name and description go as database nulls, so only Role_Id and
                // Priroty carry values from obj.
                cmd.Parameters.AddWithValue("@Role_Name", DBNull.Value);
                cmd.Parameters.AddWithValue("@Role_Description",DBNull.Value);
                cmd.Parameters.AddWithValue("@Priroty", obj.Priroty);
                cmd.Parameters.AddWithValue("@ModeType", "D");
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
        public DataTable Role_Select_ByPriority(Role obj)
        {
            try
            {
                dt = new DataTable();
                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = ("SP_Blackjack_Role_SelectByPriority");
                // Filters on both Priroty and Role_Id taken from obj.
                cmd.Parameters.AddWithValue("@Priroty", obj.Priroty);
                cmd.Parameters.AddWithValue("@Role_Id", obj.Role_Id);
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
        public void Role_MapWithSimulator(Role obj,StrategyObject obj1)
        {
            try
            {
                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = ("SP_Blackjack_SimulatorMapping_ID");
                // Map_Id is always null here, so the link is described only by the role and
                // simulator ids.
                cmd.Parameters.AddWithValue("@Map_Id",DBNull.Value);
                cmd.Parameters.AddWithValue("@Role_Id", obj.Role_Id);
                cmd.Parameters.AddWithValue("@Simulator_Id", obj1.Simulator_Id);
                cmd.Parameters.AddWithValue("@ModeType", "I");
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Connection = con;
                con.Open();
                // Any exception from this call is swallowed, so the caller cannot tell whether the
                // link was written.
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
        /// Reads link rows for the role id and simulator id taken from the two objects.
        /// </summary>
        public DataTable Role_Select_BySimulator(Role obj, StrategyObject obj1)
        {
            try
            {
                dt = new DataTable();
                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = ("SP_Blackjack_SimulatorMapping_Select");
                cmd.Parameters.AddWithValue("@Role_Id", obj.Role_Id);
                cmd.Parameters.AddWithValue("@Simulator_Id", obj1.Simulator_Id);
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

        public void Role_DeleteBySimulator(StrategyObject obj)
        {
            try
            {
                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = ("SP_Blackjack_SimulatorMapping_ID");
                cmd.Parameters.AddWithValue("@Map_Id", DBNull.Value);
                // With Role_Id null and mode "R", only Simulator_Id from obj is passed to identify
                // the links.
                cmd.Parameters.AddWithValue("@Role_Id",DBNull.Value);
                cmd.Parameters.AddWithValue("@Simulator_Id", obj.Simulator_Id);
                cmd.Parameters.AddWithValue("@ModeType", "R");
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Connection = con;
                con.Open();
                // As with Role_MapWithSimulator, a failure here is swallowed without notice.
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
        public DataTable GetMinimumPriority()
        {
            dt = new DataTable();
            try
            {
                SqlCommand cmd = new SqlCommand();
                // Inline SQL instead of a procedure. It yields one row holding the smallest
                // Priroty in Blackjack_Roles, or a null value when the table has no rows.
                cmd.CommandText = ("SELECT MIN(Priroty)as Priroty from dbo.Blackjack_Roles");
                cmd.CommandType = CommandType.Text;
                cmd.Connection = con;
                // The connection is not opened here; SqlDataAdapter.Fill opens a closed connection
                // itself and closes it again when done.
                SqlDataAdapter da = new SqlDataAdapter(cmd);
                da.Fill(dt);
             
            }
            catch
            {
            }
            finally
            {
            }
            return dt;
        }
        /// <summary>
        /// Same call as Role_Select_ByRoleID, but the caller passes the id directly as an int
        /// instead of a Role.
        /// </summary>
        public DataTable Role_Select1(int ID)
        {
            dt = new DataTable();
            try
            {
                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = ("SP_Blackjack_Roles_Select");
                cmd.Parameters.AddWithValue("@Role_Id", ID);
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


        #region RoleMgmt-New
        public string GetPriority(long UserId)
        {
            SqlCommand cmd = new SqlCommand();
            try
            {
                // Closing first lets this method run even when the shared connection was left open
                // by an earlier call.
                if (con.State == ConnectionState.Open)
                    con.Close();
                con.Open();
                cmd.Connection = con;
                cmd.CommandText = "SP_Blackjack_GetPriority";
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Parameters.AddWithValue("@UserId", UserId);
                // @Msg is an int output parameter whose value is returned as text; for example, 3
                // comes back as "3".
                cmd.Parameters.Add("@Msg", SqlDbType.Int);
                cmd.Parameters["@Msg"].Direction = ParameterDirection.Output;
                cmd.ExecuteNonQuery();
                string count = Convert.ToString(cmd.Parameters["@Msg"].Value);
               return count;
            }
            catch (Exception ex)
            {
                // On any exception the error message is returned in place of the number, so
                // callers must not assume the result parses as an integer.
                return ex.Message.ToString();
            }
            finally
            {
                // Runs on both the success and error paths, disposing the command and closing the
                // connection.
                cmd.Dispose();
                con.Close();
            }
        }
        #endregion
    }

}
