-- BClient's base (Client.mdb), plain SQLite SQL; the build writes it with python3's sqlite3 module.
-- Types are those the code reads back through the OleDb stand-in (stubs/OleDb): DATETIME columns
-- hold 'yyyy-MM-dd HH:mm:ss' text and are read as dates, CURRENCY as numbers, INT as integers.
-- Tables columns and usersign are left out: CheckTables makes them (AddTableCOLUMNS, AddTableUSIGN).
BEGIN;

CREATE TABLE bank (bankid INTEGER PRIMARY KEY AUTOINCREMENT, bankbic TEXT(9), bankname TEXT(80),
    bankksch TEXT(20), bankcity TEXT(40));

-- chkTbClient keeps a table of more than 14 columns with clnname at least 160 long; the code reads
-- 14 of them, clnnote is the 15th.
CREATE TABLE client (idcln INT, clncodpred TEXT(10), clnkpred TEXT(10), clnname TEXT(160),
    clnbic TEXT(9), clnstatus TEXT(10), clndogovor TEXT(50), clninn TEXT(12), clnkpp TEXT(9),
    clnokato TEXT(11), clnmainid INT, clncrc INT, max_sign_doc INT, clnpassword TEXT(50),
    clnnote TEXT(255));

-- Message types: comtype 'ТСИС' those the client sends, 'ТСВХ' those it receives; comcode is the
-- type's letter (the message's mestype).
CREATE TABLE common (comtype TEXT(4), comcode TEXT(2), comname TEXT(100), comattr TEXT(50), comorder INT);

CREATE TABLE corresp (corrid INTEGER PRIMARY KEY AUTOINCREMENT, bankid INT, corrsch TEXT(20),
    corrinn TEXT(12), corrkpp TEXT(9), corrname TEXT(160), corralias TEXT(10));

CREATE TABLE events (idevent INTEGER PRIMARY KEY AUTOINCREMENT, idcln INT, eventdtime DATETIME,
    eventtype TEXT(10), event TEXT);

CREATE TABLE message (idmes INTEGER PRIMARY KEY AUTOINCREMENT, idcln INT, dattime DATETIME,
    inout INT, mestype TEXT(2), messtatus TEXT(20), mesfile TEXT(255), txt TEXT);

CREATE TABLE oborot (idcln INT, nschob TEXT(20), operdate DATETIME, updated DATETIME,
    lastdat DATETIME, lastdato DATETIME, lastdatv DATETIME, lastdatov DATETIME,
    outost CURRENCY, outostv CURRENCY, debet CURRENCY, credit CURRENCY, ls TEXT);

-- The columns chkPlatd wants, with the types it gives them, but dpolt DATETIME as the code writes
-- and reads it.
CREATE TABLE platd (iddoc INTEGER PRIMARY KEY AUTOINCREMENT, idcln INT, tdoc TEXT(2),
    splat CURRENCY, splatv CURRENCY, dplat DATETIME, priority INT, dpolt DATETIME, nazn TEXT(210),
    rscha TEXT(20), namea TEXT(255), bica TEXT(9), bnamea TEXT(255), rschb TEXT(20), nameb TEXT(255),
    bicb TEXT(9), bnameb TEXT(255), tplat TEXT(10), docstat TEXT(10), docfrom TEXT(10),
    ucoddoc TEXT(15), pochta TEXT(1), splatm TEXT(255), ost CURRENCY, inna TEXT(12), innb TEXT(12),
    kppa TEXT(9), kppb TEXT(9), kscha TEXT(20), kschb TEXT(20), nplat TEXT(6), errors TEXT,
    operdate DATETIME, ispolnit TEXT(20), signd TEXT, f101 TEXT(2), f104 TEXT(20), f105 TEXT(11),
    f106 TEXT(2), f107 TEXT(10), f108 TEXT(15), f109 TEXT(10), f110 TEXT(2), post_plat DATETIME,
    spis_plat DATETIME, f22 TEXT(25), hash TEXT(32));

-- schet's first column is the client id (clsSchet.FromFields reads column 0).
CREATE TABLE schet (idcln INT, nsch TEXT(20), schnnsch TEXT(20), schname TEXT(160),
    schtype TEXT(20), schnote TEXT(255), schdopen DATETIME, schdclose DATETIME, schupdated DATETIME);

INSERT INTO bank (bankid, bankbic, bankname, bankksch, bankcity)
    VALUES (1, '045773756', 'БАНК ОБРАЗЕЦ (АО)', '30101810200000000756', 'ПЕРМЬ');

-- The demo client, code 1001.
INSERT INTO client (idcln, clncodpred, clnkpred, clnname, clnbic, clnstatus, clndogovor, clninn,
    clnkpp, clnokato, clnmainid, clncrc, max_sign_doc, clnpassword)
    VALUES (1, '1001', '1', 'ООО "ОБРАЗЕЦ"', '045773756', '', '№ 1001 от 01.01.2020', '5902123458',
    '590201001', '57401000000', 0, 0, 1,
    -- clnpassword, PLACEHOLDER: to be replaced by Mixer(CompanyName, demo password, C_PASW_LENGHT)
    -- (modMain.4.vb) as clsClient.Proc stores it (a ' in it becomes `).
    'PASSWORD-PLACEHOLDER');

-- An open account: the code saves a close date before 1991 as 1991-01-01 and takes it as open.
INSERT INTO schet (idcln, nsch, schnnsch, schname, schtype, schnote, schdopen, schdclose, schupdated)
    VALUES (1, '1001001', '40702810800000001001', 'ООО "ОБРАЗЕЦ"', 'Расчетный', 'Расчетный',
    '2020-01-01 00:00:00', '1991-01-01 00:00:00', '2020-01-01 00:00:00');

INSERT INTO common (comtype, comcode, comname, comattr, comorder) VALUES
    ('ТСИС', 'Т', 'Текстовое сообщение', '', 1),
    ('ТСИС', 'Б', 'Запрос справочника банков', '', 2),
    ('ТСИС', 'Д', 'Запрос документов', '', 3),
    ('ТСИС', 'С', 'Запрос счетов', '', 4),
    ('ТСИС', 'В', 'Запрос выписки', '', 5),
    ('ТСИС', 'К', 'Запрос курсов валют', '', 6),
    ('ТСВХ', 'Т', 'Текстовое сообщение', '', 1),
    ('ТСВХ', 'Б', 'Справочник банков', '', 2),
    ('ТСВХ', 'Д', 'Документы', '', 3),
    ('ТСВХ', 'С', 'Счета', '', 4),
    ('ТСВХ', 'В', 'Выписка', '', 5),
    ('ТСВХ', 'К', 'Курсы валют', '', 6);

COMMIT;
