/*
 * Tests how SaveGameResultLogic counts a run's dealer row into banded tables for each of 21 sets.
 * Each set has a band table for the win/lose figure, one for the highest and one for the lowest,
 * plus counts of figures above and below zero. Setup lays out the bands of sets 1 to 3 from a bet
 * of 10, saves settings and one result head, and returns the simulator and save ids that every
 * insert needs. Dealer builds the row each insert takes, with win/lose second and lowest and
 * highest last.
 */
using System;
using System.Collections;
using System.Data;
using System.Linq;
using BusinessLayer;
using DataLayer;
using Xunit;

namespace BusinessClass.Tests
{
    public class RangeTests
    {
        /// <summary>A strategy with bands set up from a bet of 10, and one saved run of it.</summary>
        static (long simulator, long save) Setup()
        {
            string simulator = StrategyTests.NewStrategy(Db.Unique("rng"));
            var strategy = new StrategyObject { Simulator_Id = simulator, Simulator_BetAmount_HL = 10, Simulator_BetAmount_HL2 = 10, Simulator_BetAmount_HL3 = 10 };
            var logic = new StrategyLogic();
            logic.Insert_Range(strategy);
            logic.Insert_Range2(strategy);
            logic.Insert_Range3(strategy);
            logic.Update_RangeTables(long.Parse(simulator));
            logic.Update_RangeTables_2(long.Parse(simulator));
            logic.Update_RangeTables_3(long.Parse(simulator));
            long settings = SettingsTests.Save(new StrategyObject { Simulator_Id = simulator, Simulator_UserId = 11 });
            // FetchResultOfHead saves a result head for the settings and returns its id, which
            // each InsertIntoRange call needs as its save id.
            long save = new SaveGameResultLogic().FetchResultOfHead("<table></table>", settings.ToString());
            return (long.Parse(simulator), save);
        }

        /// <summary>The dealer's row of a run as page_load hands it on: result, ..., lowest, highest.</summary>
        static ArrayList Dealer(string winLose, string lowest, string highest) =>
            new ArrayList { "Dealer", winLose, "1.5", "1000", "25", "5", "N/A", "N/A", lowest, highest };

        /// <summary>
        /// Single throws unless exactly one band starts at the given value.
        /// </summary>
        static long Count(DataTable bands, double start) =>
            Convert.ToInt64(bands.Rows.Cast<DataRow>().Single(r => Convert.ToDouble(r["Start_Range"]) == start)["Count_Range"]);

        [Fact]
        public void ResultsAreCountedIntoTheirBands()
        {
            var (simulator, save) = Setup();
            var results = new SaveGameResultLogic();
            DataTable bands = new SaveGameResultLogic().GetWinLose_Range_Value(simulator);
            Assert.Equal(22, bands.Rows.Count);
            Assert.Equal(20000d, Convert.ToDouble(bands.Rows[0]["Start_Range"]));
            Assert.Equal(-20001d, Convert.ToDouble(bands.Rows[21]["Start_Range"]));
            Assert.Equal(22, new SaveGameResultLogic().GetHighest_Range_Value(simulator).Rows.Count);

            // Traced into set 1: win/lose 500 and 1,500 fall in the band at 0 and -500 in the one
            // at -2000. Highest 1,200 and 300 fall at 0 and 2500 at 2000. Lowest -700 and -100
            // both fall at -2000. Figures with a thousands comma count like the rest.
            results.InsertIntoRange(Dealer("500", "-700", "1,200"), save, 1, "s");
            new SaveGameResultLogic().InsertIntoRange(Dealer("1,500", "-100", "2500"), save, 1, "s");
            new SaveGameResultLogic().InsertIntoRange(Dealer("-500", "-2500", "300"), save, 1, "s");

            // One object reads every table, as a page's own object does.
            bands = results.GetWinLose_Range_Value(simulator);
            Assert.Equal(2, Count(bands, 0));
            Assert.Equal(1, Count(bands, -2000));
            Assert.Equal(0, Count(bands, 2000));
            Assert.Equal(2, Count(results.GetHighest_Range_Value(simulator), 0));
            Assert.Equal(1, Count(results.GetHighest_Range_Value(simulator), 2000));
            Assert.Equal(2, Count(results.GetLowest_Range_Value(simulator), -2000));
            // highrange and lowrange count win/lose figures above and below zero, giving 2 and 1.
            // highrange_highest1 reads 3 because all three highest figures are positive, and
            // lowrange_lowest1 reads 3 because all three lowest are negative.
            Assert.Equal(2L, Convert.ToInt64(results.highrange(simulator.ToString()).Rows[0][0]));
            Assert.Equal(1L, Convert.ToInt64(results.lowrange(simulator.ToString()).Rows[0][0]));
            Assert.Equal(1L, Convert.ToInt64(results.highrange_highest1(simulator.ToString()).Rows[0][0]) - 2);
            Assert.Equal(3L, Convert.ToInt64(results.lowrange_lowest1(simulator.ToString()).Rows[0][0]));

            // Deleting the set-1 bands leaves those of set 2 in place.
            new SaveGameResultLogic().DeleteRangeBySimulatorId(simulator);
            Assert.Empty(new SaveGameResultLogic().GetWinLose_Range_Value(simulator).Rows);
            Assert.NotEmpty(new SaveGameResultLogic().GetWinLose_Range_Value2(simulator).Rows);
        }

