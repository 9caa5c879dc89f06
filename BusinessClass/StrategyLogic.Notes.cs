/*
 * Wraps SQL Server stored procedures for admin note definitions, user notes posted under them,
 * replies to those notes, and their deletion, search and image-count lookups. Each method builds a
 * fresh SqlCommand with CommandType.StoredProcedure on the shared connection field con. Read
 * methods load results into the shared DataTable field dt through a SqlDataAdapter and return that
 * table; write methods run ExecuteNonQuery and return an output value or a 1/0 success flag. Many
 * methods close con first if it is already open, and most close it again in a finally block.
 * Except in Note_Admin_Insert, Note_Admin_Update and Note_User_Insert, exceptions are swallowed:
 * readers return the table as filled so far, writers return 0 or false.
 */
using System;
using System.Data.SqlClient;
using System.Data;
using System.Security.Cryptography;
using DataLayer;

namespace BusinessLayer
{
    public partial class StrategyLogic:IStrategyLogic
    {

        #region Bind Admin note information

        /// <summary>
        /// Runs the user-scoped procedure for the user's User_ID through a data adapter, so the
        /// returned table holds whatever result set the procedure yields, or no rows if it yields
        /// none. Unlike the write methods, it does not close con first. If con is already open,
        /// Open throws, the catch returns the empty table, and the finally closes the connection.
        /// </summary>
        public DataTable Selected_AdminStrategy_DeletetByUserId( UserObject obj)
        {
            // A new table on every call replaces the shared dt field, so a table returned by an
            // earlier call keeps its rows but is no longer what dt points at.
            dt = new DataTable();
            try
            {
                SqlCommand cmdselect = new SqlCommand();

                cmdselect.CommandText = "SP_Blackjack_Simulator_Delete_AdminStrategyByUser";
                
                cmdselect.Parameters.AddWithValue("@User_Id", obj.User_ID);

                // With the StoredProcedure type, CommandText is taken as a procedure name and
                // parameters are passed by name.
                cmdselect.CommandType = CommandType.StoredProcedure;
                cmdselect.Connection = con;
               
                // Open runs before the adapter is built, so if Open throws, the table handed back
                // by the catch is still empty.
                con.Open();

                SqlDataAdapter dasrc = new SqlDataAdapter(cmdselect);
                // Fill finds con already open and leaves it open; the finally below is what closes
                // it.
                dasrc.Fill(dt);
                
                return dt;
            }
            catch
            {
                // Any failure, whether connection, procedure or parameter, lands here, so callers
                // cannot tell an error from a genuinely empty result.
                return dt;
            }
            finally
            {
                // Runs on every path, including after the return inside try, so the connection is
                // closed before the caller receives the table.
                con.Close();

            }

        }

        #endregion
        /// <summary>
        /// Insert Note
        /// </summary>
        
