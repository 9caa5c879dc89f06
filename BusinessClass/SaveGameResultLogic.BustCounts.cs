/*
 * Reads and writes blackjack simulator statistics in SQL Server through one SqlConnection held per
 * instance. It covers range counts summed from the win/lose, highest and lowest range tables, each
 * in up to three numbered variants, plus the round, player and bet settings of a save and the bust
 * counts per save. Each method builds its own SqlCommand on the shared connection and closes the
 * connection again after use, so calls on one instance run one after another. The two bust-count
 * writers each wrap all their inserts in a single transaction.
 */
using System;
using System.Data;
using System.Collections.Generic;
using System.Collections;
using System.Text;
using System.Data.SqlClient;
using DataLayer;
using BusinessLayer;


namespace BusinessLayer
{
	public partial class SaveGameResultLogic
	{
		/// <summary>
		/// One connection per instance, shared by every method here; the methods that call Open
		/// without checking State need it closed on entry, because Open on an already open
		/// SqlConnection throws InvalidOperationException.
		/// </summary>
		SqlConnection con = ConnectionClass.ConnectionSql();
		/// <summary>
		/// Holds the last table read by FetchResult_ForBusterWithCount_ForSummeryOfCount; each call
		/// of that method replaces it with a new table.
		/// </summary>
		DataTable dt;
		/// <summary>
		/// Set in this file only by GetPlyr_betamnt_rnd, from the first row of its result; when
		/// that result has no rows they keep their earlier values.
		/// </summary>
		double Player=0;double Betamount= 0;double Roundperhour=0;
		string settings_id="";

		/// <summary>
		/// Runs the lowest-range stored procedure for one simulator. The connection is opened here
		/// and closed again once the table is filled.
		/// </summary>
		public DataTable GetLowest_Range_Value(long Simulator_ID)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.CommandText = "SP_Blackjack_Simulator_GetLowest_RangeValue";
            cmd.Parameters.AddWithValue("@Simulator_Id", Simulator_ID);
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.Connection = con;
            // Open is called without a State check, so the connection must be closed when this
            // method starts.
            con.Open();
            DataTable dtb = new DataTable();
            SqlDataAdapter adp = new SqlDataAdapter(cmd);
            adp.Fill(dtb);
            con.Close();
            return dtb;
        }
        
