-- Stored procedures of StrategyLogic: strategies (simulators), the rule option lists, casinos
-- and rebates, and the simulation log.
DELIMITER //

-- ModeType I adds a simulator and returns its id in Sim_Id; U renames it; D deletes it with
-- its role and casino mappings.
CREATE PROCEDURE SP_Blackjack_Simulators_IUD(IN Simulator_Id BIGINT, IN Simulator_Name VARCHAR(200),
  IN Simulator_Description TEXT, IN ModeType VARCHAR(1), IN Count INT, OUT Sim_Id VARCHAR(1000))
BEGIN
  IF ModeType = 'I' THEN
    INSERT INTO Blackjack_Simulators (Simulator_Name, Simulator_Description) VALUES (Simulator_Name, Simulator_Description);
    SET Sim_Id = LAST_INSERT_ID();
  ELSEIF ModeType = 'U' THEN
    UPDATE Blackjack_Simulators s SET s.Simulator_Name = Simulator_Name, s.Simulator_Description = Simulator_Description
    WHERE s.Simulator_Id = Simulator_Id;
  ELSEIF ModeType = 'D' THEN
    DELETE m FROM Blackjack_SimulatorMapping m WHERE m.Simulator_Id = Simulator_Id;
    DELETE c FROM Blackjack_Simulator_CasinoMapping c WHERE c.Simulator_Id = Simulator_Id;
    DELETE a FROM Blackjack_Simulator_AdminStrategyByUser a WHERE a.Simulator_Id = Simulator_Id;
    DELETE s FROM Blackjack_Simulators s WHERE s.Simulator_Id = Simulator_Id;
  END IF;
END//

CREATE PROCEDURE SP_Blackjack_Simulators_Select(IN Simulator_Id BIGINT)
BEGIN
  SELECT s.Simulator_Id, s.Simulator_Name, s.Simulator_Description, s.Created_Date FROM Blackjack_Simulators s
  WHERE Simulator_Id IS NULL OR s.Simulator_Id = Simulator_Id ORDER BY s.Simulator_Id;
END//

-- Checked keeps the strategy among the user's picks, unchecked drops it; ReturnVal is 1 when
-- that changed anything.
CREATE PROCEDURE SP_Blackjack_Simulator_Insert_AdminStrategyByUser(IN User_Id BIGINT, IN Simulatior_Id BIGINT,
  IN Checked BOOLEAN, OUT ReturnVal VARCHAR(1000))
BEGIN
  IF Checked THEN
    INSERT INTO Blackjack_Simulator_AdminStrategyByUser (User_Id, Simulator_Id)
    SELECT User_Id, Simulatior_Id FROM DUAL WHERE NOT EXISTS (SELECT 1 FROM Blackjack_Simulator_AdminStrategyByUser a
      WHERE a.User_Id = User_Id AND a.Simulator_Id = Simulatior_Id);
  ELSE
    DELETE a FROM Blackjack_Simulator_AdminStrategyByUser a WHERE a.User_Id = User_Id AND a.Simulator_Id = Simulatior_Id;
  END IF;
  SET ReturnVal = IF(ROW_COUNT() > 0, '1', '0');
END//

CREATE PROCEDURE SP_Blackjack_Simulator_Delete_AdminStrategyByUser(IN User_Id BIGINT)
BEGIN
  DELETE a FROM Blackjack_Simulator_AdminStrategyByUser a WHERE a.User_Id = User_Id;
END//

-- The strategies mapped to a role, each marked with whether the user has picked it.
CREATE PROCEDURE SP_Blackjack_Simulator_Admin_User_BasedStrategy(IN User_Id BIGINT, IN Role_Id BIGINT)
BEGIN
  SELECT s.Simulator_Id, s.Simulator_Name, s.Simulator_Description,
    EXISTS (SELECT 1 FROM Blackjack_Simulator_AdminStrategyByUser a WHERE a.User_Id = User_Id AND a.Simulator_Id = s.Simulator_Id) AS Checked
  FROM Blackjack_Simulators s JOIN Blackjack_SimulatorMapping m ON m.Simulator_Id = s.Simulator_Id
  WHERE m.Role_Id = Role_Id ORDER BY s.Simulator_Id;
END//

