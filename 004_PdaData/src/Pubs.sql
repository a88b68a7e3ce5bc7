-- The Pubs database that PdaWS.GetAuthors reads: the authors table and a few authors.
CREATE DATABASE Pubs
GO
USE Pubs
GO
CREATE TABLE Authors (
    au_id varchar(11) NOT NULL PRIMARY KEY,
    au_lname varchar(40) NOT NULL,
    au_fname varchar(20) NOT NULL,
    phone char(12) NOT NULL
)
GO
INSERT INTO Authors (au_id, au_lname, au_fname, phone) VALUES ('172-32-1176', 'White', 'Johnson', '408 496-7223');
INSERT INTO Authors (au_id, au_lname, au_fname, phone) VALUES ('213-46-8915', 'Green', 'Marjorie', '415 986-7020');
INSERT INTO Authors (au_id, au_lname, au_fname, phone) VALUES ('238-95-7766', 'Carson', 'Cheryl', '415 548-7723');
INSERT INTO Authors (au_id, au_lname, au_fname, phone) VALUES ('267-41-2394', 'O''Leary', 'Michael', '408 286-2428');
INSERT INTO Authors (au_id, au_lname, au_fname, phone) VALUES ('274-80-9391', 'Straight', 'Dean', '415 834-2919');
GO
