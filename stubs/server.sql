-- Stand-in for the IBM i database host, on PostgreSQL. A library is a schema (names fold to lower
-- case: dF_Autos -> df_autos) and the programs in dP_Autos are procedures. Loaded afresh into a
-- new database by stubs/start-server.sh.

create schema df_autos;
create schema dp_autos;

-- Codes: '01' the company, '02' the departments. Every key is a number standing right-aligned.
create table df_autos.dtix001 (
    xtypft char(2) not null,
    xkeyft char(15) not null,
    xtxtft char(40) not null default '',
    xkodft char(1) not null default ' ',
    primary key (xtypft, xkeyft)
);

-- Work periods, with the times as "HH:mm".
create table df_autos.dtiv001 (
    vkeyft numeric(5) primary key,
    vtxtft char(30) not null default '',
    vfklft char(5) not null default '',
    vtklft char(5) not null default ''
);

-- Muster persons. ajtpft is the current job type: blank when out.
create table df_autos.dtia001 (
    aansft numeric(6) primary key,
    anvnft char(30) not null default '',
    aavdft numeric(3) not null default 0,
    apnrft numeric(11) not null default 0,
    akodft char(1) not null default ' ',
    ajtpft char(2) not null default ' ',
    amanft numeric(6) not null default 0,
    amonft numeric(7) not null default 0,
    amjtft char(2) not null default ' ',
    adaift date not null default current_date,
    asklft time(0) not null default '00:00'
);

-- Orders.
create table df_autos.dtio001 (
    oaonft numeric(7) primary key,
    onvnft char(30) not null default ''
);

-- Stampings, one for each clock-in that was clocked out.
create table df_autos.dtds00106 (
    sansft numeric(6) not null,
    sdaift date not null,
    sinkft time(0) not null,
    sdauft date not null,
    sutkft time(0) not null,
    savdft numeric(3) not null,
    sjtpft char(2) not null,
    smntft numeric(5) not null
);

-- DB2's DIGITS: the digits of a number, zero-padded.
create function public.digits(n numeric) returns text
    language sql immutable as $$ select lpad(trunc(abs(n))::text, 11, '0') $$;

-- DB2 compares a char column with a number as a number: xkeyft >= 900.
create function public.char_ge_int(a bpchar, b integer) returns boolean
    language sql immutable as $$ select trim(a)::numeric >= b $$;
create function public.char_le_int(a bpchar, b integer) returns boolean
    language sql immutable as $$ select trim(a)::numeric <= b $$;
create operator public.>= (leftarg = bpchar, rightarg = integer, function = public.char_ge_int);
create operator public.<= (leftarg = bpchar, rightarg = integer, function = public.char_le_int);

-- The number in a text argument, or null when it is not a whole number.
create function dp_autos.tall(t text) returns integer
    language sql immutable as $$ select case when trim(t) ~ '^[0-9]+$' then trim(t)::integer end $$;

-- Departments: 22 adds, 21 renames, 23 removes (xkodft 'U'). Result codes: '00' done, '50' the
-- number is taken, '61' a wrong number, '62' a blank name, '99' another code.
create procedure dp_autos.dtp2681r(inout avdnr text, inout avdnavn text, inout returkode text)
language plpgsql as $$
declare
    nr integer := dp_autos.tall(avdnr);
    kode text := trim(returkode);
    nokkel char(15);
    funnet df_autos.dtix001%rowtype;
begin
    if kode not in ('21', '22', '23') then
        returkode := '99';
        return;
    end if;
    if nr is null or nr < 900 or nr > 999 then
        returkode := '61';
        return;
    end if;
    nokkel := lpad(nr::text, 15);
    select * into funnet from df_autos.dtix001 where xtypft = '02' and xkeyft = nokkel;
    if kode in ('21', '22') and coalesce(trim(avdnavn), '') = '' then
        returkode := '62';
        return;
    end if;
    if kode = '21' then
        if not found or funnet.xkodft = 'U' then
            returkode := '61';
            return;
        end if;
        update df_autos.dtix001 set xtxtft = avdnavn where xtypft = '02' and xkeyft = nokkel;
    elsif kode = '22' then
        if found and funnet.xkodft <> 'U' then
            returkode := '50';
            return;
        end if;
        if found then
            update df_autos.dtix001 set xtxtft = avdnavn, xkodft = ' ' where xtypft = '02' and xkeyft = nokkel;
        else
            insert into df_autos.dtix001 (xtypft, xkeyft, xtxtft, xkodft) values ('02', nokkel, avdnavn, ' ');
        end if;
    else
        update df_autos.dtix001 set xkodft = 'U' where xtypft = '02' and xkeyft = nokkel;
    end if;
    avdnr := nr::text;
    returkode := '00';
