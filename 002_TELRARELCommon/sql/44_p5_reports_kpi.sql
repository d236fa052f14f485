-- Procedures of part P5-reports-kpi: plain Gets (a select with the filters as parameters), Saves
-- (insert or update, handing the key back as the InputOutput column) and Deletes.

-- Report figures are computed when read, from the projects' workflow actions, timesheets and
-- assessments; a project's days and KPI statuses (ids as kpistatus) from telrarel_projectrow
-- (43_p4), as the project screens read them.

-- A quality rating as a number: its text when that is a number, else its id.
CREATE FUNCTION telrarel_ratingvalue(p_qualityratingid int)
RETURNS numeric LANGUAGE sql STABLE AS $$
    SELECT COALESCE(NULLIF(substring(r.rating FROM '^\s*([0-9]+(\.[0-9]+)?)'), '')::numeric, r.qualityratingid::numeric)
    FROM qualityrating r WHERE r.qualityratingid = p_qualityratingid
$$;

-- A team member's job title, its group, user group and location.
CREATE FUNCTION telrarel_teammember()
RETURNS TABLE (teammemberuid int, teammemberuserdisplayname varchar, isteammemberactive boolean, jobtitlename varchar,
    jobtitlegroupid int, jobtitlegroupname varchar, targetefficiencyhours numeric, parentusergroupid int, usergroupname varchar,
    locationid int, locationname varchar)
LANGUAGE sql STABLE AS $$
    SELECT u.dbuserid, u.displayname, u.isactive, jt.jobtitlename, jt.jobtitlegroupid, jg.jobtitlegroupname,
           jt.targetefficiencyhours::numeric, u.usergroupid, ug.usergroupname, u.locationid, l.locationname
    FROM dbuser u
    LEFT JOIN jobtitle jt ON jt.jobtitleid = u.jobtitleid
    LEFT JOIN jobtitlegroup jg ON jg.jobtitlegroupid = jt.jobtitlegroupid
    LEFT JOIN usergroup ug ON ug.usergroupid = u.usergroupid
    LEFT JOIN location l ON l.locationid = u.locationid
$$;

-- Efficiency rows (made by usp_ProcessProjectEfficiency_Refresh) with their standard hours
-- (projecttypeefficiency by the project's type, complexity and the row's team role), credited
-- hours (the override, else the standard hours), the team member's timesheet hours on the
-- project, and the credited hours split into completed and pending by the project's state.
CREATE FUNCTION telrarel_efficiencyrow()
RETURNS TABLE (projectefficiencyid int, projectid int, teammemberuid int, teamroleid int, teamrolename varchar,
    efficiencyhours numeric, overrideefficiencyhours numeric, compositeefficiencyhours numeric, timesheethours numeric,
    completedefficiencyhours numeric, pendingnotworkableefficiencyhours numeric, pendingworkablenonurgentefficiencyhours numeric,
    pendingworkableurgentefficiencyhours numeric, completeddate date, iscomplete boolean, notes varchar)
LANGUAGE sql STABLE AS $$
    SELECT e.projectefficiencyid, e.projectid, e.teammemberuid, e.teamroleid, tr.teamrolename,
           x.efficiencyhours, e.overrideefficiencyhours, COALESCE(e.overrideefficiencyhours, x.efficiencyhours, 0),
           COALESCE((SELECT sum(t.timesheethours) FROM timesheet t WHERE t.projectid = e.projectid AND t.teammemberuid = e.teammemberuid), 0),
           CASE WHEN r.completeddate IS NOT NULL THEN COALESCE(e.overrideefficiencyhours, x.efficiencyhours, 0) ELSE 0 END,
           CASE WHEN r.completeddate IS NULL AND NOT r.isworkable THEN COALESCE(e.overrideefficiencyhours, x.efficiencyhours, 0) ELSE 0 END,
           CASE WHEN r.completeddate IS NULL AND r.isworkable AND NOT r.isurgent THEN COALESCE(e.overrideefficiencyhours, x.efficiencyhours, 0) ELSE 0 END,
           CASE WHEN r.completeddate IS NULL AND r.isworkable AND r.isurgent THEN COALESCE(e.overrideefficiencyhours, x.efficiencyhours, 0) ELSE 0 END,
           r.completeddate, r.completeddate IS NOT NULL, e.notes::varchar
    FROM projectefficiency e
    JOIN telrarel_projectrow() r ON r.projectid = e.projectid
    LEFT JOIN teamrole tr ON tr.teamroleid = e.teamroleid
    LEFT JOIN LATERAL (SELECT max(pte.efficiencyhours) AS efficiencyhours FROM projecttypeefficiency pte
                       WHERE pte.projecttypeid = r.projecttypeid AND pte.projectcomplexityid = r.projectcomplexityid
                         AND pte.teamroleid = e.teamroleid) x ON true
$$;

-- Quality assessments with their ratings as numbers; an assessment counts once it is complete or
-- rated, to its assessor (else who saved it), in the date range by its project's completed date.
CREATE FUNCTION telrarel_qualityrow(p_datefrom date DEFAULT NULL, p_dateto date DEFAULT NULL)
RETURNS TABLE (projectqualityid int, projectid int, teammemberuid int, teamroleid int, completedbyuid int,
    completeddate date, work numeric, paper numeric, comms numeric, average numeric)
LANGUAGE sql STABLE AS $$
    SELECT q.projectqualityid, q.projectid, q.teammemberuid, q.teamroleid, COALESCE(q.completedbyuid, q.updatedbyuid),
           COALESCE(q.completeddatetime, q.updateddatetime, q.addeddatetime)::date,
           telrarel_ratingvalue(q.workqualityratingid), telrarel_ratingvalue(q.paperqualityratingid),
           telrarel_ratingvalue(q.commsqualityratingid),
           (SELECT avg(v) FROM unnest(ARRAY[telrarel_ratingvalue(q.workqualityratingid), telrarel_ratingvalue(q.paperqualityratingid),
                                            telrarel_ratingvalue(q.commsqualityratingid)]) v)
    FROM projectquality q
    WHERE q.projectqualitystatusid <> 5
      AND (q.projectqualitystatusid = 3 OR q.completeddatetime IS NOT NULL
           OR COALESCE(q.workqualityratingid, q.paperqualityratingid, q.commsqualityratingid) IS NOT NULL)
      AND (p_datefrom IS NULL OR COALESCE(q.projectcompleteddate, q.completeddatetime::date) >= p_datefrom)
      AND (p_dateto IS NULL OR COALESCE(q.projectcompleteddate, q.completeddatetime::date) <= p_dateto)
$$;

-- The team role that assesses a team role's work, as the workflow actions' reviewer and signer
-- quality flags have it: the reviewer assesses the preparer, the signer the reviewer.
CREATE FUNCTION telrarel_qualityteamroleid(p_teamroleid int)
RETURNS int LANGUAGE sql IMMUTABLE AS $$
    SELECT CASE p_teamroleid WHEN 3 THEN 4 WHEN 4 THEN 5 END
$$;

-- Quality assessments with the project's assessing team member (the last to hold the assessing
-- role on the project) and the assessment's status name (Enums.ProjectQualityStatus).
CREATE FUNCTION telrarel_qualityassessor()
RETURNS TABLE (projectqualityid int, qualityteamroleid int, qualityteamrolename varchar, qualityteammemberuid int,
    projectqualitystatusname varchar, istodo boolean, isnotrequired boolean)
LANGUAGE sql STABLE AS $$
    SELECT q.projectqualityid, qr.teamroleid, qr.teamrolename,
           (SELECT s.teammemberuid FROM telrarel_projectspan() s
            WHERE s.projectid = q.projectid AND s.teamroleid = qr.teamroleid
            ORDER BY s.spanfrom DESC, s.projectactionid DESC LIMIT 1),
           (CASE q.projectqualitystatusid WHEN 1 THEN 'In Progress' WHEN 2 THEN 'To Do' WHEN 3 THEN 'Complete'
                 WHEN 4 THEN 'Not Assessable' WHEN 5 THEN 'Not Required' END)::varchar,
           q.projectqualitystatusid IN (1, 2) AND q.completeddatetime IS NULL
               AND COALESCE(q.workqualityratingid, q.paperqualityratingid, q.commsqualityratingid) IS NULL,
           q.projectqualitystatusid = 5
    FROM projectquality q
    LEFT JOIN teamrole qr ON qr.teamroleid = telrarel_qualityteamroleid(q.teamroleid)
$$;

