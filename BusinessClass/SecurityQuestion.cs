/*
 * Reads the list of security questions and checks security answers through stored procedures,
 * using one SqlConnection per instance. SelectSecurityQuestion returns the filled table and
 * swallows any error. Each of the three check methods closes a leftover open connection, then
 * opens it and sends one question, its answer and a mode of q1, q2 or q3. The bit output @stat
 * becomes the result, and the connection is closed before each method returns.
 */
using System.Data;
using System.Data.SqlClient;
using DataLayer;
using BusinessLayer;
namespace BusinessLayer
{
	public class SecurityQuestion
	{
		SqlConnection con = ConnectionClass.ConnectionSql();
	
		
		public DataTable SelectSecurityQuestion()
    {
        // Created outside the try so it is returned even when the query fails; the empty catch
        // drops any exception, so the caller gets an empty or partly filled table and cannot tell
        // a failure from a result with no rows.
        DataTable dt = new DataTable();
        try
        {
            SqlCommand cmd = new SqlCommand();
            cmd.CommandText = "SelectSecurityQA";
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.Connection = con;
            
            
            con.Open();
            SqlDataAdapter adp = new SqlDataAdapter(cmd);
            adp.Fill(dt);
            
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
    
    
     //To close the opened state
    
        public bool check_answer1(string question1, string ans1)
        {

            // The connection is closed first in case an earlier call left it open, which would
            // make Open throw. Each check closes it again when it is done or has failed.
            if (con.State == ConnectionState.Open)
            con.Close();

                con.Open();
            try
            {
                SqlCommand cmd = new SqlCommand("check_security_answers", con);
             
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Parameters.Add("@question1", question1);
                cmd.Parameters.Add("@ans1", ans1);
                cmd.Parameters.Add("@stat", SqlDbType.Bit);
                // Each check sends only its own question and answer pair plus its mode text, q1
                // here and q2 or q3 in the other two checks.
                cmd.Parameters.Add("@mode", "q1");
                cmd.Parameters["@stat"].Direction = ParameterDirection.Output;
                cmd.ExecuteNonQuery();


                // The cast needs the procedure to set @stat; a NULL output comes back as DBNull
                // and the cast throws InvalidCastException, which passes to the caller after the
                // finally block closes the connection.
                bool value = (bool)cmd.Parameters["@stat"].Value;
                return value;
            }
            finally
            {
                con.Close();
            }
        }



        /// <summary>
        /// Same check as check_answer1, with the second question and answer pair and mode q2.
        /// </summary>
        public bool check_answer2(string question2, string ans2)
        {

            if (con.State == ConnectionState.Open)
                con.Close();

                con.Open();
            try
            {
                SqlCommand cmd = new SqlCommand("check_security_answers", con);

                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Parameters.Add("@question2", question2);
                cmd.Parameters.Add("@ans2", ans2);
                cmd.Parameters.Add("@stat", SqlDbType.Bit);
                cmd.Parameters.Add("@mode", "q2");
                cmd.Parameters["@stat"].Direction = ParameterDirection.Output;
                cmd.ExecuteNonQuery();


                bool value = (bool)cmd.Parameters["@stat"].Value;
                return value;
            }
            finally
            {
                con.Close();
            }

        }



        /// <summary>
        /// Same check as check_answer1, with the third question and answer pair and mode q3.
        /// </summary>
        public bool check_answer3(string question3, string ans3)
        {

            if (con.State == ConnectionState.Open)
                con.Close();

                con.Open();
            try
            {
                  SqlCommand cmd = new SqlCommand("check_security_answers", con);
                
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Parameters.Add("@question3", question3);
                cmd.Parameters.Add("@ans3", ans3);
                // Here @mode is added before @stat; stored procedure parameters are bound by name,
                // so the order does not change the call.
                cmd.Parameters.Add("@mode", "q3");
                cmd.Parameters.Add("@stat", SqlDbType.Bit);
                cmd.Parameters["@stat"].Direction = ParameterDirection.Output;
                cmd.ExecuteNonQuery();


                bool value = (bool)cmd.Parameters["@stat"].Value;
                return value;
            }
            finally
            {
                con.Close();
            }

        }

	}
}
