-- A company database (pms01.mdb; its PmsArAi companion is made from the same script): the tables
-- and columns the jobs read and write, in Jet's type names. Text compares without case, dates are
-- 'yyyy-MM-dd HH:mm:ss' text, Yes/No is 1/0. Sample: financial year 2026-27, the month of
-- November 2026 for three manufacturers (party accounttype 2) and three customers, with some
-- rows outside that month. No licence rows (parameter2 USESMS, IMSAIOCDCHECK).
create table company(name TEXT COLLATE NOCASE, companyinfo TEXT COLLATE NOCASE, yearfrom DATETIME, yearto DATETIME, prefix TEXT COLLATE NOCASE, city TEXT COLLATE NOCASE, state TEXT COLLATE NOCASE);
create table party(pcode LONG, pname TEXT COLLATE NOCASE, accounttype INTEGER, address1 TEXT COLLATE NOCASE, address2 TEXT COLLATE NOCASE, address3 TEXT COLLATE NOCASE, city TEXT COLLATE NOCASE, state TEXT COLLATE NOCASE, pincode TEXT COLLATE NOCASE, contactperson TEXT COLLATE NOCASE, phone1 TEXT COLLATE NOCASE, phone2 TEXT COLLATE NOCASE, email TEXT COLLATE NOCASE, dlno TEXT COLLATE NOCASE, dlno2 TEXT COLLATE NOCASE, pancardno TEXT COLLATE NOCASE, bstno TEXT COLLATE NOCASE);
create table product(pno1 LONG, pname TEXT COLLATE NOCASE, company LONG, pack1 DOUBLE, pack2 DOUBLE, pno TEXT COLLATE NOCASE, prodpack TEXT COLLATE NOCASE, saletax TEXT COLLATE NOCASE, mrp DOUBLE);
create table stock(pno1 LONG, batchno TEXT COLLATE NOCASE, salerate DOUBLE, traderate DOUBLE, mrp DOUBLE, purchaserate DOUBLE, expdate DATETIME, entdate DATETIME);
create table taxplan(taxname TEXT COLLATE NOCASE, percent DOUBLE, taxonrate INTEGER);
create table prodstockopening(pno1 LONG, batchno TEXT COLLATE NOCASE, Godownname TEXT COLLATE NOCASE, quantity DOUBLE, quantityfree DOUBLE);
create table sale(invno TEXT COLLATE NOCASE, invdate DATETIME, pcode LONG, gross DOUBLE);
create table saledetail(invno TEXT COLLATE NOCASE, pno1 LONG, batchno TEXT COLLATE NOCASE, Godownname TEXT COLLATE NOCASE, quantity DOUBLE, freequantity DOUBLE, repqty DOUBLE, rate DOUBLE, amount DOUBLE, taxper TEXT COLLATE NOCASE, discountper DOUBLE, discount DOUBLE, mrp DOUBLE);
create table credit(creditno TEXT COLLATE NOCASE, creditdate DATETIME, pcode LONG);
create table creditdetail(creditno TEXT COLLATE NOCASE, pno1 LONG, batchno TEXT COLLATE NOCASE, Godownname TEXT COLLATE NOCASE, quantity DOUBLE, quantityfree DOUBLE, rate1 DOUBLE, amount DOUBLE, taxtype TEXT COLLATE NOCASE, status TEXT COLLATE NOCASE, expdate DATETIME, discountper DOUBLE, RetInvno TEXT COLLATE NOCASE);
create table purchase(sno LONG, sdate DATETIME, pcode LONG);
create table purchasedetail(sno LONG, pno1 LONG, batchno TEXT COLLATE NOCASE, Godownname TEXT COLLATE NOCASE, qtybilled DOUBLE, qtyfree DOUBLE, qtyrepl DOUBLE);
create table debit(creditno TEXT COLLATE NOCASE, creditdate DATETIME, pcode LONG);
create table debitdetail(creditno TEXT COLLATE NOCASE, pno1 LONG, batchno TEXT COLLATE NOCASE, Godownname TEXT COLLATE NOCASE, quantity DOUBLE, quantityfree DOUBLE, status TEXT COLLATE NOCASE);
create table transferin(sno LONG, sdate DATETIME, postinginaccount YESNO);
create table transferindetail(sno LONG, pno1 LONG, batchno TEXT COLLATE NOCASE, Godownname TEXT COLLATE NOCASE, qtybilled DOUBLE, qtyfree DOUBLE, qtyrepl DOUBLE);
create table transferout(invno TEXT COLLATE NOCASE, invdate DATETIME, postinginaccount YESNO);
create table transferoutdetail(invno TEXT COLLATE NOCASE, pno1 LONG, batchno TEXT COLLATE NOCASE, Godownname TEXT COLLATE NOCASE, quantity DOUBLE, freequantity DOUBLE, repqty DOUBLE);
create table hold(invno TEXT COLLATE NOCASE, invdate DATETIME, postinginaccount YESNO);
create table holddetail(invno TEXT COLLATE NOCASE, pno1 LONG, batchno TEXT COLLATE NOCASE, Godownname TEXT COLLATE NOCASE, quantity DOUBLE, freequantity DOUBLE);
create table release(invno TEXT COLLATE NOCASE, invdate DATETIME, postinginaccount YESNO);
create table releasedetail(invno TEXT COLLATE NOCASE, pno1 LONG, batchno TEXT COLLATE NOCASE, Godownname TEXT COLLATE NOCASE, quantity DOUBLE, freequantity DOUBLE);
create table surplus(invno TEXT COLLATE NOCASE, invdate DATETIME);
create table surplusdetail(invno TEXT COLLATE NOCASE, pno1 LONG, batchno TEXT COLLATE NOCASE, Godownname TEXT COLLATE NOCASE, quantity DOUBLE, freequantity DOUBLE);
create table shortage(invno TEXT COLLATE NOCASE, invdate DATETIME);
create table shortagedetail(invno TEXT COLLATE NOCASE, pno1 LONG, batchno TEXT COLLATE NOCASE, Godownname TEXT COLLATE NOCASE, quantity DOUBLE, freequantity DOUBLE);
create table breakage(invno TEXT COLLATE NOCASE, invdate DATETIME);
create table breakagedetail(invno TEXT COLLATE NOCASE, pno1 LONG, batchno TEXT COLLATE NOCASE, Godownname TEXT COLLATE NOCASE, quantity DOUBLE, freequantity DOUBLE);
create table sample(invno TEXT COLLATE NOCASE, invdate DATETIME);
create table sampledetail(invno TEXT COLLATE NOCASE, pno1 LONG, batchno TEXT COLLATE NOCASE, Godownname TEXT COLLATE NOCASE, quantity DOUBLE, freequantity DOUBLE, repqty DOUBLE);
create table replacein(creditno TEXT COLLATE NOCASE, creditdate DATETIME);
create table replaceindetail(creditno TEXT COLLATE NOCASE, pno1 LONG, batchno TEXT COLLATE NOCASE, Godownname TEXT COLLATE NOCASE, quantity DOUBLE, quantityfree DOUBLE, status TEXT COLLATE NOCASE);
create table replaceout(invno TEXT COLLATE NOCASE, invdate DATETIME, postinginaccount YESNO);
create table replaceoutdetail(invno TEXT COLLATE NOCASE, pno1 LONG, batchno TEXT COLLATE NOCASE, Godownname TEXT COLLATE NOCASE, quantity DOUBLE, freequantity DOUBLE);
create table pack(invno TEXT COLLATE NOCASE, invdate DATETIME, convert YESNO);
create table packdetail(invno TEXT COLLATE NOCASE, pno1 LONG, batchno TEXT COLLATE NOCASE, Godownname TEXT COLLATE NOCASE, quantity DOUBLE, freequantity DOUBLE, repqty DOUBLE, convqty DOUBLE);
create table packreturndetail(creditno TEXT COLLATE NOCASE, pno1 LONG, batchno TEXT COLLATE NOCASE, Godownname TEXT COLLATE NOCASE, quantity DOUBLE, quantityfree DOUBLE, status TEXT COLLATE NOCASE);
create table challan(sno LONG, sdate DATETIME);
create table challandetail(sno LONG, pno1 LONG, batchno TEXT COLLATE NOCASE, Godownname TEXT COLLATE NOCASE, qtybilled DOUBLE, qtyfree DOUBLE, convqty DOUBLE);
create table salesreturndetail(creditno TEXT COLLATE NOCASE, pno1 LONG, batchno TEXT COLLATE NOCASE, Godownname TEXT COLLATE NOCASE, quantity DOUBLE, quantityfree DOUBLE, status TEXT COLLATE NOCASE);
create table toutreturndetail(creditno TEXT COLLATE NOCASE, pno1 LONG, batchno TEXT COLLATE NOCASE, Godownname TEXT COLLATE NOCASE, quantity DOUBLE, quantityfree DOUBLE, status TEXT COLLATE NOCASE);
create table PurReturnDetail(creditno LONG, pno1 LONG, batchno TEXT COLLATE NOCASE, Godownname TEXT COLLATE NOCASE, quantity DOUBLE, quantityfree DOUBLE, status TEXT COLLATE NOCASE);
create table TinReturnDetail(creditno LONG, pno1 LONG, batchno TEXT COLLATE NOCASE, Godownname TEXT COLLATE NOCASE, quantity DOUBLE, quantityfree DOUBLE, status TEXT COLLATE NOCASE);
create table closing(batchno TEXT COLLATE NOCASE, mfgdate DATETIME, expdate DATETIME);
create table parameter(fieldname TEXT COLLATE NOCASE, fieldvalue TEXT COLLATE NOCASE);
create table parameter2(fieldname1 TEXT COLLATE NOCASE, fieldvalue1 INTEGER, FiledUsedName TEXT COLLATE NOCASE);
create table temp(dinteger LONG);
create table temp333(dlong LONG);
create table Cusparty(ReportName TEXT COLLATE NOCASE, cuspartyno INTEGER, Textvalue TEXT COLLATE NOCASE, Checkbox YESNO, Grid1 TEXT COLLATE NOCASE, Grid2 TEXT COLLATE NOCASE, Grid3 TEXT COLLATE NOCASE, Grid4 TEXT COLLATE NOCASE);
create table ExportDetail_AI(DeveloperID TEXT COLLATE NOCASE, UserIDEX TEXT COLLATE NOCASE, PasswordEX TEXT COLLATE NOCASE, stockistscode TEXT COLLATE NOCASE, AutoUploadFrequency INTEGER, CompanyCodes TEXT COLLATE NOCASE, LastUploadDateTime DATETIME, IMSHostName TEXT COLLATE NOCASE, Vendor INTEGER, DataListOfVendor TEXT COLLATE NOCASE, SaleUrl TEXT COLLATE NOCASE, PurchaseUrl TEXT COLLATE NOCASE, StockUrl TEXT COLLATE NOCASE, ExportType INTEGER);
create table ExportDetail_AI_WithCompanyDetail(CompanyCode LONG, PinCodeData INTEGER, CompanyData INTEGER, StockData INTEGER, SalesData INTEGER);