CREATE PROCEDURE SP_Blackjack_Simulator_Insurance_S() BEGIN SELECT * FROM Blackjack_Simulator_Insurance ORDER BY Insurance_Id = 'N' DESC, Insurance_Id = 'A' DESC, LENGTH(Insurance_Id), Insurance_Id; END//
CREATE PROCEDURE SP_Blackjack_Simulator_EvenMoney_S() BEGIN SELECT * FROM Blackjack_Simulator_EvenMoney ORDER BY Even_Money_ID = 'N' DESC, Even_Money_ID = 'A' DESC, LENGTH(Even_Money_ID), Even_Money_ID; END//
CREATE PROCEDURE SP_Blackjack_Simulator_Decks_S() BEGIN SELECT * FROM Blackjack_Simulator_Decks ORDER BY Decks_Id; END//
CREATE PROCEDURE SP_Blackjack_Simulator_DLRHIT_S() BEGIN SELECT * FROM Blackjack_Simulator_DlrHit ORDER BY Dlr_Hit_Id; END//
CREATE PROCEDURE SP_Blackjack_Simulator_Double_After_S() BEGIN SELECT * FROM Blackjack_Simulator_DoubleAfter ORDER BY DoubleAfter_Id; END//
CREATE PROCEDURE SP_Blackjack_Simulator_GameStyle_S() BEGIN SELECT * FROM Blackjack_Simulator_GameStyle ORDER BY Game_StyleID; END//
CREATE PROCEDURE SP_Blackjack_Simulator_Hands_S() BEGIN SELECT * FROM Blackjack_Simulator_Hands ORDER BY Hands_Id; END//
CREATE PROCEDURE SP_Blackjack_Simulator_MaxSplit_S() BEGIN SELECT * FROM Blackjack_Simulator_MaxSplit ORDER BY Max_Split_Id; END//
CREATE PROCEDURE SP_Blackjack_Simulator_Pay_S() BEGIN SELECT * FROM Blackjack_Simulator_Pay ORDER BY Blackjack_PayID; END//
CREATE PROCEDURE SP_Blackjack_Simulator_Penetration_S() BEGIN SELECT * FROM Blackjack_Simulator_Penetration ORDER BY Penetration_Id; END//
CREATE PROCEDURE SP_Blackjack_Simulator_Players_S() BEGIN SELECT * FROM Blackjack_Simulator_Players ORDER BY Player_Id; END//
CREATE PROCEDURE SP_Blackjack_Simulator_Shuffled_S() BEGIN SELECT * FROM Blackjack_Simulator_Shuffled ORDER BY Show_ShuffleID; END//
CREATE PROCEDURE SP_Blackjack_Simulator_SplitAces_S() BEGIN SELECT * FROM Blackjack_Simulator_SplitAces ORDER BY Split_Aces_Id; END//
CREATE PROCEDURE SP_Blackjack_Simulator_Surrender_S() BEGIN SELECT * FROM Blackjack_Simulator_Surrender ORDER BY Surrender_Id; END//
CREATE PROCEDURE SP_Blackjack_Simulator_Split_S() BEGIN SELECT * FROM Blackjack_Simulator_Split ORDER BY Split_Id; END//
CREATE PROCEDURE SP_Blackjack_Simulator_DoubleHard_S() BEGIN SELECT * FROM Blackjack_Simulator_DoubleHard ORDER BY DoubleHard_Id; END//
CREATE PROCEDURE SP_Blackjack_Simulator_DoubleHitSoft_S() BEGIN SELECT * FROM Blackjack_Simulator_DoubleHitSoft ORDER BY DoubleHitSoft_Id; END//
CREATE PROCEDURE SP_Blackjack_Simulator_Hit_S() BEGIN SELECT * FROM Blackjack_Simulator_Hit ORDER BY Hit_Id; END//
CREATE PROCEDURE SP_Blackjack_Simulator_SurrenderGame_S() BEGIN SELECT * FROM Blackjack_Simulator_SurrenderGame ORDER BY SurrenderGame_Id; END//
CREATE PROCEDURE SP_Blackjack_Simulator_BetAmount_S() BEGIN SELECT * FROM Blackjack_Simulator_BetAmount ORDER BY BetAmount_Id; END//
CREATE PROCEDURE SP_Blackjack_Simulator_CountStartEnd_S() BEGIN SELECT * FROM Blackjack_Simulator_CountStartEnd ORDER BY Count_Value; END//
CREATE PROCEDURE SP_Blackjack_Simulator_IncludeDouble_S() BEGIN SELECT * FROM Blackjack_Simulator_IncludeDouble ORDER BY Include_Id; END//
CREATE PROCEDURE SP_Blackjack_Simulator_CardCounting_S() BEGIN SELECT * FROM Blackjack_Simulator_CardCounting ORDER BY Card_Counting_Id; END//
CREATE PROCEDURE SP_Blackjack_Simulator_20Cards_S() BEGIN SELECT * FROM Blackjack_Simulator_20Cards ORDER BY Card_Id; END//
CREATE PROCEDURE SP_Blackjack_Simulator_AdminOption_S() BEGIN SELECT * FROM Blackjack_Simulator_AdminOption ORDER BY Admin_OptionId; END//
CREATE PROCEDURE SP_Blackjack_Simulator_Casino() BEGIN SELECT c.Casino_Id, c.Casino_Name FROM Blackjack_Simulator_Casino c ORDER BY c.Casino_Name; END//
CREATE PROCEDURE SP_Blackjack_Simulator_Get_Casino_Name() BEGIN SELECT c.Casino_Id, c.Casino_Name FROM Blackjack_Simulator_Casino c ORDER BY c.Casino_Name; END//

