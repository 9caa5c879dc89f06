/*
 * Builds one summary table for a setting by merging every save's per-range count table into a
 * template and summing across saves. CountTheSummery fetches each save's rows through
 * SaveGameResultLogic and keeps the non-empty ones in the ds field. It then appends a second copy
 * of the save with the most rows as the last table, the template, widens it to every range met,
 * zeroes its counts and adds each source's occurrences and percentages range by range. Aligned,
 * CalculateEV and CalculateTotal then lay the sources side by side in tempDt and dtFinal to give
 * each range an occurrence-weighted EV. The fields carry this state between the helpers, and each
 * call resets them first.
 */
using System;
using System.Data;

namespace BusinessLayer {

    public class SummeryCls {
        /// <summary>
        /// Returns the template with summed Save_Occurs, Save_OccursPercent, weighted Save_EV and
        /// the added sum_round and simulator columns, or an empty table when no save has rows;
        /// exceptions reach the caller.
        /// </summary>
        public DataTable CountTheSummery(string id) {
            DataTable mySum = new DataTable();
            // The fields hold one call's work, so each call starts them afresh.
            ds = new DataSet();
            cnt = 0;
            max = 0;
            MaxSaveID = "";
            tempDt = new DataTable();
            dtFinal = new DataTable();
            try {
                SaveGameResultLogic lgc = new SaveGameResultLogic();
                DataTable dtMain = new DataTable();
                dtMain = lgc.FetchAllResult_BySettingId(id);
                foreach (DataRow dr in dtMain.Rows) {
                    DataTable dtCount = new DataTable();
                    // Only non-empty tables are kept, so every source has a row 0 whose Save_ID
                    // the later steps read.
                    dtCount = lgc.FetchResult_ForUserWithCount_ForSummeryOfCount(Convert.ToString(dr["Save_ID"]));
                    if (dtCount.Rows.Count > 0) {
                        ds.Tables.Add(dtCount);
                        // The save with the most rows gives the template.
                        if (dtCount.Rows.Count > max) {
                            // Strict greater-than keeps the earliest save on a tie.
                            max = dtCount.Rows.Count;
                            MaxSaveID = Convert.ToString(dr["Save_ID"]);
                        }
                    }
                }
                // This copy goes last, at index cnt - 1, which every later step treats as the
                // template; the same save's first copy stays among the sources.
                DataTable dts = lgc.FetchResult_ForUserWithCount_ForSummeryOfCount(MaxSaveID);
                if (dts.Rows.Count > 0) {
                    ds.Tables.Add(dts);
                }
                // cnt counts the sources plus the template, so loops bounded by cnt - 1 visit
                // sources only.
                cnt = ds.Tables.Count;
                // With no counted save there is nothing to sum: the summary is an empty table.
                if (cnt == 0) return mySum;
                double sum_round = 0;
                for (int i = 0; i < cnt - 1; i++) {
                    DataTable dt = ds.Tables[i];
                    // The denominator for the percentages: saves of 100 and 300 rounds give
                    // sum_round 400.
                    sum_round += lgc.CalculaterGRounds(Convert.ToString(dt.Rows[0]["Save_ID"]));
                }

                // Index 0 is written to simulator_name and index 1 to simulator_desc in every
                // template row.
                string[] simulator_details = lgc.GetSimulatorName(id);
                // A range that the template's save did not meet is taken from a save that met it,
                // so the template holds one row per range that any save met.
                for (int i = 0; i < cnt - 1; i++) {
                    foreach (DataRow dr in ds.Tables[i].Rows) {
                        if (RangeRow(ds.Tables[cnt - 1], dr) < 0) ds.Tables[cnt - 1].ImportRow(dr);
                    }
                }
                foreach (DataRow dr in ds.Tables[cnt - 1].Rows) {
                    // The template's own values came from a save that is also a source, so they
                    // are cleared to avoid counting it twice.
                    dr["Save_Occurs"] = "0";
                    dr["Save_OccursPercent"] = "0";
                    dr["Save_EV"] = "0";
                }
                // New DataColumns default to string, so these three values are stored as text.
                DataColumn dc = new DataColumn();
                dc.ColumnName = "sum_round";
                ds.Tables[cnt - 1].Columns.Add(dc);
                dc = new DataColumn();
                dc.ColumnName = "simulator_name";
                ds.Tables[cnt - 1].Columns.Add(dc);
                dc = new DataColumn();
                dc.ColumnName = "simulator_desc";
                ds.Tables[cnt - 1].Columns.Add(dc);
                foreach (DataRow dr in ds.Tables[cnt - 1].Rows) {
                    dr["sum_round"] = sum_round;
                    dr["simulator_name"] = simulator_details[0];
                    dr["simulator_desc"] = simulator_details[1];
                }

                try {
                    for (int i = 0; i < cnt - 1; i++) {
                        DataTable dt = ds.Tables[i];
                        DataTable dtt = ds.Tables[cnt - 1];

                        for (int k = 0; k < dtt.Rows.Count; k++) {
                            double nRounds = lgc.CalculaterGRounds(Convert.ToString(dt.Rows[0]["Save_ID"]));
                            for (int s = 0; s < dt.Rows.Count; s++) {
                                // Ranges match on exact double equality of Save_From and Save_To,
                                // as in RangeRow.
                                if (Convert.ToDouble(ds.Tables[cnt - 1].Rows[k]["Save_From"]) == Convert.ToDouble(dt.Rows[s]["Save_From"]) && Convert.ToDouble(ds.Tables[cnt - 1].Rows[k]["Save_To"]) == Convert.ToDouble(dt.Rows[s]["Save_To"])) {
                                    ds.Tables[cnt - 1].Rows[k]["Save_Occurs"] = Convert.ToDouble(Convert.ToDouble(ds.Tables[cnt - 1].Rows[k]["Save_Occurs"]) + Convert.ToDouble(dt.Rows[s]["Save_Occurs"]));
                                    // The percentage is recomputed after each addition, so it ends
                                    // on the full total: 25 occurrences over sum_round 200 give
                                    // Math.Round(0.125, 5) * 100 = 12.5. A sum_round of 0 yields
                                    // infinity or NaN rather than an exception.
                                    ds.Tables[cnt - 1].Rows[k]["Save_OccursPercent"] = Convert.ToDouble(Math.Round(Convert.ToDouble(ds.Tables[cnt - 1].Rows[k]["Save_Occurs"]) / Convert.ToDouble(sum_round), 5) * 100);
                                }
                            }
                        }
                        // mySum is always the same tempDt; each call adds the pair of columns for
                        // source i.
                        mySum = CalculateEV(Aligned(ds.Tables[i]), i);
                    }
                    // In dtb, Total holds each range's summed EV-times-occurrence products and
                    // TotSO its summed occurrences.
                    DataTable dtb = CalculateTotal(mySum);
                    try {
                        if (ds != null) {
                            if (dtb != null) {
                                if (dtb.Rows.Count > 0) {
                                    for (int i = 0; i < dtb.Rows.Count; i++) {
                                        // Each range's EV becomes a weighted average: the sum of
                                        // EV times occurrences divided by the summed occurrences.
                                        // For example, EV 2 over 10 occurrences and EV 4 over 30
                                        // give (20 + 120) / 40 = 3.5. Aligned has lined every
                                        // source up with the template's rows, range by range.
                                        ds.Tables[ds.Tables.Count - 1].Rows[i]["Save_EV"] = Convert.ToDouble(dtb.Rows[i]["Total"].ToString()) / Convert.ToDouble(dtb.Rows[i]["TotSO"].ToString());
                                    };
                                }
                            }
                        }
                    }
                    catch (Exception e) {
                        // The rethrown Exception carries only the message, not the original type;
                        // the outer handlers pass it on.
                        throw new Exception(e.Message);
                    }
                }
                catch (Exception e) {
                    // A failure in the summing stage reaches the caller, so no half-summed
                    // template is returned.
                    e.Message.ToString();
                    throw;
                }
            }
            catch {
                throw;
            }
            // The template is returned; ds keeps its tables until the next call resets it.
            return ds.Tables[cnt - 1];
        }

