-- First data: the one Config row the connect requires (every host on this machine), the roles, and
-- two users: admin (role Admin: full access on every security group) and user (role Staff: the
-- day-to-day groups only). Both passwords are "telrarel1".

INSERT INTO config (configid, appid, databaseid, appnamespace, appinstanceid, isliveserver,
    isliveDatabase, isdeploymentinprogress, issecurityrefresh, alertemailaddress, testemailaddress,
    smsalertemailaddress, passwordminlength, passwordmaxlength, passwordmaxchangesperday,
    passwordresetrequestexpirymins, verifyrequestexpirymins, twofactorexpirydays,
    twofactoraccesscodeexpirymins, sessionlogouthours, sessionlogoutinactivitymins,
    timersleepinactivitymins, maxtimerintervalmins, sqltimeoutalertcount, sqltimeoutelevatecount,
    httpretryattemptlimit, httpgatewaytimeoutretrywaittime, httpinternalservererrorretrywaittime,
    httprequesttimeoutretrywaittime, httptoomanyrequestsretrywaittime, httpunauthorizedretrywaittime,
    securitywebserviceurl, webserviceurl, weburl, downloadurl, cchcountry, cchofficename,
    defaulttaxreturntypeid, lastupdateddatetime, cchintegratorkey, generatorroot)
VALUES (1, 1, 1, 'TELRAREL', 1, false,
    false, false, false, 'alerts@127.0.0.1', 'test@127.0.0.1',
    'sms@127.0.0.1', 8, 128, 5,
    60, 1440, 30,
    10, 12, 60,
    30, 5, 10, 20,
    3, 5, 5,
    5, 5, 5,
    'http://127.0.0.1:5081/', 'http://127.0.0.1:5081/', 'http://127.0.0.1:5081/', 'http://127.0.0.1:5081/download', 'US', 'Main Office',
    4, localtimestamp, 'telrarel-integrator', 'Generator');
INSERT INTO template (templateid, templatefullname) VALUES (1, 'CCH Tax Return Export');

INSERT INTO dbuserrole (userroleid, userrolename, userroletypeid, isclient) VALUES
    (1, 'Admin', 1, false),
    (3, 'System', 1, false),
    (4, 'Client', 2, true),
    (5, 'Staff', 1, false);
SELECT setval(pg_get_serial_sequence('dbuserrole', 'userroleid'), 100);

-- Admin and System: full access on every group.
INSERT INTO dbuserrolesecurity (userroleid, securitygroupid, permissiontypeid)
SELECT r.userroleid, g.securitygroupid, 1
FROM dbuserrole r CROSS JOIN dbsecuritygroup g
WHERE r.userroleid IN (1, 3);

-- Staff: the day-to-day groups, a few of them read only; every other group is denied.
INSERT INTO dbuserrolesecurity (userroleid, securitygroupid, permissiontypeid)
SELECT 5, g.securitygroupid, CASE WHEN g.securitygroupname IN ('Clients Basic Info', 'My Performance') THEN 2 ELSE 1 END
FROM dbsecuritygroup g
WHERE g.securitygroupname IN ('TDO Submissions', 'Projects', 'Clients Basic Info', 'Timesheets',
    'Team Leave', 'My Performance');

INSERT INTO dbuser (dbuserid, username, displayname, userinitials, emailaddress, userroleid, isactive,
    dbuserstatusid, isnotsystem, startdate) VALUES
    (1, 'admin', 'Administrator', 'ADM', 'admin@127.0.0.1', 1, true, 7, true, DATE '2020-01-01'),
    (2, 'user', 'Plain User', 'USR', 'user@127.0.0.1', 5, true, 7, true, DATE '2020-01-01');
SELECT setval(pg_get_serial_sequence('dbuser', 'dbuserid'), 100);

