-- Stored procedures of LoginLogic, UserLogic (users and forum), SecurityQuestion and ForumAdminLogic.
DELIMITER //

-- ModeType S: an administrator's login (a role at or above the Admin role's priority); x: any
-- active user's login; U and UserUpdate: a password change, which needs the old password.
CREATE PROCEDURE SP_Blackjack_Simulator_Admin_US(IN UserType VARCHAR(50), IN User_Name VARCHAR(100),
  IN Password VARCHAR(100), IN NewPassword VARCHAR(100), IN ModeType VARCHAR(20))
BEGIN
  IF ModeType IN ('S', 'x') THEN
    SELECT u.User_ID AS User_Id, u.User_Name, u.Password, u.First_Name, u.Last_Name, u.Role_Id, r.Priroty
    FROM Blackjack_Simulator_User u JOIN Blackjack_Roles r ON r.Role_Id = u.Role_Id
    WHERE u.User_Name = User_Name AND u.Password = Password AND u.Active = 1
      AND (ModeType = 'x' OR r.Priroty >= (SELECT MIN(a.Priroty) FROM Blackjack_Roles a WHERE a.Role_Name = 'Admin'));
  ELSEIF ModeType IN ('U', 'UserUpdate') THEN
    UPDATE Blackjack_Simulator_User u SET u.Password = NewPassword
    WHERE u.User_Name = User_Name AND u.Password = Password AND IFNULL(NewPassword, '') <> ''
      AND (UserType IS NULL OR ModeType = 'U' OR u.UserType = UserType);
  END IF;
END//

CREATE PROCEDURE SP_Blackjack_Simulator_Admin_RoleId()
BEGIN
  SELECT r.Role_Id, r.Priroty FROM Blackjack_Roles r WHERE r.Role_Name = 'Admin';
END//

CREATE PROCEDURE Blackjack_Simulator_UserLogIn(IN username VARCHAR(100), IN password VARCHAR(100))
BEGIN
  DECLARE found BIGINT;
  SELECT u.User_ID INTO found FROM Blackjack_Simulator_User u
  WHERE u.User_Name = username AND u.Password = password AND u.Active = 1 LIMIT 1;
  UPDATE Blackjack_Simulator_User u SET u.Last_Login = NOW() WHERE u.User_ID = found;
  SELECT u.User_ID, u.User_Name, u.Password, u.First_Name, u.Last_Name, u.Email, u.Role_Id, r.Priroty, r.Role_Name
  FROM Blackjack_Simulator_User u JOIN Blackjack_Roles r ON r.Role_Id = u.Role_Id WHERE u.User_ID = found;
END//

CREATE PROCEDURE Blackjack_Simulator_ForgotPassword(IN username VARCHAR(200))
BEGIN
  SELECT u.User_ID, u.User_Name, u.Password, u.Email, u.First_Name, u.Last_Name
  FROM Blackjack_Simulator_User u WHERE u.Email = username;
END//

-- Keeps a new mail code (when one is given) on the user with that mail and returns it.
CREATE PROCEDURE Blackjack_Simulator_UserActivate(IN username VARCHAR(200), IN Mail_Code VARCHAR(100))
BEGIN
  IF IFNULL(Mail_Code, '') <> '' THEN
    UPDATE Blackjack_Simulator_User u SET u.Mail_Code = Mail_Code WHERE u.Email = username;
  END IF;
  SELECT u.User_ID, u.User_Name, u.Email, u.First_Name, u.Last_Name, u.Mail_Code, u.Active
  FROM Blackjack_Simulator_User u WHERE u.Email = username;
END//

