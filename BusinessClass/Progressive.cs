/*
 * Calls the BJ_Progressive stored procedure for one settings id and returns the text it writes to
 * the @strResult output parameter. The connection is closed first if already open, then opened
 * around the call and closed after it. Errors propagate to the caller.
 */
using System;
using System.Data.SqlClient;
using System.Data;

namespace BusinessLayer
{
    public class Progressive
    {
        SqlConnection con = ConnectionClass.ConnectionSql();
        public string GenerateProgressiveChart(long SettingsId)
        {
            string page = "";
            if (con.State == ConnectionState.Open)
                con.Close();
            con.Open();
            SqlCommand cmd = new SqlCommand();
            cmd.CommandText = ("BJ_Progressive");
            cmd.Parameters.AddWithValue("@SettingsId", SettingsId);

            // Declared as varchar of length 50000, which caps the text the procedure can hand
            // back.
            SqlParameter param1 = new SqlParameter("@strResult", SqlDbType.VarChar, 50000);
            param1.Direction = ParameterDirection.Output;
            cmd.Parameters.Add(param1);

            cmd.CommandType = CommandType.StoredProcedure;
            cmd.Connection = con;
            cmd.ExecuteNonQuery();
            page = Convert.ToString(cmd.Parameters["@strResult"].Value);
            con.Close();
            return page;
        }
    }
}