-- Their team roles: admin is an Admin, Salesperson, Tax Contact Coordinator and works every
-- workflow step, user a Tax Contact Coordinator, Frontloader and Preparer (the client screens' user
-- combos and a project action's Assign To list these).
INSERT INTO dbuserteamrole (dbuserid, teamroleid) VALUES (1, 7), (1, 9), (1, 1), (1, 2), (1, 3), (1, 4), (1, 5),
    (2, 1), (2, 2), (2, 3);

-- What timesheets, leave and the reports need of them: a location (with its leave allowances),
-- a job title, a user group, a work pattern and working hours; admin approves both users' leave.
INSERT INTO location (locationid, locationname, isactive, defaultworkpatternid, defaultleaveallowance, defaultsickleaveallowance)
VALUES (1, 'Main Location', true, 1, 25, 10);
SELECT setval(pg_get_serial_sequence('location', 'locationid'), 100);
INSERT INTO jobtitlegroup (jobtitlegroupid, jobtitlegroupname) VALUES (1, 'Tax Staff');
SELECT setval(pg_get_serial_sequence('jobtitlegroup', 'jobtitlegroupid'), 100);
INSERT INTO jobtitle (jobtitleid, jobtitlename, jobtitlegroupid, isactive, targetefficiencyhours) VALUES
    (1, 'Tax Manager', 1, true, 1200),
    (2, 'Tax Associate', 1, true, 1200);
SELECT setval(pg_get_serial_sequence('jobtitle', 'jobtitleid'), 100);
INSERT INTO usergroup (usergroupid, usergroupname) VALUES (1, 'Tax Team');
SELECT setval(pg_get_serial_sequence('usergroup', 'usergroupid'), 100);
UPDATE dbuser SET locationid = 1, usergroupid = 1, workpatternid = 1, workinghours = 8, leaveapproveruid = 1,
    jobtitleid = CASE WHEN dbuserid = 1 THEN 1 ELSE 2 END, coachuid = CASE WHEN dbuserid = 2 THEN 1 END
WHERE dbuserid IN (1, 2);

SELECT FROM usp_permissions_savedbuserpassword(1, 'telrarel1', 1);
SELECT FROM usp_permissions_savedbuserpassword(2, 'telrarel1', 1);

-- The remote servers of Enums.RemoteServer, all on this machine: mail to the local SMTP server
-- (port 8025), CCH Axcess to its local stand-in (port 5082), blobs to the Azure Storage emulator
-- with its documented development account.
INSERT INTO remoteserver (remoteserverid, remoteservername, remoteservertypeid, servername, port, username, loginpassword) VALUES
    (1, 'Main Email', 3, '127.0.0.1', 8025, 'telrarel@127.0.0.1', NULL),
    (4, 'CCH Axcess', 5, 'http://127.0.0.1:5082/', 5082, 'telrarel', 'telrarel'),
    (6, 'Engagement Letter Email', 3, '127.0.0.1', 8025, 'letters@127.0.0.1', NULL),
    (7, 'Blob Storage', 2, 'http://127.0.0.1:10000/devstoreaccount1', 10000, 'devstoreaccount1',
        'Eby8vdM02xNOcqFlqUwJPLlmEtlCDXJ1OUzFT50uSRZ6IFsuFq2UVErCz4I6tq/K1SZFPTOtr/KBHBeksoGMGw=='),
    (8, 'ETO Email', 3, '127.0.0.1', 8025, 'eto@127.0.0.1', NULL),
    (9, 'EUST Email', 3, '127.0.0.1', 8025, 'eust@127.0.0.1', NULL);
SELECT setval(pg_get_serial_sequence('remoteserver', 'remoteserverid'), 100);
UPDATE config SET cchremoteserverid = 4;
UPDATE remoteserver SET displayname = 'TELRAREL', emailsignature = 'TELRAREL' WHERE remoteservertypeid = 3;
UPDATE config SET engagementletterccemailaddress = 'letters@127.0.0.1', etotaxreturnnotificationemailaddress = 'eto@127.0.0.1',
    eusttaxreturnnotificationemailaddress = 'eust@127.0.0.1', fftaxreturnnotificationemailaddress = 'ff@127.0.0.1',
    trainingtaxreturnnotificationemailaddress = 'training@127.0.0.1', iswebsiteoffline = false;

INSERT INTO dbscheduler (schedulerid, schedulername) VALUES (1, 'Main');
SELECT setval(pg_get_serial_sequence('dbscheduler', 'schedulerid'), 100);
INSERT INTO dbschedule (schedulename, schedulerid, jobid, dailytime) VALUES ('Overnight', 1, 1934, '02:00');

-- The server's date and time are read on every call: they are never cached. Nor is the one user a
-- verification e-mail is sent to, nor the server's roles that the security refresh makes and drops,
-- nor the staged rows of an exchange-rate import (their summary, read before a file is chosen, says
-- after it whether Commit shows).
UPDATE dbprocdata SET cacheexpirymins = 0
WHERE procname IN ('usp_System_GetSysDate', 'usp_System_GetSysDateTime', 'usp_System_GetLocalDateTime', 'usp_GetDBUser_WebEmailVerify',
    'usp_Permissions_GetDBUserRole_InvalidSQLRole', 'usp_Permissions_GetDBUserRole_MissingSQLRole',
    'usp_GetExchangeRateDate_Import', 'usp_GetExchangeRateDate_ValidImport', 'usp_GetExchangeRateDate_InvalidImport',
    'usp_GetExchangeRate_Import', 'usp_GetExchangeRate_ValidImport', 'usp_GetExchangeRate_InvalidImport');
