-- The site's data file: the users, keyed by their sign-in name, and one row of system settings.
CREATE TABLE Users (
    UserID TEXT PRIMARY KEY,
    FullName TEXT NOT NULL DEFAULT '',
    EmailAddress TEXT NOT NULL DEFAULT '',
    OTPType INTEGER NOT NULL DEFAULT 0,
    TOTPTimeStep INTEGER NOT NULL DEFAULT 30,
    HOTPUserCounter INTEGER NOT NULL DEFAULT 0,
    HOTPOTPDigits INTEGER NOT NULL DEFAULT 6,
    OTPSecretKey TEXT NOT NULL DEFAULT '',
    TOTPClockDrift INTEGER NOT NULL DEFAULT 0,
    LastLoginDate TEXT
);

CREATE TABLE SystemSettings (
    PageTitle TEXT NOT NULL,
    DialogTitle TEXT NOT NULL,
    DialogLogoFileName TEXT NOT NULL DEFAULT '',
    BackgroundFileName TEXT NOT NULL DEFAULT '',
    LoginBaseColor TEXT NOT NULL,
    LoginDialogTitleBaseColor TEXT NOT NULL,
    TOTPMaxClockDrift INTEGER NOT NULL,        -- minutes
    HOTPLookAheadWindowSize INTEGER NOT NULL,
    MaintenanceMode INTEGER NOT NULL DEFAULT 0,
    FailedLoginAlertEmail TEXT NOT NULL DEFAULT ''
);

-- The same users as the sign-in stand-in's users file (stubs/users).
INSERT INTO Users (UserID, FullName, EmailAddress, OTPType, TOTPTimeStep) VALUES
    ('DOMAIN\alice', 'Alice Example', 'alice@example.com', 0, 30),
    ('DOMAIN\bob', 'Bob Example', 'bob@example.com', 1, 30),
    ('DOMAIN\carol', 'Carol Example', 'carol@example.com', 2, 60);

INSERT INTO SystemSettings (PageTitle, DialogTitle, DialogLogoFileName, LoginBaseColor, LoginDialogTitleBaseColor, TOTPMaxClockDrift, HOTPLookAheadWindowSize)
VALUES ('Password Vault', 'Password Vault Login', 'dialog_logo.png', '#5f7f9f', '#2b4b6b', 5, 10);
