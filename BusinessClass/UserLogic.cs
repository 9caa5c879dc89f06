/*
 * Runs user, login, forum and activation operations against SQL Server stored procedures through
 * one SqlConnection that each method opens and closes in its own finally block. Most writes go to
 * SP_Blackjack_Simulator_User_IU with a @ModeType string: "I" from User_Insert, "U" from
 * User_Update, "D" from User_Delete and User_DeleteCheck, "M" from User_ActivateUserByMail, and
 * "SELECTCONDITIONAL" from BindGrid_UserNotActivated. Read methods fill a new DataTable through
 * SqlDataAdapter and swallow exceptions, so an empty table can mean either no rows or a failed
 * call. Zero numbers, empty names and DateTime.MinValue dates are turned into DBNull before
 * sending.
 */
using System;
using DataLayer;
using System.Data;
using System.Data.SqlClient;

namespace BusinessLayer
{
    public class UserLogic : IUserLogic
    {
        /// <summary>
        /// Shared by all methods of this instance: each opens it and closes it in finally, so calls
        /// on one instance must run one at a time. Methods that call Open without checking State
        /// need it closed on entry, since SqlConnection.Open throws InvalidOperationException on an
        /// already open connection.
        /// </summary>
        SqlConnection con = ConnectionClass.ConnectionSql();
        /// <summary>
        /// Reassigned to a new DataTable at the start of most read methods; a caller keeps the
        /// table it was given, while a later call only replaces this field.
        /// </summary>
        DataTable dt;
        #region IUserLogin Members