-- ModeType I registers, U edits, D deletes, M activates by mail code, SELECTCONDITIONAL lists
-- the users not yet activated.
CREATE PROCEDURE SP_Blackjack_Simulator_User_IU(IN User_ID BIGINT, IN Role_Id BIGINT, IN User_Name VARCHAR(100),
  IN Email VARCHAR(200), IN Password VARCHAR(100), IN FirstName VARCHAR(100), IN LastName VARCHAR(100),
  IN Address VARCHAR(500), IN City VARCHAR(100), IN State VARCHAR(100), IN Country VARCHAR(100), IN Zip VARCHAR(20),
  IN HomePhone BIGINT, IN Mobile_No BIGINT, IN Phone_No BIGINT, IN CasinoOffer INT, IN FavouriteCasino VARCHAR(200),
  IN Casino_Id_P BIGINT, IN Casino_Name VARCHAR(200), IN CasinoName VARCHAR(200), IN FavouriteGame VARCHAR(200),
  IN MaxRange BIGINT, IN MinRange BIGINT, IN MiscNotes TEXT, IN GamesOffered VARCHAR(500), IN Question VARCHAR(500),
  IN Active BOOLEAN, IN Mail_Code VARCHAR(100), IN Maximum_Player BIGINT, IN Contactname VARCHAR(100),
  IN Contactemail VARCHAR(200), IN Contactphone VARCHAR(50), IN Website VARCHAR(200), IN Books VARCHAR(500),
  IN UserType VARCHAR(50), IN MaxUserStrategies BIGINT, IN MaxUserSavePerStrategy BIGINT,
  IN MaxRoundsRunAllowed BIGINT, IN SubscriptionFee BIGINT, IN SubscriptionFeePer VARCHAR(50),
  IN SubscriptionStartDate DATETIME, IN SubscriptionEndDate DATETIME, IN AdminNotes TEXT, IN ModeType VARCHAR(20))
BEGIN
  IF ModeType = 'I' THEN
    INSERT INTO Blackjack_Simulator_User (Role_Id, User_Name, Email, Password, First_Name, Last_Name, Address, City,
      State, Country, Zip, Home_Phone, Mobile_No, Phone_No, Casino_Offer, Favourite_Casino, Casino_Name, CasinoName,
      Favourite_Game, Max_Range, Min_Range, Misc_Notes, Games_Offered, Question, Active, Mail_Code, Maximum_Player,
      Contact_Name, Contact_Email, Contact_Phone, Website, Books_Wrote, UserType)
    VALUES (IFNULL(Role_Id, (SELECT r.Role_Id FROM Blackjack_Roles r ORDER BY r.Priroty, r.Role_Id LIMIT 1)),
      User_Name, Email, Password, FirstName, LastName, Address, City, State, Country, Zip, HomePhone, Mobile_No, Phone_No,
      CasinoOffer, FavouriteCasino, Casino_Name, CasinoName, FavouriteGame, MaxRange, MinRange, MiscNotes, GamesOffered,
      Question, IFNULL(Active, 0), Mail_Code, Maximum_Player, Contactname, Contactemail, Contactphone, Website, Books,
      UserType);
  ELSEIF ModeType = 'U' THEN
    UPDATE Blackjack_Simulator_User u SET u.Role_Id = Role_Id, u.First_Name = FirstName, u.Last_Name = LastName,
      u.Mobile_No = Mobile_No, u.Address = Address, u.Home_Phone = HomePhone, u.Email = Email, u.Active = Active,
      u.Password = Password, u.City = City, u.State = State, u.Country = Country, u.Zip = Zip,
      u.Casino_Offer = CasinoOffer, u.Favourite_Casino = FavouriteCasino, u.Casino_Id = Casino_Id_P,
      u.Casino_Name = Casino_Name, u.Favourite_Game = FavouriteGame, u.Min_Range = MinRange, u.Max_Range = MaxRange,
      u.Misc_Notes = MiscNotes, u.Games_Offered = GamesOffered, u.Maximum_Player = Maximum_Player,
      u.Contact_Name = Contactname, u.Contact_Email = Contactemail, u.Contact_Phone = Contactphone,
      u.Books_Wrote = Books, u.MaxUserStrategies = MaxUserStrategies, u.MaxUserSavePerStrategy = MaxUserSavePerStrategy,
      u.MaxRoundsRunAllowed = MaxRoundsRunAllowed, u.SubscriptionFee = SubscriptionFee,
      u.SubscriptionFeePer = SubscriptionFeePer, u.SubscriptionStartDate = SubscriptionStartDate,
      u.SubscriptionEndDate = SubscriptionEndDate, u.AdminNotes = AdminNotes, u.Website = Website
    WHERE u.User_ID = User_ID;
  ELSEIF ModeType = 'D' THEN
    DELETE u FROM Blackjack_Simulator_User u WHERE u.User_ID = User_ID;
  ELSEIF ModeType = 'M' THEN
    UPDATE Blackjack_Simulator_User u SET u.Active = 1 WHERE u.Email = Email AND u.Mail_Code = Mail_Code;
  ELSEIF ModeType = 'SELECTCONDITIONAL' THEN
    SELECT u.User_ID, u.User_Name, u.Email, u.First_Name, u.Last_Name, u.Created_Date
    FROM Blackjack_Simulator_User u WHERE u.Active = 0 ORDER BY u.User_ID;
  END IF;