insert into company values('Sample Distributors', 'Sample Distributors, Pune', '2026-04-01 00:00:00', '2027-03-31 00:00:00', 'SD', 'Pune', 'Maharashtra');

insert into party(pcode, pname, accounttype, city, state, pincode) values
 (101, 'Alpha Pharma', 2, 'Mumbai', 'Maharashtra', '400001'),
 (102, 'Beta Labs', 2, 'Ahmedabad', 'Gujarat', '380001'),
 (103, 'Gamma Remedies', 2, 'Chennai', 'Tamil Nadu', '600001');
insert into party values
 (201, 'City Chemists', 1, '12 Main Road', 'Shivaji Nagar', '', 'Pune', 'Maharashtra', '411005', 'R Kulkarni', '9800000001', '020-2550001', 'city@example.com', 'DL-20B-1001', 'DL-21B-1001', 'AAAPC1001A', '27AAAPC1001A1Z5'),
 (202, 'Care Medicos', 1, '4 Station Road', '', '', 'Pune', 'Maharashtra', '411001', 'S Patil', '9800000002', '', 'care@example.com', 'DL-20B-1002', 'DL-21B-1002', 'AAAPC1002B', '27AAAPC1002B1Z3'),
 (203, 'Health Plus', 1, '9 Hill Lane', 'Kothrud', '', 'Pune', 'Maharashtra', '411038', 'A Joshi', '9800000003', '', '', 'DL-20B-1003', '', '', '');

