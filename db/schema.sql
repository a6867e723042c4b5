-- Tables of the Radiology block page.
CREATE TABLE EQUIPMENT (
    EQ_CODE varchar(10) PRIMARY KEY,
    EQ_NAME varchar(100) NOT NULL,
    EQ_TYPE_CODE varchar(10) NOT NULL
);

-- A machine's working hours for one hospital over a range of dates, with a break when IS_BREAK is 'Y'.
CREATE TABLE EQ_SCHEDULE (
    SCHEDULE_CODE serial PRIMARY KEY,
    EQ_CODE varchar(10) NOT NULL REFERENCES EQUIPMENT,
    HO_CODE varchar(10) NOT NULL,
    FROM_DATE date NOT NULL,
    TO_DATE date NOT NULL,
    FROM_TIME time NOT NULL,
    TO_TIME time NOT NULL,
    IS_BREAK char(1) NOT NULL DEFAULT 'N',
    BREAK_START_TIME time,
    BREAK_END_TIME time,
    SLOT_DURATION integer NOT NULL
);

CREATE TABLE EQ_APPOINTMENT (
    APP_NO serial PRIMARY KEY,
    EQ_CODE varchar(10) NOT NULL REFERENCES EQUIPMENT,
    APP_DATE date NOT NULL,
    APP_FROM_TIME time NOT NULL,
    APP_TO_TIME time NOT NULL,
    BOOK_CANCEL char(1) NOT NULL DEFAULT 'N'
);

CREATE TABLE EQ_BLOCK (
    EQ_BLOCK_NO serial PRIMARY KEY,
    EQ_CODE varchar(10) NOT NULL REFERENCES EQUIPMENT,
    EQ_TYPE_CODE varchar(10) NOT NULL,
    EQ_BLOCK_DATE date NOT NULL,
    EQ_BLOCKFROMTIME time NOT NULL,
    EQ_BLOCKTOTIME time NOT NULL,
    REMARKS varchar(100) NOT NULL,
    USER_CODE varchar(20) NOT NULL,
    BLOCK_CANCEL char(1) NOT NULL DEFAULT 'N'
);
