-- Stored procedures of SaveGameResultLogic: what a saved Results.page_load run stores, the
-- reports that read it back, and the deletes.
DELIMITER //

CREATE PROCEDURE SP_Blackjack_Simulator_SaveResult_IU(IN Save_ID BIGINT, IN Settings_ID BIGINT,
  IN Configration_Name LONGTEXT, IN ModeType VARCHAR(1), OUT SetID BIGINT)
BEGIN
  IF ModeType = 'I' THEN
    INSERT INTO Blackjack_Simulator_SaveResult (Settings_ID, Configration_Name, Start_Time, End_Time)
    VALUES (Settings_ID, Configration_Name, NOW(), NOW());
    SET SetID = LAST_INSERT_ID();
  END IF;
END//

-- The head of a saved run of round rounds, named after its simulator.
CREATE PROCEDURE SP_Blackjack_Simulator_SaveResult_IU_Mod(IN round BIGINT, IN Save_ID BIGINT, IN Settings_ID BIGINT,
  IN Configration_Name LONGTEXT, IN Simulator_Name VARCHAR(200), IN Simulator_Description TEXT, IN ModeType VARCHAR(1),
  OUT SetID BIGINT)
BEGIN
  IF ModeType = 'I' THEN
    INSERT INTO Blackjack_Simulator_SaveResult (Settings_ID, Configration_Name, Simulator_Name, Simulator_Description,
      Start_Time, End_Time, CRounds, GRounds)
    VALUES (Settings_ID, Configration_Name, Simulator_Name, Simulator_Description, NOW(), NOW(), IFNULL(round, 0), IFNULL(round, 0));
    SET SetID = LAST_INSERT_ID();
  END IF;
END//

CREATE PROCEDURE SP_Blackjack_ResultFinal_IU(IN Save_ID BIGINT, IN Player_Seq VARCHAR(50), IN Player_dealer_flag VARCHAR(10),
  IN Win_Lost_Amount VARCHAR(50), IN EV VARCHAR(50), IN TOTAL_BETS VARCHAR(50), IN BUST VARCHAR(50), IN BLACKJACK VARCHAR(50),
  IN WORST_STRIKE VARCHAR(20), IN BEST_STRIKE VARCHAR(20), IN LOWEST VARCHAR(50), IN HIGHEST VARCHAR(50), IN Active BOOLEAN,
  IN Countupto INT, IN Session_Id VARCHAR(50), IN ModeType VARCHAR(1), OUT Result_Id BIGINT)
BEGIN
  INSERT INTO Blackjack_ResultFinal (Save_ID, Player_Seq, Player_dealer_flag, Win_Lost_Amount, EV, TOTAL_BETS, BUST,
    BLACKJACK, WORST_STRIKE, BEST_STRIKE, LOWEST, HIGHEST, Game_No, Session_Id, Active, RecordType)
  VALUES (Save_ID, Player_Seq, Player_dealer_flag, REPLACE(Win_Lost_Amount, ',', ''), EV, REPLACE(TOTAL_BETS, ',', ''),
    BUST, BLACKJACK, WORST_STRIKE, BEST_STRIKE, REPLACE(LOWEST, ',', ''), REPLACE(HIGHEST, ',', ''), Countupto, Session_Id,
    IFNULL(Active, 1), IF(Player_Seq = 'Dealer', 'Dealer', 'Player'));
  SET Result_Id = LAST_INSERT_ID();
END//

CREATE PROCEDURE SP_Blackjack_Simulator_ResultCount_IU(IN Save_ID BIGINT, IN Save_Cards VARCHAR(10), IN Save_From VARCHAR(50),
  IN Save_To VARCHAR(50), IN Save_Occurs VARCHAR(50), IN Save_OccursPercent VARCHAR(50), IN Save_EV VARCHAR(50),
  IN ModeType VARCHAR(1))
