/*
 * Sends one user-settings record to SQL Server through a single stored-procedure call. The
 * StrategyLogic method here copies each value held by a StrategyObject into a named procedure
 * parameter, opens the connection con, runs the command and closes con again. The order is fixed:
 * build every parameter, set the command type and connection, open, execute, then close in
 * finally. Nothing is read back from the database. The only state outside the method that it uses
 * is con, which it opens and closes but never creates, replaces or disposes.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using DataLayer;

namespace BusinessLayer
{
    public partial class StrategyLogic : IStrategyLogic
    {
        /// <summary>
        /// Writes one user-settings row by calling the stored procedure in insert mode ("I"),
        /// passing every value held by obj. Nothing is returned; an exception reaches the caller
        /// after the connection is closed. If obj is null, the first property read throws inside
        /// the try, so nothing is sent and the connection is still closed in finally.
        /// </summary>
        public void Strategy_Insert_ForUserSettings(StrategyObject obj)
        {
            // Everything up to ExecuteNonQuery sits inside the try, so a failure at any stage has
            // the same result: finally closes con and the exception reaches the caller. That covers
            // a null obj, a failed Open, a missing parameter and any error raised by the procedure.
            try
            {
                // A new SqlCommand is built on every call, so no parameter or value from an
                // earlier call can carry over. It has no connection until it is given con just
                // before Open, so none of the setup below touches the database.
                var userSettings = new SqlCommand();
                // With CommandType set to StoredProcedure further down, this string must be the
                // procedure name alone, with no EXEC keyword and no argument list. The name has no
                // schema, so SQL Server resolves it against the login's default schema and then
                // dbo. The procedure must exist in whatever database con points at, or
                // ExecuteNonQuery raises a SqlException.
                userSettings.CommandText = "SP_Blackjack_Simulator_UserSettings_IUD";
                // The ID is never taken from obj. It is always sent as DBNull.Value, which
                // SqlClient passes to the procedure as an explicit SQL NULL. That differs from a
                // plain C# null, which sends no value for the parameter. How the procedure treats
                // a NULL ID is decided inside the procedure, not here.
                userSettings.Parameters.AddWithValue("@Settings_ID", DBNull.Value);
                // AddWithValue infers each parameter's SQL type from the runtime type of the value
                // it is handed, and it reads the property at the moment this line runs. If a
                // property is a null reference, or an empty Nullable (which boxes to null), the
                // parameter's Value is null rather than DBNull. SqlClient then sends no value for
                // it, so the procedure falls back to that parameter's declared default. If the
                // parameter has no default, the procedure fails with a "parameter not supplied"
                // SqlException at ExecuteNonQuery.
                userSettings.Parameters.AddWithValue("@Rounds", obj.Simulator_Rounds);
                userSettings.Parameters.AddWithValue("@Bet_Amount", obj.Simulator_BetAmount);
                userSettings.Parameters.AddWithValue("@Comments_First", obj.Simulator_CommentFirst);
                userSettings.Parameters.AddWithValue("@Comments_Second", obj.Simulator_CommentSecond);
                userSettings.Parameters.AddWithValue("@Split", obj.Simulator_Split);
                userSettings.Parameters.AddWithValue("@Double_Hard", obj.Simulator_DoubleHard);
                userSettings.Parameters.AddWithValue("@Hit", obj.Simulator_Hit);
                userSettings.Parameters.AddWithValue("@Double_Hit_Soft", obj.Simulator_DoubleHitSoft);
                userSettings.Parameters.AddWithValue("@Surrender", obj.Simulator_Surrender);
                userSettings.Parameters.AddWithValue("@Display_Details_ID", obj.Simulator_DisplayDetails);
                userSettings.Parameters.AddWithValue("@Decks_Id", obj.Simulator_DecksID);
                userSettings.Parameters.AddWithValue("@Penetration_Id", obj.Simulator_Penetration_Id);
                userSettings.Parameters.AddWithValue("@Max_Split", obj.Simulator_Max_Split);
                userSettings.Parameters.AddWithValue("@Split_Aces", obj.Simulator_Split_Aces);
                userSettings.Parameters.AddWithValue("@DoubleAfter_Id", obj.Simulator_DoubleAfter_Id);
                userSettings.Parameters.AddWithValue("@Blackjack_PayID", obj.Simulator_Blackjack_PayID);
                userSettings.Parameters.AddWithValue("@Show_ShuffleID", obj.Simulator_Show_ShuffleID);
                userSettings.Parameters.AddWithValue("@Surrender_Id", obj.Simulator_Surrender_Id);
                userSettings.Parameters.AddWithValue("@Dlr_Hit_Id", obj.Simulator_Dlr_Hit_Id);
                userSettings.Parameters.AddWithValue("@Even_Money_ID", obj.Simulator_Even_Money_ID);
                userSettings.Parameters.AddWithValue("@Insurance_Id", obj.Simulator_Insurance_Id);
                userSettings.Parameters.AddWithValue("@Game_StyleID", obj.Simulator_Game_StyleID);
                // The method does no checking of its own. User identifiers, amounts, ranges and
                // flags all go to the procedure exactly as obj holds them, so any rule on them has
                // to be enforced before this call or inside the procedure.
                userSettings.Parameters.AddWithValue("@Player_Id", obj.Simulator_Player_Id);
                userSettings.Parameters.AddWithValue("@UserId", obj.Simulator_UserId);
                userSettings.Parameters.AddWithValue("@UserName", obj.Simulator_UserName);
                userSettings.Parameters.AddWithValue("@Simulator_Id", obj.Simulator_Id);
                // The G-numbered settings come in groups of four parameters (Start, End,
                // BetAmount, Include), with the group number written into both the parameter name
                // and the property name. G1 to G13 are added here and G14 to G24 further down,
                // making 24 groups and 96 parameters. For a stored procedure, SqlClient binds
                // parameters by name, not by position, so where a group sits in this list has no
                // effect on which procedure parameter receives it.
                userSettings.Parameters.AddWithValue("@G1_Start", obj.Simulator_G1Start);
                userSettings.Parameters.AddWithValue("@G1_End", obj.Simulator_G1End);
                userSettings.Parameters.AddWithValue("@G1_BetAmount", obj.Simulator_G1BetAmount);
                userSettings.Parameters.AddWithValue("@G1_Include", obj.Simulator_G1Include);
                userSettings.Parameters.AddWithValue("@G2_Start", obj.Simulator_G2Start);
                userSettings.Parameters.AddWithValue("@G2_End", obj.Simulator_G2End);
                userSettings.Parameters.AddWithValue("@G2_BetAmount", obj.Simulator_G2BetAmount);
                userSettings.Parameters.AddWithValue("@G2_Include", obj.Simulator_G2Include);
                userSettings.Parameters.AddWithValue("@G3_Start", obj.Simulator_G3Start);
                userSettings.Parameters.AddWithValue("@G3_End", obj.Simulator_G3End);
                userSettings.Parameters.AddWithValue("@G3_BetAmount", obj.Simulator_G3BetAmount);
                userSettings.Parameters.AddWithValue("@G3_Include", obj.Simulator_G3Include);
                userSettings.Parameters.AddWithValue("@G4_Start", obj.Simulator_G4Start);
                userSettings.Parameters.AddWithValue("@G4_End", obj.Simulator_G4End);
                userSettings.Parameters.AddWithValue("@G4_BetAmount", obj.Simulator_G4BetAmount);
                userSettings.Parameters.AddWithValue("@G4_Include", obj.Simulator_G4Include);
                userSettings.Parameters.AddWithValue("@G5_Start", obj.Simulator_G5Start);
                userSettings.Parameters.AddWithValue("@G5_End", obj.Simulator_G5End);
                userSettings.Parameters.AddWithValue("@G5_BetAmount", obj.Simulator_G5BetAmount);
                userSettings.Parameters.AddWithValue("@G5_Include", obj.Simulator_G5Include);
                userSettings.Parameters.AddWithValue("@G6_Start", obj.Simulator_G6Start);
                userSettings.Parameters.AddWithValue("@G6_End", obj.Simulator_G6End);
                userSettings.Parameters.AddWithValue("@G6_BetAmount", obj.Simulator_G6BetAmount);
                userSettings.Parameters.AddWithValue("@G6_Include", obj.Simulator_G6Include);
                userSettings.Parameters.AddWithValue("@G7_Start", obj.Simulator_G7Start);
                userSettings.Parameters.AddWithValue("@G7_End", obj.Simulator_G7End);
                userSettings.Parameters.AddWithValue("@G7_BetAmount", obj.Simulator_G7BetAmount);
                userSettings.Parameters.AddWithValue("@G7_Include", obj.Simulator_G7Include);
                userSettings.Parameters.AddWithValue("@G8_Start", obj.Simulator_G8Start);
                userSettings.Parameters.AddWithValue("@G8_End", obj.Simulator_G8End);
                userSettings.Parameters.AddWithValue("@G8_BetAmount", obj.Simulator_G8BetAmount);
                userSettings.Parameters.AddWithValue("@G8_Include", obj.Simulator_G8Include);
                userSettings.Parameters.AddWithValue("@G9_Start", obj.Simulator_G9Start);
                userSettings.Parameters.AddWithValue("@G9_End", obj.Simulator_G9End);
                userSettings.Parameters.AddWithValue("@G9_BetAmount", obj.Simulator_G9BetAmount);
                userSettings.Parameters.AddWithValue("@G9_Include", obj.Simulator_G9Include);
                userSettings.Parameters.AddWithValue("@G10_Start", obj.Simulator_G10Start);
                userSettings.Parameters.AddWithValue("@G10_End", obj.Simulator_G10End);
                userSettings.Parameters.AddWithValue("@G10_BetAmount", obj.Simulator_G10BetAmount);
                userSettings.Parameters.AddWithValue("@G10_Include", obj.Simulator_G10Include);
                userSettings.Parameters.AddWithValue("@G11_Start", obj.Simulator_G11Start);
                userSettings.Parameters.AddWithValue("@G11_End", obj.Simulator_G11End);
                userSettings.Parameters.AddWithValue("@G11_BetAmount", obj.Simulator_G11BetAmount);
                userSettings.Parameters.AddWithValue("@G11_Include", obj.Simulator_G11Include);
                userSettings.Parameters.AddWithValue("@G12_Start", obj.Simulator_G12Start);
                userSettings.Parameters.AddWithValue("@G12_End", obj.Simulator_G12End);
                userSettings.Parameters.AddWithValue("@G12_BetAmount", obj.Simulator_G12BetAmount);
                userSettings.Parameters.AddWithValue("@G12_Include", obj.Simulator_G12Include);
                userSettings.Parameters.AddWithValue("@G13_Start", obj.Simulator_G13Start);
                userSettings.Parameters.AddWithValue("@G13_End", obj.Simulator_G13End);
                userSettings.Parameters.AddWithValue("@G13_BetAmount", obj.Simulator_G13BetAmount);
                userSettings.Parameters.AddWithValue("@G13_Include", obj.Simulator_G13Include);
                // The string passed to AddWithValue alone decides which procedure parameter
                // receives a value. The property name is irrelevant on the server side, so
                // renaming a property changes nothing there, while editing one of these strings
                // redirects or breaks the mapping.
                userSettings.Parameters.AddWithValue("@Card_Counting_Id", obj.Simulator_CardCountingId);
                userSettings.Parameters.AddWithValue("@TrueCountShuffle", obj.Simulator_TrueCountShuffle);
                userSettings.Parameters.AddWithValue("@Option_Text", obj.Simulator_OptionText);
                userSettings.Parameters.AddWithValue("@Admin_OptionId", obj.Simulator_Admin_OptionId);
                userSettings.Parameters.AddWithValue("@Double_On2Cards", obj.Simulator_DoubleOnTwoCards);
                // The remaining G groups, G14 through G24, follow the same four-parameter pattern
                // as G1 to G13. They appear after @Double_On2Cards, but because binding is by
                // name, moving them next to G13 would send exactly the same values.
                userSettings.Parameters.AddWithValue("@G14_Start", obj.Simulator_G14Start);
                userSettings.Parameters.AddWithValue("@G14_End", obj.Simulator_G14End);
                userSettings.Parameters.AddWithValue("@G14_BetAmount", obj.Simulator_G14BetAmount);
                userSettings.Parameters.AddWithValue("@G14_Include", obj.Simulator_G14Include);
                userSettings.Parameters.AddWithValue("@G15_Start", obj.Simulator_G15Start);
                userSettings.Parameters.AddWithValue("@G15_End", obj.Simulator_G15End);
                userSettings.Parameters.AddWithValue("@G15_BetAmount", obj.Simulator_G15BetAmount);
                userSettings.Parameters.AddWithValue("@G15_Include", obj.Simulator_G15Include);
                userSettings.Parameters.AddWithValue("@G16_Start", obj.Simulator_G16Start);
                userSettings.Parameters.AddWithValue("@G16_End", obj.Simulator_G16End);
                userSettings.Parameters.AddWithValue("@G16_BetAmount", obj.Simulator_G16BetAmount);
                userSettings.Parameters.AddWithValue("@G16_Include", obj.Simulator_G16Include);
                userSettings.Parameters.AddWithValue("@G17_Start", obj.Simulator_G17Start);
                userSettings.Parameters.AddWithValue("@G17_End", obj.Simulator_G17End);
                userSettings.Parameters.AddWithValue("@G17_BetAmount", obj.Simulator_G17BetAmount);
                userSettings.Parameters.AddWithValue("@G17_Include", obj.Simulator_G17Include);
                userSettings.Parameters.AddWithValue("@G18_Start", obj.Simulator_G18Start);
                userSettings.Parameters.AddWithValue("@G18_End", obj.Simulator_G18End);
                userSettings.Parameters.AddWithValue("@G18_BetAmount", obj.Simulator_G18BetAmount);
                userSettings.Parameters.AddWithValue("@G18_Include", obj.Simulator_G18Include);
                userSettings.Parameters.AddWithValue("@G19_Start", obj.Simulator_G19Start);
                userSettings.Parameters.AddWithValue("@G19_End", obj.Simulator_G19End);
                userSettings.Parameters.AddWithValue("@G19_BetAmount", obj.Simulator_G19BetAmount);
                userSettings.Parameters.AddWithValue("@G19_Include", obj.Simulator_G19Include);
                userSettings.Parameters.AddWithValue("@G20_Start", obj.Simulator_G20Start);
                userSettings.Parameters.AddWithValue("@G20_End", obj.Simulator_G20End);
                userSettings.Parameters.AddWithValue("@G20_BetAmount", obj.Simulator_G20BetAmount);
                userSettings.Parameters.AddWithValue("@G20_Include", obj.Simulator_G20Include);
                userSettings.Parameters.AddWithValue("@G21_Start", obj.Simulator_G21Start);
                userSettings.Parameters.AddWithValue("@G21_End", obj.Simulator_G21End);
                userSettings.Parameters.AddWithValue("@G21_BetAmount", obj.Simulator_G21BetAmount);
                userSettings.Parameters.AddWithValue("@G21_Include", obj.Simulator_G21Include);
                userSettings.Parameters.AddWithValue("@G22_Start", obj.Simulator_G22Start);
                userSettings.Parameters.AddWithValue("@G22_End", obj.Simulator_G22End);
                userSettings.Parameters.AddWithValue("@G22_BetAmount", obj.Simulator_G22BetAmount);
                userSettings.Parameters.AddWithValue("@G22_Include", obj.Simulator_G22Include);
                userSettings.Parameters.AddWithValue("@G23_Start", obj.Simulator_G23Start);
                userSettings.Parameters.AddWithValue("@G23_End", obj.Simulator_G23End);
                userSettings.Parameters.AddWithValue("@G23_BetAmount", obj.Simulator_G23BetAmount);
                userSettings.Parameters.AddWithValue("@G23_Include", obj.Simulator_G23Include);
                userSettings.Parameters.AddWithValue("@G24_Start", obj.Simulator_G24Start);
                userSettings.Parameters.AddWithValue("@G24_End", obj.Simulator_G24End);
                userSettings.Parameters.AddWithValue("@G24_BetAmount", obj.Simulator_G24BetAmount);
                userSettings.Parameters.AddWithValue("@G24_Include", obj.Simulator_G24Include);
                userSettings.Parameters.AddWithValue("@Handsperround", obj.Simulator_Handsperround);
                userSettings.Parameters.AddWithValue("@Tips_Per_Hour", obj.Simulator_Tips_Per_Hour);
                // The two words in the parameter name and the property name are in opposite order.
                // The procedure receives this value under the parameter name written here,
                // whatever the property is called.
                userSettings.Parameters.AddWithValue("@Expense_Income", obj.Simulator_Income_Expense);
                userSettings.Parameters.AddWithValue("@Max_Bet", obj.Simulator_Max_Bet);
                userSettings.Parameters.AddWithValue("@Display_To_Public", obj.Simulator_Disp_To_Public);
                // Three parallel sets of Rounds, Bet_Amount and Player_Id follow, distinguished by
                // the suffixes HL, HL2 and HL3. The three Range_Description parameters after them
                // come from three separate properties of obj, one each.
                userSettings.Parameters.AddWithValue("@Rounds_HL", obj.Simulator_Rounds_HL);
                userSettings.Parameters.AddWithValue("@Bet_Amount_HL", obj.Simulator_BetAmount_HL);
                userSettings.Parameters.AddWithValue("@Player_Id_HL", obj.Simulator_Player_Id_HL);
                userSettings.Parameters.AddWithValue("@Rounds_HL2", obj.Simulator_Rounds_HL2);
                userSettings.Parameters.AddWithValue("@Bet_Amount_HL2", obj.Simulator_BetAmount_HL2);
                userSettings.Parameters.AddWithValue("@Player_Id_HL2", obj.Simulator_Player_Id_HL2);
                userSettings.Parameters.AddWithValue("@Rounds_HL3", obj.Simulator_Rounds_HL3);
                userSettings.Parameters.AddWithValue("@Bet_Amount_HL3", obj.Simulator_BetAmount_HL3);
                userSettings.Parameters.AddWithValue("@Player_Id_HL3", obj.Simulator_Player_Id_HL3);
                userSettings.Parameters.AddWithValue("@Range_Description_1", obj.Simulator_Range_Description_1);
                userSettings.Parameters.AddWithValue("@Range_Description_2", obj.Simulator_Range_Description_2);
                userSettings.Parameters.AddWithValue("@Range_Description_3", obj.Simulator_Range_Description_3);
                userSettings.Parameters.AddWithValue("@BankRole_Per_Player", obj.Simulator_Trip_bankroll_per_player);
                userSettings.Parameters.AddWithValue("@Header_Unlimited", obj.Simulator_Header_unlimited);
                userSettings.Parameters.AddWithValue("@Strategy_Type", obj.Simulator_Strategy_Type);
                // Win1 to Win20, and then Lose1 to Lose20, are 40 separate scalar parameters, each
                // read from its own numbered property. A new numbered entry needs a matching
                // parameter declared in the procedure. Sending a name the procedure does not
                // declare makes SQL Server reject the whole call with a SqlException, so no row is
                // written.
                userSettings.Parameters.AddWithValue("@Win1", obj.Simulator_Win1);
                userSettings.Parameters.AddWithValue("@Win2", obj.Simulator_Win2);
                userSettings.Parameters.AddWithValue("@Win3", obj.Simulator_Win3);
                userSettings.Parameters.AddWithValue("@Win4", obj.Simulator_Win4);
                userSettings.Parameters.AddWithValue("@Win5", obj.Simulator_Win5);
                userSettings.Parameters.AddWithValue("@Win6", obj.Simulator_Win6);
                userSettings.Parameters.AddWithValue("@Win7", obj.Simulator_Win7);
                userSettings.Parameters.AddWithValue("@Win8", obj.Simulator_Win8);
                userSettings.Parameters.AddWithValue("@Win9", obj.Simulator_Win9);
                userSettings.Parameters.AddWithValue("@Win10", obj.Simulator_Win10);
                userSettings.Parameters.AddWithValue("@Win11", obj.Simulator_Win11);
                userSettings.Parameters.AddWithValue("@Win12", obj.Simulator_Win12);
                userSettings.Parameters.AddWithValue("@Win13", obj.Simulator_Win13);
                userSettings.Parameters.AddWithValue("@Win14", obj.Simulator_Win14);
                userSettings.Parameters.AddWithValue("@Win15", obj.Simulator_Win15);
                userSettings.Parameters.AddWithValue("@Win16", obj.Simulator_Win16);
                userSettings.Parameters.AddWithValue("@Win17", obj.Simulator_Win17);
                userSettings.Parameters.AddWithValue("@Win18", obj.Simulator_Win18);
                userSettings.Parameters.AddWithValue("@Win19", obj.Simulator_Win19);
                userSettings.Parameters.AddWithValue("@Win20", obj.Simulator_Win20);
                userSettings.Parameters.AddWithValue("@Lose1", obj.Simulator_Lose1);
                userSettings.Parameters.AddWithValue("@Lose2", obj.Simulator_Lose2);
                userSettings.Parameters.AddWithValue("@Lose3", obj.Simulator_Lose3);
                userSettings.Parameters.AddWithValue("@Lose4", obj.Simulator_Lose4);
                userSettings.Parameters.AddWithValue("@Lose5", obj.Simulator_Lose5);
                userSettings.Parameters.AddWithValue("@Lose6", obj.Simulator_Lose6);
                userSettings.Parameters.AddWithValue("@Lose7", obj.Simulator_Lose7);
                userSettings.Parameters.AddWithValue("@Lose8", obj.Simulator_Lose8);
                userSettings.Parameters.AddWithValue("@Lose9", obj.Simulator_Lose9);
                userSettings.Parameters.AddWithValue("@Lose10", obj.Simulator_Lose10);
                userSettings.Parameters.AddWithValue("@Lose11", obj.Simulator_Lose11);
                userSettings.Parameters.AddWithValue("@Lose12", obj.Simulator_Lose12);
                userSettings.Parameters.AddWithValue("@Lose13", obj.Simulator_Lose13);
                userSettings.Parameters.AddWithValue("@Lose14", obj.Simulator_Lose14);
                userSettings.Parameters.AddWithValue("@Lose15", obj.Simulator_Lose15);
                userSettings.Parameters.AddWithValue("@Lose16", obj.Simulator_Lose16);
                userSettings.Parameters.AddWithValue("@Lose17", obj.Simulator_Lose17);
                userSettings.Parameters.AddWithValue("@Lose18", obj.Simulator_Lose18);
                userSettings.Parameters.AddWithValue("@Lose19", obj.Simulator_Lose19);
                userSettings.Parameters.AddWithValue("@Lose20", obj.Simulator_Lose20);
                // These three values are bound to parameter names that do not all repeat the
                // property names. As everywhere in this method, the quoted names on the left are
                // what must match the procedure's declarations.
                userSettings.Parameters.AddWithValue("@ClearWinLose", obj.Simulator_ClearWinLoseStrike);
                userSettings.Parameters.AddWithValue("@Reset_AfterNoofWin", obj.Simulator_ResetAfterWin);
                userSettings.Parameters.AddWithValue("@Reset_AfterNoofLoss", obj.Simulator_ResetAfterLoss);
                // The parameter names in this run carry digit suffixes that are part of the name.
                // Each one must match a procedure parameter character for character, including
                // underscores and letter case as the server compares it. Otherwise SQL Server
                // rejects the call with a SqlException.
                userSettings.Parameters.AddWithValue("@ExtraHDoubleTC_8_5", obj.Simulator_ExtraHDoubleTC_8_5);
                // Unlike its neighbours, this parameter name keeps the Simulator_ prefix. Because
                // binding is by name, the prefix has to stay as written for the value to reach the
                // right procedure parameter.
                userSettings.Parameters.AddWithValue("@Simulator_NoDoubleTC_9_3", obj.Simulator_NoDoubleTC_9_3);
                userSettings.Parameters.AddWithValue("@ExtraSoftTC_A2plus_4", obj.Simulator_ExtraSoftTC_A2plus_4);
                userSettings.Parameters.AddWithValue("@ExtraHDoubleTC_8_6", obj.Simulator_ExtraHDoubleTC_8_6);
                userSettings.Parameters.AddWithValue("@NodoubleTC_9_4", obj.Simulator_NodoubleTC_9_4);
                userSettings.Parameters.AddWithValue("@ExtrasoftdoubleTC_Aplus3_4", obj.Simulator_ExtrasoftdoubleTC_Aplus3_4);
                userSettings.Parameters.AddWithValue("@ExtrasoftdoubleTC_9_2", obj.Simulator_ExtraHdoubleTC_9_2);
                userSettings.Parameters.AddWithValue("@NodoubleTC_10_8", obj.Simulator_NodoubleTC_10_8);
                userSettings.Parameters.AddWithValue("@ExtrasoftdoubleTC_Aplus7_2", obj.Simulator_ExtrasoftdoubleTC_Aplus7_2);
                userSettings.Parameters.AddWithValue("@ExtraHarddoubleTC_11_11", obj.Simulator_ExtraHarddoubleTC_11_11);
                userSettings.Parameters.AddWithValue("@NodoubleTC_10_9", obj.Simulator_NodoubleTC_10_9);
                userSettings.Parameters.AddWithValue("@ExtrasoftdoubleTC_Aplus8_5", obj.Simulator_ExtrasoftdoubleTC_Aplus8_5);
                userSettings.Parameters.AddWithValue("@NodoubleTC_11_10", obj.Simulator_NodoubleTC_11_10);
                userSettings.Parameters.AddWithValue("@ExtrasoftdoubleTC_Aplus8_6", obj.Simulator_ExtrasoftdoubleTC_Aplus8_6);
                userSettings.Parameters.AddWithValue("@NodoubleTC_11_11", obj.Simulator_NodoubleTC_11_11);
                userSettings.Parameters.AddWithValue("@NoSplitTC_2_2_2", obj.Simulator_NoSplitTC_2_2_2);
                userSettings.Parameters.AddWithValue("@ExtraSplitTC_22_2", obj.Simulator_ExtraSplitTC_22_2);
                userSettings.Parameters.AddWithValue("@NosurrenderTC_15_10", obj.Simulator_NosurrenderTC_15_10);
                userSettings.Parameters.AddWithValue("@NoSplitTC_2_2_3", obj.Simulator_NoSplitTC_2_2_3);
                userSettings.Parameters.AddWithValue("@ExtraSplitTC_33_8", obj.Simulator_ExtraSplitTC_33_8);
                userSettings.Parameters.AddWithValue("@NosurrenderTC_15_11", obj.Simulator_NosurrenderTC_15_11);
                userSettings.Parameters.AddWithValue("@NoSplitTC_3_3_2", obj.Simulator_NoSplitTC_3_3_2);
                userSettings.Parameters.AddWithValue("@ExtraSplitTC_44_4", obj.Simulator_ExtraSplitTC_44_4);
                userSettings.Parameters.AddWithValue("@NosurrenderTC_16_9", obj.Simulator_NosurrenderTC_16_9);
                userSettings.Parameters.AddWithValue("@NoSplitTC_3_3_3", obj.Simulator_NoSplitTC_3_3_3);
                userSettings.Parameters.AddWithValue("@ExtraSplitTC_99_7", obj.Simulator_ExtraSplitTC_99_7);
                userSettings.Parameters.AddWithValue("@NosurrenderTC_16_10", obj.Simulator_NosurrenderTC_16_10);
                userSettings.Parameters.AddWithValue("@NoSplitTC_6_6_2", obj.Simulator_NoSplitTC_6_6_2);
                userSettings.Parameters.AddWithValue("@ExtraSplitTC_10_10_10", obj.Simulator_ExtraSplitTC_10_10_10);
                userSettings.Parameters.AddWithValue("@NosurrenderTC_16_11", obj.Simulator_NosurrenderTC_16_11);
                userSettings.Parameters.AddWithValue("@NoSplitTC_6_6_3", obj.Simulator_NoSplitTC_6_6_3);
                userSettings.Parameters.AddWithValue("@ExtraSurrenderTC_14_10", obj.Simulator_ExtraSurrenderTC_14_10);
                userSettings.Parameters.AddWithValue("@ExtraStayTC_12_2", obj.Simulator_ExtraStayTC_12_2);
                userSettings.Parameters.AddWithValue("@ExtraSurrenderTC_14_11", obj.Simulator_ExtraSurrenderTC_14_11);
                userSettings.Parameters.AddWithValue("@ExtraStayTC_12_3", obj.Simulator_ExtraStayTC_12_3);
                userSettings.Parameters.AddWithValue("@ExtraSurrenderTC_15_8", obj.Simulator_ExtraSurrenderTC_15_8);
                userSettings.Parameters.AddWithValue("@ExtraStayTC_12_4", obj.Simulator_ExtraStayTC_12_4);
                userSettings.Parameters.AddWithValue("@ExtraSurrenderTC_16_9", obj.Simulator_ExtraSurrenderTC_16_9);
                userSettings.Parameters.AddWithValue("@ExtraStayTC_13_2", obj.Simulator_ExtraStayTC_13_2);
                userSettings.Parameters.AddWithValue("@ExtraSplitTC_13_3", obj.Simulator_ExtraSplitTC_13_3);
                userSettings.Parameters.AddWithValue("@ExtraSplitTC_13_4", obj.Simulator_ExtraSplitTC_13_4);
                userSettings.Parameters.AddWithValue("@ExtraSplitTC_14_10", obj.Simulator_ExtraSplitTC_14_10);
                userSettings.Parameters.AddWithValue("@ExtraSplitTC_15_8", obj.Simulator_ExtraSplitTC_15_8);
                userSettings.Parameters.AddWithValue("@ExtraSplitTC_15_9", obj.Simulator_ExtraSplitTC_15_9);
                // From here to @Simulator_ExtraSplitTC_16_11, the parameter names include the
                // Simulator_ prefix, while the ExtraSplitTC names just above do not. Both forms
                // are sent exactly as written, so each must stay as the procedure names it.
                userSettings.Parameters.AddWithValue("@Simulator_ExtraSplitTC_15_10", obj.Simulator_ExtraSplitTC_15_10);
                userSettings.Parameters.AddWithValue("@Simulator_ExtraSplitTC_15_11", obj.Simulator_ExtraSplitTC_15_11);
                userSettings.Parameters.AddWithValue("@Simulator_ExtraSplitTC_16_8", obj.Simulator_ExtraSplitTC_16_8);
                userSettings.Parameters.AddWithValue("@Simulator_ExtraSplitTC_16_9", obj.Simulator_ExtraSplitTC_16_9);
                userSettings.Parameters.AddWithValue("@Simulator_ExtraSplitTC_16_10", obj.Simulator_ExtraSplitTC_16_10);
                userSettings.Parameters.AddWithValue("@Simulator_ExtraSplitTC_16_11", obj.Simulator_ExtraSplitTC_16_11);
                // @Variation is a single value from obj. The twenty Forcecard parameters after it
                // are read from properties named Forcecard_1 to Forcecard_20, which, unlike most
                // properties used here, have no Simulator_ prefix.
                userSettings.Parameters.AddWithValue("@Variation", obj.Simulator_Variation);
                userSettings.Parameters.AddWithValue("@Forcecard_1", obj.Forcecard_1);
                userSettings.Parameters.AddWithValue("@Forcecard_2", obj.Forcecard_2);
                userSettings.Parameters.AddWithValue("@Forcecard_3", obj.Forcecard_3);
                userSettings.Parameters.AddWithValue("@Forcecard_4", obj.Forcecard_4);
                userSettings.Parameters.AddWithValue("@Forcecard_5", obj.Forcecard_5);
                userSettings.Parameters.AddWithValue("@Forcecard_6", obj.Forcecard_6);
                userSettings.Parameters.AddWithValue("@Forcecard_7", obj.Forcecard_7);
                userSettings.Parameters.AddWithValue("@Forcecard_8", obj.Forcecard_8);
                userSettings.Parameters.AddWithValue("@Forcecard_9", obj.Forcecard_9);
                userSettings.Parameters.AddWithValue("@Forcecard_10", obj.Forcecard_10);
                userSettings.Parameters.AddWithValue("@Forcecard_11", obj.Forcecard_11);
                userSettings.Parameters.AddWithValue("@Forcecard_12", obj.Forcecard_12);
                userSettings.Parameters.AddWithValue("@Forcecard_13", obj.Forcecard_13);
                userSettings.Parameters.AddWithValue("@Forcecard_14", obj.Forcecard_14);
                userSettings.Parameters.AddWithValue("@Forcecard_15", obj.Forcecard_15);
                userSettings.Parameters.AddWithValue("@Forcecard_16", obj.Forcecard_16);
                userSettings.Parameters.AddWithValue("@Forcecard_17", obj.Forcecard_17);
                userSettings.Parameters.AddWithValue("@Forcecard_18", obj.Forcecard_18);
                userSettings.Parameters.AddWithValue("@Forcecard_19", obj.Forcecard_19);
                userSettings.Parameters.AddWithValue("@Forcecard_20", obj.Forcecard_20);
                // This is a separate parameter from @Card_Counting_Id added earlier, and it is
                // read from a separate property of obj. Both are sent on every call.
                userSettings.Parameters.AddWithValue("@Counting_Method_Id", obj.Simulator_Counting_Method_Id);
                // The mode is a literal, so every call through this method asks the procedure for
                // the same operation, whatever obj contains. After this line the command holds 264
                // parameters, from @Settings_ID through @ModeType, well under SQL Server's limit
                // of 2100 parameters per request.
                userSettings.Parameters.AddWithValue("@ModeType", "I");
                // With StoredProcedure, SqlClient calls the named procedure and passes each
                // parameter to it as an argument. With the default Text type, the name would run
                // as a plain batch, and the parameters would only be declared variables of that
                // batch, not arguments to the procedure. No CommandTimeout is set, so the
                // SqlCommand default of 30 seconds applies.
                userSettings.CommandType = CommandType.StoredProcedure;
                // A command may be given a closed connection; it only has to be open when
                // ExecuteNonQuery runs. That is why Open comes after this assignment and before
                // execution.
                userSettings.Connection = con;
                // If con is already open, Open throws InvalidOperationException. That exception
                // reaches the caller like any other, and finally then closes con.
                con.Open();
                // The procedure runs as one round trip. An error it raises at severity 11 or
                // above, or a timeout, surfaces here as a SqlException. ExecuteNonQuery returns a
                // count of affected rows, but that count is not used, so completing without an
                // exception is the only outcome the caller sees.
                userSettings.ExecuteNonQuery();
            }
            catch
            {
                // The bare throw rethrows the same exception object with its original stack trace,
                // and finally still runs before the exception leaves the method.
                throw;
            }
            finally
            {
                // Close runs on every path: after success, after a failed Open and after a failed
                // execution. Closing a SqlConnection that is already closed does not throw. With
                // connection pooling on, Close hands the underlying connection back to the pool
                // rather than ending it, and it leaves con closed so a later call can open it
                // again.
                con.Close();
            }
        }
    }
}
