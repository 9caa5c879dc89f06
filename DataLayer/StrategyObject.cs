/*
 * Carries one flat record of settings and results as plain settable properties, with no behavior,
 * validation or links between members. Many values repeat in numbered families, such as the G1 to
 * G24 groups, Win1 to Win20, Lose1 to Lose20, twenty Forcecard strings, ten header and ten picture
 * strings, and three Rebate and PercOfWin slots. There is no array or indexer, so each numbered
 * member has to be read or set by its own name. Several settings appear twice, once as a long id
 * and once as a text companion, and the two are never kept in step. Unset members keep C#
 * defaults: null strings, zero numbers and false booleans.
 */
namespace DataLayer
{
    /// <summary>
    /// Has only auto-properties and the implicit parameterless constructor, so an instance starts
    /// empty and is filled member by member, for example with an object initializer.
    /// </summary>
    public class StrategyObject
    {
        /// <summary>
        /// Simulator_Id is text here, while UserObject declares a long Simulator_Id, so moving a
        /// value between them needs a conversion such as long.Parse, which throws on non-numeric
        /// text.
        /// </summary>
        public string Simulator_Id { get; set; }
        public string Simulator_Name { get; set; }
      
        public string Simulator_Description { get; set; }


        public long Role_ID { get; set; }
        public long Simulator_SettingId { get; set; }

        /// <summary>
        /// Simulator_Rounds is held as text, so a round count must be parsed before any arithmetic;
        /// the same applies to the _HL, _HL2 and _HL3 round strings further down.
        /// </summary>
        public string Simulator_Rounds { get; set; }

        /// <summary>
        /// Simulator_BetAmount is decimal, which stores a value such as 0.1 exactly, unlike the
        /// float Start and End bounds of the G groups.
        /// </summary>
        public decimal Simulator_BetAmount { get; set; }

        public string Simulator_CommentFirst { get; set; }

        public string Simulator_CommentSecond { get; set; }
        /// <summary>
        /// Simulator_Split, DoubleHard, Hit, DoubleHitSoft and Surrender are free text; nothing
        /// here limits their content or length.
        /// </summary>
        public string Simulator_Split { get; set; }

        public string Simulator_DoubleHard { get; set; }

        public string Simulator_Hit { get; set; }

        public string Simulator_DoubleHitSoft { get; set; }

        public string Simulator_Surrender { get; set; }

        /// <summary>
        /// From here on, numeric ids default to 0 when unset, and a reader cannot tell that apart
        /// from an explicit 0.
        /// </summary>
        public long Simulator_DisplayDetails { get; set; }

        public long Simulator_DecksID { get; set; }

        public long Simulator_Penetration_Id { get; set; }

       /// <summary>
       /// Simulator_Max_Split and Simulator_Split_Aces are long values; their text counterparts,
       /// Simulator_MaxSplit_Allow and Simulator_SplitAce_Allow, come later, and setting one does
       /// not update the other.
       /// </summary>
       public long Simulator_Max_Split{set;get;}
       public long Simulator_Split_Aces { get; set; }
       public long Simulator_DoubleAfter_Id { get; set; }
       public long Simulator_Blackjack_PayID { get; set; }

       public long Simulator_Show_ShuffleID { get; set; }

       public long Simulator_Surrender_Id { get; set; }

       public long Simulator_Dlr_Hit_Id { get; set; }

       /// <summary>
       /// Simulator_Even_Money_ID and Simulator_Insurance_Id are strings, although most
       /// neighbouring ids are long, so they compare as text, where "01" and "1" are different
       /// values.
       /// </summary>
       public string Simulator_Even_Money_ID { get; set; }

