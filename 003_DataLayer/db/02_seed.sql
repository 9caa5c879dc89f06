-- Seed rows that the jobs need: the three roles whose priorities Results.page_load names.
INSERT INTO Blackjack_Roles (Role_Name, Role_Description, Priroty) VALUES
  ('User', 'Plays the simulators', 1),
  ('Admin', 'Keeps simulators, users and notes', 5),
  ('SuperAdmin', 'Keeps everything, roles included', 9);