-- usp_DeleteProjectTypeEfficiency (delete)
CREATE FUNCTION usp_deleteprojecttypeefficiency(
    p_projecttypeefficiencyid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM projecttypeefficiency WHERE projecttypeefficiency.projecttypeefficiencyid = p_projecttypeefficiencyid;
$$;

-- usp_GetProject_DIHKPIPerformanceByProjectComplexitySummaryList (get-report)
CREATE FUNCTION usp_getproject_dihkpiperformancebyprojectcomplexitysummarylist(
    p_datefrom date DEFAULT NULL,
    p_dateto date DEFAULT NULL,
    p_officeid int DEFAULT NULL,
    p_projectcomplexityid int DEFAULT NULL,
    p_workflowtypeid int DEFAULT NULL,
    p_hasnoparentproject boolean DEFAULT NULL,
    p_inhousekpireportstatusid int DEFAULT NULL,
    p_officeid_servicelineid int DEFAULT NULL)
RETURNS TABLE (officeid int, projectcomplexityid int, projectcomplexityname varchar, projectcount int, projectpercent numeric, workflowtypeid int, hasnoparentproject boolean, inhousekpireportstatusid int, inhousekpireportstatusname varchar, officeid_servicelineid int, projecttaxyearcount int, projecttaxyearpercent numeric)
LANGUAGE sql STABLE AS $$
    SELECT p_officeid, g.projectcomplexityid, g.projectcomplexityname, g.n::int,
           round(1.0 * g.n / sum(g.n) OVER (PARTITION BY g.projectcomplexityid), 4),
           p_workflowtypeid, COALESCE(p_hasnoparentproject, false), g.inhousekpireportstatusid, ks.kpireportstatusname::varchar,
           p_officeid_servicelineid, g.ty::int,
           round(1.0 * g.ty / NULLIF(sum(g.ty) OVER (PARTITION BY g.projectcomplexityid), 0), 4)
    FROM (SELECT r.projectcomplexityid, r.projectcomplexityname, r.inhousekpireportstatusid, count(*) AS n, sum(r.taxyearcount) AS ty
          FROM telrarel_projectrow() r
          WHERE r.completeddate IS NOT NULL AND r.inhousedays IS NOT NULL
            AND (p_datefrom IS NULL OR r.completeddate >= p_datefrom) AND (p_dateto IS NULL OR r.completeddate <= p_dateto)
            AND (p_officeid IS NULL OR r.officeid = p_officeid)
            AND (p_projectcomplexityid IS NULL OR r.projectcomplexityid = p_projectcomplexityid)
            AND (p_workflowtypeid IS NULL OR r.workflowtypeid = p_workflowtypeid)
            AND (NOT COALESCE(p_hasnoparentproject, false) OR r.hasnoparentproject)
            AND (p_inhousekpireportstatusid IS NULL OR r.inhousekpireportstatusid = p_inhousekpireportstatusid)
            AND (p_officeid_servicelineid IS NULL OR r.servicelineid = p_officeid_servicelineid)
          GROUP BY r.projectcomplexityid, r.projectcomplexityname, r.inhousekpireportstatusid) g
    LEFT JOIN kpireportstatus ks ON ks.kpireportstatusid = g.inhousekpireportstatusid
    ORDER BY g.projectcomplexityname, g.inhousekpireportstatusid
$$;

-- usp_GetProject_DIHKPIPerformanceList (get-report)
CREATE FUNCTION usp_getproject_dihkpiperformancelist(
    p_datefrom date DEFAULT NULL,
    p_dateto date DEFAULT NULL,
    p_officeid int DEFAULT NULL,
    p_workflowtypeid int DEFAULT NULL,
    p_projectcomplexityid int DEFAULT NULL,
    p_hasnoparentproject boolean DEFAULT NULL,
    p_inhousekpireportstatusid int DEFAULT NULL,
    p_officeid_servicelineid int DEFAULT NULL)
RETURNS TABLE (completeddate date, inhousedays numeric, inhousekpidays int, projectfullname varchar, projectid int, officeid int, officename varchar, workflowtypeid int, workflowtypename varchar, inhousekpireportstatusname varchar, projectcomplexityid int, projectcomplexityname varchar, hasnoparentproject boolean, hasparentproject boolean, inhousekpireportstatusid int, officeid_servicelineid int, officeid_servicelinename varchar, taxyearcount int)
LANGUAGE sql STABLE AS $$
    SELECT r.completeddate, r.inhousedays, r.inhousekpidays, r.projectfullname, r.projectid, r.officeid, r.officename,
           r.workflowtypeid, r.workflowtypename, ks.kpireportstatusname::varchar, r.projectcomplexityid, r.projectcomplexityname,
           r.hasnoparentproject, r.hasparentproject, r.inhousekpireportstatusid, r.servicelineid, r.servicelinename, r.taxyearcount
    FROM telrarel_projectrow() r
    LEFT JOIN kpireportstatus ks ON ks.kpireportstatusid = r.inhousekpireportstatusid
    WHERE r.completeddate IS NOT NULL AND r.inhousedays IS NOT NULL
      AND (p_datefrom IS NULL OR r.completeddate >= p_datefrom) AND (p_dateto IS NULL OR r.completeddate <= p_dateto)
      AND (p_officeid IS NULL OR r.officeid = p_officeid)
      AND (p_workflowtypeid IS NULL OR r.workflowtypeid = p_workflowtypeid)
      AND (p_projectcomplexityid IS NULL OR r.projectcomplexityid = p_projectcomplexityid)
      AND (NOT COALESCE(p_hasnoparentproject, false) OR r.hasnoparentproject)
      AND (p_inhousekpireportstatusid IS NULL OR r.inhousekpireportstatusid = p_inhousekpireportstatusid)
      AND (p_officeid_servicelineid IS NULL OR r.servicelineid = p_officeid_servicelineid)
    ORDER BY r.completeddate, r.projectid
$$;

-- usp_GetProject_DIHKPIPerformanceSummaryList (get-report)
CREATE FUNCTION usp_getproject_dihkpiperformancesummarylist(
    p_datefrom date DEFAULT NULL,
    p_dateto date DEFAULT NULL,
    p_officeid int DEFAULT NULL,
    p_workflowtypeid int DEFAULT NULL,
    p_projectcomplexityid int DEFAULT NULL,
    p_hasnoparentproject boolean DEFAULT NULL,
    p_officeid_servicelineid int DEFAULT NULL)
RETURNS TABLE (projectcount int, projectpercent numeric, officeid int, workflowtypeid int, projectcomplexityid int, hasnoparentproject boolean, inhousekpireportstatusid int, inhousekpireportstatusname varchar, officeid_servicelineid int, projecttaxyearcount int, projecttaxyearpercent numeric)
LANGUAGE sql STABLE AS $$
    SELECT g.n::int, round(1.0 * g.n / sum(g.n) OVER (), 4), p_officeid, p_workflowtypeid, p_projectcomplexityid,
           COALESCE(p_hasnoparentproject, false), g.inhousekpireportstatusid, ks.kpireportstatusname::varchar,
           p_officeid_servicelineid, g.ty::int, round(1.0 * g.ty / NULLIF(sum(g.ty) OVER (), 0), 4)
    FROM (SELECT r.inhousekpireportstatusid, count(*) AS n, sum(r.taxyearcount) AS ty
          FROM telrarel_projectrow() r
          WHERE r.completeddate IS NOT NULL AND r.inhousedays IS NOT NULL
            AND (p_datefrom IS NULL OR r.completeddate >= p_datefrom) AND (p_dateto IS NULL OR r.completeddate <= p_dateto)
            AND (p_officeid IS NULL OR r.officeid = p_officeid)
            AND (p_workflowtypeid IS NULL OR r.workflowtypeid = p_workflowtypeid)
            AND (p_projectcomplexityid IS NULL OR r.projectcomplexityid = p_projectcomplexityid)
            AND (NOT COALESCE(p_hasnoparentproject, false) OR r.hasnoparentproject)
            AND (p_officeid_servicelineid IS NULL OR r.servicelineid = p_officeid_servicelineid)
          GROUP BY r.inhousekpireportstatusid) g
    LEFT JOIN kpireportstatus ks ON ks.kpireportstatusid = g.inhousekpireportstatusid
    ORDER BY g.inhousekpireportstatusid
$$;

-- usp_GetProject_DIRKPIPerformanceByTeamMemberList (get-report)
CREATE FUNCTION usp_getproject_dirkpiperformancebyteammemberlist(
    p_datefrom date DEFAULT NULL,
    p_dateto date DEFAULT NULL,
    p_teamroleid int DEFAULT NULL,
    p_hasnoparentproject boolean DEFAULT NULL,
    p_officeid int DEFAULT NULL,
    p_workflowtypeid int DEFAULT NULL,
    p_jobtitlegroupid int DEFAULT NULL,
    p_rolekpireportstatusid int DEFAULT NULL,
    p_teammemberuid int DEFAULT NULL,
    p_parentusergroupid int DEFAULT NULL,
    p_isteammemberactive boolean DEFAULT NULL)
RETURNS TABLE (completeddate date, projectfullname varchar, projectid int, rolekpidays int, teammemberuserdiplayname varchar, teamroledays numeric, teamrolename varchar, teamroleid int, hasnoparentproject boolean, officeid int, officename varchar, workflowtypeid int, workflowtypename varchar, jobtitlename varchar, hasparentproject boolean, jobtitlegroupid int, jobtitlegroupname varchar, projectcomplexityname varchar, rolekpireportstatusid int, rolekpireportstatusname varchar, teammemberuid int, usergroupname varchar, parentusergroupid int, officeid_servicelinename varchar, isteammemberactive boolean)
LANGUAGE sql STABLE AS $$
    SELECT r.completeddate, r.projectfullname, r.projectid, d.rolekpidays, m.teammemberuserdisplayname, d.teamroledays,
           tr.teamrolename, d.teamroleid, r.hasnoparentproject, r.officeid, r.officename, r.workflowtypeid, r.workflowtypename,
           m.jobtitlename, r.hasparentproject, m.jobtitlegroupid, m.jobtitlegroupname, r.projectcomplexityname,
           d.rolekpireportstatusid, ks.kpireportstatusname::varchar, d.teammemberuid, m.usergroupname, m.parentusergroupid,
           r.servicelinename, COALESCE(m.isteammemberactive, false)
    FROM telrarel_projectroledays() d
    JOIN telrarel_projectrow() r ON r.projectid = d.projectid
    LEFT JOIN telrarel_teammember() m ON m.teammemberuid = d.teammemberuid
    LEFT JOIN teamrole tr ON tr.teamroleid = d.teamroleid
    LEFT JOIN kpireportstatus ks ON ks.kpireportstatusid = d.rolekpireportstatusid
    WHERE r.completeddate IS NOT NULL AND d.teammemberuid IS NOT NULL
      AND (p_datefrom IS NULL OR r.completeddate >= p_datefrom) AND (p_dateto IS NULL OR r.completeddate <= p_dateto)
      AND (p_teamroleid IS NULL OR d.teamroleid = p_teamroleid)
      AND (NOT COALESCE(p_hasnoparentproject, false) OR r.hasnoparentproject)
      AND (p_officeid IS NULL OR r.officeid = p_officeid)
      AND (p_workflowtypeid IS NULL OR r.workflowtypeid = p_workflowtypeid)
      AND (p_jobtitlegroupid IS NULL OR m.jobtitlegroupid = p_jobtitlegroupid)
      AND (p_rolekpireportstatusid IS NULL OR d.rolekpireportstatusid = p_rolekpireportstatusid)
      AND (p_teammemberuid IS NULL OR d.teammemberuid = p_teammemberuid)
      AND (p_parentusergroupid IS NULL OR m.parentusergroupid = p_parentusergroupid)
      AND (NOT COALESCE(p_isteammemberactive, false) OR m.isteammemberactive)
    ORDER BY m.teammemberuserdisplayname, r.completeddate, r.projectid
$$;

-- usp_GetProject_DIRKPIPerformanceByTeamMemberSummaryList (get-report)
CREATE FUNCTION usp_getproject_dirkpiperformancebyteammembersummarylist(
    p_projectid int DEFAULT NULL,
    p_datefrom date DEFAULT NULL,
    p_dateto date DEFAULT NULL)
RETURNS TABLE (exceededkpibylargemargincount int, exceededkpibylargemarginpeergrouppercent numeric, exceededkpibylargemarginpercent numeric, exceededkpibysmallmargincount int, exceededkpibysmallmarginpeergrouppercent numeric, exceededkpibysmallmarginpercent numeric, hasnoparentproject boolean, isteammemberactive boolean, jobtitlegroupid int, jobtitlegroupname varchar, jobtitlename varchar, metkpicount int, metkpipeergrouppercent numeric, metkpipercent numeric, officeid int, parentusergroupid int, teammemberuid int, teammemberuserdiplayname varchar, teamroleid int, teamrolename varchar, usergroupname varchar, withinkpibylargemargincount int, withinkpibylargemarginpeergrouppercent numeric, withinkpibylargemarginpercent numeric, workflowtypeid int)
LANGUAGE sql STABLE AS $$
    -- Projects completed in the date range; the screen's other filters are applied to these rows
    -- by the cache (ApplyLinq), so the counts are grouped by each filtered column; a peer group is
    -- the team members of the same job title group in the same team role.
    WITH g AS (
        SELECT d.teammemberuid, d.teamroleid, r.officeid, r.workflowtypeid, r.hasnoparentproject,
               count(*) FILTER (WHERE d.rolekpireportstatusid = 1) AS n1, count(*) FILTER (WHERE d.rolekpireportstatusid = 2) AS n2,
               count(*) FILTER (WHERE d.rolekpireportstatusid = 3) AS n3, count(*) FILTER (WHERE d.rolekpireportstatusid = 4) AS n4,
               count(*) FILTER (WHERE d.rolekpireportstatusid IS NOT NULL) AS n
        FROM telrarel_projectroledays() d
        JOIN telrarel_projectrow() r ON r.projectid = d.projectid
        WHERE r.completeddate IS NOT NULL AND d.teammemberuid IS NOT NULL AND (p_projectid IS NULL OR d.projectid = p_projectid)
          AND (p_datefrom IS NULL OR r.completeddate >= p_datefrom) AND (p_dateto IS NULL OR r.completeddate <= p_dateto)
        GROUP BY d.teammemberuid, d.teamroleid, r.officeid, r.workflowtypeid, r.hasnoparentproject),
    p AS (SELECT g.*, m.teammemberuserdisplayname, m.isteammemberactive, m.jobtitlename, m.jobtitlegroupid, m.jobtitlegroupname,
                 m.parentusergroupid, m.usergroupname, sum(g.n1) OVER pg AS p1, sum(g.n2) OVER pg AS p2, sum(g.n3) OVER pg AS p3, sum(g.n4) OVER pg AS p4,
                 sum(g.n) OVER pg AS pn
          FROM g LEFT JOIN telrarel_teammember() m ON m.teammemberuid = g.teammemberuid
          WINDOW pg AS (PARTITION BY m.jobtitlegroupid, g.teamroleid))
    SELECT p.n1::int, round(1.0 * p.p1 / NULLIF(p.pn, 0), 4), round(1.0 * p.n1 / NULLIF(p.n, 0), 4),
           p.n2::int, round(1.0 * p.p2 / NULLIF(p.pn, 0), 4), round(1.0 * p.n2 / NULLIF(p.n, 0), 4),
           p.hasnoparentproject, COALESCE(p.isteammemberactive, false), p.jobtitlegroupid, p.jobtitlegroupname, p.jobtitlename,
           p.n3::int, round(1.0 * p.p3 / NULLIF(p.pn, 0), 4), round(1.0 * p.n3 / NULLIF(p.n, 0), 4),
           p.officeid, p.parentusergroupid, p.teammemberuid, p.teammemberuserdisplayname, p.teamroleid, tr.teamrolename,
           p.usergroupname, p.n4::int, round(1.0 * p.p4 / NULLIF(p.pn, 0), 4), round(1.0 * p.n4 / NULLIF(p.n, 0), 4),
           p.workflowtypeid
    FROM p LEFT JOIN teamrole tr ON tr.teamroleid = p.teamroleid
    ORDER BY p.teammemberuserdisplayname, tr.teamrolename
$$;

-- usp_GetProject_DIRKPIPerformanceList (get-report)
CREATE FUNCTION usp_getproject_dirkpiperformancelist(
    p_datefrom date DEFAULT NULL,
    p_dateto date DEFAULT NULL,
    p_officeid int DEFAULT NULL,
    p_workflowtypeid int DEFAULT NULL,
    p_hasnoparentproject boolean DEFAULT NULL,
    p_teamroleid int DEFAULT NULL,
    p_rolekpireportstatusid int DEFAULT NULL)
RETURNS TABLE (completeddate date, projectfullname varchar, projectid int, rolekpidays int, teamroledays numeric, teamrolename varchar, officeid int, officename varchar, workflowtypeid int, workflowtypename varchar, rolekpireportstatusname varchar, hasnoparentproject boolean, teamroleid int, hasparentproject boolean, projectcomplexityname varchar, rolekpireportstatusid int, officeid_servicelinename varchar)
LANGUAGE sql STABLE AS $$
    SELECT r.completeddate, r.projectfullname, r.projectid, d.rolekpidays, d.teamroledays, tr.teamrolename, r.officeid,
           r.officename, r.workflowtypeid, r.workflowtypename, ks.kpireportstatusname::varchar, r.hasnoparentproject,
           d.teamroleid, r.hasparentproject, r.projectcomplexityname, d.rolekpireportstatusid, r.servicelinename
    FROM (SELECT x.projectid, x.teamroleid, sum(x.teamroledays) AS teamroledays, max(x.rolekpidays) AS rolekpidays,
                 telrarel_kpireportstatus(sum(x.teamroledays), max(x.rolekpidays)) AS rolekpireportstatusid
          FROM telrarel_projectroledays() x GROUP BY x.projectid, x.teamroleid) d
    JOIN telrarel_projectrow() r ON r.projectid = d.projectid
    LEFT JOIN teamrole tr ON tr.teamroleid = d.teamroleid
    LEFT JOIN kpireportstatus ks ON ks.kpireportstatusid = d.rolekpireportstatusid
    WHERE r.completeddate IS NOT NULL
      AND (p_datefrom IS NULL OR r.completeddate >= p_datefrom) AND (p_dateto IS NULL OR r.completeddate <= p_dateto)
      AND (p_officeid IS NULL OR r.officeid = p_officeid)
      AND (p_workflowtypeid IS NULL OR r.workflowtypeid = p_workflowtypeid)
      AND (NOT COALESCE(p_hasnoparentproject, false) OR r.hasnoparentproject)
      AND (p_teamroleid IS NULL OR d.teamroleid = p_teamroleid)
      AND (p_rolekpireportstatusid IS NULL OR d.rolekpireportstatusid = p_rolekpireportstatusid)
    ORDER BY r.completeddate, r.projectid, tr.teamrolename
$$;

-- usp_GetProject_DIRKPIPerformanceSummaryList (get-report)
CREATE FUNCTION usp_getproject_dirkpiperformancesummarylist(
    p_datefrom date DEFAULT NULL,
    p_dateto date DEFAULT NULL,
    p_officeid int DEFAULT NULL,
    p_workflowtypeid int DEFAULT NULL,
    p_hasnoparentproject boolean DEFAULT NULL,
    p_teamroleid int DEFAULT NULL)
RETURNS TABLE (projectcount int, projectpercent numeric, teamrolename varchar, officeid int, workflowtypeid int, hasnoparentproject boolean, teamroleid int, rolekpireportstatusid int, rolekpireportstatusname varchar)
LANGUAGE sql STABLE AS $$
    SELECT g.n::int, round(1.0 * g.n / sum(g.n) OVER (PARTITION BY g.teamroleid), 4), tr.teamrolename, p_officeid,
           p_workflowtypeid, COALESCE(p_hasnoparentproject, false), g.teamroleid, g.rolekpireportstatusid,
           ks.kpireportstatusname::varchar
    FROM (SELECT d.teamroleid, d.rolekpireportstatusid, count(*) AS n
          FROM (SELECT x.projectid, x.teamroleid,
                       telrarel_kpireportstatus(sum(x.teamroledays), max(x.rolekpidays)) AS rolekpireportstatusid
                FROM telrarel_projectroledays() x GROUP BY x.projectid, x.teamroleid) d
          JOIN telrarel_projectrow() r ON r.projectid = d.projectid
          WHERE r.completeddate IS NOT NULL AND d.rolekpireportstatusid IS NOT NULL
            AND (p_datefrom IS NULL OR r.completeddate >= p_datefrom) AND (p_dateto IS NULL OR r.completeddate <= p_dateto)
            AND (p_officeid IS NULL OR r.officeid = p_officeid)
            AND (p_workflowtypeid IS NULL OR r.workflowtypeid = p_workflowtypeid)
            AND (NOT COALESCE(p_hasnoparentproject, false) OR r.hasnoparentproject)
            AND (p_teamroleid IS NULL OR d.teamroleid = p_teamroleid)
          GROUP BY d.teamroleid, d.rolekpireportstatusid) g
    LEFT JOIN teamrole tr ON tr.teamroleid = g.teamroleid
    LEFT JOIN kpireportstatus ks ON ks.kpireportstatusid = g.rolekpireportstatusid
    ORDER BY g.teamroleid, g.rolekpireportstatusid
$$;

-- usp_GetProject_HasWorkFlowTypeChangedCount (get-report)
CREATE FUNCTION usp_getproject_hasworkflowtypechangedcount(
    p_clientid int DEFAULT NULL,
    p_newofficeid int DEFAULT NULL)
RETURNS TABLE (workflowtypechangedcount int, clientid int, newofficeid int)
LANGUAGE sql STABLE AS $$
    -- The client's open projects that are not yet in the office the client moves to: saving the
    -- move changes their office, and with it their workflow type.
    SELECT count(*)::int, p_clientid, p_newofficeid
    FROM project t
    WHERE t.clientid = p_clientid AND t.completeddate IS NULL AND NOT t.iscomplete
      AND t.officeid IS DISTINCT FROM p_newofficeid
$$;

-- usp_GetProject_PipelinePerformanceByTeamRoleList (get-report)
CREATE FUNCTION usp_getproject_pipelineperformancebyteamrolelist(
    p_hasnoparentproject boolean DEFAULT NULL,
    p_reportdate date DEFAULT NULL,
    p_inhousekpistatusid int DEFAULT NULL,
    p_rolekpistatusid int DEFAULT NULL,
    p_teamroleid int DEFAULT NULL)
RETURNS TABLE (inhousedays numeric, inhousekpidays int, inhousekpistatusname varchar, projectfullname varchar, projectid int, rolekpidays int, rolekpistatusname varchar, teamroledays numeric, teamrolename varchar, hasnoparentproject boolean, hasparentproject boolean, officename varchar, projectcomplexityname varchar, servicelinename varchar, workflowtypename varchar, inhousekpistatusid int, rolekpistatusid int, teamroleid int, projectefficiencyhours numeric, efficiencyhours numeric, formqty int, taxyearcount int)
LANGUAGE sql STABLE AS $$
    SELECT r.inhousedays, r.inhousekpidays, k1.kpistatusname, r.projectfullname, r.projectid, r.rolekpidays, k2.kpistatusname,
           r.teamroledays, r.teamrolename, r.hasnoparentproject, r.hasparentproject, r.officename, r.projectcomplexityname,
           r.servicelinename, r.workflowtypename, r.inhousekpistatusid, r.rolekpistatusid, r.teamroleid,
           (SELECT sum(x.efficiencyhours) FROM projecttypeefficiency x
            WHERE x.projecttypeid = r.projecttypeid AND x.projectcomplexityid = r.projectcomplexityid),
           (SELECT sum(x.efficiencyhours) FROM projecttypeefficiency x
            WHERE x.projecttypeid = r.projecttypeid AND x.projectcomplexityid = r.projectcomplexityid AND x.teamroleid = r.teamroleid),
           r.formqty, r.taxyearcount
    FROM telrarel_projectrow(p_reportdate) r
    LEFT JOIN kpistatus k1 ON k1.kpistatusid = r.inhousekpistatusid
    LEFT JOIN kpistatus k2 ON k2.kpistatusid = r.rolekpistatusid
    WHERE r.completeddate IS NULL AND r.teamroleid IS NOT NULL
      AND (NOT COALESCE(p_hasnoparentproject, false) OR r.hasnoparentproject)
      AND (p_inhousekpistatusid IS NULL OR r.inhousekpistatusid = p_inhousekpistatusid)
      AND (p_rolekpistatusid IS NULL OR r.rolekpistatusid = p_rolekpistatusid)
      AND (p_teamroleid IS NULL OR r.teamroleid = p_teamroleid)
    ORDER BY r.teamrolename, r.teamroledays DESC, r.projectid
$$;

-- usp_GetProject_PipelinePerformanceByTeamRoleSummaryList (get-report)
CREATE FUNCTION usp_getproject_pipelineperformancebyteamrolesummarylist(
    p_hasnoparentproject boolean DEFAULT NULL,
    p_reportdate date DEFAULT NULL)
RETURNS TABLE (inhouseatriskcount int, inhouseexceededcount int, inhousewithincount int, roleexceededcount int, rolewithincount int, teamroleid int, teamrolename varchar, teamrolecount int, notyetinhousecount int, hasnoparentproject boolean, efficiencyhours numeric, efficiencyhourspercent numeric)
LANGUAGE sql STABLE AS $$
    SELECT g.atrisk::int, g.exceeded::int, g.within::int, g.roleexceeded::int, g.rolewithin::int, g.teamroleid, g.teamrolename,
           g.n::int, g.notyet::int, COALESCE(p_hasnoparentproject, false), g.hours,
           round(1.0 * g.hours / NULLIF(sum(g.hours) OVER (), 0), 4)
    FROM (SELECT r.teamroleid, r.teamrolename, count(*) AS n,
                 count(*) FILTER (WHERE r.inhousekpistatusid = 2) AS within, count(*) FILTER (WHERE r.inhousekpistatusid = 3) AS atrisk,
                 count(*) FILTER (WHERE r.inhousekpistatusid = 4) AS exceeded, count(*) FILTER (WHERE r.inhousekpistatusid = 1) AS notyet,
                 count(*) FILTER (WHERE r.rolekpistatusid = 2) AS rolewithin, count(*) FILTER (WHERE r.rolekpistatusid = 4) AS roleexceeded,
                 COALESCE(sum((SELECT sum(x.efficiencyhours) FROM projecttypeefficiency x
                                WHERE x.projecttypeid = r.projecttypeid AND x.projectcomplexityid = r.projectcomplexityid
                                  AND x.teamroleid = r.teamroleid)), 0) AS hours
          FROM telrarel_projectrow(p_reportdate) r
          WHERE r.completeddate IS NULL AND r.teamroleid IS NOT NULL
            AND (NOT COALESCE(p_hasnoparentproject, false) OR r.hasnoparentproject)
          GROUP BY r.teamroleid, r.teamrolename) g
    ORDER BY g.teamroleid
$$;

-- usp_GetProject_PipelinePerformanceList (get-report)
CREATE FUNCTION usp_getproject_pipelineperformancelist(
    p_hasnoparentproject boolean DEFAULT NULL,
    p_reportdate date DEFAULT NULL,
    p_inhousekpistatusid int DEFAULT NULL)
RETURNS TABLE (projectfullname varchar, projectid int, trafficlightid int, hasnoparentproject boolean, hasparentproject boolean, officename varchar, projectcomplexityname varchar, servicelinename varchar, workflowtypename varchar, inhousekpistatusid int, inhousekpistatusname varchar, taxyearcount int, inhousedays numeric, inhousekpidays int)
LANGUAGE sql STABLE AS $$
    SELECT r.projectfullname, r.projectid, r.trafficlightid, r.hasnoparentproject, r.hasparentproject, r.officename,
           r.projectcomplexityname, r.servicelinename, r.workflowtypename, r.inhousekpistatusid, k.kpistatusname,
           r.taxyearcount, r.inhousedays, r.inhousekpidays
    FROM telrarel_projectrow(p_reportdate) r
    LEFT JOIN kpistatus k ON k.kpistatusid = r.inhousekpistatusid
    WHERE r.completeddate IS NULL
      AND (NOT COALESCE(p_hasnoparentproject, false) OR r.hasnoparentproject)
      AND (p_inhousekpistatusid IS NULL OR r.inhousekpistatusid = p_inhousekpistatusid)
    ORDER BY r.inhousedays DESC NULLS LAST, r.projectid
$$;

-- usp_GetProject_PipelinePerformanceSummaryList (get-report)
CREATE FUNCTION usp_getproject_pipelineperformancesummarylist(
    p_hasnoparentproject boolean DEFAULT NULL,
    p_reportdate date DEFAULT NULL)
RETURNS TABLE (kpistatusid int, kpistatusname varchar, projectcount int, trafficlightid int, hasnoparentproject boolean, projectpercent numeric, projecttaxyearcount int, projecttaxyearpercent numeric)
LANGUAGE sql STABLE AS $$
    SELECT g.inhousekpistatusid, k.kpistatusname, g.n::int, g.trafficlightid, COALESCE(p_hasnoparentproject, false),
           round(1.0 * g.n / sum(g.n) OVER (), 4), g.ty::int, round(1.0 * g.ty / NULLIF(sum(g.ty) OVER (), 0), 4)
    FROM (SELECT r.inhousekpistatusid, max(r.trafficlightid) AS trafficlightid, count(*) AS n, sum(r.taxyearcount) AS ty
          FROM telrarel_projectrow(p_reportdate) r
          WHERE r.completeddate IS NULL AND (NOT COALESCE(p_hasnoparentproject, false) OR r.hasnoparentproject)
          GROUP BY r.inhousekpistatusid) g
    LEFT JOIN kpistatus k ON k.kpistatusid = g.inhousekpistatusid
    ORDER BY g.inhousekpistatusid
$$;

-- usp_GetProjectEfficiency (get-report)
CREATE FUNCTION usp_getprojectefficiency(
    p_projectefficiencyid int DEFAULT NULL)
RETURNS TABLE (clientid int, efficiencyhours numeric, overrideefficiencyhours numeric, projectcomplexityname varchar, projectefficiencyid int, projectfullname varchar, teammemberuserdisplayname varchar, teamrolename varchar, notes varchar)
LANGUAGE sql STABLE AS $$
    SELECT r.clientid, e.efficiencyhours, e.overrideefficiencyhours, r.projectcomplexityname, e.projectefficiencyid,
           r.projectfullname, m.teammemberuserdisplayname, e.teamrolename, e.notes
    FROM telrarel_efficiencyrow() e
    JOIN telrarel_projectrow() r ON r.projectid = e.projectid
    LEFT JOIN telrarel_teammember() m ON m.teammemberuid = e.teammemberuid
    WHERE (p_projectefficiencyid IS NULL OR e.projectefficiencyid = p_projectefficiencyid)
    ORDER BY e.projectefficiencyid
$$;

-- usp_GetProjectEfficiency_ByClientList (get-report)
CREATE FUNCTION usp_getprojectefficiency_byclientlist(
    p_clientid int DEFAULT NULL,
    p_jobtitlegroupid int DEFAULT NULL,
    p_parentusergroupid int DEFAULT NULL,
    p_teammemberuid int DEFAULT NULL,
    p_locationid int DEFAULT NULL,
    p_officeid int DEFAULT NULL,
    p_officeid_servicelineid int DEFAULT NULL,
    p_isnotcomplete boolean DEFAULT NULL,
    p_datefrom date DEFAULT NULL,
    p_dateto date DEFAULT NULL,
    p_iscomplete boolean DEFAULT NULL,
    p_isteammemberactive boolean DEFAULT NULL)
RETURNS TABLE (clientid int, clientname varchar, jobtitlegroupid int, jobtitlegroupname varchar, jobtitlename varchar, parentusergroupid int, teammemberuid int, teammemberuserdisplayname varchar, totalefficiencyhours numeric, totaltimesheethours numeric, usergroupname varchar, locationid int, locationname varchar, officeid int, officeid_servicelineid int, isnotcomplete boolean, totalpendingefficiencyhours numeric, iscomplete boolean, isteammemberactive boolean, totalpendingnotworkableefficiencyhours numeric, totalpendingworkablenonurgentefficiencyhours numeric, totalpendingworkableurgentefficiencyhours numeric)
LANGUAGE sql STABLE AS $$
    SELECT r.clientid, r.clientname, m.jobtitlegroupid, m.jobtitlegroupname, m.jobtitlename, m.parentusergroupid, e.teammemberuid,
           m.teammemberuserdisplayname, sum(e.completedefficiencyhours), sum(e.timesheethours), m.usergroupname, m.locationid,
           m.locationname, p_officeid, p_officeid_servicelineid, bool_or(NOT e.iscomplete),
           sum(e.compositeefficiencyhours - e.completedefficiencyhours), bool_or(e.iscomplete), COALESCE(m.isteammemberactive, false),
           sum(e.pendingnotworkableefficiencyhours), sum(e.pendingworkablenonurgentefficiencyhours),
           sum(e.pendingworkableurgentefficiencyhours)
    FROM telrarel_efficiencyrow() e
    JOIN telrarel_projectrow() r ON r.projectid = e.projectid
    LEFT JOIN telrarel_teammember() m ON m.teammemberuid = e.teammemberuid
    WHERE (p_clientid IS NULL OR r.clientid = p_clientid)
      AND (p_jobtitlegroupid IS NULL OR m.jobtitlegroupid = p_jobtitlegroupid)
      AND (p_parentusergroupid IS NULL OR m.parentusergroupid = p_parentusergroupid)
      AND (p_teammemberuid IS NULL OR e.teammemberuid = p_teammemberuid)
      AND (p_locationid IS NULL OR m.locationid = p_locationid)
      AND (p_officeid IS NULL OR r.officeid = p_officeid)
      AND (p_officeid_servicelineid IS NULL OR r.servicelineid = p_officeid_servicelineid)
      AND (NOT COALESCE(p_isnotcomplete, false) OR NOT e.iscomplete)
      AND (NOT COALESCE(p_iscomplete, false) OR e.iscomplete)
      AND (p_datefrom IS NULL OR e.completeddate IS NULL OR e.completeddate >= p_datefrom)
      AND (p_dateto IS NULL OR e.completeddate IS NULL OR e.completeddate <= p_dateto)
      AND (NOT COALESCE(p_isteammemberactive, false) OR m.isteammemberactive)
    GROUP BY r.clientid, r.clientname, e.teammemberuid, m.jobtitlegroupid, m.jobtitlegroupname, m.jobtitlename, m.parentusergroupid,
             m.teammemberuserdisplayname, m.usergroupname, m.locationid, m.locationname, m.isteammemberactive
    ORDER BY r.clientname, m.teammemberuserdisplayname
$$;

-- usp_GetProjectEfficiency_ByProjectList (get-report)
CREATE FUNCTION usp_getprojectefficiency_byprojectlist(
    p_clientid int DEFAULT NULL,
    p_isnotcomplete boolean DEFAULT NULL,
    p_locationid int DEFAULT NULL,
    p_officeid int DEFAULT NULL,
    p_officeid_servicelineid int DEFAULT NULL,
    p_projectid int DEFAULT NULL,
    p_teammemberuid int DEFAULT NULL,
    p_datefrom date DEFAULT NULL,
    p_dateto date DEFAULT NULL,
    p_iscomplete boolean DEFAULT NULL,
    p_isteammemberactive boolean DEFAULT NULL)
RETURNS TABLE (clientid int, clientname varchar, completeddate date, isnotcomplete boolean, jobtitlegroupname varchar, jobtitlename varchar, locationid int, locationname varchar, officeid int, officeid_servicelineid int, officeid_servicelinename varchar, officename varchar, projectcomplexityname varchar, projectfullname varchar, projectid int, teammemberuid int, teammemberuserdisplayname varchar, totalefficiencyhours numeric, totaltimesheethours numeric, usergroupname varchar, workflowtypename varchar, totalpendingefficiencyhours numeric, iscomplete boolean, assignedtoworkflowstatusname varchar, isteammemberactive boolean, totalpendingnotworkableefficiencyhours numeric, totalpendingworkablenonurgentefficiencyhours numeric, totalpendingworkableurgentefficiencyhours numeric)
LANGUAGE sql STABLE AS $$
    SELECT r.clientid, r.clientname, r.completeddate, r.completeddate IS NULL, m.jobtitlegroupname, m.jobtitlename, m.locationid,
           m.locationname, r.officeid, r.servicelineid, r.servicelinename, r.officename, r.projectcomplexityname, r.projectfullname,
           r.projectid, e.teammemberuid, m.teammemberuserdisplayname, sum(e.completedefficiencyhours), sum(e.timesheethours),
           m.usergroupname, r.workflowtypename, sum(e.compositeefficiencyhours - e.completedefficiencyhours),
           r.completeddate IS NOT NULL, r.workflowstatusname, COALESCE(m.isteammemberactive, false),
           sum(e.pendingnotworkableefficiencyhours), sum(e.pendingworkablenonurgentefficiencyhours),
           sum(e.pendingworkableurgentefficiencyhours)
    FROM telrarel_efficiencyrow() e
    JOIN telrarel_projectrow() r ON r.projectid = e.projectid
    LEFT JOIN telrarel_teammember() m ON m.teammemberuid = e.teammemberuid
    WHERE (p_clientid IS NULL OR r.clientid = p_clientid)
      AND (p_isnotcomplete IS NOT TRUE OR NOT e.iscomplete)
      AND (p_locationid IS NULL OR m.locationid = p_locationid)
      AND (p_officeid IS NULL OR r.officeid = p_officeid)
      AND (p_officeid_servicelineid IS NULL OR r.servicelineid = p_officeid_servicelineid)
      AND (p_projectid IS NULL OR e.projectid = p_projectid)
      AND (p_teammemberuid IS NULL OR e.teammemberuid = p_teammemberuid)
      AND (p_datefrom IS NULL OR e.completeddate IS NULL OR e.completeddate >= p_datefrom)
      AND (p_dateto IS NULL OR e.completeddate IS NULL OR e.completeddate <= p_dateto)
      AND (p_iscomplete IS NOT TRUE OR e.iscomplete)
      AND (p_isteammemberactive IS NOT TRUE OR m.isteammemberactive)
    GROUP BY r.clientid, r.clientname, r.completeddate, r.officeid, r.servicelineid, r.servicelinename, r.officename,
             r.projectcomplexityname, r.projectfullname, r.projectid, r.workflowtypename, r.workflowstatusname, e.teammemberuid,
             m.jobtitlegroupname, m.jobtitlename, m.locationid, m.locationname, m.teammemberuserdisplayname, m.usergroupname,
             m.isteammemberactive
    ORDER BY r.projectfullname, m.teammemberuserdisplayname
$$;

-- usp_GetProjectEfficiency_ByTeamMemberList (get-report)
CREATE FUNCTION usp_getprojectefficiency_byteammemberlist(
    p_isnotcomplete boolean DEFAULT NULL,
    p_jobtitlegroupid int DEFAULT NULL,
    p_locationid int DEFAULT NULL,
    p_officeid int DEFAULT NULL,
    p_officeid_servicelineid int DEFAULT NULL,
    p_parentusergroupid int DEFAULT NULL,
    p_teammemberuid int DEFAULT NULL,
    p_datefrom date DEFAULT NULL,
    p_dateto date DEFAULT NULL,
    p_iscomplete boolean DEFAULT NULL,
    p_isteammemberactive boolean DEFAULT NULL)
RETURNS TABLE (averagepeergroupefficiencyhours numeric, isnotcomplete boolean, jobtitlegroupid int, jobtitlegroupname varchar, jobtitlename varchar, locationid int, officeid int, officeid_servicelineid int, parentusergroupid int, teammemberuid int, teammemberuserdisplayname varchar, totalefficiencyhours numeric, totaltimesheethours numeric, usergroupname varchar, locationname varchar, totalpendingefficiencyhours numeric, iscomplete boolean, targetefficiencyhours numeric, isteammemberactive boolean, totalpendingnotworkableefficiencyhours numeric, totalpendingworkablenonurgentefficiencyhours numeric, totalpendingworkableurgentefficiencyhours numeric)
LANGUAGE sql STABLE AS $$
    -- A peer group is the team members of the same job title group.
    SELECT round(avg(g.total) OVER (PARTITION BY g.jobtitlegroupid), 2), g.notcomplete, g.jobtitlegroupid, g.jobtitlegroupname,
           g.jobtitlename, g.locationid, p_officeid, p_officeid_servicelineid, g.parentusergroupid, g.teammemberuid,
           g.teammemberuserdisplayname, g.total, g.ts, g.usergroupname, g.locationname, g.pending, g.complete,
           g.targetefficiencyhours, COALESCE(g.isteammemberactive, false), g.pn, g.pnu, g.pu
    FROM (SELECT e.teammemberuid, m.jobtitlegroupid, m.jobtitlegroupname, m.jobtitlename, m.locationid, m.locationname,
                 m.parentusergroupid, m.teammemberuserdisplayname, m.usergroupname, m.targetefficiencyhours, m.isteammemberactive,
                 bool_or(NOT e.iscomplete) AS notcomplete, bool_or(e.iscomplete) AS complete,
                 sum(e.completedefficiencyhours) AS total, sum(e.timesheethours) AS ts,
                 sum(e.compositeefficiencyhours - e.completedefficiencyhours) AS pending,
                 sum(e.pendingnotworkableefficiencyhours) AS pn, sum(e.pendingworkablenonurgentefficiencyhours) AS pnu,
                 sum(e.pendingworkableurgentefficiencyhours) AS pu
          FROM telrarel_efficiencyrow() e
          JOIN telrarel_projectrow() r ON r.projectid = e.projectid
          LEFT JOIN telrarel_teammember() m ON m.teammemberuid = e.teammemberuid
          WHERE (p_isnotcomplete IS NOT TRUE OR NOT e.iscomplete)
            AND (p_jobtitlegroupid IS NULL OR m.jobtitlegroupid = p_jobtitlegroupid)
            AND (p_locationid IS NULL OR m.locationid = p_locationid)
            AND (p_officeid IS NULL OR r.officeid = p_officeid)
            AND (p_officeid_servicelineid IS NULL OR r.servicelineid = p_officeid_servicelineid)
            AND (p_parentusergroupid IS NULL OR m.parentusergroupid = p_parentusergroupid)
            AND (p_teammemberuid IS NULL OR e.teammemberuid = p_teammemberuid)
            AND (p_datefrom IS NULL OR e.completeddate IS NULL OR e.completeddate >= p_datefrom)
            AND (p_dateto IS NULL OR e.completeddate IS NULL OR e.completeddate <= p_dateto)
            AND (p_iscomplete IS NOT TRUE OR e.iscomplete)
            AND (p_isteammemberactive IS NOT TRUE OR m.isteammemberactive)
          GROUP BY e.teammemberuid, m.jobtitlegroupid, m.jobtitlegroupname, m.jobtitlename, m.locationid, m.locationname,
                   m.parentusergroupid, m.teammemberuserdisplayname, m.usergroupname, m.targetefficiencyhours, m.isteammemberactive) g
    ORDER BY g.teammemberuserdisplayname
$$;

-- usp_GetProjectEfficiency_List (get-report)
CREATE FUNCTION usp_getprojectefficiency_list(
    p_isnotcomplete boolean DEFAULT NULL,
    p_projectid int DEFAULT NULL,
    p_teammemberuid int DEFAULT NULL,
    p_teamroleid int DEFAULT NULL,
    p_clientid int DEFAULT NULL,
    p_locationid int DEFAULT NULL,
    p_officeid int DEFAULT NULL,
    p_officeid_servicelineid int DEFAULT NULL,
    p_datefrom date DEFAULT NULL,
    p_dateto date DEFAULT NULL,
    p_iscomplete boolean DEFAULT NULL,
    p_isteammemberactive boolean DEFAULT NULL)
RETURNS TABLE (completeddate date, compositeefficiencyhours numeric, efficiencyhours numeric, formqty int, isnotcomplete boolean, overrideefficiencyhours numeric, projectid int, taxyearcount int, teammemberuid int, teamroleid int, clientid int, projectefficiencyid int, clientname varchar, jobtitlegroupname varchar, jobtitlename varchar, officeid_servicelinename varchar, officename varchar, projectcomplexityname varchar, projectfullname varchar, teammemberuserdisplayname varchar, teamrolename varchar, usergroupname varchar, workflowtypename varchar, completedefficiencyhours numeric, locationid int, locationname varchar, officeid int, officeid_servicelineid int, iscomplete boolean, assignedtoworkflowstatusname varchar, shortnotes varchar, notes varchar, isteammemberactive boolean, pendingnotworkableefficiencyhours numeric, pendingworkablenonurgentefficiencyhours numeric, pendingworkableurgentefficiencyhours numeric)
LANGUAGE sql STABLE AS $$
    SELECT e.completeddate, e.compositeefficiencyhours, e.efficiencyhours, r.formqty, NOT e.iscomplete, e.overrideefficiencyhours,
           e.projectid, r.taxyearcount, e.teammemberuid, e.teamroleid, r.clientid, e.projectefficiencyid, r.clientname,
           m.jobtitlegroupname, m.jobtitlename, r.servicelinename, r.officename, r.projectcomplexityname, r.projectfullname,
           m.teammemberuserdisplayname, e.teamrolename, m.usergroupname, r.workflowtypename, e.completedefficiencyhours,
           m.locationid, m.locationname, r.officeid, r.servicelineid, e.iscomplete, r.workflowstatusname,
           left(e.notes, 50)::varchar, e.notes, COALESCE(m.isteammemberactive, false), e.pendingnotworkableefficiencyhours,
           e.pendingworkablenonurgentefficiencyhours, e.pendingworkableurgentefficiencyhours
    FROM telrarel_efficiencyrow() e
    JOIN telrarel_projectrow() r ON r.projectid = e.projectid
    LEFT JOIN telrarel_teammember() m ON m.teammemberuid = e.teammemberuid
    WHERE (p_isnotcomplete IS NOT TRUE OR NOT e.iscomplete)
      AND (p_projectid IS NULL OR e.projectid = p_projectid)
      AND (p_teammemberuid IS NULL OR e.teammemberuid = p_teammemberuid)
      AND (p_teamroleid IS NULL OR e.teamroleid = p_teamroleid)
      AND (p_clientid IS NULL OR r.clientid = p_clientid)
      AND (p_locationid IS NULL OR m.locationid = p_locationid)
      AND (p_officeid IS NULL OR r.officeid = p_officeid)
      AND (p_officeid_servicelineid IS NULL OR r.servicelineid = p_officeid_servicelineid)
      AND (p_datefrom IS NULL OR e.completeddate IS NULL OR e.completeddate >= p_datefrom)
      AND (p_dateto IS NULL OR e.completeddate IS NULL OR e.completeddate <= p_dateto)
      AND (p_iscomplete IS NOT TRUE OR e.iscomplete)
      AND (p_isteammemberactive IS NOT TRUE OR m.isteammemberactive)
    ORDER BY r.projectfullname, m.teammemberuserdisplayname, e.teamrolename
$$;

-- usp_GetProjectEfficiency_TeamMemberPerformanceList (get-report)
CREATE FUNCTION usp_getprojectefficiency_teammemberperformancelist(
    p_datefrom date DEFAULT NULL,
    p_dateto date DEFAULT NULL,
    p_clientid int DEFAULT NULL,
    p_projectid int DEFAULT NULL,
    p_teammemberuid int DEFAULT NULL,
    p_teamroleid int DEFAULT NULL)
RETURNS TABLE (assignedtoworkflowstatusname varchar, clientid int, clientname varchar, completeddate date, completedefficiencyhours numeric, compositeefficiencyhours numeric, efficiencyhours numeric, formqty int, officeid_servicelinename varchar, officename varchar, overrideefficiencyhours numeric, pendingnotworkableefficiencyhours numeric, pendingworkablenonurgentefficiencyhours numeric, pendingworkableurgentefficiencyhours numeric, projectcomplexityname varchar, projectefficiencyid int, projectfullname varchar, projectid int, taxyearcount int, teammemberuid int, teamroleid int, teamrolename varchar, workflowtypename varchar)
LANGUAGE sql STABLE AS $$
    SELECT r.workflowstatusname, r.clientid, r.clientname, e.completeddate, e.completedefficiencyhours, e.compositeefficiencyhours,
           e.efficiencyhours, r.formqty, r.servicelinename, r.officename, e.overrideefficiencyhours,
           e.pendingnotworkableefficiencyhours, e.pendingworkablenonurgentefficiencyhours, e.pendingworkableurgentefficiencyhours,
           r.projectcomplexityname, e.projectefficiencyid, r.projectfullname, e.projectid, r.taxyearcount, e.teammemberuid,
           e.teamroleid, e.teamrolename, r.workflowtypename
    FROM telrarel_efficiencyrow() e
    JOIN telrarel_projectrow() r ON r.projectid = e.projectid
    WHERE (p_datefrom IS NULL OR e.completeddate IS NULL OR e.completeddate >= p_datefrom)
      AND (p_dateto IS NULL OR e.completeddate IS NULL OR e.completeddate <= p_dateto)
      AND (p_clientid IS NULL OR r.clientid = p_clientid)
      AND (p_projectid IS NULL OR e.projectid = p_projectid)
      AND (p_teammemberuid IS NULL OR e.teammemberuid = p_teammemberuid)
      AND (p_teamroleid IS NULL OR e.teamroleid = p_teamroleid)
    ORDER BY e.completeddate DESC NULLS FIRST, r.projectfullname
$$;

-- usp_GetProjectQuality_ByAssessorList (get-report)
CREATE FUNCTION usp_getprojectquality_byassessorlist(
    p_datefrom date DEFAULT NULL,
    p_dateto date DEFAULT NULL)
RETURNS TABLE (averagecommsqualityrating varchar, averagepaperqualityrating varchar, averagepeergroupcommsqualityrating varchar, averagepeergrouppaperqualityrating varchar, averagepeergroupworkqualityrating varchar, averageworkqualityrating varchar, completedbyuid int, completeduserdisplayname varchar, averagepeergroupqualityrating varchar, averagequalityrating varchar, totalratingcount int)
LANGUAGE sql STABLE AS $$
    -- The peer group of an assessor is every assessor.
    SELECT round(avg(q.comms), 2)::varchar, round(avg(q.paper), 2)::varchar,
           round(max(a.comms), 2)::varchar, round(max(a.paper), 2)::varchar, round(max(a.work), 2)::varchar,
           round(avg(q.work), 2)::varchar, q.completedbyuid, u.displayname::varchar,
           round(max(a.average), 2)::varchar, round(avg(q.average), 2)::varchar, count(*)::int
    FROM telrarel_qualityrow(p_datefrom, p_dateto) q
    CROSS JOIN (SELECT avg(x.comms) AS comms, avg(x.paper) AS paper, avg(x.work) AS work, avg(x.average) AS average
                FROM telrarel_qualityrow(p_datefrom, p_dateto) x) a
    LEFT JOIN dbuser u ON u.dbuserid = q.completedbyuid
    GROUP BY q.completedbyuid, u.displayname
    ORDER BY u.displayname
$$;

-- usp_GetProjectQuality_ByTeamMemberList (get-report)
CREATE FUNCTION usp_getprojectquality_byteammemberlist(
    p_jobtitlegroupid int DEFAULT NULL,
    p_parentusergroupid int DEFAULT NULL,
    p_teammemberuid int DEFAULT NULL,
    p_locationid int DEFAULT NULL,
    p_datefrom date DEFAULT NULL,
    p_dateto date DEFAULT NULL)
RETURNS TABLE (averagecommsqualityrating varchar, averagepaperqualityrating varchar, averagepeergroupcommsqualityrating varchar, averagepeergrouppaperqualityrating varchar, averagepeergroupworkqualityrating varchar, averageworkqualityrating varchar, jobtitlegroupid int, jobtitlegroupname varchar, parentusergroupid int, parentusergroupname varchar, teammemberuid int, teammemberuserdisplayname varchar, locationid int, locationname varchar, jobtitlename varchar, averagepeergroupqualityrating varchar, averagequalityrating varchar, totalratingcount int)
LANGUAGE sql STABLE AS $$
    -- The peer group of a team member is the team members of the same job title group.
    WITH q AS (SELECT x.*, m.jobtitlegroupid, m.jobtitlegroupname, m.parentusergroupid, m.usergroupname, m.locationid,
                      m.locationname, m.jobtitlename, m.teammemberuserdisplayname
               FROM telrarel_qualityrow(p_datefrom, p_dateto) x
               LEFT JOIN telrarel_teammember() m ON m.teammemberuid = x.teammemberuid),
    pg AS (SELECT q.jobtitlegroupid, avg(q.comms) AS comms, avg(q.paper) AS paper, avg(q.work) AS work, avg(q.average) AS average
           FROM q GROUP BY q.jobtitlegroupid)
    SELECT round(avg(q.comms), 2)::varchar, round(avg(q.paper), 2)::varchar,
           round(max(pg.comms), 2)::varchar, round(max(pg.paper), 2)::varchar, round(max(pg.work), 2)::varchar,
           round(avg(q.work), 2)::varchar, q.jobtitlegroupid, q.jobtitlegroupname, q.parentusergroupid, q.usergroupname,
           q.teammemberuid, q.teammemberuserdisplayname, q.locationid, q.locationname, q.jobtitlename,
           round(max(pg.average), 2)::varchar, round(avg(q.average), 2)::varchar, count(*)::int
    FROM q LEFT JOIN pg ON pg.jobtitlegroupid IS NOT DISTINCT FROM q.jobtitlegroupid
    WHERE (p_jobtitlegroupid IS NULL OR q.jobtitlegroupid = p_jobtitlegroupid)
      AND (p_parentusergroupid IS NULL OR q.parentusergroupid = p_parentusergroupid)
      AND (p_teammemberuid IS NULL OR q.teammemberuid = p_teammemberuid)
      AND (p_locationid IS NULL OR q.locationid = p_locationid)
    GROUP BY q.teammemberuid, q.teammemberuserdisplayname, q.jobtitlegroupid, q.jobtitlegroupname, q.parentusergroupid,
             q.usergroupname, q.locationid, q.locationname, q.jobtitlename
    ORDER BY q.teammemberuserdisplayname
$$;

-- usp_GetProjectQuality_ByTeamMemberRoleList (get-report)
CREATE FUNCTION usp_getprojectquality_byteammemberrolelist(
    p_jobtitlegroupid int DEFAULT NULL,
    p_parentusergroupid int DEFAULT NULL,
    p_teammemberuid int DEFAULT NULL,
    p_teamroleid int DEFAULT NULL,
    p_locationid int DEFAULT NULL,
    p_datefrom date DEFAULT NULL,
    p_dateto date DEFAULT NULL)
RETURNS TABLE (averagecommsqualityrating varchar, averagepaperqualityrating varchar, averagepeergroupcommsqualityrating varchar, averagepeergrouppaperqualityrating varchar, averagepeergroupworkqualityrating varchar, averageworkqualityrating varchar, jobtitlegroupid int, jobtitlegroupname varchar, parentusergroupid int, parentusergroupname varchar, teammemberuid int, teammemberuserdisplayname varchar, teamroleid int, teamrolename varchar, locationid int, locationname varchar, jobtitlename varchar, averagepeergroupqualityrating varchar, averagequalityrating varchar, totalratingcount int)
LANGUAGE sql STABLE AS $$
    -- The peer group of a team member in a team role is the team members of the same job title
    -- group in that role.
    WITH q AS (SELECT x.*, m.jobtitlegroupid, m.jobtitlegroupname, m.parentusergroupid, m.usergroupname, m.locationid,
                      m.locationname, m.jobtitlename, m.teammemberuserdisplayname
               FROM telrarel_qualityrow(p_datefrom, p_dateto) x
               LEFT JOIN telrarel_teammember() m ON m.teammemberuid = x.teammemberuid),
    pg AS (SELECT q.jobtitlegroupid, q.teamroleid, avg(q.comms) AS comms, avg(q.paper) AS paper, avg(q.work) AS work,
                  avg(q.average) AS average
           FROM q GROUP BY q.jobtitlegroupid, q.teamroleid)
    SELECT round(avg(q.comms), 2)::varchar, round(avg(q.paper), 2)::varchar,
           round(max(pg.comms), 2)::varchar, round(max(pg.paper), 2)::varchar, round(max(pg.work), 2)::varchar,
           round(avg(q.work), 2)::varchar, q.jobtitlegroupid, q.jobtitlegroupname, q.parentusergroupid, q.usergroupname,
           q.teammemberuid, q.teammemberuserdisplayname, q.teamroleid, tr.teamrolename, q.locationid, q.locationname,
           q.jobtitlename, round(max(pg.average), 2)::varchar, round(avg(q.average), 2)::varchar, count(*)::int
    FROM q
    LEFT JOIN pg ON pg.jobtitlegroupid IS NOT DISTINCT FROM q.jobtitlegroupid AND pg.teamroleid IS NOT DISTINCT FROM q.teamroleid
    LEFT JOIN teamrole tr ON tr.teamroleid = q.teamroleid
    WHERE (p_jobtitlegroupid IS NULL OR q.jobtitlegroupid = p_jobtitlegroupid)
      AND (p_parentusergroupid IS NULL OR q.parentusergroupid = p_parentusergroupid)
      AND (p_teammemberuid IS NULL OR q.teammemberuid = p_teammemberuid)
      AND (p_teamroleid IS NULL OR q.teamroleid = p_teamroleid)
      AND (p_locationid IS NULL OR q.locationid = p_locationid)
    GROUP BY q.teammemberuid, q.teammemberuserdisplayname, q.teamroleid, tr.teamrolename, q.jobtitlegroupid,
             q.jobtitlegroupname, q.parentusergroupid, q.usergroupname, q.locationid, q.locationname, q.jobtitlename
    ORDER BY q.teammemberuserdisplayname, tr.teamrolename
$$;

-- usp_GetProjectQuality_Count (get-report)
CREATE FUNCTION usp_getprojectquality_count()
RETURNS TABLE (todocount int)
LANGUAGE sql STABLE AS $$
    SELECT count(*)::int FROM telrarel_qualityassessor() a WHERE a.istodo
$$;

-- usp_GetProjectQuality_List (get-list)
CREATE FUNCTION usp_getprojectquality_list(
    p_projectid int DEFAULT NULL)
RETURNS TABLE (projectid int, projectqualityid int, projectqualitystatusname varchar, qualityteamrolename varchar, teammemberuserdisplayname varchar, teamrolename varchar, trafficlightid int, jobtitlegroupname varchar, compositecommsqualityratingtext varchar, compositepaperqualityratingtext varchar, compositeshortassessmentnotes varchar, compositeworkqualityratingtext varchar, completeddatetime timestamp, completeduserdisplayname varchar, caneditprojectquality boolean, compositeefficiencyhours numeric, teammemberuid int, clientid int, teamroleid int, isnotrequired boolean, istodo boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.projectid, t.projectqualityid, a.projectqualitystatusname, a.qualityteamrolename, m.teammemberuserdisplayname,
           tr.teamrolename, CASE WHEN a.isnotrequired THEN 7 WHEN a.istodo THEN 2 ELSE 1 END, m.jobtitlegroupname,
           rc.rating::varchar, rp.rating::varchar, left(t.assessmentnotes, 50)::varchar, rw.rating::varchar,
           t.completeddatetime::timestamp, cu.displayname::varchar, NOT a.isnotrequired,
           (SELECT sum(e.compositeefficiencyhours) FROM telrarel_efficiencyrow() e
            WHERE e.projectid = t.projectid AND e.teammemberuid = t.teammemberuid AND e.teamroleid = t.teamroleid),
           t.teammemberuid, t.clientid, t.teamroleid, a.isnotrequired, a.istodo
    FROM projectquality t
    JOIN telrarel_qualityassessor() a ON a.projectqualityid = t.projectqualityid
    LEFT JOIN telrarel_teammember() m ON m.teammemberuid = t.teammemberuid
    LEFT JOIN teamrole tr ON tr.teamroleid = t.teamroleid
    LEFT JOIN qualityrating rc ON rc.qualityratingid = t.commsqualityratingid
    LEFT JOIN qualityrating rp ON rp.qualityratingid = t.paperqualityratingid
    LEFT JOIN qualityrating rw ON rw.qualityratingid = t.workqualityratingid
    LEFT JOIN dbuser cu ON cu.dbuserid = COALESCE(t.completedbyuid, t.updatedbyuid)
    WHERE (p_projectid IS NULL OR t.projectid = p_projectid)
    ORDER BY t.projectqualityid
$$;

-- usp_GetProjectQuality_ReportList (get-report)
CREATE FUNCTION usp_getprojectquality_reportlist(
    p_jobtitlegroupid int DEFAULT NULL,
    p_parentusergroupid int DEFAULT NULL,
    p_teammemberuid int DEFAULT NULL,
    p_teamroleid int DEFAULT NULL,
    p_locationid int DEFAULT NULL,
    p_completedbyuid int DEFAULT NULL,
    p_datefrom date DEFAULT NULL,
    p_dateto date DEFAULT NULL)
RETURNS TABLE (averagequalityrating varchar, assessmentnotes varchar, commsqualityrating varchar, jobtitlegroupid int, jobtitlegroupname varchar, paperqualityrating varchar, parentusergroupid int, parentusergroupname varchar, projectid int, projectcompleteddate date, projectfullname varchar, projectqualityid int, shortassessmentnotes varchar, locationid int, locationname varchar, jobtitlename varchar, completedbyuid int, completeduserdisplayname varchar, qualityteamrolename varchar, teammemberuid int, teammemberuserdisplayname varchar, teamroleid int, teamrolename varchar, workqualityrating varchar)
LANGUAGE sql STABLE AS $$
    SELECT round(q.average, 2)::varchar, t.assessmentnotes::varchar, rc.rating::varchar, m.jobtitlegroupid, m.jobtitlegroupname,
           rp.rating::varchar, m.parentusergroupid, m.usergroupname, t.projectid, COALESCE(t.projectcompleteddate, r.completeddate),
           r.projectfullname, t.projectqualityid, left(t.assessmentnotes, 50)::varchar, m.locationid, m.locationname,
           m.jobtitlename, q.completedbyuid, cu.displayname::varchar, a.qualityteamrolename, t.teammemberuid,
           m.teammemberuserdisplayname, t.teamroleid, tr.teamrolename, rw.rating::varchar
    FROM telrarel_qualityrow(p_datefrom, p_dateto) q
    JOIN projectquality t ON t.projectqualityid = q.projectqualityid
    JOIN telrarel_qualityassessor() a ON a.projectqualityid = t.projectqualityid
    LEFT JOIN telrarel_projectrow() r ON r.projectid = t.projectid
    LEFT JOIN telrarel_teammember() m ON m.teammemberuid = t.teammemberuid
    LEFT JOIN teamrole tr ON tr.teamroleid = t.teamroleid
    LEFT JOIN qualityrating rc ON rc.qualityratingid = t.commsqualityratingid
    LEFT JOIN qualityrating rp ON rp.qualityratingid = t.paperqualityratingid
    LEFT JOIN qualityrating rw ON rw.qualityratingid = t.workqualityratingid
    LEFT JOIN dbuser cu ON cu.dbuserid = q.completedbyuid
    WHERE (p_jobtitlegroupid IS NULL OR m.jobtitlegroupid = p_jobtitlegroupid)
      AND (p_parentusergroupid IS NULL OR m.parentusergroupid = p_parentusergroupid)
      AND (p_teammemberuid IS NULL OR t.teammemberuid = p_teammemberuid)
      AND (p_teamroleid IS NULL OR t.teamroleid = p_teamroleid)
      AND (p_locationid IS NULL OR m.locationid = p_locationid)
      AND (p_completedbyuid IS NULL OR q.completedbyuid = p_completedbyuid)
    ORDER BY q.completeddate DESC, t.projectqualityid
$$;

-- usp_GetProjectQuality_ToDoList (get-list)
CREATE FUNCTION usp_getprojectquality_todolist(
    p_qualityteammemberuid int DEFAULT NULL)
RETURNS TABLE (jobtitlegroupname varchar, projectfullname varchar, projectid int, projectqualityid int, qualityteammemberuid int, qualityteamrolename varchar, teammemberuserdisplayname varchar, teamrolename varchar, trafficlightid int, parentusergroupname varchar, qualityusertext varchar, isnotrequired boolean, istodo boolean)
LANGUAGE sql STABLE AS $$
    SELECT m.jobtitlegroupname, r.projectfullname, t.projectid, t.projectqualityid, a.qualityteammemberuid, a.qualityteamrolename,
           m.teammemberuserdisplayname, tr.teamrolename, CASE WHEN a.isnotrequired THEN 7 ELSE 2 END, m.usergroupname,
           concat_ws(' - ', qu.displayname, a.qualityteamrolename)::varchar, a.isnotrequired, a.istodo
    FROM projectquality t
    JOIN telrarel_qualityassessor() a ON a.projectqualityid = t.projectqualityid
    LEFT JOIN telrarel_projectrow() r ON r.projectid = t.projectid
    LEFT JOIN telrarel_teammember() m ON m.teammemberuid = t.teammemberuid
    LEFT JOIN teamrole tr ON tr.teamroleid = t.teamroleid
    LEFT JOIN dbuser qu ON qu.dbuserid = a.qualityteammemberuid
    WHERE a.istodo AND (p_qualityteammemberuid IS NULL OR a.qualityteammemberuid = p_qualityteammemberuid)
    ORDER BY r.projectfullname, tr.teamrolename
$$;

-- usp_GetProjectTypeEfficiency (get-report)
CREATE FUNCTION usp_getprojecttypeefficiency(
    p_projecttypeid int DEFAULT NULL)
RETURNS TABLE (efficiencyhours numeric, projectcomplexityid int, projecttypeefficiencyid int, projecttypeid int, teamroleid int)
LANGUAGE sql STABLE AS $$
    SELECT t.efficiencyhours::numeric AS efficiencyhours,
           t.projectcomplexityid::int AS projectcomplexityid,
           t.projecttypeefficiencyid::int AS projecttypeefficiencyid,
           t.projecttypeid::int AS projecttypeid,
           t.teamroleid::int AS teamroleid
    FROM projecttypeefficiency t
    WHERE (p_projecttypeid IS NULL OR t.projecttypeid = p_projecttypeid)
    ORDER BY t.projecttypeefficiencyid
$$;

-- usp_SaveProjectEfficiency (save)
CREATE FUNCTION usp_saveprojectefficiency(
    p_overrideefficiencyhours numeric DEFAULT NULL,
    p_projectefficiencyid int DEFAULT NULL,
    p_notes varchar DEFAULT NULL)
RETURNS TABLE (projectefficiencyid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_projectefficiencyid IS NULL THEN
        INSERT INTO projectefficiency (overrideefficiencyhours, notes, addedbyuid)
        VALUES (p_overrideefficiencyhours, p_notes, NULL)
        RETURNING projectefficiency.projectefficiencyid INTO p_projectefficiencyid;
    ELSE
        UPDATE projectefficiency SET overrideefficiencyhours = p_overrideefficiencyhours,
            notes = p_notes,
            updatedbyuid = NULL,
            updateddatetime = localtimestamp
        WHERE projectefficiency.projectefficiencyid = p_projectefficiencyid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Project Efficiency';
        END IF;
    END IF;
    RETURN QUERY SELECT p_projectefficiencyid;
END $$;

-- usp_SaveProjectTypeEfficiency (save)
CREATE FUNCTION usp_saveprojecttypeefficiency(
    p_efficiencyhours numeric DEFAULT NULL,
    p_projectcomplexityid int DEFAULT NULL,
    p_projecttypeefficiencyid int DEFAULT NULL,
    p_projecttypeid int DEFAULT NULL,
    p_teamroleid int DEFAULT NULL)
RETURNS TABLE (projecttypeefficiencyid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_projecttypeefficiencyid IS NULL THEN
        INSERT INTO projecttypeefficiency (efficiencyhours, projectcomplexityid, projecttypeid, teamroleid, addedbyuid)
        VALUES (p_efficiencyhours, p_projectcomplexityid, p_projecttypeid, p_teamroleid, NULL)
        RETURNING projecttypeefficiency.projecttypeefficiencyid INTO p_projecttypeefficiencyid;
    ELSE
        UPDATE projecttypeefficiency SET efficiencyhours = p_efficiencyhours,
            projectcomplexityid = p_projectcomplexityid,
            projecttypeid = p_projecttypeid,
            teamroleid = p_teamroleid,
            updatedbyuid = NULL,
            updateddatetime = localtimestamp
        WHERE projecttypeefficiency.projecttypeefficiencyid = p_projecttypeefficiencyid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Project Type Efficiency';
        END IF;
    END IF;
    RETURN QUERY SELECT p_projecttypeefficiencyid;
END $$;
