-- Stored procedures of the count ranges (StrategyLogic.Insert_Range..., Update_RangeTables...,
-- SaveGameResultLogic range readers and deletes). Set 1 has no suffix, sets 2 and 3 end in _2, _3.
DELIMITER //

-- A new band of set 1 in its win/loss table.
CREATE PROCEDURE SP_Blackjack_Simulator_Insert_Into_Range(IN Simulator_Id BIGINT, IN Record_From DOUBLE,
  IN Record_To DOUBLE, IN Count_Range BIGINT, IN ModeType VARCHAR(1))
BEGIN
  INSERT INTO Blackjack_Simulator_WinLose_Range (Simulator_Id, Start_Range, End_Range, Count_Range)
  VALUES (Simulator_Id, Record_From, Record_To, IFNULL(Count_Range, 0));
END//

-- The highest and lowest bank tables of set 1 take the bands of its win/loss table, counts at 0.
CREATE PROCEDURE SP_Blackjack_Simulator_Update_WL_Hgst_Lwst_Range(IN Simulator_Id BIGINT)
BEGIN
  DELETE h FROM Blackjack_Simulator_Highest_Range h WHERE h.Simulator_Id = Simulator_Id;
  DELETE l FROM Blackjack_Simulator_Lowest_Range l WHERE l.Simulator_Id = Simulator_Id;
  INSERT INTO Blackjack_Simulator_Highest_Range (Simulator_Id, Start_Range, End_Range, Count_Range)
  SELECT w.Simulator_Id, w.Start_Range, w.End_Range, 0 FROM Blackjack_Simulator_WinLose_Range w
  WHERE w.Simulator_Id = Simulator_Id ORDER BY w.Range_Id;
  INSERT INTO Blackjack_Simulator_Lowest_Range (Simulator_Id, Start_Range, End_Range, Count_Range)
  SELECT w.Simulator_Id, w.Start_Range, w.End_Range, 0 FROM Blackjack_Simulator_WinLose_Range w
  WHERE w.Simulator_Id = Simulator_Id ORDER BY w.Range_Id;
END//

CREATE PROCEDURE SP_Blackjack_Range_DeleteAll(IN Simulator_Id BIGINT)
BEGIN
  DELETE w FROM Blackjack_Simulator_WinLose_Range w WHERE w.Simulator_Id = Simulator_Id;
  DELETE h FROM Blackjack_Simulator_Highest_Range h WHERE h.Simulator_Id = Simulator_Id;
  DELETE l FROM Blackjack_Simulator_Lowest_Range l WHERE l.Simulator_Id = Simulator_Id;
END//

CREATE PROCEDURE SP_Blackjack_Simulator_GetWinLose_RangeValue(IN Simulator_Id BIGINT)
BEGIN
  SELECT r.Range_Id, r.Simulator_Id, r.Start_Range, r.End_Range, r.Count_Range FROM Blackjack_Simulator_WinLose_Range r
  WHERE r.Simulator_Id = Simulator_Id ORDER BY r.Range_Id;
END//

CREATE PROCEDURE SP_Blackjack_Simulator_GetHighest_RangeValue(IN Simulator_Id BIGINT)
BEGIN
  SELECT r.Range_Id, r.Simulator_Id, r.Start_Range, r.End_Range, r.Count_Range FROM Blackjack_Simulator_Highest_Range r
  WHERE r.Simulator_Id = Simulator_Id ORDER BY r.Range_Id;
END//

CREATE PROCEDURE SP_Blackjack_Simulator_GetLowest_RangeValue(IN Simulator_Id BIGINT)
BEGIN
  SELECT r.Range_Id, r.Simulator_Id, r.Start_Range, r.End_Range, r.Count_Range FROM Blackjack_Simulator_Lowest_Range r
  WHERE r.Simulator_Id = Simulator_Id ORDER BY r.Range_Id;
END//

-- The simulator's name and description, with the description of range set 1 from its latest settings.
CREATE PROCEDURE SP_Blackjack_Simulator_GetSimulatorName_Desc_RangeDetails_1(IN Simulator_Id BIGINT)
BEGIN
  SELECT s.Simulator_Id, s.Simulator_Name, s.Simulator_Description,
    (SELECT us.Range_Description_1 FROM Blackjack_Simulator_UserSettings us WHERE us.Simulator_Id = s.Simulator_Id
     ORDER BY us.Settings_ID DESC LIMIT 1) AS Range_Description
  FROM Blackjack_Simulators s WHERE s.Simulator_Id = Simulator_Id;
END//

