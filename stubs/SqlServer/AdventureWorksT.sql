-- The sample database of the SQL Server stand-in: made-up products. The tables live in an
-- attached database named Production, so the report's Production.* names resolve.
ATTACH DATABASE ':memory:' AS Production;

CREATE TABLE Production.ProductCategory (ProductCategoryID INTEGER PRIMARY KEY, Name NVARCHAR(50) NOT NULL);
CREATE TABLE Production.ProductSubcategory (ProductSubcategoryID INTEGER PRIMARY KEY, ProductCategoryID INTEGER NOT NULL, Name NVARCHAR(50) NOT NULL);
CREATE TABLE Production.UnitMeasure (UnitMeasureCode NCHAR(3) PRIMARY KEY, Name NVARCHAR(50) NOT NULL);
CREATE TABLE Production.Product (
    ProductID INTEGER PRIMARY KEY,
    Name NVARCHAR(50) NOT NULL,
    ProductNumber NVARCHAR(25) NOT NULL,
    Color NVARCHAR(15),
    StandardCost DECIMAL(19, 4) NOT NULL,
    ListPrice DECIMAL(19, 4) NOT NULL,
    Size NVARCHAR(5),
    SizeUnitMeasureCode NCHAR(3),
    ProductSubcategoryID INTEGER);

INSERT INTO Production.ProductCategory VALUES (1, 'Cycles'), (2, 'Apparel'), (3, 'Gear');

INSERT INTO Production.ProductSubcategory VALUES
    (1, 1, 'Trail Cycles'), (2, 1, 'Touring Cycles'),
    (3, 2, 'Caps'), (4, 2, 'Vests'),
    (5, 3, 'Lamps'), (6, 3, 'Pumps');

INSERT INTO Production.UnitMeasure VALUES ('CM', 'Centimeter'), ('IN', 'Inch');

INSERT INTO Production.Product VALUES
    (101, 'Ridgeback 200', 'TC-R200-48', 'Green', 410.2500, 849.9900, '48', 'CM', 1),
    (102, 'Ridgeback 300', 'TC-R300-52', 'Black', 612.5000, 1199.0000, '52', 'CM', 1),
    (103, 'Gravel Fox', 'TC-GF10-50', NULL, 530.0000, 999.5000, '50', 'CM', 1),
    (104, 'Long Haul 1', 'TO-LH01-56', 'Blue', 700.0000, 1349.0000, '56', 'CM', 2),
    (105, 'Long Haul 2', 'TO-LH02-58', 'Silver', 810.0000, 1525.0000, '58', 'CM', 2),
    (106, 'Sun Cap', 'CA-SUN-U', 'Yellow', 4.1000, 9.9900, NULL, NULL, 3),
    (107, 'Winter Cap', 'CA-WIN-U', NULL, 6.2500, 14.5000, NULL, NULL, 3),
    (108, 'Wind Vest', 'VE-WND-M', 'Orange', 22.0000, 49.9900, 'M', NULL, 4),
    (109, 'Rain Vest', 'VE-RAN-L', 'Grey', 25.5000, 54.0000, 'L', NULL, 4),
    (110, 'Beam Lamp', 'LA-BEAM', 'Black', 12.0000, 29.9500, NULL, NULL, 5),
    (111, 'Glow Lamp', 'LA-GLOW', NULL, 8.0000, 19.0000, NULL, NULL, 5),
    (112, 'Floor Pump', 'PU-FLR-24', 'Red', 15.0000, 34.9900, '24', 'IN', 6),
    (113, 'Mini Pump', 'PU-MIN-8', 'Black', 7.5000, 17.9900, '8', 'IN', 6);
