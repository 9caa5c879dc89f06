-- Stored procedures of the notes (StrategyLogic.Notes.cs). A role may post, read or reply under a
-- note type when its priority lies within that type's minimum and maximum (a maximum of 0 sets
-- no upper bound).
DELIMITER //

-- ModeType I adds a note type, U changes it; ReturnVal is its id.
CREATE PROCEDURE SP_Blackjack_AdminNotes_IU(IN Note_Id BIGINT, IN NoteType VARCHAR(200), IN Minimum_Role_ToPost INT,
  IN Minimum_Role_ToRead INT, IN Minimum_Role_ToReply INT, IN Maximum_Photo_Allowed INT, IN Maximum_Photo_InReply INT,
  IN Maximum_Length_Reply INT, IN Maximum_Length_Text INT, IN Maximum_Role_ToPost INT, IN Maximum_Role_ToRead INT,
  IN Maximum_Role_ToReply INT, IN Generic_Header_1 VARCHAR(500), IN Generic_Header_2 VARCHAR(500), IN Generic_Header_3 VARCHAR(500), IN Generic_Header_4 VARCHAR(500), IN Generic_Header_5 VARCHAR(500), IN Generic_Header_6 VARCHAR(500), IN Generic_Header_7 VARCHAR(500), IN Generic_Header_8 VARCHAR(500), IN Generic_Header_9 VARCHAR(500), IN Generic_Header_10 VARCHAR(500), IN Text_Url_1 VARCHAR(500), IN Text_Url_2 VARCHAR(500),
  IN Text_Url_3 VARCHAR(500), IN ModeType VARCHAR(1), OUT ReturnVal VARCHAR(500))
BEGIN
  IF ModeType = 'I' THEN
    INSERT INTO Blackjack_AdminNotes (NoteType, Minimum_Role_ToPost, Minimum_Role_ToRead, Minimum_Role_ToReply,
      Maximum_Role_ToPost, Maximum_Role_ToRead, Maximum_Role_ToReply, Maximum_Photo_Allowed, Maximum_Photo_InReply,
      Maximum_Length_Reply, Maximum_Length_Text, Generic_Header_1, Generic_Header_2, Generic_Header_3, Generic_Header_4, Generic_Header_5, Generic_Header_6, Generic_Header_7, Generic_Header_8, Generic_Header_9, Generic_Header_10, Text_Url_1, Text_Url_2, Text_Url_3)
    VALUES (NoteType, Minimum_Role_ToPost, Minimum_Role_ToRead, Minimum_Role_ToReply, Maximum_Role_ToPost,
      Maximum_Role_ToRead, Maximum_Role_ToReply, Maximum_Photo_Allowed, Maximum_Photo_InReply, Maximum_Length_Reply,
      Maximum_Length_Text, Generic_Header_1, Generic_Header_2, Generic_Header_3, Generic_Header_4, Generic_Header_5, Generic_Header_6, Generic_Header_7, Generic_Header_8, Generic_Header_9, Generic_Header_10, Text_Url_1, Text_Url_2, Text_Url_3);
    SET ReturnVal = LAST_INSERT_ID();
  ELSEIF ModeType = 'U' THEN
    UPDATE Blackjack_AdminNotes a SET a.NoteType = NoteType, a.Minimum_Role_ToPost = Minimum_Role_ToPost,
      a.Minimum_Role_ToRead = Minimum_Role_ToRead, a.Minimum_Role_ToReply = Minimum_Role_ToReply,
      a.Maximum_Role_ToPost = Maximum_Role_ToPost, a.Maximum_Role_ToRead = Maximum_Role_ToRead,
      a.Maximum_Role_ToReply = Maximum_Role_ToReply, a.Maximum_Photo_Allowed = Maximum_Photo_Allowed,
      a.Maximum_Photo_InReply = Maximum_Photo_InReply, a.Maximum_Length_Reply = Maximum_Length_Reply,
      a.Maximum_Length_Text = Maximum_Length_Text, a.Generic_Header_1 = Generic_Header_1, a.Generic_Header_2 = Generic_Header_2, a.Generic_Header_3 = Generic_Header_3, a.Generic_Header_4 = Generic_Header_4, a.Generic_Header_5 = Generic_Header_5, a.Generic_Header_6 = Generic_Header_6, a.Generic_Header_7 = Generic_Header_7, a.Generic_Header_8 = Generic_Header_8, a.Generic_Header_9 = Generic_Header_9, a.Generic_Header_10 = Generic_Header_10, a.Text_Url_1 = Text_Url_1,
      a.Text_Url_2 = Text_Url_2, a.Text_Url_3 = Text_Url_3
    WHERE a.Note_Id = Note_Id;
    SET ReturnVal = Note_Id;
  END IF;