       public string Simulator_Insurance_Id { get; set; }
       public long Simulator_Game_StyleID { get; set; }
       public long Simulator_Player_Id { get; set; }
       public long Simulator_UserId { get; set; }
       public string Simulator_UserName { get; set; }
       public long Simulator_Casino { get; set; }
       /// <summary>
       /// Each of the 24 groups, G1 to G24, has the same four members: a float Start, a float End,
       /// a decimal BetAmount and a string Include. A float keeps about seven significant digits,
       /// so a bound written as 1.1 is stored as roughly 1.10000002, and an equality test against a
       /// separately parsed value may fail. Nothing here checks that Start is not greater than End.
       /// </summary>
       public float Simulator_G1Start { get; set; }
       public float Simulator_G1End { get; set; }
       public  decimal Simulator_G1BetAmount { get; set; }
       /// <summary>
       /// Include is text, so what counts as included is decided by whatever code reads it, not by
       /// this class.
       /// </summary>
       public string Simulator_G1Include { get; set; }

       public float Simulator_G2Start { get; set; }
       public float Simulator_G2End { get; set; }
       public decimal Simulator_G2BetAmount { get; set; }
       public string Simulator_G2Include { get; set; }

       public float Simulator_G3Start { get; set; }
       public float Simulator_G3End { get; set; }
       public decimal Simulator_G3BetAmount { get; set; }
       public string Simulator_G3Include { get; set; }

       public float Simulator_G4Start { get; set; }
       public float Simulator_G4End { get; set; }
       public decimal Simulator_G4BetAmount { get; set; }
       public string Simulator_G4Include { get; set; }

       public float Simulator_G5Start { get; set; }
       public float Simulator_G5End { get; set; }
       public decimal Simulator_G5BetAmount { get; set; }
       public string Simulator_G5Include { get; set; }

       public float Simulator_G6Start { get; set; }
       public float Simulator_G6End { get; set; }
       public decimal Simulator_G6BetAmount { get; set; }
       public string Simulator_G6Include { get; set; }

       public float Simulator_G7Start { get; set; }
       public float Simulator_G7End { get; set; }
       public decimal Simulator_G7BetAmount { get; set; }
       public string Simulator_G7Include { get; set; }

       public float Simulator_G8Start { get; set; }
       public float Simulator_G8End { get; set; }
       public decimal Simulator_G8BetAmount { get; set; }
       public string Simulator_G8Include { get; set; }

       public float Simulator_G9Start { get; set; }
       public float Simulator_G9End { get; set; }
       public decimal Simulator_G9BetAmount { get; set; }
       public string Simulator_G9Include { get; set; }

       /// <summary>
       /// G10 through G24 repeat the G1 layout exactly; a further group would need all four members
       /// under the same naming pattern.
       /// </summary>
       public float Simulator_G10Start { get; set; }
       public float Simulator_G10End { get; set; }
       public decimal Simulator_G10BetAmount { get; set; }
       public string Simulator_G10Include { get; set; }

       public float Simulator_G11Start { get; set; }
       public float Simulator_G11End { get; set; }
       public decimal Simulator_G11BetAmount { get; set; }
       public string Simulator_G11Include { get; set; }

       public float Simulator_G12Start { get; set; }
       public float Simulator_G12End { get; set; }
       public decimal Simulator_G12BetAmount { get; set; }
       public string Simulator_G12Include { get; set; }

       public float Simulator_G13Start { get; set; }
       public float Simulator_G13End { get; set; }
       public decimal Simulator_G13BetAmount { get; set; }
       public string Simulator_G13Include { get; set; }

       public float Simulator_G14Start { get; set; }
       public float Simulator_G14End { get; set; }
       public decimal Simulator_G14BetAmount { get; set; }
       public string Simulator_G14Include { get; set; }

       public float Simulator_G15Start { get; set; }
       public float Simulator_G15End { get; set; }
       public decimal Simulator_G15BetAmount { get; set; }
       public string Simulator_G15Include { get; set; }

       public float Simulator_G16Start { get; set; }
       public float Simulator_G16End { get; set; }
       public decimal Simulator_G16BetAmount { get; set; }
       public string Simulator_G16Include { get; set; }

       public float Simulator_G17Start { get; set; }
       public float Simulator_G17End { get; set; }
       public decimal Simulator_G17BetAmount { get; set; }
       public string Simulator_G17Include { get; set; }

