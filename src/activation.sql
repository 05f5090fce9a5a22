-- The activation database's tables, as the program's SQL uses them.
CREATE TABLE Activationeasys (
    software_no nvarchar(50) NOT NULL UNIQUE,
    activation_status nvarchar(50),
    trial_date nvarchar(50),
    sys_id nvarchar(50),
    retrial nvarchar(50)
);

CREATE TABLE updateeasys (
    number int
);