BEGIN
  INSERT INTO Blackjack_Simulator_ResultCount (Save_ID, Save_Cards, Save_From, Save_To, Save_Occurs, Save_OccursPercent, Save_EV)
  VALUES (Save_ID, TRIM(Save_Cards), Save_From, Save_To, Save_Occurs, Save_OccursPercent, Save_EV);
END//

CREATE PROCEDURE SP_Blackjack_Simulator_BustCount_IU(IN Save_ID BIGINT, IN Save_Cards VARCHAR(10), IN Bust_From VARCHAR(50),
  IN Bust_To VARCHAR(50), IN No_Bust VARCHAR(50), IN Bust_3 VARCHAR(50), IN Bust_4 VARCHAR(50), IN Bust_5 VARCHAR(50),
  IN Bust_6 VARCHAR(50), IN Bust_7 VARCHAR(50), IN Bust_8 VARCHAR(50), IN ModeType VARCHAR(1))
BEGIN
  INSERT INTO Blackjack_Simulator_BustCount (Save_ID, Save_Cards, Bust_From, Bust_To, No_Bust, Bust_3, Bust_4, Bust_5, Bust_6, Bust_7, Bust_8)
  VALUES (Save_ID, TRIM(Save_Cards), Bust_From, Bust_To, No_Bust, Bust_3, Bust_4, Bust_5, Bust_6, Bust_7, Bust_8);
END//

-- The earnings figures of a settings id, one row each: a new run replaces the last one's.
CREATE PROCEDURE SP_Blackjack_Simulator_InsertAlternatedate(IN Settings_ID BIGINT, IN HandsPerRound INT,
  IN Tips_Per_Hour BIGINT, IN Expense_Income DECIMAL(18,2), IN Sim_Dealer_Ern_Per_round DECIMAL(18,2), IN PerHour DECIMAL(18,2),
  IN PerRound DECIMAL(18,2), IN PerHand DECIMAL(18,2), IN TotalRound DECIMAL(18,2),
  IN Simulated_New_Dealer_Earning_Per_Hour DECIMAL(18,2), IN Per_Hour_Per_Player DECIMAL(18,2))
BEGIN
  REPLACE INTO Blackjack_Simulator_AlternateData VALUES (Settings_ID, HandsPerRound, Tips_Per_Hour, Expense_Income,
    Sim_Dealer_Ern_Per_round, PerHour, PerRound, PerHand, TotalRound, Simulated_New_Dealer_Earning_Per_Hour, Per_Hour_Per_Player);
END//

CREATE PROCEDURE SP_Blackjack_Simulator_Insert_No_Of_Games(IN Settings_Id BIGINT, IN Totalgame1 BIGINT)
BEGIN
  REPLACE INTO Blackjack_Simulator_No_Of_Game (Settings_Id, No_Of_Game) VALUES (Settings_Id, IFNULL(Totalgame1, 0));
END//

-- The number of games of a settings id is the number of its saved runs.
CREATE PROCEDURE SP_Blackjack_Simulator_Update_No_Of_Games(IN Settings_Id BIGINT)
BEGIN
  REPLACE INTO Blackjack_Simulator_No_Of_Game (Settings_Id, No_Of_Game)
  SELECT Settings_Id, COUNT(*) FROM Blackjack_Simulator_SaveResult sr WHERE sr.Settings_ID = Settings_Id;
END//

CREATE PROCEDURE SP_Blackjack_Simulator_InsertRoutineCount(IN Settings_ID BIGINT, IN Save_Id BIGINT, IN Save_Cards VARCHAR(10),
  IN Save_From DOUBLE, IN Save_To DOUBLE, IN Save_Occurs DOUBLE, IN Save_OccursPercent DOUBLE, IN Save_EV DOUBLE,
  IN Simulator_Name VARCHAR(200), IN Simulator_Description TEXT, IN GRounds DOUBLE)