CREATE PROCEDURE SP_Blackjack_Simulator_CasinoMapping_ID(IN Casino_MapId BIGINT, IN Simulator_Id BIGINT,
  IN Casino_Id BIGINT, IN ModeType VARCHAR(1))
BEGIN
  IF ModeType = 'I' THEN
    INSERT INTO Blackjack_Simulator_CasinoMapping (Simulator_Id, Casino_Id) VALUES (Simulator_Id, Casino_Id);
  END IF;
END//

CREATE PROCEDURE SP_Blackjack_Simulator_DeleteCasino_By_SID(IN Simulator_Id BIGINT)
BEGIN
  DELETE c FROM Blackjack_Simulator_CasinoMapping c WHERE c.Simulator_Id = Simulator_Id;
END//

-- The casinos mapped to the simulator of a settings row.
CREATE PROCEDURE SP_Blackjack_CasinoName_SID(IN Settings_Id BIGINT)
BEGIN
  SELECT c.Casino_Id, c.Casino_Name, us.Simulator_Id, us.Settings_ID
  FROM Blackjack_Simulator_UserSettings us
  JOIN Blackjack_Simulator_CasinoMapping m ON m.Simulator_Id = us.Simulator_Id
  JOIN Blackjack_Simulator_Casino c ON c.Casino_Id = m.Casino_Id
  WHERE us.Settings_ID = Settings_Id ORDER BY c.Casino_Name;
END//

CREATE PROCEDURE SP_Blackjack_GetSmulatorIdBySettingsId(IN settingid BIGINT)
BEGIN
  SELECT us.Simulator_Id, us.Settings_ID FROM Blackjack_Simulator_UserSettings us WHERE us.Settings_ID = settingid;
END//

CREATE PROCEDURE SP_Blackjack_getstrategyRebateDetailsBySimulatorid(IN Simulatorid BIGINT)
BEGIN
  SELECT r.* FROM Blackjack_Simulator_Rebate r WHERE r.Simulator_Id = Simulatorid;
END//

CREATE PROCEDURE SP_Blackjack_Strategy_Rebate(IN Simulator_Id BIGINT, IN RebateStart1 INT, IN RebateEnd1 INT,
  IN RebatePercentage1 DECIMAL(18,4), IN RebateStart2 INT, IN RebateEnd2 INT, IN RebatePercentage2 DECIMAL(18,4),
  IN RebateStart3 INT, IN RebateEnd3 INT, IN RebatePercentage3 DECIMAL(18,4), IN PercOfWinStart1 INT, IN PercOfWinEnd1 INT,
  IN PercOfWinPercentage1 DECIMAL(18,4), IN PercOfWinStart2 INT, IN PercOfWinEnd2 INT, IN PercOfWinPercentage2 DECIMAL(18,4),
  IN PercOfWinStart3 INT, IN PercOfWinEnd3 INT, IN PercOfWinPercentage3 DECIMAL(18,4), IN PercCompCostOfBetting DECIMAL(18,4),
  IN PlayerExpenseOfBetting DECIMAL(18,4), IN StartRoleToView INT, IN EndRoleToView INT)
BEGIN
  REPLACE INTO Blackjack_Simulator_Rebate VALUES (Simulator_Id, RebateStart1, RebateEnd1, RebatePercentage1,
    RebateStart2, RebateEnd2, RebatePercentage2, RebateStart3, RebateEnd3, RebatePercentage3, PercOfWinStart1,
    PercOfWinEnd1, PercOfWinPercentage1, PercOfWinStart2, PercOfWinEnd2, PercOfWinPercentage2, PercOfWinStart3,
    PercOfWinEnd3, PercOfWinPercentage3, PercCompCostOfBetting, PlayerExpenseOfBetting, StartRoleToView, EndRoleToView);
END//