        public string Note_Admin_Insert(StrategyObject obj)
        {

            // Creates an admin note definition through the shared insert/update procedure. Closing
            // an open connection first lets this run even when an earlier call left con open.
            // There is no try or finally here: con stays open after return, and any exception
            // reaches the caller.
            if (con.State == ConnectionState.Open)
            {
                con.Close();
            }

            con.Open();

            string return_id;

            SqlCommand cmdinsert = new SqlCommand();

            cmdinsert.CommandText = "SP_Blackjack_AdminNotes_IU";

            // Insert mode sends 0 as the id together with @ModeType "I"; Note_Admin_Update sends
            // the real id with mode "U" to the same procedure.
            cmdinsert.Parameters.AddWithValue("@Note_Id", 0);
            cmdinsert.Parameters.AddWithValue("@NoteType", obj.Simulator_NoteType);
            cmdinsert.Parameters.AddWithValue("@Minimum_Role_ToPost", obj.Simulator_Min_Role_To_Post);
            cmdinsert.Parameters.AddWithValue("@Minimum_Role_ToRead", obj.Simulator_Min_Role_To_Read);
            cmdinsert.Parameters.AddWithValue("@Minimum_Role_ToReply", obj.Simulator_Min_Role_To_Reply);
            cmdinsert.Parameters.AddWithValue("@Maximum_Photo_Allowed", obj.Simulator_Max_Photo_Allowed);
            cmdinsert.Parameters.AddWithValue("@Maximum_Photo_InReply", obj.Simulator_Max_Photo_In_Reply);
            cmdinsert.Parameters.AddWithValue("@Maximum_Length_Reply", obj.Simulator_Max_Length_Reply);
            cmdinsert.Parameters.AddWithValue("@Maximum_Length_Text", obj.Simulator_Max_Length_text);
            cmdinsert.Parameters.AddWithValue("@Maximum_Role_ToPost", obj.Simulator_Max_Role_To_Post);
            cmdinsert.Parameters.AddWithValue("@Maximum_Role_ToRead", obj.Simulator_Max_Role_To_Read);
            cmdinsert.Parameters.AddWithValue("@Maximum_Role_ToReply", obj.Simulator_Max_Role_To_Reply);
            cmdinsert.Parameters.AddWithValue("@Generic_Header_1", obj.Simulator_Generic_header_1);
            cmdinsert.Parameters.AddWithValue("@Generic_Header_2", obj.Simulator_Generic_header_2);
            cmdinsert.Parameters.AddWithValue("@Generic_Header_3", obj.Simulator_Generic_header_3);
            cmdinsert.Parameters.AddWithValue("@Generic_Header_4", obj.Simulator_Generic_header_4);
            cmdinsert.Parameters.AddWithValue("@Generic_Header_5", obj.Simulator_Generic_header_5);
            cmdinsert.Parameters.AddWithValue("@Generic_Header_6", obj.Simulator_Generic_header_6);
            cmdinsert.Parameters.AddWithValue("@Generic_Header_7", obj.Simulator_Generic_header_7);
            cmdinsert.Parameters.AddWithValue("@Generic_Header_8", obj.Simulator_Generic_header_8);
            cmdinsert.Parameters.AddWithValue("@Generic_Header_9", obj.Simulator_Generic_header_9);
            cmdinsert.Parameters.AddWithValue("@Generic_Header_10", obj.Simulator_Generic_header_10);
            cmdinsert.Parameters.AddWithValue("@Text_Url_1", obj.Simulator_Text_Url_1);
            cmdinsert.Parameters.AddWithValue("@Text_Url_2", obj.Simulator_Text_Url_2);
            cmdinsert.Parameters.AddWithValue("@Text_Url_3", obj.Simulator_Text_Url_3);
            cmdinsert.Parameters.AddWithValue("@ModeType", "I");

            // A fixed-length Char(500) output, so the returned string is padded with trailing
            // spaces to 500 characters. For example, a value written as 17 comes back as "17"
            // followed by 498 spaces.
            cmdinsert.Parameters.Add("@ReturnVal", SqlDbType.Char, 500);
            cmdinsert.Parameters["@ReturnVal"].Direction = ParameterDirection.Output;

            cmdinsert.CommandType = CommandType.StoredProcedure;
            cmdinsert.Connection = con;

            // The affected-row count that ExecuteNonQuery returns is discarded; only @ReturnVal is
            // read afterwards.
            cmdinsert.ExecuteNonQuery();

            // The cast throws InvalidCastException if the procedure leaves the output as DBNull,
            // and that exception reaches the caller with con still open.
            return_id = (string)cmdinsert.Parameters["@ReturnVal"].Value;

            return return_id;

        }
        public string Note_Admin_Update(StrategyObject obj)
        {

            // Same procedure and parameter set as Note_Admin_Insert, but with the note's own
            // Simulator_Note_Id and @ModeType "U". The result is the padded Char(500) output
            // string, and con is left open on return just as in the insert.
            if (con.State == ConnectionState.Open)
            {
                con.Close();
            }

            con.Open();

            string return_id;

            SqlCommand cmdinsert = new SqlCommand();

            cmdinsert.CommandText = "SP_Blackjack_AdminNotes_IU";

            cmdinsert.Parameters.AddWithValue("@Note_Id", obj.Simulator_Note_Id);
            cmdinsert.Parameters.AddWithValue("@NoteType", obj.Simulator_NoteType);
            cmdinsert.Parameters.AddWithValue("@Minimum_Role_ToPost", obj.Simulator_Min_Role_To_Post);
            cmdinsert.Parameters.AddWithValue("@Minimum_Role_ToRead", obj.Simulator_Min_Role_To_Read);
            cmdinsert.Parameters.AddWithValue("@Minimum_Role_ToReply", obj.Simulator_Min_Role_To_Reply);
            cmdinsert.Parameters.AddWithValue("@Maximum_Photo_Allowed", obj.Simulator_Max_Photo_Allowed);
            cmdinsert.Parameters.AddWithValue("@Maximum_Photo_InReply", obj.Simulator_Max_Photo_In_Reply);
            cmdinsert.Parameters.AddWithValue("@Maximum_Length_Reply", obj.Simulator_Max_Length_Reply);
            cmdinsert.Parameters.AddWithValue("@Maximum_Length_Text", obj.Simulator_Max_Length_text);
            cmdinsert.Parameters.AddWithValue("@Maximum_Role_ToPost", obj.Simulator_Max_Role_To_Post);
            cmdinsert.Parameters.AddWithValue("@Maximum_Role_ToRead", obj.Simulator_Max_Role_To_Read);
            cmdinsert.Parameters.AddWithValue("@Maximum_Role_ToReply", obj.Simulator_Max_Role_To_Reply);
            cmdinsert.Parameters.AddWithValue("@Generic_Header_1", obj.Simulator_Generic_header_1);
            cmdinsert.Parameters.AddWithValue("@Generic_Header_2", obj.Simulator_Generic_header_2);
            cmdinsert.Parameters.AddWithValue("@Generic_Header_3", obj.Simulator_Generic_header_3);
            cmdinsert.Parameters.AddWithValue("@Generic_Header_4", obj.Simulator_Generic_header_4);
            cmdinsert.Parameters.AddWithValue("@Generic_Header_5", obj.Simulator_Generic_header_5);
            cmdinsert.Parameters.AddWithValue("@Generic_Header_6", obj.Simulator_Generic_header_6);
            cmdinsert.Parameters.AddWithValue("@Generic_Header_7", obj.Simulator_Generic_header_7);
            cmdinsert.Parameters.AddWithValue("@Generic_Header_8", obj.Simulator_Generic_header_8);
            cmdinsert.Parameters.AddWithValue("@Generic_Header_9", obj.Simulator_Generic_header_9);
            cmdinsert.Parameters.AddWithValue("@Generic_Header_10", obj.Simulator_Generic_header_10);
            cmdinsert.Parameters.AddWithValue("@Text_Url_1", obj.Simulator_Text_Url_1);
            cmdinsert.Parameters.AddWithValue("@Text_Url_2", obj.Simulator_Text_Url_2);
            cmdinsert.Parameters.AddWithValue("@Text_Url_3", obj.Simulator_Text_Url_3);
            cmdinsert.Parameters.Add("@ReturnVal", SqlDbType.Char, 500);
            cmdinsert.Parameters["@ReturnVal"].Direction = ParameterDirection.Output;
            // Adding @ModeType after the output parameter does not matter, because stored
            // procedure parameters are bound by name, not position.
            cmdinsert.Parameters.AddWithValue("@ModeType", "U");
           
            cmdinsert.CommandType = CommandType.StoredProcedure;
            cmdinsert.Connection = con;

            cmdinsert.ExecuteNonQuery();
            return_id = (string)cmdinsert.Parameters["@ReturnVal"].Value;

            return return_id;

        }
        //select notedetails
        public DataTable Select_NoteDetails()
        {
            // Loads every admin note row the select-all procedure returns. Like the other plain
            // readers, it does not close con before opening, so an already open connection ends in
            // an empty table.
            dt = new DataTable();
            try
            {
                SqlCommand cmdselect = new SqlCommand();

                cmdselect.CommandText = "SP_Blackjack_AdminNotes_SelectAll";

                cmdselect.CommandType = CommandType.StoredProcedure;
                cmdselect.Connection = con;


                con.Open();

                SqlDataAdapter dasrc = new SqlDataAdapter(cmdselect);
                dasrc.Fill(dt);

                return dt;
            }
            catch
            {
                return dt;
            }
            finally
            {
                con.Close();

            }

        }
        //select notedetails by id
        public DataTable Select_ByNoteType(long Note_Id)
        {
            // Fetches rows for one note id; an id with no rows and any error both yield a table
            // with no rows.
            dt = new DataTable();
            try
            {
                SqlCommand cmdselect = new SqlCommand();

                cmdselect.CommandText = "SP_Blackjack_Selectby_NoteType1";
                
                cmdselect.Parameters.AddWithValue("@Note_Id", Note_Id);

                cmdselect.CommandType = CommandType.StoredProcedure;
                cmdselect.Connection = con;
               
                con.Open();

                SqlDataAdapter dasrc = new SqlDataAdapter(cmdselect);
                dasrc.Fill(dt);
                
                return dt;
            }
            catch
            {
                return dt;
            }
            finally
            {
                con.Close();

            }

        }
        #region Bind User note information
        public int Note_User_Insert(StrategyObject obj )
        {
            // Posts a user note under an admin note and returns the new id parsed from the padded
            // output. int.Parse accepts surrounding whitespace, so "42" followed by 498 spaces
            // yields 42. A non-numeric or DBNull output throws, and without a try block con is
            // then left open.
            string return_id="";

            if (con.State == ConnectionState.Open)
            {
                con.Close();
            }

            con.Open();

            SqlCommand cmdinsert = new SqlCommand();

            cmdinsert.CommandText = "SP_Blackjack_Insert_UserNotes_Details";

            cmdinsert.Parameters.AddWithValue("@Note_Id", obj.Simulator_Note_Id);
            cmdinsert.Parameters.AddWithValue("@Posted_By", obj.Simulator_Posted_By);
            cmdinsert.Parameters.AddWithValue("@Posted_Date", obj.Simulator_Posted_Date);
            cmdinsert.Parameters.AddWithValue("@Subject", obj.Simulator_Subject);
            cmdinsert.Parameters.AddWithValue("@Generic_Header_text_1", obj.Simulator_Generic_header_1);
            cmdinsert.Parameters.AddWithValue("@Generic_Header_text_2", obj.Simulator_Generic_header_2);
            cmdinsert.Parameters.AddWithValue("@Generic_Header_text_3", obj.Simulator_Generic_header_3);
            cmdinsert.Parameters.AddWithValue("@Generic_Header_text_4", obj.Simulator_Generic_header_4);
            cmdinsert.Parameters.AddWithValue("@Generic_Header_text_5", obj.Simulator_Generic_header_5);
            cmdinsert.Parameters.AddWithValue("@Generic_Header_text_6", obj.Simulator_Generic_header_6);
            cmdinsert.Parameters.AddWithValue("@Generic_Header_text_7", obj.Simulator_Generic_header_7);
            cmdinsert.Parameters.AddWithValue("@Generic_Header_text_8", obj.Simulator_Generic_header_8);
            cmdinsert.Parameters.AddWithValue("@Generic_Header_text_9", obj.Simulator_Generic_header_9);
            cmdinsert.Parameters.AddWithValue("@Generic_Header_text_10", obj.Simulator_Generic_header_10);
            cmdinsert.Parameters.AddWithValue("@Generic_Header_Picture_1", obj.Simulator_Generic_header_picture_1);
            
            // Only the empty string is turned into a database NULL. Any other text, including
            // whitespace, is sent as is for the procedure to read as a date.
            if (obj.expiredate == "")
            {
                cmdinsert.Parameters.AddWithValue("@expiredate", DBNull.Value);
            }
            else
            {
                cmdinsert.Parameters.AddWithValue("@expiredate",obj.expiredate );

            }


            // These URL parameters take the user-side properties with the _1 suffix, not the ones
            // Note_Admin_Insert sends.
            cmdinsert.Parameters.AddWithValue("@Text_Url_1", obj.Simulator_Text_Url_1_1);
            cmdinsert.Parameters.AddWithValue("@Text_Url_2", obj.Simulator_Text_Url_2_1);
            cmdinsert.Parameters.AddWithValue("@Text_Url_3", obj.Simulator_Text_Url_3_1);
            cmdinsert.Parameters.AddWithValue("@Post", obj.Simulator_Post);
            cmdinsert.Parameters.Add("@active_sub", obj.Simulator_Subject_Active);
            cmdinsert.Parameters.Add("@ReturnVal", SqlDbType.Char, 500);
            cmdinsert.Parameters["@ReturnVal"].Direction = ParameterDirection.Output;

            cmdinsert.CommandType = CommandType.StoredProcedure;
            cmdinsert.Connection = con;

            cmdinsert.ExecuteNonQuery();

            return_id = (string)cmdinsert.Parameters["@ReturnVal"].Value;
            return(int.Parse(return_id));

        }
        //select notedetails
        public DataTable Select_NoteDetails_User()
        {
            // Loads all user note rows with the same open, fill and close sequence as
            // Select_NoteDetails.
            dt = new DataTable();
            try
            {
                SqlCommand cmdselect = new SqlCommand();

                cmdselect.CommandText = "SP_Blackjack_UserNotes_SelectAll";

                cmdselect.CommandType = CommandType.StoredProcedure;
                cmdselect.Connection = con;


                con.Open();

                SqlDataAdapter dasrc = new SqlDataAdapter(cmdselect);
                dasrc.Fill(dt);

                return dt;
            }
            catch
            {
                return dt;
            }
            finally
            {
                con.Close();

            }

        }
        //select notedetails by id
        public DataTable Select_ByNoteType_User(long Note_Id)
        {
            // Fetches user note rows for the given note id; unknown ids and errors both give an
            // empty table.
            dt = new DataTable();
            try
            {
                SqlCommand cmdselect = new SqlCommand();

                cmdselect.CommandText = "SP_Blackjack_Selectby_NoteType_User";
                
                cmdselect.Parameters.AddWithValue("@Note_Id", Note_Id);

                cmdselect.CommandType = CommandType.StoredProcedure;
                cmdselect.Connection = con;
               
                con.Open();

                SqlDataAdapter dasrc = new SqlDataAdapter(cmdselect);
                dasrc.Fill(dt);
                
                return dt;
            }
            catch
            {
                return dt;
            }
            finally
            {
                con.Close();

            }

        }