BEGIN
  INSERT INTO Blackjack_Simulator_RoutineCount (Settings_ID, Save_Id, Save_Cards, Save_From, Save_To, Save_Occurs,
    Save_OccursPercent, Save_EV, Simulator_Name, Simulator_Description, GRounds)
  VALUES (Settings_ID, Save_Id, Save_Cards, Save_From, Save_To, Save_Occurs, Save_OccursPercent, Save_EV, Simulator_Name,
    Simulator_Description, GRounds);
END//

CREATE PROCEDURE SP_Blackjack_Simulator_InsertAlternateBusterCount(IN Settings_ID BIGINT, IN Save_Id BIGINT,
  IN Save_Cards VARCHAR(10), IN Bust_From DOUBLE, IN Bust_To DOUBLE, IN No_Bust BIGINT, IN Bust_3 BIGINT, IN Bust_4 BIGINT,
  IN Bust_5 BIGINT, IN Bust_6 BIGINT, IN Bust_7 BIGINT, IN Bust_8 BIGINT)
BEGIN
  INSERT INTO Blackjack_Simulator_AlternateBusterCount (Settings_ID, Save_Id, Save_Cards, Bust_From, Bust_To, No_Bust,
    Bust_3, Bust_4, Bust_5, Bust_6, Bust_7, Bust_8)
  VALUES (Settings_ID, Save_Id, Save_Cards, Bust_From, Bust_To, No_Bust, Bust_3, Bust_4, Bust_5, Bust_6, Bust_7, Bust_8);
END//

CREATE PROCEDURE SP_Blackjack_ResultFinal_SBYSaveID(IN Save_ID BIGINT)
BEGIN
  SELECT sr.Configration_Name, sr.Settings_ID, sr.CRounds, rf.* FROM Blackjack_ResultFinal rf
  JOIN Blackjack_Simulator_SaveResult sr ON sr.Save_ID = rf.Save_ID WHERE rf.Save_ID = Save_ID ORDER BY rf.Result_Id;
END//

CREATE PROCEDURE SP_Blackjack_Simulator_ResultCount_SBYSaveID(IN Save_ID BIGINT)
BEGIN
  SELECT c.Save_ID, c.Save_Cards, c.Save_From, c.Save_To, c.Save_Occurs, c.Save_OccursPercent, c.Save_EV
  FROM Blackjack_Simulator_ResultCount c WHERE c.Save_ID = Save_ID ORDER BY CAST(c.Save_Cards AS UNSIGNED);
END//

CREATE PROCEDURE SP_Blackjack_Simulator_BusterCount_BYSaveID(IN Save_ID BIGINT)
BEGIN
  SELECT b.Save_ID AS Save_Id, b.Save_Cards, b.Bust_From, b.Bust_To, b.No_Bust, b.Bust_3, b.Bust_4, b.Bust_5, b.Bust_6,
    b.Bust_7, b.Bust_8
  FROM Blackjack_Simulator_BustCount b WHERE b.Save_ID = Save_ID ORDER BY CAST(b.Save_Cards AS UNSIGNED);
END//

CREATE PROCEDURE SP_Blackjack_Suimulator_GetSettings_ID(IN Save_Id BIGINT)
BEGIN
  SELECT sr.Settings_ID, sr.Save_ID FROM Blackjack_Simulator_SaveResult sr WHERE sr.Save_ID = Save_Id;
END//

CREATE PROCEDURE SP_Blackjack_SaveResult_CRoundBYSaveID(IN Save_Id BIGINT)
BEGIN
  SELECT sr.Save_ID, sr.CRounds, sr.GRounds FROM Blackjack_Simulator_SaveResult sr WHERE sr.Save_ID = Save_Id;
END//

CREATE PROCEDURE SP_Blackjack_Simulator_GetRoutineCount(IN Settings_ID BIGINT)
BEGIN
  SELECT r.* FROM Blackjack_Simulator_RoutineCount r WHERE r.Settings_ID = Settings_ID ORDER BY CAST(r.Save_Cards AS UNSIGNED), r.Routine_Id;