END//

CREATE PROCEDURE SP_Blackjack_AdminNotes_SelectAll()
BEGIN
  SELECT a.* FROM Blackjack_AdminNotes a ORDER BY a.Note_Id;
END//

CREATE PROCEDURE SP_Blackjack_Selectby_NoteType1(IN Note_Id BIGINT)
BEGIN
  SELECT a.* FROM Blackjack_AdminNotes a WHERE a.Note_Id = Note_Id;
END//

-- The note types a role may read.
CREATE PROCEDURE SP_Blackjack_AdminNotes_SelectAll_RoleId(IN Role_Id BIGINT)
BEGIN
  SELECT a.* FROM Blackjack_AdminNotes a JOIN Blackjack_Roles r ON r.Role_Id = Role_Id
  WHERE r.Priroty BETWEEN IFNULL(a.Minimum_Role_ToRead, 0) AND IFNULL(NULLIF(a.Maximum_Role_ToRead, 0), 2147483647)
  ORDER BY a.Note_Id;
END//

-- A subject under a note type, when the poster's role may post there; ReturnVal is its id, or 0.
CREATE PROCEDURE SP_Blackjack_Insert_UserNotes_Details(IN Note_Id BIGINT, IN Posted_By BIGINT, IN Posted_Date VARCHAR(50),
  IN Subject VARCHAR(500), IN Generic_Header_text_1 TEXT, IN Generic_Header_text_2 TEXT, IN Generic_Header_text_3 TEXT, IN Generic_Header_text_4 TEXT, IN Generic_Header_text_5 TEXT, IN Generic_Header_text_6 TEXT, IN Generic_Header_text_7 TEXT, IN Generic_Header_text_8 TEXT, IN Generic_Header_text_9 TEXT, IN Generic_Header_text_10 TEXT, IN Generic_Header_Picture_1 VARCHAR(500), IN expiredate VARCHAR(50),
  IN Text_Url_1 VARCHAR(500), IN Text_Url_2 VARCHAR(500), IN Text_Url_3 VARCHAR(500), IN Post TEXT, IN active_sub BOOLEAN,
  OUT ReturnVal VARCHAR(500))
BEGIN
  SET ReturnVal = '0';
  IF EXISTS (SELECT 1 FROM Blackjack_AdminNotes a JOIN Blackjack_Simulator_User u ON u.User_ID = Posted_By
      JOIN Blackjack_Roles r ON r.Role_Id = u.Role_Id WHERE a.Note_Id = Note_Id AND r.Priroty BETWEEN IFNULL(a.Minimum_Role_ToPost, 0) AND IFNULL(NULLIF(a.Maximum_Role_ToPost, 0), 2147483647)) THEN
    INSERT INTO Blackjack_UserNotes (Note_Id, Posted_By, Posted_Date, Subject, Generic_Header_text_1, Generic_Header_text_2, Generic_Header_text_3, Generic_Header_text_4, Generic_Header_text_5, Generic_Header_text_6, Generic_Header_text_7, Generic_Header_text_8, Generic_Header_text_9, Generic_Header_text_10,
      Generic_Header_Picture_1, expiredate, Text_Url_1, Text_Url_2, Text_Url_3, Post, active_sub)
    VALUES (Note_Id, Posted_By, Posted_Date, Subject, Generic_Header_text_1, Generic_Header_text_2, Generic_Header_text_3, Generic_Header_text_4, Generic_Header_text_5, Generic_Header_text_6, Generic_Header_text_7, Generic_Header_text_8, Generic_Header_text_9, Generic_Header_text_10, Generic_Header_Picture_1,
      NULLIF(expiredate, ''), Text_Url_1, Text_Url_2, Text_Url_3, Post, IFNULL(active_sub, 1));
    SET ReturnVal = LAST_INSERT_ID();
  END IF;