CREATE PROCEDURE SP_Blackjack_RebateUpdate(IN Simulator_Id BIGINT, IN RebateStart1 INT, IN RebateEnd1 INT,
  IN RebatePercentage1 DECIMAL(18,4), IN RebateStart2 INT, IN RebateEnd2 INT, IN RebatePercentage2 DECIMAL(18,4),
  IN RebateStart3 INT, IN RebateEnd3 INT, IN RebatePercentage3 DECIMAL(18,4), IN PercOfWinStart1 INT, IN PercOfWinEnd1 INT,
  IN PercOfWinPercentage1 DECIMAL(18,4), IN PercOfWinStart2 INT, IN PercOfWinEnd2 INT, IN PercOfWinPercentage2 DECIMAL(18,4),
  IN PercOfWinStart3 INT, IN PercOfWinEnd3 INT, IN PercOfWinPercentage3 DECIMAL(18,4), IN PercCompCostOfBetting DECIMAL(18,4),
  IN PlayerExpenseOfBetting DECIMAL(18,4), IN StartRoleToView INT, IN EndRoleToView INT)
BEGIN
  CALL SP_Blackjack_Strategy_Rebate(Simulator_Id, RebateStart1, RebateEnd1, RebatePercentage1, RebateStart2, RebateEnd2,
    RebatePercentage2, RebateStart3, RebateEnd3, RebatePercentage3, PercOfWinStart1, PercOfWinEnd1, PercOfWinPercentage1,
    PercOfWinStart2, PercOfWinEnd2, PercOfWinPercentage2, PercOfWinStart3, PercOfWinEnd3, PercOfWinPercentage3,
    PercCompCostOfBetting, PlayerExpenseOfBetting, StartRoleToView, EndRoleToView);
END//

CREATE PROCEDURE SP_Blackjack_InsertSimulatorDetails(IN UandAid BIGINT, IN username VARCHAR(100), IN Rolename VARCHAR(100),
  IN strategy BIGINT, IN simulatorname VARCHAR(200), IN OnOfrounds BIGINT, IN Description TEXT, IN NoofGames INT)
BEGIN
  INSERT INTO Blackjack_Simulator_SimulateDetails (UandAid, UserName, RoleName, Strategy, SimulatorName, NoOfRounds, Description, NoofGames)
  VALUES (UandAid, username, Rolename, strategy, simulatorname, OnOfrounds, Description, NoofGames);
END//

CREATE PROCEDURE SP_Blackjack_updatesimulatedetails(IN simulationid INT, IN OnOfrounds BIGINT)
BEGIN
  UPDATE Blackjack_Simulator_SimulateDetails d SET d.NoOfRounds = OnOfrounds WHERE d.SimulationId = simulationid;
END//

-- A user's log (Type 'User') or, for an administrator, every log row (any other Type).
CREATE PROCEDURE Sp_GetSimulatorDetails(IN userid BIGINT, IN Type VARCHAR(50))
BEGIN
  SELECT d.* FROM Blackjack_Simulator_SimulateDetails d
  WHERE Type <> 'User' OR d.UandAid = userid ORDER BY d.SimulationId DESC;
END//

CREATE PROCEDURE GetnoofRoundById(IN Simulationid INT)
BEGIN
  SELECT d.SimulationId, d.NoOfRounds, d.NoofGames FROM Blackjack_Simulator_SimulateDetails d WHERE d.SimulationId = Simulationid;
END//

CREATE PROCEDURE Sp_BlackJack_DeleteSimulateDetailsByid(IN Simulationid INT)
BEGIN
  DELETE d FROM Blackjack_Simulator_SimulateDetails d WHERE d.SimulationId = Simulationid;
END//

CREATE PROCEDURE SP_Blackjack_DeleteAllSimulationDetails()
BEGIN
  DELETE FROM Blackjack_Simulator_SimulateDetails;
END//

CREATE PROCEDURE SP_Blackjack_GetUsernameWiseUserid(IN username VARCHAR(100))
BEGIN
  SELECT u.User_ID, u.User_Name FROM Blackjack_Simulator_User u WHERE u.User_Name = username;
END//

CREATE PROCEDURE Sp_GetRolename(IN priority BIGINT)
BEGIN
  SELECT r.Role_Id, r.Role_Name FROM Blackjack_Roles r WHERE r.Priroty = priority;
END//

CREATE PROCEDURE Sp_GetUsername(IN userid BIGINT)
BEGIN
  SELECT u.User_ID, u.User_Name FROM Blackjack_Simulator_User u WHERE u.User_ID = userid;
END//

DELIMITER ;