       public float Simulator_G18Start { get; set; }
       public float Simulator_G18End { get; set; }
       public decimal Simulator_G18BetAmount { get; set; }
       public string Simulator_G18Include { get; set; }

       public float Simulator_G19Start { get; set; }
       public float Simulator_G19End { get; set; }
       public decimal Simulator_G19BetAmount { get; set; }
       public string Simulator_G19Include { get; set; }

       public float Simulator_G20Start { get; set; }
       public float Simulator_G20End { get; set; }
       public decimal Simulator_G20BetAmount { get; set; }
       public string Simulator_G20Include { get; set; }

       public float Simulator_G21Start { get; set; }
       public float Simulator_G21End { get; set; }
       public decimal Simulator_G21BetAmount { get; set; }
       public string Simulator_G21Include { get; set; }

       public float Simulator_G22Start { get; set; }
       public float Simulator_G22End { get; set; }
       public decimal Simulator_G22BetAmount { get; set; }
       public string Simulator_G22Include { get; set; }

       public float Simulator_G23Start { get; set; }
       public float Simulator_G23End { get; set; }
       public decimal Simulator_G23BetAmount { get; set; }
       public string Simulator_G23Include { get; set; }

       public float Simulator_G24Start { get; set; }
       public float Simulator_G24End { get; set; }
       public decimal Simulator_G24BetAmount { get; set; }
       public string Simulator_G24Include { get; set; }

       /// <summary>
       /// Simulator_CardCountingId and Simulator_TrueCountShuffle are long values with no range set
       /// here.
       /// </summary>
       public long Simulator_CardCountingId { get; set; }

       public long Simulator_TrueCountShuffle { get; set; }

       public string Simulator_OptionText { get; set; }

       public long Simulator_Admin_OptionId { get; set; }

       /// <summary>
       /// The strings from Simulator_DoubleOnTwoCards through Simulator_SplitAce_Allow sit beside
       /// long ids declared earlier, such as Simulator_Decks next to Simulator_DecksID and
       /// Simulator_BJPay next to Simulator_Blackjack_PayID; each pair is stored independently.
       /// </summary>
       public string Simulator_DoubleOnTwoCards { get; set; }

       public string Simulator_Decks { get; set; }

       public string Simulator_BJPay { get; set; }

       public string Simulator_Count { get; set; }

       public string Simulator_Surrender_Name { get; set; }

       public string Simulator_Player_Count { get; set; }

       public string Simulator_Suffle_Percent { get; set; }

       public string Simulator_DLR_Hit_Name { get; set; }

       public string Simulator_Even_MoneyA { get; set; }


       public string Simulator_InsuranceA { get; set; }

       public string Simulator_MaxSplit_Allow { get; set; }

       public string Simulator_SplitAce_Allow { get; set; }

       /// <summary>
       /// Simulator_UserPriority is int while CommonModel.RolePriority is long, so copying
       /// RolePriority into it needs an explicit cast; unchecked, 2,147,483,648L becomes
       /// -2,147,483,648.
       /// </summary>
       public int Simulator_UserPriority { get; set; }

       /// <summary>
       /// Simulator_String_BetAmount is a text twin of the decimal Simulator_BetAmount; converting
       /// between them, for example decimal.Parse("12.50") giving 12.50m, is left to callers.
       /// </summary>
       public string Simulator_String_BetAmount { get; set; }

       public int Simulator_Handsperround { get; set; }

       /// <summary>
       /// Simulator_Rounds_Played_Per_Hour and Simulator_Tips_Per_Hour are whole-number longs, so
       /// fractional per-hour values cannot be stored in them.
       /// </summary>
       public long Simulator_Rounds_Played_Per_Hour { get; set; }

       public long Simulator_Tips_Per_Hour { get; set; }

       public decimal Simulator_Income_Expense { get; set; }

       public long Simulator_No_Of_Game { get; set; }

