-- The CRM database of the sign-in page: hospitals, users and each user's group in a hospital, with
-- sample rows to sign in with. Running it again keeps what is there.
CREATE TABLE IF NOT EXISTS hospital (
    mh_code    varchar(10) PRIMARY KEY,
    mh_name    varchar(100) NOT NULL,
    mh_central boolean NOT NULL DEFAULT false
);

CREATE TABLE IF NOT EXISTS app_user (
    usr_code         varchar(10) PRIMARY KEY,
    usr_name         varchar(50) NOT NULL UNIQUE,
    usr_password     varchar(100) NOT NULL,
    usr_designation  varchar(50),
    usr_real_name    varchar(100),
    doc_code         varchar(10),
    grp_key          varchar(10),
    default_hospital varchar(10),
    default_module   varchar(10)
);

CREATE TABLE IF NOT EXISTS user_group (
    usr_code varchar(10),
    mh_code  varchar(10),
    grp_key  varchar(10) NOT NULL,
    PRIMARY KEY (usr_code, mh_code)
);

INSERT INTO hospital VALUES ('H01', 'City Hospital', false) ON CONFLICT DO NOTHING;
INSERT INTO app_user VALUES
    ('U001', 'admin', 'admin123', 'Administrator', 'Asha Rao', 'D001', 'G01', 'H01', 'CRM'),
    ('U002', 'desk', 'desk123', 'Receptionist', 'Ravi Menon', NULL, 'G02', NULL, NULL)
    ON CONFLICT DO NOTHING;
INSERT INTO user_group VALUES ('U001', 'H01', 'ADM') ON CONFLICT DO NOTHING;
