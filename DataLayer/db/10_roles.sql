-- Stored procedures of RoleLogics.
DELIMITER //

CREATE PROCEDURE SP_Blackjack_Roles_IUD(IN Role_Id BIGINT, IN Role_Name VARCHAR(100),
  IN Role_Description VARCHAR(500), IN Priroty INT, IN ModeType VARCHAR(1))
BEGIN
  IF ModeType = 'I' THEN
    INSERT INTO Blackjack_Roles (Role_Name, Role_Description, Priroty) VALUES (Role_Name, Role_Description, Priroty);
  ELSEIF ModeType = 'U' THEN
    UPDATE Blackjack_Roles r SET r.Role_Name = Role_Name, r.Role_Description = Role_Description, r.Priroty = Priroty
    WHERE r.Role_Id = Role_Id;
  ELSEIF ModeType = 'D' THEN
    DELETE m FROM Blackjack_SimulatorMapping m WHERE m.Role_Id = Role_Id;
    DELETE r FROM Blackjack_Roles r WHERE r.Role_Id = Role_Id;
  END IF;
END//

CREATE PROCEDURE SP_Blackjack_Roles_Select(IN Role_Id BIGINT)
BEGIN
  SELECT r.Role_Id, r.Role_Name, r.Role_Description, r.Priroty FROM Blackjack_Roles r
  WHERE Role_Id IS NULL OR r.Role_Id = Role_Id ORDER BY r.Priroty, r.Role_Id;
END//

-- The roles at or below a priority: those a user of that priority may hand out.
CREATE PROCEDURE SP_Blackjack_Role_SelectByPriority(IN Priroty INT, IN Role_Id BIGINT)
BEGIN
  SELECT r.Role_Id, r.Role_Name, r.Role_Description, r.Priroty FROM Blackjack_Roles r
  WHERE r.Priroty <= Priroty ORDER BY r.Priroty, r.Role_Id;
END//

-- ModeType I maps a role to a simulator; R removes every role of that simulator.
CREATE PROCEDURE SP_Blackjack_SimulatorMapping_ID(IN Map_Id BIGINT, IN Role_Id BIGINT,
  IN Simulator_Id BIGINT, IN ModeType VARCHAR(1))
BEGIN
  IF ModeType = 'I' THEN
    INSERT INTO Blackjack_SimulatorMapping (Role_Id, Simulator_Id) VALUES (Role_Id, Simulator_Id);
  ELSEIF ModeType = 'R' THEN
    DELETE m FROM Blackjack_SimulatorMapping m WHERE m.Simulator_Id = Simulator_Id;
  END IF;
END//

-- The roles mapped to a simulator; a role id other than 0 narrows it to that role.
CREATE PROCEDURE SP_Blackjack_SimulatorMapping_Select(IN Role_Id BIGINT, IN Simulator_Id BIGINT)
BEGIN
  SELECT m.Map_Id, m.Role_Id, m.Simulator_Id, r.Role_Name, r.Priroty
  FROM Blackjack_SimulatorMapping m JOIN Blackjack_Roles r ON r.Role_Id = m.Role_Id
  WHERE m.Simulator_Id = Simulator_Id AND (IFNULL(Role_Id, 0) = 0 OR m.Role_Id = Role_Id)
  ORDER BY r.Priroty;
END//

CREATE PROCEDURE SP_Blackjack_GetPriority(IN UserId BIGINT, OUT Msg INT)
BEGIN
  SELECT r.Priroty INTO Msg FROM Blackjack_Simulator_User u JOIN Blackjack_Roles r ON r.Role_Id = u.Role_Id
  WHERE u.User_ID = UserId;
END//

DELIMITER ;
