CREATE TABLE Contacts (Id int PRIMARY KEY, Name nvarchar(50), Age int, Active bit, City nvarchar(10), Joined datetime, Level nvarchar(1), Rating float);
INSERT INTO Contacts VALUES (1, 'Ada Byron', 36, 1, 'LDN', '1815-12-10 00:00:00', 'B', 4.5);
INSERT INTO Contacts VALUES (2, 'Alan Turing', 41, 0, 'MAN', '1912-06-23 00:00:00', 'A', 4.8);
INSERT INTO Contacts VALUES (3, 'Grace Hopper', 85, 1, 'NYC', '1906-12-09 00:00:00', 'C', 4.9);
