/*
 * Saves user settings through StrategyLogic and reads them back by setting id, by user, through
 * filters and through the alternate table. Save is also the helper of the other test classes. It
 * inserts the row and returns the highest Settings_ID held for that user, which is the new row as
 * long as no other test shares the user id. The tests therefore draw random user ids from separate
 * ranges and create a fresh simulator each time.
 */
using System;
using System.Data;
using System.Linq;
using BusinessLayer;
using DataLayer;
using Xunit;

namespace BusinessClass.Tests
{
    public class SettingsTests
    {
        /// <summary>Saves a settings row through the library and returns its id.</summary>
        internal static long Save(StrategyObject settings)
        {
            new StrategyLogic().Strategy_Insert_ForUserSettings(settings);
            // Max picks the latest row when one user has several, as in the filter test, where two
            // saves share a user.
            return new StrategyLogic().Strategy_Fetch_FromUserSettingByUserID(settings).Rows.Cast<DataRow>()
                .Select(r => Convert.ToInt64(r["Settings_ID"])).Max();
        }

        [Fact]
        public void SettingsReadBackAsSavedAndUpdated()
        {
            string simulator = StrategyTests.NewStrategy(Db.Unique("set"));
            // Next(99999) gives 0 to 99998, so the id lies between 700000 and 799998. This keeps
            // GetUserCount and the Max in Save to this test's row.
            long userId = 700000 + new Random().Next(99999);
            var settings = new StrategyObject
            {
                Simulator_Id = simulator, Simulator_UserId = userId, Simulator_UserName = "owner", Simulator_Rounds = "1000",
                Simulator_BetAmount = 10m, Simulator_DecksID = 4, Simulator_Player_Id = 3, Simulator_Handsperround = 60,
                Simulator_G1Start = -2.5f, Simulator_Split = "NYN", Simulator_Win1 = 2,
            };
            long id = Save(settings);
            DataRow row = new StrategyLogic().Strategy_Fetch_FromUserSettingBySettingID(new StrategyObject { Simulator_SettingId = id }).Rows[0];
            Assert.Equal("1000", row["Rounds"]);
            Assert.Equal(10m, row["Bet_Amount"]);
            // Simulator_DecksID 4 reads back as a Decks_Size of 6, and the filter test matches
            // such a row with Simulator_Decks "6".
            Assert.Equal(6, row["Decks_Size"]);
            Assert.Equal(3, row["Players"]);
            Assert.Equal(-2.5, row["G1_Start"]);
            Assert.Equal("NYN", row["Split"]);

            // The update is keyed by Simulator_SettingId, so the id from Save is set on the same
            // object before Rounds changes.
            settings.Simulator_SettingId = id;
            settings.Simulator_Rounds = "2000";
            new StrategyLogic().Strategy_UpdateForUserSettings(settings);
            row = new StrategyLogic().Strategy_Fetch_FromUserSettingBySettingID(new StrategyObject { Simulator_SettingId = id }).Rows[0];
            Assert.Equal("2000", row["Rounds"]);
            Assert.Equal(userId, row["UserId"]);
            Assert.Equal(simulator, row["Simulator_Id"].ToString());
            Assert.Equal(1, new StrategyLogic().GetUserCount(settings));
            // GetStrategyByUser hands the connection back, so the same object reads on.
            var logic = new StrategyLogic();
            Assert.Single(logic.GetStrategyByUser(new StrategyObject { Simulator_Id = simulator }).Rows);
            Assert.Single(logic.Strategy_Fetch_FromUserSettingBySettingID(new StrategyObject { Simulator_SettingId = id }).Rows);
        }