         /// <summary>
         /// Same as GetLowest_Range_Value against the second procedure variant.
         /// </summary>
         public DataTable GetLowest_Range_Value2(long Simulator_ID)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.CommandText = "SP_Blackjack_Simulator_GetLowest_RangeValue2";
            cmd.Parameters.AddWithValue("@Simulator_Id", Simulator_ID);
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.Connection = con;
            con.Open();
            DataTable dtb = new DataTable();
            SqlDataAdapter adp = new SqlDataAdapter(cmd);
            adp.Fill(dtb);
            con.Close();
            return dtb;
        }
         /// <summary>
         /// Same as GetLowest_Range_Value against the third procedure variant.
         /// </summary>
         public DataTable GetLowest_Range_Value3(long Simulator_ID)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.CommandText = "SP_Blackjack_Simulator_GetLowest_RangeValue3";
            cmd.Parameters.AddWithValue("@Simulator_Id", Simulator_ID);
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.Connection = con;
            con.Open();
            DataTable dtb = new DataTable();
            SqlDataAdapter adp = new SqlDataAdapter(cmd);
            adp.Fill(dtb);
            con.Close();
            return dtb;
        }
  
	
		
		/// <summary>
		/// Sums Count_Range over ranges starting at zero or above for one simulator. SUM over no
		/// rows yields one row holding DBNull, not an empty table, so callers must check for
		/// DBNull. The connection is closed again afterwards.
		/// </summary>
		public DataTable highrange(string simid)
    	{
        	SqlCommand cmd = new SqlCommand();
        	DataTable dtb = new DataTable();
         	cmd.CommandText = "SELECT sum(Count_Range)  as range FROM Blackjack_Simulator_WinLose_Range where Simulator_Id =@simid and Start_Range>=0 ";
         	cmd.Parameters.AddWithValue("@simid", simid);
      	 	cmd.Connection = con;
      	 	con.Open();
          	SqlDataAdapter adp = new SqlDataAdapter(cmd);
        	adp.Fill(dtb);
        	con.Close();
        	return dtb;
    	}
		/// <summary>
		/// Same sum as highrange over the _2 win/lose table; rows with Start_Range below zero are
		/// counted by lowrange2 instead, and no matching rows still give one DBNull row.
		/// </summary>
		public DataTable highrange2(string simid)
    	{
        	SqlCommand cmd = new SqlCommand();
        	DataTable dtb = new DataTable();
         	cmd.CommandText = "SELECT sum(Count_Range)  as range FROM Blackjack_Simulator_WinLose_Range_2 where Simulator_Id =@simid and Start_Range>=0 ";
         	cmd.Parameters.AddWithValue("@simid", simid);
      	 	cmd.Connection = con;
      	 	con.Open();
          	SqlDataAdapter adp = new SqlDataAdapter(cmd);
        	adp.Fill(dtb);
        	con.Close();
        	return dtb;
    	}
    	/// <summary>
    	/// Same sum as highrange over the _3 win/lose table, paired with lowrange3 for the rows
    	/// below zero.
    	/// </summary>
    	public DataTable highrange3(string simid)
    	{
        	SqlCommand cmd = new SqlCommand();
        	DataTable dtb = new DataTable();
         	cmd.CommandText = "SELECT sum(Count_Range)  as range FROM Blackjack_Simulator_WinLose_Range_3 where Simulator_Id =@simid and Start_Range>=0 ";
         	cmd.Parameters.AddWithValue("@simid", simid);
      	 	cmd.Connection = con;
      	 	con.Open();
          	SqlDataAdapter adp = new SqlDataAdapter(cmd);
        	adp.Fill(dtb);
        	con.Close();
        	return dtb;
    	}

		/// <summary>
		/// Sums Count_Range where Start_Range is at or above zero in the highest-range table; as
		/// with highrange, no matching rows give one row holding DBNull.
		/// </summary>
		public DataTable highrange_highest1(string simid)
    	{
        	SqlCommand cmd = new SqlCommand();
        	DataTable dtb = new DataTable();
         	cmd.CommandText = "SELECT sum(Count_Range)  as range FROM Blackjack_Simulator_Highest_Range where Simulator_Id =@simid and Start_Range>=0 ";
         	cmd.Parameters.AddWithValue("@simid", simid);
      	 	cmd.Connection = con;
      	 	con.Open();
          	SqlDataAdapter adp = new SqlDataAdapter(cmd);
        	adp.Fill(dtb);
        	con.Close();
        	return dtb;
    	}
    	
    	/// <summary>
    	/// Same sum as highrange_highest1 over the _2 highest-range table.
    	/// </summary>
    	public DataTable highrange_highest2(string simid)
    	{
        	SqlCommand cmd = new SqlCommand();
        	DataTable dtb = new DataTable();
         	cmd.CommandText = "SELECT sum(Count_Range)  as range FROM Blackjack_Simulator_Highest_Range_2 where Simulator_Id =@simid and Start_Range>=0 ";
         	cmd.Parameters.AddWithValue("@simid", simid);
      	 	cmd.Connection = con;
      	 	con.Open();
          	SqlDataAdapter adp = new SqlDataAdapter(cmd);
        	adp.Fill(dtb);
        	con.Close();
        	return dtb;
    	}
    	/// <summary>
    	/// Same sum as highrange_highest1 over the _3 highest-range table.
    	/// </summary>
    	public DataTable highrange_highest3(string simid)
    	{
        	SqlCommand cmd = new SqlCommand();
        	DataTable dtb = new DataTable();
         	cmd.CommandText = "SELECT sum(Count_Range)  as range FROM Blackjack_Simulator_Highest_Range_3 where Simulator_Id =@simid and Start_Range>=0 ";
         	cmd.Parameters.AddWithValue("@simid", simid);
      	 	cmd.Connection = con;
      	 	con.Open();
          	SqlDataAdapter adp = new SqlDataAdapter(cmd);
        	adp.Fill(dtb);
        	con.Close();
        	return dtb;
    	}

