/*
 * Looks up and updates login records through one stored procedure,
 * SP_Blackjack_Simulator_Admin_US, choosing the operation with @ModeType: "S" and "x" for the two
 * lookups, "U" and "UserUpdate" for the two password changes. The lookups copy the first returned
 * row into the passed LoginObject and return that same object. When there is no row or any
 * exception, they set its four name and password fields to null instead. AdminPriority reads a
 * separate procedure into Priority. All methods share one connection that each opens and closes,
 * so calls on one instance must not overlap.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using DataLayer;


namespace BusinessLayer
{
    public class LoginLogic:ILoginLogic
    {
        #region Declaration

        /// <summary>
        /// Opened and closed inside every method; Open throws if it is already open, so one
        /// instance serves one call at a time.
        /// </summary>
        SqlConnection con = ConnectionClass.ConnectionSql();

        /// <summary>
        /// Refilled on each lookup; only its first row is ever read.
        /// </summary>
        DataTable dt = null;
        #endregion
       
        /// <summary>
        /// Callers detect a failed or unmatched login by UserName coming back null, since the same
        /// object is returned either way.
        /// </summary>
        public LoginObject Login_Select(LoginObject obj)
        {
            dt = new DataTable();
            try
            {
                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = ("SP_Blackjack_Simulator_Admin_US");
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Parameters.AddWithValue("@UserType", obj.UserType);
                cmd.Parameters.AddWithValue("@User_Name", obj.UserName);
                cmd.Parameters.AddWithValue("@Password", obj.Password);
                // A lookup carries no new password, so a database null is sent for it.
                cmd.Parameters.AddWithValue("@NewPassword", System.DBNull.Value);
                cmd.Parameters.AddWithValue("@ModeType", "S");
                cmd.Connection = con;
                con.Open();
                SqlDataAdapter da = new SqlDataAdapter(cmd);
                da.Fill(dt);
                // Only the first row is used; any further rows are ignored.
                if (dt.Rows.Count > 0)
                {
                    obj.UserName = (dt.Rows[0]["User_Name"]).ToString();
                    obj.Password = (dt.Rows[0]["Password"]).ToString();
                    obj.FirstName = (dt.Rows[0]["First_Name"]).ToString();
                    obj.LastName = (dt.Rows[0]["Last_Name"]).ToString();
                    // Convert.ToInt32 throws on empty or non-numeric text. The catch below then
                    // nulls the fields already copied, and Admin_ID keeps its earlier value.
                    obj.Admin_ID = Convert.ToInt32(dt.Rows[0]["User_Id"].ToString());
                }
                else
                {
                    // Admin_ID is not reset on a miss, so it still holds whatever the caller
                    // passed in.
                    obj.UserName = null;
                    obj.Password = null;
                    obj.FirstName = null;
                    obj.LastName = null;
                }

            }
            catch
            {
                // Any exception gives the same result as no match, so the caller cannot tell a
                // database error from a wrong password.
                obj.UserName = null;
                obj.Password = null;
                obj.FirstName = null;
                obj.LastName = null;
            }
            finally
            {
                con.Close();
            }
            return obj;
        }

        public LoginObject Login_UserSelect(LoginObject obj)
        {
            dt = new DataTable();
            try
            {
                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = ("SP_Blackjack_Simulator_Admin_US");
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Parameters.AddWithValue("@UserType", obj.UserType);
                cmd.Parameters.AddWithValue("@User_Name", obj.UserName);
                cmd.Parameters.AddWithValue("@Password", obj.Password);
                cmd.Parameters.AddWithValue("@NewPassword", System.DBNull.Value);
                // Differs from Login_Select only in this mode value; the row handling below is
                // identical.
                cmd.Parameters.AddWithValue("@ModeType", "x");
                cmd.Connection = con;
                con.Open();
                SqlDataAdapter da = new SqlDataAdapter(cmd);
                da.Fill(dt);

                if (dt.Rows.Count > 0)
                {
                    obj.UserName = (dt.Rows[0]["User_Name"]).ToString();
                    obj.Password = (dt.Rows[0]["Password"]).ToString();
                    obj.FirstName = (dt.Rows[0]["First_Name"]).ToString();
                    obj.LastName = (dt.Rows[0]["Last_Name"]).ToString();
                    obj.Admin_ID = Convert.ToInt32(dt.Rows[0]["User_Id"].ToString());
                }
                else
                {
                    obj.UserName = null;
                    obj.Password = null;
                    obj.FirstName = null;
                    obj.LastName = null;
                }

            }
            catch
            {
                obj.UserName = null;
                obj.Password = null;
                obj.FirstName = null;
                obj.LastName = null;
            }
            finally
            {
                con.Close();
            }
            return obj;
        }
        public void Login_Update(LoginObject obj)
        {
            dt = new DataTable();
            try
            {
                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = ("SP_Blackjack_Simulator_Admin_US");
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Parameters.AddWithValue("@User_Name", obj.UserName);
                cmd.Parameters.AddWithValue("@Password", obj.Password);
                // Sends both the current and the new password, but not UserType, unlike
                // Login_UserUpdate.
                cmd.Parameters.AddWithValue("@NewPassword", obj.NewPassword);
                cmd.Parameters.AddWithValue("@ModeType", "U");
                cmd.Connection = con;
                con.Open();
                cmd.ExecuteNonQuery();
            }
            catch
            {
                // Rethrows after finally closes the connection, so update failures reach the
                // caller.
                throw;
            }
            finally
            {
                con.Close();
            }
        }

        public void Login_UserUpdate(LoginObject obj)
        {
            dt = new DataTable();
            try
            {
                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = ("SP_Blackjack_Simulator_Admin_US");
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Parameters.AddWithValue("@User_Name", obj.UserName);
                cmd.Parameters.AddWithValue("@Password", obj.Password);
                cmd.Parameters.AddWithValue("@NewPassword", obj.NewPassword);
                // This mode also sends UserType, which Login_Update leaves out.
                cmd.Parameters.AddWithValue("UserType", obj.UserType);
                cmd.Parameters.AddWithValue("@ModeType", "UserUpdate");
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

        public LoginObject AdminPriority(LoginObject obj)
        {
            dt = new DataTable();
            try
            {
                SqlCommand cmd = new SqlCommand();
                // Takes no parameters and reads whatever single result the procedure returns.
                cmd.CommandText = ("SP_Blackjack_Simulator_Admin_RoleId");
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Connection = con;
                con.Open();
                SqlDataAdapter da = new SqlDataAdapter(cmd);
                da.Fill(dt);
                // Reads the Priroty column of the first row. With no rows, Rows[0] throws, the
                // exception is swallowed, and Priority keeps its previous value.
                obj.Priority=dt.Rows[0]["Priroty"].ToString();
            }
            catch
            {
            }
            finally
            {
                con.Close();
            }

            return obj;
        }
    }
}
