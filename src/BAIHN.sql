-- Oracle DDL of the reserved price changes that mclsBAIHN keeps, and of the sequence that
-- clsCommDB.mclsCommDB.pfcGetHacyuSEQ_888 draws the monitor SEQ from.
CREATE TABLE BAIHN (
    KAISYA  NUMBER(4)    NOT NULL,
    TENPO   NUMBER(4)    NOT NULL,
    CD      NUMBER(9)    NOT NULL,
    JAN     NUMBER(13)   NOT NULL,
    STRDATE NUMBER(8)    NOT NULL,
    UKINS   NUMBER(9,2),
    DKINS   NUMBER(9,2),
    UKIN    NUMBER(9,2),
    DKIN    NUMBER(9,2),
    SETDATE NUMBER(8),
    HENDATE NUMBER(8),
    KOSDATE NUMBER(8),
    KOSTIME NUMBER(6),
    TNMTNO  NUMBER(9),
    PGMID   VARCHAR2(20),
    PRIMARY KEY (KAISYA, TENPO, CD, JAN, STRDATE)
);

CREATE SEQUENCE SEQ_HACYU_888;
