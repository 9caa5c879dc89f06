/*
 * Wraps one settable SqlConnection; the wrapper itself never opens, closes or disposes it.
 */
using System.Data.SqlClient;

namespace DataLayer
{
    public class Connection
    {
        public SqlConnection Conn { get; set; }
    }
}