END//

-- The summed count ranges of a settings id beside the counts of one of its saves.
CREATE PROCEDURE SP_Blackjack_Simulator_GetCombined_RoutineCount(IN Settings_ID BIGINT, IN Save_Id BIGINT)
BEGIN
  SELECT r.Save_Cards, r.Save_From, r.Save_To, r.Save_Occurs, r.Save_OccursPercent, r.Save_EV, r.GRounds,
    c.Save_Occurs AS Save_Occurs_Of_Save, c.Save_OccursPercent AS Save_OccursPercent_Of_Save, c.Save_EV AS Save_EV_Of_Save
  FROM Blackjack_Simulator_RoutineCount r
  LEFT JOIN Blackjack_Simulator_ResultCount c ON c.Save_ID = Save_Id AND c.Save_From = r.Save_From AND c.Save_To = r.Save_To
  WHERE r.Settings_ID = Settings_ID ORDER BY CAST(r.Save_Cards AS UNSIGNED), r.Routine_Id;
END//

CREATE PROCEDURE SP_Blackjack_Simulator_GetBusterCount(IN Settings_ID BIGINT)
BEGIN
  SELECT b.* FROM Blackjack_Simulator_AlternateBusterCount b WHERE b.Settings_ID = Settings_ID ORDER BY CAST(b.Save_Cards AS UNSIGNED), b.Buster_Id;
END//

-- The bet of count range i of a settings row, in units (its G<i>_BetAmount).
CREATE PROCEDURE SP_Blackjack_BetinUnits(IN i VARCHAR(10), IN Settings_ID BIGINT)
BEGIN
  SELECT CASE CAST(i AS UNSIGNED)
    WHEN 1 THEN us.G1_BetAmount WHEN 2 THEN us.G2_BetAmount WHEN 3 THEN us.G3_BetAmount WHEN 4 THEN us.G4_BetAmount
    WHEN 5 THEN us.G5_BetAmount WHEN 6 THEN us.G6_BetAmount WHEN 7 THEN us.G7_BetAmount WHEN 8 THEN us.G8_BetAmount
    WHEN 9 THEN us.G9_BetAmount WHEN 10 THEN us.G10_BetAmount WHEN 11 THEN us.G11_BetAmount WHEN 12 THEN us.G12_BetAmount
    WHEN 13 THEN us.G13_BetAmount WHEN 14 THEN us.G14_BetAmount WHEN 15 THEN us.G15_BetAmount WHEN 16 THEN us.G16_BetAmount
    WHEN 17 THEN us.G17_BetAmount WHEN 18 THEN us.G18_BetAmount WHEN 19 THEN us.G19_BetAmount WHEN 20 THEN us.G20_BetAmount
    WHEN 21 THEN us.G21_BetAmount WHEN 22 THEN us.G22_BetAmount WHEN 23 THEN us.G23_BetAmount WHEN 24 THEN us.G24_BetAmount
  END AS BetAmt
  FROM Blackjack_Simulator_UserSettings us WHERE us.Settings_ID = Settings_ID;
END//

-- The saved runs of a settings id with the dealer's results.
CREATE PROCEDURE SP_Blackjack_Summary_BYSaveID(IN Settings_ID BIGINT)
BEGIN
  SELECT sr.Save_ID, sr.Settings_ID, sr.Simulator_Name, sr.Simulator_Description, sr.Start_Time, sr.CRounds,
    rf.Win_Lost_Amount, rf.EV, rf.TOTAL_BETS, rf.BUST, rf.BLACKJACK, rf.LOWEST, rf.HIGHEST
  FROM Blackjack_Simulator_SaveResult sr
  JOIN Blackjack_ResultFinal rf ON rf.Save_ID = sr.Save_ID AND rf.Player_Seq = 'Dealer'
  WHERE sr.Settings_ID = Settings_ID ORDER BY sr.Save_ID;