insert into taxplan values('GST12', 6, 1), ('GST12', 6, 1), ('GST5', 2.5, 1), ('GST5', 2.5, 1);

insert into product values
 (1, 'Alphacet 500 Tab', 101, 10, 10, '8901000000011', '30049099', 'GST12', 35),
 (2, 'Alphamox 250 Cap', 101, 10, 10, '8901000000028', '30041010', 'GST12', 82),
 (3, 'Betazin Syrup', 102, 1, 100, '8901000000035', '30049011', 'GST5', 64.5),
 (4, 'Gammadol Gel', 103, 1, 30, '8901000000042', '30049099', 'GST12', 120);

insert into stock values
 (1, 'A1001', 25, 28, 35, 22, '2028-03-31 00:00:00', '2026-04-01 00:00:00'),
 (2, 'A2001', 60, 66, 82, 55, '2027-10-31 00:00:00', '2026-04-01 00:00:00'),
 (3, 'B3001', 48, 52, 64.5, 44, '2027-06-30 00:00:00', '2026-04-01 00:00:00'),
 (4, 'G4001', 90, 96, 120, 85, '2028-01-31 00:00:00', '2026-04-01 00:00:00');

insert into prodstockopening values
 (1, 'A1001', 'Main', 100, 0), (2, 'A2001', 'Main', 50, 0), (3, 'B3001', 'Main', 40, 0), (4, 'G4001', 'Main', 20, 0);

