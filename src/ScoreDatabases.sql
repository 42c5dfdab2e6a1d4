-- Access SQL for the two databases that SaveScore writes through Provider=Microsoft.ACE.OLEDB.12.0.

-- TQCscore.mdb, in the program's folder: one row per practice (N) run.
CREATE TABLE STD_Score (
    AP TEXT(50),
    FileNum TEXT(50),
    ID TEXT(50),
    StuName TEXT(50),
    SourceScore SINGLE,
    FinalScore SINGLE,
    Topic TEXT(100),
    TestDay DATETIME
);

-- Temp\ans.mdb, under the program's folder: one row per exam (Y) run.
CREATE TABLE OAANS (
    ExamplaceNo TEXT(50),
    ExamNo TEXT(50),
    ID TEXT(50),
    ExamID TEXT(50),
    Score DOUBLE,
    Status TEXT(1)
);
