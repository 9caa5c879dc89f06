/*
 * Holds account, contact, casino, subscription and range fields as plain settable properties with
 * no checks or behavior. Its date members are DateTime, which read as DateTime.MinValue rather
 * than null when unset. Simulator_Id and Command_Id are long here, while StrategyObject and
 * ForumAdminObject declare members of the same names as strings.
 */
using System;

namespace DataLayer
{
    public class UserObject
    {
        public long User_ID { get; set; }

        public long Role_ID { get; set; }

        public string User_Name { get; set; }

        public long Mobile_No { get; set; }

        public long Phone_No { get; set; }

        public string Address { get; set; }

        public string Email { get; set; }

        public bool Active { get; set; }

        public string Password { get; set; }

        public string MailCode { get; set; }

        public long Simulator_Id { get; set; }

        public string TopicName { get; set; }

        public long Post_User_Id { get; set; }

        public long Command_Id { get; set; }

        public string ForumCommand { get; set; }

        public int Priroty { get; set; }

        public string First_Name { get; set; }

        public string Last_Name { get; set; }

        public string City { get; set; }

        public string State { get; set; }

        public string Country { get; set; }

        public long Home_Phone { get; set; }

        public int Casino_Offer { get; set; }

        public string Favourite_Casino { get; set; }

        public string Favourite_Game { get; set; }

        /// <summary>
        /// Max_Range is declared before Min_Range, and nothing checks that Min_Range is not above
        /// Max_Range.
        /// </summary>
        public long Max_Range { get; set; }

        public long Min_Range { get; set; }

        public string Misc_Notes { get; set; }

        public string Games_Offered { get; set; }

        public string Question { get; set; }

        /// <summary>
        /// Last_Login is a non-nullable DateTime, so a value never set reads as DateTime.MinValue.
        /// </summary>
        public DateTime Last_Login { get; set; }

        public string Admin_Type { get; set; }

        public long Casino_Id { get; set; }

        public string Casino_Name { get; set; }

        public long Maximum_Player { get; set; }

        public bool Checked { get; set; }

        public bool AdStrategyChecked { get; set; }

        public string Zip { get; set; }

        public string Contact_Name { get; set; }

        public string Contact_email { get; set; }

        public string Contact_Phone { get; set; }

        public string Website { get; set; }

        public string Books_Wrote { get; set; }

        public long MaxUserStrategies { get; set; }

        public long MaxUserSavePerStrategy { get; set; }

        public long MaxRoundsRunAllowed { get; set; }

        /// <summary>
        /// SubscriptionFee is a whole-number long, so a fee like 9.99 cannot be stored without
        /// rounding; SubscriptionFeePer is free text.
        /// </summary>
        public long SubscriptionFee { get; set; }

        public string SubscriptionFeePer { get; set; }

        /// <summary>
        /// SubscriptionStartDate and SubscriptionEndDate are independent, and nothing ensures that
        /// the start comes before the end.
        /// </summary>
        public DateTime SubscriptionStartDate { get; set; }

        public DateTime SubscriptionEndDate { get; set; }

        public string AdminNotes { get; set; }

        public string UserType { get; set; }

        public string CasinoName { get; set; }

        /// <summary>
        /// Range1 to Range3 are plain ints defaulting to 0, with no bounds checked.
        /// </summary>
        public int Range1 { get; set; }

        public int Range2 { get; set; }

        public int Range3 { get; set; }


    }
}
