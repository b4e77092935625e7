-- The pms database (pms.mdb in the startup folder): the company list CompFilesSh shows. The grid
-- takes the first three columns by position (name, number, data file relative to the folder).
create table master(name TEXT COLLATE NOCASE, companyno LONG, datafile TEXT COLLATE NOCASE);
insert into master values('Sample Distributors', 1, '\pms01');
