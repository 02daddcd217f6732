-- A small data set: store 1 with its bill options, one customer and bill SD 1 of 2012-04-02 (the
-- bill that WebForm1 prints), one supplier, saved PO 1 and pending PO 2.

INSERT INTO Setup VALUES ('Fennoren Pharmacy');

INSERT INTO Store VALUES (1, 'Fennoren Medicals', '12 Market Road', 'Near Bus Stand', 'Gandhi Nagar', 'Chennai', '600020',
    '044-24411234', 'TN-01-20-2011', '33012345678');

INSERT INTO OptionGroup VALUES (1, 'Bill');
INSERT INTO Option4Store VALUES
    (1, 1, 'PrintPatient', '1'),
    (1, 1, 'ForwardFeedLen', '3'),
    (1, 1, 'BottomLines', '2'),
    (1, 1, 'TopLines', '2'),
    (1, 1, 'NoofLines', '20'),
    (1, 1, 'BillFooterMessage1', 'Thank you. Get well soon.');

INSERT INTO NumberSeries VALUES ('SD', 1);

INSERT INTO Customer VALUES (1, 'Ravi Kumar', '4 Lake View Street', 'Anna Nagar', 'West Extension', 'Chennai', '600040');

INSERT INTO Product VALUES
    (1, 'Paracetamol 500mg Tablet', 'Cipla', 'Box', 'Strip of 10', 'VAT 5%'),
    (2, 'Amoxicillin 250mg Capsule', 'Ranbaxy', 'Box', 'Strip of 6', 'VAT 5%'),
    (3, 'Cough Syrup 100ml', 'Dabur', 'Carton', 'Bottle', 'VAT 5%');

INSERT INTO BillHeader VALUES (1, '2012-04-02', 'SD', 1, 'Dr. Meena Raj', 1, 'Ravi Kumar', 0.25, 5.00, 170.00);
INSERT INTO BillDetail VALUES
    (1, '2012-04-02', 'SD', 1, 1, 1, 'B1207', '15/08/2014', 2, 25.50, 51.00),
    (1, '2012-04-02', 'SD', 1, 2, 2, 'A33', '08/2014', 1, 84.00, 84.00),
    (1, '2012-04-02', 'SD', 1, 3, 3, 'C9', '', 3, 13.25, 39.75);

INSERT INTO Supplier VALUES (1, 'Sri Balaji Pharma Distributors', '7 Godown Street', 'Parrys Corner', 'Chennai 600001',
    '044-25223344', 30);

INSERT INTO POHeader VALUES
    (1, '2012-04-05', 'PO', 1, false, 1, 'Ramesh', 'Lakshmi', 150.00, 7.50, 157.50),
    (1, '2012-04-06', 'PO', 2, true, 1, 'Ramesh', '', 0, 0, 0);
INSERT INTO PODetail VALUES
    (1, '2012-04-05', 'PO', 1, 1, 1, 10, 10.00, 100.00, 5.00, 105.00),
    (1, '2012-04-05', 'PO', 1, 2, 3, 5, 10.00, 50.00, 2.50, 52.50),
    (1, '2012-04-06', 'PO', 2, 1, 1, 20, 8.40, 168.00, 8.40, 176.40),
    (1, '2012-04-06', 'PO', 2, 2, 2, 3, 84.00, 252.00, 12.60, 264.60);
