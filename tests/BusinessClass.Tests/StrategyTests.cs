/*
 * Integration tests that run StrategyLogic against the shared database and check each change by
 * reading it back through the same logic class. Each test makes its own rows, using names from
 * Db.Unique and random user ids, so earlier data does not upset the assertions. A strategy is
 * created first, then linked to a role, a casino or a saved settings row, and read back through
 * those links. SettingsTests.Save provides the settings row that ties a strategy to a user.
 */
using System;
using System.Data;
using System.Linq;
using BusinessLayer;
using DataLayer;
using Xunit;

namespace BusinessClass.Tests
{
    public class StrategyTests
    {
        /// <summary>
        /// Relies on Strategy_Insert writing the new id back into the object it was given, since
        /// the id is read from that same object afterwards.
        /// </summary>
        internal static string NewStrategy(string name)
        {
            var strategy = new StrategyObject { Simulator_Name = name, Simulator_Description = "about " + name };
            new StrategyLogic().Strategy_Insert(strategy);
            return strategy.Simulator_Id;
        }

        [Fact]
        public void StrategiesAreAddedReadRenamedAndDeleted()
        {
            var logic = new StrategyLogic();
            string name = Db.Unique("sim");
            string id = NewStrategy(name);
            // long.Parse throws if the returned id is null or not numeric, so this also proves an
            // id was set.
            Assert.True(long.Parse(id) > 0);
            Assert.Contains(logic.Strategy_Select().Rows.Cast<DataRow>(), r => (string)r["Simulator_Name"] == name);

            logic.Strategy_Update(new StrategyObject { Simulator_Id = id, Simulator_Name = name + "x", Simulator_Description = "d" });
            // Rows[0] throws if the update lost the row, so this also checks the row still exists.
            Assert.Equal(name + "x", logic.Strategy_SelectByStrageyID(new StrategyObject { Simulator_Id = id }).Rows[0]["Simulator_Name"]);

            logic.Strategy_Delete(new StrategyObject { Simulator_Id = id });
            // Once the strategy is deleted, the lookup by id gives an empty table rather than
            // failing.
            Assert.Empty(logic.Strategy_SelectByStrageyID(new StrategyObject { Simulator_Id = id }).Rows);
        }

        [Fact]
        public void UsersPickAmongTheStrategiesOfferedToTheirRole()
        {
            var logic = new StrategyLogic();
            string id = NewStrategy(Db.Unique("off"));
            long roleId = Convert.ToInt64(Db.Scalar("SELECT Role_Id FROM Blackjack_Roles WHERE Role_Name = 'User'"));
            new RoleLogics().Role_MapWithSimulator(new Role { Role_Id = roleId }, new StrategyObject { Simulator_Id = id });
            // The random id falls between 900000 and 999998 (Next(99999) gives 0 to 99998), so
            // earlier choices by other users are unlikely to match.
            var user = new UserObject { User_ID = 900000 + new Random().Next(99999), Role_ID = roleId, Simulator_Id = long.Parse(id), AdStrategyChecked = true };

            // Single needs exactly one offered row for this strategy, which means the role mapping
            // must not have added it twice.
            DataRow offered = logic.Get_Strategy_ByAdmin(user).Rows.Cast<DataRow>().Single(r => r["Simulator_Id"].ToString() == id);
            Assert.False(Convert.ToBoolean(offered["Checked"]));
            // The first insert reports 1 row and the repeat reports 0, so choosing the same
            // strategy twice does not add a second choice.
            Assert.Equal(1, logic.Insert_Strategy_Of_Admin(user));
            Assert.Equal(0, logic.Insert_Strategy_Of_Admin(user));
            offered = logic.Get_Strategy_ByAdmin(user).Rows.Cast<DataRow>().Single(r => r["Simulator_Id"].ToString() == id);
            Assert.True(Convert.ToBoolean(offered["Checked"]));

            // Removing the user's choices brings Checked back to false while the strategy is still
            // offered to the role.
            logic.Selected_AdminStrategy_DeletetByUserId(user);
            offered = logic.Get_Strategy_ByAdmin(user).Rows.Cast<DataRow>().Single(r => r["Simulator_Id"].ToString() == id);
            Assert.False(Convert.ToBoolean(offered["Checked"]));
        }

