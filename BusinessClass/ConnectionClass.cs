using System.Configuration;
using System.Data.SqlClient;

namespace BusinessLayer
{
    /// <summary>
    /// Hands each logic class its own connection on the BlackJackConnection app setting, the one
    /// StrategyLogic reads.
    /// </summary>
    public static class ConnectionClass
    {
        public static SqlConnection ConnectionSql()
        {
            return new SqlConnection(ConfigurationManager.AppSettings["BlackJackConnection"]);
        }
    }
}
