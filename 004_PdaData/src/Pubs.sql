-- The Pubs database that PdaWS.GetAuthors reads: the authors table and a few authors.
CREATE DATABASE Pubs
GO
USE Pubs
GO
CREATE TABLE Authors (
    au_id varchar(11) NOT NULL PRIMARY KEY,
    au_fname varchar(20) NOT NULL,
    au_lname varchar(40) NOT NULL
)
GO
INSERT INTO Authors (au_id, au_fname, au_lname) VALUES ('172-32-1176', 'Johnson', 'White');
INSERT INTO Authors (au_id, au_fname, au_lname) VALUES ('213-46-8915', 'Marjorie', 'Green');
INSERT INTO Authors (au_id, au_fname, au_lname) VALUES ('238-95-7766', 'Cheryl', 'Carson');
INSERT INTO Authors (au_id, au_fname, au_lname) VALUES ('267-41-2394', 'Michael', 'O''Leary');
INSERT INTO Authors (au_id, au_fname, au_lname) VALUES ('274-80-9391', 'Dean', 'Straight');
GO
