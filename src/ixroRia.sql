-- The empty database that ixroRia ships: its two tables, with the columns that frmPingMain's SQL names.
CREATE TABLE M_IPADDRESS3 (
    IPADDRESS3   TEXT PRIMARY KEY,
    invalid_flg  INTEGER DEFAULT 0,
    mk_date      TEXT,
    up_date      TEXT,
    mk_computer  TEXT,
    up_computer  TEXT,
    mk_loginuser TEXT,
    up_loginuser TEXT
);

CREATE TABLE T_IPADDRESS (
    IPADDRESS    TEXT,
    IPADDRESS4   TEXT,
    serch_date   TEXT,
    serch_ymd    INTEGER,
    serch_hh     INTEGER,
    serch_ymdhh  TEXT,
    status_flg   INTEGER,
    message_err  TEXT,
    mk_date      TEXT,
    up_date      TEXT,
    mk_computer  TEXT,
    up_computer  TEXT,
    mk_loginuser TEXT,
    up_loginuser TEXT
);