       public long Simulator_Max_Bet { get; set; }

       /// <summary>
       /// Simulator_Disp_To_Public is text rather than bool, so any flag value is a convention of
       /// the code that reads it.
       /// </summary>
       public string Simulator_Disp_To_Public { get; set; }

        /// <summary>
        /// Three parallel sets follow, suffixed _HL, _HL2 and _HL3, each with a decimal bet amount,
        /// a text rounds value and a long player id and item; they share no storage, so each set is
        /// filled separately.
        /// </summary>
        public decimal Simulator_BetAmount_HL { get; set; }

        public string Simulator_Rounds_HL { get; set; }

        public long Simulator_Player_Id_HL { get; set; }

        public long Simulator_Player_Item_HL { get; set; }

        public decimal Simulator_BetAmount_HL2 { get; set; }

        public string Simulator_Rounds_HL2 { get; set; }

        public long Simulator_Player_Id_HL2 { get; set; }

        public long Simulator_Player_Item_HL2 { get; set; }
      
        public decimal Simulator_BetAmount_HL3 { get; set; }

        public string Simulator_Rounds_HL3 { get; set; }

        public long Simulator_Player_Id_HL3 { get; set; }

        public long Simulator_Player_Item_HL3 { get; set; }

        /// <summary>
        /// Simulator_Range_Description_1 to _3 are three independent free-text members.
        /// </summary>
        public string Simulator_Range_Description_1 { get; set; }

        public string Simulator_Range_Description_2 { get; set; }

        public string Simulator_Range_Description_3 { get; set; }

        public long Simulator_Trip_bankroll_per_player { get; set; }

        /// <summary>
        /// Simulator_Header_unlimited is an int rather than a bool, so it can hold values other
        /// than 0 and 1.
        /// </summary>
        public int Simulator_Header_unlimited { get; set; }

        /// <summary>
        /// Most earnings figures here are decimal, but Simulator_TotalRound is double, so combining
        /// them needs an explicit cast such as (decimal)Simulator_TotalRound, which throws
        /// OverflowException for NaN or values outside decimal's range.
        /// </summary>
        public decimal Simulator_DealerEarningPerRound { get; set; }

        public decimal Simulator_PerHour { get; set; }

        public decimal Simulator_PerRound { get; set; }

        public decimal Simulator_Perhand { get; set; }

        public double Simulator_TotalRound { get; set; }

        public decimal Simulator_Simulated_New_Dealer_Earning_Per_Hour { get; set; }

        public decimal Simulator_Per_Hour_Per_Player { get; set; }

        /// <summary>
        /// Every Save_ member, including From, To, the percentage and EV, is a string, so numeric
        /// comparisons need parsing first; compared as text, "10" sorts before "9".
        /// </summary>
        public string Simulator_Save_Cards { get; set; }

        public string Simulator_Save_From { get; set; }

        public string Simulator_Save_To { get; set; }

        public string Simulator_Save_Occurs { get; set; }

        public string Simulator_Save_OccursPercent { get; set; }

        public string Simulator_Save_EV { get; set; }

        /// <summary>
        /// Simulator_Note_Id and the later Simulator_User_Note_Id are separate long ids; nothing
        /// here links them.
        /// </summary>
        public long Simulator_Note_Id { get; set; }

        public string Simulator_NoteType { get; set; }

        /// <summary>
        /// The Min_Role_To_Post, Read and Reply limits are int, the same type as Priroty in Role
        /// and UserObject rather than the long Role_Id; the matching Max_Role_To_ members come
        /// further down.
        /// </summary>
        public int Simulator_Min_Role_To_Post { get; set; }

        public int Simulator_Min_Role_To_Read { get; set; }

        public int Simulator_Min_Role_To_Reply { get; set; }

        /// <summary>
        /// The Max_Length and Max_Photo limits are plain ints that nothing in this class enforces,
        /// and 0 here is indistinguishable from unset.
        /// </summary>
        public int Simulator_Max_Length_Reply { get; set; }