-- A new band of set 2 in its win/loss table.
CREATE PROCEDURE SP_Blackjack_Simulator_Insert_Into_Range_2(IN Simulator_Id BIGINT, IN Record_From DOUBLE,
  IN Record_To DOUBLE, IN Count_Range BIGINT, IN ModeType VARCHAR(1))
BEGIN
  INSERT INTO Blackjack_Simulator_WinLose_Range_2 (Simulator_Id, Start_Range, End_Range, Count_Range)
  VALUES (Simulator_Id, Record_From, Record_To, IFNULL(Count_Range, 0));
END//

-- The highest and lowest bank tables of set 2 take the bands of its win/loss table, counts at 0.
CREATE PROCEDURE SP_Blackjack_Simulator_Update_WL_Hgst_Lwst_Range_2(IN Simulator_Id BIGINT)
BEGIN
  DELETE h FROM Blackjack_Simulator_Highest_Range_2 h WHERE h.Simulator_Id = Simulator_Id;
  DELETE l FROM Blackjack_Simulator_Lowest_Range_2 l WHERE l.Simulator_Id = Simulator_Id;
  INSERT INTO Blackjack_Simulator_Highest_Range_2 (Simulator_Id, Start_Range, End_Range, Count_Range)
  SELECT w.Simulator_Id, w.Start_Range, w.End_Range, 0 FROM Blackjack_Simulator_WinLose_Range_2 w
  WHERE w.Simulator_Id = Simulator_Id ORDER BY w.Range_Id;
  INSERT INTO Blackjack_Simulator_Lowest_Range_2 (Simulator_Id, Start_Range, End_Range, Count_Range)
  SELECT w.Simulator_Id, w.Start_Range, w.End_Range, 0 FROM Blackjack_Simulator_WinLose_Range_2 w
  WHERE w.Simulator_Id = Simulator_Id ORDER BY w.Range_Id;
END//

CREATE PROCEDURE SP_Blackjack_Range2_DeleteAll(IN Simulator_Id BIGINT)
BEGIN
  DELETE w FROM Blackjack_Simulator_WinLose_Range_2 w WHERE w.Simulator_Id = Simulator_Id;
  DELETE h FROM Blackjack_Simulator_Highest_Range_2 h WHERE h.Simulator_Id = Simulator_Id;
  DELETE l FROM Blackjack_Simulator_Lowest_Range_2 l WHERE l.Simulator_Id = Simulator_Id;
END//

CREATE PROCEDURE SP_Blackjack_Simulator_GetWinLose_RangeValue2(IN Simulator_Id BIGINT)
BEGIN
  SELECT r.Range_Id, r.Simulator_Id, r.Start_Range, r.End_Range, r.Count_Range FROM Blackjack_Simulator_WinLose_Range_2 r
  WHERE r.Simulator_Id = Simulator_Id ORDER BY r.Range_Id;
END//

CREATE PROCEDURE SP_Blackjack_Simulator_GetHighest_RangeValue2(IN Simulator_Id BIGINT)
BEGIN
  SELECT r.Range_Id, r.Simulator_Id, r.Start_Range, r.End_Range, r.Count_Range FROM Blackjack_Simulator_Highest_Range_2 r
  WHERE r.Simulator_Id = Simulator_Id ORDER BY r.Range_Id;
END//

CREATE PROCEDURE SP_Blackjack_Simulator_GetLowest_RangeValue2(IN Simulator_Id BIGINT)
BEGIN
  SELECT r.Range_Id, r.Simulator_Id, r.Start_Range, r.End_Range, r.Count_Range FROM Blackjack_Simulator_Lowest_Range_2 r
  WHERE r.Simulator_Id = Simulator_Id ORDER BY r.Range_Id;
END//

-- The simulator's name and description, with the description of range set 2 from its latest settings.
CREATE PROCEDURE SP_Blackjack_Simulator_GetSimulatorName_Desc_RangeDetails_2(IN Simulator_Id BIGINT)
BEGIN
  SELECT s.Simulator_Id, s.Simulator_Name, s.Simulator_Description,
    (SELECT us.Range_Description_2 FROM Blackjack_Simulator_UserSettings us WHERE us.Simulator_Id = s.Simulator_Id
     ORDER BY us.Settings_ID DESC LIMIT 1) AS Range_Description
  FROM Blackjack_Simulators s WHERE s.Simulator_Id = Simulator_Id;
END//

