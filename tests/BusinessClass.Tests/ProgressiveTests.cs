/*
 * Checks that the chart built from saved settings is an HTML table with one row per step, win
 * multiplier before lose multiplier, and that an unknown id gives an empty string.
 */
using BusinessLayer;
using DataLayer;
using Xunit;

namespace BusinessClass.Tests
{
    public class ProgressiveTests
    {
        [Fact]
        public void ChartShowsTheMultipliersOfTheSettings()
        {
            long settings = SettingsTests.Save(new StrategyObject
            {
                Simulator_Id = StrategyTests.NewStrategy(Db.Unique("prg")), Simulator_UserId = 12,
                Simulator_Win1 = 1.5m, Simulator_Win2 = 2m, Simulator_Lose1 = 0.5m, Simulator_Lose20 = 3m,
            });
            string chart = new Progressive().GenerateProgressiveChart(settings);
            Assert.StartsWith("<table", chart);
            Assert.Contains("<tr><td>1</td><td>1.5</td><td>0.5</td></tr>", chart);
            // Step 2 has no lose multiplier set and step 20 no win multiplier, and each missing
            // value shows as 0.
            Assert.Contains("<tr><td>2</td><td>2</td><td>0</td></tr>", chart);
            Assert.Contains("<tr><td>20</td><td>0</td><td>3</td></tr>", chart);
            Assert.Equal("", new Progressive().GenerateProgressiveChart(-1));
        }
    }
}
