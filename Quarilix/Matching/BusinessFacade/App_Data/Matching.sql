CREATE TABLE PropertyType (PROTP_CODE TEXT PRIMARY KEY, PROTP_NAME TEXT, PROTP_DESCRIPTION TEXT, PROTP_XML_TYPE TEXT);
CREATE TABLE Range (VAL_PROTP_CODE TEXT, VAL_VALUE TEXT);
CREATE TABLE Property (PRO_CODE TEXT PRIMARY KEY, PRO_NAME TEXT, PRO_DESCRIPTION TEXT, PRO_PROTP_CODE TEXT);
CREATE TABLE ItemProperty (ITMPRO_ITEM_CODE INTEGER, ITMPRO_PROPERTY_CODE TEXT, ITMPRO_VAL_VALUE TEXT);

INSERT INTO PropertyType VALUES ('SEATS', 'Seats', 'Number of seats', 'xs:int');
INSERT INTO PropertyType VALUES ('FUEL', 'Fuel', 'Kind of fuel', 'xs:string');
INSERT INTO PropertyType VALUES ('YESNO', 'YesNo', 'Yes or no', 'xs:string');
INSERT INTO PropertyType VALUES ('AMOUNT', 'Amount', 'Amount of money, lowest and highest', 'xs:decimal');

INSERT INTO Range VALUES ('SEATS', '2');
INSERT INTO Range VALUES ('SEATS', '5');
INSERT INTO Range VALUES ('SEATS', '7');
INSERT INTO Range VALUES ('FUEL', 'Diesel');
INSERT INTO Range VALUES ('FUEL', 'Petrol');
INSERT INTO Range VALUES ('YESNO', 'No');
INSERT INTO Range VALUES ('YESNO', 'Yes');
INSERT INTO Range VALUES ('AMOUNT', '0');
INSERT INTO Range VALUES ('AMOUNT', '100000');

INSERT INTO Property VALUES ('SEATS', 'Seats', 'Number of seats', 'SEATS');
INSERT INTO Property VALUES ('FUEL', 'Fuel', 'Fuel the engine runs on', 'FUEL');
INSERT INTO Property VALUES ('PRICE', 'Price', 'Price', 'AMOUNT');
INSERT INTO Property VALUES ('AUTO', 'Automatic', 'Automatic gearbox', 'YESNO');
INSERT INTO Property VALUES ('COSTS', 'RunningCosts', 'Running costs per year', 'AMOUNT');

INSERT INTO ItemProperty VALUES (1, 'SEATS', '5');
INSERT INTO ItemProperty VALUES (1, 'FUEL', 'Petrol');
INSERT INTO ItemProperty VALUES (1, 'PRICE', '14500');
INSERT INTO ItemProperty VALUES (1, 'AUTO', 'No');
INSERT INTO ItemProperty VALUES (1, 'COSTS', '1200');
INSERT INTO ItemProperty VALUES (2, 'SEATS', '5');
INSERT INTO ItemProperty VALUES (2, 'FUEL', 'Diesel');
INSERT INTO ItemProperty VALUES (2, 'PRICE', '21900');
INSERT INTO ItemProperty VALUES (2, 'AUTO', 'Yes');
INSERT INTO ItemProperty VALUES (2, 'COSTS', '1800');
INSERT INTO ItemProperty VALUES (3, 'SEATS', '7');
INSERT INTO ItemProperty VALUES (3, 'FUEL', 'Diesel');
INSERT INTO ItemProperty VALUES (3, 'PRICE', '32500');
INSERT INTO ItemProperty VALUES (3, 'AUTO', 'Yes');
INSERT INTO ItemProperty VALUES (3, 'COSTS', '2600');
INSERT INTO ItemProperty VALUES (4, 'SEATS', '2');
INSERT INTO ItemProperty VALUES (4, 'FUEL', 'Petrol');
INSERT INTO ItemProperty VALUES (4, 'PRICE', '45000');
INSERT INTO ItemProperty VALUES (4, 'AUTO', 'No');
INSERT INTO ItemProperty VALUES (4, 'COSTS', '3500');
