/*
 * Lists the roles, creates a strategy and its settings row, runs saved simulation games through
 * Results.page_load, then prints what was stored for those settings. The order matters: the
 * settings row must exist before its id is looked up, and that id must reach page_load as PSimID
 * before the saved games and the count summary can be read back by it. PageLoad uses reflection to
 * fill page_load's parameters from a dictionary keyed by parameter name.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using BusinessLayer;
using DataLayer;

namespace Example
{
    /// <summary>
    /// Uses the library as the site's pages do: lists the roles, saves a strategy with its
    /// table-rule settings, runs a few saved simulation games and reads back what was stored.
    /// </summary>
    public static class Program
    {
        public static void Main()
        {
            Console.WriteLine("Roles:");
            foreach (DataRow role in new RoleLogics().Role_Select().Rows)
                Console.WriteLine($"  {role["Role_Name"],-12} priority {role["Priroty"]}");

            var strategies = new StrategyLogic();
            // The HHmmss suffix gives runs made in different seconds different names.
            var strategy = new StrategyObject { Simulator_Name = "Example " + DateTime.Now.ToString("HHmmss"), Simulator_Description = "basic strategy, Hi-Lo" };
            strategies.Strategy_Insert(strategy);
            var settings = new StrategyObject
            {
                Simulator_Id = strategy.Simulator_Id, Simulator_UserId = 1, Simulator_Rounds = "500", Simulator_BetAmount = 10m,
                Simulator_DecksID = 4, Simulator_Player_Id = 2, Simulator_Handsperround = 60,
            };
            strategies.Strategy_Insert_ForUserSettings(settings);
            // The highest Settings_ID for the user is taken to be the row just inserted. If the
            // table has no rows, Max throws.
            int settingsId = strategies.Strategy_Fetch_FromUserSettingByUserID(settings).Rows.Cast<DataRow>().Max(r => Convert.ToInt32(r["Settings_ID"]));
            Console.WriteLine($"Strategy {strategy.Simulator_Id} '{strategy.Simulator_Name}', settings {settingsId}");

            // Rows[0] throws on an empty table, and this one row supplies both the hit and
            // soft-hit codes.
            DataRow hit = strategies.Strategy_Hit().Rows[0];
            // Keys must match page_load's parameter names exactly. PageLoad walks the parameters,
            // not the dictionary, so a misspelt key is silently ignored and that parameter gets
            // its default.
            var rules = new Dictionary<string, object>
            {
                ["PCntgame"] = 3, ["PCntUpto"] = 1, ["PTCShuffle"] = -100m, ["PTempDisp"] = 'Y', ["PRounds"] = 500L, ["PBetAmt"] = 10L,
                ["Pdeckno"] = 6, ["PShuffleprc"] = 75, ["PMaxSplit"] = 4, ["PMaxSplita"] = 2, ["PDoubleAftSplit"] = 'Y',
                ["PBJpay"] = 1.5m, ["PSrndOptions"] = 'N', ["PDLRHitSoft17"] = 'N', ["PEvenMoney"] = "N", ["PInsurance"] = "N",
                ["PGameStyle"] = 'S', ["PPlayerCnt"] = 2, ["Pbankcover"] = 100m, ["PCodeCnt"] = 'T', ["PMax_Bet"] = 500L,
                ["PMin_Bet"] = 10L, ["PTrip_bankroll_per_player"] = 10000L, ["PSplitCode"] = strategies.Strategy_Split().Rows[0]["Split_Code"],
                ["PDoubleCode"] = strategies.Strategy_DoubleHard().Rows[0]["DoubleHard_Code"],
                ["PDoubleSCode"] = strategies.Strategy_DoubleHitSoft().Rows[0]["DoubleHitSoft_Code"],
                ["PSrndCode"] = strategies.Strategy_SurrenderGame().Rows[0]["SurrenderGame_Code"],
                ["PHitCode"] = hit["Hit_Code"], ["PHitsCode"] = hit["HitSoft_Code"],
                ["PCntmethodNameV"] = "Hi-Lo,-1.0,1.0,1.0,1.0,1.0,1.0,0.0,0.0,0.0,-1.0,0",
                ["PIncludeStat"] = new string('Y', 25).ToCharArray(), ["PForceCode"] = new string('0', 21),
                ["PSimID"] = settingsId, ["PRType"] = "Save", ["PSimName"] = strategy.Simulator_Name, ["PBuster"] = "True",
                ["SpotTruecountfrom"] = NoSpots, ["SpotTruecountto"] = NoSpots, ["SpotDecksPlayedOrMore"] = NoSpots,
                ["SpotNoofplay"] = NoSpots, ["PA23"] = "0", ["PProgressiveWin"] = "0", ["PProgressiveLose"] = "0",
                // True count below 0, 0 to 2, 2 and above: bets of 1, 2 and 4 units.
                ["PBetGRP1"] = 1m, ["PstartGRP1"] = -100m, ["PEndGRP1"] = 0m, ["PBetGRP2"] = 2m, ["PstartGRP2"] = 0m,
                ["PEndGRP2"] = 2m, ["PBetGRP3"] = 4m, ["PstartGRP3"] = 2m, ["PEndGRP3"] = 100m,
            };
            PageLoad(rules);

            var results = new SaveGameResultLogic();
            Console.WriteLine("Saved games (dealer's result):");
            foreach (DataRow save in results.FetchAllResult_BySettingId(settingsId.ToString()).Rows)
            {
                string html = results.FetchResult_ForUser(save["Save_ID"].ToString()).ToString();
                // Takes the text between the first "<b>" and "</b>" after the last "Dealer", so
                // "Dealer: <b>-12.5</b>" gives "-12.5". If "Dealer" is absent, LastIndexOf returns
                // -1 and Substring throws.
                string dealer = html.Substring(html.LastIndexOf("Dealer", StringComparison.Ordinal)).Split(new[] { "<b>", "</b>" }, StringSplitOptions.None)[1];
                // "500 rounds" is fixed text, matching the PRounds value passed above.
                Console.WriteLine($"  save {save["Save_ID"]}: 500 rounds, dealer {dealer}");
            }
            Console.WriteLine("Count summary over the saves (true count from, to, occurs, EV %):");
            foreach (DataRow row in results.GetRoutineCount(settingsId).Rows)
                Console.WriteLine($"  {row["Save_From"],5} {row["Save_To"],5} {row["Save_Occurs"],6} {Convert.ToDouble(row["Save_EV"]),8:0.00}");
        }

        /// <summary>
        /// The same ten-entry string is passed for all four spot parameters.
        /// </summary>
        const string NoSpots = "NA,NA,NA,NA,NA,NA,NA,NA,NA,NA";

        /// <summary>Calls Results.page_load by parameter name; a value not named is empty or 0.</summary>
        static string PageLoad(Dictionary<string, object> values)
        {
            var method = typeof(Results).GetMethod("page_load");
            var parameters = method.GetParameters();
            var args = new object[parameters.Length];
            for (int i = 0; i < parameters.Length; i++)
            {
                // A ref or out parameter reports a by-ref type, so its element type is used for
                // the conversion.
                Type type = parameters[i].ParameterType.IsByRef ? parameters[i].ParameterType.GetElementType() : parameters[i].ParameterType;
                // A missing value becomes "" for string, a space for char, and 0 converted to the
                // parameter's type otherwise.
                args[i] = values.TryGetValue(parameters[i].Name, out object value) ? Convert.ChangeType(value, type)
                    : type == typeof(string) ? "" : type == typeof(char) ? (object)' ' : Convert.ChangeType(0, type);
            }
            // Invoke writes ref and out results back into args, which is why the result is read
            // from args afterwards.
            method.Invoke(new Results(), args);
            // If no parameter is named dtRESULT, FindIndex returns -1 and the indexing throws.
            // Main ignores this return value.
            return (string)args[Array.FindIndex(parameters, p => p.Name == "dtRESULT")];
        }
    }
}
