/*
 * Sends one user-settings record to the database and reads three lookup tables back, each through
 * its own stored procedure on the class-level connection con. Strategy_UpdateForUserSettings
 * copies more than two hundred StrategyObject properties into named parameters, adds fixed values
 * for the mode, the strategy type and three null ids, and runs the procedure without reading any
 * result. The three fetch methods each build a new DataTable, store it in the shared dt field,
 * fill it and return it. Every method opens con itself and closes it in finally, so con has to be
 * closed when a method is entered, since opening an already open SqlConnection throws.
 */
using System;
using DataLayer;
using System.Data;
using System.Data.SqlClient;

namespace BusinessLayer
{
    public partial class StrategyLogic : IStrategyLogic
    {

        /// <summary>
        /// Update for user Settings
        /// </summary>
        public void Strategy_UpdateForUserSettings(StrategyObject obj)
        {
            
            // The try covers building, connecting and executing; the finally after it closes con
            // whether the call succeeds or throws, so the next method can open it again.
            try
            {
                // A new command is built on every call and gets its connection only at the end,
                // just before execution.
                SqlCommand com = new SqlCommand();
                // The name is run as a stored procedure only because CommandType is set to
                // StoredProcedure further down. With the default Text type the parameters would
                // not be bound to the procedure as its arguments.
                com.CommandText = "SP_Blackjack_Simulator_UserSettings_IUD";
                // AddWithValue binds by parameter name, not position, so the order of these calls
                // does not matter. Each string must match a parameter the procedure declares, and
                // the SqlDbType is inferred from the runtime type of each property value.
                com.Parameters.AddWithValue("@Settings_ID", obj.Simulator_SettingId);
                com.Parameters.AddWithValue("@Rounds", obj.Simulator_Rounds);
                com.Parameters.AddWithValue("@Bet_Amount", obj.Simulator_BetAmount);
                com.Parameters.AddWithValue("@Comments_First", obj.Simulator_CommentFirst);
                com.Parameters.AddWithValue("@Comments_Second", obj.Simulator_CommentSecond);

                // The hand-action options are passed exactly as read from obj. This method checks
                // no range and no null on them or on any later value.
                com.Parameters.AddWithValue("@Split", obj.Simulator_Split);
                com.Parameters.AddWithValue("@Double_Hard", obj.Simulator_DoubleHard);
                com.Parameters.AddWithValue("@Hit", obj.Simulator_Hit);
                com.Parameters.AddWithValue("@Double_Hit_Soft", obj.Simulator_DoubleHitSoft);
                com.Parameters.AddWithValue("@Surrender", obj.Simulator_Surrender);
                com.Parameters.AddWithValue("@Display_Details_ID", obj.Simulator_DisplayDetails);
                com.Parameters.AddWithValue("@Decks_Id", obj.Simulator_DecksID);

                // Table-rule ids follow, again copied unchanged. If one of these properties is a
                // C# null, its parameter is not sent at all, and the procedure then uses its
                // default or fails.
                com.Parameters.AddWithValue("@Penetration_Id", obj.Simulator_Penetration_Id);
                com.Parameters.AddWithValue("@Max_Split", obj.Simulator_Max_Split);
                com.Parameters.AddWithValue("@Split_Aces", obj.Simulator_Split_Aces);
                com.Parameters.AddWithValue("@DoubleAfter_Id", obj.Simulator_DoubleAfter_Id);
                com.Parameters.AddWithValue("@Blackjack_PayID", obj.Simulator_Blackjack_PayID);
                com.Parameters.AddWithValue("@Show_ShuffleID", obj.Simulator_Show_ShuffleID);
                com.Parameters.AddWithValue("@Surrender_Id", obj.Simulator_Surrender_Id);
                com.Parameters.AddWithValue("@Dlr_Hit_Id", obj.Simulator_Dlr_Hit_Id);
                com.Parameters.AddWithValue("@Even_Money_ID", obj.Simulator_Even_Money_ID);
                com.Parameters.AddWithValue("@Insurance_Id", obj.Simulator_Insurance_Id);
                com.Parameters.AddWithValue("@Game_StyleID", obj.Simulator_Game_StyleID);
                // Player_Id is the only player field in this block; the HL, HL2 and HL3 player ids
                // are sent separately further down.
                com.Parameters.AddWithValue("@Player_Id", obj.Simulator_Player_Id); 
                // DBNull.Value is needed here rather than null. A parameter whose Value is null is
                // left out of the call, whereas DBNull.Value sends SQL NULL. These three ids are
                // NULL on every call, whatever obj holds.
                com.Parameters.AddWithValue("@UserId",DBNull.Value);
                com.Parameters.AddWithValue("@UserName",DBNull.Value);
                com.Parameters.AddWithValue("@Simulator_Id",DBNull.Value);

                // Twenty-four groups G1 to G24 follow, each sending four values: Start, End,
                // BetAmount and Include. For example, group 3 maps Simulator_G3Start,
                // Simulator_G3End, Simulator_G3BetAmount and Simulator_G3Include to @G3_Start,
                // @G3_End, @G3_BetAmount and @G3_Include. A new group needs four properties, four
                // lines here and four procedure parameters.
                com.Parameters.AddWithValue("@G1_Start", obj.Simulator_G1Start);
                com.Parameters.AddWithValue("@G1_End", obj.Simulator_G1End);
                com.Parameters.AddWithValue("@G1_BetAmount", obj.Simulator_G1BetAmount);
                com.Parameters.AddWithValue("@G1_Include", obj.Simulator_G1Include);

                com.Parameters.AddWithValue("@G2_Start", obj.Simulator_G2Start);
                com.Parameters.AddWithValue("@G2_End", obj.Simulator_G2End);
                com.Parameters.AddWithValue("@G2_BetAmount", obj.Simulator_G2BetAmount);
                com.Parameters.AddWithValue("@G2_Include", obj.Simulator_G2Include);

                com.Parameters.AddWithValue("@G3_Start", obj.Simulator_G3Start);
                com.Parameters.AddWithValue("@G3_End", obj.Simulator_G3End);
                com.Parameters.AddWithValue("@G3_BetAmount", obj.Simulator_G3BetAmount);
                com.Parameters.AddWithValue("@G3_Include", obj.Simulator_G3Include);

                com.Parameters.AddWithValue("@G4_Start", obj.Simulator_G4Start);
                com.Parameters.AddWithValue("@G4_End", obj.Simulator_G4End);
                com.Parameters.AddWithValue("@G4_BetAmount", obj.Simulator_G4BetAmount);
                com.Parameters.AddWithValue("@G4_Include", obj.Simulator_G4Include);

                com.Parameters.AddWithValue("@G5_Start", obj.Simulator_G5Start);
                com.Parameters.AddWithValue("@G5_End", obj.Simulator_G5End);
                com.Parameters.AddWithValue("@G5_BetAmount", obj.Simulator_G5BetAmount);
                com.Parameters.AddWithValue("@G5_Include", obj.Simulator_G5Include);

                com.Parameters.AddWithValue("@G6_Start", obj.Simulator_G6Start);
                com.Parameters.AddWithValue("@G6_End", obj.Simulator_G6End);
                com.Parameters.AddWithValue("@G6_BetAmount", obj.Simulator_G6BetAmount);
                com.Parameters.AddWithValue("@G6_Include", obj.Simulator_G6Include);

                com.Parameters.AddWithValue("@G7_Start", obj.Simulator_G7Start);
                com.Parameters.AddWithValue("@G7_End", obj.Simulator_G7End);
                com.Parameters.AddWithValue("@G7_BetAmount", obj.Simulator_G7BetAmount);
                com.Parameters.AddWithValue("@G7_Include", obj.Simulator_G7Include);

                com.Parameters.AddWithValue("@G8_Start", obj.Simulator_G8Start);
                com.Parameters.AddWithValue("@G8_End", obj.Simulator_G8End);
                com.Parameters.AddWithValue("@G8_BetAmount", obj.Simulator_G8BetAmount);
                com.Parameters.AddWithValue("@G8_Include", obj.Simulator_G8Include);

                com.Parameters.AddWithValue("@G9_Start", obj.Simulator_G9Start);
                com.Parameters.AddWithValue("@G9_End", obj.Simulator_G9End);
                com.Parameters.AddWithValue("@G9_BetAmount", obj.Simulator_G9BetAmount);
                com.Parameters.AddWithValue("@G9_Include", obj.Simulator_G9Include);

                com.Parameters.AddWithValue("@G10_Start", obj.Simulator_G10Start);
                com.Parameters.AddWithValue("@G10_End", obj.Simulator_G10End);
                com.Parameters.AddWithValue("@G10_BetAmount", obj.Simulator_G10BetAmount);
                com.Parameters.AddWithValue("@G10_Include", obj.Simulator_G10Include);

                com.Parameters.AddWithValue("@G11_Start", obj.Simulator_G11Start);
                com.Parameters.AddWithValue("@G11_End", obj.Simulator_G11End);
                com.Parameters.AddWithValue("@G11_BetAmount", obj.Simulator_G11BetAmount);
                com.Parameters.AddWithValue("@G11_Include", obj.Simulator_G11Include);
                
                // Group 12 follows the same four-value pattern as every other group.
                com.Parameters.AddWithValue("@G12_Start", obj.Simulator_G12Start);
                com.Parameters.AddWithValue("@G12_End", obj.Simulator_G12End);
                com.Parameters.AddWithValue("@G12_BetAmount", obj.Simulator_G12BetAmount);
                com.Parameters.AddWithValue("@G12_Include", obj.Simulator_G12Include);

                com.Parameters.AddWithValue("@G13_Start", obj.Simulator_G13Start);
                com.Parameters.AddWithValue("@G13_End", obj.Simulator_G13End);
                com.Parameters.AddWithValue("@G13_BetAmount", obj.Simulator_G13BetAmount);
                com.Parameters.AddWithValue("@G13_Include", obj.Simulator_G13Include);

                com.Parameters.AddWithValue("@G14_Start", obj.Simulator_G14Start);
                com.Parameters.AddWithValue("@G14_End", obj.Simulator_G14End);
                com.Parameters.AddWithValue("@G14_BetAmount", obj.Simulator_G14BetAmount);
                com.Parameters.AddWithValue("@G14_Include", obj.Simulator_G14Include);

                com.Parameters.AddWithValue("@G15_Start", obj.Simulator_G15Start);
                com.Parameters.AddWithValue("@G15_End", obj.Simulator_G15End);
                com.Parameters.AddWithValue("@G15_BetAmount", obj.Simulator_G15BetAmount);
                com.Parameters.AddWithValue("@G15_Include", obj.Simulator_G15Include);

                com.Parameters.AddWithValue("@G16_Start", obj.Simulator_G16Start);
                com.Parameters.AddWithValue("@G16_End", obj.Simulator_G16End);
                com.Parameters.AddWithValue("@G16_BetAmount", obj.Simulator_G16BetAmount);
                com.Parameters.AddWithValue("@G16_Include", obj.Simulator_G16Include);

                com.Parameters.AddWithValue("@G17_Start", obj.Simulator_G17Start);
                com.Parameters.AddWithValue("@G17_End", obj.Simulator_G17End);
                com.Parameters.AddWithValue("@G17_BetAmount", obj.Simulator_G17BetAmount);
                com.Parameters.AddWithValue("@G17_Include", obj.Simulator_G17Include);

                com.Parameters.AddWithValue("@G18_Start", obj.Simulator_G18Start);
                com.Parameters.AddWithValue("@G18_End", obj.Simulator_G18End);
                com.Parameters.AddWithValue("@G18_BetAmount", obj.Simulator_G18BetAmount);
                com.Parameters.AddWithValue("@G18_Include", obj.Simulator_G18Include);

                com.Parameters.AddWithValue("@G19_Start", obj.Simulator_G19Start);
                com.Parameters.AddWithValue("@G19_End", obj.Simulator_G19End);
                com.Parameters.AddWithValue("@G19_BetAmount", obj.Simulator_G19BetAmount);
                com.Parameters.AddWithValue("@G19_Include", obj.Simulator_G19Include);

                com.Parameters.AddWithValue("@G20_Start", obj.Simulator_G20Start);
                com.Parameters.AddWithValue("@G20_End", obj.Simulator_G20End);
                com.Parameters.AddWithValue("@G20_BetAmount", obj.Simulator_G20BetAmount);
                com.Parameters.AddWithValue("@G20_Include", obj.Simulator_G20Include);

                com.Parameters.AddWithValue("@G21_Start", obj.Simulator_G21Start);
                com.Parameters.AddWithValue("@G21_End", obj.Simulator_G21End);
                com.Parameters.AddWithValue("@G21_BetAmount", obj.Simulator_G21BetAmount);
                com.Parameters.AddWithValue("@G21_Include", obj.Simulator_G21Include);

                com.Parameters.AddWithValue("@G22_Start", obj.Simulator_G22Start);
                com.Parameters.AddWithValue("@G22_End", obj.Simulator_G22End);
                com.Parameters.AddWithValue("@G22_BetAmount", obj.Simulator_G22BetAmount);
                com.Parameters.AddWithValue("@G22_Include", obj.Simulator_G22Include);

                com.Parameters.AddWithValue("@G23_Start", obj.Simulator_G23Start);
                com.Parameters.AddWithValue("@G23_End", obj.Simulator_G23End);
                com.Parameters.AddWithValue("@G23_BetAmount", obj.Simulator_G23BetAmount);
                com.Parameters.AddWithValue("@G23_Include", obj.Simulator_G23Include);

                com.Parameters.AddWithValue("@G24_Start", obj.Simulator_G24Start);
                com.Parameters.AddWithValue("@G24_End", obj.Simulator_G24End);
                com.Parameters.AddWithValue("@G24_BetAmount", obj.Simulator_G24BetAmount);
                // G24 is the last group sent; no G25 parameters exist in this call.
                com.Parameters.AddWithValue("@G24_Include", obj.Simulator_G24Include);

                // Per-round and per-hour figures, the counting choice and the option text are
                // copied from obj one to one.
                com.Parameters.AddWithValue("@HandsPerRound", obj.Simulator_Handsperround);
                com.Parameters.AddWithValue("@Tips_Per_Hour", obj.Simulator_Tips_Per_Hour);
                com.Parameters.AddWithValue("@Expense_Income", obj.Simulator_Income_Expense);
                com.Parameters.AddWithValue("@Card_Counting_Id", obj.Simulator_CardCountingId);
                com.Parameters.AddWithValue("@TrueCountShuffle", obj.Simulator_TrueCountShuffle);
                com.Parameters.AddWithValue("@Option_Text", obj.Simulator_OptionText);
                com.Parameters.AddWithValue("@Admin_OptionId", obj.Simulator_Admin_OptionId);
                com.Parameters.AddWithValue("@Double_On2Cards", obj.Simulator_DoubleOnTwoCards);
                com.Parameters.AddWithValue("@Max_Bet", obj.Simulator_Max_Bet);

                // Three more round, bet and player sets follow, suffixed HL, HL2 and HL3, each
                // with the same three fields. Keep the suffix on parameter and property matched
                // when editing them.
                com.Parameters.AddWithValue("@Display_To_Public", obj.Simulator_Disp_To_Public);
                com.Parameters.AddWithValue("@Rounds_HL", obj.Simulator_Rounds_HL);
                com.Parameters.AddWithValue("@Bet_Amount_HL", obj.Simulator_BetAmount_HL);
                com.Parameters.AddWithValue("@Player_Id_HL", obj.Simulator_Player_Id_HL);

                com.Parameters.AddWithValue("@Rounds_HL2", obj.Simulator_Rounds_HL2);
                com.Parameters.AddWithValue("@Bet_Amount_HL2", obj.Simulator_BetAmount_HL2);
                com.Parameters.AddWithValue("@Player_Id_HL2", obj.Simulator_Player_Id_HL2);

                com.Parameters.AddWithValue("@Rounds_HL3", obj.Simulator_Rounds_HL3);
                com.Parameters.AddWithValue("@Bet_Amount_HL3", obj.Simulator_BetAmount_HL3);
                com.Parameters.AddWithValue("@Player_Id_HL3", obj.Simulator_Player_Id_HL3);

                com.Parameters.AddWithValue("@Range_Description_1", obj.Simulator_Range_Description_1);
                com.Parameters.AddWithValue("@Range_Description_2", obj.Simulator_Range_Description_2);
                com.Parameters.AddWithValue("@Range_Description_3", obj.Simulator_Range_Description_3);

                // The parameter spelling BankRole_Per_Player differs from the property name
                // Simulator_Trip_bankroll_per_player. Only the quoted string has to match the
                // procedure.
                com.Parameters.AddWithValue("@BankRole_Per_Player", obj.Simulator_Trip_bankroll_per_player);
                com.Parameters.AddWithValue("@Header_Unlimited", obj.Simulator_Header_unlimited);
                // Strategy_Type is a fixed literal, not taken from obj. A boxed int makes
                // AddWithValue infer SqlDbType.Int.
                com.Parameters.AddWithValue("@Strategy_Type", 9999);

                // Win1 to Win20 map one to one to properties of the same number; Lose1 to Lose20
                // below mirror them.
                com.Parameters.AddWithValue("@Win1", obj.Simulator_Win1);
                com.Parameters.AddWithValue("@Win2", obj.Simulator_Win2);
                com.Parameters.AddWithValue("@Win3", obj.Simulator_Win3);
                com.Parameters.AddWithValue("@Win4", obj.Simulator_Win4);
                com.Parameters.AddWithValue("@Win5", obj.Simulator_Win5);
                com.Parameters.AddWithValue("@Win6", obj.Simulator_Win6);
                com.Parameters.AddWithValue("@Win7", obj.Simulator_Win7);
                com.Parameters.AddWithValue("@Win8", obj.Simulator_Win8);
                com.Parameters.AddWithValue("@Win9", obj.Simulator_Win9);
                com.Parameters.AddWithValue("@Win10", obj.Simulator_Win10);
                com.Parameters.AddWithValue("@Win11", obj.Simulator_Win11);
                com.Parameters.AddWithValue("@Win12", obj.Simulator_Win12);
                com.Parameters.AddWithValue("@Win13", obj.Simulator_Win13);
                com.Parameters.AddWithValue("@Win14", obj.Simulator_Win14);
                com.Parameters.AddWithValue("@Win15", obj.Simulator_Win15);
                com.Parameters.AddWithValue("@Win16", obj.Simulator_Win16);
                com.Parameters.AddWithValue("@Win17", obj.Simulator_Win17);
                com.Parameters.AddWithValue("@Win18", obj.Simulator_Win18);
                com.Parameters.AddWithValue("@Win19", obj.Simulator_Win19);
                com.Parameters.AddWithValue("@Win20", obj.Simulator_Win20);


                // Lose1 to Lose20 use the same numbering as the Win block, twenty values each.
                com.Parameters.AddWithValue("@Lose1", obj.Simulator_Lose1);
                com.Parameters.AddWithValue("@Lose2", obj.Simulator_Lose2);
                com.Parameters.AddWithValue("@Lose3", obj.Simulator_Lose3);
                com.Parameters.AddWithValue("@Lose4", obj.Simulator_Lose4);
                com.Parameters.AddWithValue("@Lose5", obj.Simulator_Lose5);
                com.Parameters.AddWithValue("@Lose6", obj.Simulator_Lose6);
                com.Parameters.AddWithValue("@Lose7", obj.Simulator_Lose7);
                com.Parameters.AddWithValue("@Lose8", obj.Simulator_Lose8);
                com.Parameters.AddWithValue("@Lose9", obj.Simulator_Lose9);
                com.Parameters.AddWithValue("@Lose10", obj.Simulator_Lose10);
                com.Parameters.AddWithValue("@Lose11", obj.Simulator_Lose11);
                com.Parameters.AddWithValue("@Lose12", obj.Simulator_Lose12);
                com.Parameters.AddWithValue("@Lose13", obj.Simulator_Lose13);
                com.Parameters.AddWithValue("@Lose14", obj.Simulator_Lose14);
                com.Parameters.AddWithValue("@Lose15", obj.Simulator_Lose15);
                com.Parameters.AddWithValue("@Lose16", obj.Simulator_Lose16);
                com.Parameters.AddWithValue("@Lose17", obj.Simulator_Lose17);
                com.Parameters.AddWithValue("@Lose18", obj.Simulator_Lose18);
                com.Parameters.AddWithValue("@Lose19", obj.Simulator_Lose19);
                com.Parameters.AddWithValue("@Lose20", obj.Simulator_Lose20);
                // Three further flags close the win and lose section, copied straight from obj
                // like the rest.
                com.Parameters.AddWithValue("@ClearWinLose", obj.Simulator_ClearWinLoseStrike);
                com.Parameters.AddWithValue("@Reset_AfterNoofWin", obj.Simulator_ResetAfterWin);
                com.Parameters.AddWithValue("@Reset_AfterNoofLoss", obj.Simulator_ResetAfterLoss);


                // The TC options below mix parameter prefixes. Some strings begin with Simulator_
                // and some do not. The procedure sees only the quoted string, so each must be kept
                // exactly as the procedure declares it, whatever the property is called.
                com.Parameters.AddWithValue("@ExtraHDoubleTC_8_5", obj.Simulator_ExtraHDoubleTC_8_5);
                // Unlike its neighbours, this parameter string keeps the Simulator_ prefix.
                com.Parameters.AddWithValue("@Simulator_NoDoubleTC_9_3", obj.Simulator_NoDoubleTC_9_3);
                com.Parameters.AddWithValue("@ExtraSoftTC_A2plus_4", obj.Simulator_ExtraSoftTC_A2plus_4);
                com.Parameters.AddWithValue("@ExtraHDoubleTC_8_6", obj.Simulator_ExtraHDoubleTC_8_6);
                com.Parameters.AddWithValue("@NodoubleTC_9_4", obj.Simulator_NodoubleTC_9_4);
                com.Parameters.AddWithValue("@ExtrasoftdoubleTC_Aplus3_4", obj.Simulator_ExtrasoftdoubleTC_Aplus3_4);
                // The parameter string and the property name use different words here. The value
                // bound to @ExtrasoftdoubleTC_9_2 comes from Simulator_ExtraHdoubleTC_9_2.
                com.Parameters.AddWithValue("@ExtrasoftdoubleTC_9_2", obj.Simulator_ExtraHdoubleTC_9_2);
                com.Parameters.AddWithValue("@NodoubleTC_10_8", obj.Simulator_NodoubleTC_10_8);
                com.Parameters.AddWithValue("@ExtrasoftdoubleTC_Aplus7_2", obj.Simulator_ExtrasoftdoubleTC_Aplus7_2);
                com.Parameters.AddWithValue("@ExtraHarddoubleTC_11_11", obj.Simulator_ExtraHarddoubleTC_11_11);
                com.Parameters.AddWithValue("@NodoubleTC_10_9", obj.Simulator_NodoubleTC_10_9);
                com.Parameters.AddWithValue("@ExtrasoftdoubleTC_Aplus8_5", obj.Simulator_ExtrasoftdoubleTC_Aplus8_5);
                com.Parameters.AddWithValue("@NodoubleTC_11_10", obj.Simulator_NodoubleTC_11_10);
                com.Parameters.AddWithValue("@ExtrasoftdoubleTC_Aplus8_6", obj.Simulator_ExtrasoftdoubleTC_Aplus8_6);
                com.Parameters.AddWithValue("@NodoubleTC_11_11", obj.Simulator_NodoubleTC_11_11);
                com.Parameters.AddWithValue("@NoSplitTC_2_2_2", obj.Simulator_NoSplitTC_2_2_2);
                com.Parameters.AddWithValue("@ExtraSplitTC_22_2", obj.Simulator_ExtraSplitTC_22_2);
                com.Parameters.AddWithValue("@NosurrenderTC_15_10", obj.Simulator_NosurrenderTC_15_10);
                com.Parameters.AddWithValue("@NoSplitTC_2_2_3", obj.Simulator_NoSplitTC_2_2_3);
                com.Parameters.AddWithValue("@ExtraSplitTC_33_8", obj.Simulator_ExtraSplitTC_33_8);
                com.Parameters.AddWithValue("@NosurrenderTC_15_11", obj.Simulator_NosurrenderTC_15_11);
                com.Parameters.AddWithValue("@NoSplitTC_3_3_2", obj.Simulator_NoSplitTC_3_3_2);
                com.Parameters.AddWithValue("@ExtraSplitTC_44_4", obj.Simulator_ExtraSplitTC_44_4);
                com.Parameters.AddWithValue("@NosurrenderTC_16_9", obj.Simulator_NosurrenderTC_16_9);
                com.Parameters.AddWithValue("@NoSplitTC_3_3_3", obj.Simulator_NoSplitTC_3_3_3);
                com.Parameters.AddWithValue("@ExtraSplitTC_99_7", obj.Simulator_ExtraSplitTC_99_7);
                com.Parameters.AddWithValue("@NosurrenderTC_16_10", obj.Simulator_NosurrenderTC_16_10);
                com.Parameters.AddWithValue("@NoSplitTC_6_6_2", obj.Simulator_NoSplitTC_6_6_2);
                com.Parameters.AddWithValue("@ExtraSplitTC_10_10_10", obj.Simulator_ExtraSplitTC_10_10_10);
                com.Parameters.AddWithValue("@NosurrenderTC_16_11", obj.Simulator_NosurrenderTC_16_11);
                com.Parameters.AddWithValue("@NoSplitTC_6_6_3", obj.Simulator_NoSplitTC_6_6_3);
                com.Parameters.AddWithValue("@ExtraSurrenderTC_14_10", obj.Simulator_ExtraSurrenderTC_14_10);
                com.Parameters.AddWithValue("@ExtraStayTC_12_2", obj.Simulator_ExtraStayTC_12_2);
                com.Parameters.AddWithValue("@ExtraSurrenderTC_14_11", obj.Simulator_ExtraSurrenderTC_14_11);
                com.Parameters.AddWithValue("@ExtraStayTC_12_3", obj.Simulator_ExtraStayTC_12_3);
                com.Parameters.AddWithValue("@ExtraSurrenderTC_15_8", obj.Simulator_ExtraSurrenderTC_15_8);
                com.Parameters.AddWithValue("@ExtraStayTC_12_4", obj.Simulator_ExtraStayTC_12_4);
                com.Parameters.AddWithValue("@ExtraSurrenderTC_16_9", obj.Simulator_ExtraSurrenderTC_16_9);
                com.Parameters.AddWithValue("@ExtraStayTC_13_2", obj.Simulator_ExtraStayTC_13_2);
                // From here the split options at 13_3 to 15_9 drop the Simulator_ prefix, while
                // those from 15_10 on keep it.
                com.Parameters.AddWithValue("@ExtraSplitTC_13_3", obj.Simulator_ExtraSplitTC_13_3);
                com.Parameters.AddWithValue("@ExtraSplitTC_13_4", obj.Simulator_ExtraSplitTC_13_4);
                com.Parameters.AddWithValue("@ExtraSplitTC_14_10", obj.Simulator_ExtraSplitTC_14_10);
                com.Parameters.AddWithValue("@ExtraSplitTC_15_8", obj.Simulator_ExtraSplitTC_15_8);
                com.Parameters.AddWithValue("@ExtraSplitTC_15_9", obj.Simulator_ExtraSplitTC_15_9);
                // These six parameter strings carry the Simulator_ prefix, unlike the ExtraSplitTC
                // lines just above.
                com.Parameters.AddWithValue("@Simulator_ExtraSplitTC_15_10", obj.Simulator_ExtraSplitTC_15_10);
                com.Parameters.AddWithValue("@Simulator_ExtraSplitTC_15_11", obj.Simulator_ExtraSplitTC_15_11);
                com.Parameters.AddWithValue("@Simulator_ExtraSplitTC_16_8", obj.Simulator_ExtraSplitTC_16_8);
                com.Parameters.AddWithValue("@Simulator_ExtraSplitTC_16_9", obj.Simulator_ExtraSplitTC_16_9);
                com.Parameters.AddWithValue("@Simulator_ExtraSplitTC_16_10", obj.Simulator_ExtraSplitTC_16_10);
                com.Parameters.AddWithValue("@Simulator_ExtraSplitTC_16_11", obj.Simulator_ExtraSplitTC_16_11);

                // Forcecard_1 to Forcecard_20 read properties that have no Simulator_ prefix; each
                // number maps to the parameter of the same number.
                com.Parameters.AddWithValue("@Forcecard_1", obj.Forcecard_1);
                com.Parameters.AddWithValue("@Forcecard_2", obj.Forcecard_2);
                com.Parameters.AddWithValue("@Forcecard_3", obj.Forcecard_3);
                com.Parameters.AddWithValue("@Forcecard_4", obj.Forcecard_4);
                com.Parameters.AddWithValue("@Forcecard_5", obj.Forcecard_5);
                com.Parameters.AddWithValue("@Forcecard_6", obj.Forcecard_6);
                com.Parameters.AddWithValue("@Forcecard_7", obj.Forcecard_7);
                com.Parameters.AddWithValue("@Forcecard_8", obj.Forcecard_8);
                com.Parameters.AddWithValue("@Forcecard_9", obj.Forcecard_9);
                com.Parameters.AddWithValue("@Forcecard_10", obj.Forcecard_10);
                com.Parameters.AddWithValue("@Forcecard_11", obj.Forcecard_11);
                com.Parameters.AddWithValue("@Forcecard_12", obj.Forcecard_12);
                com.Parameters.AddWithValue("@Forcecard_13", obj.Forcecard_13);
                com.Parameters.AddWithValue("@Forcecard_14", obj.Forcecard_14);
                com.Parameters.AddWithValue("@Forcecard_15", obj.Forcecard_15);
                com.Parameters.AddWithValue("@Forcecard_16", obj.Forcecard_16);
                com.Parameters.AddWithValue("@Forcecard_17", obj.Forcecard_17);
                com.Parameters.AddWithValue("@Forcecard_18", obj.Forcecard_18);
                com.Parameters.AddWithValue("@Forcecard_19", obj.Forcecard_19);
                com.Parameters.AddWithValue("@Forcecard_20", obj.Forcecard_20);

                // The last two option values come from obj before the fixed mode value is added.
                com.Parameters.AddWithValue("@Variation", obj.Simulator_Variation);
                com.Parameters.AddWithValue("@Counting_Method_Id", obj.Simulator_Counting_Method_Id);

                // ModeType is always "U" in this method. The same procedure is reached with this
                // one mode value, whatever the state of obj.
                com.Parameters.AddWithValue("@ModeType", "U");
                // CommandType may be set after the parameters, because nothing is sent until
                // ExecuteNonQuery runs.
                com.CommandType = CommandType.StoredProcedure;
                // con is the class-level connection that all four methods share, so this command
                // uses whatever connection string con already holds.
                com.Connection = con;
                // Open throws if con is already open; that exception goes through the catch below
                // and the finally still closes con.
                con.Open();
                // ExecuteNonQuery sends the whole parameter set in one call. The affected-row
                // count it returns is discarded, so the caller only learns of failure through an
                // exception.
                com.ExecuteNonQuery();
            }
            catch
            {
                // The bare throw rethrows the same exception with its stack unchanged. The finally
                // runs before it reaches the caller.
                throw;
            }
            finally
            {
                // Close runs on every path, so con is closed again on return or when an exception
                // leaves the method.
                con.Close();
            }
        }