END//

-- The players, bet and rounds of the settings behind a save.
CREATE PROCEDURE SP_Blackjack_Simulator_GetPlyr_Btmt_rnd(IN Save_ID BIGINT)
BEGIN
  SELECT us.Settings_ID, p.Players, us.Bet_Amount, IFNULL(us.HandsPerRound, 60) AS Rounds
  FROM Blackjack_Simulator_SaveResult sr
  JOIN Blackjack_Simulator_UserSettings us ON us.Settings_ID = sr.Settings_ID
  LEFT JOIN Blackjack_Simulator_Players p ON p.Player_Id = us.Player_Id
  WHERE sr.Save_ID = Save_ID;
END//

-- A saved run and everything stored under it.
CREATE PROCEDURE SP_Blackjack_Result_D(IN Save_ID BIGINT, IN ModeType VARCHAR(1))
BEGIN
  IF ModeType = 'D' THEN
    DELETE c FROM Blackjack_Simulator_ResultCount c WHERE c.Save_ID = Save_ID;
    DELETE b FROM Blackjack_Simulator_BustCount b WHERE b.Save_ID = Save_ID;
    DELETE rf FROM Blackjack_ResultFinal rf WHERE rf.Save_ID = Save_ID;
    DELETE sr FROM Blackjack_Simulator_SaveResult sr WHERE sr.Save_ID = Save_ID;
  END IF;
END//

-- Every saved run of a settings id and everything stored under them.
CREATE PROCEDURE SP_Blackjack_Result_DeleteAll(IN SettingsId BIGINT)
BEGIN
  DELETE c FROM Blackjack_Simulator_ResultCount c JOIN Blackjack_Simulator_SaveResult sr ON sr.Save_ID = c.Save_ID WHERE sr.Settings_ID = SettingsId;
  DELETE b FROM Blackjack_Simulator_BustCount b JOIN Blackjack_Simulator_SaveResult sr ON sr.Save_ID = b.Save_ID WHERE sr.Settings_ID = SettingsId;
  DELETE rf FROM Blackjack_ResultFinal rf JOIN Blackjack_Simulator_SaveResult sr ON sr.Save_ID = rf.Save_ID WHERE sr.Settings_ID = SettingsId;
  DELETE sr FROM Blackjack_Simulator_SaveResult sr WHERE sr.Settings_ID = SettingsId;
END//

-- The count statistics of one save.
CREATE PROCEDURE SP_Blackjack_Simulator_DeleteRoutineCountBySaveId(IN SimID BIGINT)
BEGIN
  DELETE c FROM Blackjack_Simulator_ResultCount c WHERE c.Save_ID = SimID;
END//

CREATE PROCEDURE SP_Blackjack_Simulator_Delete_RoutineCount(IN Settings_ID BIGINT)
BEGIN
  DELETE r FROM Blackjack_Simulator_RoutineCount r WHERE r.Settings_ID = Settings_ID;
END//

CREATE PROCEDURE SP_Blackjack_Simulator_DeleteTotalNoofGames(IN Settings_ID BIGINT)
BEGIN
  DELETE g FROM Blackjack_Simulator_No_Of_Game g WHERE g.Settings_Id = Settings_ID;
END//

CREATE PROCEDURE SP_Blackjack_Simulator_DeleteAlternateData(IN Settings_ID BIGINT)
BEGIN
  DELETE a FROM Blackjack_Simulator_AlternateData a WHERE a.Settings_ID = Settings_ID;
END//

CREATE PROCEDURE SP_Blackjack_Simulator_DeleteAlternateBusterCountBySaveId(IN Settings_ID BIGINT)
BEGIN
  DELETE b FROM Blackjack_Simulator_AlternateBusterCount b WHERE b.Settings_ID = Settings_ID;
END//