        [Fact]
        public void RuleOptionListsHoldWhatTheEngineUnderstands()
        {
            var logic = new StrategyLogic();
            // These option tables are read from seeded data, so the assertions check that data,
            // not rows made by the test.
            Assert.Contains(logic.Strategy_FetchDecks().Rows.Cast<DataRow>(), r => Convert.ToInt32(r["Decks_Size"]) == 6);
            Assert.Contains(logic.Strategy_Pay().Rows.Cast<DataRow>(), r => Convert.ToDecimal(r["Pay_Value"]) == 1.5m);
            // Order matters here: the first two insurance codes must come back as N then A.
            Assert.Equal(new[] { "N", "A" }, logic.Strategy_FetchInsurance().Rows.Cast<DataRow>().Take(2).Select(r => (string)r[0]));
            Assert.Contains(logic.Strategy_EvenMoneyOnA().Rows.Cast<DataRow>(), r => (string)r[0] == "T3");
            // The game styles must be exactly these three codes, in this order.
            Assert.Equal(new[] { "S", "N", "C" }, logic.Strategy_GameStyle().Rows.Cast<DataRow>().Select(r => (string)r["Game_Style_Code"]));
            DataRow hiLo = logic.Strategy_Fetch_FromCardCounting().Rows[0];
            // Card_A is compared as the string "-1.0", so the column is read back as text.
            Assert.Equal("-1.0", hiLo["Card_A"]);
            string hit = (string)logic.Strategy_Hit().Rows[0]["Hit_Code"];
            // Hit_Code is indexed as rows of 16 characters: row 10, column 10 is character 170 and
            // must be Y, while row 10, column 6 is character 166 and must be N.
            Assert.Equal('Y', hit[16 * 10 + 10]);
            Assert.Equal('N', hit[16 * 10 + 6]);
            // Each method group is called in turn, and its table must hold at least one row.
            foreach (var list in new Func<DataTable>[] {
                logic.Strategy_FetchDLRHIT, logic.Strategy_DoubleAfterSplit, logic.Strategy_Hands, logic.Strategy_MaxSplit,
                logic.Strategy_Penetration, logic.Strategy_Player, logic.Strategy_Shuffled, logic.Strategy_SplitAce,
                logic.Strategy_Surrender, logic.Strategy_Split, logic.Strategy_DoubleHard, logic.Strategy_DoubleHitSoft,
                logic.Strategy_SurrenderGame, logic.Strategy_BetAmount, logic.Strategy_Fetch_FromCountStartEnd,
                logic.Strategy_Fetch_FromBetAmount, logic.Strategy_Fetch_FromIncludeDouble, logic.Strategy_Fetch_From20Cards,
                logic.Strategy_Fetch_AdminOption })
                Assert.NotEmpty(list().Rows);
        }

        [Fact]
        public void CasinosAndRebatesOfAStrategy()
        {
            var logic = new StrategyLogic();
            string id = NewStrategy(Db.Unique("cas"));
            string casino = Db.Unique("Casino ");
            // The casino row is written directly through Db.Scalar, and its id is then found again
            // by its unique name.
            Db.Scalar("INSERT INTO Blackjack_Simulator_Casino (Casino_Name) VALUES (@p0)", casino);
            long casinoId = Convert.ToInt64(Db.Scalar("SELECT Casino_Id FROM Blackjack_Simulator_Casino WHERE Casino_Name = @p0", casino));
            Assert.Contains(logic.Strategy_FetchCasino().Rows.Cast<DataRow>(), r => (string)r["Casino_Name"] == casino);
            Assert.Contains(logic.Strategy_Fetch_CasinoName().Rows.Cast<DataRow>(), r => (string)r["Casino_Name"] == casino);

            logic.Casino_MapWithSimulator(new StrategyObject { Simulator_Id = id, Simulator_Casino = casinoId });
            // The casino is looked up by settings id, so a settings row for this strategy (user 5)
            // is needed to reach the mapping.
            long settingsId = SettingsTests.Save(new StrategyObject { Simulator_Id = id, Simulator_UserId = 5 });
            Assert.Equal(casino, logic.CasinoName_Fetch_ByStrategyId(new StrategyObject { Simulator_SettingId = settingsId }).Rows[0]["Casino_Name"]);
            Assert.Equal(id, logic.GetSmulatorIdBySettingsId(settingsId).Rows[0]["Simulator_Id"].ToString());
            // After the mapping is deleted, the same settings-based lookup finds no casino.
            logic.Delete_Casino_By_Strategy_ID(new StrategyObject { Simulator_Id = id });
            Assert.Empty(logic.CasinoName_Fetch_ByStrategyId(new StrategyObject { Simulator_SettingId = settingsId }).Rows);

            // One rebate band from 100 to 500 at 2.5 percent.
            var rebate = new StrategyObject { Simulator_Id = id, RebateStart1 = 100, RebateEnd1 = 500, RebatePercentage1 = 2.5m };
            logic.Strategy_Rebate(rebate);
            Assert.Equal(2.5m, Convert.ToDecimal(logic.getstrategyRebateDetails(long.Parse(id)).Rows[0]["RebatePercentage1"]));
            rebate.RebatePercentage1 = 3m;
            // RebateUpdate changes the existing band in place; the Single below fails if it added
            // a second row instead.
            logic.RebateUpdate(rebate);
            DataTable rebates = logic.getstrategyRebateDetails(long.Parse(id));
            Assert.Equal(3m, Convert.ToDecimal(rebates.Rows.Cast<DataRow>().Single()["RebatePercentage1"]));
        }

