-- The tables and the number procedure of the shop database (BKSQL, and FIBO with the same
-- tables) that APKit's jobs read and write, for PostgreSQL standing in for SQL Server.
-- Text columns are citext, so comparisons keep SQL Server's case-insensitive meaning.
CREATE EXTENSION IF NOT EXISTS citext;

CREATE TABLE xxPARAM (
    RNo        serial PRIMARY KEY,
    ParamID    citext NOT NULL,
    ParamValue citext,
    FileDate   timestamp,
    UpdDate    timestamp
);

CREATE TABLE xxCODE (
    RNo      serial PRIMARY KEY,
    CodeType citext NOT NULL,
    Code     citext NOT NULL,
    Dscp     citext,
    ProgCode citext,
    Remark   citext
);

CREATE TABLE xxNO (
    RNo      serial PRIMARY KEY,
    NoCode   citext NOT NULL,
    NoBy     citext NOT NULL,
    NoNext   integer NOT NULL,
    FileDate timestamp,
    UpdDate  timestamp
);

CREATE TABLE xxAPLOG (
    RNo      serial PRIMARY KEY,
    UserID   citext,
    LoginWS  citext,
    ProgID   citext,
    ActionID citext,
    LogMsg   citext,
    Remark   citext,
    FileDate timestamp
);

CREATE TABLE OrderH (
    RNo       serial PRIMARY KEY,
    OrderPID  citext,
    CheckNo   citext,
    OrderDate timestamp,
    OPDate    timestamp
);

CREATE TABLE OrderI (
    RNo        serial PRIMARY KEY,
    OrderPID   citext,
    OrderTime  timestamp,
    ListNo     integer,
    RefCheckNo citext,
    RefKPType  citext,
    ItemName   citext,
    ItemType   citext,
    PriceCap   citext,
    Price      numeric(12, 2),
    Qty        numeric(12, 2),
    Amt        numeric(12, 2),
    OrderDate  timestamp,
    OPDate     timestamp
);

CREATE TABLE OCheck (
    RNo       serial PRIMARY KEY,
    CheckNo   citext,
    CheckDate timestamp,
    PayType   citext,
    Discount  numeric(12, 2),
    OPDate    timestamp
);

CREATE TABLE Invoice (
    RNo      serial PRIMARY KEY,
    InvNo    citext,
    InvDate  timestamp,
    CheckNo  citext,
    POSID    citext,
    StoreID  citext,
    BNo      citext,
    InvAmt   numeric(12, 2),
    Remark   citext,
    DelMark  citext,
    OPDate   timestamp,
    FileDate timestamp,
    UpdDate  timestamp
);

CREATE TABLE InvE (
    RNo      serial PRIMARY KEY,
    StoreID  citext,
    POSID    citext,
    OPDate   timestamp,
    InvNo    citext,
    ListNo   integer,
    LineType citext,
    LineText citext,
    Remark   citext,
    FileDate timestamp
);

-- The next number of a NoCode and NoBy, as SQL Server's getNoNext gives it: 1 on first use,
-- then one more each call; the number string is NoBy and the number (-000 up to 999, 0000 past).
CREATE FUNCTION getNoNext(pNoCode text, pNoBy text, OUT pNoNext integer, OUT pNoNextStr text) AS $$
BEGIN
    UPDATE xxNO SET NoNext = NoNext + 1, UpdDate = localtimestamp
     WHERE NoCode = pNoCode::citext AND NoBy = pNoBy::citext
     RETURNING NoNext - 1 INTO pNoNext;
    IF pNoNext IS NULL THEN
        INSERT INTO xxNO (NoCode, NoBy, NoNext, FileDate, UpdDate) VALUES (pNoCode, pNoBy, 2, localtimestamp, localtimestamp);
        pNoNext := 1;
    END IF;
    pNoNextStr := pNoBy || CASE WHEN pNoNext > 999 THEN to_char(pNoNext, 'FM0000') ELSE to_char(pNoNext, 'FM"-"000') END;
END;
$$ LANGUAGE plpgsql;