//fetching lowrange

		public DataTable lowrange(string simid)
    	{
        	// Sums Count_Range for ranges below zero, the complement of highrange's Start_Range>=0
        	// filter: with rows at Start_Range -10 (count 4), 0 (count 3) and 10 (count 5), this
        	// returns 4 and highrange returns 8. No matching rows give one DBNull row.
        	SqlCommand cmd = new SqlCommand();
        	DataTable dtb = new DataTable();
         	cmd.CommandText = "SELECT sum(Count_Range) as range FROM Blackjack_Simulator_WinLose_Range where Simulator_Id =@simid and Start_Range<0 ";
         	cmd.Parameters.AddWithValue("@simid", simid);
      	 	cmd.Connection = con;
          	// The connection is not opened here; Fill opens a closed connection itself and closes
          	// it again afterwards, but leaves an already open one open.
          	SqlDataAdapter adp = new SqlDataAdapter(cmd);
        	adp.Fill(dtb);
        	return dtb;
    	}
    	
    	public DataTable lowrange2(string simid)
    	{
        	// Same sum as lowrange over the _2 win/lose table, relying on Fill to open and close
        	// the connection.
        	SqlCommand cmd = new SqlCommand();
        	DataTable dtb = new DataTable();
         	cmd.CommandText = "SELECT sum(Count_Range) as range FROM Blackjack_Simulator_WinLose_Range_2 where Simulator_Id =@simid and Start_Range<0 ";
         	cmd.Parameters.AddWithValue("@simid", simid);
      	 	cmd.Connection = con;
          	SqlDataAdapter adp = new SqlDataAdapter(cmd);
        	adp.Fill(dtb);
        	return dtb;
    	}
    	
    	public DataTable lowrange3(string simid)
    	{
        	// Same sum as lowrange over the _3 win/lose table, relying on Fill to open and close
        	// the connection.
        	SqlCommand cmd = new SqlCommand();
        	DataTable dtb = new DataTable();
         	cmd.CommandText = "SELECT sum(Count_Range) as range FROM Blackjack_Simulator_WinLose_Range_3 where Simulator_Id =@simid and Start_Range<0 ";
         	cmd.Parameters.AddWithValue("@simid", simid);
      	 	cmd.Connection = con;
          	SqlDataAdapter adp = new SqlDataAdapter(cmd);
        	adp.Fill(dtb);
        	return dtb;
    	}
    	
		public DataTable lowrange_lowest1(string simid)
    	{
        	// Sums Count_Range below zero in the lowest-range table, opening and closing the
        	// connection explicitly, unlike lowrange.
        	SqlCommand cmd = new SqlCommand();
        	DataTable dtb = new DataTable();
         	cmd.CommandText = "SELECT sum(Count_Range) as range FROM Blackjack_Simulator_Lowest_Range where Simulator_Id =@simid and Start_Range<0 ";
         	cmd.Parameters.AddWithValue("@simid", simid);
        	cmd.Connection = con;
         	con.Open();
    	    SqlDataAdapter adp = new SqlDataAdapter(cmd);
      	    adp.Fill(dtb);
       	    con.Close();
       	    return dtb;
        }
        
        public DataTable lowrange_lowest2(string simid)
    	{
        	// Same sum as lowrange_lowest1 over the _2 lowest-range table.
        	SqlCommand cmd = new SqlCommand();
        	DataTable dtb = new DataTable();
         	cmd.CommandText = "SELECT sum(Count_Range) as range FROM Blackjack_Simulator_Lowest_Range_2 where Simulator_Id =@simid and Start_Range<0 ";
         	cmd.Parameters.AddWithValue("@simid", simid);
        	cmd.Connection = con;
         	con.Open();
    	    SqlDataAdapter adp = new SqlDataAdapter(cmd);
      	    adp.Fill(dtb);
       	    con.Close();
       	    return dtb;
        }
        
        public DataTable lowrange_lowest3(string simid)
    	{
        	// Same sum as lowrange_lowest1 over the _3 lowest-range table.
        	SqlCommand cmd = new SqlCommand();
        	DataTable dtb = new DataTable();
         	cmd.CommandText = "SELECT sum(Count_Range) as range FROM Blackjack_Simulator_Lowest_Range_3 where Simulator_Id =@simid and Start_Range<0 ";
         	cmd.Parameters.AddWithValue("@simid", simid);
        	cmd.Connection = con;
         	con.Open();
    	    SqlDataAdapter adp = new SqlDataAdapter(cmd);
      	    adp.Fill(dtb);
       	    con.Close();
       	    return dtb;
        }
		/// <summary>
		/// Reads rounds, players, bet amount and settings id for one save into the instance fields,
		/// closes the connection again and returns the table it filled.
		/// </summary>
		public DataTable GetPlyr_betamnt_rnd(long save_id)
        {
	        SqlCommand cmd = new SqlCommand();
            cmd.CommandText = "SP_Blackjack_Simulator_GetPlyr_Btmt_rnd";
            cmd.Parameters.AddWithValue("@Save_ID", save_id);
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.Connection = con;
            con.Open();
            DataTable dtb = new DataTable();
            SqlDataAdapter adp = new SqlDataAdapter(cmd);
            adp.Fill(dtb);
            if (dtb.Rows.Count >0)
            {
                 Roundperhour=Convert.ToDouble(dtb.Rows[0]["Rounds"].ToString());
            	 Player=Convert.ToDouble(dtb.Rows[0]["Players"].ToString());
        		 Betamount=Convert.ToDouble(dtb.Rows[0]["Bet_Amount"].ToString());
        		 // Kept as text; it is not parsed here.
        		 settings_id=dtb.Rows[0]["Settings_ID"].ToString();
            }
            con.Close();
            return dtb;
        }
        
        /// <summary>
        /// Writes each bust-count row in one transaction, so either all rows are stored or none.
        /// Each non-empty list must hold at least ten items in the order used below, or indexing
        /// throws and the whole batch rolls back; the error then reaches the caller.
        /// </summary>
        public void SaveBustCount(ArrayList dt,long SetID)
        {
         // The connection must be closed on entry; it is opened before the try, so if Open fails
         // there is no transaction yet to roll back.
         con.Open();
		 SqlTransaction tran;
         tran = con.BeginTransaction();
         try
            {
         	// Each element must be a List<string>; any other element type throws
         	// InvalidCastException inside the try, which rolls back and rethrows.
         	foreach (List<string> list in dt)
            {
            	// Empty lists are skipped without a command, so an ArrayList holding only empty
            	// lists commits a transaction that wrote nothing and never checks SetID.
            	if (list.Count > 0)
                {
                	    SqlCommand cmd = new SqlCommand();
                        // A command on a connection with a pending local transaction must carry
                        // that transaction, or ExecuteNonQuery throws.
                        cmd.Transaction = tran;
                        // A zero save id means the result head was not saved: no row may be
                        // stored under it, nor under another save's id.
                        if (SetID == 0)
                        {
                        		// Thrown inside the try, so the transaction rolls back and the
                        		// exception reaches the caller; the check runs only when the first
                        		// non-empty list is reached.
                        		throw new ArgumentException("The result head was not saved: no save id.", "SetID");
                        }
                        cmd.CommandText = "SP_Blackjack_Simulator_BustCount_IU";
                        cmd.CommandType = CommandType.StoredProcedure;
                        cmd.Parameters.AddWithValue("@Save_ID", SetID);
                        // Positions map to parameters: 0 is the cards, 1 and 2 the bust range, 3
                        // the no-bust value, and 4 to 9 go to Bust_3 up to Bust_8; a list whose
                        // items 1 and 2 are "12" and "16" stores Bust_From 12 and Bust_To 16.
                        // Items past index 9 are ignored.
                        cmd.Parameters.AddWithValue("@Save_Cards",Convert.ToString(list[0]));
            			cmd.Parameters.AddWithValue("@Bust_From",Convert.ToString(list[1]));
                        cmd.Parameters.AddWithValue("@Bust_To",Convert.ToString(list[2]));
                        cmd.Parameters.AddWithValue("@No_Bust",Convert.ToString(list[3]));
                        cmd.Parameters.AddWithValue("@Bust_3",Convert.ToString( list[4]));
                        cmd.Parameters.AddWithValue("@Bust_4",Convert.ToString(list[5]));
                        cmd.Parameters.AddWithValue("@Bust_5",Convert.ToString(list[6]));
                        cmd.Parameters.AddWithValue("@Bust_6",Convert.ToString( list[7]));
                        cmd.Parameters.AddWithValue("@Bust_7",Convert.ToString( list[8]));
                        cmd.Parameters.AddWithValue("@Bust_8",Convert.ToString( list[9]));
                        cmd.Parameters.AddWithValue("@ModeType","I");
                        cmd.Connection = con;
                        cmd.ExecuteNonQuery();
                    }                    
            }
            // Reached only after every non-empty list has been written; one failure anywhere rolls
            // back all rows written before it.
            tran.Commit();
            }
            catch(Exception ex)
            {
            	// The bare throw rethrows the original exception with its stack trace after the
            	// rollback.
            	tran.Rollback();
            	throw;
            }
            finally
            {
            // Runs after commit and after rollback, so the connection is closed on both paths.
            con.Close();
            }
        }
        
         /// <summary>
         /// Returns bust counts for a save; an error reaches the caller after the connection is
         /// closed. The result is also stored in the dt field.
         /// </summary>
         public DataTable FetchResult_ForBusterWithCount_ForSummeryOfCount(string SaveID)
        {
        	 StringBuilder MainStuff = new StringBuilder();
            // A fresh table is assigned before the query, so after a failed call the dt field
            // holds an empty or partly filled table, not the previous result.
            dt = new DataTable();
            try
            {
	        SqlCommand cmd = new SqlCommand();
            cmd.CommandText = "SP_Blackjack_Simulator_BusterCount_BYSaveID";
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.Parameters.AddWithValue("@Save_ID", SaveID);
            cmd.Connection = con;
            con.Open();
			SqlDataAdapter adp = new SqlDataAdapter(cmd);
            adp.Fill(dt);
            }
            catch
            {
                // The bare rethrow keeps the original stack trace; the finally block still closes
                // the connection first.
                throw;
            }
            finally
            {
               con.Close();
            }
            return dt;
        }
        
        /// <summary>
        /// Runs the delete procedure for the given settings id; any error reaches the caller after
        /// the finally block closes the connection.
        /// </summary>
        public void DeleteBusterCount(long Settings_ID)
    {
        try
        {
            SqlCommand cmd = new SqlCommand();
            cmd.CommandText = "SP_Blackjack_Simulator_DeleteAlternateBusterCountBySaveId";
            cmd.Parameters.AddWithValue("@Settings_ID", Settings_ID);
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.Connection = con;
            con.Open();
            cmd.ExecuteNonQuery();
            
        }
        catch (Exception ex)
        {
            throw ex;
        }
        finally
        {
            con.Close();
        }

    }
        /// <summary>
        /// Copies rows of a bust-count table under a settings id in one transaction. The table must
        /// have every column named below. A failure rolls back the rows before it, and its error
        /// reaches the caller.
        /// </summary>
        public void InsertAlternateBusterCount(DataTable dt, long Settings_ID)
         {
                SqlTransaction tran = null;
                try
                {
                   // A connection left open by an earlier call is closed first, so the Open below
                   // does not throw for that reason.
                   if (con.State == ConnectionState.Open)
                            {
                                con.Close();
                            }
                    con.Open();
                    tran = con.BeginTransaction();
                // One command per row: with three rows where the second fails, the first row is
                // rolled back and the third is never sent. An empty table commits a transaction
                // with no rows.
                for (int x = 0; x < dt.Rows.Count; x++)
                    {
                        SqlCommand cmd = new SqlCommand();
                        cmd.Transaction = tran;
                        cmd.CommandText = "SP_Blackjack_Simulator_InsertAlternateBusterCount";
                        cmd.Parameters.AddWithValue("@Settings_ID", Settings_ID);
                        // Cells are passed as objects straight from the row, so a DBNull cell
                        // reaches the procedure as SQL NULL, and a missing column makes the
                        // indexer throw ArgumentException.
                        cmd.Parameters.AddWithValue("@Save_Id", dt.Rows[x]["Save_Id"]);
                        cmd.Parameters.AddWithValue("@Save_Cards", dt.Rows[x]["Save_Cards"]);
                        cmd.Parameters.AddWithValue("@Bust_From", dt.Rows[x]["Bust_From"]);
                        cmd.Parameters.AddWithValue("@Bust_To", dt.Rows[x]["Bust_To"]);
                        cmd.Parameters.AddWithValue("@No_Bust", dt.Rows[x]["No_Bust"]);
                        cmd.Parameters.AddWithValue("@Bust_3", dt.Rows[x]["Bust_3"]);
                        cmd.Parameters.AddWithValue("@Bust_4", dt.Rows[x]["Bust_4"]);
                        cmd.Parameters.AddWithValue("@Bust_5", dt.Rows[x]["Bust_5"]);
                        cmd.Parameters.AddWithValue("@Bust_6", dt.Rows[x]["Bust_6"]);
                        cmd.Parameters.AddWithValue("@Bust_7", dt.Rows[x]["Bust_7"]);
                        cmd.Parameters.AddWithValue("@Bust_8", dt.Rows[x]["Bust_8"]);
                        cmd.CommandType = CommandType.StoredProcedure;
                        cmd.Connection = con;
          
                        cmd.ExecuteNonQuery();
                        // Each command is disposed once it has run; the transaction stays open
                        // across all of them until the commit.
                        cmd.Dispose();
                    }
                    tran.Commit();
                }
                catch
                {
                    // tran is still null when Open or BeginTransaction failed, and then there is
                    // nothing to roll back.
                    if (tran != null) tran.Rollback();
                    throw;
                }
                finally
                {
                    con.Close();
                }
            }
        
         /// <summary>
         /// Reads bust counts by settings id; it closes a leftover open connection first, and its
         /// own again once the table is filled.
         /// </summary>
         public DataTable GetBusterCount(long Settings_ID)
        {
	        SqlCommand cmd = new SqlCommand();
            cmd.CommandText = "SP_Blackjack_Simulator_GetBusterCount";
            cmd.Parameters.AddWithValue("@Settings_ID", Settings_ID);
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.Connection = con;
            	if (con.State == ConnectionState.Open)
                        		con.Close();
            con.Open();
            DataTable dtb = new DataTable();
            SqlDataAdapter adp = new SqlDataAdapter(cmd);
                adp.Fill(dtb);
            con.Close();
            return dtb;
        }
        /// <summary>
        /// Deletes alternate bust results for the given settings id through its own procedure; an
        /// error reaches the caller once the connection is closed.
        /// </summary>
        public void DeleteAlternateBusterResultBy_SaveId(long Settings_Id)
    {
        try
        {
            SqlCommand cmd = new SqlCommand();
            cmd.CommandText = "SP_Blackjack_Simulator_DeleteBusterCount_Alternate_BySaveId";
            cmd.Parameters.AddWithValue("@Settings_Id", Settings_Id);
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.Connection = con;
            con.Open();
            cmd.ExecuteNonQuery();
            
        }
        catch (Exception ex)
        {
            throw ex;
        }
        finally
        {
            con.Close();
        }

    }
        
        /// <summary>
        /// Deletes bust results keyed by save id, with the same open, run and close pattern as the
        /// other deletes.
        /// </summary>
        public void DeleteBusterResultBy_SaveId(long SaveId)
    {
        try
        {
            SqlCommand cmd = new SqlCommand();
            cmd.CommandText = "SP_Blackjack_Simulator_DeleteBusterCount_BySaveId";
            cmd.Parameters.AddWithValue("@Save_Id", SaveId);
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.Connection = con;
            con.Open();
            cmd.ExecuteNonQuery();
            
        }
        catch (Exception ex)
        {
            throw ex;
        }
        finally
        {
            con.Close();
        }

    }
		
		public void DeleteAllBusterResult(long SettingsId)
    {
        try
        {
            SqlCommand cmd = new SqlCommand();
            cmd.CommandText = "SP_Blackjack_Buster_DeleteAll";
            cmd.Parameters.AddWithValue("@SettingsId", SettingsId);
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.Connection = con;
            con.Open();
            cmd.ExecuteNonQuery();
            
        }
        catch (Exception ex)
        {
            throw ex;
        }
        finally
        {
            con.Close();
        }

    }
	}
}