CREATE PROCEDURE SP_Blackjack_Simulator_DeleteBusterCount_Alternate_BySaveId(IN Settings_Id BIGINT)
BEGIN
  DELETE b FROM Blackjack_Simulator_AlternateBusterCount b WHERE b.Settings_ID = Settings_Id;
END//

CREATE PROCEDURE SP_Blackjack_Simulator_DeleteBusterCount_BySaveId(IN Save_Id BIGINT)
BEGIN
  DELETE b FROM Blackjack_Simulator_BustCount b WHERE b.Save_ID = Save_Id;
END//

-- The bust counts of every save of a settings id.
CREATE PROCEDURE SP_Blackjack_Buster_DeleteAll(IN SettingsId BIGINT)
BEGIN
  DELETE b FROM Blackjack_Simulator_BustCount b JOIN Blackjack_Simulator_SaveResult sr ON sr.Save_ID = b.Save_ID
  WHERE sr.Settings_ID = SettingsId;
END//

DELIMITER ;

DELIMITER //

-- The progressive betting chart of a settings row as HTML: for each streak of 1 to 20 wins or
-- losses in a row, the multiplier of the next bet.
CREATE PROCEDURE BJ_Progressive(IN SettingsId BIGINT, OUT strResult TEXT)
BEGIN
  DECLARE i INT DEFAULT 1;
  DECLARE wins, loses TEXT;
  DECLARE html TEXT DEFAULT '<table border=1 cellpadding=1><tr bgcolor=#F5F5DC><td>Streak</td><td>Win</td><td>Lose</td></tr>';
  SELECT CONCAT_WS(',', IFNULL(us.Win1, 0), IFNULL(us.Win2, 0), IFNULL(us.Win3, 0), IFNULL(us.Win4, 0), IFNULL(us.Win5, 0), IFNULL(us.Win6, 0), IFNULL(us.Win7, 0), IFNULL(us.Win8, 0), IFNULL(us.Win9, 0), IFNULL(us.Win10, 0), IFNULL(us.Win11, 0), IFNULL(us.Win12, 0), IFNULL(us.Win13, 0), IFNULL(us.Win14, 0), IFNULL(us.Win15, 0), IFNULL(us.Win16, 0), IFNULL(us.Win17, 0), IFNULL(us.Win18, 0), IFNULL(us.Win19, 0), IFNULL(us.Win20, 0)), CONCAT_WS(',', IFNULL(us.Lose1, 0), IFNULL(us.Lose2, 0), IFNULL(us.Lose3, 0), IFNULL(us.Lose4, 0), IFNULL(us.Lose5, 0), IFNULL(us.Lose6, 0), IFNULL(us.Lose7, 0), IFNULL(us.Lose8, 0), IFNULL(us.Lose9, 0), IFNULL(us.Lose10, 0), IFNULL(us.Lose11, 0), IFNULL(us.Lose12, 0), IFNULL(us.Lose13, 0), IFNULL(us.Lose14, 0), IFNULL(us.Lose15, 0), IFNULL(us.Lose16, 0), IFNULL(us.Lose17, 0), IFNULL(us.Lose18, 0), IFNULL(us.Lose19, 0), IFNULL(us.Lose20, 0)) INTO wins, loses
  FROM Blackjack_Simulator_UserSettings us WHERE us.Settings_ID = SettingsId;
  IF wins IS NULL THEN
    SET strResult = '';
  ELSE
    WHILE i <= 20 DO
      SET html = CONCAT(html, '<tr><td>', i, '</td><td>', 0 + SUBSTRING_INDEX(SUBSTRING_INDEX(wins, ',', i), ',', -1),
        '</td><td>', 0 + SUBSTRING_INDEX(SUBSTRING_INDEX(loses, ',', i), ',', -1), '</td></tr>');
      SET i = i + 1;
    END WHILE;
    SET strResult = CONCAT(html, '</table>');
  END IF;
END//

DELIMITER ;
