-- Seed rows that the jobs need: the three roles whose priorities Results.page_load names.
INSERT INTO Blackjack_Roles (Role_Name, Role_Description, Priroty) VALUES
  ('User', 'Plays the simulators', 1),
  ('Admin', 'Keeps simulators, users and notes', 5),
  ('SuperAdmin', 'Keeps everything, roles included', 9);

-- The option lists that the rule screens choose from, with the values Results.page_load understands.
INSERT INTO Blackjack_Simulator_Decks (Decks_Size) VALUES (1), (2), (4), (6), (8);
INSERT INTO Blackjack_Simulator_Penetration (Shuffle_AT) VALUES (50), (60), (65), (70), (75), (80), (85), (90);
INSERT INTO Blackjack_Simulator_Pay (Blackjack_Pay, Pay_Value) VALUES ('3 to 2', 1.5), ('6 to 5', 1.2), ('1 to 1', 1);
INSERT INTO Blackjack_Simulator_DlrHit (Dlr_Hit_Soft, Dlr_Hit_Code) VALUES ('Dealer hits soft 17', 'Y'), ('Dealer stands on soft 17', 'N');
INSERT INTO Blackjack_Simulator_DoubleAfter (Double_After, Double_After_Code) VALUES ('Double after split', 'Y'), ('No double after split', 'N');
INSERT INTO Blackjack_Simulator_Surrender (Surrender_Name, Surrender_Code) VALUES ('No surrender', 'N'), ('Late surrender', 'L'), ('Surrender any time', 'T');
INSERT INTO Blackjack_Simulator_GameStyle (Game_Style, Game_Style_Code) VALUES ('Standard', 'S'), ('No bust with three cards', 'N'), ('No bust with any cards, blackjack pays 1 to 1', 'C');
INSERT INTO Blackjack_Simulator_Players (Players) VALUES (1), (2), (3), (4), (5), (6), (7);
INSERT INTO Blackjack_Simulator_Hands (HandsPerRound) VALUES (40), (50), (60), (70), (80), (100);
INSERT INTO Blackjack_Simulator_MaxSplit (Max_Split_Allowed) VALUES (1), (2), (3), (4);
INSERT INTO Blackjack_Simulator_SplitAces (Split_Aces_Allowed) VALUES (1), (2), (3), (4);
INSERT INTO Blackjack_Simulator_Shuffled (Show_Shuffle, Show_Shuffle_Code) VALUES ('Show the shuffled shoe', 'Y'), ('Hide the shuffled shoe', 'N');
INSERT INTO Blackjack_Simulator_BetAmount (BetAmount) VALUES (1), (5), (10), (25), (50), (100);
INSERT INTO Blackjack_Simulator_CountStartEnd (Count_Value) VALUES (-10), (-8), (-6), (-5), (-4), (-3), (-2), (-1), (0), (1), (2), (3), (4), (5), (6), (8), (10);
INSERT INTO Blackjack_Simulator_IncludeDouble (Include_Double, Include_Code) VALUES ('Include', 'Y'), ('Leave out', 'N');
INSERT INTO Blackjack_Simulator_20Cards (Card_Name, Card_Code) VALUES ('A', 'A'), ('2', '2'), ('3', '3'), ('4', '4'), ('5', '5'),
  ('6', '6'), ('7', '7'), ('8', '8'), ('9', '9'), ('10', 'J'), ('J', 'J');
INSERT INTO Blackjack_Simulator_AdminOption (Option_Text) VALUES ('BJ1');
INSERT INTO Blackjack_Simulator_CardCounting (Counting_Name, Card_A, Card_2, Card_3, Card_4, Card_5, Card_6, Card_7, Card_8, Card_9, Card_10, Start_Count)
VALUES ('Hi-Lo', '-1.0', '1.0', '1.0', '1.0', '1.0', '1.0', '0.0', '0.0', '0.0', '-1.0', '0.0'),
       ('KO', '-1.0', '1.0', '1.0', '1.0', '1.0', '1.0', '1.0', '0.0', '0.0', '-1.0', '0.0'),
       ('Hi-Opt I', '0.0', '0.0', '1.0', '1.0', '1.0', '1.0', '0.0', '0.0', '0.0', '-1.0', '0.0');
