-- Lists that are not one table's rows: calendar and tax years, percentage bands, the question set,
-- timesheet compliance, and the event and error logs the jobs screens show.

ALTER TABLE client ADD COLUMN IF NOT EXISTS taxreturnremindersentdatetime timestamp;

-- usp_GetCalendarYear: the years from 2000 to two years ahead; each flag parameter keeps only the
-- years with that flag.
CREATE FUNCTION usp_getcalendaryear(
    p_istaxfileyear boolean DEFAULT NULL,
    p_istaxyear boolean DEFAULT NULL,
    p_iscurrentorpast boolean DEFAULT NULL,
    p_hastaxthreshold boolean DEFAULT NULL,
    p_ispast boolean DEFAULT NULL,
    p_isleaveyear boolean DEFAULT NULL,
    p_isnextorcurrentorpast boolean DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL,
    p_isexchangerateyear boolean DEFAULT NULL,
    p_isnext2orcurrentorpast boolean DEFAULT NULL)
RETURNS TABLE (calendaryear int, istaxfileyear boolean, istaxyear boolean, iscurrentorpast boolean,
    hastaxthreshold boolean, ispast boolean, isleaveyear boolean, isnextorcurrentorpast boolean,
    taxreturnid int, isexchangerateyear boolean, isnext2orcurrentorpast boolean)
LANGUAGE sql STABLE AS $$
    SELECT * FROM (
        SELECT y AS calendaryear,
            y <= extract(year FROM current_date) AS istaxfileyear,
            y < extract(year FROM current_date) AS istaxyear,
            y <= extract(year FROM current_date) AS iscurrentorpast,
            EXISTS (SELECT FROM taxthreshold t WHERE t.calendaryear = y OR t.taxyear = y) AS hastaxthreshold,
            y < extract(year FROM current_date) AS ispast,
            y BETWEEN extract(year FROM current_date) - 2 AND extract(year FROM current_date) + 1 AS isleaveyear,
            y <= extract(year FROM current_date) + 1 AS isnextorcurrentorpast,
            p_taxreturnid AS taxreturnid,
            y <= extract(year FROM current_date) AS isexchangerateyear,
            y <= extract(year FROM current_date) + 2 AS isnext2orcurrentorpast
        FROM generate_series(2000, extract(year FROM current_date)::int + 2) y) c
    WHERE (p_istaxfileyear IS NOT TRUE OR c.istaxfileyear)
      AND (p_istaxyear IS NOT TRUE OR c.istaxyear)
      AND (p_iscurrentorpast IS NOT TRUE OR c.iscurrentorpast)
      AND (p_hastaxthreshold IS NOT TRUE OR c.hastaxthreshold)
      AND (p_ispast IS NOT TRUE OR c.ispast)
      AND (p_isleaveyear IS NOT TRUE OR c.isleaveyear)
      AND (p_isnextorcurrentorpast IS NOT TRUE OR c.isnextorcurrentorpast)
      AND (p_isexchangerateyear IS NOT TRUE OR c.isexchangerateyear)
      AND (p_isnext2orcurrentorpast IS NOT TRUE OR c.isnext2orcurrentorpast)
    ORDER BY c.calendaryear DESC
$$;

-- usp_GetCompanyFamilyPercent: the ownership bands a company question offers.
CREATE FUNCTION usp_getcompanyfamilypercent(p_percentid int DEFAULT NULL)
RETURNS TABLE (percentid int, percentname varchar, ismorethan50 boolean)
LANGUAGE sql IMMUTABLE AS $$
    SELECT b.percentid, b.percentname::varchar, b.ismorethan50
    FROM (VALUES (1, '10% or less', false), (2, 'More than 10% up to 50%', false), (3, 'More than 50%', true)) AS b(percentid, percentname, ismorethan50)
    WHERE p_percentid IS NULL OR b.percentid = p_percentid
$$;

-- The question set: the questions of the question table with their text, order and report section.
CREATE FUNCTION usp_getquestionset(p_questionid int DEFAULT NULL)
RETURNS TABLE (questionid int, questiontext varchar, sortorder int, reportsectionid int)
LANGUAGE sql STABLE AS $$
    SELECT q.questionid, q.questiontext::varchar, q.sortorder, q.reportsectionid FROM question q
    WHERE p_questionid IS NULL OR q.questionid = p_questionid
    ORDER BY q.sortorder, q.questionid
$$;

