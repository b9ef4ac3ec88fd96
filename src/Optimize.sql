CREATE TABLE Folder (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    ParentID LONG DEFAULT 0,
    Name TEXT,
    MeasMode LONG DEFAULT 0,
    Exempt YESNO DEFAULT 0,
    CreateDateTime DATETIME DEFAULT (datetime('now', 'localtime'))
);

CREATE TABLE UserMode (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    SingleUserMode YESNO DEFAULT 0,
    CreateDateTime DATETIME DEFAULT (datetime('now', 'localtime'))
);

CREATE TABLE LoginUser (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    UserName TEXT,
    UserPassword TEXT,
    Authority LONG DEFAULT 0,
    Hide YESNO DEFAULT 0,
    LastLoginDateTime DATETIME,
    LastLogoutDateTime DATETIME,
    Reserve TEXT,
    CreateDateTime DATETIME DEFAULT (datetime('now', 'localtime'))
);

CREATE TABLE Patient (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    KarteNO TEXT,
    FolderID LONG DEFAULT 0,
    LastName TEXT,
    FirstName TEXT,
    Address TEXT,
    Phone TEXT,
    Email TEXT,
    Sex LONG DEFAULT 0,
    Birthday DATETIME,
    Height TEXT,
    Weight TEXT,
    Ssn TEXT,
    Medicare TEXT,
    Insurance TEXT,
    Doctor TEXT,
    Medications TEXT,
    Pastillnesses1 LONG DEFAULT 0,
    Pastillnesses2 LONG DEFAULT 0,
    Pastillnesses3 LONG DEFAULT 0,
    Pastillnesses4 LONG DEFAULT 0,
    Pastillnesses5 LONG DEFAULT 0,
    Pastillnesses6 LONG DEFAULT 0,
    MeasMode LONG DEFAULT 0,
    Comments1 TEXT,
    Comments2 TEXT,
    BpLo LONG DEFAULT 0,
    BpHi LONG DEFAULT 0,
    PulLo LONG DEFAULT 0,
    PulHi LONG DEFAULT 0,
    DpLo LONG DEFAULT 0,
    DpHi LONG DEFAULT 0,
    TmHi LONG DEFAULT 0,
    TmHiHome LONG DEFAULT 0,
    Exclude YESNO DEFAULT 0,
    Reserve TEXT,
    CreateDateTime DATETIME DEFAULT (datetime('now', 'localtime')),
    UpdateDateTime DATETIME DEFAULT (datetime('now', 'localtime'))
);

CREATE TABLE Hospital (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    LastName TEXT,
    FirstName TEXT,
    Address TEXT,
    Phone TEXT,
    Email TEXT,
    CompanyName TEXT,
    CreateDateTime DATETIME DEFAULT (datetime('now', 'localtime'))
);

CREATE TABLE GraphStdVal (
    BpLo LONG DEFAULT 0,
    BpHi LONG DEFAULT 0,
    PulLo LONG DEFAULT 0,
    PulHi LONG DEFAULT 0,
    DpLo LONG DEFAULT 0,
    DpHi LONG DEFAULT 0,
    TmHi LONG DEFAULT 0,
    TmHiHome LONG DEFAULT 0,
    ModeKorO LONG DEFAULT 0,
    HpAIS LONG DEFAULT 0,
    HpAID LONG DEFAULT 0,
    HpSIS LONG DEFAULT 0,
    HpSID LONG DEFAULT 0,
    HoAIS LONG DEFAULT 0,
    HoAID LONG DEFAULT 0,
    HoSIS LONG DEFAULT 0,
    HoSID LONG DEFAULT 0,
    PrnDatalist YESNO DEFAULT 0,
    PrnCorrelation YESNO DEFAULT 0,
    PrnHistogram YESNO DEFAULT 0,
    PrnCircadian YESNO DEFAULT 0,
    PrnHBI YESNO DEFAULT 0,
    PrnAve YESNO DEFAULT 0,
    PrnDP YESNO DEFAULT 0,
    PrnMini YESNO DEFAULT 0,
    PrBpPulLo LONG DEFAULT 0,
    PrBpPulHi LONG DEFAULT 0,
    PrDPLo LONG DEFAULT 0,
    PrDPHi LONG DEFAULT 0,
    PrTmHi LONG DEFAULT 0,
    CreateDateTime DATETIME DEFAULT (datetime('now', 'localtime')),
    UpdateDateTime DATETIME DEFAULT (datetime('now', 'localtime')),
    PrnPersonal1 YESNO DEFAULT 0,
    PrnPersonal2 YESNO DEFAULT 0,
    PrnMeas1 YESNO DEFAULT 0,
    PrnMeas2 YESNO DEFAULT 0,
    PrnPersonal3 YESNO DEFAULT 0
);

