CREATE TABLE Groups (Id INTEGER PRIMARY KEY, Name TEXT, ParentId INTEGER, GroupName TEXT);
CREATE TABLE Question (Id INTEGER PRIMARY KEY, GroupId INTEGER, SequenceNr INTEGER, Question TEXT, TypeId INTEGER,
  Required TEXT, MaxLength INTEGER, Columns INTEGER, MinValue INTEGER, MaxValue INTEGER);
CREATE TABLE Answer (Id INTEGER PRIMARY KEY, QuestionId INTEGER, SequenceNr INTEGER, Answer TEXT, MinAnswer INTEGER, MaxAnswer INTEGER);
CREATE TABLE UserAnswer (UserId TEXT, QuestionId INTEGER, AnswerId INTEGER, Answer TEXT);

INSERT INTO Groups VALUES (1, 'Car', NULL, 'Your household');
INSERT INTO Groups VALUES (2, 'Car', 1, 'Your budget');

INSERT INTO Question VALUES (1, 1, 1, 'How many seats do you need?', 3, 'false', NULL, NULL, NULL, NULL);
INSERT INTO Question VALUES (2, 1, 2, 'Which fuel do you prefer?', 3, 'false', NULL, NULL, NULL, NULL);
INSERT INTO Question VALUES (3, 1, 3, 'Your name', 1, 'true', 30, 30, NULL, NULL);
INSERT INTO Question VALUES (4, 2, 1, 'Price range', 5, 'false', 6, 8, NULL, NULL);
INSERT INTO Question VALUES (5, 2, 2, 'Automatic gearbox', 3, 'false', NULL, NULL, NULL, NULL);
INSERT INTO Question VALUES (6, 2, 3, 'Running costs per year', 11, 'false', NULL, NULL, NULL, NULL);

INSERT INTO Answer VALUES (1, 1, 1, '2', NULL, NULL);
INSERT INTO Answer VALUES (2, 1, 2, '5', NULL, NULL);
INSERT INTO Answer VALUES (3, 1, 3, '7', NULL, NULL);
INSERT INTO Answer VALUES (4, 2, 1, 'Petrol', NULL, NULL);
INSERT INTO Answer VALUES (5, 2, 2, 'Diesel', NULL, NULL);
INSERT INTO Answer VALUES (6, 5, 1, 'Yes', NULL, NULL);
INSERT INTO Answer VALUES (7, 6, 1, 'Low', 0, 1500);
INSERT INTO Answer VALUES (8, 6, 2, 'Medium', 1500, 3000);
INSERT INTO Answer VALUES (9, 6, 3, 'High', 3000, 10000);
