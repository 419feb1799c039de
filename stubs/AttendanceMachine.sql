-- Stand-in for the attendance machine's own database, which belongs to the device's software and
-- is outside this project: only the tables and columns that DL/CheckInOutMachine.vb and
-- DL/SolutionX100C.vb use. Run it into <DatabaseAttendanceMachine>.db beside the ERP database.
CREATE TABLE USERINFO (
    USERID INT NOT NULL PRIMARY KEY,
    BADGENUMBER VARCHAR(24) NOT NULL DEFAULT (''),
    NAME VARCHAR(40) NOT NULL DEFAULT (''),
    DEFAULTDEPTID INT NOT NULL DEFAULT (0),
    ATT INT NOT NULL DEFAULT (0),
    INLATE INT NOT NULL DEFAULT (0),
    OUTEARLY INT NOT NULL DEFAULT (0),
    OVERTIME INT NOT NULL DEFAULT (0),
    SEP INT NOT NULL DEFAULT (0),
    HOLIDAY INT NOT NULL DEFAULT (0),
    LUNCHDURATION INT NOT NULL DEFAULT (0),
    MVerifyPass VARCHAR(10) NOT NULL DEFAULT (''),
    privilege INT NOT NULL DEFAULT (0),
    InheritDeptSch INT NOT NULL DEFAULT (0),
    InheritDeptSchClass INT NOT NULL DEFAULT (0),
    AutoSchPlan INT NOT NULL DEFAULT (0),
    MinAutoSchInterval INT NOT NULL DEFAULT (0),
    RegisterOT INT NOT NULL DEFAULT (0),
    InheritDeptRule INT NOT NULL DEFAULT (0),
    EMPRIVILEGE INT NOT NULL DEFAULT (0),
    CardNo VARCHAR(20) NOT NULL DEFAULT (''),
    FaceGroup INT NOT NULL DEFAULT (0),
    AccGroup INT NOT NULL DEFAULT (0),
    UseAccGroupTZ INT NOT NULL DEFAULT (0),
    VerifyCode INT NOT NULL DEFAULT (0),
    Expires INT NOT NULL DEFAULT (0),
    ValidCount INT NOT NULL DEFAULT (0),
    TimeZone1 INT NOT NULL DEFAULT (0),
    TimeZone2 INT NOT NULL DEFAULT (0),
    TimeZone3 INT NOT NULL DEFAULT (0),
    FSelected INT NOT NULL DEFAULT (0)
)
CREATE TABLE CHECKINOUT (
    USERID INT NOT NULL,
    CHECKTIME DATETIME NOT NULL,
    CHECKTYPE VARCHAR(1) NOT NULL DEFAULT ('I'),
    VERIFYCODE INT NOT NULL DEFAULT (0),
    SENSORID VARCHAR(5) NOT NULL DEFAULT (''),
    Memoinfo VARCHAR(30) NULL,
    WorkCode VARCHAR(24) NOT NULL DEFAULT (''),
    sn VARCHAR(20) NOT NULL DEFAULT (''),
    UserExtFmt INT NOT NULL DEFAULT (0),
    PRIMARY KEY (USERID, CHECKTIME)
)
CREATE TABLE Biotemplate (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    user_id INT NOT NULL DEFAULT (0),
    user_pin VARCHAR(64) NOT NULL DEFAULT (''),
    create_operator VARCHAR(30) NOT NULL DEFAULT (''),
    create_time DATETIME NOT NULL DEFAULT (GETDATE()),
    valid_flag INT NOT NULL DEFAULT (0),
    is_duress INT NOT NULL DEFAULT (0),
    bio_type INT NOT NULL DEFAULT (0),
    version VARCHAR(20) NOT NULL DEFAULT (''),
    data_format INT NOT NULL DEFAULT (0),
    template_no INT NOT NULL DEFAULT (0),
    template_no_index INT NOT NULL DEFAULT (0),
    Template_Data VARCHAR(3000) NOT NULL DEFAULT (''),
    nOldType INT NOT NULL DEFAULT (0)
)
