-- The SnakeLab database of the Scores service: the scores table and its two procedures.
CREATE DATABASE SnakeLab
GO
USE SnakeLab
GO
CREATE TABLE SnakeScores (
    ScoreId int IDENTITY(1,1) PRIMARY KEY,
    Initials nvarchar(3) NOT NULL,
    SnakeLength int NOT NULL,
    DelegateId nvarchar(50) NOT NULL,
    DateScored datetime NOT NULL
)
GO
CREATE PROCEDURE spInsertScore
    @Initials nvarchar(3),
    @SnakeLength int,
    @DelegateId nvarchar(50),
    @DateScored datetime
AS
    INSERT INTO SnakeScores (Initials, SnakeLength, DelegateId, DateScored)
    VALUES (@Initials, @SnakeLength, @DelegateId, @DateScored)
GO
CREATE PROCEDURE spTopTenScores
AS
    SELECT TOP 10 ScoreId, Initials, SnakeLength, DelegateId, DateScored
    FROM SnakeScores
    ORDER BY SnakeLength DESC, ScoreId
GO
