/*
 * Declares strategy create, read, update and delete, a long set of lookups that each return a
 * DataTable, and insert, update and fetch calls for user settings. Several of these take a
 * StrategyObject argument that carries the values they need.
 */
using DataLayer;
using System.Data;
namespace BusinessLayer
{
    interface IStrategyLogic
    {
        void Strategy_Insert(StrategyObject obj);
        DataTable Strategy_Select();
        DataTable Strategy_SelectByStrageyID(StrategyObject obj);
        void Strategy_Delete(StrategyObject obj);
        void Strategy_Update(StrategyObject obj);


        /// <summary>
        /// These lookups take no argument and return a whole DataTable, so a caller cannot narrow
        /// what they return through this interface.
        /// </summary>
        DataTable Strategy_FetchInsurance();
        DataTable Strategy_FetchDecks();
        DataTable Strategy_FetchDLRHIT();
        DataTable Strategy_DoubleAfterSplit();
        DataTable Strategy_EvenMoneyOnA();
        DataTable Strategy_GameStyle();
        DataTable Strategy_Hands();
        DataTable Strategy_MaxSplit();
        DataTable Strategy_Pay();
        DataTable Strategy_Penetration();
        DataTable Strategy_Player();
        DataTable Strategy_Shuffled();
        DataTable Strategy_SplitAce();
        DataTable Strategy_Surrender();
        DataTable Strategy_Split();
        DataTable Strategy_DoubleHard();
        DataTable Strategy_DoubleHitSoft();
        DataTable Strategy_Hit();
        DataTable Strategy_SurrenderGame();

        /// <summary>
        /// User-setting members: two writes that take a StrategyObject, and reads, some
        /// argument-free and others taking a StrategyObject.
        /// </summary>
        void Strategy_Insert_ForUserSettings(StrategyObject obj);
        DataTable Strategy_Fetch_FromCountStartEnd();
        DataTable Strategy_Fetch_FromBetAmount();
        DataTable Strategy_Fetch_FromCardCounting();
        DataTable Strategy_Fetch_From20Cards();
        void Strategy_UpdateForUserSettings(StrategyObject obj);
        DataTable Strategy_Fetch_AdminOption();
        DataTable Strategy_Fetch_FromUserSettingByUserID(StrategyObject obj);

        DataTable Strategy_Fetch_FromUserSettingForFilter(StrategyObject obj);

        DataTable Strategy_Fetch_From_UserSetting_WithoutUserId(StrategyObject obj);
        DataTable Strategy_Fetch_From_UserSetting_WithUserId_ByPriority(StrategyObject obj);

    }
}