-- A new band of set 3 in its win/loss table.
CREATE PROCEDURE SP_Blackjack_Simulator_Insert_Into_Range_3(IN Simulator_Id BIGINT, IN Record_From DOUBLE,
  IN Record_To DOUBLE, IN Count_Range BIGINT, IN ModeType VARCHAR(1))
BEGIN
  INSERT INTO Blackjack_Simulator_WinLose_Range_3 (Simulator_Id, Start_Range, End_Range, Count_Range)
  VALUES (Simulator_Id, Record_From, Record_To, IFNULL(Count_Range, 0));
END//

-- The highest and lowest bank tables of set 3 take the bands of its win/loss table, counts at 0.
CREATE PROCEDURE SP_Blackjack_Simulator_Update_WL_Hgst_Lwst_Range_3(IN Simulator_Id BIGINT)
BEGIN
  DELETE h FROM Blackjack_Simulator_Highest_Range_3 h WHERE h.Simulator_Id = Simulator_Id;
  DELETE l FROM Blackjack_Simulator_Lowest_Range_3 l WHERE l.Simulator_Id = Simulator_Id;
  INSERT INTO Blackjack_Simulator_Highest_Range_3 (Simulator_Id, Start_Range, End_Range, Count_Range)
  SELECT w.Simulator_Id, w.Start_Range, w.End_Range, 0 FROM Blackjack_Simulator_WinLose_Range_3 w
  WHERE w.Simulator_Id = Simulator_Id ORDER BY w.Range_Id;
  INSERT INTO Blackjack_Simulator_Lowest_Range_3 (Simulator_Id, Start_Range, End_Range, Count_Range)
  SELECT w.Simulator_Id, w.Start_Range, w.End_Range, 0 FROM Blackjack_Simulator_WinLose_Range_3 w
  WHERE w.Simulator_Id = Simulator_Id ORDER BY w.Range_Id;
END//

CREATE PROCEDURE SP_Blackjack_Range3_DeleteAll(IN Simulator_Id BIGINT)
BEGIN
  DELETE w FROM Blackjack_Simulator_WinLose_Range_3 w WHERE w.Simulator_Id = Simulator_Id;
  DELETE h FROM Blackjack_Simulator_Highest_Range_3 h WHERE h.Simulator_Id = Simulator_Id;
  DELETE l FROM Blackjack_Simulator_Lowest_Range_3 l WHERE l.Simulator_Id = Simulator_Id;
END//

CREATE PROCEDURE SP_Blackjack_Simulator_GetWinLose_RangeValue3(IN Simulator_Id BIGINT)
BEGIN
  SELECT r.Range_Id, r.Simulator_Id, r.Start_Range, r.End_Range, r.Count_Range FROM Blackjack_Simulator_WinLose_Range_3 r
  WHERE r.Simulator_Id = Simulator_Id ORDER BY r.Range_Id;
END//

CREATE PROCEDURE SP_Blackjack_Simulator_GetHighest_RangeValue3(IN Simulator_Id BIGINT)
BEGIN
  SELECT r.Range_Id, r.Simulator_Id, r.Start_Range, r.End_Range, r.Count_Range FROM Blackjack_Simulator_Highest_Range_3 r
  WHERE r.Simulator_Id = Simulator_Id ORDER BY r.Range_Id;
END//

CREATE PROCEDURE SP_Blackjack_Simulator_GetLowest_RangeValue3(IN Simulator_Id BIGINT)
BEGIN
  SELECT r.Range_Id, r.Simulator_Id, r.Start_Range, r.End_Range, r.Count_Range FROM Blackjack_Simulator_Lowest_Range_3 r
  WHERE r.Simulator_Id = Simulator_Id ORDER BY r.Range_Id;
END//

-- The simulator's name and description, with the description of range set 3 from its latest settings.
CREATE PROCEDURE SP_Blackjack_Simulator_GetSimulatorName_Desc_RangeDetails_3(IN Simulator_Id BIGINT)
BEGIN
  SELECT s.Simulator_Id, s.Simulator_Name, s.Simulator_Description,
    (SELECT us.Range_Description_3 FROM Blackjack_Simulator_UserSettings us WHERE us.Simulator_Id = s.Simulator_Id
     ORDER BY us.Settings_ID DESC LIMIT 1) AS Range_Description
  FROM Blackjack_Simulators s WHERE s.Simulator_Id = Simulator_Id;
END//

CREATE PROCEDURE SP_BlackJack_Simulator_GetWinLose_Range(IN Simulator_Id BIGINT)
BEGIN
  CALL SP_Blackjack_Simulator_GetWinLose_RangeValue(Simulator_Id);
END//

DELIMITER ;
