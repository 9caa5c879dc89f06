using System;
using System.Configuration;
using System.Data.SqlClient;

namespace BusinessClass.Tests
{
    /// <summary>Test helper: names no other test uses, and plain SQL for rows no library call writes.</summary>
    static class Db
    {
        public static string Unique(string prefix) => prefix + Guid.NewGuid().ToString("N").Substring(0, 10);

        /// <summary>An active user in the role of that name; returns the user id.</summary>
        public static long User(string role)
        {
            string name = Unique("u");
            Scalar("INSERT INTO Blackjack_Simulator_User (User_Name, Password, Active, Role_Id) " +
                   "SELECT @p0, 'pw', 1, Role_Id FROM Blackjack_Roles WHERE Role_Name = @p1", name, role);
            return Convert.ToInt64(Scalar("SELECT User_ID FROM Blackjack_Simulator_User WHERE User_Name = @p0", name));
        }

        public static long RoleId(string role) =>
            Convert.ToInt64(Scalar("SELECT Role_Id FROM Blackjack_Roles WHERE Role_Name = @p0", role));

        public static object Scalar(string sql, params object[] values)
        {
            using (var con = new SqlConnection(ConfigurationManager.AppSettings["BlackJackConnection"]))
            using (var cmd = new SqlCommand(sql, con))
            {
                for (int i = 0; i < values.Length; i++) cmd.Parameters.AddWithValue("@p" + i, values[i]);
                con.Open();
                return cmd.ExecuteScalar();
            }
        }
    }
}