insert into purchase values (1, '2026-10-20 00:00:00', 101), (2, '2026-11-03 00:00:00', 102);
insert into purchasedetail values (1, 1, 'A1001', 'Main', 50, 5, 0), (2, 3, 'B3001', 'Main', 30, 0, 0);

insert into sale values
 ('S001', '2026-10-28 00:00:00', 201, 560),
 ('S002', '2026-11-05 00:00:00', 201, 1208),
 ('S003', '2026-11-18 00:00:00', 202, 520),
 ('S004', '2026-11-30 00:00:00', 203, 960),
 ('S005', '2026-12-02 00:00:00', 202, 280);
insert into saledetail values
 ('S001', 1, 'A1001', 'Main', 20, 0, 0, 28, 560, 'GST12', 0, 0, 35),
 ('S002', 1, 'A1001', 'Main', 20, 2, 0, 28, 560, 'GST12', 0, 0, 35),
 ('S002', 2, 'A2001', 'Main', 10, 0, 0, 64.8, 648, 'GST12', 2, 13.2, 82),
 ('S003', 3, 'B3001', 'Main', 10, 1, 0, 52, 520, 'GST5', 0, 0, 64.5),
 ('S004', 4, 'G4001', 'Main', 10, 0, 0, 96, 960, 'GST12', 0, 0, 120),
 ('S005', 1, 'A1001', 'Main', 10, 0, 0, 28, 280, 'GST12', 0, 0, 35);

insert into credit values ('C001', '2026-10-15 00:00:00', 201), ('C002', '2026-11-20 00:00:00', 201), ('C003', '2026-11-25 00:00:00', 202);
insert into creditdetail values
 ('C001', 1, 'A1001', 'Main', 2, 0, 28, 56, 'GST12', 'F', '2028-03-31 00:00:00', 0, 'S001'),
 ('C002', 1, 'A1001', 'Main', 3, 0, 28, 84, 'GST12', 'F', '2028-03-31 00:00:00', 0, 'S002'),
 ('C002', 2, 'A2001', 'Main', 1, 0, 66, 66, 'GST12', 'E', '2027-10-31 00:00:00', 0, 'S002'),
 ('C003', 3, 'B3001', 'Main', 2, 0, 52, 104, 'GST5', 'P', '2027-06-30 00:00:00', 0, 'S003');

insert into debit values ('D001', '2026-11-10 00:00:00', 102);
insert into debitdetail values ('D001', 3, 'B3001', 'Main', 5, 0, 'F');

insert into parameter values ('CompanyType', 'Distributor');
insert into parameter2 values ('CUSPARTYGRIDLINE', 0, '');

insert into ExportDetail_AI values('PMSDEV', 'STK001', 'secret', 'MH1234', 3, '', '2026-11-01 00:00:00', '', 0, '', '', '', '', 0);
