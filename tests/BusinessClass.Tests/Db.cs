using System;
using System.Configuration;
using System.Data.SqlClient;

namespace BusinessClass.Tests
{
    /// <summary>Test helper: names no other test uses, and plain SQL for rows no library call writes.</summary>
    static class Db
    {
        public static string Unique(string prefix) => prefix + Guid.NewGuid().ToString("N").Substring(0, 10);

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