CREATE TABLE MeasModeMain (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    ModeName TEXT,
    CreateDateTime DATETIME DEFAULT (datetime('now', 'localtime')),
    UpdateDateTime DATETIME DEFAULT (datetime('now', 'localtime'))
);

CREATE TABLE MeasModeSub (
    ID LONG DEFAULT 0,
    TimeStart DATETIME,
    TimeInterval LONG DEFAULT 0,
    CreateDateTime DATETIME DEFAULT (datetime('now', 'localtime')),
    UpdateDateTime DATETIME DEFAULT (datetime('now', 'localtime'))
);

CREATE TABLE MeasMain (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    PatientID LONG DEFAULT 0,
    MeasDateTime DATETIME,
    MeasMach TEXT,
    ModeCSV TEXT,
    AnalyzeMode LONG DEFAULT 0,
    StartAll DATETIME,
    PeriodAll LONG DEFAULT 0,
    StartPart DATETIME,
    PeriodPart LONG DEFAULT 0,
    H1Amin LONG DEFAULT 0,
    H1Amax LONG DEFAULT 0,
    H2Amin LONG DEFAULT 0,
    H2Amax LONG DEFAULT 0,
    H1Pmin LONG DEFAULT 0,
    H1Pmax LONG DEFAULT 0,
    H2Pmin LONG DEFAULT 0,
    H2Pmax LONG DEFAULT 0,
    Val1A LONG DEFAULT 0,
    Val2A LONG DEFAULT 0,
    Val1P LONG DEFAULT 0,
    Val2P LONG DEFAULT 0,
    DataSelected YESNO DEFAULT 0,
    RiseTime TEXT,
    BedTime TEXT,
    FirstPrs TEXT,
    CuffSize TEXT,
    RecorderID TEXT,
    BuzzerMode YESNO DEFAULT 0,
    DispMode YESNO DEFAULT 0,
    MeasMode LONG DEFAULT 0,
    LastSelected YESNO DEFAULT 0,
    CreateUserName TEXT,
    UpdateUserName TEXT,
    CreateDateTime DATETIME DEFAULT (datetime('now', 'localtime')),
    UpdateDateTime DATETIME DEFAULT (datetime('now', 'localtime')),
    Comment TEXT
);

CREATE TABLE MeasSub (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    MeasureID LONG DEFAULT 0,
    MeasDateTime DATETIME,
    Exclude YESNO DEFAULT 0,
    Sleep YESNO DEFAULT 0,
    Manual YESNO DEFAULT 0,
    DataID TEXT,
    Comment TEXT,
    KorO LONG DEFAULT 0,
    KPp LONG DEFAULT 0,
    KDia LONG DEFAULT 0,
    KPul LONG DEFAULT 0,
    KSys LONG DEFAULT 0,
    KMap LONG DEFAULT 0,
    KDP SINGLE DEFAULT 0,
    KError TEXT,
    KEcode LONG DEFAULT 0,
    OPp LONG DEFAULT 0,
    ODia LONG DEFAULT 0,
    OPul LONG DEFAULT 0,
    OSys LONG DEFAULT 0,
    OMap LONG DEFAULT 0,
    ODP SINGLE DEFAULT 0,
    OError TEXT,
    OEcode LONG DEFAULT 0,
    KODataID LONG DEFAULT 0,
    CreateDateTime DATETIME DEFAULT (datetime('now', 'localtime')),
    UpdateDateTime DATETIME DEFAULT (datetime('now', 'localtime'))
);

CREATE TABLE MeasCondition (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    PatientID LONG DEFAULT 0,
    RecorderType TEXT,
    LendDateTime DATETIME,
    RecorderSN TEXT,
    Display YESNO DEFAULT 0,
    DataID TEXT,
    IntervalMode LONG DEFAULT 0,
    Sleep LONG DEFAULT 0,
    Start1 DATETIME,
    Interval1 LONG DEFAULT 0,
    Start2 DATETIME,
    Interval2 LONG DEFAULT 0,
    Start3 DATETIME,
    Interval3 LONG DEFAULT 0,
    Start4 DATETIME,
    Interval4 LONG DEFAULT 0,
    Start5 DATETIME,
    Interval5 LONG DEFAULT 0,
    Start6 DATETIME,
    Interval6 LONG DEFAULT 0,
    EndTime DATETIME,
    Buzzer YESNO DEFAULT 0,
    FirstRate TEXT,
    MaxRate TEXT,
    CreateDateTime DATETIME DEFAULT (datetime('now', 'localtime')),
    UpdateDateTime DATETIME DEFAULT (datetime('now', 'localtime'))
);

CREATE TABLE SetLang (
    LangKind TEXT,
    AreaKind TEXT
);

CREATE TABLE DBVersion (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    DBVer TEXT,
    CreateDateTime DATETIME DEFAULT (datetime('now', 'localtime'))
);