        public int Simulator_Max_Length_text { get; set; }

        public int Simulator_Max_Photo_Allowed { get; set; }

        public int Simulator_Max_Photo_In_Reply { get; set; }

        /// <summary>
        /// Ten generic header strings come first, then three Text_Url strings, and later ten header
        /// picture strings and three Text_Url _1 strings; each numbered member stands alone.
        /// </summary>
        public string Simulator_Generic_header_1 { get; set; }

        public string Simulator_Generic_header_2 { get; set; }

        public string Simulator_Generic_header_3 { get; set; }

        public string Simulator_Generic_header_4 { get; set; }

        public string Simulator_Generic_header_5 { get; set; }

        public string Simulator_Generic_header_6 { get; set; }

        public string Simulator_Generic_header_7 { get; set; }

        public string Simulator_Generic_header_8 { get; set; }

        public string Simulator_Generic_header_9 { get; set; }

        public string Simulator_Generic_header_10 { get; set; }

        public string Simulator_Text_Url_1 { get; set; }

        public string Simulator_Text_Url_2 { get; set; }

        public string Simulator_Text_Url_3 { get; set; }

        /// <summary>
        /// expiredate is lower-case and a string, and Simulator_Expire_Date further down is a
        /// separate string, so the two can hold different values at once.
        /// </summary>
        public string expiredate { get; set; }

        public string Simulator_Text_Url_1_1 { get; set; }

        public string Simulator_Text_Url_2_1 { get; set; }

        public string Simulator_Text_Url_3_1 { get; set; }

        /// <summary>
        /// Simulator_Posted_By is a long, while Simulator_Posted_Date is text; every member whose
        /// name contains Date or date in this class is a string, unlike the DateTime members of
        /// UserObject.
        /// </summary>
        public long Simulator_Posted_By { get; set; }

        public string Simulator_Posted_Date { get; set; }

        public string Simulator_Expire_Date { get; set; }

        public string Simulator_Subject { get; set; }

        public string Simulator_Generic_header_picture_1 { get; set; }

        public string Simulator_Generic_header_picture_2 { get; set; }

        public string Simulator_Generic_header_picture_3 { get; set; }

        public string Simulator_Generic_header_picture_4 { get; set; }

        public string Simulator_Generic_header_picture_5 { get; set; }

        public string Simulator_Generic_header_picture_6 { get; set; }

        public string Simulator_Generic_header_picture_7 { get; set; }

        public string Simulator_Generic_header_picture_8 { get; set; }

        public string Simulator_Generic_header_picture_9 { get; set; }

        public string Simulator_Generic_header_picture_10 { get; set; }

       
        /// <summary>
        /// Note_Command_Date and Note_Command have no Simulator_ prefix but are ordinary settable
        /// members like the rest.
        /// </summary>
        public string Note_Command_Date { get; set; }

        public string Note_Command { get; set; }

        public long Simulator_User_Note_Id { get; set; }

        public string Simulator_Strategy_Type { get; set; }

        /// <summary>
        /// Win1 to Win20 are twenty decimal steps followed by Simulator_ClearWinLoseStrike,
        /// ResetAfterWin and Betinunit_Win; Lose1 to Lose20 follow the same pattern with
        /// ResetAfterLoss and Betinunit_Lose. Reading step n means a switch or reflection on the
        /// name, since no array holds them.
        /// </summary>
        public decimal Simulator_Win1 { get; set; }

        public decimal Simulator_Win2 { get; set; }

        public decimal Simulator_Win3 { get; set; }

        public decimal Simulator_Win4 { get; set; }

        public decimal Simulator_Win5 { get; set; }

        public decimal Simulator_Win6 { get; set; }

        public decimal Simulator_Win7 { get; set; }

        public decimal Simulator_Win8 { get; set; }

        public decimal Simulator_Win9 { get; set; }

        public decimal Simulator_Win10 { get; set; }

        public decimal Simulator_Win11 { get; set; }

        public decimal Simulator_Win12 { get; set; }