end $$;

-- Clocking for the active persons whose number and department lie in the ranges (a blank bound
-- is no bound): 25 clocks in those that are out, 26 clocks out those that are in and writes a
-- stamping for each. Result codes: '00' done, '99' another code.
create procedure dp_autos.dtp285cl(inout framek text, inout tilmek text, inout fraavd text,
                                   inout tilavd text, inout kode text)
language plpgsql as $$
declare
    na timestamp(0) := localtimestamp(0);
    valgte numeric[];
begin
    select array_agg(aansft) into valgte from df_autos.dtia001
        where akodft <> 'U'
          and aansft >= coalesce(dp_autos.tall(framek), 0) and aansft <= coalesce(dp_autos.tall(tilmek), 999999)
          and aavdft >= coalesce(dp_autos.tall(fraavd), 0) and aavdft <= coalesce(dp_autos.tall(tilavd), 999);
    if trim(kode) = '25' then
        update df_autos.dtia001
            set ajtpft = coalesce(nullif(trim(amjtft), ''), 'MØ'), adaift = na::date, asklft = na::time
            where aansft = any(valgte) and trim(ajtpft) = '';
    elsif trim(kode) = '26' then
        insert into df_autos.dtds00106 (sansft, sdaift, sinkft, sdauft, sutkft, savdft, sjtpft, smntft)
            select aansft, adaift, asklft, na::date, na::time, aavdft, ajtpft,
                   floor(extract(epoch from na - (adaift + asklft)) / 60)
            from df_autos.dtia001
            where aansft = any(valgte) and trim(ajtpft) <> '';
        update df_autos.dtia001 set ajtpft = ' '
            where aansft = any(valgte) and trim(ajtpft) <> '';
    else
        kode := '99';
        return;
    end if;
    kode := '00';
end $$;

-- 23 removes a person from muster (akodft 'U') and returns its values in the other arguments.
-- Result codes: '00' done, '99' another code or no such person.
create procedure dp_autos.dtp2401r(inout ansattnr text, inout navn text, inout avdeling text,
                                   inout statuskode text, inout monansnr text, inout mononr text,
                                   inout monjt text, inout monpnr text, inout kode text)
language plpgsql as $$
declare
    p df_autos.dtia001%rowtype;
begin
    if trim(kode) <> '23' then
        kode := '99';
        return;
    end if;
    update df_autos.dtia001 set akodft = 'U' where aansft = dp_autos.tall(ansattnr) returning * into p;
    if not found then
        kode := '99';
        return;
    end if;
    navn := p.anvnft;
    avdeling := p.aavdft::text;
    statuskode := p.akodft;
    monansnr := p.amanft::text;
    mononr := p.amonft::text;
    monjt := p.amjtft;
    monpnr := p.apnrft::text;
    kode := '00';
end $$;

-- A small sample, so the program has something to show once logged in.
insert into df_autos.dtix001 (xtypft, xkeyft, xtxtft) values
    ('01', lpad('1', 15), 'Eksempel AS'),
    ('02', lpad('901', 15), 'Verksted'),
    ('02', lpad('902', 15), 'Lager'),
    ('02', lpad('903', 15), 'Kontor');
insert into df_autos.dtiv001 values (1, 'Kveld', '17:00', '23:00');
insert into df_autos.dtio001 values (5001, 'Kari Nordmann'), (5002, 'Ola Hansen'), (5003, 'Per Olsen');
insert into df_autos.dtia001 (aansft, anvnft, aavdft, apnrft, amanft, amonft, amjtft) values
    (101, 'Kari Nordmann', 901, 12345678901, 101, 5001, 'MØ'),
    (102, 'Ola Hansen', 902, 0, 102, 5002, 'MØ'),
    (103, 'Per Olsen', 903, 0, 103, 5003, 'MØ');
insert into df_autos.dtds00106 values
    (101, date_trunc('month', current_date)::date, '07:00', date_trunc('month', current_date)::date, '15:30', 901, 'MØ', 510),
    (102, date_trunc('month', current_date)::date, '14:00', date_trunc('month', current_date)::date, '22:00', 902, 'MØ', 480),
    (103, date_trunc('month', current_date)::date, '08:00', date_trunc('month', current_date)::date, '12:00', 903, 'MU', 240);