INSERT INTO Blackjack_Simulator_EvenMoney (Even_Money_ID, Even_Money) VALUES ('A', 'Always'), ('N', 'Never'), ('R0', 'Running count 0 or more'), ('R1', 'Running count 1 or more'), ('R2', 'Running count 2 or more'), ('R3', 'Running count 3 or more'), ('R4', 'Running count 4 or more'), ('R5', 'Running count 5 or more'), ('T0', 'True count 0 or more'), ('T1', 'True count 1 or more'), ('T2', 'True count 2 or more'), ('T3', 'True count 3 or more'), ('T4', 'True count 4 or more'), ('T5', 'True count 5 or more'), ('T6', 'True count 6 or more'), ('T7', 'True count 7 or more'), ('T8', 'True count 8 or more'), ('T9', 'True count 9 or more'), ('T10', 'True count 10 or more'), ('T11', 'True count 11 or more'), ('T12', 'True count 12 or more'), ('T13', 'True count 13 or more'), ('T14', 'True count 14 or more'), ('T15', 'True count 15 or more');
INSERT INTO Blackjack_Simulator_Insurance (Insurance_Id, Insurance) VALUES ('A', 'Always'), ('N', 'Never'), ('R0', 'Running count 0 or more'), ('R1', 'Running count 1 or more'), ('R2', 'Running count 2 or more'), ('R3', 'Running count 3 or more'), ('R4', 'Running count 4 or more'), ('R5', 'Running count 5 or more'), ('T0', 'True count 0 or more'), ('T1', 'True count 1 or more'), ('T2', 'True count 2 or more'), ('T3', 'True count 3 or more'), ('T4', 'True count 4 or more'), ('T5', 'True count 5 or more'), ('T6', 'True count 6 or more'), ('T7', 'True count 7 or more'), ('T8', 'True count 8 or more'), ('T9', 'True count 9 or more'), ('T10', 'True count 10 or more'), ('T11', 'True count 11 or more'), ('T12', 'True count 12 or more'), ('T13', 'True count 13 or more'), ('T14', 'True count 14 or more'), ('T15', 'True count 15 or more');
INSERT INTO Blackjack_Simulator_Split (Split_Name, Split_Code) VALUES ('Basic strategy', 'NNNNNNNNNNNYYYYYYYYYYNYYYYYYNNNNYYYYYYNNNNNNNYYNNNNNNNNNNNNNNNYYYYYNNNNNYYYYYYNNNYYYYYYYYYYNYYYYYNYYNNNNNNNNNNN');
INSERT INTO Blackjack_Simulator_DoubleHard (DoubleHard_Name, DoubleHard_Code) VALUES ('Basic strategy', 'NNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNYYYYNNNNNYYYYYYYYNNYYYYYYYYY');
INSERT INTO Blackjack_Simulator_DoubleHitSoft (DoubleHitSoft_Name, DoubleHitSoft_Code) VALUES ('Basic strategy', 'NNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNYYNNNNNNNNYYNNNNNNNYYYNNNNNNNYYYNNNNNNYYYYNNNNNNYYYYNNNNNNNNNNNNNNNNNNNNNNNN');
INSERT INTO Blackjack_Simulator_Hit (Hit_Name, Hit_Code, HitSoft_Code) VALUES ('Basic strategy', 'YYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYNNNYYYYYNNNNNYYYYYNNNNNYYYYYNNNNNYYYYYNNNNNYYYYNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNN', 'NNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYYNNNNNNNYYNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNN');
INSERT INTO Blackjack_Simulator_SurrenderGame (SurrenderGame_Name, SurrenderGame_Code) VALUES ('Basic strategy', 'NNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNYYNNNNNNNYYNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNNN');