        public decimal Simulator_Win13 { get; set; }

        public decimal Simulator_Win14 { get; set; }

        public decimal Simulator_Win15 { get; set; }

        public decimal Simulator_Win16 { get; set; }

        public decimal Simulator_Win17 { get; set; }

        public decimal Simulator_Win18 { get; set; }

        public decimal Simulator_Win19 { get; set; }

        public decimal Simulator_Win20 { get; set; }

        /// <summary>
        /// Simulator_ClearWinLoseStrike is the only bool in the Win and Lose block and reads false
        /// on an unset instance.
        /// </summary>
        public bool Simulator_ClearWinLoseStrike { get; set; }

        /// <summary>
        /// ResetAfterWin is an int, and no bound on it is checked here.
        /// </summary>
        public int Simulator_ResetAfterWin { get; set; }

        public decimal Simulator_Betinunit_Win { get; set; }

        public decimal Simulator_Lose1 { get; set; }

        public decimal Simulator_Lose2 { get; set; }

        public decimal Simulator_Lose3 { get; set; }

        public decimal Simulator_Lose4 { get; set; }

        public decimal Simulator_Lose5 { get; set; }

        public decimal Simulator_Lose6 { get; set; }

        public decimal Simulator_Lose7 { get; set; }

        public decimal Simulator_Lose8 { get; set; }

        public decimal Simulator_Lose9 { get; set; }

        public decimal Simulator_Lose10 { get; set; }

        public decimal Simulator_Lose11 { get; set; }

        public decimal Simulator_Lose12 { get; set; }

        public decimal Simulator_Lose13 { get; set; }

        public decimal Simulator_Lose14 { get; set; }

        public decimal Simulator_Lose15 { get; set; }

        public decimal Simulator_Lose16 { get; set; }

        public decimal Simulator_Lose17 { get; set; }

        public decimal Simulator_Lose18 { get; set; }

        public decimal Simulator_Lose19 { get; set; }

        public decimal Simulator_Lose20 { get; set; }

        public int Simulator_ResetAfterLoss { get; set; }

        public decimal Simulator_Betinunit_Lose { get; set; }

        /// <summary>
        /// Each TC_ member from Simulator_ExtraHDoubleTC_8_5 through Simulator_ExtraSplitTC_16_11
        /// is an independent int that defaults to 0. As ints they cannot store fractions: a caller
        /// holding 1.5 must convert it, and (int)1.5 gives 1.
        /// </summary>
        public int Simulator_ExtraHDoubleTC_8_5 { get; set; }

        public int Simulator_NoDoubleTC_9_3 { get; set; }

        public int Simulator_ExtraSoftTC_A2plus_4 { get; set; }

        public int Simulator_ExtraHDoubleTC_8_6 { get; set; }

        public int Simulator_NodoubleTC_9_4 { get; set; }

        public int Simulator_ExtrasoftdoubleTC_Aplus3_4 { get; set; }

        public int Simulator_ExtraHdoubleTC_9_2 { get; set; }

        public int Simulator_NodoubleTC_10_8 { get; set; }

        public int Simulator_ExtrasoftdoubleTC_Aplus7_2 { get; set; }

        public int Simulator_ExtraHarddoubleTC_11_11 { get; set; }

        public int Simulator_NodoubleTC_10_9 { get; set; }

        public int Simulator_ExtrasoftdoubleTC_Aplus8_5 { get; set; }

        public int Simulator_NodoubleTC_11_10 { get; set; }

        public int Simulator_ExtrasoftdoubleTC_Aplus8_6 { get; set; }

        public int Simulator_NodoubleTC_11_11 { get; set; }

        public int Simulator_NoSplitTC_2_2_2 { get; set; }

        public int Simulator_ExtraSplitTC_22_2 { get; set; }

        public int Simulator_NosurrenderTC_15_10 { get; set; }

        public int Simulator_NoSplitTC_2_2_3 { get; set; }

