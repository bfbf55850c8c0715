CREATE TABLE Product (PID TEXT PRIMARY KEY, LocalStore TEXT);
CREATE TABLE [Values] (PID TEXT, AID TEXT, Data TEXT);
CREATE TABLE Cars (ItemCode INTEGER PRIMARY KEY, Name TEXT, Make TEXT, Price INTEGER, Seats INTEGER, Fuel TEXT,
  Automatic TEXT, RunningCosts INTEGER, Brochure TEXT, Picture TEXT);

INSERT INTO Product VALUES ('Car', 'Cars');

INSERT INTO [Values] VALUES ('Car', NULL, 'ItemCode');
INSERT INTO [Values] VALUES ('Car', NULL, 'Name');
INSERT INTO [Values] VALUES ('Car', NULL, 'Price');

INSERT INTO Cars VALUES (1, 'City Hatch', 'Autovia', 14500, 5, 'Petrol', 'No', 1200, 'https://www.example.com/brochures/city-hatch.pdf', 'Images/Car1.jpg');
INSERT INTO Cars VALUES (2, 'Family Estate', 'Autovia', 21900, 5, 'Diesel', 'Yes', 1800, 'https://www.example.com/brochures/family-estate.pdf', 'Images/Car2.jpg');
INSERT INTO Cars VALUES (3, 'People Carrier', 'Motorra', 32500, 7, 'Diesel', 'Yes', 2600, 'https://www.example.com/brochures/people-carrier.pdf', 'Images/Car3.jpg');
INSERT INTO Cars VALUES (4, 'Roadster', 'Motorra', 45000, 2, 'Petrol', 'No', 3500, 'https://www.example.com/brochures/roadster.pdf', 'Images/Car4.jpg');
