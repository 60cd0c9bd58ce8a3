-- The database of the SQL Server stand-in, loaded into PostgreSQL by start.sh: the tables the
-- program uses, its stored procedures as functions in schema dbo, and sample rows. The stand-in
-- calls a procedure's function with the input parameters by name; its OUT parameters named like
-- the procedure's output parameters give their values, and an OUT refcursor a result set.

-- What the given T-SQL needs: + joins strings, a bit column compares with 1.
create function textplus(text, text) returns text language sql immutable as 'select $1 || $2';
create operator + (leftarg = text, rightarg = text, function = textplus);
create function bitequals(boolean, integer) returns boolean language sql immutable as 'select $1 = ($2 <> 0)';
create operator = (leftarg = boolean, rightarg = integer, function = bitequals);

create table mitarbeiter (mitarbeiternr integer primary key, name varchar(50), vorname varchar(50),
    tgnummer varchar(20), aktiv boolean);
create table partner (nrpar00 integer primary key);
create table dokumenttyp (dokumenttypnr integer primary key, aktiv boolean);
create table barcodeetikette (barcodenr bigint primary key, dokumentid varchar(255), mandantnr integer,
    aktiv boolean, erstellt_am timestamp, mutiert_am timestamp, mutierer integer);
create table key_tabelle (keynr integer primary key, beschreibung varchar(255) not null, key_wert integer not null,
    mandantnr integer, aktiv boolean, erstellt_am timestamp, mutiert_am timestamp, mutierer integer);
create table dokument_docm_script (nreintrag serial primary key, dokumentid varchar(255), script varchar(8000),
    erstellt_am timestamp);

create schema dbo;

create function dbo.pr_barcodeetikette_Insert(ibarcodenr bigint, sdokumentid varchar, imandantnr integer, baktiv boolean,
    daerstellt_am timestamp, damutiert_am timestamp, imutierer integer, out ierrorcode integer) language sql as $$
    insert into barcodeetikette values (ibarcodenr, sdokumentid, imandantnr, baktiv, daerstellt_am, damutiert_am, imutierer);
    select 0 $$;
create function dbo.pr_barcodeetikette_Update(ibarcodenr bigint, sdokumentid varchar, imandantnr integer, baktiv boolean,
    daerstellt_am timestamp, damutiert_am timestamp, imutierer integer, out ierrorcode integer) language sql as $$
    update barcodeetikette set dokumentid = sdokumentid, mandantnr = imandantnr, aktiv = baktiv, erstellt_am = daerstellt_am,
        mutiert_am = damutiert_am, mutierer = imutierer where barcodenr = ibarcodenr;
    select 0 $$;
create function dbo.pr_barcodeetikette_Delete(ibarcodenr bigint, out ierrorcode integer) language sql as $$
    delete from barcodeetikette where barcodenr = ibarcodenr;
    select 0 $$;
create function dbo.pr_barcodeetikette_SelectOne(ibarcodenr bigint, out ierrorcode integer, out rs refcursor) language plpgsql as $$
    begin open rs for select * from barcodeetikette where barcodenr = ibarcodenr; ierrorcode := 0; end $$;
create function dbo.pr_barcodeetikette_SelectAll(out ierrorcode integer, out rs refcursor) language plpgsql as $$
    begin open rs for select * from barcodeetikette order by barcodenr; ierrorcode := 0; end $$;

create function dbo.pr_key_tabelle_Insert(ikeynr integer, sbeschreibung varchar, ikey_wert integer, imandantnr integer,
    baktiv boolean, daerstellt_am timestamp, damutiert_am timestamp, imutierer integer, out ierrorcode integer) language sql as $$
    insert into key_tabelle values (ikeynr, sbeschreibung, ikey_wert, imandantnr, baktiv, daerstellt_am, damutiert_am, imutierer);
    select 0 $$;
create function dbo.pr_key_tabelle_Update(ikeynr integer, sbeschreibung varchar, ikey_wert integer, imandantnr integer,
    baktiv boolean, daerstellt_am timestamp, damutiert_am timestamp, imutierer integer, out ierrorcode integer) language sql as $$
    update key_tabelle set beschreibung = sbeschreibung, key_wert = ikey_wert, mandantnr = imandantnr, aktiv = baktiv,
        erstellt_am = daerstellt_am, mutiert_am = damutiert_am, mutierer = imutierer where keynr = ikeynr;
    select 0 $$;
create function dbo.pr_key_tabelle_Delete(ikeynr integer, out ierrorcode integer) language sql as $$
    delete from key_tabelle where keynr = ikeynr;
    select 0 $$;
create function dbo.pr_key_tabelle_SelectOne(ikeynr integer, out ierrorcode integer, out rs refcursor) language plpgsql as $$
    begin open rs for select * from key_tabelle where keynr = ikeynr; ierrorcode := 0; end $$;
create function dbo.pr_key_tabelle_SelectAll(out ierrorcode integer, out rs refcursor) language plpgsql as $$
    begin open rs for select * from key_tabelle order by keynr; ierrorcode := 0; end $$;

create function dbo.pr_Dokument_DOCM_Script_Insert(sdokumentid varchar, sscript varchar, daerstellt_am timestamp,
    out inreintrag integer, out ierrorcode integer) language sql as $$
    insert into dokument_docm_script (dokumentid, script, erstellt_am) values (sdokumentid, sscript, daerstellt_am)
    returning nreintrag, 0 $$;
create function dbo.pr_Dokument_DOCM_Script_SelectOneWNrEintragLogic(inreintrag integer, out ierrorcode integer, out rs refcursor) language plpgsql as $$
    begin open rs for select * from dokument_docm_script where nreintrag = inreintrag; ierrorcode := 0; end $$;
create function dbo.pr_Dokument_DOCM_Script_SelectAll(out ierrorcode integer, out rs refcursor) language plpgsql as $$
    begin open rs for select * from dokument_docm_script order by nreintrag; ierrorcode := 0; end $$;

insert into mitarbeiter values (1, 'Muster', 'Hans', 'TG0001', true), (2, 'Beispiel', 'Anna', 'TG0002', true),
    (3, 'Frueher', 'Otto', 'TG0003', false);
insert into partner values (123456), (100200);
insert into dokumenttyp values (10, true), (20, true), (30, false);
insert into key_tabelle values (1, 'dokument', 0, 1, true, now(), now(), 1), (2, 'barcodeetikette', 0, 1, true, now(), now(), 1);