        public int Simulator_ExtraSplitTC_33_8 { get; set; }

        public int Simulator_NosurrenderTC_15_11 { get; set; }

        public int Simulator_NoSplitTC_3_3_2 { get; set; }

        public int Simulator_ExtraSplitTC_44_4 { get; set; }

        public int Simulator_NosurrenderTC_16_9 { get; set; }

        public int Simulator_NoSplitTC_3_3_3 { get; set; }

        public int Simulator_ExtraSplitTC_99_7 { get; set; }

        public int Simulator_NosurrenderTC_16_10 { get; set; }

        public int Simulator_NoSplitTC_6_6_2 { get; set; }

        public int Simulator_ExtraSplitTC_10_10_10 { get; set; }

        public int Simulator_NosurrenderTC_16_11 { get; set; }

        public int Simulator_NoSplitTC_6_6_3 { get; set; }

        public int Simulator_ExtraSurrenderTC_14_10 { get; set; }

        public int Simulator_ExtraStayTC_12_2 { get; set; }

        public int Simulator_ExtraSurrenderTC_14_11 { get; set; }

        public int Simulator_ExtraStayTC_12_3 { get; set; }

        public int Simulator_ExtraSurrenderTC_15_8 { get; set; }

        public int Simulator_ExtraStayTC_12_4 { get; set; }

        public int Simulator_ExtraSurrenderTC_16_9 { get; set; }

        public int Simulator_ExtraStayTC_13_2 { get; set; }

        /// <summary>
        /// ExtraSplitTC_14_10 and the earlier ExtraSurrenderTC_14_10 are distinct members despite
        /// the shared suffix, as are the other ExtraSplitTC and ExtraSurrenderTC pairs with
        /// matching numbers.
        /// </summary>
        public int Simulator_ExtraSplitTC_13_3 { get; set; }

        public int Simulator_ExtraSplitTC_13_4 { get; set; }

        public int Simulator_ExtraSplitTC_14_10 { get; set; }

        public int Simulator_ExtraSplitTC_15_8 { get; set; }

        public int Simulator_ExtraSplitTC_15_9 { get; set; }

        public int Simulator_ExtraSplitTC_15_10 { get; set; }

        public int Simulator_ExtraSplitTC_15_11 { get; set; }

        public int Simulator_ExtraSplitTC_16_8 { get; set; }

        public int Simulator_ExtraSplitTC_16_9 { get; set; }

        public int Simulator_ExtraSplitTC_16_10 { get; set; }

        public int Simulator_ExtraSplitTC_16_11 { get; set; }


        /// <summary>
        /// pictute_for_user and pictute_for_admin are spelled as shown, so anything that binds to
        /// members by name must use this exact spelling.
        /// </summary>
        public string pictute_for_user { get; set; }

        public string pictute_for_admin { get; set; }

        public string Simulator_Post { get; set; }

        /// <summary>
        /// The Max_Role_To_ members mirror the earlier Min_Role_To_ trio as ints, and nothing here
        /// checks that a minimum is not above its maximum.
        /// </summary>
        public int Simulator_Max_Role_To_Post { get; set; }

        public int Simulator_Max_Role_To_Read { get; set; }

        public int Simulator_Max_Role_To_Reply { get; set; }
        
        public string Simulator_Variation { get; set; }

        /// <summary>
        /// Simulator_Subject_Active is a bool, so an unset instance reads as false.
        /// </summary>
        public bool Simulator_Subject_Active { get; set; }

        /// <summary>
        /// Forcecard_1 to Forcecard_20 are twenty separate strings rather than a collection, so
        /// counting the cards that are set means testing each one for null or empty.
        /// </summary>
        public string Forcecard_1 { get; set; }

        public string Forcecard_2 { get; set; }

        public string Forcecard_3 { get; set; }

        public string Forcecard_4 { get; set; }

        public string Forcecard_5 { get; set; }

        public string Forcecard_6 { get; set; }

        public string Forcecard_7 { get; set; }

        public string Forcecard_8 { get; set; }