        [Fact]
        public void FiltersReturnJustTheRowsThatMatch()
        {
            string simulator = StrategyTests.NewStrategy(Db.Unique("flt"));
            long userId = 600000 + new Random().Next(99999);
            long six = Save(new StrategyObject { Simulator_Id = simulator, Simulator_UserId = userId, Simulator_DecksID = 4, Simulator_Player_Id = 1 });
            long two = Save(new StrategyObject { Simulator_Id = simulator, Simulator_UserId = userId, Simulator_DecksID = 2, Simulator_Player_Id = 1 });
            var logic = new StrategyLogic();

            var filter = new StrategyObject { Simulator_UserId = userId, Simulator_Decks = "6" };
            // Filtering by user and decks "6" returns only the first save, while the listing by
            // priority returns both, ordered by Settings_ID.
            Assert.Equal(new[] { six }, logic.Strategy_Fetch_FromUserSettingForFilter(filter).Rows.Cast<DataRow>().Select(r => Convert.ToInt64(r["Settings_ID"])));
            Assert.Equal(new[] { two, six }.OrderBy(x => x),
                logic.Strategy_Fetch_From_UserSetting_WithUserId_ByPriority(new StrategyObject { Simulator_UserId = userId }).Rows.Cast<DataRow>().Select(r => Convert.ToInt64(r["Settings_ID"])));
            // The listings hand the connection back, so the same object reads on.
            Assert.Contains(logic.Strategy_Fetch_FromUserSetting().Rows.Cast<DataRow>(), r => Convert.ToInt64(r["Settings_ID"]) == six);
            Assert.Contains(logic.Strategy_Fetch_From_UserSetting_WithoutUserId(new StrategyObject { Simulator_Decks = "2" }).Rows.Cast<DataRow>(), r => Convert.ToInt64(r["Settings_ID"]) == two);
            Assert.Equal(six, Convert.ToInt64(logic.Strategy_Fetch_FromAlternateTable((int)six).Rows[0]["Settings_ID"]));

            // After Insert_Strategy_Of_Admin with AdStrategyChecked set, Get_Strategy_ByUser_NF
            // returns two rows. The admin-aware listing filtered to decks "2" returns one.
            var user = new UserObject { User_ID = userId, Simulator_Id = long.Parse(simulator), AdStrategyChecked = true };
            logic.Insert_Strategy_Of_Admin(user);
            Assert.Equal(2, logic.Get_Strategy_ByUser_NF(user).Rows.Count);
            Assert.Single(logic.Strategy_Fetch_From_UserSetting_WithUserId_AndAdmin_ByPriority(new StrategyObject { Simulator_UserId = userId, Simulator_Decks = "2" }).Rows);
            Assert.Single(logic.Strategy_Fetch_FromUserSettingBySettingID(new StrategyObject { Simulator_SettingId = two }).Rows);
        }

        [Fact]
        public void AlternateTableWorksOutTheDealersEarningOverTheSaves()
        {
            string simulator = StrategyTests.NewStrategy(Db.Unique("alt"));
            // The simulator is mapped to the User role and the settings saved before the result
            // head, whose id then carries the dealer row into InsertIntoResultFinal.
            new RoleLogics().Role_MapWithSimulator(new Role { Role_Id = Db.RoleId("User") }, new StrategyObject { Simulator_Id = simulator });
            long id = Save(new StrategyObject { Simulator_Id = simulator, Simulator_UserId = 500000 + new Random().Next(99999), Simulator_Player_Id = 1,
                Simulator_Handsperround = 60, Simulator_Tips_Per_Hour = 5, Simulator_Income_Expense = 10 });
            var results = new SaveGameResultLogic();
            long save = results.FetchResultOfHead_Mod("<table></table>", id.ToString(), 1000, "alt", "one run");
            results.InsertIntoResultFinal(new System.Collections.ArrayList { "Dealer", "4,500", "2.25", "200000", "28", "4", "N/A", "N/A", "-300", "5000" }, save, 1, "s");

            // Traced: -(4500 / 1000 × 60) − 5 − 10 = −270 − 15 = −285. AVERAGEEV is the row's
            // third entry, and TotalRound the 1000 rounds passed to FetchResultOfHead_Mod.
            DataRow row = new StrategyLogic().Strategy_Fetch_FromAlternateTable((int)id).Rows[0];
            // 4,500 over 1,000 rounds, 60 rounds an hour, less tips of 5 and expenses of 10.
            Assert.Equal(-285m, Convert.ToDecimal(row["Simulatednewdealerearningperhour"]));
            Assert.Equal(2.25m, Convert.ToDecimal(row["AVERAGEEV"]));
            Assert.Equal(1000m, Convert.ToDecimal(row["TotalRound"]));
        }
    }
}