END//

CREATE PROCEDURE SP_Blackjack_Simulator_User_S(IN User_ID BIGINT)
BEGIN
  SELECT u.*, r.Role_Name, r.Priroty FROM Blackjack_Simulator_User u LEFT JOIN Blackjack_Roles r ON r.Role_Id = u.Role_Id
  WHERE User_ID IS NULL OR u.User_ID = User_ID ORDER BY u.User_ID;
END//

CREATE PROCEDURE SP_Blackjack_Simulator_User_S_ForUserDropDown(IN User_ID BIGINT)
BEGIN
  SELECT u.User_ID, u.User_Name FROM Blackjack_Simulator_User u
  WHERE u.Active = 1 AND (User_ID IS NULL OR u.User_ID = User_ID) ORDER BY u.User_Name;
END//

CREATE PROCEDURE SP_BlackJack_Simulator_GetUserByDate()
BEGIN
  SELECT u.User_ID, u.User_Name, u.Email, u.First_Name, u.Last_Name, u.Active, u.Created_Date
  FROM Blackjack_Simulator_User u ORDER BY u.Created_Date DESC, u.User_ID DESC;
END//

-- The saved table-rule settings of a user, or of a simulator: whichever id is given.
CREATE PROCEDURE SP_BlackJack_Simulator_GetStrategyByUser(IN UserId BIGINT, IN Simulator_Id BIGINT)
BEGIN
  SELECT us.Settings_ID, us.Simulator_Id, s.Simulator_Name, s.Simulator_Description, us.UserId, us.UserName
  FROM Blackjack_Simulator_UserSettings us JOIN Blackjack_Simulators s ON s.Simulator_Id = us.Simulator_Id
  WHERE (UserId IS NULL OR us.UserId = UserId) AND (Simulator_Id IS NULL OR us.Simulator_Id = Simulator_Id)
  ORDER BY us.Settings_ID;
END//

CREATE PROCEDURE SelectSecurityQA()
BEGIN
  SELECT q.Question_Id, q.Question FROM Blackjack_SecurityQA q ORDER BY q.Question_Id;
END//

-- mode q1, q2 or q3 checks that pair of question and answer; @stat tells whether it is right.
CREATE PROCEDURE check_security_answers(IN question1 VARCHAR(500), IN ans1 VARCHAR(500),
  IN question2 VARCHAR(500), IN ans2 VARCHAR(500), IN question3 VARCHAR(500), IN ans3 VARCHAR(500),
  IN mode VARCHAR(2), OUT stat BOOLEAN)