        private DataSet ds = new DataSet();
        private int cnt = 0;
        private int max = 0;
        private string MaxSaveID = "";
        DataTable tempDt = new DataTable();
        DataTable dtFinal = new DataTable();

        /// <summary>The index of the row of table that holds the range of row, or -1.</summary>
        private static int RangeRow(DataTable table, DataRow row) {
            // The first match wins, so a later row with the same range is never returned.
            for (int k = 0; k < table.Rows.Count; k++) {
                if (Convert.ToDouble(table.Rows[k]["Save_From"]) == Convert.ToDouble(row["Save_From"]) && Convert.ToDouble(table.Rows[k]["Save_To"]) == Convert.ToDouble(row["Save_To"]))
                    return k;
            }
            return -1;
        }

        /// <summary>
        /// The rows of dt lined up with the rows of the template (the last table of ds), range by
        /// range; a range that dt did not meet gets a row with no occurrences.
        /// </summary>
        private DataTable Aligned(DataTable dt) {
            // Clone copies the schema without rows.
            DataTable lined = dt.Clone();
            // Row k of the result answers template row k, the order CalculateTotal's per-row sums
            // and the final EV assignment rely on.
            foreach (DataRow range in ds.Tables[cnt - 1].Rows) {
                int s = RangeRow(dt, range);
                if (s >= 0) {
                    lined.ImportRow(dt.Rows[s]);
                }
                else {
                    // Only EV and occurrences are set here, so this row adds 0 to both sums.
                    DataRow none = lined.NewRow();
                    none["Save_EV"] = 0;
                    none["Save_Occurs"] = 0;
                    lined.Rows.Add(none);
                }
            }
            return lined;
        }
        /// <summary>
        /// Stores, per template row, source tableindex's EV times occurrences in column "Table" +
        /// tableindex and its occurrences in "SaveOccurs" + tableindex.
        /// </summary>
        private DataTable CalculateEV(DataTable dt, int tableindex) {
            // Adding a column name twice throws DuplicateNameException, so each index may come
            // once per tempDt, which CountTheSummery resets each call.
            tempDt.Columns.Add("Table" + tableindex);
            tempDt.Columns.Add("SaveOccurs" + tableindex);
            // The first source creates the rows; later sources fill their new columns in the
            // existing rows.
            if (tempDt.Rows.Count == 0) {
                if (dt != null) {
                    if (dt.Rows.Count > 0) {
                        for (int i = 0; i < dt.Rows.Count; i++) {
                            DataRow dr = tempDt.NewRow();
                            dr["Table" + tableindex] = Convert.ToDouble(dt.Rows[i]["Save_EV"]) *
                                                        Convert.ToDouble(dt.Rows[i]["Save_Occurs"]);

                            dr["SaveOccurs" + tableindex] = Convert.ToDouble(dt.Rows[i]["Save_Occurs"]);
                            tempDt.Rows.Add(dr);
                        }
                    }
                }
            }
            else {
                if (dt != null) {
                    if (dt.Rows.Count > 0) {
                        // After Aligned every source has the template's row count, so this branch
                        // is the one later sources take.
                        if (dt.Rows.Count == tempDt.Rows.Count) {
                            for (int i = 0; i < dt.Rows.Count; i++) {
                                tempDt.Rows[i]["Table" + tableindex] = Convert.ToDouble(dt.Rows[i]["Save_EV"]) *
                                                                     Convert.ToDouble(dt.Rows[i]["Save_Occurs"]);
                                tempDt.Rows[i]["SaveOccurs" + tableindex] = Convert.ToDouble(dt.Rows[i]["Save_Occurs"]);
                            }
                        }
                        else if (dt.Rows.Count > tempDt.Rows.Count) {
                            for (int i = 0; i < dt.Rows.Count; i++) {
                                if (i >= tempDt.Rows.Count) {
                                    DataRow dr = tempDt.NewRow();
                                    dr["Table" + tableindex] = Convert.ToDouble(dt.Rows[i]["Save_EV"]) *
                                                        Convert.ToDouble(dt.Rows[i]["Save_Occurs"]);

                                    dr["SaveOccurs" + tableindex] = Convert.ToDouble(dt.Rows[i]["Save_Occurs"]);
                                    tempDt.Rows.Add(dr);
                                }
                                else {
                                    tempDt.Rows[i]["Table" + tableindex] = Convert.ToDouble(dt.Rows[i]["Save_EV"]) *
                                                       Convert.ToDouble(dt.Rows[i]["Save_Occurs"]);
                                    tempDt.Rows[i]["SaveOccurs" + tableindex] = Convert.ToDouble(dt.Rows[i]["Save_Occurs"]);
                                }
                            }
                        }
                        else if (tempDt.Rows.Count > dt.Rows.Count) {
                            for (int i = 0; i < dt.Rows.Count; i++) {
                                tempDt.Rows[i]["Table" + tableindex] = Convert.ToDouble(dt.Rows[i]["Save_EV"]) *
                                                             Convert.ToDouble(dt.Rows[i]["Save_Occurs"]);
                                tempDt.Rows[i]["SaveOccurs" + tableindex] = Convert.ToDouble(dt.Rows[i]["Save_Occurs"]);
                            }
                        }
                    }
                }
            }
            return tempDt;
        }