        [Fact]
        public void SimulationLogIsKeptReadAndDeleted()
        {
            var logic = new StrategyLogic();
            string name = Db.Unique("log");
            // The random id falls between 800000 and 899998, apart from the range used in the role
            // test.
            long userId = 800000 + new Random().Next(99999);
            logic.InsertSimulateDetails(userId, name, "User", 7, "Sim " + name, 1000, "a run", 3);
            // Single requires exactly one logged run for this fresh user id.
            DataRow run = logic.GetSimulatorDetails(userId, "User").Rows.Cast<DataRow>().Single();
            int runId = Convert.ToInt32(run["SimulationId"]);
            logic.updatesimulatedetails(runId, 2500);
            Assert.Equal(2500L, Convert.ToInt64(logic.GetnoofRoundById(runId).Rows[0]["NoOfRounds"]));
            // Queried as Admin with user id 1, the listing still includes this run that was logged
            // for another user id.
            Assert.Contains(logic.GetSimulatorDetails(1, "Admin").Rows.Cast<DataRow>(), r => Convert.ToInt32(r["SimulationId"]) == runId);
            // Priority 5 must map to the Admin role.
            Assert.Equal("Admin", logic.getuserRoleNamebypriority(5).Rows[0]["Role_Name"]);
            logic.DeleteSimulateDetailsByid(runId);
            Assert.Empty(logic.GetnoofRoundById(runId).Rows);

            logic.InsertSimulateDetails(userId, name, "User", 7, "Sim " + name, 10, "another", 1);
            // This clears every user's runs in the shared database, which is why the Admin listing
            // is empty afterwards.
            logic.DeleteAllSimulationDetails();
            Assert.Empty(logic.GetSimulatorDetails(1, "Admin").Rows);
        }

        [Fact]
        public void UsersAreFoundByNameIdAndRole()
        {
            var logic = new StrategyLogic();
            long admin = Db.User("Admin");
            string name = (string)logic.getUserNamebyAdminid(admin).Rows[0]["User_Name"];
            Assert.Equal(admin, Convert.ToInt64(logic.GetUsernameWiseUserid(name).Rows[0]["User_ID"]));
            Assert.Equal("Admin", logic.GetRoleByuserId(new UserObject { User_ID = admin }).Rows[0]["Role_Name"]);
            // An unknown user name gives an empty table, not an exception.
            Assert.Empty(logic.GetUsernameWiseUserid(Db.Unique("nobody")).Rows);

            long settings = SettingsTests.Save(new StrategyObject { Simulator_Id = NewStrategy(Db.Unique("cnt")), Simulator_UserId = admin });
            // The count is passed the settings id in the Simulator_Id field; it starts at 0, and
            // one saved result through FetchResultOfHead raises it to 1.
            Assert.Equal(0, logic.GetUserCount_Maxgame_Played(new StrategyObject { Simulator_Id = settings.ToString() }));
            new SaveGameResultLogic().FetchResultOfHead("<table></table>", settings.ToString());
            Assert.Equal(1, logic.GetUserCount_Maxgame_Played(new StrategyObject { Simulator_Id = settings.ToString() }));
        }
    }
}