END//

CREATE PROCEDURE SP_Blackjack_UserNotes_SelectAll()
BEGIN
  SELECT n.*, a.NoteType, u.User_Name FROM Blackjack_UserNotes n JOIN Blackjack_AdminNotes a ON a.Note_Id = n.Note_Id
  LEFT JOIN Blackjack_Simulator_User u ON u.User_ID = n.Posted_By ORDER BY n.User_NoteId;
END//

CREATE PROCEDURE SP_Blackjack_Selectby_NoteType_User(IN Note_Id BIGINT)
BEGIN
  SELECT n.*, a.NoteType, u.User_Name FROM Blackjack_UserNotes n JOIN Blackjack_AdminNotes a ON a.Note_Id = n.Note_Id
  LEFT JOIN Blackjack_Simulator_User u ON u.User_ID = n.Posted_By WHERE n.Note_Id = Note_Id ORDER BY n.User_NoteId;
END//

-- The active subjects a role may read, with whether it may reply to them.
CREATE PROCEDURE SP_Blackjack_UserNotes_ForReply(IN Role_Id BIGINT)
BEGIN
  SELECT n.*, a.NoteType, u.User_Name, (r.Priroty BETWEEN IFNULL(a.Minimum_Role_ToReply, 0) AND IFNULL(NULLIF(a.Maximum_Role_ToReply, 0), 2147483647)) AS Can_Reply
  FROM Blackjack_UserNotes n JOIN Blackjack_AdminNotes a ON a.Note_Id = n.Note_Id JOIN Blackjack_Roles r ON r.Role_Id = Role_Id
  LEFT JOIN Blackjack_Simulator_User u ON u.User_ID = n.Posted_By
  WHERE n.active_sub = 1 AND r.Priroty BETWEEN IFNULL(a.Minimum_Role_ToRead, 0) AND IFNULL(NULLIF(a.Maximum_Role_ToRead, 0), 2147483647) ORDER BY n.User_NoteId;
END//

CREATE PROCEDURE SP_Blackjack_UserNotes_ForReply_Note_Id_Role_Id(IN Role_Id BIGINT, IN User_Note_id BIGINT)
BEGIN
  SELECT n.*, a.NoteType, u.User_Name, (r.Priroty BETWEEN IFNULL(a.Minimum_Role_ToReply, 0) AND IFNULL(NULLIF(a.Maximum_Role_ToReply, 0), 2147483647)) AS Can_Reply
  FROM Blackjack_UserNotes n JOIN Blackjack_AdminNotes a ON a.Note_Id = n.Note_Id JOIN Blackjack_Roles r ON r.Role_Id = Role_Id
  LEFT JOIN Blackjack_Simulator_User u ON u.User_ID = n.Posted_By
  WHERE n.User_NoteId = User_Note_id AND r.Priroty BETWEEN IFNULL(a.Minimum_Role_ToRead, 0) AND IFNULL(NULLIF(a.Maximum_Role_ToRead, 0), 2147483647);
END//

-- A reply to a subject, when the user's role may reply under its note type.
CREATE PROCEDURE SP_Blackjack_Insert_UserNotes_Reply(IN Note_Id BIGINT, IN User_Id BIGINT, IN Command TEXT, IN Image VARCHAR(500))
BEGIN
  INSERT INTO Blackjack_UserNotes_Reply (User_NoteId, User_Id, Command, Image)
  SELECT n.User_NoteId, User_Id, Command, NULLIF(Image, '') FROM Blackjack_UserNotes n
  JOIN Blackjack_AdminNotes a ON a.Note_Id = n.Note_Id JOIN Blackjack_Simulator_User u ON u.User_ID = User_Id
  JOIN Blackjack_Roles r ON r.Role_Id = u.Role_Id
  WHERE n.User_NoteId = Note_Id AND r.Priroty BETWEEN IFNULL(a.Minimum_Role_ToReply, 0) AND IFNULL(NULLIF(a.Maximum_Role_ToReply, 0), 2147483647);
END//

