/*
 * Runs the forum admin stored procedures. Two read methods fill a DataTable: one with topics, one
 * with the replies of a single topic. Two delete methods run a non-query keyed by Command_Id, and
 * the reply delete also sends Post_Id. Every method opens and closes the instance's one
 * connection, so calls on one instance must not overlap. Read methods swallow any exception and
 * return the table as filled so far, which may be empty, while delete methods rethrow to the
 * caller.
 */
using System.Data;
using System.Data.SqlClient;
using DataLayer;

namespace BusinessLayer
{
    public class ForumAdminLogic:IForumAdminLogic
    {
        #region Declaration
        /// <summary>
        /// Shared by all four methods, each of which opens it at the start and closes it in
        /// finally.
        /// </summary>
        SqlConnection con = ConnectionClass.ConnectionSql();
        
        /// <summary>
        /// Each read method replaces this with a new table and returns that same object.
        /// </summary>
        DataTable dt = null;

#endregion


        public DataTable Forum_TopicList()
        {
            dt = new DataTable();
            try
            { 
                SqlCommand cmd = new SqlCommand();
                // Takes no parameters, so every row the procedure returns ends up in the table.
                cmd.CommandText = ("SP_Blackjack_Forum_TopicAdmin");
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

        public void Forum_TopicDelete(ForumAdminObject obj)
        {
            try
            {
                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = ("SP_lackjack_Forum_TopicAdmin_UD");
                cmd.CommandType = CommandType.StoredProcedure;
                // Only Command_Id is read from obj; its other fields play no part in this call.
                cmd.Parameters.AddWithValue("@Command_ID",obj.Command_Id);
                cmd.Connection = con;
                con.Open();
                cmd.ExecuteNonQuery();
            }
            catch
            {
                // The finally block closes the connection first, then the original exception
                // reaches the caller unchanged.
                throw;
            }
            finally
            {
                con.Close();
            }
        }


        public DataTable Forum_TopicRepliesDetails(ForumAdminObject obj)
        {
            dt = new DataTable();
            try
            {
                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = ("SP_Blackjack_Forum_TopicRepliesAdmin");
                // Command_Id chooses which topic's replies are read.
                cmd.Parameters.AddWithValue("@Command_ID", obj.Command_Id);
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

        public void Forum_RepliesDelete(ForumAdminObject obj)
        {
            try
            {
                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = ("SP_lackjack_Forum_RepliesAdmin_UD");
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Parameters.AddWithValue("@Command_ID", obj.Command_Id);
                // Both ids come from obj, so the caller must set Post_Id as well as Command_Id
                // before calling.
                cmd.Parameters.AddWithValue("@Post_Id", obj.Post_Id);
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

    }
}