        /// <summary>
        /// Registers a user in mode "I"; User_ID and Role_Id are sent as NULL whatever obj holds.
        /// Errors are rethrown after the connection is closed.
        /// </summary>
        public void User_Insert(UserObject obj, string active)
        {
            // Closes a connection left open before opening it again, so this call does not throw
            // on an already open shared connection.
            if (con.State == ConnectionState.Open)
                con.Close();
            con.Open();
            try
            {
                SqlCommand sqlcmd = new SqlCommand();
                sqlcmd.CommandText = "SP_Blackjack_Simulator_User_IU";

                sqlcmd.Parameters.AddWithValue("@User_ID", DBNull.Value);
                sqlcmd.Parameters.AddWithValue("@Role_Id", DBNull.Value);
                sqlcmd.Parameters.AddWithValue("@Email", obj.Email);
                sqlcmd.Parameters.AddWithValue("@Password", obj.Password);
                sqlcmd.Parameters.AddWithValue("@FirstName", obj.First_Name);
                sqlcmd.Parameters.AddWithValue("@LastName", obj.Last_Name);


                // Both null and "" become SQL NULL, so an empty user name is never sent as an
                // empty string.
                if (obj.User_Name == null || obj.User_Name == "")
                    sqlcmd.Parameters.AddWithValue("@User_Name", DBNull.Value);
                else
                    sqlcmd.Parameters.AddWithValue("@User_Name", obj.User_Name);

                sqlcmd.Parameters.AddWithValue("@Address", obj.Address);
                sqlcmd.Parameters.AddWithValue("@City", obj.City);
                sqlcmd.Parameters.AddWithValue("@State", obj.State);
                sqlcmd.Parameters.AddWithValue("@Country", obj.Country);

                // Zero means no number: Home_Phone 0 sends NULL, Home_Phone 5551234 sends 5551234.
                // Mobile_No and Phone_No below follow the same rule.
                if (obj.Home_Phone == 0)
                    sqlcmd.Parameters.AddWithValue("@HomePhone", DBNull.Value);
                else
                    sqlcmd.Parameters.AddWithValue("@HomePhone", obj.Home_Phone);

                if (obj.Mobile_No == 0)
                    sqlcmd.Parameters.AddWithValue("@Mobile_No", DBNull.Value);
                else
                    sqlcmd.Parameters.AddWithValue("@Mobile_No", obj.Mobile_No);

                sqlcmd.Parameters.AddWithValue("@CasinoOffer", obj.Casino_Offer);
                sqlcmd.Parameters.AddWithValue("@FavouriteCasino", obj.Favourite_Casino);
                sqlcmd.Parameters.AddWithValue("@Casino_Name", obj.Casino_Name);
                sqlcmd.Parameters.AddWithValue("@FavouriteGame", obj.Favourite_Game);
                sqlcmd.Parameters.AddWithValue("@MaxRange", obj.Max_Range);
                sqlcmd.Parameters.AddWithValue("@MinRange", obj.Min_Range);
                sqlcmd.Parameters.AddWithValue("@MiscNotes", obj.Misc_Notes);
                sqlcmd.Parameters.AddWithValue("@GamesOffered", obj.Games_Offered);
                sqlcmd.Parameters.AddWithValue("@Question", obj.Question);

                if (obj.Phone_No == 0)
                    sqlcmd.Parameters.AddWithValue("@Phone_No", DBNull.Value);
                else
                    sqlcmd.Parameters.AddWithValue("@Phone_No", obj.Phone_No);


                // Only the exact string "1" sends 1; "0", "true", an empty string or null all send
                // 0.
                if (active == "1")
                    sqlcmd.Parameters.AddWithValue("@Active", 1);
                else
                    sqlcmd.Parameters.AddWithValue("@Active", 0);


                // This MailCode is the same value User_ActivateUserMail and
                // User_ActivateUserByMail send alongside the email.
                sqlcmd.Parameters.AddWithValue("@Mail_Code", obj.MailCode);


                sqlcmd.Parameters.AddWithValue("@Maximum_Player", obj.Maximum_Player);
                sqlcmd.Parameters.AddWithValue("@Zip", obj.Zip);
                sqlcmd.Parameters.AddWithValue("@Contactname", obj.Contact_Name);
                sqlcmd.Parameters.AddWithValue("@Contactemail", obj.Contact_email);
                sqlcmd.Parameters.AddWithValue("@Contactphone", obj.Contact_Phone);
                sqlcmd.Parameters.AddWithValue("@Website", obj.Website);
                sqlcmd.Parameters.AddWithValue("@Books", obj.Books_Wrote);
                sqlcmd.Parameters.AddWithValue("@UserType", obj.UserType);
                // Mode "I" here; User_Update, User_Delete and User_ActivateUserByMail call the
                // same procedure with "U", "D" and "M".
                sqlcmd.Parameters.AddWithValue("@ModeType", "I");
                sqlcmd.Parameters.AddWithValue("@CasinoName", obj.CasinoName);

                // StoredProcedure makes CommandText a procedure name, so the named parameters
                // above bind to that procedure.
                sqlcmd.CommandType = CommandType.StoredProcedure;
                sqlcmd.Connection = con;
                sqlcmd.ExecuteNonQuery();
            }
            catch
            {
                // Rethrown unchanged so the caller sees the database error; finally still closes
                // the connection.
                throw;
            }
            finally
            {
                con.Close();
            }
        }