CREATE PROCEDURE SP_Blackjack_Show_UserNotes_Reply_ByNoteId(IN Note_Id BIGINT)
BEGIN
  SELECT p.*, u.User_Name FROM Blackjack_UserNotes_Reply p LEFT JOIN Blackjack_Simulator_User u ON u.User_ID = p.User_Id
  WHERE p.User_NoteId = Note_Id ORDER BY p.Reply_Id;
END//

CREATE PROCEDURE SP_Blackjack_Simulator_Note_Admin_Delete_Record(IN NoteId BIGINT)
BEGIN
  DELETE p FROM Blackjack_UserNotes_Reply p JOIN Blackjack_UserNotes n ON n.User_NoteId = p.User_NoteId WHERE n.Note_Id = NoteId;
  DELETE n FROM Blackjack_UserNotes n WHERE n.Note_Id = NoteId;
  DELETE a FROM Blackjack_AdminNotes a WHERE a.Note_Id = NoteId;
END//

CREATE PROCEDURE SP_Blackjack_Simulator_Note_User_Delete_Record(IN NoteId BIGINT)
BEGIN
  DELETE p FROM Blackjack_UserNotes_Reply p WHERE p.User_NoteId = NoteId;
  DELETE n FROM Blackjack_UserNotes n WHERE n.User_NoteId = NoteId;
END//

CREATE PROCEDURE SP_Blackjack_Simulator_Note_Admin_Delete_Subject(IN User_NoteId BIGINT)
BEGIN
  CALL SP_Blackjack_Simulator_Note_User_Delete_Record(User_NoteId);
END//

-- The subjects whose expiry date has passed, with their replies.
CREATE PROCEDURE SP_Blackjack_Simulator_Delete_ExpireSubject()
BEGIN
  DELETE p FROM Blackjack_UserNotes_Reply p JOIN Blackjack_UserNotes n ON n.User_NoteId = p.User_NoteId
  WHERE n.expiredate < CURDATE();
  DELETE n FROM Blackjack_UserNotes n WHERE n.expiredate < CURDATE();
END//

CREATE PROCEDURE SP_Blackjack_UserNotes_Upadate(IN User_NoteId BIGINT, IN Note_Id BIGINT, IN Note_Subject VARCHAR(500),
  IN Generic_Header_text_1 TEXT, IN Generic_Header_text_2 TEXT, IN Generic_Header_text_3 TEXT, IN Generic_Header_text_4 TEXT, IN Generic_Header_text_5 TEXT, IN Generic_Header_text_6 TEXT, IN Generic_Header_text_7 TEXT, IN Generic_Header_text_8 TEXT, IN Generic_Header_text_9 TEXT, IN Generic_Header_text_10 TEXT, IN Generic_Header_Picture_1 VARCHAR(500), IN expiredate VARCHAR(50), IN Text_Url_1 VARCHAR(500),
  IN Text_Url_2 VARCHAR(500), IN Text_Url_3 VARCHAR(500), IN Post TEXT, IN active_sub BOOLEAN)
BEGIN
  UPDATE Blackjack_UserNotes n SET n.Note_Id = Note_Id, n.Subject = Note_Subject, n.Generic_Header_text_1 = Generic_Header_text_1, n.Generic_Header_text_2 = Generic_Header_text_2, n.Generic_Header_text_3 = Generic_Header_text_3, n.Generic_Header_text_4 = Generic_Header_text_4, n.Generic_Header_text_5 = Generic_Header_text_5, n.Generic_Header_text_6 = Generic_Header_text_6, n.Generic_Header_text_7 = Generic_Header_text_7, n.Generic_Header_text_8 = Generic_Header_text_8, n.Generic_Header_text_9 = Generic_Header_text_9, n.Generic_Header_text_10 = Generic_Header_text_10,
    n.Generic_Header_Picture_1 = Generic_Header_Picture_1, n.expiredate = NULLIF(expiredate, ''), n.Text_Url_1 = Text_Url_1,
    n.Text_Url_2 = Text_Url_2, n.Text_Url_3 = Text_Url_3, n.Post = Post, n.active_sub = IFNULL(active_sub, 1)
  WHERE n.User_NoteId = User_NoteId;
END//

