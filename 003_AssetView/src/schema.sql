-- AssetView database (SQL Server): the tables and columns cCommonDatabase reads and writes.
-- SeriesGraficos: one stored graph of one to four series. The defaults let a graph stored with
-- fewer series read back: fGetGraphIntoDB fails on a NULL column, and Default.aspx tests
-- svalues3 against " " and svalues1/svalues2 against "".
create table SeriesGraficos (
    idGrafico int identity(1,1) not null primary key,
    CodTipoGraf int not null,
    eventmoment smalldatetime not null,
    svalues text not null default '',
    svalues1 text not null default '',
    svalues2 text not null default '',
    svalues3 text not null default ' ',
    timeout int not null default 0,
    delay int not null default 0
);

create table Devices (
    codDevice int not null primary key,
    DeviceID varchar(50) not null
);

create table Blocks (
    CodBlock int not null primary key,
    codDevice int not null,
    Mnemonic varchar(50) not null,
    BlockTag varchar(50) not null,
    CodHIRTBlock int null
);

create table hart (
    CodBlock int not null,
    DeviceID varchar(50) not null,
    DeviceTag varchar(50) not null
);