        public string Forcecard_9 { get; set; }

        public string Forcecard_10 { get; set; }

        public string Forcecard_11 { get; set; }

        public string Forcecard_12 { get; set; }

        public string Forcecard_13 { get; set; }

        public string Forcecard_14 { get; set; }

        public string Forcecard_15 { get; set; }

        public string Forcecard_16 { get; set; }

        public string Forcecard_17 { get; set; }

        public string Forcecard_18 { get; set; }

        public string Forcecard_19 { get; set; }

        public string Forcecard_20 { get; set; }

        /// <summary>
        /// Simulator_Counting_Method_Id is int, unlike the long ids such as
        /// Simulator_CardCountingId.
        /// </summary>
        public int Simulator_Counting_Method_Id { get; set; }

        public string Simulator_Counting_Method_Name { get; set; }


        /// <summary>
        /// Card_A and Card_10 down to Card_2 are ten decimals, so a fraction such as -0.5 is stored
        /// exactly; Simulator_StartCount is one more decimal with no link to them enforced here.
        /// </summary>
        public decimal  Simulator_Card_A{get;set;}

        public decimal Simulator_Card_10 { get; set; }

        public decimal Simulator_Card_9 { get; set; }

        public decimal Simulator_Card_8 { get; set; }

        public decimal Simulator_Card_7 { get; set; }

        public decimal Simulator_Card_6 { get; set; }

        public decimal Simulator_Card_5 { get; set; }

        public decimal Simulator_Card_4 { get; set; }

        public decimal Simulator_Card_3 { get; set; }

        public decimal Simulator_Card_2 { get; set; }

        public decimal Simulator_StartCount { get; set; }

        public string Simulator_Note { get; set; }

        /// <summary>
        /// Simulator_BC, PE, IC and Ease are decimals, while Simulator_C_Type is free text.
        /// </summary>
        public decimal Simulator_BC { get; set; }

        public decimal  Simulator_PE { get; set; }

        public decimal Simulator_IC { get; set; }

        public decimal Simulator_Ease { get; set; }

        public string Simulator_C_Type { get; set; }

        /// <summary>
        /// Three Rebate slots each pair int Start and End bounds with a decimal percentage. Nothing
        /// checks that the slots are ordered or non-overlapping, and whether 5 or 0.05 means five
        /// percent depends on the callers.
        /// </summary>
        public int RebateStart1 { get; set; }

        public int RebateEnd1 { get; set; }

        public decimal RebatePercentage1 { get; set; }

        public int RebateStart2 { get; set; }

        public int RebateEnd2 { get; set; }

        public decimal RebatePercentage2 { get; set; }

        public int RebateStart3 { get; set; }

        public int RebateEnd3 { get; set; }

        public decimal RebatePercentage3 { get; set; }

        /// <summary>
        /// PercOfWin repeats the three-slot Rebate layout: int Start and End with a decimal
        /// percentage, all unchecked.
        /// </summary>
        public int PercOfWinStart1 { get; set; }

        public int PercOfWinEnd1 { get; set; }

        public decimal PercOfWinPercentage1 { get; set; }

        public int PercOfWinStart2 { get; set; }

        public int PercOfWinEnd2 { get; set; }

        public decimal PercOfWinPercentage2 { get; set; }

        public int PercOfWinStart3 { get; set; }

        public int PercOfWinEnd3 { get; set; }

        public decimal PercOfWinPercentage3 { get; set; }

        /// <summary>
        /// PercCompCostOfBetting and PlayerExpenseOfBetting are single decimals.
        /// </summary>
        public decimal PercCompCostOfBetting { get; set; }

        public decimal PlayerExpenseOfBetting { get; set; }

        /// <summary>
        /// StartRoleToView and EndRoleToView are ints like the Min_ and Max_Role_To_ members, and
        /// here too nothing enforces an order between start and end.
        /// </summary>
        public int StartRoleToView { get; set; }

        public int EndRoleToView { get; set; }
    }
}