CREATE PROCEDURE SP_Blackjack_UserNotes_ForReply_Note_Update_User_Id(IN User_NoteId BIGINT, IN Note_Id BIGINT, IN Note_Subject VARCHAR(500),
  IN Generic_Header_text_1 TEXT, IN Generic_Header_text_2 TEXT, IN Generic_Header_text_3 TEXT, IN Generic_Header_text_4 TEXT, IN Generic_Header_text_5 TEXT, IN Generic_Header_text_6 TEXT, IN Generic_Header_text_7 TEXT, IN Generic_Header_text_8 TEXT, IN Generic_Header_text_9 TEXT, IN Generic_Header_text_10 TEXT, IN Generic_Header_Picture_1 VARCHAR(500), IN expiredate VARCHAR(50), IN Text_Url_1 VARCHAR(500),
  IN Text_Url_2 VARCHAR(500), IN Text_Url_3 VARCHAR(500), IN Post TEXT, IN active_sub BOOLEAN)
BEGIN
  CALL SP_Blackjack_UserNotes_Upadate(User_NoteId, Note_Id, Note_Subject, Generic_Header_text_1, Generic_Header_text_2, Generic_Header_text_3, Generic_Header_text_4, Generic_Header_text_5, Generic_Header_text_6, Generic_Header_text_7, Generic_Header_text_8, Generic_Header_text_9, Generic_Header_text_10, Generic_Header_Picture_1, expiredate, Text_Url_1, Text_Url_2, Text_Url_3, Post, active_sub);
END//

CREATE PROCEDURE SP_Blackjack_Selectby_NoteSubjectWise(IN Note_Subject VARCHAR(500))
BEGIN
  SELECT n.*, a.NoteType FROM Blackjack_UserNotes n JOIN Blackjack_AdminNotes a ON a.Note_Id = n.Note_Id
  WHERE n.Subject LIKE CONCAT('%', Note_Subject, '%') ORDER BY n.User_NoteId;
END//

CREATE PROCEDURE SP_Blackjack_UserNotes_ForReply_Note_UpdateCommanddetailsByAdmin(IN Reply_Id BIGINT, IN Command TEXT,
  IN Image VARCHAR(500))
BEGIN
  UPDATE Blackjack_UserNotes_Reply p SET p.Command = Command, p.Image = IFNULL(NULLIF(Image, ''), p.Image)
  WHERE p.Reply_Id = Reply_Id;
  SELECT p.* FROM Blackjack_UserNotes_Reply p WHERE p.Reply_Id = Reply_Id;
END//

CREATE PROCEDURE SP_Blackjack_UserNotes_ForReply_Note_DeleteCommanddetailsByAdmin(IN Reply_Id BIGINT)
BEGIN
  DELETE p FROM Blackjack_UserNotes_Reply p WHERE p.Reply_Id = Reply_Id;
END//

-- flag: whether users have posted subjects under the note type.
CREATE PROCEDURE SP_Blackjack_CheckNoteType_ByUser(IN Note_Id BIGINT, OUT flag BOOLEAN)
BEGIN
  SET flag = EXISTS (SELECT 1 FROM Blackjack_UserNotes n WHERE n.Note_Id = Note_Id);
END//

-- The photo limit for replies under the subject's note type.
CREATE PROCEDURE SP_Blackjack_getMaximumPhoto_InReply(IN Note_Id BIGINT)
BEGIN
  SELECT a.Maximum_Photo_InReply, a.Maximum_Length_Reply FROM Blackjack_UserNotes n
  JOIN Blackjack_AdminNotes a ON a.Note_Id = n.Note_Id WHERE n.User_NoteId = Note_Id;
END//

-- The photos already in the subject's replies, beside the limit.
CREATE PROCEDURE SP_BlackJack_Image_Insert_Calculation_ByReply(IN Note_Id BIGINT)
BEGIN
  SELECT COUNT(p.Image) AS Image_Count, a.Maximum_Photo_InReply,
    GREATEST(IFNULL(a.Maximum_Photo_InReply, 0) - COUNT(p.Image), 0) AS Image_Left
  FROM Blackjack_UserNotes n JOIN Blackjack_AdminNotes a ON a.Note_Id = n.Note_Id
  LEFT JOIN Blackjack_UserNotes_Reply p ON p.User_NoteId = n.User_NoteId
  WHERE n.User_NoteId = Note_Id GROUP BY a.Maximum_Photo_InReply;
END//

DELIMITER ;