CREATE FUNCTION usp_savequestionset(
    p_questionid int DEFAULT NULL,
    p_questiontext varchar DEFAULT NULL,
    p_sortorder int DEFAULT NULL,
    p_reportsectionid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (questionid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF COALESCE(trim(p_questiontext), '') = '' THEN
        RAISE EXCEPTION '* The question text is required';
    END IF;
    IF p_questionid IS NULL THEN
        INSERT INTO question (questiontext, sortorder, reportsectionid, addedbyuid)
        VALUES (p_questiontext, p_sortorder, p_reportsectionid, p_webuid)
        RETURNING question.questionid INTO p_questionid;
    ELSE
        UPDATE question q SET questiontext = p_questiontext, sortorder = p_sortorder,
            reportsectionid = p_reportsectionid, updatedbyuid = p_webuid, updateddatetime = localtimestamp
        WHERE q.questionid = p_questionid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The Question record could not be found. It may have been deleted by another user.';
        END IF;
    END IF;
    RETURN QUERY SELECT p_questionid;
END $$;

CREATE FUNCTION usp_deletequestionset(p_questionid int DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$ DELETE FROM question q WHERE q.questionid = p_questionid $$;

-- usp_GetTaxYear_AddTaxReturnList: the tax years a client can be given a new tax return for (the
-- last four), with whether the year before has a return to copy and whether a proforma waits.
CREATE FUNCTION usp_gettaxyear_addtaxreturnlist(p_clientid int DEFAULT NULL, p_isactive boolean DEFAULT NULL, p_taxyear int DEFAULT NULL)
RETURNS TABLE (clientid int, taxyear int, hascopyabletaxreturn boolean, hasproforma boolean, isactive boolean)
LANGUAGE sql STABLE AS $$
    SELECT p_clientid, y,
        EXISTS (SELECT FROM taxreturn t WHERE t.clientid = p_clientid AND t.taxyear = y - 1 AND COALESCE(t.taxreturnstatusid, 1) <> 2),
        EXISTS (SELECT FROM taxreturn t WHERE t.clientid = p_clientid AND t.taxyear = y AND t.taxreturnstatusid = 9),
        NOT EXISTS (SELECT FROM taxreturn t WHERE t.clientid = p_clientid AND t.taxyear = y AND COALESCE(t.taxreturnstatusid, 1) NOT IN (2, 9))
    FROM generate_series(extract(year FROM current_date)::int - 4, extract(year FROM current_date)::int - 1) y
    WHERE (p_taxyear IS NULL OR y = p_taxyear)
      AND (p_isactive IS NOT TRUE OR NOT EXISTS (SELECT FROM taxreturn t WHERE t.clientid = p_clientid AND t.taxyear = y AND COALESCE(t.taxreturnstatusid, 1) NOT IN (2, 9)))
    ORDER BY y DESC
$$;

CREATE FUNCTION usp_gettaxyear_cchtaxreturnimport()
RETURNS TABLE (taxyear int)
LANGUAGE sql STABLE AS $$
    SELECT y FROM generate_series(extract(year FROM current_date)::int - 4, extract(year FROM current_date)::int - 1) y
    ORDER BY y DESC
$$;

CREATE FUNCTION usp_saveclient_taxreturnremindersentdatetime(p_clientid int DEFAULT NULL)
RETURNS TABLE (clientid int)
LANGUAGE sql AS $$
    UPDATE client c SET taxreturnremindersentdatetime = localtimestamp WHERE c.clientid = p_clientid RETURNING c.clientid
$$;

-- Timesheet compliance: each working day (as the leave counts them: the work pattern's days that
-- are not public holidays of the user's location) of each active user in the range, not on
-- approved leave, with the hours booked against the user's working hours.
CREATE FUNCTION usp_gettimesheetkpi_list(
    p_datefrom date DEFAULT NULL,
    p_dateto date DEFAULT NULL,
    p_ismissinghours boolean DEFAULT NULL,
    p_jobtitlegroupid int DEFAULT NULL,
    p_locationid int DEFAULT NULL,
    p_parentusergroupid int DEFAULT NULL,
    p_teammemberuid int DEFAULT NULL)
RETURNS TABLE (teammemberuid int, teammemberuserdisplayname varchar, timesheetdate date, timesheetyear int,
    timesheethours numeric, workinghours numeric, missinghours numeric, ismissinghours boolean,
    jobtitlegroupid int, jobtitlegroupname varchar, jobtitlename varchar, locationid int, locationname varchar,
    parentusergroupid int, usergroupname varchar)
LANGUAGE sql STABLE AS $$
    SELECT * FROM (
        SELECT u.dbuserid AS teammemberuid, u.displayname AS teammemberuserdisplayname, d::date AS timesheetdate,
            extract(year FROM d)::int AS timesheetyear,
            COALESCE(sum(t.timesheethours), 0) AS timesheethours, COALESCE(u.workinghours, 0)::numeric AS workinghours,
            greatest(COALESCE(u.workinghours, 0) - COALESCE(sum(t.timesheethours), 0), 0) AS missinghours,
            COALESCE(sum(t.timesheethours), 0) < COALESCE(u.workinghours, 0) AS ismissinghours,
            jt.jobtitlegroupid, jg.jobtitlegroupname, jt.jobtitlename, u.locationid, l.locationname,
            u.usergroupid AS parentusergroupid, ug.usergroupname
        FROM dbuser u
        CROSS JOIN generate_series(COALESCE(p_datefrom, current_date - 7), COALESCE(p_dateto, current_date - 1), interval '1 day') d
        LEFT JOIN timesheet t ON t.teammemberuid = u.dbuserid AND t.timesheetdate = d::date
        LEFT JOIN jobtitle jt ON jt.jobtitleid = u.jobtitleid
        LEFT JOIN jobtitlegroup jg ON jg.jobtitlegroupid = jt.jobtitlegroupid
        LEFT JOIN location l ON l.locationid = u.locationid
        LEFT JOIN usergroup ug ON ug.usergroupid = u.usergroupid
        WHERE u.isactive AND telrarel_workingdaycount(u.dbuserid, d::date, d::date) = 1
          AND NOT EXISTS (SELECT FROM teamleave v WHERE v.teammemberuid = u.dbuserid AND d::date BETWEEN v.fromdate AND v.todate
                          AND v.approveddatetime IS NOT NULL)
          AND (p_teammemberuid IS NULL OR u.dbuserid = p_teammemberuid)
          AND (p_locationid IS NULL OR u.locationid = p_locationid)
          AND (p_jobtitlegroupid IS NULL OR jt.jobtitlegroupid = p_jobtitlegroupid)
          AND (p_parentusergroupid IS NULL OR u.usergroupid = p_parentusergroupid)
        GROUP BY u.dbuserid, u.displayname, d, u.workinghours, jt.jobtitlegroupid, jg.jobtitlegroupname,
            jt.jobtitlename, u.locationid, l.locationname, u.usergroupid, ug.usergroupname) k
    WHERE p_ismissinghours IS NOT TRUE OR k.ismissinghours
    ORDER BY 2, 3
$$;

CREATE FUNCTION usp_gettimesheetkpi_summarylist(
    p_datefrom date DEFAULT NULL,
    p_dateto date DEFAULT NULL,
    p_jobtitlegroupid int DEFAULT NULL,
    p_locationid int DEFAULT NULL,
    p_parentusergroupid int DEFAULT NULL,
    p_teammemberuid int DEFAULT NULL)
RETURNS TABLE (teammemberuid int, teammemberuserdisplayname varchar, jobtitlegroupid int, jobtitlegroupname varchar,
    jobtitlename varchar, locationid int, locationname varchar, parentusergroupid int, usergroupname varchar,
    totaltimesheetdays int, complianttimesheetdays int, noncomplianttimesheetdays int,
    complianttimesheetpercent numeric, peergroupcomplianttimesheetpercent numeric)
LANGUAGE sql STABLE AS $$
    WITH k AS (SELECT * FROM usp_gettimesheetkpi_list(p_datefrom, p_dateto, NULL, p_jobtitlegroupid, p_locationid, p_parentusergroupid, p_teammemberuid)),
    s AS (
        SELECT k.teammemberuid, k.teammemberuserdisplayname, k.jobtitlegroupid, k.jobtitlegroupname, k.jobtitlename,
            k.locationid, k.locationname, k.parentusergroupid, k.usergroupname,
            count(*)::int AS total, (count(*) FILTER (WHERE NOT k.ismissinghours))::int AS compliant
        FROM k GROUP BY 1, 2, 3, 4, 5, 6, 7, 8, 9)
    SELECT s.teammemberuid, s.teammemberuserdisplayname, s.jobtitlegroupid, s.jobtitlegroupname, s.jobtitlename,
        s.locationid, s.locationname, s.parentusergroupid, s.usergroupname, s.total, s.compliant, s.total - s.compliant,
        round(s.compliant::numeric / NULLIF(s.total, 0), 4),
        round((SELECT sum(p.compliant)::numeric / NULLIF(sum(p.total), 0) FROM s p WHERE p.jobtitlegroupid IS NOT DISTINCT FROM s.jobtitlegroupid), 4)
    FROM s ORDER BY s.teammemberuserdisplayname
$$;

-- The event log of one job kind, for the CCH export and import screens.
CREATE FUNCTION telrarel_eventlog_of(p_operationsubtypeid int, p_eventname text)
RETURNS TABLE (eventlogid int, compositeeventstatusname varchar, startlocaldatetime timestamp,
    endlocaldatetime timestamp, eventseconds int, trafficlightid int)
LANGUAGE sql STABLE AS $$
    SELECT e.eventlogid, e.compositeeventstatusname, e.startlocaldatetime, e.endlocaldatetime, e.eventseconds,
        CASE WHEN e.eventstatusid IN (1, 6) THEN 2 WHEN e.eventstatusid IN (2, 7) THEN 1 ELSE 3 END
    FROM usp_system_geteventlog() e JOIN eventlog l ON l.eventlogid = e.eventlogid
    WHERE l.operationsubtypeid = p_operationsubtypeid OR l.eventname ILIKE p_eventname
$$;

CREATE FUNCTION usp_geteventlog_cchclientexport()
RETURNS TABLE (eventlogid int, compositeeventstatusname varchar, startlocaldatetime timestamp,
    endlocaldatetime timestamp, eventseconds int, trafficlightid int)
LANGUAGE sql STABLE AS $$ SELECT * FROM telrarel_eventlog_of(NULL, '%CCHClientExport%') $$;

CREATE FUNCTION usp_geteventlog_cchtaxreturnexport()
RETURNS TABLE (eventlogid int, compositeeventstatusname varchar, startlocaldatetime timestamp,
    endlocaldatetime timestamp, eventseconds int, trafficlightid int)
LANGUAGE sql STABLE AS $$ SELECT * FROM telrarel_eventlog_of(NULL, '%CCHTaxReturnExport%') $$;

CREATE FUNCTION usp_geteventlog_cchtaxreturnimport()
RETURNS TABLE (eventlogid int, compositeeventstatusname varchar, startlocaldatetime timestamp,
    endlocaldatetime timestamp, eventseconds int, trafficlightid int)
LANGUAGE sql STABLE AS $$ SELECT * FROM telrarel_eventlog_of(NULL, '%CCHTaxReturnImport%') $$;

CREATE FUNCTION usp_system_geteventlog_deploymentlist()
RETURNS TABLE (eventlogid int, compositeeventstatusname varchar, startlocaldatetime timestamp,
    endlocaldatetime timestamp, eventseconds int, trafficlightid int)
LANGUAGE sql STABLE AS $$ SELECT * FROM telrarel_eventlog_of(31, '%Deploy%') $$;

-- SQL timeouts: the timeouts logged in the last hour, and whether they pass Config's alert and
-- elevate counts.
CREATE FUNCTION usp_system_geterrorlog_sqltimeoutlist(p_fromdatetime timestamp DEFAULT NULL, p_todatetime timestamp DEFAULT NULL)
RETURNS TABLE (errorlogid int, eventname varchar, parametertext text, username varchar, executiontime int, addeddatetime timestamp)
LANGUAGE sql STABLE AS $$
    SELECT l.errorlogid, l.eventname, l.parametertext, l.username, l.executiontime, l.addeddatetime FROM errorlog l
    WHERE l.errortypeid = 15
      AND l.addeddatetime >= COALESCE(p_fromdatetime, localtimestamp - interval '1 hour')
      AND l.addeddatetime < COALESCE(p_todatetime, localtimestamp)
    ORDER BY l.errorlogid
$$;

CREATE FUNCTION usp_system_geterrorlog_sqltimeoutalerttext()
RETURNS TABLE (fromdatetime timestamp, todatetime timestamp, isalert boolean, iselevate boolean, timeoutalerttext varchar)
LANGUAGE sql STABLE AS $$
    WITH t AS (SELECT count(*) AS n, string_agg(DISTINCT l.eventname, ', ') AS names FROM usp_system_geterrorlog_sqltimeoutlist() l),
         c AS (SELECT COALESCE(c.sqltimeoutalertcount, 10) AS alertcount, COALESCE(c.sqltimeoutelevatecount, 20) AS elevatecount
               FROM config c ORDER BY c.configid LIMIT 1)
    SELECT localtimestamp - interval '1 hour', localtimestamp, t.n >= c.alertcount, t.n >= c.elevatecount,
        (t.n || ' SQL timeout(s) in the last hour' || COALESCE(': ' || t.names, ''))::varchar
    FROM t, c
$$;
