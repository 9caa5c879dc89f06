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

CREATE TABLE Blackjack_Simulator_Mapping (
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
