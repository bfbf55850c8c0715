CREATE TABLE AddressDemo (Category TEXT, Name TEXT, Address TEXT, Zip TEXT, City TEXT, State TEXT, Phone TEXT);
CREATE TABLE NeighbourhoodInfo (State TEXT, City TEXT, Population TEXT, NearestBigCity TEXT, Distance TEXT,
  TimezoneDST TEXT, IncomePerCap TEXT, HouseholdInc TEXT, UnemploymentRate TEXT);

INSERT INTO AddressDemo VALUES ('Pizzeria', 'Tony''s Slice', '120 Mulberry St', '10013', 'New York', 'NY', '212-555-0141');
INSERT INTO AddressDemo VALUES ('Pizzeria', 'Brick Oven Co', '48 Bleecker St', '10012', 'New York', 'NY', '212-555-0177');
INSERT INTO AddressDemo VALUES ('Groceries', 'Green Basket Market', '301 Amsterdam Ave', '10023', 'New York', 'NY', '212-555-0118');
INSERT INTO AddressDemo VALUES ('Groceries', 'Bread & Butter', '77 Avenue A', '10009', 'New York', 'NY', '212-555-0163');
INSERT INTO AddressDemo VALUES ('Hardware Stores', 'Nuts and Bolts', '15 Canal St', '10002', 'New York', 'NY', '212-555-0192');
INSERT INTO AddressDemo VALUES ('Pizzeria', 'Harbor Pizza', '900 Harbor Dr', '92101', 'San Diego', 'CA', '619-555-0125');
INSERT INTO AddressDemo VALUES ('Groceries', 'Sunset Grocers', '2200 Adams Ave', '92116', 'San Diego', 'CA', '619-555-0150');

INSERT INTO NeighbourhoodInfo VALUES ('NY', 'New York', '8336817', 'Newark', '10 miles', 'EST (UTC-5), DST', '$47,173', '$70,663', '5.4%');
INSERT INTO NeighbourhoodInfo VALUES ('CA', 'San Diego', '1386932', 'Los Angeles', '120 miles', 'PST (UTC-8), DST', '$46,460', '$89,457', '4.1%');