        /// <summary>
        /// Sums each row of the side-by-side table across its column pairs.
        /// </summary>
        private DataTable CalculateTotal(DataTable dt) {
            if (dt != null) {
                if (dt.Rows.Count > 0) {
                    // The clone has every Table/SaveOccurs column plus two string columns for the
                    // sums.
                    dtFinal = dt.Clone();
                    dtFinal.Columns.Add("Total");
                    dtFinal.Columns.Add("TotSO");
                    for (int i = 0; i < dt.Rows.Count; i++) {
                        double so = 0;
                        double ev = 0;
                        DataRow dr = dtFinal.NewRow();

                        for (int j = 0; j < dt.Columns.Count; j++) {
                            // A null cell gives an empty string and is skipped, so it adds nothing
                            // to either sum.
                            if (!String.IsNullOrEmpty(dt.Rows[i][j].ToString())) {
                                if (j != 0) {
                                    // Columns alternate Table0, SaveOccurs0, Table1, SaveOccurs1:
                                    // odd j are occurrences summed into ev; even j, including 0,
                                    // are products summed into so. A row of 20, 10, 120, 30 gives
                                    // so 140 and ev 40.
                                    if ((j + 1) % 2 == 0)
                                        ev = ev + Convert.ToDouble(dt.Rows[i][j].ToString());
                                    else {
                                        if (j > 1) {
                                            if (j % 2 == 0) so = so + Convert.ToDouble(dt.Rows[i][j].ToString());
                                        }

                                    }
                                }
                                else {
                                    if (j == 0) so = so + Convert.ToDouble(dt.Rows[i][j].ToString());
                                }
                                // Total takes so, the product sum, and TotSO takes ev, the
                                // occurrence sum, so Total / TotSO is the weighted EV.
                                dr["Total"] = so;
                                dr["TotSO"] = ev;
                                dr[j] = dt.Rows[i][j].ToString();
                            }
                        }
                        dtFinal.Rows.Add(dr);
                    }
                }
            }
            // With null or empty input, the dtFinal that CountTheSummery set at its start is
            // returned unchanged.
            return dtFinal;
        }
    }
}