        /// <summary>
        /// Fetch DataFor Admin option
        /// </summary>
        public DataTable Strategy_Fetch_AdminOption()
        {
            // dt is a class field replaced on every fetch. The caller keeps the table it was given
            // even after a later fetch points dt at a new one.
            dt = new DataTable();
            // Unlike the update method, this try has an empty catch, so any error is swallowed and
            // the method still returns dt.
            try
            {
                SqlCommand com = new SqlCommand();
                // This procedure takes no parameters; every row it returns goes into dt.
                com.CommandText = "SP_Blackjack_Simulator_AdminOption_S";
                com.CommandType = CommandType.StoredProcedure;
                com.Connection = con;
                // con is opened here before Fill. Fill leaves an open connection open, so the
                // finally is the step that closes it.
                con.Open();
                SqlDataAdapter da = new SqlDataAdapter(com);
                // Fill adds the result rows and columns to the empty table. If it throws part way,
                // dt may hold only the rows read before the failure.
                da.Fill(dt);               
            }
            catch
            {
            }
            finally
            {
                // Close runs after either a successful fill or a swallowed error, so con is closed
                // on return.
                con.Close();
            }
            // The returned table may be empty. That happens when the procedure returns no rows or
            // when open or fill failed, and the caller cannot tell the two apart.
            return dt;
        }

