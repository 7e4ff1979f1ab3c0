-- The ledger tables that the ageing report reads.
create table if not exists partymst (
    clientid varchar(20) primary key,
    name varchar(100),
    subbrokcode varchar(20),
    fhmob varchar(20),
    opendate date,
    status varchar(2),
    panno varchar(20),
    groupcode varchar(50)
);
create table if not exists partytrn (
    controlno integer,
    clientid varchar(20),
    wdate date,
    debit numeric(15, 2),
    credit numeric(15, 2)
);
create table if not exists codemaster (type varchar(5), code varchar(5), des varchar(50));
create table if not exists agentmaster (agentcode varchar(20) primary key, name varchar(100));
create table if not exists holdingmst (clientid varchar(20));
create table if not exists ageingperiod (sno integer, rectype integer, periodfrom integer, periodto integer);
