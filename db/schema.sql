-- The library's database (PostgreSQL, through the SQL Server stand-in, which creates SQL Server's
-- own types and functions first): the tables and columns the library's jobs use, and the
-- database functions its SQL calls.
CREATE TABLE patient (patient_id integer PRIMARY KEY, last_name varchar(50), first_name varchar(50));