        public DataTable User_Select()
        {
            dt = new DataTable();
            try
            {
                SqlCommand sqlcmd = new SqlCommand();
                sqlcmd.CommandText = "SP_Blackjack_Simulator_User_S";

                sqlcmd.Parameters.AddWithValue("@User_ID", DBNull.Value);

                sqlcmd.CommandType = CommandType.StoredProcedure;
                sqlcmd.Connection = con;
                con.Open();
                SqlDataAdapter da = new SqlDataAdapter(sqlcmd);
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
        /// Runs a parameterless procedure and returns its rows; errors are swallowed and yield an
        /// empty table.
        /// </summary>
        public DataTable GetUserByDate()
        {
            dt = new DataTable();
            try
            {
                SqlCommand sqlcmd = new SqlCommand();
                sqlcmd.CommandText = "SP_BlackJack_Simulator_GetUserByDate";
                sqlcmd.CommandType = CommandType.StoredProcedure;
                sqlcmd.Connection = con;
                con.Open();
                SqlDataAdapter da = new SqlDataAdapter(sqlcmd);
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
        public DataTable User_Select_ForDropDown()
        {
            dt = new DataTable();
            try
            {
                SqlCommand sqlcmd = new SqlCommand();
                sqlcmd.CommandText = "SP_Blackjack_Simulator_User_S_ForUserDropDown";

                sqlcmd.Parameters.AddWithValue("@User_ID", DBNull.Value);

                sqlcmd.CommandType = CommandType.StoredProcedure;
                sqlcmd.Connection = con;
                con.Open();
                SqlDataAdapter da = new SqlDataAdapter(sqlcmd);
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
        /// Reads by obj.User_ID alone; no other field of obj is used. An unknown id and a failed
        /// query both return an empty table.
        /// </summary>
        public DataTable User_SelectByUserID(UserObject obj)
        {
            dt = new DataTable();
            try
            {
                SqlCommand sqlcmd = new SqlCommand();
                sqlcmd.CommandText = "SP_Blackjack_Simulator_User_S";

                sqlcmd.Parameters.AddWithValue("@User_ID", obj.User_ID);


                sqlcmd.CommandType = CommandType.StoredProcedure;
                sqlcmd.Connection = con;
                con.Open();
                SqlDataAdapter da = new SqlDataAdapter(sqlcmd);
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

        public void User_Update(UserObject obj)
        {
            try
            {
                SqlCommand sqlcmd = new SqlCommand();
                sqlcmd.CommandText = "SP_Blackjack_Simulator_User_IU";

                sqlcmd.Parameters.AddWithValue("@User_ID", obj.User_ID);
                sqlcmd.Parameters.AddWithValue("@Role_Id", obj.Role_ID);
                sqlcmd.Parameters.AddWithValue("@FirstName", obj.First_Name);
                sqlcmd.Parameters.AddWithValue("@LastName", obj.Last_Name);

                // Zero Mobile_No and Home_Phone go as NULL, the same rule as in User_Insert.
                if (obj.Mobile_No == 0)
                    sqlcmd.Parameters.AddWithValue("@Mobile_No", DBNull.Value);
                else
                    sqlcmd.Parameters.AddWithValue("@Mobile_No", obj.Mobile_No);


                sqlcmd.Parameters.AddWithValue("@Address", obj.Address);

                if (obj.Home_Phone == 0)
                    sqlcmd.Parameters.AddWithValue("@HomePhone", DBNull.Value);
                else
                    sqlcmd.Parameters.AddWithValue("@HomePhone", obj.Home_Phone);

                sqlcmd.Parameters.AddWithValue("@Email", obj.Email);
                // Active goes as obj holds it, unlike User_Insert, which derives 0 or 1 from a
                // string argument.
                sqlcmd.Parameters.AddWithValue("@Active", obj.Active);
                sqlcmd.Parameters.AddWithValue("@Password", obj.Password);
                sqlcmd.Parameters.AddWithValue("@City", obj.City);
                sqlcmd.Parameters.AddWithValue("@State", obj.State);
                sqlcmd.Parameters.AddWithValue("@Country", obj.Country);
                sqlcmd.Parameters.AddWithValue("@Zip", obj.Zip);
                sqlcmd.Parameters.AddWithValue("@CasinoOffer", obj.Casino_Offer);
                sqlcmd.Parameters.AddWithValue("@FavouriteCasino", obj.Favourite_Casino);

                sqlcmd.Parameters.AddWithValue("@Casino_Id_P", obj.Casino_Id);
                sqlcmd.Parameters.AddWithValue("@Casino_Name", obj.Casino_Name);


                sqlcmd.Parameters.AddWithValue("@FavouriteGame", obj.Favourite_Game);
                sqlcmd.Parameters.AddWithValue("@MinRange", obj.Min_Range);
                sqlcmd.Parameters.AddWithValue("@MaxRange", obj.Max_Range);
                sqlcmd.Parameters.AddWithValue("@MiscNotes", obj.Misc_Notes);
                sqlcmd.Parameters.AddWithValue("@GamesOffered", obj.Games_Offered);
                sqlcmd.Parameters.AddWithValue("@Maximum_Player", obj.Maximum_Player);
                // The mail code is always NULL here, whatever obj.MailCode holds.
                sqlcmd.Parameters.AddWithValue("@Mail_Code", DBNull.Value);

                sqlcmd.Parameters.AddWithValue("@Contactname", obj.Contact_Name);
                sqlcmd.Parameters.AddWithValue("@Contactemail", obj.Contact_email);
                sqlcmd.Parameters.AddWithValue("@Contactphone", obj.Contact_Phone);
                sqlcmd.Parameters.AddWithValue("@Books", obj.Books_Wrote);

                sqlcmd.Parameters.AddWithValue("@MaxUserStrategies", obj.MaxUserStrategies);
                sqlcmd.Parameters.AddWithValue("@MaxUserSavePerStrategy", obj.MaxUserSavePerStrategy);
                sqlcmd.Parameters.AddWithValue("@MaxRoundsRunAllowed", obj.MaxRoundsRunAllowed);
                sqlcmd.Parameters.AddWithValue("@SubscriptionFee", obj.SubscriptionFee);
                sqlcmd.Parameters.AddWithValue("@SubscriptionFeePer", obj.SubscriptionFeePer);

                // DateTime.MinValue, the default of an unassigned DateTime, means no date and goes
                // as NULL. AddWithValue maps a DateTime to SQL datetime, which cannot hold
                // 0001-01-01, so sending it would throw on execution.
                if (obj.SubscriptionStartDate != DateTime.MinValue)
                    sqlcmd.Parameters.AddWithValue("@SubscriptionStartDate", obj.SubscriptionStartDate);
                else
                    sqlcmd.Parameters.AddWithValue("@SubscriptionStartDate", System.DBNull.Value);

                if (obj.SubscriptionEndDate != DateTime.MinValue)
                    sqlcmd.Parameters.AddWithValue("@SubscriptionEndDate", obj.SubscriptionEndDate);
                else
                    sqlcmd.Parameters.AddWithValue("@SubscriptionEndDate", System.DBNull.Value);

                sqlcmd.Parameters.AddWithValue("@AdminNotes", obj.AdminNotes);
                sqlcmd.Parameters.AddWithValue("@ModeType", "U");

                sqlcmd.Parameters.AddWithValue("@Website", obj.Website);

                sqlcmd.CommandType = CommandType.StoredProcedure;
                sqlcmd.Connection = con;
                con.Open();
                sqlcmd.ExecuteNonQuery();
            }
            catch
            {
                // Rethrown so the caller sees the failure; the connection is still closed in
                // finally.
                throw;
            }
            finally
            {
                con.Close();
            }
        }

        public void User_Delete(UserObject obj)
        {
            try
            {
                SqlCommand sqlcmd = new SqlCommand();
                sqlcmd.CommandText = "SP_Blackjack_Simulator_User_IU";

                sqlcmd.Parameters.AddWithValue("@User_ID", obj.User_ID);
                sqlcmd.Parameters.AddWithValue("@Role_Id", DBNull.Value);
                sqlcmd.Parameters.AddWithValue("@User_Name", DBNull.Value);



                // Both branches add NULL, so Mobile_No does not change what is sent; the same
                // holds for Phone_No below.
                if (obj.Mobile_No == 0)
                    sqlcmd.Parameters.AddWithValue("@Mobile_No", DBNull.Value);
                else
                    sqlcmd.Parameters.AddWithValue("@Mobile_No", DBNull.Value);

                sqlcmd.Parameters.AddWithValue("@Address", DBNull.Value);

                if (obj.Phone_No == 0)

                    sqlcmd.Parameters.AddWithValue("@Phone_No", DBNull.Value);
                else
                    sqlcmd.Parameters.AddWithValue("@Phone_No", DBNull.Value);

                sqlcmd.Parameters.AddWithValue("@Email", DBNull.Value);
                sqlcmd.Parameters.AddWithValue("@Active", DBNull.Value);
                sqlcmd.Parameters.AddWithValue("@Password", DBNull.Value);
                sqlcmd.Parameters.AddWithValue("@Mail_Code", DBNull.Value);
                sqlcmd.Parameters.AddWithValue("@ModeType", "D");

                sqlcmd.CommandType = CommandType.StoredProcedure;
                sqlcmd.Connection = con;
                con.Open();
                sqlcmd.ExecuteNonQuery();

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
        #endregion

        #region UserLogin

        /// <summary>
        /// Checks a user name and password through the login procedure. On a match it copies the
        /// first row's name, password, id, priority, role and first and last names into obj. On no
        /// match or any error it sets obj.User_Name and obj.Password to null, so callers can test
        /// obj.User_Name for null. The table is returned either way.
        /// </summary>
        public DataTable User_Login(UserObject obj)
        {
            dt = new DataTable();
            try
            {
                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = "Blackjack_Simulator_UserLogIn";
                cmd.Parameters.AddWithValue("@username", obj.User_Name);
                cmd.Parameters.AddWithValue("@password", obj.Password);
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Connection = con;
                con.Open();
                SqlDataAdapter sda = new SqlDataAdapter(cmd);
                sda.Fill(dt);
                // Only the first row is used if the procedure returns more than one.
                if (dt.Rows.Count > 0)
                {
                    obj.User_Name = dt.Rows[0]["User_Name"].ToString();
                    obj.Password = dt.Rows[0]["Password"].ToString();
                    // Convert.ToInt32 and ToInt64 throw on DBNull, which lands in catch and nulls
                    // the name and password even though a row came back. Fields copied before the
                    // failing one keep their new values: a NULL Role_Id leaves User_ID and Priroty
                    // set.
                    obj.User_ID = Convert.ToInt32(dt.Rows[0]["User_ID"]);
                    obj.Priroty = Convert.ToInt32(dt.Rows[0]["Priroty"]);
                    obj.Role_ID = Convert.ToInt64(dt.Rows[0]["Role_Id"]);
                    obj.First_Name = dt.Rows[0]["First_Name"].ToString();
                    obj.Last_Name = dt.Rows[0]["Last_Name"].ToString();

                }
                else
                {
                    obj.User_Name = null;
                    obj.Password = null;

                }
            }
            catch
            {
                // Any exception, from the query or from the conversions above, ends as a failed
                // login rather than an error. The returned table may still hold rows that were
                // already filled.
                obj.User_Name = null;
                obj.Password = null;

            }
            finally
            {
                con.Close();

            }






            return dt;
        }
        #endregion

        #region ForgotPassword

        public DataTable User_ForgotPassword(UserObject obj)
        {
            dt = new DataTable();
            try
            {
                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = "Blackjack_Simulator_ForgotPassword";
                cmd.Parameters.AddWithValue("@username", obj.Email);
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Connection = con;
                con.Open();
                SqlDataAdapter sda = new SqlDataAdapter(cmd);
                sda.Fill(dt);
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
        #endregion

        #region Forum

        /// <summary>
        /// Lists forum topics from a parameterless procedure, first closing a connection left open,
        /// as User_Insert does.
        /// </summary>
        public DataTable User_ForumTopic()
        {
            dt = new DataTable();
            try
            {
                if (con.State == ConnectionState.Open)
                    con.Close();
                con.Open();
                SqlCommand sqlcoomd = new SqlCommand();
                sqlcoomd.CommandText = "SP_Blackjack_Forum_ShowTopic";
                sqlcoomd.CommandType = CommandType.StoredProcedure;
                sqlcoomd.Connection = con;
                SqlDataAdapter da = new SqlDataAdapter(sqlcoomd);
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

        public void User_TopicInsert(UserObject obj)
        {
            try
            {
                SqlCommand sqlcmd = new SqlCommand();
                sqlcmd.CommandText = "SP_Blackjack_Forum_Insert";
                if (obj.Simulator_Id == 0)
                {
                    sqlcmd.Parameters.AddWithValue("@Simulator_Id", DBNull.Value);
                }
                else
                {
                    sqlcmd.Parameters.AddWithValue("@Simulator_Id", obj.Simulator_Id);
                }
                sqlcmd.Parameters.AddWithValue("@Topic_Name", obj.TopicName);
                sqlcmd.Parameters.AddWithValue("@Post_User_Id", obj.Post_User_Id);
                // An output parameter holds its value only after ExecuteNonQuery returns, so it is
                // read after execution.
                sqlcmd.Parameters.Add("@CID", SqlDbType.Int).Direction = ParameterDirection.Output;
                sqlcmd.CommandType = CommandType.StoredProcedure;
                sqlcmd.Connection = con;
                con.Open();
                sqlcmd.ExecuteNonQuery();
                // If @CID comes back NULL, Convert.ToInt32 throws on DBNull and the catch clears
                // TopicName even though ExecuteNonQuery completed.
                obj.Command_Id = Convert.ToInt32(sqlcmd.Parameters["@CID"].Value);

            }
            catch
            {
                obj.TopicName = null;
            }
            finally
            {
                con.Close();
            }
        }


        /// <summary>
        /// Reads one topic by obj.Command_Id, the field User_TopicInsert fills. On error it returns
        /// an empty table and sets obj.TopicName to null, the same failure flag User_TopicInsert
        /// uses.
        /// </summary>
        public DataTable User_SelectTopicDetailsById(UserObject obj)
        {
            dt = new DataTable();
            try
            {
                if (con.State == ConnectionState.Open)
                    con.Close();
                con.Open();


                SqlCommand sqlcoomd = new SqlCommand();
                sqlcoomd.CommandText = "SP_Blackjack_Forum_ShowByID";
                sqlcoomd.Parameters.AddWithValue("@Command_ID", obj.Command_Id);
                sqlcoomd.CommandType = CommandType.StoredProcedure;
                sqlcoomd.Connection = con;
                SqlDataAdapter da = new SqlDataAdapter(sqlcoomd);
                da.Fill(dt);
            }
            catch
            {
                obj.TopicName = null;
            }
            finally
            {
                con.Close();
            }
            return dt;
        }





        public void User_ForumReplies(UserObject obj)
        {
            try
            {
                SqlCommand sqlcmd = new SqlCommand();
                sqlcmd.CommandText = "SP_Blackjack_Post_Insert";
                sqlcmd.Parameters.AddWithValue("@Command_ID", obj.Command_Id);
                sqlcmd.Parameters.AddWithValue("@Post_User_Id", obj.Post_User_Id);
                sqlcmd.Parameters.AddWithValue("@Command", obj.ForumCommand);
                sqlcmd.Parameters.AddWithValue("@Is_Deleted", false);
                sqlcmd.CommandType = CommandType.StoredProcedure;
                sqlcmd.Connection = con;
                con.Open();
                sqlcmd.ExecuteNonQuery();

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
        #endregion

        #region ActiveEMail

        public DataTable User_ActivateUserMail(UserObject obj)
        {
            dt = new DataTable();
            try
            {
                SqlCommand cmd = new SqlCommand();
                cmd.CommandText = "Blackjack_Simulator_UserActivate";
                cmd.Parameters.AddWithValue("@username", obj.Email);
                cmd.Parameters.AddWithValue("@Mail_Code", obj.MailCode);
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Connection = con;
                con.Open();
                SqlDataAdapter sda = new SqlDataAdapter(cmd);
                sda.Fill(dt);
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
        /// Mode "M" call to the shared procedure: only Email and MailCode carry values and the
        /// other parameters sent are NULL. Errors are rethrown.
        /// </summary>
        public void User_ActivateUserByMail(UserObject obj)
        {
            try
            {
                SqlCommand sqlcmd = new SqlCommand();
                sqlcmd.CommandText = "SP_Blackjack_Simulator_User_IU";

                sqlcmd.Parameters.AddWithValue("@User_ID", DBNull.Value);
                sqlcmd.Parameters.AddWithValue("@Role_Id", DBNull.Value);
                sqlcmd.Parameters.AddWithValue("@User_Name", DBNull.Value);
                sqlcmd.Parameters.AddWithValue("@Mobile_No", DBNull.Value);
                sqlcmd.Parameters.AddWithValue("@Address", DBNull.Value);
                sqlcmd.Parameters.AddWithValue("@Phone_No", DBNull.Value);
                sqlcmd.Parameters.AddWithValue("@Email", obj.Email);
                sqlcmd.Parameters.AddWithValue("@Active", DBNull.Value);
                sqlcmd.Parameters.AddWithValue("@Password", DBNull.Value);
                sqlcmd.Parameters.AddWithValue("@Mail_Code", obj.MailCode);
                sqlcmd.Parameters.AddWithValue("@ModeType", "M");

                sqlcmd.CommandType = CommandType.StoredProcedure;
                sqlcmd.Connection = con;
                con.Open();
                sqlcmd.ExecuteNonQuery();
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

        public void User_DeleteCheck(UserObject obj)
        {
            try
            {
                SqlCommand sqlcmd = new SqlCommand();
                sqlcmd.CommandText = "SP_Blackjack_Simulator_User_IU";

                sqlcmd.Parameters.AddWithValue("@ModeType", "D");
                sqlcmd.Parameters.AddWithValue("@User_ID", obj.User_ID);

                sqlcmd.CommandType = CommandType.StoredProcedure;
                sqlcmd.Connection = con;
                con.Open();
                sqlcmd.ExecuteNonQuery();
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
        /// Fills a local table, not the shared dt field, from mode "SELECTCONDITIONAL". The return
        /// inside try still runs finally, so the connection closes before the caller gets the
        /// table. On error the catch returns whatever rows were filled, possibly none.
        /// </summary>
        public DataTable BindGrid_UserNotActivated()
        {
            DataTable dtactive = new DataTable();
            String activeMode = "SELECTCONDITIONAL";
            try
            {
                SqlCommand sqlcmd = new SqlCommand();
                sqlcmd.CommandText = "SP_Blackjack_Simulator_User_IU";

                sqlcmd.Parameters.AddWithValue("@ModeType", activeMode);

                sqlcmd.CommandType = CommandType.StoredProcedure;
                sqlcmd.Connection = con;
                con.Open();
                SqlDataAdapter da = new SqlDataAdapter(sqlcmd);
                da.Fill(dtactive);
                return dtactive;
            }
            catch
            {
                return dtactive;
            }
            finally
            {
                con.Close();
            }
        }

        #endregion


        public DataTable GetStrategyByUser(UserObject obj)
        {
            dt = new DataTable();
            try
            {
                SqlCommand sqlcmd = new SqlCommand();
                sqlcmd.CommandText = "SP_BlackJack_Simulator_GetStrategyByUser";
                sqlcmd.Parameters.AddWithValue("@UserId", obj.User_ID);
                sqlcmd.CommandType = CommandType.StoredProcedure;
                sqlcmd.Connection = con;
                con.Open();
                SqlDataAdapter da = new SqlDataAdapter(sqlcmd);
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
    }
}