        /// <summary>
        /// Reply Code Starts Here
        /// </summary>
        //Select Notes For Reply By role id 
        public DataTable Select_NoteDetails_By_RoleId(long Role_Id)
        {

            // Returns the notes available for reply to the given role. The connection is cycled
            // twice. The first close/open sits outside the try, so a failure there propagates to
            // the caller without reaching the finally. Failures in the second cycle, inside the
            // try, are swallowed into an empty table.
            if (con.State == ConnectionState.Open)
            {
                con.Close();
            }

            con.Open();
            dt = new DataTable();
            try
            {
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }

                // This second open is the one the finally below closes; Fill then finds the
                // connection open and leaves it so.
                con.Open();

                SqlCommand cmdselect = new SqlCommand();

                cmdselect.CommandText = "SP_Blackjack_UserNotes_ForReply";


                cmdselect.Parameters.AddWithValue("@Role_Id", Role_Id);

                cmdselect.CommandType = CommandType.StoredProcedure;
                cmdselect.Connection = con;

                SqlDataAdapter dasrc = new SqlDataAdapter(cmdselect);
                dasrc.Fill(dt);

                return dt;
            }
            catch
            {
                return dt;
            }
            finally
            {
                con.Close();

            }

        }

        //Select Note For Reply By role id and note id
        public DataTable Select_NoteDetails_By_RoleId_Note_Id(long Role_Id,long User_Note_id)
        {

            // Uses the same two-step open as Select_NoteDetails_By_RoleId, but filtered by
            // @User_Note_id as well as the role, so it returns at most what that role may see of
            // one user note.
            if (con.State == ConnectionState.Open)
            {
                con.Close();
            }

            con.Open();
            dt = new DataTable();
            try
            {
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }

                con.Open();

                SqlCommand cmdselect = new SqlCommand();

                cmdselect.CommandText = "SP_Blackjack_UserNotes_ForReply_Note_Id_Role_Id";


                cmdselect.Parameters.AddWithValue("@Role_Id", Role_Id);
                cmdselect.Parameters.AddWithValue("@User_Note_id", User_Note_id);

                cmdselect.CommandType = CommandType.StoredProcedure;
                cmdselect.Connection = con;

                SqlDataAdapter dasrc = new SqlDataAdapter(cmdselect);
                dasrc.Fill(dt);

                return dt;
            }
            catch
            {
                return dt;
            }
            finally
            {
                con.Close();

            }

        }
        //Insert Reply for a note
        public int Note_User_Reply_Insert(StrategyObject obj,string usercheck)
        {


                // Stores one reply: the note id, the poster from Simulator_Posted_By sent as
                // @User_Id, the reply text from Note_Command, and an image from pictute_for_user.
                // It returns 1 once ExecuteNonQuery completes and 0 on any exception. A procedure
                // call that affects no rows still reports 1.
                try
                {

                    if (con.State == ConnectionState.Open)
                    {
                        con.Close();
                    }

                    con.Open();

                    SqlCommand cmdinsert = new SqlCommand();

                    cmdinsert.CommandText = "SP_Blackjack_Insert_UserNotes_Reply";

                    cmdinsert.Parameters.AddWithValue("@Note_Id", obj.Simulator_Note_Id);
                    cmdinsert.Parameters.AddWithValue("@User_Id", obj.Simulator_Posted_By);
                    cmdinsert.Parameters.AddWithValue("@Command", obj.Note_Command);
                    cmdinsert.Parameters.AddWithValue("@Image", obj.pictute_for_user);


                    cmdinsert.CommandType = CommandType.StoredProcedure;
                    cmdinsert.Connection = con;

                    cmdinsert.ExecuteNonQuery();

                    return 1;

                }
                catch
                {
                    return 0;
                }
                finally
                {

                    // Runs after either return, so the connection is closed whether the insert
                    // succeeded or threw.
                    con.Close();
                }

        }
        //Show details By Note id 
        public DataTable Note_User_Reply_Show(long Note_Id)
        {
            // Lists the replies stored for the given note id; the table is empty when there are
            // none or on error.
            dt = new DataTable();
            try
            {
                SqlCommand cmdselect = new SqlCommand();

                cmdselect.CommandText = "SP_Blackjack_Show_UserNotes_Reply_ByNoteId";

                cmdselect.Parameters.AddWithValue("@Note_Id", Note_Id);

                cmdselect.CommandType = CommandType.StoredProcedure;
                cmdselect.Connection = con;
                con.Open();

                SqlDataAdapter dasrc = new SqlDataAdapter(cmdselect);
                dasrc.Fill(dt);

                return dt;
            }
            catch
            {
                return dt;
            }
            finally
            {
                con.Close();

            }

        }
        //Select old note show for Role_Id
        public DataTable Select_NoteDetails_RoleId(long Role_Id)
        {
            // Returns admin note rows filtered by the given role id, with the same open, fill and
            // close sequence and empty-on-error result as the other readers.
            dt = new DataTable();
            try
            {
                SqlCommand cmdselect = new SqlCommand();

                cmdselect.CommandText = "SP_Blackjack_AdminNotes_SelectAll_RoleId";

                cmdselect.Parameters.AddWithValue("@Role_Id", Role_Id);

                cmdselect.CommandType = CommandType.StoredProcedure;
                cmdselect.Connection = con;


                con.Open();

                SqlDataAdapter dasrc = new SqlDataAdapter(cmdselect);
                dasrc.Fill(dt);

                return dt;
            }
            catch
            {
                return dt;
            }
            finally
            {
                con.Close();

            }

        }
        #endregion
        
        //Admin note delete code Starts Here
        public int Delete_Admin_note(StrategyObject obj)
        {
            // Deletes the admin note whose id is Simulator_Note_Id. A result of 1 means the call
            // ran without exception, not that a row was removed; 0 means it threw.
            try
            {
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }

                con.Open();

                SqlCommand cmdinsert = new SqlCommand();

                cmdinsert.CommandText = "SP_Blackjack_Simulator_Note_Admin_Delete_Record";

                cmdinsert.Parameters.AddWithValue("@NoteId", obj.Simulator_Note_Id);

                cmdinsert.CommandType = CommandType.StoredProcedure;
                cmdinsert.Connection = con;

                cmdinsert.ExecuteNonQuery();

                return 1;

            }
            catch
            {

                return 0;
            }
            finally
            {

                con.Close();
            }
        }

        //User note delete code start Here

        public int Delete_User_note(StrategyObject obj)
        {
            // Same sequence as Delete_Admin_note, but against the user note delete procedure, with
            // the same meaning for 1 and 0.
            try
            {
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }

                con.Open();


                SqlCommand cmdinsert = new SqlCommand();

                cmdinsert.CommandText = "SP_Blackjack_Simulator_Note_User_Delete_Record";

                cmdinsert.Parameters.AddWithValue("@NoteId", obj.Simulator_Note_Id);

                cmdinsert.CommandType = CommandType.StoredProcedure;
                cmdinsert.Connection = con;

                cmdinsert.ExecuteNonQuery();

                return 1;

            }
            catch
            {

                return 0;
            }
            finally
            {

                con.Close();
            }
        }
        //end Here

        //Update Code for User Notes Starts Here for user edit
        public int Note_User_Update(StrategyObject obj)
        {
            // Updates a user note identified by Simulator_User_Note_Id, also passing the parent
            // Simulator_Note_Id. It sends the same header, picture, URL, post and expiry fields
            // that Note_User_Insert sends. Returns 1 when no exception occurs, otherwise 0.
            try
            {
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }

                con.Open();

                SqlCommand cmdinsert = new SqlCommand();

                cmdinsert.CommandText = "SP_Blackjack_UserNotes_Upadate";

                cmdinsert.Parameters.AddWithValue("@User_NoteId", obj.Simulator_User_Note_Id);
                cmdinsert.Parameters.AddWithValue("@Note_Id", obj.Simulator_Note_Id);
                cmdinsert.Parameters.AddWithValue("@Note_Subject", obj.Simulator_Subject);
                cmdinsert.Parameters.AddWithValue("@Generic_Header_text_1", obj.Simulator_Generic_header_1);
                cmdinsert.Parameters.AddWithValue("@Generic_Header_text_2", obj.Simulator_Generic_header_2);
                cmdinsert.Parameters.AddWithValue("@Generic_Header_text_3", obj.Simulator_Generic_header_3);
                cmdinsert.Parameters.AddWithValue("@Generic_Header_text_4", obj.Simulator_Generic_header_4);
                cmdinsert.Parameters.AddWithValue("@Generic_Header_text_5", obj.Simulator_Generic_header_5);
                cmdinsert.Parameters.AddWithValue("@Generic_Header_text_6", obj.Simulator_Generic_header_6);
                cmdinsert.Parameters.AddWithValue("@Generic_Header_text_7", obj.Simulator_Generic_header_7);
                cmdinsert.Parameters.AddWithValue("@Generic_Header_text_8", obj.Simulator_Generic_header_8);
                cmdinsert.Parameters.AddWithValue("@Generic_Header_text_9", obj.Simulator_Generic_header_9);
                cmdinsert.Parameters.AddWithValue("@Generic_Header_text_10", obj.Simulator_Generic_header_10);
                cmdinsert.Parameters.AddWithValue("@Generic_Header_Picture_1", obj.Simulator_Generic_header_picture_1);
                cmdinsert.Parameters.AddWithValue("@Text_Url_1", obj.Simulator_Text_Url_1_1);
                cmdinsert.Parameters.AddWithValue("@Text_Url_2", obj.Simulator_Text_Url_2_1);
                cmdinsert.Parameters.AddWithValue("@Text_Url_3", obj.Simulator_Text_Url_3_1);
                // An empty expiredate becomes NULL here exactly as in Note_User_Insert; a null
                // expiredate is not caught by this test and is passed as is.
                if (obj.expiredate == "")
                {
                    cmdinsert.Parameters.AddWithValue("@expiredate", DBNull.Value);

                }
                else
                {
                    cmdinsert.Parameters.AddWithValue("@expiredate", obj.expiredate);

                }

                cmdinsert.Parameters.AddWithValue("@Post", obj.Simulator_Post);
                cmdinsert.Parameters.AddWithValue("@active_sub", obj.Simulator_Subject_Active);


                cmdinsert.CommandType = CommandType.StoredProcedure;
                cmdinsert.Connection = con;

                cmdinsert.ExecuteNonQuery();

                return 1;

            }
            catch
            {

                return 0;
            }
            finally
            {

                con.Close();
            }
        }

        //Update Code for User Notes Starts Here for user edit end Here

       
        public DataTable NoteSubjectWiseSearch(string NoteSubject)
        {
            // Passes the subject text unchanged as a parameter; whether matching is exact or
            // partial is decided inside the procedure. An empty table means either no match or an
            // error.
            dt = new DataTable();
            try
            {
            SqlCommand cmdselect = new SqlCommand();

                cmdselect.CommandText = "SP_Blackjack_Selectby_NoteSubjectWise";

                cmdselect.Parameters.AddWithValue("@Note_Subject", NoteSubject);

                cmdselect.CommandType = CommandType.StoredProcedure;
                cmdselect.Connection = con;
                con.Open();

                SqlDataAdapter dasrc = new SqlDataAdapter(cmdselect);
                dasrc.Fill(dt);

                return dt;
            }
            catch
            {
                return dt;
            }
            finally
            {
                con.Close();

            }

        }

        public DataTable UpdateCommand(string command, long Id,StrategyObject obj,string usercheck)
        {
            // Rewrites the text and image of one reply identified by Id, sending the text as
            // @Command and the image from obj.pictute_for_user. It runs through Fill, so the table
            // returned holds any result set the procedure emits and is empty after errors. The
            // connection is cycled twice, with the first open outside the try, as in
            // Select_NoteDetails_By_RoleId.
            if (con.State == ConnectionState.Open)
            {
                con.Close();
            }

            con.Open();
            dt = new DataTable();
            try
            {
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }

                con.Open();

                SqlCommand cmdselect = new SqlCommand();

                cmdselect.CommandText = "SP_Blackjack_UserNotes_ForReply_Note_UpdateCommanddetailsByAdmin";


                cmdselect.Parameters.AddWithValue("@Reply_Id", Id);
                cmdselect.Parameters.AddWithValue("@Command", command);
                cmdselect.Parameters.AddWithValue("@Image", obj.pictute_for_user);

                cmdselect.CommandType = CommandType.StoredProcedure;
                cmdselect.Connection = con;

                SqlDataAdapter dasrc = new SqlDataAdapter(cmdselect);
                // Fill is what executes the update here; any rows the procedure selects at the end
                // populate dt.
                dasrc.Fill(dt);

                return dt;

            }


            catch
            {
                return dt;
            }
            finally
            {
                con.Close();

            }

        }
        /// <summary>
        /// Deletes one reply by its id, using the same Fill-based call and double connection cycle
        /// as UpdateCommand. The returned table has rows only if the procedure selects some.
        /// </summary>
        public DataTable DeleteCommand(int Id)
        {
            if (con.State == ConnectionState.Open)
            {
                con.Close();
            }

            con.Open();
            dt = new DataTable();
            try
            {
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }

                con.Open();

                SqlCommand cmdselect = new SqlCommand();

                cmdselect.CommandText = "SP_Blackjack_UserNotes_ForReply_Note_DeleteCommanddetailsByAdmin";


                cmdselect.Parameters.AddWithValue("@Reply_Id", Id);

                cmdselect.CommandType = CommandType.StoredProcedure;
                cmdselect.Connection = con;

                SqlDataAdapter dasrc = new SqlDataAdapter(cmdselect);
                dasrc.Fill(dt);

                return dt;

            }
            catch
            {
                return dt;
            }
            finally
            {
                con.Close();

            }

        }

        //Update Note Details  Here
        public int Update_NoteDetails_By_RoleId_Note_Id(StrategyObject obj)
        {
            // Sends the same fields as Note_User_Update to a different procedure, but reads the
            // expiry from Simulator_Expire_Date instead of expiredate; an empty string there
            // becomes NULL. Returns 1 when no exception is raised, otherwise 0.
            try
            {

                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }

                con.Open();

                SqlCommand cmdinsert = new SqlCommand();

                cmdinsert.CommandText = "SP_Blackjack_UserNotes_ForReply_Note_Update_User_Id";
                cmdinsert.Parameters.AddWithValue("@User_NoteId", obj.Simulator_User_Note_Id);


                cmdinsert.Parameters.AddWithValue("@Note_Id", obj.Simulator_Note_Id);
                cmdinsert.Parameters.AddWithValue("@Note_Subject", obj.Simulator_Subject);
                cmdinsert.Parameters.AddWithValue("@Generic_Header_text_1", obj.Simulator_Generic_header_1);
                cmdinsert.Parameters.AddWithValue("@Generic_Header_text_2", obj.Simulator_Generic_header_2);
                cmdinsert.Parameters.AddWithValue("@Generic_Header_text_3", obj.Simulator_Generic_header_3);
                cmdinsert.Parameters.AddWithValue("@Generic_Header_text_4", obj.Simulator_Generic_header_4);
                cmdinsert.Parameters.AddWithValue("@Generic_Header_text_5", obj.Simulator_Generic_header_5);
                cmdinsert.Parameters.AddWithValue("@Generic_Header_text_6", obj.Simulator_Generic_header_6);
                cmdinsert.Parameters.AddWithValue("@Generic_Header_text_7", obj.Simulator_Generic_header_7);
                cmdinsert.Parameters.AddWithValue("@Generic_Header_text_8", obj.Simulator_Generic_header_8);
                cmdinsert.Parameters.AddWithValue("@Generic_Header_text_9", obj.Simulator_Generic_header_9);
                cmdinsert.Parameters.AddWithValue("@Generic_Header_text_10", obj.Simulator_Generic_header_10);
                cmdinsert.Parameters.AddWithValue("@Generic_Header_Picture_1", obj.Simulator_Generic_header_picture_1);
                if (obj.Simulator_Expire_Date == "")
                {
                    cmdinsert.Parameters.AddWithValue("@expiredate", DBNull.Value);
                }
                else
                {
                    cmdinsert.Parameters.AddWithValue("@expiredate", obj.Simulator_Expire_Date);
                }

                cmdinsert.Parameters.AddWithValue("@Text_Url_1", obj.Simulator_Text_Url_1_1);
                cmdinsert.Parameters.AddWithValue("@Text_Url_2", obj.Simulator_Text_Url_2_1);
                cmdinsert.Parameters.AddWithValue("@Text_Url_3", obj.Simulator_Text_Url_3_1);
                cmdinsert.Parameters.AddWithValue("@Post", obj.Simulator_Post);
                cmdinsert.Parameters.AddWithValue("@active_sub", obj.Simulator_Subject_Active);


                cmdinsert.CommandType = CommandType.StoredProcedure;
                cmdinsert.Connection = con;

                cmdinsert.ExecuteNonQuery();

                return 1;

            }
            catch
            {

                return 0;
            }
            finally
            {

                con.Close();
            }
        }

        /// <summary>
        /// Reads a yes/no answer for a note id from a bit output parameter. check receives the
        /// converted output, and flag, still false, is what the catch returns. If con is already
        /// open or the procedure fails, the result is false, the same as an explicit 0 from the
        /// procedure.
        /// </summary>
        public Boolean CheckNoteTypeByUser(long Note_Id)
        {
            Boolean flag = false;
            bool check = false;
            try
            {
                SqlCommand cmdselect = new SqlCommand();

                cmdselect.CommandText = "SP_Blackjack_CheckNoteType_ByUser";

                cmdselect.Parameters.AddWithValue("@Note_Id", Note_Id);

                // Declared as Bit with Output direction and no input value, so only the procedure
                // sets it.
                SqlParameter flagParam = new SqlParameter();
                flagParam.ParameterName = "@flag";
                flagParam.SqlDbType = SqlDbType.Bit;

                flagParam.Direction = ParameterDirection.Output;
                cmdselect.Parameters.Add(flagParam);




                cmdselect.CommandType = CommandType.StoredProcedure;
                cmdselect.Connection = con;
                con.Open();
                // Output parameters are filled only when execution completes, so flagParam.Value
                // is read after this call and not before.
                cmdselect.ExecuteNonQuery();

                // If the procedure leaves @flag as DBNull, Convert.ToBoolean throws
                // InvalidCastException and the catch turns that into false.
                check = Convert.ToBoolean(flagParam.Value);

                return check;
            }
            catch
            {
                return flag;
            }
            finally
            {
                con.Close();

            }

        }

        // Delete Subject
        public int Delete_Subject_note(StrategyObject obj)
        {
            // Removes a subject. The value sent as @User_NoteId is taken from Simulator_Note_Id,
            // so callers put the user note id in that property. Returns 1 or 0, like the other
            // delete methods.
            try
            {
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }

                con.Open();

                SqlCommand cmdinsert = new SqlCommand();

                cmdinsert.CommandText = "SP_Blackjack_Simulator_Note_Admin_Delete_Subject";

                cmdinsert.Parameters.AddWithValue("@User_NoteId", obj.Simulator_Note_Id);

                cmdinsert.CommandType = CommandType.StoredProcedure;
                cmdinsert.Connection = con;

                cmdinsert.ExecuteNonQuery();

                return 1;

            }
            catch
            {

                return 0;
            }
            finally
            {

                con.Close();
            }
        }

        // Delete Expired Subject
        public int Delete_ExpireSubject()
        {
            // Takes no input; which subjects count as expired is decided entirely inside the
            // procedure.
            try
            {
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }

                con.Open();

                SqlCommand cmdinsert = new SqlCommand();

                cmdinsert.CommandText = "SP_Blackjack_Simulator_Delete_ExpireSubject";


                cmdinsert.CommandType = CommandType.StoredProcedure;
                cmdinsert.Connection = con;

                // The number of rows deleted is discarded, so 1 is returned even when nothing had
                // expired.
                cmdinsert.ExecuteNonQuery();

                return 1;

            }
            catch
            {

                return 0;
            }
            finally
            {

                con.Close();
            }
        }

        /// <summary>
        /// calculating no of images Reply Code Starts
        /// </summary>

        public DataTable getMaximumPhoto_InReply(long Note_Id)
        {
            // Fetches, as a table, what the procedure reports about the reply photo limit for the
            // note id; the table is empty on error.
            dt = new DataTable();
            try
            {
                SqlCommand cmdselect = new SqlCommand();

                cmdselect.CommandText = "SP_Blackjack_getMaximumPhoto_InReply";

                cmdselect.Parameters.AddWithValue("@Note_Id", Note_Id);

                cmdselect.CommandType = CommandType.StoredProcedure;
                cmdselect.Connection = con;
                con.Open();

                SqlDataAdapter dasrc = new SqlDataAdapter(cmdselect);
                dasrc.Fill(dt);

                return dt;
            }
            catch
            {
                return dt;
            }
            finally
            {
                con.Close();

            }

        }
        public DataTable calculateImageReply(long Note_Id)
        {
            // Runs the image calculation procedure for the note's replies and returns its result
            // table, empty on error. Because it shares dt with the other readers, calling it after
            // getMaximumPhoto_InReply replaces dt, while the table returned by that earlier call
            // keeps its rows.
            dt = new DataTable();
            try
            {
                SqlCommand cmdselect = new SqlCommand();

                cmdselect.CommandText = "SP_BlackJack_Image_Insert_Calculation_ByReply";

                cmdselect.Parameters.AddWithValue("@Note_Id", Note_Id);
                cmdselect.CommandType = CommandType.StoredProcedure;
                cmdselect.Connection = con;
                con.Open();

                SqlDataAdapter dasrc = new SqlDataAdapter(cmdselect);
                dasrc.Fill(dt);

                return dt;
            }
            catch
            {
                return dt;
            }
            finally
            {
                con.Close();

            }

        }
    }
}