        [Fact]
        public void AResultOfNoBandIsLoggedAndTheOtherSetsCountTheirOwn()
        {
            var (simulator, save) = Setup();
            long logged = Convert.ToInt64(Db.Scalar("SELECT COUNT(*) FROM TestRange"));
            // A result of 0 fits no band of set 1. The insert still returns and adds a row to
            // TestRange, but nothing counts as above zero.
            new SaveGameResultLogic().InsertIntoRange(Dealer("0", "0", "0"), save, 1, "s");
            Assert.True(Convert.ToInt64(Db.Scalar("SELECT COUNT(*) FROM TestRange")) > logged);
            Assert.Equal(0L, Convert.ToInt64(new SaveGameResultLogic().highrange(simulator.ToString()).Rows[0][0]));

            var results = new SaveGameResultLogic();
            // Sets 2 and 3 count only into their own tables: 700, -10, 800 go to set 2 and -700,
            // -800, 10 go to set 3. So set 2 has one high and no low win/lose, and set 3 the
            // reverse. Each set has one positive highest and one negative lowest, and in set 3 the
            // -700 and -800 land in the band at -4000.
            results.InsertIntoRange_2(Dealer("700", "-10", "800"), save, 1, "s");
            results.InsertIntoRange_3(Dealer("-700", "-800", "10"), save, 1, "s");
            Assert.Equal(1, Count(results.GetWinLose_Range_Value2(simulator), 0));
            Assert.Equal(1, Count(results.GetHighest_Range_Value2(simulator), 0));
            Assert.Equal(1, Count(results.GetWinLose_Range_Value3(simulator), -4000));
            Assert.Equal(1, Count(results.GetLowest_Range_Value3(simulator), -4000));
            Assert.Equal(1L, Convert.ToInt64(results.highrange2(simulator.ToString()).Rows[0][0]));
            Assert.Equal(1L, Convert.ToInt64(results.lowrange3(simulator.ToString()).Rows[0][0]));
            Assert.Equal(0L, Convert.ToInt64(results.lowrange2(simulator.ToString()).Rows[0][0]));
            Assert.Equal(0L, Convert.ToInt64(results.highrange3(simulator.ToString()).Rows[0][0]));
            Assert.Equal(1L, Convert.ToInt64(results.highrange_highest2(simulator.ToString()).Rows[0][0]));
            Assert.Equal(1L, Convert.ToInt64(results.highrange_highest3(simulator.ToString()).Rows[0][0]));
            Assert.Equal(1L, Convert.ToInt64(results.lowrange_lowest2(simulator.ToString()).Rows[0][0]));
            Assert.Equal(1L, Convert.ToInt64(results.lowrange_lowest3(simulator.ToString()).Rows[0][0]));
            Assert.Equal(Db.Scalar("SELECT Simulator_Name FROM Blackjack_Simulators WHERE Simulator_Id = @p0", simulator),
                results.GetSimulatorName_Desc_RangeDetails_2(simulator).Rows[0]["Simulator_Name"]);
            Assert.Single(results.GetSimulatorName_Desc_RangeDetails_1(simulator).Rows);
            Assert.Single(results.GetSimulatorName_Desc_RangeDetails_3(simulator).Rows);

            results.DeleteRangeBySimulatorId_2(simulator);
            results.DeleteRangeBySimulatorId_3(simulator);
            Assert.Empty(results.GetLowest_Range_Value2(simulator).Rows);
            Assert.Empty(results.GetHighest_Range_Value3(simulator).Rows);
        }

        [Fact]
        public void ASetWithoutBandsLetsTheSaveGoOn()
        {
            // No bands exist for this strategy, yet each of the 21 insert methods, found by name
            // through reflection, must run to the end. Invoke wraps any exception thrown, which
            // still fails the test.
            long settings = SettingsTests.Save(new StrategyObject { Simulator_Id = StrategyTests.NewStrategy(Db.Unique("nob")), Simulator_UserId = 13 });
            long save = new SaveGameResultLogic().FetchResultOfHead("<table></table>", settings.ToString());
            for (int set = 1; set <= 21; set++)
                typeof(SaveGameResultLogic).GetMethod(set == 1 ? "InsertIntoRange" : "InsertIntoRange_" + set)
                    .Invoke(new SaveGameResultLogic(), new object[] { Dealer("500", "-2500", "2500"), save, (short)1, "s" });
        }

        [Fact]
        public void EverySetFrom4To21CountsIntoItsOwnTables()
        {
            var (simulator, save) = Setup();
            // For each set, the bands are copied from set 1 and one row is inserted. Then 500,
            // 2500 and -2500 must each add one to the bands at 0, 2000 and -4000 of that set's
            // WinLose, Highest and Lowest tables.
            for (int set = 4; set <= 21; set++)
            {
                // No call of the library sets up the bands of these sets; they take those of set 1.
                foreach (string kind in new[] { "WinLose", "Highest", "Lowest" })
                    Db.Scalar($"INSERT INTO Blackjack_Simulator_{kind}_Range_{set} (Simulator_Id, Start_Range, End_Range, Count_Range) " +
                              "SELECT Simulator_Id, Start_Range, End_Range, 0 FROM Blackjack_Simulator_WinLose_Range WHERE Simulator_Id = @p0 ORDER BY Range_Id", simulator);
                typeof(SaveGameResultLogic).GetMethod("InsertIntoRange_" + set)
                    .Invoke(new SaveGameResultLogic(), new object[] { Dealer("500", "-2500", "2500"), save, (short)1, "s" });
                foreach (var (kind, start) in new[] { ("WinLose", 0d), ("Highest", 2000d), ("Lowest", -4000d) })
                    Assert.Equal(1L, Convert.ToInt64(Db.Scalar($"SELECT Count_Range FROM Blackjack_Simulator_{kind}_Range_{set} " +
                        "WHERE Simulator_Id = @p0 AND Start_Range = @p1", simulator, start)));
            }
        }
    }
}
