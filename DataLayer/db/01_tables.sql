-- The BlackJack database's tables, in MariaDB's dialect (SQL Server's stand-in runs them there).
-- BOOLEAN columns stand for SQL Server's bit.

CREATE TABLE Blackjack_Roles (
  Role_Id BIGINT AUTO_INCREMENT PRIMARY KEY,
  Role_Name VARCHAR(100) NOT NULL,
  Role_Description VARCHAR(500),
  Priroty INT NOT NULL
);

CREATE TABLE Blackjack_Simulator_User (
  User_ID BIGINT AUTO_INCREMENT PRIMARY KEY,
  Role_Id BIGINT,
  User_Name VARCHAR(100),
  Email VARCHAR(200),
  Password VARCHAR(100),
  First_Name VARCHAR(100),
  Last_Name VARCHAR(100),
  Address VARCHAR(500),
  City VARCHAR(100),
  State VARCHAR(100),
  Country VARCHAR(100),
  Zip VARCHAR(20),
  Home_Phone BIGINT,
  Mobile_No BIGINT,
  Phone_No BIGINT,
  Casino_Offer INT,
  Favourite_Casino VARCHAR(200),
  Casino_Id BIGINT,
  Casino_Name VARCHAR(200),
  CasinoName VARCHAR(200),
  Favourite_Game VARCHAR(200),
  Max_Range BIGINT,
  Min_Range BIGINT,
  Misc_Notes TEXT,
  Games_Offered VARCHAR(500),
  Question VARCHAR(500),
  Active BOOLEAN NOT NULL DEFAULT 0,
  Mail_Code VARCHAR(100),
  Maximum_Player BIGINT,
  Contact_Name VARCHAR(100),
  Contact_Email VARCHAR(200),
  Contact_Phone VARCHAR(50),
  Website VARCHAR(200),
  Books_Wrote VARCHAR(500),
  UserType VARCHAR(50),
  MaxUserStrategies BIGINT,
  MaxUserSavePerStrategy BIGINT,
  MaxRoundsRunAllowed BIGINT,
  SubscriptionFee BIGINT,
  SubscriptionFeePer VARCHAR(50),
  SubscriptionStartDate DATETIME,
  SubscriptionEndDate DATETIME,
  AdminNotes TEXT,
  Last_Login DATETIME,
  Created_Date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

CREATE TABLE Blackjack_Simulators (
  Simulator_Id BIGINT AUTO_INCREMENT PRIMARY KEY,
  Simulator_Name VARCHAR(200),
  Simulator_Description TEXT,
  Role_ID BIGINT,
  UserId BIGINT,
  Created_Date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

CREATE TABLE Blackjack_SimulatorMapping (
  Map_Id BIGINT AUTO_INCREMENT PRIMARY KEY,
  Role_Id BIGINT NOT NULL,
  Simulator_Id BIGINT NOT NULL
);

CREATE TABLE Blackjack_SecurityQA (
  Question_Id BIGINT AUTO_INCREMENT PRIMARY KEY,
  Question VARCHAR(500) NOT NULL,
  Answer VARCHAR(500) NOT NULL
);

CREATE TABLE Blackjack_Forum_Command (
  Command_ID BIGINT AUTO_INCREMENT PRIMARY KEY,
  Simulator_Id BIGINT,
  Topic_Name VARCHAR(500),
  Post_User_Id BIGINT,
  Created_Date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

CREATE TABLE Blackjack_Forum_Post (
  Post_Id BIGINT AUTO_INCREMENT PRIMARY KEY,
  Command_ID BIGINT NOT NULL,
  Post_User_Id BIGINT,
  Command TEXT,
  Is_Deleted BOOLEAN NOT NULL DEFAULT 0,
  Created_Date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

-- The option lists that the rule screens choose from.
CREATE TABLE Blackjack_Simulator_Decks (Decks_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Decks_Size INT NOT NULL);
CREATE TABLE Blackjack_Simulator_Penetration (Penetration_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Shuffle_AT INT NOT NULL);
CREATE TABLE Blackjack_Simulator_Pay (Blackjack_PayID BIGINT AUTO_INCREMENT PRIMARY KEY, Blackjack_Pay VARCHAR(20) NOT NULL, Pay_Value DECIMAL(6,2) NOT NULL);
CREATE TABLE Blackjack_Simulator_DlrHit (Dlr_Hit_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Dlr_Hit_Soft VARCHAR(50) NOT NULL, Dlr_Hit_Code VARCHAR(1) NOT NULL);
CREATE TABLE Blackjack_Simulator_DoubleAfter (DoubleAfter_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Double_After VARCHAR(50) NOT NULL, Double_After_Code VARCHAR(1) NOT NULL);
CREATE TABLE Blackjack_Simulator_Surrender (Surrender_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Surrender_Name VARCHAR(50) NOT NULL, Surrender_Code VARCHAR(1) NOT NULL);
CREATE TABLE Blackjack_Simulator_EvenMoney (Even_Money_ID VARCHAR(10) PRIMARY KEY, Even_Money VARCHAR(100) NOT NULL);
CREATE TABLE Blackjack_Simulator_Insurance (Insurance_Id VARCHAR(10) PRIMARY KEY, Insurance VARCHAR(100) NOT NULL);
CREATE TABLE Blackjack_Simulator_GameStyle (Game_StyleID BIGINT AUTO_INCREMENT PRIMARY KEY, Game_Style VARCHAR(100) NOT NULL, Game_Style_Code VARCHAR(1) NOT NULL);
CREATE TABLE Blackjack_Simulator_Players (Player_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Players INT NOT NULL);
CREATE TABLE Blackjack_Simulator_Hands (Hands_Id BIGINT AUTO_INCREMENT PRIMARY KEY, HandsPerRound INT NOT NULL);
CREATE TABLE Blackjack_Simulator_MaxSplit (Max_Split_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Max_Split_Allowed INT NOT NULL);
CREATE TABLE Blackjack_Simulator_SplitAces (Split_Aces_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Split_Aces_Allowed INT NOT NULL);
CREATE TABLE Blackjack_Simulator_Shuffled (Show_ShuffleID BIGINT AUTO_INCREMENT PRIMARY KEY, Show_Shuffle VARCHAR(50) NOT NULL, Show_Shuffle_Code VARCHAR(1) NOT NULL);
CREATE TABLE Blackjack_Simulator_BetAmount (BetAmount_Id BIGINT AUTO_INCREMENT PRIMARY KEY, BetAmount INT NOT NULL);
CREATE TABLE Blackjack_Simulator_CountStartEnd (Count_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Count_Value INT NOT NULL);
CREATE TABLE Blackjack_Simulator_IncludeDouble (Include_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Include_Double VARCHAR(50) NOT NULL, Include_Code VARCHAR(1) NOT NULL);
CREATE TABLE Blackjack_Simulator_20Cards (Card_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Card_Name VARCHAR(10) NOT NULL, Card_Code VARCHAR(1) NOT NULL);
CREATE TABLE Blackjack_Simulator_AdminOption (Admin_OptionId BIGINT AUTO_INCREMENT PRIMARY KEY, Option_Text VARCHAR(100) NOT NULL);
-- Card weights as Results.page_load reads them: "whole.fraction" text for ace, 2 ... 9, ten.
CREATE TABLE Blackjack_Simulator_CardCounting (Card_Counting_Id BIGINT AUTO_INCREMENT PRIMARY KEY,
  Counting_Name VARCHAR(100) NOT NULL, Card_A VARCHAR(10), Card_2 VARCHAR(10), Card_3 VARCHAR(10), Card_4 VARCHAR(10),
  Card_5 VARCHAR(10), Card_6 VARCHAR(10), Card_7 VARCHAR(10), Card_8 VARCHAR(10), Card_9 VARCHAR(10), Card_10 VARCHAR(10),
  Start_Count VARCHAR(10));
-- Strategy charts: character total*10 + dealer up card (ace 1, ten 10) is Y where the action is taken.
CREATE TABLE Blackjack_Simulator_Split (Split_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Split_Name VARCHAR(100) NOT NULL, Split_Code TEXT NOT NULL);
CREATE TABLE Blackjack_Simulator_DoubleHard (DoubleHard_Id BIGINT AUTO_INCREMENT PRIMARY KEY, DoubleHard_Name VARCHAR(100) NOT NULL, DoubleHard_Code TEXT NOT NULL);
CREATE TABLE Blackjack_Simulator_DoubleHitSoft (DoubleHitSoft_Id BIGINT AUTO_INCREMENT PRIMARY KEY, DoubleHitSoft_Name VARCHAR(100) NOT NULL, DoubleHitSoft_Code TEXT NOT NULL);
CREATE TABLE Blackjack_Simulator_Hit (Hit_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Hit_Name VARCHAR(100) NOT NULL, Hit_Code TEXT NOT NULL, HitSoft_Code TEXT NOT NULL);
CREATE TABLE Blackjack_Simulator_SurrenderGame (SurrenderGame_Id BIGINT AUTO_INCREMENT PRIMARY KEY, SurrenderGame_Name VARCHAR(100) NOT NULL, SurrenderGame_Code TEXT NOT NULL);

CREATE TABLE Blackjack_Simulator_Casino (Casino_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Casino_Name VARCHAR(200) NOT NULL);
CREATE TABLE Blackjack_Simulator_CasinoMapping (Casino_MapId BIGINT AUTO_INCREMENT PRIMARY KEY,
  Simulator_Id BIGINT NOT NULL, Casino_Id BIGINT NOT NULL);

CREATE TABLE Blackjack_Simulator_Rebate (Simulator_Id BIGINT PRIMARY KEY,
  RebateStart1 INT, RebateEnd1 INT, RebatePercentage1 DECIMAL(18,4), RebateStart2 INT, RebateEnd2 INT,
  RebatePercentage2 DECIMAL(18,4), RebateStart3 INT, RebateEnd3 INT, RebatePercentage3 DECIMAL(18,4),
  PercOfWinStart1 INT, PercOfWinEnd1 INT, PercOfWinPercentage1 DECIMAL(18,4), PercOfWinStart2 INT, PercOfWinEnd2 INT,
  PercOfWinPercentage2 DECIMAL(18,4), PercOfWinStart3 INT, PercOfWinEnd3 INT, PercOfWinPercentage3 DECIMAL(18,4),
  PercCompCostOfBetting DECIMAL(18,4), PlayerExpenseOfBetting DECIMAL(18,4), StartRoleToView INT, EndRoleToView INT);

-- The strategies a user has picked from those the administrators offer.
CREATE TABLE Blackjack_Simulator_AdminStrategyByUser (Id BIGINT AUTO_INCREMENT PRIMARY KEY,
  User_Id BIGINT NOT NULL, Simulator_Id BIGINT NOT NULL);

-- The simulation log.
CREATE TABLE Blackjack_Simulator_SimulateDetails (SimulationId BIGINT AUTO_INCREMENT PRIMARY KEY,
  UandAid BIGINT, UserName VARCHAR(100), RoleName VARCHAR(100), Strategy BIGINT, SimulatorName VARCHAR(200),
  NoOfRounds BIGINT, Description TEXT, NoofGames INT, Simulated_Date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP);
CREATE TABLE Blackjack_Simulator_UserSettings (
  Settings_ID BIGINT AUTO_INCREMENT PRIMARY KEY,
  Rounds TEXT,
  Bet_Amount DECIMAL(18,4),
  Comments_First TEXT,
  Comments_Second TEXT,
  Split TEXT,
  Double_Hard TEXT,
  Hit TEXT,
  Double_Hit_Soft TEXT,
  Surrender TEXT,
  Display_Details_ID BIGINT,
  Decks_Id BIGINT,
  Penetration_Id BIGINT,
  Max_Split BIGINT,
  Split_Aces BIGINT,
  DoubleAfter_Id BIGINT,
  Blackjack_PayID BIGINT,
  Show_ShuffleID BIGINT,
  Surrender_Id BIGINT,
  Dlr_Hit_Id BIGINT,
  Even_Money_ID TEXT,
  Insurance_Id TEXT,
  Game_StyleID BIGINT,
  Player_Id BIGINT,
  UserId BIGINT,
  UserName TEXT,
  Simulator_Id BIGINT,
  G1_Start DOUBLE,
  G1_End DOUBLE,
  G1_BetAmount DECIMAL(18,4),
  G1_Include TEXT,
  G2_Start DOUBLE,
  G2_End DOUBLE,
  G2_BetAmount DECIMAL(18,4),
  G2_Include TEXT,
  G3_Start DOUBLE,
  G3_End DOUBLE,
  G3_BetAmount DECIMAL(18,4),
  G3_Include TEXT,
  G4_Start DOUBLE,
  G4_End DOUBLE,
  G4_BetAmount DECIMAL(18,4),
  G4_Include TEXT,
  G5_Start DOUBLE,
  G5_End DOUBLE,
  G5_BetAmount DECIMAL(18,4),
  G5_Include TEXT,
  G6_Start DOUBLE,
  G6_End DOUBLE,
  G6_BetAmount DECIMAL(18,4),
  G6_Include TEXT,
  G7_Start DOUBLE,
  G7_End DOUBLE,
  G7_BetAmount DECIMAL(18,4),
  G7_Include TEXT,
  G8_Start DOUBLE,
  G8_End DOUBLE,
  G8_BetAmount DECIMAL(18,4),
  G8_Include TEXT,
  G9_Start DOUBLE,
  G9_End DOUBLE,
  G9_BetAmount DECIMAL(18,4),
  G9_Include TEXT,
  G10_Start DOUBLE,
  G10_End DOUBLE,
  G10_BetAmount DECIMAL(18,4),
  G10_Include TEXT,
  G11_Start DOUBLE,
  G11_End DOUBLE,
  G11_BetAmount DECIMAL(18,4),
  G11_Include TEXT,
  G12_Start DOUBLE,
  G12_End DOUBLE,
  G12_BetAmount DECIMAL(18,4),
  G12_Include TEXT,
  G13_Start DOUBLE,
  G13_End DOUBLE,
  G13_BetAmount DECIMAL(18,4),
  G13_Include TEXT,
  Card_Counting_Id BIGINT,
  TrueCountShuffle BIGINT,
  Option_Text TEXT,
  Admin_OptionId BIGINT,
  Double_On2Cards TEXT,
  G14_Start DOUBLE,
  G14_End DOUBLE,
  G14_BetAmount DECIMAL(18,4),
  G14_Include TEXT,
  G15_Start DOUBLE,
  G15_End DOUBLE,
  G15_BetAmount DECIMAL(18,4),
  G15_Include TEXT,
  G16_Start DOUBLE,
  G16_End DOUBLE,
  G16_BetAmount DECIMAL(18,4),
  G16_Include TEXT,
  G17_Start DOUBLE,
  G17_End DOUBLE,
  G17_BetAmount DECIMAL(18,4),
  G17_Include TEXT,
  G18_Start DOUBLE,
  G18_End DOUBLE,
  G18_BetAmount DECIMAL(18,4),
  G18_Include TEXT,
  G19_Start DOUBLE,
  G19_End DOUBLE,
  G19_BetAmount DECIMAL(18,4),
  G19_Include TEXT,
  G20_Start DOUBLE,
  G20_End DOUBLE,
  G20_BetAmount DECIMAL(18,4),
  G20_Include TEXT,
  G21_Start DOUBLE,
  G21_End DOUBLE,
  G21_BetAmount DECIMAL(18,4),
  G21_Include TEXT,
  G22_Start DOUBLE,
  G22_End DOUBLE,
  G22_BetAmount DECIMAL(18,4),
  G22_Include TEXT,
  G23_Start DOUBLE,
  G23_End DOUBLE,
  G23_BetAmount DECIMAL(18,4),
  G23_Include TEXT,
  G24_Start DOUBLE,
  G24_End DOUBLE,
  G24_BetAmount DECIMAL(18,4),
  G24_Include TEXT,
  HandsPerRound INT,
  Tips_Per_Hour BIGINT,
  Expense_Income DECIMAL(18,4),
  Max_Bet BIGINT,
  Display_To_Public TEXT,
  Rounds_HL TEXT,
  Bet_Amount_HL DECIMAL(18,4),
  Player_Id_HL BIGINT,
  Rounds_HL2 TEXT,
  Bet_Amount_HL2 DECIMAL(18,4),
  Player_Id_HL2 BIGINT,
  Rounds_HL3 TEXT,
  Bet_Amount_HL3 DECIMAL(18,4),
  Player_Id_HL3 BIGINT,
  Range_Description_1 TEXT,
  Range_Description_2 TEXT,
  Range_Description_3 TEXT,
  BankRole_Per_Player BIGINT,
  Header_Unlimited INT,
  Strategy_Type TEXT,
  Win1 DECIMAL(18,4),
  Win2 DECIMAL(18,4),
  Win3 DECIMAL(18,4),
  Win4 DECIMAL(18,4),
  Win5 DECIMAL(18,4),
  Win6 DECIMAL(18,4),
  Win7 DECIMAL(18,4),
  Win8 DECIMAL(18,4),
  Win9 DECIMAL(18,4),
  Win10 DECIMAL(18,4),
  Win11 DECIMAL(18,4),
  Win12 DECIMAL(18,4),
  Win13 DECIMAL(18,4),
  Win14 DECIMAL(18,4),
  Win15 DECIMAL(18,4),
  Win16 DECIMAL(18,4),
  Win17 DECIMAL(18,4),
  Win18 DECIMAL(18,4),
  Win19 DECIMAL(18,4),
  Win20 DECIMAL(18,4),
  Lose1 DECIMAL(18,4),
  Lose2 DECIMAL(18,4),
  Lose3 DECIMAL(18,4),
  Lose4 DECIMAL(18,4),
  Lose5 DECIMAL(18,4),
  Lose6 DECIMAL(18,4),
  Lose7 DECIMAL(18,4),
  Lose8 DECIMAL(18,4),
  Lose9 DECIMAL(18,4),
  Lose10 DECIMAL(18,4),
  Lose11 DECIMAL(18,4),
  Lose12 DECIMAL(18,4),
  Lose13 DECIMAL(18,4),
  Lose14 DECIMAL(18,4),
  Lose15 DECIMAL(18,4),
  Lose16 DECIMAL(18,4),
  Lose17 DECIMAL(18,4),
  Lose18 DECIMAL(18,4),
  Lose19 DECIMAL(18,4),
  Lose20 DECIMAL(18,4),
  ClearWinLose BOOLEAN,
  Reset_AfterNoofWin INT,
  Reset_AfterNoofLoss INT,
  ExtraHDoubleTC_8_5 INT,
  Simulator_NoDoubleTC_9_3 INT,
  ExtraSoftTC_A2plus_4 INT,
  ExtraHDoubleTC_8_6 INT,
  NodoubleTC_9_4 INT,
  ExtrasoftdoubleTC_Aplus3_4 INT,
  ExtrasoftdoubleTC_9_2 INT,
  NodoubleTC_10_8 INT,
  ExtrasoftdoubleTC_Aplus7_2 INT,
  ExtraHarddoubleTC_11_11 INT,
  NodoubleTC_10_9 INT,
  ExtrasoftdoubleTC_Aplus8_5 INT,
  NodoubleTC_11_10 INT,
  ExtrasoftdoubleTC_Aplus8_6 INT,
  NodoubleTC_11_11 INT,
  NoSplitTC_2_2_2 INT,
  ExtraSplitTC_22_2 INT,
  NosurrenderTC_15_10 INT,
  NoSplitTC_2_2_3 INT,
  ExtraSplitTC_33_8 INT,
  NosurrenderTC_15_11 INT,
  NoSplitTC_3_3_2 INT,
  ExtraSplitTC_44_4 INT,
  NosurrenderTC_16_9 INT,
  NoSplitTC_3_3_3 INT,
  ExtraSplitTC_99_7 INT,
  NosurrenderTC_16_10 INT,
  NoSplitTC_6_6_2 INT,
  ExtraSplitTC_10_10_10 INT,
  NosurrenderTC_16_11 INT,
  NoSplitTC_6_6_3 INT,
  ExtraSurrenderTC_14_10 INT,
  ExtraStayTC_12_2 INT,
  ExtraSurrenderTC_14_11 INT,
  ExtraStayTC_12_3 INT,
  ExtraSurrenderTC_15_8 INT,
  ExtraStayTC_12_4 INT,
  ExtraSurrenderTC_16_9 INT,
  ExtraStayTC_13_2 INT,
  ExtraSplitTC_13_3 INT,
  ExtraSplitTC_13_4 INT,
  ExtraSplitTC_14_10 INT,
  ExtraSplitTC_15_8 INT,
  ExtraSplitTC_15_9 INT,
  Simulator_ExtraSplitTC_15_10 INT,
  Simulator_ExtraSplitTC_15_11 INT,
  Simulator_ExtraSplitTC_16_8 INT,
  Simulator_ExtraSplitTC_16_9 INT,
  Simulator_ExtraSplitTC_16_10 INT,
  Simulator_ExtraSplitTC_16_11 INT,
  Variation TEXT,
  Forcecard_1 TEXT,
  Forcecard_2 TEXT,
  Forcecard_3 TEXT,
  Forcecard_4 TEXT,
  Forcecard_5 TEXT,
  Forcecard_6 TEXT,
  Forcecard_7 TEXT,
  Forcecard_8 TEXT,
  Forcecard_9 TEXT,
  Forcecard_10 TEXT,
  Forcecard_11 TEXT,
  Forcecard_12 TEXT,
  Forcecard_13 TEXT,
  Forcecard_14 TEXT,
  Forcecard_15 TEXT,
  Forcecard_16 TEXT,
  Forcecard_17 TEXT,
  Forcecard_18 TEXT,
  Forcecard_19 TEXT,
  Forcecard_20 TEXT,
  Counting_Method_Id INT,
  Is_Active BOOLEAN NOT NULL DEFAULT 1,
  Created_Date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

CREATE TABLE Blackjack_Simulator_AlternateData (Settings_ID BIGINT PRIMARY KEY, HandsPerRound INT,
  Tips_Per_Hour BIGINT, Expense_Income DECIMAL(18,2), Sim_Dealer_Ern_Per_round DECIMAL(18,2), PerHour DECIMAL(18,2),
  PerRound DECIMAL(18,2), PerHand DECIMAL(18,2), TotalRound DECIMAL(18,2), Simulated_New_Dealer_Earning_Per_Hour DECIMAL(18,2),
  Per_Hour_Per_Player DECIMAL(18,2));
CREATE TABLE Blackjack_Simulator_No_Of_Game (Settings_Id BIGINT PRIMARY KEY, No_Of_Game BIGINT NOT NULL DEFAULT 0);
CREATE TABLE Blackjack_Simulator_SaveResult (Save_ID BIGINT AUTO_INCREMENT PRIMARY KEY, Settings_ID BIGINT,
  Configration_Name TEXT, Simulator_Name VARCHAR(200), Simulator_Description TEXT, Start_Time DATETIME, End_Time DATETIME,
  CRounds BIGINT NOT NULL DEFAULT 0, GRounds BIGINT NOT NULL DEFAULT 0);
CREATE TABLE Blackjack_ResultFinal (Result_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Save_ID BIGINT NOT NULL,
  Player_Seq VARCHAR(50), Player_dealer_flag VARCHAR(10), Win_Lost_Amount DECIMAL(18,2), EV DECIMAL(18,4),
  TOTAL_BETS DECIMAL(18,2), BUST DECIMAL(18,4), BLACKJACK DECIMAL(18,4), WORST_STRIKE VARCHAR(20), BEST_STRIKE VARCHAR(20), LOWEST DECIMAL(18,2),
  HIGHEST DECIMAL(18,2), Game_No INT, Session_Id VARCHAR(50), Active BOOLEAN NOT NULL DEFAULT 1, RecordType VARCHAR(20));

-- Count ranges: bands of win/loss, highest and lowest bank per simulator, in 21 sets.
CREATE TABLE Blackjack_Simulator_WinLose_Range (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_Highest_Range (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_Lowest_Range (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_WinLose_Range_2 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_Highest_Range_2 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_Lowest_Range_2 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_WinLose_Range_3 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_Highest_Range_3 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_Lowest_Range_3 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_WinLose_Range_4 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_Highest_Range_4 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_Lowest_Range_4 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_WinLose_Range_5 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_Highest_Range_5 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_Lowest_Range_5 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_WinLose_Range_6 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_Highest_Range_6 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_Lowest_Range_6 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_WinLose_Range_7 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_Highest_Range_7 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_Lowest_Range_7 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_WinLose_Range_8 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_Highest_Range_8 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_Lowest_Range_8 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_WinLose_Range_9 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_Highest_Range_9 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_Lowest_Range_9 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_WinLose_Range_10 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_Highest_Range_10 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_Lowest_Range_10 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_WinLose_Range_11 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_Highest_Range_11 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_Lowest_Range_11 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_WinLose_Range_12 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_Highest_Range_12 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_Lowest_Range_12 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_WinLose_Range_13 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_Highest_Range_13 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_Lowest_Range_13 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_WinLose_Range_14 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_Highest_Range_14 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_Lowest_Range_14 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_WinLose_Range_15 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_Highest_Range_15 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_Lowest_Range_15 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_WinLose_Range_16 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_Highest_Range_16 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_Lowest_Range_16 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_WinLose_Range_17 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_Highest_Range_17 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_Lowest_Range_17 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_WinLose_Range_18 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_Highest_Range_18 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_Lowest_Range_18 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_WinLose_Range_19 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_Highest_Range_19 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_Lowest_Range_19 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_WinLose_Range_20 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_Highest_Range_20 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_Lowest_Range_20 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_WinLose_Range_21 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_Highest_Range_21 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
CREATE TABLE Blackjack_Simulator_Lowest_Range_21 (Range_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Simulator_Id BIGINT NOT NULL, Start_Range DOUBLE NOT NULL, End_Range DOUBLE NOT NULL, Count_Range BIGINT NOT NULL DEFAULT 0, KEY (Simulator_Id));
-- Results that fell in no band.
CREATE TABLE TestRange (Id BIGINT AUTO_INCREMENT PRIMARY KEY, Winlosss VARCHAR(100), Forwhich VARCHAR(50));

-- Counting statistics of a save (ResultCount, BustCount) and their sums per settings id
-- (RoutineCount, AlternateBusterCount) that Results.page_load keeps after its games.
CREATE TABLE Blackjack_Simulator_ResultCount (Count_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Save_ID BIGINT NOT NULL,
  Save_Cards VARCHAR(10), Save_From DOUBLE, Save_To DOUBLE, Save_Occurs DOUBLE, Save_OccursPercent DOUBLE, Save_EV DOUBLE,
  KEY (Save_ID));
CREATE TABLE Blackjack_Simulator_BustCount (Bust_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Save_ID BIGINT NOT NULL,
  Save_Cards VARCHAR(10), Bust_From DOUBLE, Bust_To DOUBLE, No_Bust BIGINT, Bust_3 BIGINT, Bust_4 BIGINT, Bust_5 BIGINT,
  Bust_6 BIGINT, Bust_7 BIGINT, Bust_8 BIGINT, KEY (Save_ID));
CREATE TABLE Blackjack_Simulator_RoutineCount (Routine_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Settings_ID BIGINT NOT NULL,
  Save_Id BIGINT, Save_Cards VARCHAR(10), Save_From DOUBLE, Save_To DOUBLE, Save_Occurs DOUBLE, Save_OccursPercent DOUBLE,
  Save_EV DOUBLE, Simulator_Name VARCHAR(200), Simulator_Description TEXT, GRounds DOUBLE, KEY (Settings_ID));
CREATE TABLE Blackjack_Simulator_AlternateBusterCount (Buster_Id BIGINT AUTO_INCREMENT PRIMARY KEY, Settings_ID BIGINT NOT NULL,
  Save_Id BIGINT, Save_Cards VARCHAR(10), Bust_From DOUBLE, Bust_To DOUBLE, No_Bust BIGINT, Bust_3 BIGINT, Bust_4 BIGINT,
  Bust_5 BIGINT, Bust_6 BIGINT, Bust_7 BIGINT, Bust_8 BIGINT, KEY (Settings_ID));

-- Notes: the note types an administrator sets up (with the role priorities that may post, read and
-- reply, and photo and length limits), the subjects posted under them, and the replies.
CREATE TABLE Blackjack_AdminNotes (Note_Id BIGINT AUTO_INCREMENT PRIMARY KEY, NoteType VARCHAR(200),
  Minimum_Role_ToPost INT, Minimum_Role_ToRead INT, Minimum_Role_ToReply INT, Maximum_Role_ToPost INT,
  Maximum_Role_ToRead INT, Maximum_Role_ToReply INT, Maximum_Photo_Allowed INT, Maximum_Photo_InReply INT,
  Maximum_Length_Reply INT, Maximum_Length_Text INT,
  Generic_Header_1 VARCHAR(500),
  Generic_Header_2 VARCHAR(500),
  Generic_Header_3 VARCHAR(500),
  Generic_Header_4 VARCHAR(500),
  Generic_Header_5 VARCHAR(500),
  Generic_Header_6 VARCHAR(500),
  Generic_Header_7 VARCHAR(500),
  Generic_Header_8 VARCHAR(500),
  Generic_Header_9 VARCHAR(500),
  Generic_Header_10 VARCHAR(500),
  Text_Url_1 VARCHAR(500), Text_Url_2 VARCHAR(500), Text_Url_3 VARCHAR(500),
  Created_Date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP);
CREATE TABLE Blackjack_UserNotes (User_NoteId BIGINT AUTO_INCREMENT PRIMARY KEY, Note_Id BIGINT NOT NULL,
  Posted_By BIGINT, Posted_Date VARCHAR(50), Subject VARCHAR(500),
  Generic_Header_text_1 TEXT,
  Generic_Header_text_2 TEXT,
  Generic_Header_text_3 TEXT,
  Generic_Header_text_4 TEXT,
  Generic_Header_text_5 TEXT,
  Generic_Header_text_6 TEXT,
  Generic_Header_text_7 TEXT,
  Generic_Header_text_8 TEXT,
  Generic_Header_text_9 TEXT,
  Generic_Header_text_10 TEXT,
  Generic_Header_Picture_1 VARCHAR(500), expiredate DATE, Text_Url_1 VARCHAR(500), Text_Url_2 VARCHAR(500),
  Text_Url_3 VARCHAR(500), Post TEXT, active_sub BOOLEAN NOT NULL DEFAULT 1, KEY (Note_Id));
CREATE TABLE Blackjack_UserNotes_Reply (Reply_Id BIGINT AUTO_INCREMENT PRIMARY KEY, User_NoteId BIGINT NOT NULL,
  User_Id BIGINT, Command TEXT, Image VARCHAR(500), Reply_Date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP, KEY (User_NoteId));