BEGIN
  SET stat = EXISTS (SELECT 1 FROM Blackjack_SecurityQA q WHERE
    (mode = 'q1' AND q.Question = question1 AND q.Answer = ans1) OR
    (mode = 'q2' AND q.Question = question2 AND q.Answer = ans2) OR
    (mode = 'q3' AND q.Question = question3 AND q.Answer = ans3));
END//

CREATE PROCEDURE SP_Blackjack_Forum_ShowTopic()
BEGIN
  SELECT c.Command_ID, c.Topic_Name, c.Simulator_Id, c.Post_User_Id, u.User_Name, c.Created_Date,
    (SELECT COUNT(*) FROM Blackjack_Forum_Post p WHERE p.Command_ID = c.Command_ID AND p.Is_Deleted = 0) AS Replies
  FROM Blackjack_Forum_Command c LEFT JOIN Blackjack_Simulator_User u ON u.User_ID = c.Post_User_Id
  ORDER BY c.Created_Date DESC, c.Command_ID DESC;
END//

CREATE PROCEDURE SP_Blackjack_Forum_Insert(IN Simulator_Id BIGINT, IN Topic_Name VARCHAR(500),
  IN Post_User_Id BIGINT, OUT CID INT)
BEGIN
  INSERT INTO Blackjack_Forum_Command (Simulator_Id, Topic_Name, Post_User_Id) VALUES (Simulator_Id, Topic_Name, Post_User_Id);
  SET CID = LAST_INSERT_ID();
END//

CREATE PROCEDURE SP_Blackjack_Forum_ShowByID(IN Command_ID BIGINT)
BEGIN
  SELECT c.Command_ID, c.Topic_Name, c.Simulator_Id, p.Post_Id, p.Command, p.Post_User_Id, u.User_Name, p.Created_Date
  FROM Blackjack_Forum_Command c
  LEFT JOIN Blackjack_Forum_Post p ON p.Command_ID = c.Command_ID AND p.Is_Deleted = 0
  LEFT JOIN Blackjack_Simulator_User u ON u.User_ID = p.Post_User_Id
  WHERE c.Command_ID = Command_ID ORDER BY p.Post_Id;
END//

CREATE PROCEDURE SP_Blackjack_Post_Insert(IN Command_ID BIGINT, IN Post_User_Id BIGINT, IN Command TEXT,
  IN Is_Deleted BOOLEAN)
BEGIN
  INSERT INTO Blackjack_Forum_Post (Command_ID, Post_User_Id, Command, Is_Deleted)
  VALUES (Command_ID, Post_User_Id, Command, IFNULL(Is_Deleted, 0));
END//

CREATE PROCEDURE SP_Blackjack_Forum_TopicAdmin()
BEGIN
  CALL SP_Blackjack_Forum_ShowTopic();
END//

CREATE PROCEDURE SP_lackjack_Forum_TopicAdmin_UD(IN Command_ID BIGINT)
BEGIN
  DELETE p FROM Blackjack_Forum_Post p WHERE p.Command_ID = Command_ID;
  DELETE c FROM Blackjack_Forum_Command c WHERE c.Command_ID = Command_ID;
END//

CREATE PROCEDURE SP_Blackjack_Forum_TopicRepliesAdmin(IN Command_ID BIGINT)
BEGIN
  SELECT p.Post_Id, p.Command_ID, p.Command, p.Post_User_Id, u.User_Name, p.Created_Date
  FROM Blackjack_Forum_Post p LEFT JOIN Blackjack_Simulator_User u ON u.User_ID = p.Post_User_Id
  WHERE p.Command_ID = Command_ID AND p.Is_Deleted = 0 ORDER BY p.Post_Id;
END//

CREATE PROCEDURE SP_lackjack_Forum_RepliesAdmin_UD(IN Command_ID BIGINT, IN Post_Id BIGINT)
BEGIN
  DELETE p FROM Blackjack_Forum_Post p WHERE p.Command_ID = Command_ID AND p.Post_Id = Post_Id;
END//

DELIMITER ;