        /// <summary>
        /// Fetch DataFor Casino Name
        /// </summary>
        public DataTable Strategy_Fetch_CasinoName()
        {
            // Same flow as the admin-option fetch: a new dt, open, fill, close, return. Only the
            // procedure name differs.
            dt = new DataTable();
            try
            {
                SqlCommand com = new SqlCommand();
                // This procedure is called with no parameters.
                com.CommandText = "SP_Blackjack_Simulator_Get_Casino_Name";
                com.CommandType = CommandType.StoredProcedure;
                com.Connection = con;
                con.Open();
                SqlDataAdapter da = new SqlDataAdapter(com);
                // Errors here are swallowed by the empty catch below, like in the other fetch
                // methods.
                da.Fill(dt);
            }
            catch
            {
            }
            finally
            {
                // Close runs on every path, leaving con closed for the next call.
                con.Close();
            }
            // This table is also held in the shared dt field until another fetch replaces it.
            return dt;
        }

        /// <summary>
        /// Fetch Data according to userss
        /// </summary>
        public DataTable Strategy_Fetch_FromUserSettingByUserID(StrategyObject obj) 
        {
            // A new table per call, stored in dt, so rows from an earlier fetch never mix with
            // these.
            dt = new DataTable();
            try
            {
                SqlCommand com = new SqlCommand();
                com.CommandText = "SP_Blackjack_Simulator_UserSettings_S_BYUID";
                // Only obj.Simulator_UserId is read from obj. If it is a C# null, the parameter is
                // not sent and the procedure uses its default or fails, and that failure is
                // swallowed below. The update method sends @UserId as DBNull instead.
                com.Parameters.AddWithValue("@UserId", obj.Simulator_UserId);
                com.CommandType = CommandType.StoredProcedure;
                com.Connection = con;
                con.Open();
                SqlDataAdapter da = new SqlDataAdapter(com);
                // Fill opens nothing itself because con is already open; the rows for this user id
                // land in dt.
                da.Fill(dt);
            }
            catch
            {
            }
            finally
            {
                // Close runs on every path, so con is closed again before the table is returned.
                con.Close();
            }
            // An empty table means either no rows for the id or a swallowed error during open or
            // fill.
            return dt;
        }
    }
}
