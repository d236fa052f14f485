-- Procedures of part P4-practice-cch-fx: plain Gets (a select with the filters as parameters), Saves
-- (insert or update, handing the key back as the InputOutput column) and Deletes.

-- A project's days and KPI statuses are computed once, when read, from its workflow actions
-- (telrarel_projectrow, as of a report date): the project Gets, To Do list and Projects At Risk
-- read them through the view telrarel_project, the reports (44_p5) from the function.
-- KPI statuses (kpistatus): in house 1 Not Yet In House, 2 Within KPI, 3 At Risk (more than 80%
-- of the KPI days), 4 Exceeded KPI; a team role 2 Within KPI or 4 Exceeded KPI (isrole, the
-- role filters' list). Report statuses (kpireportstatus, Enums.KPIReportStatus) compare the days with
-- the KPI days as the screens head them: exceeded by more than 50% (large margin), by more than
-- 10% (small margin), within +/-10% (met), within by more than 10% (large margin).
CREATE FUNCTION telrarel_kpireportstatus(p_days numeric, p_kpidays int)
RETURNS int LANGUAGE sql IMMUTABLE AS $$
    SELECT CASE WHEN p_days IS NULL OR COALESCE(p_kpidays, 0) <= 0 THEN NULL
                WHEN p_days > p_kpidays * 1.5 THEN 1
                WHEN p_days > p_kpidays * 1.1 THEN 2
                WHEN p_days >= p_kpidays * 0.9 THEN 3
                ELSE 4 END
$$;

-- Each workflow action of a project, up to the report date, as a span from its date to the next
-- action's date (or the report date), with the status, team role and team member it moved to.
CREATE FUNCTION telrarel_projectspan(p_reportdate date DEFAULT NULL)
RETURNS TABLE (projectid int, projectactionid int, spanfrom date, spanto date, workflowstatusid int,
    isinhouse boolean, iscomplete boolean, isworkable boolean, teamroleid int, teammemberuid int)
LANGUAGE sql STABLE AS $$
    SELECT a.projectid, a.projectactionid, a.actiondate,
           COALESCE(lead(a.actiondate) OVER w, COALESCE(p_reportdate, current_date)),
           a.workflowstatusid, COALESCE(s.isinhouse, false), COALESCE(s.iscomplete, false),
           COALESCE(s.isworkable, false), a.teamroleid, a.assigntouid
    FROM (SELECT pa.projectid, pa.projectactionid, pa.assigntouid,
                 (CASE WHEN pa.isoverrideaddedby THEN COALESCE(pa.overrideaddeddatetime, pa.addeddatetime)
                       ELSE pa.addeddatetime END)::date AS actiondate,
                 COALESCE(wa.assigntoworkflowstatusid, pa.workflowstatusid) AS workflowstatusid,
                 COALESCE(pa.assigntoteamroleid, wa.assigntoteamroleid) AS teamroleid
          FROM projectaction pa
          LEFT JOIN workflowaction wa ON wa.workflowactionid = pa.workflowactionid) a
    LEFT JOIN workflowstatus s ON s.workflowstatusid = a.workflowstatusid
    WHERE p_reportdate IS NULL OR a.actiondate <= p_reportdate
    WINDOW w AS (PARTITION BY a.projectid ORDER BY a.actiondate, a.projectactionid)
$$;

-- Days each team member held each team role on a project (complete spans aside), with the role's
-- KPI days from the service line of the project's office.
CREATE FUNCTION telrarel_projectroledays(p_reportdate date DEFAULT NULL)
RETURNS TABLE (projectid int, teamroleid int, teammemberuid int, teamroledays numeric, rolekpidays int, rolekpireportstatusid int)
LANGUAGE sql STABLE AS $$
    SELECT d.projectid, d.teamroleid, d.teammemberuid, d.days, r.rolekpidays,
           telrarel_kpireportstatus(d.days, r.rolekpidays)
    FROM (SELECT s.projectid, s.teamroleid, s.teammemberuid, sum(s.spanto - s.spanfrom)::numeric AS days
          FROM telrarel_projectspan(p_reportdate) s
          WHERE NOT s.iscomplete AND s.teamroleid IS NOT NULL
          GROUP BY s.projectid, s.teamroleid, s.teammemberuid) d
    JOIN project p ON p.projectid = d.projectid
    LEFT JOIN office o ON o.officeid = p.officeid
    LEFT JOIN servicelinerole r ON r.servicelineid = o.servicelineid AND r.teamroleid = d.teamroleid
$$;

-- One row a project as of the report date: its names, days in house and in its present role, KPI
-- days and KPI statuses. Projects added after the report date are left out.
CREATE FUNCTION telrarel_projectrow(p_reportdate date DEFAULT NULL)
RETURNS TABLE (projectid int, projectfullname varchar, clientid int, clientname varchar, officeid int, officename varchar,
    servicelineid int, servicelinename varchar, workflowtypeid int, workflowtypename varchar, projectcomplexityid int,
    projectcomplexityname varchar, projecttypeid int, hasparentproject boolean, hasnoparentproject boolean, formqty int,
    taxyearcount int, isurgent boolean, inhousedate date, completeddate date, inhousedays numeric, inhousekpidays int,
    inhousekpistatusid int, inhousekpireportstatusid int, workflowstatusid int, workflowstatusname varchar, isworkable boolean,
    teamroleid int, teamrolename varchar, teammemberuid int, teamroledays numeric, rolekpidays int, rolekpistatusid int,
    trafficlightid int)
LANGUAGE sql STABLE AS $$
    WITH s AS (SELECT * FROM telrarel_projectspan(p_reportdate)),
    f AS (SELECT s.projectid, min(s.spanfrom) FILTER (WHERE s.isinhouse) AS inhousedate,
                 min(s.spanfrom) FILTER (WHERE s.iscomplete) AS completeddate
          FROM s GROUP BY s.projectid),
    c AS (SELECT DISTINCT ON (s.projectid) s.* FROM s ORDER BY s.projectid, s.spanfrom DESC, s.projectactionid DESC),
    rd AS (SELECT * FROM telrarel_projectroledays(p_reportdate)),
    k AS (SELECT p.*, cl.firstname, cl.lastname, pt.projecttypename, pt.hasparentproject AS typehasparent,
                 o.officename, o.servicelineid, sl.servicelinename, sl.inhousekpidays AS slkpidays,
                 f.inhousedate, COALESCE(f.completeddate, CASE WHEN p_reportdate IS NULL OR p.completeddate <= p_reportdate THEN p.completeddate END) AS donedate,
                 c.workflowstatusid AS curstatusid, c.isworkable AS curworkable, c.teamroleid AS curroleid, c.teammemberuid AS curuid,
                 c.iscomplete AS curcomplete
          FROM project p
          LEFT JOIN client cl ON cl.clientid = p.clientid
          LEFT JOIN projecttype pt ON pt.projecttypeid = p.projecttypeid
          LEFT JOIN office o ON o.officeid = p.officeid
          LEFT JOIN serviceline sl ON sl.servicelineid = o.servicelineid
          LEFT JOIN f ON f.projectid = p.projectid
          LEFT JOIN c ON c.projectid = p.projectid
          WHERE p_reportdate IS NULL OR p.addeddatetime::date <= p_reportdate),
    d AS (SELECT k.*, CASE WHEN k.inhousedate IS NOT NULL
                           THEN (COALESCE(k.donedate, p_reportdate, current_date) - k.inhousedate)::numeric END AS ihdays,
                 rd.teamroledays AS trdays, rd.rolekpidays AS rkdays
          FROM k
          LEFT JOIN LATERAL (SELECT sum(r.teamroledays) AS teamroledays, max(r.rolekpidays) AS rolekpidays
                             FROM rd r
                             WHERE r.projectid = k.projectid AND r.teamroleid = k.curroleid AND NOT COALESCE(k.curcomplete, false)) rd ON true),
    e AS (SELECT d.*, CASE WHEN d.ihdays IS NULL THEN 1
                           WHEN d.ihdays > d.slkpidays THEN 4
                           WHEN d.ihdays > d.slkpidays * 0.8 THEN 3
                           ELSE 2 END AS ihstatus
          FROM d)
    SELECT e.projectid,
           concat_ws(' - ', NULLIF(concat_ws(' ', e.firstname, e.lastname), ''), COALESCE(e.projectname, e.projecttypename),
                     CASE WHEN e.taxyearto IS NOT NULL AND e.taxyearto <> e.taxyearfrom THEN e.taxyearfrom || '-' || e.taxyearto
                          ELSE e.taxyearfrom::text END)::varchar,
           e.clientid, concat_ws(' ', e.firstname, e.lastname)::varchar, e.officeid, e.officename, e.servicelineid, e.servicelinename,
           e.workflowtypeid, wt.workflowtypename, e.projectcomplexityid, pc.projectcomplexityname, e.projecttypeid,
           COALESCE(e.typehasparent, false), e.parentprojectid IS NULL, e.formqty,
           COALESCE(e.taxyearto - e.taxyearfrom + 1, 1), e.isurgent, e.inhousedate, e.donedate, e.ihdays, e.slkpidays,
           e.ihstatus, CASE WHEN e.donedate IS NOT NULL THEN telrarel_kpireportstatus(e.ihdays, e.slkpidays) END,
           e.curstatusid, ws.workflowstatusname, COALESCE(e.curworkable, false),
           e.curroleid, tr.teamrolename, e.curuid, e.trdays, e.rkdays,
           CASE WHEN e.trdays IS NULL OR e.rkdays IS NULL THEN NULL WHEN e.trdays > e.rkdays THEN 4 ELSE 2 END,
           CASE e.ihstatus WHEN 2 THEN 1 WHEN 3 THEN 2 WHEN 4 THEN 3 ELSE 7 END
    FROM e
    LEFT JOIN workflowtype wt ON wt.workflowtypeid = e.workflowtypeid
    LEFT JOIN projectcomplexity pc ON pc.projectcomplexityid = e.projectcomplexityid
    LEFT JOIN workflowstatus ws ON ws.workflowstatusid = e.curstatusid
    LEFT JOIN teamrole tr ON tr.teamroleid = e.curroleid
$$;

-- Every figure and name the project Gets read, computed once from the project, its client, office,
-- type and actions: the days in house and in the current team role, their KPI days and statuses
-- as of today (telrarel_projectrow), the workflow status and team role the project is assigned
-- to, and the users who worked each team role.
CREATE VIEW telrarel_project AS
SELECT p.*
FROM (
    SELECT t.projectid, t.cchformid, t.filingmethodid, t.formqty, t.originalduedate, t.parentprojectid, t.projectcomplexityid,
           t.projectname, t.projecttypeid, t.taxyearfrom, t.taxyearto, t.clientid, t.projectcomplexitynotes, t.kpideliverydate,
           t.rolekpitrafficlightid, t.inhousekpitrafficlightid, t.assignedtouid, t.assignedtoteamroleid, t.compositeduedate,
           t.isurgent, t.notes, t.legacyprojectid, t.iscomplete, NOT t.iscomplete AS isnotcomplete, t.completeddate, t.officeid,
           t.teammemberuid, t.assignedtoworkflowstatusid, t.workflowtypeid, t.frontloaderuid,
           fm.filingmethodname, o.officename, pc.projectcomplexityname, ta.taxauthorityname, pt.taxauthorityid,
           (t.taxyearfrom::varchar || CASE WHEN t.taxyearto IS DISTINCT FROM t.taxyearfrom AND t.taxyearto IS NOT NULL THEN '-' || t.taxyearto ELSE '' END) AS taxyeartext,
           COALESCE(t.taxyearto, t.taxyearfrom) AS compositetaxyearto,
           wt.workflowtypename, co.countryname AS currentcountryname,
           concat_ws(' ', c.firstname, c.lastname) AS clientname, c.clientref, c.emailaddress AS clientemailaddress,
           concat_ws(' - ', concat_ws(' ', c.firstname, c.lastname), COALESCE(pt.projecttypecode, t.projectname),
               t.taxyearfrom::varchar || CASE WHEN t.taxyearto IS DISTINCT FROM t.taxyearfrom AND t.taxyearto IS NOT NULL THEN '-' || t.taxyearto ELSE '' END) AS projectfullname,
           concat_ws(' - ', pt.projecttypecode, pt.projecttypename) AS projecttypefullname, pt.projecttypecode,
           COALESCE(pt.hasparentproject, false) AS hasparentproject,
           tr.teamrolename AS assignedtoteamrolename, ws.workflowstatusname AS assignedtoworkflowstatusname,
           COALESCE(ws.isworkable, false) AS isworkable,
           -- The project's KPI status, which the lists show and filter as "KPI Status": complete, else
           -- the worse of its in-house and team-role KPI statuses (as the traffic light).
           CASE WHEN t.iscomplete THEN 4 WHEN k.inhousekpistatusid = 4 OR k.rolekpistatusid = 4 THEN 3
                WHEN k.inhousekpistatusid = 3 THEN 2 ELSE 1 END AS projectstatusid,
           c.adminuid, c.taxcontactuid, c.isactive,
           ua.displayname AS adminuserdisplayname, ut.displayname AS taxcontactuserdisplayname, us.displayname AS salespersonuserdisplayname,
           u.displayname AS assignedtouserdisplayname, u.nextworkingdate,
           k.inhousekpidays, k.rolekpidays, k.inhousedays, k.teamroledays, k.inhousekpistatusid, k.rolekpistatusid,
           (SELECT count(*) FROM clientextensiontype e WHERE e.clientid = t.clientid AND e.taxyear BETWEEN t.taxyearfrom AND COALESCE(t.taxyearto, t.taxyearfrom))::int AS clientextensiontypecount,
           (SELECT count(*) FROM project r WHERE r.clientid = t.clientid AND r.projectid <> t.projectid)::int AS relatedprojectcount,
           (SELECT count(*) FROM projectaction a WHERE a.projectid = t.projectid)::int AS projectactioncount,
           EXISTS (SELECT FROM taxreturn r WHERE r.clientid = t.clientid AND r.taxyear BETWEEN t.taxyearfrom AND COALESCE(t.taxyearto, t.taxyearfrom)) AS hastaxreturn,
           pp.projectname AS parentprojectshortname,
           CASE WHEN pp.projectid IS NOT NULL THEN concat_ws(' - ', pp.projectname, pp.taxyearfrom::varchar) END AS parentprojectfullname,
           EXISTS (SELECT FROM legacyproject l WHERE l.projectid = t.projectid) AS haslegacyproject,
           (SELECT count(*) FROM project r WHERE r.parentprojectid = t.projectid)::int AS childprojectcount,
           (SELECT count(*) FROM legacyproject l WHERE l.clientid = t.clientid)::int AS relatedlegacyprojectcount,
           (SELECT count(*) FROM projectquality q WHERE q.projectid = t.projectid)::int AS projectqualitycount,
           af.affiliationname,
           (SELECT d.displayname FROM projectaction a JOIN dbuser d ON d.dbuserid = a.assigntouid WHERE a.projectid = t.projectid AND a.assigntoteamroleid = 2 ORDER BY a.projectactionid DESC LIMIT 1) AS frontloaderuserdisplayname,
           (SELECT d.displayname FROM projectaction a JOIN dbuser d ON d.dbuserid = a.assigntouid WHERE a.projectid = t.projectid AND a.assigntoteamroleid = 3 ORDER BY a.projectactionid DESC LIMIT 1) AS prepareruserdisplayname,
           (SELECT d.displayname FROM projectaction a JOIN dbuser d ON d.dbuserid = a.assigntouid WHERE a.projectid = t.projectid AND a.assigntoteamroleid = 4 ORDER BY a.projectactionid DESC LIMIT 1) AS revieweruserdisplayname,
           (SELECT d.displayname FROM projectaction a JOIN dbuser d ON d.dbuserid = a.assigntouid WHERE a.projectid = t.projectid AND a.assigntoteamroleid = 5 ORDER BY a.projectactionid DESC LIMIT 1) AS signeruserdisplayname
    FROM project t
    LEFT JOIN client c ON c.clientid = t.clientid
    LEFT JOIN affiliation af ON af.affiliationid = c.affiliationid
    LEFT JOIN office o ON o.officeid = t.officeid
    LEFT JOIN telrarel_projectrow() k ON k.projectid = t.projectid
    LEFT JOIN filingmethod fm ON fm.filingmethodid = t.filingmethodid
    LEFT JOIN projectcomplexity pc ON pc.projectcomplexityid = t.projectcomplexityid
    LEFT JOIN projecttype pt ON pt.projecttypeid = t.projecttypeid
    LEFT JOIN taxauthority ta ON ta.taxauthorityid = pt.taxauthorityid
    LEFT JOIN workflowtype wt ON wt.workflowtypeid = t.workflowtypeid
    LEFT JOIN workflowstatus ws ON ws.workflowstatusid = t.assignedtoworkflowstatusid
    LEFT JOIN teamrole tr ON tr.teamroleid = t.assignedtoteamroleid
    LEFT JOIN country co ON co.countryid = c.currentcountryid
    LEFT JOIN dbuser u ON u.dbuserid = t.assignedtouid
    LEFT JOIN dbuser ua ON ua.dbuserid = c.adminuid
    LEFT JOIN dbuser ut ON ut.dbuserid = c.taxcontactuid
    LEFT JOIN dbuser us ON us.dbuserid = c.salespersonuid
    LEFT JOIN project pp ON pp.projectid = t.parentprojectid
) p;

-- The working days of a member from one date to another: the days of the member's work pattern
-- (Sun to Thu, else Mon to Fri) that are not public holidays of the member's location.
CREATE FUNCTION telrarel_workingdaycount(p_dbuserid int, p_fromdate date, p_todate date)
RETURNS int
LANGUAGE sql STABLE AS $$
    SELECT count(*)::int
    FROM dbuser u
    CROSS JOIN generate_series(p_fromdate, p_todate, interval '1 day') d (day)
    WHERE u.dbuserid = p_dbuserid
      AND CASE WHEN u.workpatternid = 2 THEN extract(dow FROM d.day) BETWEEN 0 AND 4 ELSE extract(isodow FROM d.day) BETWEEN 1 AND 5 END
      AND NOT EXISTS (SELECT FROM teamholiday h WHERE h.locationid = u.locationid AND h.holidaydate = d.day::date)
$$;

-- usp_DeleteCCHTaxReturnField (delete)
CREATE FUNCTION usp_deletecchtaxreturnfield(
    p_taxreturnfieldid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM cchtaxreturnfield WHERE cchtaxreturnfield.taxreturnfieldid = p_taxreturnfieldid;
$$;

-- usp_DeleteCCHTaxReturnWorksheetSection (delete)
CREATE FUNCTION usp_deletecchtaxreturnworksheetsection(
    p_taxreturnworksheetsectionid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM cchtaxreturnworksheetsection WHERE cchtaxreturnworksheetsection.taxreturnworksheetsectionid = p_taxreturnworksheetsectionid;
$$;

-- usp_DeleteCurrencySeries (delete)
CREATE FUNCTION usp_deletecurrencyseries(
    p_currencyseriesid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM currencyseries WHERE currencyseries.currencyseriesid = p_currencyseriesid;
$$;

-- usp_DeleteExchangeRate (delete)
CREATE FUNCTION usp_deleteexchangerate(
    p_exchangerateid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM exchangerate WHERE exchangerate.exchangerateid = p_exchangerateid;
$$;

-- usp_DeleteExchangeRateDate (delete)
CREATE FUNCTION usp_deleteexchangeratedate(
    p_exchangeratedateid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM exchangeratedate WHERE exchangeratedate.exchangeratedateid = p_exchangeratedateid;
$$;

-- usp_DeleteExchangeRateSource (delete)
CREATE FUNCTION usp_deleteexchangeratesource(
    p_exchangeratesourceid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM exchangeratesource WHERE exchangeratesource.exchangeratesourceid = p_exchangeratesourceid;
$$;

-- usp_DeleteJobTitle (delete)
CREATE FUNCTION usp_deletejobtitle(
    p_jobtitleid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM jobtitle WHERE jobtitle.jobtitleid = p_jobtitleid;
$$;

-- usp_DeleteJobTitleGroup (delete)
CREATE FUNCTION usp_deletejobtitlegroup(
    p_jobtitlegroupid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM jobtitlegroup WHERE jobtitlegroup.jobtitlegroupid = p_jobtitlegroupid;
$$;

-- usp_DeleteLocation (delete)
CREATE FUNCTION usp_deletelocation(
    p_locationid int DEFAULT NULL,
    p_locationname varchar DEFAULT NULL,
    p_isactive boolean DEFAULT NULL,
    p_defaultleaveallowance int DEFAULT NULL,
    p_defaultsickleaveallowance int DEFAULT NULL,
    p_defaultworkpatternid int DEFAULT NULL,
    p_timezoneid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM location WHERE location.locationid = p_locationid;
$$;

-- usp_DeleteProject (delete)
CREATE FUNCTION usp_deleteproject(
    p_projectid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM project WHERE project.projectid = p_projectid;
$$;

-- usp_DeleteProjectAction (delete)
CREATE FUNCTION usp_deleteprojectaction(
    p_projectactionid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM projectaction WHERE projectaction.projectactionid = p_projectactionid;
$$;

-- usp_DeleteProjectComplexityValue (delete)
CREATE FUNCTION usp_deleteprojectcomplexityvalue(
    p_projectcomplexityvalueid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM projectcomplexityvalue WHERE projectcomplexityvalue.projectcomplexityvalueid = p_projectcomplexityvalueid;
$$;

-- usp_DeleteProjectPrice (delete)
CREATE FUNCTION usp_deleteprojectprice(
    p_projectpriceid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM projectprice WHERE projectprice.projectpriceid = p_projectpriceid;
$$;

-- usp_DeleteProjectType (delete)
CREATE FUNCTION usp_deleteprojecttype(
    p_projecttypeid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM projecttype WHERE projecttype.projecttypeid = p_projecttypeid;
$$;

-- usp_DeleteProjectTypeExtensionType (delete)
CREATE FUNCTION usp_deleteprojecttypeextensiontype(
    p_projecttypeextensiontypeid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM projecttypeextensiontype WHERE projecttypeextensiontype.projecttypeextensiontypeid = p_projecttypeextensiontypeid;
$$;

-- usp_DeleteQualityDesc (delete)
CREATE FUNCTION usp_deletequalitydesc(
    p_qualitydescid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM qualitydesc WHERE qualitydesc.qualitydescid = p_qualitydescid;
$$;

-- usp_DeleteTeamHoliday (delete)
CREATE FUNCTION usp_deleteteamholiday(
    p_teamholidayid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM teamholiday WHERE teamholiday.teamholidayid = p_teamholidayid;
$$;

-- usp_DeleteTeamLeave (delete)
CREATE FUNCTION usp_deleteteamleave(
    p_teamleaveid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM teamleave WHERE teamleave.teamleaveid = p_teamleaveid;
$$;

-- usp_DeleteTeamLeaveBlackout (delete)
CREATE FUNCTION usp_deleteteamleaveblackout(
    p_teamleaveblackoutid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM teamleaveblackout WHERE teamleaveblackout.teamleaveblackoutid = p_teamleaveblackoutid;
$$;

-- usp_DeleteTimesheet (delete)
CREATE FUNCTION usp_deletetimesheet(
    p_timesheetid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM timesheet WHERE timesheet.timesheetid = p_timesheetid;
$$;

-- usp_DeleteWorkflowAction (delete)
CREATE FUNCTION usp_deleteworkflowaction(
    p_workflowactionid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM workflowaction WHERE workflowaction.workflowactionid = p_workflowactionid;
$$;

-- usp_DeleteWorkflowStatus (delete)
CREATE FUNCTION usp_deleteworkflowstatus(
    p_workflowstatusid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM workflowstatus WHERE workflowstatus.workflowstatusid = p_workflowstatusid;
$$;

-- usp_GetCCHClientExportLog (get-report)
CREATE FUNCTION usp_getcchclientexportlog(
    p_clientexportstatusid int DEFAULT NULL,
    p_datefrom date DEFAULT NULL,
    p_dateto date DEFAULT NULL,
    p_dbsearchtext varchar DEFAULT NULL)
RETURNS TABLE (addeddatetime timestamp, clientexportlogid int, clientexportstatusid int, clientexportstatusname varchar, clientid int, clientname varchar, clientref varchar, readytosendtocchtext varchar, trafficlightid int, haserrormessage boolean, errormessage varchar, shorterrormessage varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.addeddatetime::timestamp AS addeddatetime,
           t.clientexportlogid::int AS clientexportlogid,
           t.clientexportstatusid::int AS clientexportstatusid,
           s.cchclientexportstatusname::varchar AS clientexportstatusname,
           t.clientid::int AS clientid,
           concat_ws(' ', j1.firstname, j1.lastname)::varchar AS clientname,
           t.clientref::varchar AS clientref,
           (to_char(t.addeddatetime, 'DD/MM/YYYY HH24:MI') || COALESCE(' by ' || u.displayname, ''))::varchar AS readytosendtocchtext,
           (CASE t.clientexportstatusid WHEN 1 THEN 1 WHEN 4 THEN 3 WHEN 6 THEN 3 WHEN 7 THEN 3 ELSE 2 END)::int AS trafficlightid,
           (t.errormessage IS NOT NULL) AS haserrormessage,
           t.errormessage::varchar AS errormessage,
           (CASE WHEN length(t.errormessage) > 100 THEN left(t.errormessage, 97) || '...' ELSE t.errormessage END)::varchar AS shorterrormessage
    FROM cchclientexportlog t
    LEFT JOIN client j1 ON j1.clientid = t.clientid
    LEFT JOIN cchclientexportstatus s ON s.cchclientexportstatusid = t.clientexportstatusid
    LEFT JOIN dbuser u ON u.dbuserid = t.readytosendtocchbyuid
    WHERE (p_clientexportstatusid IS NULL OR t.clientexportstatusid = p_clientexportstatusid)
      AND (p_datefrom IS NULL OR t.addeddatetime::date >= p_datefrom)
      AND (p_dateto IS NULL OR t.addeddatetime::date <= p_dateto)
      AND (p_dbsearchtext IS NULL OR concat_ws(' ', t.clientref, j1.firstname, j1.lastname) ILIKE '%' || p_dbsearchtext || '%')
    ORDER BY t.clientexportlogid
$$;

-- usp_GetCCHClientExportLog_EmailNotificationList (get-report)
CREATE FUNCTION usp_getcchclientexportlog_emailnotificationlist()
RETURNS TABLE (clientexportstatusid int, clientid int, clientname varchar, clientref varchar, exportrecipentemailaddress varchar, exportrecipientname varchar, readytosendtocchbyuid int, clientexportstatusname varchar, htmlerrormessage varchar)
LANGUAGE sql STABLE AS $$
    -- the exports that ended (sent or failed) and whose requester has not yet been told
    SELECT t.clientexportstatusid::int AS clientexportstatusid,
           t.clientid::int AS clientid,
           concat_ws(' ', j1.firstname, j1.lastname)::varchar AS clientname,
           t.clientref::varchar AS clientref,
           u.emailaddress::varchar AS exportrecipentemailaddress,
           u.displayname::varchar AS exportrecipientname,
           t.readytosendtocchbyuid::int AS readytosendtocchbyuid,
           s.cchclientexportstatusname::varchar AS clientexportstatusname,
           replace(replace(replace(t.errormessage, '&', '&amp;'), '<', '&lt;'), E'\n', '<br/>')::varchar AS htmlerrormessage
    FROM cchclientexportlog t
    LEFT JOIN client j1 ON j1.clientid = t.clientid
    LEFT JOIN dbuser u ON u.dbuserid = t.readytosendtocchbyuid
    LEFT JOIN cchclientexportstatus s ON s.cchclientexportstatusid = t.clientexportstatusid
    WHERE t.notificationemailsentdatetime IS NULL AND t.clientexportstatusid IN (1, 4) AND t.readytosendtocchbyuid IS NOT NULL
    ORDER BY t.clientexportlogid
$$;

-- usp_GetCCHTaxReturnExportLog (get-report)
CREATE FUNCTION usp_getcchtaxreturnexportlog(
    p_cchexportstatusid int DEFAULT NULL,
    p_taxreturnexportlogid int DEFAULT NULL,
    p_datefrom date DEFAULT NULL,
    p_dateto date DEFAULT NULL,
    p_dbsearchtext varchar DEFAULT NULL)
RETURNS TABLE (addeddatetime timestamp, cchexportstatusid int, cchexportstatusname varchar, cchreturnid varchar, clientname varchar, readytosendtocchtext varchar, taxreturnexportlogid int, taxreturnid int, trafficlightid int, clientid int, haserrororwarningmessage boolean, errormessage varchar, warningmessage varchar, shorterrormessage varchar, shortwarningmessage varchar, haserrormessage boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.addeddatetime::timestamp AS addeddatetime,
           t.cchexportstatusid::int AS cchexportstatusid,
           j1.cchexportstatusname::varchar AS cchexportstatusname,
           t.cchreturnid::varchar AS cchreturnid,
           concat_ws(' ', j2.firstname, j2.lastname)::varchar AS clientname,
           (to_char(t.addeddatetime, 'DD/MM/YYYY HH24:MI') || COALESCE(' by ' || u.displayname, ''))::varchar AS readytosendtocchtext,
           t.taxreturnexportlogid::int AS taxreturnexportlogid,
           t.taxreturnid::int AS taxreturnid,
           (CASE t.cchexportstatusid WHEN 12 THEN 1 WHEN 11 THEN 2 WHEN 10 THEN 3 ELSE 4 END)::int AS trafficlightid,
           t.clientid::int AS clientid,
           (t.errormessage IS NOT NULL OR t.warningmessage IS NOT NULL) AS haserrororwarningmessage,
           t.errormessage::varchar AS errormessage,
           t.warningmessage::varchar AS warningmessage,
           (CASE WHEN length(t.errormessage) > 100 THEN left(t.errormessage, 97) || '...' ELSE t.errormessage END)::varchar AS shorterrormessage,
           (CASE WHEN length(t.warningmessage) > 100 THEN left(t.warningmessage, 97) || '...' ELSE t.warningmessage END)::varchar AS shortwarningmessage,
           (t.errormessage IS NOT NULL) AS haserrormessage
    FROM cchtaxreturnexportlog t
    LEFT JOIN cchexportstatus j1 ON j1.cchexportstatusid = t.cchexportstatusid
    LEFT JOIN client j2 ON j2.clientid = t.clientid
    LEFT JOIN dbuser u ON u.dbuserid = t.readytosendtocchbyuid
    WHERE (p_cchexportstatusid IS NULL OR t.cchexportstatusid = p_cchexportstatusid)
      AND (p_taxreturnexportlogid IS NULL OR t.taxreturnexportlogid = p_taxreturnexportlogid)
      AND (p_datefrom IS NULL OR t.addeddatetime::date >= p_datefrom)
      AND (p_dateto IS NULL OR t.addeddatetime::date <= p_dateto)
      AND (p_dbsearchtext IS NULL OR concat_ws(' ', t.cchreturnid, j2.clientref, j2.firstname, j2.lastname) ILIKE '%' || p_dbsearchtext || '%')
    ORDER BY t.taxreturnexportlogid
$$;

-- usp_GetCCHTaxReturnExportLog_EmailNotificationList (get-report)
CREATE FUNCTION usp_getcchtaxreturnexportlog_emailnotificationlist()
RETURNS TABLE (clientname varchar, clientref varchar, exportrecipentemailaddress varchar, exportrecipientname varchar, readytosendtocchbyuid int, cchreturnid varchar, cchexportstatusid int, cchexportstatusname varchar, htmlerrormessage varchar, htmlwarningmessage varchar)
LANGUAGE sql STABLE AS $$
    -- the exports that ended (failed, with warning or succeeded) whose requester has not yet been told
    SELECT concat_ws(' ', j1.firstname, j1.lastname)::varchar AS clientname,
           j1.clientref::varchar AS clientref,
           u.emailaddress::varchar AS exportrecipentemailaddress,
           u.displayname::varchar AS exportrecipientname,
           t.readytosendtocchbyuid::int AS readytosendtocchbyuid,
           t.cchreturnid::varchar AS cchreturnid,
           t.cchexportstatusid::int AS cchexportstatusid,
           j3.cchexportstatusname::varchar AS cchexportstatusname,
           replace(replace(replace(t.errormessage, '&', '&amp;'), '<', '&lt;'), E'\n', '<br/>')::varchar AS htmlerrormessage,
           replace(replace(replace(t.warningmessage, '&', '&amp;'), '<', '&lt;'), E'\n', '<br/>')::varchar AS htmlwarningmessage
    FROM cchtaxreturnexportlog t
    LEFT JOIN client j1 ON j1.clientid = t.clientid
    LEFT JOIN dbuser u ON u.dbuserid = t.readytosendtocchbyuid
    LEFT JOIN cchexportstatus j3 ON j3.cchexportstatusid = t.cchexportstatusid
    WHERE t.notificationemailsentdatetime IS NULL AND t.cchexportstatusid IN (10, 11, 12) AND t.readytosendtocchbyuid IS NOT NULL
    ORDER BY t.taxreturnexportlogid
$$;

-- usp_GetCCHTaxReturnField (get-entity)
CREATE FUNCTION usp_getcchtaxreturnfield(
    p_fragmentid int DEFAULT NULL)
RETURNS TABLE (fieldname varchar, taxreturnfieldid int, taxreturnworksheetsectionid int, worksheetname varchar, worksheetsectionname varchar, fragmentid int, gridname varchar, worksheetsubsectionname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.fieldname::varchar AS fieldname,
           t.taxreturnfieldid::int AS taxreturnfieldid,
           t.taxreturnworksheetsectionid::int AS taxreturnworksheetsectionid,
           j1.worksheetname::varchar AS worksheetname,
           j2.worksheetsectionname::varchar AS worksheetsectionname,
           t.fragmentid::int AS fragmentid,
           j2.gridname::varchar AS gridname,
           j2.worksheetsubsectionname::varchar AS worksheetsubsectionname
    FROM cchtaxreturnfield t
    LEFT JOIN fragment j1 ON j1.fragmentid = t.fragmentid
    LEFT JOIN cchtaxreturnworksheetsection j2 ON j2.taxreturnworksheetsectionid = t.taxreturnworksheetsectionid
    WHERE (p_fragmentid IS NULL OR t.fragmentid = p_fragmentid)
    ORDER BY t.taxreturnfieldid
$$;

-- usp_GetCCHTaxReturnImportLog (get-entity)
CREATE FUNCTION usp_getcchtaxreturnimportlog(
    p_taxreturnimportlogid int DEFAULT NULL,
    p_dbsearchtext varchar DEFAULT NULL,
    p_datefrom date DEFAULT NULL,
    p_dateto date DEFAULT NULL,
    p_cchimportstatusid int DEFAULT NULL,
    p_issuppressed boolean DEFAULT NULL)
RETURNS TABLE (cchreturnid varchar, clientid int, clientref varchar, taxreturnimportlogid int, taxyear int, hasclientid boolean, haserrormessage boolean, trafficlightid int, cchimportstatusname varchar, addeddatetime timestamp, cchimportstatusid int, shortusererrormessage varchar, usererrormessage varchar, errormessage varchar, issuppressed boolean, canbesuppressed boolean)
LANGUAGE sql STABLE AS $$
    -- the user's error message is the error less the server's detail after its first line
    SELECT t.cchreturnid::varchar AS cchreturnid,
           t.clientid::int AS clientid,
           t.clientref::varchar AS clientref,
           t.taxreturnimportlogid::int AS taxreturnimportlogid,
           t.taxyear::int AS taxyear,
           (t.clientid IS NOT NULL) AS hasclientid,
           (t.errormessage IS NOT NULL) AS haserrormessage,
           (CASE WHEN t.issuppressed THEN 7 WHEN t.errormessage IS NOT NULL THEN 3 ELSE 1 END)::int AS trafficlightid,
           j1.cchimportstatusname::varchar AS cchimportstatusname,
           t.addeddatetime::timestamp AS addeddatetime,
           t.cchimportstatusid::int AS cchimportstatusid,
           (CASE WHEN length(split_part(t.errormessage, E'\n', 1)) > 100 THEN left(split_part(t.errormessage, E'\n', 1), 97) || '...' ELSE split_part(t.errormessage, E'\n', 1) END)::varchar AS shortusererrormessage,
           NULLIF(split_part(t.errormessage, E'\n', 1), '')::varchar AS usererrormessage,
           t.errormessage::varchar AS errormessage,
           COALESCE(t.issuppressed, false) AS issuppressed,
           (t.errormessage IS NOT NULL AND NOT t.issuppressed) AS canbesuppressed
    FROM cchtaxreturnimportlog t
    LEFT JOIN cchimportstatus j1 ON j1.cchimportstatusid = t.cchimportstatusid
    WHERE (p_taxreturnimportlogid IS NULL OR t.taxreturnimportlogid = p_taxreturnimportlogid)
      AND (p_dbsearchtext IS NULL OR concat_ws(' ', t.cchreturnid, t.clientref) ILIKE '%' || p_dbsearchtext || '%')
      AND (p_datefrom IS NULL OR t.addeddatetime::date >= p_datefrom)
      AND (p_dateto IS NULL OR t.addeddatetime::date <= p_dateto)
      AND (p_cchimportstatusid IS NULL OR t.cchimportstatusid = p_cchimportstatusid)
      AND (p_issuppressed IS NOT TRUE OR t.issuppressed)
    ORDER BY t.taxreturnimportlogid
$$;

-- usp_GetCCHTaxReturnImportLog_HasTaxReturn (get-special)
CREATE FUNCTION usp_getcchtaxreturnimportlog_hastaxreturn(
    p_taxyear int DEFAULT NULL)
RETURNS TABLE (cchreturnid varchar, taxyear int)
LANGUAGE sql STABLE AS $$
    -- the CCH returns of the year already imported or already held as a TDO submission
    SELECT t.cchreturnid::varchar AS cchreturnid,
           t.taxyear::int AS taxyear
    FROM cchtaxreturnimportlog t
    WHERE t.cchimportstatusid IN (1, 3)
      AND (p_taxyear IS NULL OR t.taxyear = p_taxyear)
    ORDER BY t.taxreturnimportlogid
$$;

-- usp_GetCCHTaxReturnImportLog_IsSuppressed (get-special)
CREATE FUNCTION usp_getcchtaxreturnimportlog_issuppressed(
    p_taxyear int DEFAULT NULL)
RETURNS TABLE (cchreturnid varchar, taxyear int)
LANGUAGE sql STABLE AS $$
    -- the CCH returns of the year whose import is suppressed
    SELECT t.cchreturnid::varchar AS cchreturnid,
           t.taxyear::int AS taxyear
    FROM cchtaxreturnimportlog t
    WHERE t.issuppressed
      AND (p_taxyear IS NULL OR t.taxyear = p_taxyear)
    ORDER BY t.taxreturnimportlogid
$$;

-- usp_GetClient_ProjectEfficienyList (get-list)
CREATE FUNCTION usp_getclient_projectefficienylist(
    p_isnotcomplete boolean DEFAULT NULL,
    p_locationid int DEFAULT NULL,
    p_officeid int DEFAULT NULL,
    p_officeid_servicelineid int DEFAULT NULL,
    p_teammemberuid int DEFAULT NULL)
RETURNS TABLE (clientfullname varchar, clientid int, isnotcomplete boolean, locationid int, officeid int, officeid_servicelineid int, teammemberuid int)
LANGUAGE sql STABLE AS $$
    SELECT (concat_ws(' - ', concat_ws(' ', t.firstname, t.lastname), t.clientref))::varchar AS clientfullname,
           t.clientid::int AS clientid,
           false AS isnotcomplete,
           j1.locationid::int AS locationid,
           t.officeid::int AS officeid,
           ((SELECT o.servicelineid FROM office o WHERE o.officeid = t.officeid))::int AS officeid_servicelineid,
           (p_teammemberuid)::int AS teammemberuid
    FROM client t
    LEFT JOIN dbuser j1 ON j1.dbuserid = t.dbuserid
    WHERE (p_officeid IS NULL OR t.officeid = p_officeid)
      AND (p_isnotcomplete IS NOT TRUE OR EXISTS (SELECT FROM project p WHERE p.clientid = t.clientid AND NOT p.iscomplete))
      AND (p_locationid IS NULL OR j1.locationid = p_locationid)
      AND (p_officeid_servicelineid IS NULL OR EXISTS (SELECT FROM office o WHERE o.officeid = t.officeid AND o.servicelineid = p_officeid_servicelineid))
      AND (p_teammemberuid IS NULL OR EXISTS (SELECT FROM project p WHERE p.clientid = t.clientid AND p.teammemberuid = p_teammemberuid))
    ORDER BY t.clientid
$$;

-- usp_GetCostCentre (get-entity)
CREATE FUNCTION usp_getcostcentre(
    p_costcentreid int DEFAULT NULL)
RETURNS TABLE (costcentreid int, costcentrename varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.costcentreid::int AS costcentreid,
           t.costcentrename::varchar AS costcentrename
    FROM costcentre t
    WHERE (p_costcentreid IS NULL OR t.costcentreid = p_costcentreid)
    ORDER BY t.costcentreid
$$;

-- usp_GetCurrencySeries (get-entity)
CREATE FUNCTION usp_getcurrencyseries(
    p_currencyid int DEFAULT NULL,
    p_exchangeratesourceid int DEFAULT NULL)
RETURNS TABLE (currencyid int, currencyseriesid int, currencyseriesname varchar, lastupdatedtext varchar, exchangeratesourceid int)
LANGUAGE sql STABLE AS $$
    SELECT t.currencyid::int AS currencyid,
           t.currencyseriesid::int AS currencyseriesid,
           t.currencyseriesname::varchar AS currencyseriesname,
           (to_char(COALESCE(t.updateddatetime, t.addeddatetime), 'DD/MM/YYYY HH24:MI') || COALESCE(' by ' || (SELECT u.displayname FROM dbuser u WHERE u.dbuserid = COALESCE(t.updatedbyuid, t.addedbyuid)), ''))::varchar AS lastupdatedtext,
           t.exchangeratesourceid::int AS exchangeratesourceid
    FROM currencyseries t
    WHERE (p_currencyid IS NULL OR t.currencyid = p_currencyid)
      AND (p_exchangeratesourceid IS NULL OR t.exchangeratesourceid = p_exchangeratesourceid)
    ORDER BY t.currencyseriesid
$$;

-- usp_GetEngagementLetter (get-entity)
CREATE FUNCTION usp_getengagementletter(
    p_engagementletterid int DEFAULT NULL)
RETURNS TABLE (calendaryear int, clientid int, clientname varchar, engagementletterid int, currencyid int, engagementlettername varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.calendaryear::int AS calendaryear,
           t.clientid::int AS clientid,
           concat_ws(' ', j1.firstname, j1.lastname)::varchar AS clientname,
           t.engagementletterid::int AS engagementletterid,
           t.currencyid::int AS currencyid,
           (concat_ws(' - ', concat_ws(' ', j1.firstname, j1.lastname), t.calendaryear::varchar))::varchar AS engagementlettername
    FROM engagementletter t
    LEFT JOIN client j1 ON j1.clientid = t.clientid
    WHERE (p_engagementletterid IS NULL OR t.engagementletterid = p_engagementletterid)
    ORDER BY t.engagementletterid
$$;

-- usp_GetEngagementLetter_IsTermsEmailRequired (get-special)
CREATE FUNCTION usp_getengagementletter_istermsemailrequired()
RETURNS TABLE (clientname varchar, companyname varchar, emailaddress varchar, engagementletterid int, firstname varchar, officephoneno varchar, replytodisplayname varchar, replytoemailaddress varchar, workflowtypename varchar, officename varchar, officeid int, engagementlettertermsemailtext varchar, engagementlettertermsinfotext varchar, engagementlettertermstext varchar)
LANGUAGE sql STABLE AS $$
    -- the letters whose terms e-mail has not been sent, to clients with an e-mail address, sent
    -- under the office's workflow (company) and mail server
    SELECT concat_ws(' ', c.firstname, c.lastname)::varchar AS clientname,
           COALESCE(w.companyname, cf.appnamespace)::varchar AS companyname,
           COALESCE(NULLIF(c.emailaddress, ''), c.compositeemailaddress)::varchar AS emailaddress,
           t.engagementletterid::int AS engagementletterid,
           c.firstname::varchar AS firstname,
           o.phoneno::varchar AS officephoneno,
           COALESCE(rs.displayname, cf.appnamespace)::varchar AS replytodisplayname,
           rs.username::varchar AS replytoemailaddress,
           w.workflowtypename::varchar AS workflowtypename,
           o.officename::varchar AS officename,
           t.officeid::int AS officeid,
           o.engagementlettertermsemailtext::varchar AS engagementlettertermsemailtext,
           o.engagementlettertermsinfotext::varchar AS engagementlettertermsinfotext,
           o.engagementlettertermstext::varchar AS engagementlettertermstext
    FROM engagementletter t
    JOIN client c ON c.clientid = t.clientid
    LEFT JOIN office o ON o.officeid = COALESCE(t.officeid, c.officeid)
    LEFT JOIN workflowtype w ON w.workflowtypeid = COALESCE(c.workflowtypeid, o.workflowtypeid)
    LEFT JOIN remoteserver rs ON rs.remoteserverid = COALESCE(o.emailremoteserverid, 6)
    CROSS JOIN (SELECT x.appnamespace FROM config x ORDER BY x.configid LIMIT 1) cf
    WHERE t.termssentdatetime IS NULL AND COALESCE(NULLIF(c.emailaddress, ''), c.compositeemailaddress) <> ''
    ORDER BY t.engagementletterid
$$;

-- usp_GetEngagementLetter_List (get-list)
CREATE FUNCTION usp_getengagementletter_list(
    p_adminuid int DEFAULT NULL,
    p_calendaryear int DEFAULT NULL,
    p_clientid int DEFAULT NULL,
    p_filterengagementletterstatusid int DEFAULT NULL,
    p_taxcontactuid int DEFAULT NULL)
RETURNS TABLE (adminuid int, adminuserdisplayname varchar, calendaryear int, clientemailaddress varchar, clientid int, clientname varchar, clientref varchar, engagementletterid int, engagementletterstatusname varchar, filterengagementletterstatusid int, isnotreadytosend boolean, isnotrequired boolean, isreadytosend boolean, isrequired boolean, issendable boolean, officeid int, readytosendtext varchar, senttext varchar, taxcontactemailaddress varchar, taxcontactisactive varchar, taxcontactuid int, taxcontactuserdisplayname varchar, totalclientfullpricetext varchar, trafficlightid int, validclientpricetext varchar, currencycode varchar, issent boolean, isacceptable boolean, istermssent boolean, termssentdatetime timestamp)
LANGUAGE sql STABLE AS $$
    SELECT j1.adminuid::int AS adminuid,
           ((SELECT u.displayname FROM dbuser u WHERE u.dbuserid = j1.adminuid))::varchar AS adminuserdisplayname,
           t.calendaryear::int AS calendaryear,
           (COALESCE(j1.emailaddress, j1.compositeemailaddress))::varchar AS clientemailaddress,
           t.clientid::int AS clientid,
           concat_ws(' ', j2.firstname, j2.lastname)::varchar AS clientname,
           j1.clientref::varchar AS clientref,
           t.engagementletterid::int AS engagementletterid,
           ((SELECT s.engagementletterstatusname FROM engagementletterstatus s WHERE s.engagementletterstatusid = CASE WHEN t.isnotrequired THEN 1 WHEN t.isaccepted THEN 5 WHEN t.isdeclined THEN 6 WHEN t.issent THEN 4 WHEN t.isreadytosend THEN 3 ELSE 2 END))::varchar AS engagementletterstatusname,
           (CASE WHEN t.isnotrequired THEN 1 WHEN t.isaccepted THEN 5 WHEN t.isdeclined THEN 6 WHEN t.issent THEN 4 WHEN t.isreadytosend THEN 3 ELSE 2 END)::int AS filterengagementletterstatusid,
           (NOT t.isreadytosend)::boolean AS isnotreadytosend,
           (t.isnotrequired)::boolean AS isnotrequired,
           (t.isreadytosend)::boolean AS isreadytosend,
           (NOT t.isnotrequired)::boolean AS isrequired,
           (t.isreadytosend AND NOT t.issent AND NOT t.isnotrequired AND NULLIF(COALESCE(j1.emailaddress, j1.compositeemailaddress), '') IS NOT NULL)::boolean AS issendable,
           t.officeid::int AS officeid,
           (CASE WHEN t.isreadytosend THEN to_char(COALESCE(t.updateddatetime, t.addeddatetime), 'DD/MM/YYYY HH24:MI') END)::varchar AS readytosendtext,
           (to_char(t.sentdatetime, 'DD/MM/YYYY HH24:MI'))::varchar AS senttext,
           ((SELECT u.emailaddress FROM dbuser u WHERE u.dbuserid = j1.taxcontactuid))::varchar AS taxcontactemailaddress,
           ((SELECT CASE WHEN u.isactive THEN 'Yes' ELSE 'No' END FROM dbuser u WHERE u.dbuserid = j1.taxcontactuid))::varchar AS taxcontactisactive,
           j1.taxcontactuid::int AS taxcontactuid,
           ((SELECT u.displayname FROM dbuser u WHERE u.dbuserid = j1.taxcontactuid))::varchar AS taxcontactuserdisplayname,
           (j3.currencycode || ' ' || to_char((SELECT sum(p.clientprice * COALESCE(p.formqty, 1)) FROM clientprice p WHERE p.engagementletterid = t.engagementletterid), 'FM999,999,990.00'))::varchar AS totalclientfullpricetext,
           (CASE WHEN t.isnotrequired THEN 7 WHEN t.isaccepted THEN 1 WHEN t.isdeclined THEN 3 WHEN t.issent THEN 4 WHEN t.isreadytosend THEN 5 ELSE 2 END)::int AS trafficlightid,
           (CASE WHEN EXISTS (SELECT FROM clientprice p WHERE p.engagementletterid = t.engagementletterid AND p.clientprice IS NULL) THEN 'Missing price(s)' WHEN EXISTS (SELECT FROM clientprice p WHERE p.engagementletterid = t.engagementletterid) THEN 'Valid' ELSE 'No prices' END)::varchar AS validclientpricetext,
           j3.currencycode::varchar AS currencycode,
           (t.issent)::boolean AS issent,
           (t.issent AND NOT t.isaccepted AND NOT t.isdeclined)::boolean AS isacceptable,
           (t.istermssent OR t.termssentdatetime IS NOT NULL)::boolean AS istermssent,
           t.termssentdatetime::timestamp AS termssentdatetime
    FROM engagementletter t
    LEFT JOIN client j1 ON j1.clientid = t.clientid
    LEFT JOIN client j2 ON j2.clientid = t.clientid
    LEFT JOIN currency j3 ON j3.currencyid = t.currencyid
    WHERE (p_calendaryear IS NULL OR t.calendaryear = p_calendaryear)
      AND (p_clientid IS NULL OR t.clientid = p_clientid)
      AND (p_adminuid IS NULL OR j1.adminuid = p_adminuid)
      AND (p_taxcontactuid IS NULL OR j1.taxcontactuid = p_taxcontactuid)
      AND (p_filterengagementletterstatusid IS NULL OR CASE WHEN t.isnotrequired THEN 1 WHEN t.isaccepted THEN 5 WHEN t.isdeclined THEN 6 WHEN t.issent THEN 4 WHEN t.isreadytosend THEN 3 ELSE 2 END = p_filterengagementletterstatusid)
    ORDER BY t.engagementletterid
$$;

-- usp_GetEngagementLetter_SimpleList (get-list)
CREATE FUNCTION usp_getengagementletter_simplelist(
    p_engagementletterid int DEFAULT NULL)
RETURNS TABLE (engagementletterid int, engagementlettername varchar, clientid int)
LANGUAGE sql STABLE AS $$
    SELECT t.engagementletterid::int AS engagementletterid,
           ((SELECT concat_ws(' - ', concat_ws(' ', c.firstname, c.lastname), t.calendaryear::varchar) FROM client c WHERE c.clientid = t.clientid))::varchar AS engagementlettername,
           t.clientid::int AS clientid
    FROM engagementletter t
    WHERE (p_engagementletterid IS NULL OR t.engagementletterid = p_engagementletterid)
    ORDER BY t.engagementletterid
$$;

-- usp_GetExchangeRate (get-entity)
CREATE FUNCTION usp_getexchangerate(
    p_calendaryear int DEFAULT NULL,
    p_currencyid int DEFAULT NULL,
    p_lastupdateddatefrom date DEFAULT NULL,
    p_filterexchangeratesourceid int DEFAULT NULL)
RETURNS TABLE (calendaryear int, currencyid int, exchangerate numeric, exchangerateid int, isnotusd boolean, treasuryexchangerate numeric, exchangeratesourceid int, lastupdatedtext varchar, lastupdateddatefrom varchar, filterexchangeratesourceid int, treasuryexchangeratesourceid int)
LANGUAGE sql STABLE AS $$
    SELECT t.calendaryear::int AS calendaryear,
           t.currencyid::int AS currencyid,
           t.exchangerate::numeric AS exchangerate,
           t.exchangerateid::int AS exchangerateid,
           COALESCE(t.isnotusd, false) AS isnotusd,
           t.treasuryexchangerate::numeric AS treasuryexchangerate,
           t.exchangeratesourceid::int AS exchangeratesourceid,
           (to_char(COALESCE(t.updateddatetime, t.addeddatetime), 'DD/MM/YYYY HH24:MI') || COALESCE(' by ' || (SELECT u.displayname FROM dbuser u WHERE u.dbuserid = COALESCE(t.updatedbyuid, t.addedbyuid)), ''))::varchar AS lastupdatedtext,
           (to_char(p_lastupdateddatefrom, 'DD/MM/YYYY'))::varchar AS lastupdateddatefrom,
           (COALESCE(p_filterexchangeratesourceid, t.exchangeratesourceid))::int AS filterexchangeratesourceid,
           t.treasuryexchangeratesourceid::int AS treasuryexchangeratesourceid
    FROM exchangerate t
    WHERE (p_calendaryear IS NULL OR t.calendaryear = p_calendaryear)
      AND (p_currencyid IS NULL OR t.currencyid = p_currencyid)
      AND (p_lastupdateddatefrom IS NULL OR COALESCE(t.updateddatetime, t.addeddatetime)::date >= p_lastupdateddatefrom)
      AND (p_filterexchangeratesourceid IS NULL OR p_filterexchangeratesourceid IN (t.exchangeratesourceid, t.treasuryexchangeratesourceid))
    ORDER BY t.exchangerateid
$$;

-- usp_GetExchangeRateDate (get-entity)
CREATE FUNCTION usp_getexchangeratedate(
    p_currencyid int DEFAULT NULL,
    p_datefrom date DEFAULT NULL,
    p_dateto date DEFAULT NULL,
    p_exchangeratesourceid int DEFAULT NULL)
RETURNS TABLE (currencyid int, exchangerate numeric, exchangeratedate date, exchangeratedateid int, lastupdatedtext varchar, exchangeratesourceid int, isfileimport boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.currencyid::int AS currencyid,
           t.exchangerate::numeric AS exchangerate,
           t.exchangeratedate::date AS exchangeratedate,
           t.exchangeratedateid::int AS exchangeratedateid,
           (to_char(COALESCE(t.updateddatetime, t.addeddatetime), 'DD/MM/YYYY HH24:MI') || COALESCE(' by ' || (SELECT u.displayname FROM dbuser u WHERE u.dbuserid = COALESCE(t.updatedbyuid, t.addedbyuid)), ''))::varchar AS lastupdatedtext,
           t.exchangeratesourceid::int AS exchangeratesourceid,
           COALESCE(t.isfileimport, false) AS isfileimport
    FROM exchangeratedate t
    WHERE (p_currencyid IS NULL OR t.currencyid = p_currencyid)
      AND (p_exchangeratesourceid IS NULL OR t.exchangeratesourceid = p_exchangeratesourceid)
      AND (p_datefrom IS NULL OR t.exchangeratedate >= p_datefrom)
      AND (p_dateto IS NULL OR t.exchangeratedate <= p_dateto)
    ORDER BY t.exchangeratedateid
$$;

-- usp_GetExchangeRateSource (get-entity)
CREATE FUNCTION usp_getexchangeratesource(
    p_isfileimport boolean DEFAULT NULL)
RETURNS TABLE (exchangeratesourceid int, exchangeratesourcename varchar, lastupdatedtext varchar, isfileimport boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.exchangeratesourceid::int AS exchangeratesourceid,
           t.exchangeratesourcename::varchar AS exchangeratesourcename,
           (to_char(COALESCE(t.updateddatetime, t.addeddatetime), 'DD/MM/YYYY HH24:MI') || COALESCE(' by ' || (SELECT u.displayname FROM dbuser u WHERE u.dbuserid = COALESCE(t.updatedbyuid, t.addedbyuid)), ''))::varchar AS lastupdatedtext,
           COALESCE(t.isfileimport, false) AS isfileimport
    FROM exchangeratesource t
    WHERE (p_isfileimport IS NOT TRUE OR t.isfileimport)
    ORDER BY t.exchangeratesourceid
$$;

-- usp_GetLegacyProject (get-entity)
CREATE FUNCTION usp_getlegacyproject(
    p_legacyprojectid int DEFAULT NULL)
RETURNS TABLE (actualfinishdate date, admincchreportname varchar, cchclientid varchar, cchclientsubid varchar, cchprojectcomplexity varchar, coordinatorcchreportname varchar, fileholdercchreportname varchar, frontloaddate date, frontloadercchreportname varchar, isnotcomplete boolean, legacyprojectid int, midays int, mireceiveddate date, misenttoclientdate date, misenttotcdate date, officename varchar, preparercchreportname varchar, projectid int, projectname varchar, projectoffice varchar, projectstatus varchar, reviewercchreportname varchar, signercchreportname varchar, taxcontactcchreportname varchar, clientid int, legacyprojectfullname varchar, salespersoncchreportname varchar, endpointtext varchar, adminuserdisplayname varchar, coordinatoruserdisplayname varchar, fileholderuserdisplayname varchar, prepareruserdisplayname varchar, projectcomplexityname varchar, revieweruserdisplayname varchar, salespersonuserdisplayname varchar, signeruserdisplayname varchar, taxcontactuserdisplayname varchar, taxyeartext varchar, frontloaderuserdisplayname varchar, clientname varchar, projecttypecode varchar, projectcomplexityid int, projecttypeid int, taxyearfrom int, taxyearto int, cannotbeconverted boolean, hasproject boolean, cchprojectid varchar, isconvertible boolean, isnotconvertible boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.actualfinishdate::date AS actualfinishdate,
           t.admincchreportname::varchar AS admincchreportname,
           t.cchclientid::varchar AS cchclientid,
           t.cchclientsubid::varchar AS cchclientsubid,
           t.cchprojectcomplexity::varchar AS cchprojectcomplexity,
           t.coordinatorcchreportname::varchar AS coordinatorcchreportname,
           t.fileholdercchreportname::varchar AS fileholdercchreportname,
           t.frontloaddate::date AS frontloaddate,
           t.frontloadercchreportname::varchar AS frontloadercchreportname,
           COALESCE(t.isnotcomplete, false) AS isnotcomplete,
           t.legacyprojectid::int AS legacyprojectid,
           t.midays::int AS midays,
           t.mireceiveddate::date AS mireceiveddate,
           t.misenttoclientdate::date AS misenttoclientdate,
           t.misenttotcdate::date AS misenttotcdate,
           t.officename::varchar AS officename,
           t.preparercchreportname::varchar AS preparercchreportname,
           t.projectid::int AS projectid,
           t.projectname::varchar AS projectname,
           t.projectoffice::varchar AS projectoffice,
           t.projectstatus::varchar AS projectstatus,
           t.reviewercchreportname::varchar AS reviewercchreportname,
           t.signercchreportname::varchar AS signercchreportname,
           t.taxcontactcchreportname::varchar AS taxcontactcchreportname,
           t.clientid::int AS clientid,
           t.legacyprojectfullname::varchar AS legacyprojectfullname,
           t.salespersoncchreportname::varchar AS salespersoncchreportname,
           t.endpointtext::varchar AS endpointtext,
           t.adminuserdisplayname::varchar AS adminuserdisplayname,
           t.coordinatoruserdisplayname::varchar AS coordinatoruserdisplayname,
           t.fileholderuserdisplayname::varchar AS fileholderuserdisplayname,
           t.prepareruserdisplayname::varchar AS prepareruserdisplayname,
           t.projectcomplexityname::varchar AS projectcomplexityname,
           t.revieweruserdisplayname::varchar AS revieweruserdisplayname,
           t.salespersonuserdisplayname::varchar AS salespersonuserdisplayname,
           t.signeruserdisplayname::varchar AS signeruserdisplayname,
           t.taxcontactuserdisplayname::varchar AS taxcontactuserdisplayname,
           t.taxyeartext::varchar AS taxyeartext,
           t.frontloaderuserdisplayname::varchar AS frontloaderuserdisplayname,
           t.clientname::varchar AS clientname,
           t.projecttypecode::varchar AS projecttypecode,
           t.projectcomplexityid::int AS projectcomplexityid,
           t.projecttypeid::int AS projecttypeid,
           t.taxyearfrom::int AS taxyearfrom,
           t.taxyearto::int AS taxyearto,
           COALESCE(t.cannotbeconverted, false) AS cannotbeconverted,
           COALESCE(t.hasproject, false) AS hasproject,
           t.cchprojectid::varchar AS cchprojectid,
           COALESCE(t.isconvertible, false) AS isconvertible,
           COALESCE(t.isnotconvertible, false) AS isnotconvertible
    FROM legacyproject t
    WHERE (p_legacyprojectid IS NULL OR t.legacyprojectid = p_legacyprojectid)
    ORDER BY t.legacyprojectid
$$;

-- usp_GetLegacyProject_List (get-list)
CREATE FUNCTION usp_getlegacyproject_list(
    p_adminuid int DEFAULT NULL,
    p_fileholderuid int DEFAULT NULL,
    p_projectcomplexityid int DEFAULT NULL,
    p_projecttypeid int DEFAULT NULL,
    p_taxcontactuid int DEFAULT NULL,
    p_filtertaxyear int DEFAULT NULL,
    p_clientid int DEFAULT NULL,
    p_officeid int DEFAULT NULL,
    p_legacyprojectstatusid int DEFAULT NULL,
    p_isconvertible boolean DEFAULT NULL,
    p_teammemberuid int DEFAULT NULL)
RETURNS TABLE (adminuid int, fileholderuid int, isnotcomplete boolean, legacyprojectid int, officename varchar, projectcomplexityid int, projectname varchar, projectstatus varchar, projecttypeid int, taxcontactuid int, filtertaxyear int, clientid int, officeid int, endpointtext varchar, adminuserdisplayname varchar, clientref varchar, fileholderuserdisplayname varchar, projectcomplexityname varchar, taxcontactuserdisplayname varchar, taxyeartext varchar, clientname varchar, projecttypecode varchar, frontloaderuserdisplayname varchar, prepareruserdisplayname varchar, revieweruserdisplayname varchar, signeruserdisplayname varchar, legacyprojectstatusid int, hasproject boolean, projectid int, isconvertible boolean, teammemberuid int, taxauthorityname varchar)
LANGUAGE sql STABLE AS $$
    SELECT j1.adminuid::int AS adminuid,
           ((SELECT p.assignedtouid FROM project p WHERE p.projectid = t.projectid))::int AS fileholderuid,
           COALESCE(t.isnotcomplete, false) AS isnotcomplete,
           t.legacyprojectid::int AS legacyprojectid,
           t.officename::varchar AS officename,
           t.projectcomplexityid::int AS projectcomplexityid,
           t.projectname::varchar AS projectname,
           t.projectstatus::varchar AS projectstatus,
           t.projecttypeid::int AS projecttypeid,
           j1.taxcontactuid::int AS taxcontactuid,
           (COALESCE(p_filtertaxyear, t.taxyearfrom))::int AS filtertaxyear,
           t.clientid::int AS clientid,
           j1.officeid::int AS officeid,
           t.endpointtext::varchar AS endpointtext,
           t.adminuserdisplayname::varchar AS adminuserdisplayname,
           j1.clientref::varchar AS clientref,
           t.fileholderuserdisplayname::varchar AS fileholderuserdisplayname,
           t.projectcomplexityname::varchar AS projectcomplexityname,
           t.taxcontactuserdisplayname::varchar AS taxcontactuserdisplayname,
           t.taxyeartext::varchar AS taxyeartext,
           t.clientname::varchar AS clientname,
           t.projecttypecode::varchar AS projecttypecode,
           t.frontloaderuserdisplayname::varchar AS frontloaderuserdisplayname,
           t.prepareruserdisplayname::varchar AS prepareruserdisplayname,
           t.revieweruserdisplayname::varchar AS revieweruserdisplayname,
           t.signeruserdisplayname::varchar AS signeruserdisplayname,
           ((SELECT s.legacyprojectstatusid FROM legacyprojectstatus s WHERE s.projectstatusname = t.projectstatus))::int AS legacyprojectstatusid,
           COALESCE(t.hasproject, false) AS hasproject,
           t.projectid::int AS projectid,
           COALESCE(t.isconvertible, false) AS isconvertible,
           j2.teammemberuid::int AS teammemberuid,
           ((SELECT a.taxauthorityname FROM projecttype pt JOIN taxauthority a ON a.taxauthorityid = pt.taxauthorityid WHERE pt.projecttypeid = t.projecttypeid))::varchar AS taxauthorityname
    FROM legacyproject t
    LEFT JOIN client j1 ON j1.clientid = t.clientid
    LEFT JOIN project j2 ON j2.projectid = t.projectid
    WHERE (p_projectcomplexityid IS NULL OR t.projectcomplexityid = p_projectcomplexityid)
      AND (p_projecttypeid IS NULL OR t.projecttypeid = p_projecttypeid)
      AND (p_clientid IS NULL OR t.clientid = p_clientid)
      AND (p_adminuid IS NULL OR j1.adminuid = p_adminuid)
      AND (p_fileholderuid IS NULL OR j2.assignedtouid = p_fileholderuid)
      AND (p_taxcontactuid IS NULL OR j1.taxcontactuid = p_taxcontactuid)
      AND (p_officeid IS NULL OR j1.officeid = p_officeid)
      AND (p_filtertaxyear IS NULL OR p_filtertaxyear BETWEEN t.taxyearfrom AND COALESCE(t.taxyearto, t.taxyearfrom))
      AND (p_legacyprojectstatusid IS NULL OR EXISTS (SELECT FROM legacyprojectstatus s WHERE s.legacyprojectstatusid = p_legacyprojectstatusid AND s.projectstatusname = t.projectstatus))
      AND (p_isconvertible IS NOT TRUE OR t.isconvertible)
      AND (p_teammemberuid IS NULL OR j2.teammemberuid = p_teammemberuid)
    ORDER BY t.legacyprojectid
$$;

-- usp_GetOffice_List (get-list)
CREATE FUNCTION usp_getoffice_list(
    p_iscchtaxreturnimport boolean DEFAULT NULL)
RETURNS TABLE (cchofficename varchar, currencycode varchar, emailremoteserverusername varchar, iscchtaxreturnimport boolean, officeid int, officename varchar, servicelinename varchar, workflowtypename varchar)
LANGUAGE sql STABLE AS $$
    -- an office takes part in the CCH tax return import when it has a CCH office name
    SELECT t.cchofficename::varchar AS cchofficename,
           j1.currencycode::varchar AS currencycode,
           rs.username::varchar AS emailremoteserverusername,
           (t.cchofficename IS NOT NULL) AS iscchtaxreturnimport,
           t.officeid::int AS officeid,
           t.officename::varchar AS officename,
           sl.servicelinename::varchar AS servicelinename,
           w.workflowtypename::varchar AS workflowtypename
    FROM office t
    LEFT JOIN currency j1 ON j1.currencyid = t.currencyid
    LEFT JOIN remoteserver rs ON rs.remoteserverid = t.emailremoteserverid
    LEFT JOIN serviceline sl ON sl.servicelineid = t.servicelineid
    LEFT JOIN workflowtype w ON w.workflowtypeid = t.workflowtypeid
    WHERE (p_iscchtaxreturnimport IS NOT TRUE OR t.cchofficename IS NOT NULL)
    ORDER BY t.officeid
$$;

-- usp_GetOffice_SimpleList (get-list)
CREATE FUNCTION usp_getoffice_simplelist(
    p_servicelineid int DEFAULT NULL)
RETURNS TABLE (officeid int, officename varchar, servicelineid int)
LANGUAGE sql STABLE AS $$
    SELECT t.officeid::int AS officeid,
           t.officename::varchar AS officename,
           t.servicelineid::int AS servicelineid
    FROM office t
    WHERE (p_servicelineid IS NULL OR t.servicelineid = p_servicelineid)
    ORDER BY t.officename, t.officeid
$$;

-- usp_GetProject (get-entity)
CREATE FUNCTION usp_getproject(
    p_projectid int DEFAULT NULL)
RETURNS TABLE (cchformid int, filingmethodid int, formqty int, originalduedate date, parentprojectid int, projectcomplexityid int, projectid int, projectname varchar, projecttypeid int, taxyearfrom int, taxyearto int, clientid int, filingmethodname varchar, officename varchar, projectcomplexityname varchar, taxauthorityname varchar, taxyeartext varchar, workflowtypename varchar, currentcountryname varchar, projectfullname varchar, clientname varchar, projecttypefullname varchar, assignedtoteamrolename varchar, assignedtoworkflowstatusname varchar, projectcomplexitynotes varchar, hasparentproject boolean, inhousedays numeric, inhousekpidays int, inhousekpistatusname varchar, rolekpidays int, rolekpistatusname varchar, teamroledays numeric, kpideliverydate date, clientextensiontypecount int, rolekpitrafficlightid int, trafficlightid int, hasrelatedproject boolean, relatedprojectcount int, inhousekpitrafficlightid int, projectstatusname varchar, projectactioncount int, assignedtouid int, assignedtoteamroleid int, compositeduedate date, isurgent boolean, notes varchar, compositetaxyearto int, hastaxreturn boolean, parentprojectshortname varchar, clientref varchar, legacyprojectid int, isnotcomplete boolean, iscomplete boolean, haslegacyproject boolean, childprojectcount int, haschildproject boolean, relatedlegacyprojectcount int, hasrelatedlegacyproject boolean, projectqualitycount int, projectandaffliationfullname varchar)
LANGUAGE sql STABLE AS $$
    SELECT v.cchformid::int AS cchformid,
           v.filingmethodid::int AS filingmethodid,
           v.formqty::int AS formqty,
           v.originalduedate::date AS originalduedate,
           v.parentprojectid::int AS parentprojectid,
           v.projectcomplexityid::int AS projectcomplexityid,
           v.projectid::int AS projectid,
           v.projectname::varchar AS projectname,
           v.projecttypeid::int AS projecttypeid,
           v.taxyearfrom::int AS taxyearfrom,
           v.taxyearto::int AS taxyearto,
           v.clientid::int AS clientid,
           v.filingmethodname::varchar AS filingmethodname,
           v.officename::varchar AS officename,
           v.projectcomplexityname::varchar AS projectcomplexityname,
           v.taxauthorityname::varchar AS taxauthorityname,
           v.taxyeartext::varchar AS taxyeartext,
           v.workflowtypename::varchar AS workflowtypename,
           v.currentcountryname::varchar AS currentcountryname,
           v.projectfullname::varchar AS projectfullname,
           v.clientname::varchar AS clientname,
           v.projecttypefullname::varchar AS projecttypefullname,
           v.assignedtoteamrolename::varchar AS assignedtoteamrolename,
           v.assignedtoworkflowstatusname::varchar AS assignedtoworkflowstatusname,
           v.projectcomplexitynotes::varchar AS projectcomplexitynotes,
           v.hasparentproject::boolean AS hasparentproject,
           v.inhousedays::numeric AS inhousedays,
           v.inhousekpidays::int AS inhousekpidays,
           (ki.kpistatusname)::varchar AS inhousekpistatusname,
           v.rolekpidays::int AS rolekpidays,
           (kr.kpistatusname)::varchar AS rolekpistatusname,
           v.teamroledays::numeric AS teamroledays,
           v.kpideliverydate::date AS kpideliverydate,
           v.clientextensiontypecount::int AS clientextensiontypecount,
           (CASE v.rolekpistatusid WHEN 4 THEN 3 WHEN 2 THEN 1 END)::int AS rolekpitrafficlightid,
           (CASE WHEN v.iscomplete THEN 4 WHEN v.inhousekpistatusid = 4 OR v.rolekpistatusid = 4 THEN 3 WHEN v.inhousekpistatusid = 3 THEN 2 ELSE 1 END)::int AS trafficlightid,
           (v.relatedprojectcount > 0)::boolean AS hasrelatedproject,
           v.relatedprojectcount::int AS relatedprojectcount,
           (CASE v.inhousekpistatusid WHEN 4 THEN 3 WHEN 3 THEN 2 WHEN 2 THEN 1 END)::int AS inhousekpitrafficlightid,
           (ps.projectstatusname)::varchar AS projectstatusname,
           v.projectactioncount::int AS projectactioncount,
           v.assignedtouid::int AS assignedtouid,
           v.assignedtoteamroleid::int AS assignedtoteamroleid,
           v.compositeduedate::date AS compositeduedate,
           v.isurgent::boolean AS isurgent,
           v.notes::varchar AS notes,
           v.compositetaxyearto::int AS compositetaxyearto,
           v.hastaxreturn::boolean AS hastaxreturn,
           v.parentprojectshortname::varchar AS parentprojectshortname,
           v.clientref::varchar AS clientref,
           v.legacyprojectid::int AS legacyprojectid,
           v.isnotcomplete::boolean AS isnotcomplete,
           v.iscomplete::boolean AS iscomplete,
           v.haslegacyproject::boolean AS haslegacyproject,
           v.childprojectcount::int AS childprojectcount,
           (v.childprojectcount > 0)::boolean AS haschildproject,
           v.relatedlegacyprojectcount::int AS relatedlegacyprojectcount,
           (v.relatedlegacyprojectcount > 0)::boolean AS hasrelatedlegacyproject,
           v.projectqualitycount::int AS projectqualitycount,
           (concat_ws(' - ', v.projectfullname, v.affiliationname))::varchar AS projectandaffliationfullname
    FROM telrarel_project v
    LEFT JOIN kpistatus ki ON ki.kpistatusid = v.inhousekpistatusid
    LEFT JOIN kpistatus kr ON kr.kpistatusid = v.rolekpistatusid
    LEFT JOIN projectstatus ps ON ps.projectstatusid = v.projectstatusid
    WHERE (p_projectid IS NULL OR v.projectid = p_projectid)
    ORDER BY v.projectid
$$;

-- usp_GetProject_AtRiskList (get-list)
CREATE FUNCTION usp_getproject_atrisklist(
    p_assignedtouid int DEFAULT NULL,
    p_clientid int DEFAULT NULL,
    p_projecttypeid int DEFAULT NULL,
    p_taxauthorityid int DEFAULT NULL)
RETURNS TABLE (assignedtouserdisplayname varchar, assignedtoworkflowstatusname varchar, atrisktext varchar, inhousedays numeric, inhousekpistatusname varchar, nextworkingdate date, projectname varchar, rolekpistatusname varchar, teamroledays numeric, projectid int, clientname varchar, projecttypecode varchar, taxauthorityname varchar, taxyeartext varchar, trafficlightid int, projectstatusname varchar, assignedtouid int, clientid int, projecttypeid int, taxauthorityid int, parentprojectshortname varchar)
LANGUAGE sql STABLE AS $$
    SELECT v.assignedtouserdisplayname::varchar AS assignedtouserdisplayname,
           v.assignedtoworkflowstatusname::varchar AS assignedtoworkflowstatusname,
           (CASE WHEN v.inhousekpistatusid = 4 THEN 'In house KPI exceeded' WHEN v.rolekpistatusid = 4 THEN 'Team role KPI exceeded' WHEN v.inhousekpistatusid = 3 THEN 'In house KPI at risk' END)::varchar AS atrisktext,
           v.inhousedays::numeric AS inhousedays,
           (ki.kpistatusname)::varchar AS inhousekpistatusname,
           v.nextworkingdate::date AS nextworkingdate,
           v.projectname::varchar AS projectname,
           (kr.kpistatusname)::varchar AS rolekpistatusname,
           v.teamroledays::numeric AS teamroledays,
           v.projectid::int AS projectid,
           v.clientname::varchar AS clientname,
           v.projecttypecode::varchar AS projecttypecode,
           v.taxauthorityname::varchar AS taxauthorityname,
           v.taxyeartext::varchar AS taxyeartext,
           (CASE WHEN v.iscomplete THEN 4 WHEN v.inhousekpistatusid = 4 OR v.rolekpistatusid = 4 THEN 3 WHEN v.inhousekpistatusid = 3 THEN 2 ELSE 1 END)::int AS trafficlightid,
           (ps.projectstatusname)::varchar AS projectstatusname,
           v.assignedtouid::int AS assignedtouid,
           v.clientid::int AS clientid,
           v.projecttypeid::int AS projecttypeid,
           v.taxauthorityid::int AS taxauthorityid,
           v.parentprojectshortname::varchar AS parentprojectshortname
    FROM telrarel_project v
    LEFT JOIN kpistatus ki ON ki.kpistatusid = v.inhousekpistatusid
    LEFT JOIN kpistatus kr ON kr.kpistatusid = v.rolekpistatusid
    LEFT JOIN projectstatus ps ON ps.projectstatusid = v.projectstatusid
    WHERE NOT v.iscomplete AND (v.inhousekpistatusid IN (3, 4) OR v.rolekpistatusid = 4)
      AND (p_assignedtouid IS NULL OR v.assignedtouid = p_assignedtouid)
      AND (p_clientid IS NULL OR v.clientid = p_clientid)
      AND (p_projecttypeid IS NULL OR v.projecttypeid = p_projecttypeid)
      AND (p_taxauthorityid IS NULL OR v.taxauthorityid = p_taxauthorityid)
    ORDER BY v.projectid
$$;

-- usp_GetProject_ChildList (get-list)
CREATE FUNCTION usp_getproject_childlist(
    p_parentprojectid int DEFAULT NULL)
RETURNS TABLE (assignedtouserdisplayname varchar, assignedtoworkflowstatusname varchar, parentprojectid int, projectid int, projectname varchar, projectstatusname varchar, projecttypecode varchar, taxyeartext varchar, trafficlightid int)
LANGUAGE sql STABLE AS $$
    SELECT v.assignedtouserdisplayname::varchar AS assignedtouserdisplayname,
           v.assignedtoworkflowstatusname::varchar AS assignedtoworkflowstatusname,
           v.parentprojectid::int AS parentprojectid,
           v.projectid::int AS projectid,
           v.projectname::varchar AS projectname,
           (ps.projectstatusname)::varchar AS projectstatusname,
           v.projecttypecode::varchar AS projecttypecode,
           v.taxyeartext::varchar AS taxyeartext,
           (CASE WHEN v.iscomplete THEN 4 WHEN v.inhousekpistatusid = 4 OR v.rolekpistatusid = 4 THEN 3 WHEN v.inhousekpistatusid = 3 THEN 2 ELSE 1 END)::int AS trafficlightid
    FROM telrarel_project v
    LEFT JOIN kpistatus ki ON ki.kpistatusid = v.inhousekpistatusid
    LEFT JOIN kpistatus kr ON kr.kpistatusid = v.rolekpistatusid
    LEFT JOIN projectstatus ps ON ps.projectstatusid = v.projectstatusid
    WHERE (p_parentprojectid IS NULL OR v.parentprojectid = p_parentprojectid)
    ORDER BY v.projectid
$$;

-- usp_GetProject_CurrentSimpleList (get-list)
CREATE FUNCTION usp_getproject_currentsimplelist(
    p_clientid int DEFAULT NULL)
RETURNS TABLE (clientid int, projectfullname varchar, projectid int)
LANGUAGE sql STABLE AS $$
    SELECT v.clientid::int AS clientid,
           v.projectfullname::varchar AS projectfullname,
           v.projectid::int AS projectid
    FROM telrarel_project v
    LEFT JOIN kpistatus ki ON ki.kpistatusid = v.inhousekpistatusid
    LEFT JOIN kpistatus kr ON kr.kpistatusid = v.rolekpistatusid
    LEFT JOIN projectstatus ps ON ps.projectstatusid = v.projectstatusid
    WHERE NOT v.iscomplete AND (p_clientid IS NULL OR v.clientid = p_clientid)
    ORDER BY v.projectid
$$;

-- usp_GetProject_FileholderList (get-list)
CREATE FUNCTION usp_getproject_fileholderlist(
    p_assignedtouid int DEFAULT NULL,
    p_clientid int DEFAULT NULL,
    p_filterworkflowstatusid int DEFAULT NULL,
    p_projectstatusid int DEFAULT NULL,
    p_projecttypeid int DEFAULT NULL,
    p_taxauthorityid int DEFAULT NULL)
RETURNS TABLE (assignedtouid int, assignedtoworkflowstatusname varchar, childprojectcount int, clientid int, clientname varchar, clientref varchar, compositeduedate date, filterworkflowstatusid int, formqty int, haslegacyproject boolean, isurgent boolean, legacyprojectid int, officename varchar, projectcomplexityname varchar, projectid int, projectstatusid int, projectstatusname varchar, projecttypecode varchar, projecttypeid int, taxauthorityid int, taxyeartext varchar, trafficlightid int, projectname varchar, teamroledays numeric)
LANGUAGE sql STABLE AS $$
    SELECT v.assignedtouid::int AS assignedtouid,
           v.assignedtoworkflowstatusname::varchar AS assignedtoworkflowstatusname,
           v.childprojectcount::int AS childprojectcount,
           v.clientid::int AS clientid,
           v.clientname::varchar AS clientname,
           v.clientref::varchar AS clientref,
           v.compositeduedate::date AS compositeduedate,
           (v.assignedtoworkflowstatusid)::int AS filterworkflowstatusid,
           v.formqty::int AS formqty,
           v.haslegacyproject::boolean AS haslegacyproject,
           v.isurgent::boolean AS isurgent,
           v.legacyprojectid::int AS legacyprojectid,
           v.officename::varchar AS officename,
           v.projectcomplexityname::varchar AS projectcomplexityname,
           v.projectid::int AS projectid,
           v.projectstatusid::int AS projectstatusid,
           (ps.projectstatusname)::varchar AS projectstatusname,
           v.projecttypecode::varchar AS projecttypecode,
           v.projecttypeid::int AS projecttypeid,
           v.taxauthorityid::int AS taxauthorityid,
           v.taxyeartext::varchar AS taxyeartext,
           (CASE WHEN v.iscomplete THEN 4 WHEN v.inhousekpistatusid = 4 OR v.rolekpistatusid = 4 THEN 3 WHEN v.inhousekpistatusid = 3 THEN 2 ELSE 1 END)::int AS trafficlightid,
           v.projectname::varchar AS projectname,
           v.teamroledays::numeric AS teamroledays
    FROM telrarel_project v
    LEFT JOIN kpistatus ki ON ki.kpistatusid = v.inhousekpistatusid
    LEFT JOIN kpistatus kr ON kr.kpistatusid = v.rolekpistatusid
    LEFT JOIN projectstatus ps ON ps.projectstatusid = v.projectstatusid
    WHERE (p_assignedtouid IS NULL OR v.assignedtouid = p_assignedtouid)
      AND (p_clientid IS NULL OR v.clientid = p_clientid)
      AND (p_filterworkflowstatusid IS NULL OR (p_filterworkflowstatusid = -2 AND NOT v.iscomplete)
           OR (p_filterworkflowstatusid = -1 AND v.isworkable AND NOT v.iscomplete) OR v.assignedtoworkflowstatusid = p_filterworkflowstatusid)
      AND (p_projectstatusid IS NULL OR v.projectstatusid = p_projectstatusid)
      AND (p_projecttypeid IS NULL OR v.projecttypeid = p_projecttypeid)
      AND (p_taxauthorityid IS NULL OR v.taxauthorityid = p_taxauthorityid)
    ORDER BY v.projectid
$$;

-- usp_GetProject_List (get-list)
CREATE FUNCTION usp_getproject_list(
    p_assignedtouid int DEFAULT NULL,
    p_clientid int DEFAULT NULL,
    p_filtertaxyear int DEFAULT NULL,
    p_officeid int DEFAULT NULL,
    p_projectcomplexityid int DEFAULT NULL,
    p_projecttypeid int DEFAULT NULL,
    p_taxauthorityid int DEFAULT NULL,
    p_adminuid int DEFAULT NULL,
    p_taxcontactuid int DEFAULT NULL,
    p_filterworkflowstatusid int DEFAULT NULL,
    p_projectstatusid int DEFAULT NULL,
    p_hasnoparentproject boolean DEFAULT NULL,
    p_teammemberuid int DEFAULT NULL,
    p_completeddatefrom date DEFAULT NULL,
    p_completeddateto date DEFAULT NULL)
RETURNS TABLE (assignedtouid int, clientid int, filtertaxyear int, formqty int, officeid int, officename varchar, projectcomplexityid int, projectcomplexityname varchar, projectid int, projectname varchar, projecttypeid int, taxauthorityid int, taxauthorityname varchar, taxyeartext varchar, workflowtypename varchar, clientname varchar, assignedtoworkflowstatusname varchar, assignedtouserdisplayname varchar, inhousekpistatusname varchar, rolekpistatusname varchar, trafficlightid int, adminuid int, adminuserdisplayname varchar, taxcontactuid int, taxcontactuserdisplayname varchar, filterworkflowstatusid int, projectstatusid int, projectstatusname varchar, compositeduedate date, isurgent boolean, projecttypecode varchar, clientref varchar, hasnoparentproject boolean, inhousedays numeric, teamroledays numeric, frontloaderuserdisplayname varchar, prepareruserdisplayname varchar, revieweruserdisplayname varchar, signeruserdisplayname varchar, haslegacyproject boolean, legacyprojectid int, childprojectcount int, parentprojectfullname varchar, teammemberuid int, completeddate date, clientemailaddress varchar, salespersonuserdisplayname varchar)
LANGUAGE sql STABLE AS $$
    SELECT v.assignedtouid::int AS assignedtouid,
           v.clientid::int AS clientid,
           (COALESCE(p_filtertaxyear, v.taxyearfrom))::int AS filtertaxyear,
           v.formqty::int AS formqty,
           v.officeid::int AS officeid,
           v.officename::varchar AS officename,
           v.projectcomplexityid::int AS projectcomplexityid,
           v.projectcomplexityname::varchar AS projectcomplexityname,
           v.projectid::int AS projectid,
           v.projectname::varchar AS projectname,
           v.projecttypeid::int AS projecttypeid,
           v.taxauthorityid::int AS taxauthorityid,
           v.taxauthorityname::varchar AS taxauthorityname,
           v.taxyeartext::varchar AS taxyeartext,
           v.workflowtypename::varchar AS workflowtypename,
           v.clientname::varchar AS clientname,
           v.assignedtoworkflowstatusname::varchar AS assignedtoworkflowstatusname,
           v.assignedtouserdisplayname::varchar AS assignedtouserdisplayname,
           (ki.kpistatusname)::varchar AS inhousekpistatusname,
           (kr.kpistatusname)::varchar AS rolekpistatusname,
           (CASE WHEN v.iscomplete THEN 4 WHEN v.inhousekpistatusid = 4 OR v.rolekpistatusid = 4 THEN 3 WHEN v.inhousekpistatusid = 3 THEN 2 ELSE 1 END)::int AS trafficlightid,
           v.adminuid::int AS adminuid,
           v.adminuserdisplayname::varchar AS adminuserdisplayname,
           v.taxcontactuid::int AS taxcontactuid,
           v.taxcontactuserdisplayname::varchar AS taxcontactuserdisplayname,
           (v.assignedtoworkflowstatusid)::int AS filterworkflowstatusid,
           v.projectstatusid::int AS projectstatusid,
           (ps.projectstatusname)::varchar AS projectstatusname,
           v.compositeduedate::date AS compositeduedate,
           v.isurgent::boolean AS isurgent,
           v.projecttypecode::varchar AS projecttypecode,
           v.clientref::varchar AS clientref,
           (v.parentprojectid IS NULL)::boolean AS hasnoparentproject,
           v.inhousedays::numeric AS inhousedays,
           v.teamroledays::numeric AS teamroledays,
           v.frontloaderuserdisplayname::varchar AS frontloaderuserdisplayname,
           v.prepareruserdisplayname::varchar AS prepareruserdisplayname,
           v.revieweruserdisplayname::varchar AS revieweruserdisplayname,
           v.signeruserdisplayname::varchar AS signeruserdisplayname,
           v.haslegacyproject::boolean AS haslegacyproject,
           v.legacyprojectid::int AS legacyprojectid,
           v.childprojectcount::int AS childprojectcount,
           v.parentprojectfullname::varchar AS parentprojectfullname,
           v.teammemberuid::int AS teammemberuid,
           v.completeddate::date AS completeddate,
           v.clientemailaddress::varchar AS clientemailaddress,
           v.salespersonuserdisplayname::varchar AS salespersonuserdisplayname
    FROM telrarel_project v
    LEFT JOIN kpistatus ki ON ki.kpistatusid = v.inhousekpistatusid
    LEFT JOIN kpistatus kr ON kr.kpistatusid = v.rolekpistatusid
    LEFT JOIN projectstatus ps ON ps.projectstatusid = v.projectstatusid
    WHERE (p_assignedtouid IS NULL OR v.assignedtouid = p_assignedtouid)
      AND (p_clientid IS NULL OR v.clientid = p_clientid)
      AND (p_filtertaxyear IS NULL OR p_filtertaxyear BETWEEN v.taxyearfrom AND v.compositetaxyearto)
      AND (p_officeid IS NULL OR v.officeid = p_officeid)
      AND (p_projectcomplexityid IS NULL OR v.projectcomplexityid = p_projectcomplexityid)
      AND (p_projecttypeid IS NULL OR v.projecttypeid = p_projecttypeid)
      AND (p_taxauthorityid IS NULL OR v.taxauthorityid = p_taxauthorityid)
      AND (p_adminuid IS NULL OR v.adminuid = p_adminuid)
      AND (p_taxcontactuid IS NULL OR v.taxcontactuid = p_taxcontactuid)
      AND (p_filterworkflowstatusid IS NULL OR (p_filterworkflowstatusid = -2 AND NOT v.iscomplete)
           OR (p_filterworkflowstatusid = -1 AND v.isworkable AND NOT v.iscomplete) OR v.assignedtoworkflowstatusid = p_filterworkflowstatusid)
      AND (p_projectstatusid IS NULL OR v.projectstatusid = p_projectstatusid)
      AND (p_hasnoparentproject IS NOT TRUE OR v.parentprojectid IS NULL)
      AND (p_teammemberuid IS NULL OR v.teammemberuid = p_teammemberuid)
      AND (p_completeddatefrom IS NULL OR v.completeddate >= p_completeddatefrom)
      AND (p_completeddateto IS NULL OR v.completeddate <= p_completeddateto)
    ORDER BY v.projectid
$$;

-- usp_GetProject_RelatedList (get-list)
CREATE FUNCTION usp_getproject_relatedlist(
    p_clientid int DEFAULT NULL,
    p_filterprojectid int DEFAULT NULL)
RETURNS TABLE (clientid int, projectid int, projectname varchar, taxauthorityname varchar, taxyeartext varchar, trafficlightid int, filterprojectid int, assignedtouserdisplayname varchar, assignedtoworkflowstatusname varchar, projectstatusname varchar, childprojectcount int, projecttypecode varchar, parentprojectfullname varchar, completeddate date, frontloaderuserdisplayname varchar, prepareruserdisplayname varchar, revieweruserdisplayname varchar, signeruserdisplayname varchar)
LANGUAGE sql STABLE AS $$
    SELECT v.clientid::int AS clientid,
           v.projectid::int AS projectid,
           v.projectname::varchar AS projectname,
           v.taxauthorityname::varchar AS taxauthorityname,
           v.taxyeartext::varchar AS taxyeartext,
           (CASE WHEN v.iscomplete THEN 4 WHEN v.inhousekpistatusid = 4 OR v.rolekpistatusid = 4 THEN 3 WHEN v.inhousekpistatusid = 3 THEN 2 ELSE 1 END)::int AS trafficlightid,
           (p_filterprojectid)::int AS filterprojectid,
           v.assignedtouserdisplayname::varchar AS assignedtouserdisplayname,
           v.assignedtoworkflowstatusname::varchar AS assignedtoworkflowstatusname,
           (ps.projectstatusname)::varchar AS projectstatusname,
           v.childprojectcount::int AS childprojectcount,
           v.projecttypecode::varchar AS projecttypecode,
           v.parentprojectfullname::varchar AS parentprojectfullname,
           v.completeddate::date AS completeddate,
           v.frontloaderuserdisplayname::varchar AS frontloaderuserdisplayname,
           v.prepareruserdisplayname::varchar AS prepareruserdisplayname,
           v.revieweruserdisplayname::varchar AS revieweruserdisplayname,
           v.signeruserdisplayname::varchar AS signeruserdisplayname
    FROM telrarel_project v
    LEFT JOIN kpistatus ki ON ki.kpistatusid = v.inhousekpistatusid
    LEFT JOIN kpistatus kr ON kr.kpistatusid = v.rolekpistatusid
    LEFT JOIN projectstatus ps ON ps.projectstatusid = v.projectstatusid
    WHERE (p_clientid IS NULL OR v.clientid = p_clientid)
      AND (p_filterprojectid IS NULL OR (v.projectid <> p_filterprojectid
           AND v.clientid = (SELECT f.clientid FROM project f WHERE f.projectid = p_filterprojectid)))
    ORDER BY v.projectid
$$;

-- usp_GetProject_SimpleList (get-list)
CREATE FUNCTION usp_getproject_simplelist(
    p_projectid int DEFAULT NULL,
    p_clientid int DEFAULT NULL,
    p_hasnoparentproject boolean DEFAULT NULL,
    p_isactive boolean DEFAULT NULL)
RETURNS TABLE (projectid int, projectfullname varchar, assignedtoworkflowstatusid int, workflowtypeid int, projectcomplexityid int, clientid int, hasnoparentproject boolean, isactive boolean, frontloaderuid int, projectcomplexityname varchar)
LANGUAGE sql STABLE AS $$
    SELECT v.projectid::int AS projectid,
           v.projectfullname::varchar AS projectfullname,
           v.assignedtoworkflowstatusid::int AS assignedtoworkflowstatusid,
           v.workflowtypeid::int AS workflowtypeid,
           v.projectcomplexityid::int AS projectcomplexityid,
           v.clientid::int AS clientid,
           (v.parentprojectid IS NULL)::boolean AS hasnoparentproject,
           v.isactive::boolean AS isactive,
           v.frontloaderuid::int AS frontloaderuid,
           v.projectcomplexityname::varchar AS projectcomplexityname
    FROM telrarel_project v
    LEFT JOIN kpistatus ki ON ki.kpistatusid = v.inhousekpistatusid
    LEFT JOIN kpistatus kr ON kr.kpistatusid = v.rolekpistatusid
    LEFT JOIN projectstatus ps ON ps.projectstatusid = v.projectstatusid
    WHERE (p_projectid IS NULL OR v.projectid = p_projectid)
      AND (p_clientid IS NULL OR v.clientid = p_clientid)
      AND (p_hasnoparentproject IS NOT TRUE OR v.parentprojectid IS NULL)
      AND (p_isactive IS NOT TRUE OR v.isactive)
    ORDER BY v.projectid
$$;

-- usp_GetProjectAction (get-entity)
CREATE FUNCTION usp_getprojectaction(
    p_projectactionid int DEFAULT NULL)
RETURNS TABLE (projectactionid int, projectid int, workflowactionid int, workflowstatusid int, workflowstatusname varchar, workflowtypeid int, workflowtypename varchar, assigntoteamroleid int, assigntoteamrolename varchar, assigntouid int, assigntoworkflowstatusname varchar, isoverrideaddedby boolean, isnotcomplete boolean, overrideaddedbyuid int, overrideaddeddatetime timestamp, frontloaderuid int, projectcomplexityname varchar, projectandaffiliationfullname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.projectactionid::int AS projectactionid,
           t.projectid::int AS projectid,
           t.workflowactionid::int AS workflowactionid,
           t.workflowstatusid::int AS workflowstatusid,
           j1.workflowstatusname::varchar AS workflowstatusname,
           t.workflowtypeid::int AS workflowtypeid,
           j2.workflowtypename::varchar AS workflowtypename,
           t.assigntoteamroleid::int AS assigntoteamroleid,
           tr.teamrolename::varchar AS assigntoteamrolename,
           t.assigntouid::int AS assigntouid,
           ts.workflowstatusname::varchar AS assigntoworkflowstatusname,
           COALESCE(t.isoverrideaddedby, false) AS isoverrideaddedby,
           COALESCE(t.isnotcomplete, false) AS isnotcomplete,
           t.overrideaddedbyuid::int AS overrideaddedbyuid,
           t.overrideaddeddatetime::timestamp AS overrideaddeddatetime,
           t.frontloaderuid::int AS frontloaderuid,
           v.projectcomplexityname::varchar AS projectcomplexityname,
           concat_ws(' - ', v.projectfullname, v.affiliationname)::varchar AS projectandaffiliationfullname
    FROM projectaction t
    LEFT JOIN workflowstatus j1 ON j1.workflowstatusid = t.workflowstatusid
    LEFT JOIN workflowtype j2 ON j2.workflowtypeid = t.workflowtypeid
    LEFT JOIN teamrole tr ON tr.teamroleid = t.assigntoteamroleid
    LEFT JOIN workflowaction wa ON wa.workflowactionid = t.workflowactionid
    LEFT JOIN workflowstatus ts ON ts.workflowstatusid = wa.assigntoworkflowstatusid
    LEFT JOIN telrarel_project v ON v.projectid = t.projectid
    WHERE (p_projectactionid IS NULL OR t.projectactionid = p_projectactionid)
    ORDER BY t.projectactionid
$$;

-- usp_GetProjectAction_List (get-list)
CREATE FUNCTION usp_getprojectaction_list(
    p_projectid int DEFAULT NULL)
RETURNS TABLE (addedtext varchar, assigntoteamrolename varchar, assigntouserdisplayname varchar, assigntoworkflowstatusname varchar, durationdays int, isinhouse boolean, projectactionid int, projectid int, workflowactionname varchar, workflowtypename varchar, assigntouid int, inhousedays numeric)
LANGUAGE sql STABLE AS $$
    -- each action lasts until the project's next action (or today); its days count in house when
    -- the status it moved the project to is in house
    SELECT (to_char(COALESCE(t.overrideaddeddatetime, t.addeddatetime), 'DD/MM/YYYY HH24:MI') || COALESCE(' by ' || ub.displayname, ''))::varchar AS addedtext,
           tr.teamrolename::varchar AS assigntoteamrolename,
           j1.displayname::varchar AS assigntouserdisplayname,
           ts.workflowstatusname::varchar AS assigntoworkflowstatusname,
           (COALESCE(lead(COALESCE(t.overrideaddeddatetime, t.addeddatetime)) OVER w, localtimestamp)::date - COALESCE(t.overrideaddeddatetime, t.addeddatetime)::date)::int AS durationdays,
           COALESCE(ts.isinhouse, false) AS isinhouse,
           t.projectactionid::int AS projectactionid,
           t.projectid::int AS projectid,
           j3.workflowactionname::varchar AS workflowactionname,
           j4.workflowtypename::varchar AS workflowtypename,
           t.assigntouid::int AS assigntouid,
           (CASE WHEN ts.isinhouse THEN COALESCE(lead(COALESCE(t.overrideaddeddatetime, t.addeddatetime)) OVER w, localtimestamp)::date - COALESCE(t.overrideaddeddatetime, t.addeddatetime)::date ELSE 0 END)::numeric AS inhousedays
    FROM projectaction t
    LEFT JOIN dbuser j1 ON j1.dbuserid = t.assigntouid
    LEFT JOIN dbuser ub ON ub.dbuserid = CASE WHEN t.isoverrideaddedby THEN t.overrideaddedbyuid ELSE t.addedbyuid END
    LEFT JOIN workflowaction j3 ON j3.workflowactionid = t.workflowactionid
    LEFT JOIN workflowstatus ts ON ts.workflowstatusid = j3.assigntoworkflowstatusid
    LEFT JOIN teamrole tr ON tr.teamroleid = t.assigntoteamroleid
    LEFT JOIN workflowtype j4 ON j4.workflowtypeid = t.workflowtypeid
    WHERE (p_projectid IS NULL OR t.projectid = p_projectid)
    WINDOW w AS (PARTITION BY t.projectid ORDER BY t.projectactionid)
    ORDER BY t.projectactionid
$$;

-- usp_GetProjectComplexity (get-entity)
CREATE FUNCTION usp_getprojectcomplexity(
    p_projectcomplexityid int DEFAULT NULL)
RETURNS TABLE (projectcomplexityid int, projectcomplexityname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.projectcomplexityid::int AS projectcomplexityid,
           t.projectcomplexityname::varchar AS projectcomplexityname
    FROM projectcomplexity t
    WHERE (p_projectcomplexityid IS NULL OR t.projectcomplexityid = p_projectcomplexityid)
    ORDER BY t.projectcomplexityid
$$;

-- usp_GetProjectComplexityValue (get-entity)
CREATE FUNCTION usp_getprojectcomplexityvalue(
    p_projectcomplexitytypeid int DEFAULT NULL)
RETURNS TABLE (maxvalue int, minvalue int, projectcomplexityid int, projectcomplexitytypeid int, projectcomplexityvalueid int)
LANGUAGE sql STABLE AS $$
    SELECT t.maxvalue::int AS maxvalue,
           t.minvalue::int AS minvalue,
           t.projectcomplexityid::int AS projectcomplexityid,
           t.projectcomplexitytypeid::int AS projectcomplexitytypeid,
           t.projectcomplexityvalueid::int AS projectcomplexityvalueid
    FROM projectcomplexityvalue t
    WHERE (p_projectcomplexitytypeid IS NULL OR t.projectcomplexitytypeid = p_projectcomplexitytypeid)
    ORDER BY t.projectcomplexityvalueid
$$;

-- usp_GetProjectPrice (get-entity)
CREATE FUNCTION usp_getprojectprice(
    p_calendaryear int DEFAULT NULL,
    p_currencyid int DEFAULT NULL,
    p_projectcomplexityid int DEFAULT NULL,
    p_projecttypeid int DEFAULT NULL,
    p_hasprice boolean DEFAULT NULL)
RETURNS TABLE (calendaryear int, currencycode varchar, currencyid int, projectcomplexityid int, projectcomplexityname varchar, projectpriceid int, projecttypecode varchar, projecttypeid int, standardprice numeric, hasprice boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.calendaryear::int AS calendaryear,
           j1.currencycode::varchar AS currencycode,
           t.currencyid::int AS currencyid,
           t.projectcomplexityid::int AS projectcomplexityid,
           j2.projectcomplexityname::varchar AS projectcomplexityname,
           t.projectpriceid::int AS projectpriceid,
           j3.projecttypecode::varchar AS projecttypecode,
           t.projecttypeid::int AS projecttypeid,
           t.standardprice::numeric AS standardprice,
           COALESCE(t.standardprice IS NOT NULL, false) AS hasprice
    FROM projectprice t
    LEFT JOIN currency j1 ON j1.currencyid = t.currencyid
    LEFT JOIN projectcomplexity j2 ON j2.projectcomplexityid = t.projectcomplexityid
    LEFT JOIN projecttype j3 ON j3.projecttypeid = t.projecttypeid
    WHERE (p_calendaryear IS NULL OR t.calendaryear = p_calendaryear)
      AND (p_currencyid IS NULL OR t.currencyid = p_currencyid)
      AND (p_projectcomplexityid IS NULL OR t.projectcomplexityid = p_projectcomplexityid)
      AND (p_projecttypeid IS NULL OR t.projecttypeid = p_projecttypeid)
      AND (p_hasprice IS NOT TRUE OR t.standardprice IS NOT NULL)
    ORDER BY t.projectpriceid
$$;

-- usp_GetProjectQuality (get-entity)
CREATE FUNCTION usp_getprojectquality(
    p_projectqualityid int DEFAULT NULL)
RETURNS TABLE (assessmentnotes varchar, commsqualityratingid int, paperqualityratingid int, projectqualityid int, workqualityratingid int, teammemberuserdisplayname varchar, teamrolename varchar, qualityteamrolename varchar, projectfullname varchar, commsqualitydesc varchar, paperqualitydesc varchar, workqualitydesc varchar, isprojectcomplete boolean, cannoteditprojectquality boolean, completeddatetime timestamp, completeduserdisplayname varchar, projectcomplexityname varchar)
LANGUAGE sql STABLE AS $$
    -- the assessed member's work is rated by the next team role (a Frontloader's and a
    -- Preparer's by the Reviewer, a Reviewer's by the Signer), against the descriptions for the
    -- member's role and job title group
    SELECT t.assessmentnotes::varchar AS assessmentnotes,
           t.commsqualityratingid::int AS commsqualityratingid,
           t.paperqualityratingid::int AS paperqualityratingid,
           t.projectqualityid::int AS projectqualityid,
           t.workqualityratingid::int AS workqualityratingid,
           j1.displayname::varchar AS teammemberuserdisplayname,
           j2.teamrolename::varchar AS teamrolename,
           qr.teamrolename::varchar AS qualityteamrolename,
           v.projectfullname::varchar AS projectfullname,
           d.commsqualitydesc::varchar AS commsqualitydesc,
           d.paperqualitydesc::varchar AS paperqualitydesc,
           d.workqualitydesc::varchar AS workqualitydesc,
           COALESCE(t.isprojectcomplete, false) AS isprojectcomplete,
           (t.completeddatetime IS NOT NULL AND t.completeddatetime < localtimestamp - interval '30 days') AS cannoteditprojectquality,
           t.completeddatetime::timestamp AS completeddatetime,
           j3.displayname::varchar AS completeduserdisplayname,
           v.projectcomplexityname::varchar AS projectcomplexityname
    FROM projectquality t
    LEFT JOIN dbuser j1 ON j1.dbuserid = t.teammemberuid
    LEFT JOIN teamrole j2 ON j2.teamroleid = t.teamroleid
    LEFT JOIN teamrole qr ON qr.teamroleid = CASE WHEN t.teamroleid IN (2, 3) THEN 4 WHEN t.teamroleid = 4 THEN 5 END
    LEFT JOIN dbuser j3 ON j3.dbuserid = t.completedbyuid
    LEFT JOIN telrarel_project v ON v.projectid = t.projectid
    LEFT JOIN jobtitle jt ON jt.jobtitleid = j1.jobtitleid
    LEFT JOIN LATERAL (SELECT q.* FROM qualitydesc q WHERE q.teamroleid = t.teamroleid
                       ORDER BY (q.jobtitlegroupid IS NOT DISTINCT FROM jt.jobtitlegroupid) DESC, q.qualitydescid LIMIT 1) d ON true
    WHERE (p_projectqualityid IS NULL OR t.projectqualityid = p_projectqualityid)
    ORDER BY t.projectqualityid
$$;

-- usp_GetProjectType_SimpleList (get-list)
CREATE FUNCTION usp_getprojecttype_simplelist(
    p_isactive boolean DEFAULT NULL,
    p_projecttypeid int DEFAULT NULL,
    p_taxauthorityid int DEFAULT NULL,
    p_hasnoparentproject boolean DEFAULT NULL)
RETURNS TABLE (isactive boolean, projecttypecode varchar, projecttypeid int, taxauthorityid int, hasparentproject boolean, defaultfilingmethodid int, ismultiyear boolean, hasnoparentproject boolean)
LANGUAGE sql STABLE AS $$
    SELECT COALESCE(t.isactive, false) AS isactive,
           t.projecttypecode::varchar AS projecttypecode,
           t.projecttypeid::int AS projecttypeid,
           t.taxauthorityid::int AS taxauthorityid,
           COALESCE(t.hasparentproject, false) AS hasparentproject,
           t.defaultfilingmethodid::int AS defaultfilingmethodid,
           COALESCE(t.ismultiyear, false) AS ismultiyear,
           COALESCE(NOT t.hasparentproject, false) AS hasnoparentproject
    FROM projecttype t
    WHERE (p_isactive IS NOT TRUE OR t.isactive)
      AND (p_projecttypeid IS NULL OR t.projecttypeid = p_projecttypeid)
      AND (p_taxauthorityid IS NULL OR t.taxauthorityid = p_taxauthorityid)
      AND (p_hasnoparentproject IS NOT TRUE OR NOT t.hasparentproject)
    ORDER BY t.projecttypeid
$$;

-- usp_GetQualityDesc (get-entity)
CREATE FUNCTION usp_getqualitydesc(
    p_qualitydescid int DEFAULT NULL,
    p_teamroleid int DEFAULT NULL,
    p_jobtitlegroupid int DEFAULT NULL)
RETURNS TABLE (qualitydescid int, teamroleid int, teamrolename varchar, jobtitlegroupid int, jobtitlegroupname varchar, commsqualitydesc varchar, paperqualitydesc varchar, shortcommsqualitydesc varchar, shortpaperqualitydesc varchar, shortworkqualitydesc varchar, workqualitydesc varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.qualitydescid::int AS qualitydescid,
           t.teamroleid::int AS teamroleid,
           j1.teamrolename::varchar AS teamrolename,
           t.jobtitlegroupid::int AS jobtitlegroupid,
           j2.jobtitlegroupname::varchar AS jobtitlegroupname,
           t.commsqualitydesc::varchar AS commsqualitydesc,
           t.paperqualitydesc::varchar AS paperqualitydesc,
           (CASE WHEN length(t.commsqualitydesc) > 100 THEN left(t.commsqualitydesc, 97) || '...' ELSE t.commsqualitydesc END)::varchar AS shortcommsqualitydesc,
           (CASE WHEN length(t.paperqualitydesc) > 100 THEN left(t.paperqualitydesc, 97) || '...' ELSE t.paperqualitydesc END)::varchar AS shortpaperqualitydesc,
           (CASE WHEN length(t.workqualitydesc) > 100 THEN left(t.workqualitydesc, 97) || '...' ELSE t.workqualitydesc END)::varchar AS shortworkqualitydesc,
           t.workqualitydesc::varchar AS workqualitydesc
    FROM qualitydesc t
    LEFT JOIN teamrole j1 ON j1.teamroleid = t.teamroleid
    LEFT JOIN jobtitlegroup j2 ON j2.jobtitlegroupid = t.jobtitlegroupid
    WHERE (p_qualitydescid IS NULL OR t.qualitydescid = p_qualitydescid)
      AND (p_teamroleid IS NULL OR t.teamroleid = p_teamroleid)
      AND (p_jobtitlegroupid IS NULL OR t.jobtitlegroupid = p_jobtitlegroupid)
    ORDER BY t.qualitydescid
$$;

-- usp_GetServiceLineRole (get-entity)
CREATE FUNCTION usp_getservicelinerole(
    p_servicelineid int DEFAULT NULL,
    p_teamroleid int DEFAULT NULL)
RETURNS TABLE (rolekpidays int, servicelineid int, servicelinename varchar, servicelineroleid int, teamroleid int, teamrolename varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.rolekpidays::int AS rolekpidays,
           t.servicelineid::int AS servicelineid,
           ((SELECT s.servicelinename FROM serviceline s WHERE s.servicelineid = t.servicelineid))::varchar AS servicelinename,
           t.servicelineroleid::int AS servicelineroleid,
           t.teamroleid::int AS teamroleid,
           j1.teamrolename::varchar AS teamrolename
    FROM servicelinerole t
    LEFT JOIN teamrole j1 ON j1.teamroleid = t.teamroleid
    WHERE (p_servicelineid IS NULL OR t.servicelineid = p_servicelineid)
      AND (p_teamroleid IS NULL OR t.teamroleid = p_teamroleid)
    ORDER BY t.servicelineroleid
$$;

-- usp_GetTeamHoliday (get-entity)
CREATE FUNCTION usp_getteamholiday(
    p_teamholidayid int DEFAULT NULL)
RETURNS TABLE (holidaydate date, holidayname varchar, locationid int, teamholidayid int)
LANGUAGE sql STABLE AS $$
    SELECT t.holidaydate::date AS holidaydate,
           t.holidayname::varchar AS holidayname,
           t.locationid::int AS locationid,
           t.teamholidayid::int AS teamholidayid
    FROM teamholiday t
    WHERE (p_teamholidayid IS NULL OR t.teamholidayid = p_teamholidayid)
    ORDER BY t.teamholidayid
$$;

-- usp_GetTeamHoliday_List (get-list)
CREATE FUNCTION usp_getteamholiday_list(
    p_holidayyear int DEFAULT NULL,
    p_locationid int DEFAULT NULL)
RETURNS TABLE (holidaydate date, holidayname varchar, holidayyear int, isblackout boolean, locationid int, teamholidayid int, trafficlightid int, holidayfullname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.holidaydate::date AS holidaydate,
           t.holidayname::varchar AS holidayname,
           extract(year FROM t.holidaydate)::int AS holidayyear,
           EXISTS (SELECT FROM teamleaveblackout b WHERE t.holidaydate BETWEEN b.fromdate AND b.todate) AS isblackout,
           t.locationid::int AS locationid,
           t.teamholidayid::int AS teamholidayid,
           (CASE WHEN t.holidaydate < current_date THEN 7 ELSE 1 END)::int AS trafficlightid,
           concat_ws(' - ', to_char(t.holidaydate, 'DD Mon YYYY'), t.holidayname)::varchar AS holidayfullname
    FROM teamholiday t
    WHERE (p_locationid IS NULL OR t.locationid = p_locationid)
      AND (p_holidayyear IS NULL OR extract(year FROM t.holidaydate) = p_holidayyear)
    ORDER BY t.holidaydate, t.teamholidayid
$$;

-- usp_GetTeamLeave (get-entity)
CREATE FUNCTION usp_getteamleave(
    p_teamleaveid int DEFAULT NULL)
RETURNS TABLE (approvedbyuid int, fromdate date, leavetypeid int, requestdate date, teamleaveid int, teammemberuid int, todate date, teamholidayid int, leaveyear int, locationid int, noofhours numeric)
LANGUAGE sql STABLE AS $$
    SELECT t.approvedbyuid::int AS approvedbyuid,
           t.fromdate::date AS fromdate,
           t.leavetypeid::int AS leavetypeid,
           t.requestdate::date AS requestdate,
           t.teamleaveid::int AS teamleaveid,
           t.teammemberuid::int AS teammemberuid,
           t.todate::date AS todate,
           t.teamholidayid::int AS teamholidayid,
           t.leaveyear::int AS leaveyear,
           t.locationid::int AS locationid,
           t.noofhours::numeric AS noofhours
    FROM teamleave t
    WHERE (p_teamleaveid IS NULL OR t.teamleaveid = p_teamleaveid)
    ORDER BY t.teamleaveid
$$;

-- usp_GetTeamLeave_List (get-list)
CREATE FUNCTION usp_getteamleave_list(
    p_leavetypeid int DEFAULT NULL,
    p_locationid int DEFAULT NULL,
    p_teammemberuid int DEFAULT NULL,
    p_isapproved boolean DEFAULT NULL,
    p_isnotapproved boolean DEFAULT NULL,
    p_leaveyear int DEFAULT NULL,
    p_jobtitleid int DEFAULT NULL,
    p_filterfromdate date DEFAULT NULL,
    p_filtertodate date DEFAULT NULL,
    p_leaveapproveruid int DEFAULT NULL)
RETURNS TABLE (approveddatetime timestamp, fromdate date, leavetypeid int, locationid int, requestdate date, teamleaveid int, teammemberuid int, todate date, leavetypename varchar, teammemberuserdisplayname varchar, approvedbyuserdisplayname varchar, isapproved boolean, isnotapproved boolean, trafficlightid int, holidayname varchar, workingdaycount int, leaveyear int, locationname varchar, jobtitleid int, jobtitlename varchar, isblackout boolean, filterfromdate date, filtertodate date, leaveapproveruserdisplayname varchar, leaveapproveruid int, alternativeleaveapproveruid int, noofhours numeric)
LANGUAGE sql STABLE AS $$
    -- a leave is listed for its member's leave approver (or alternative); it is a blackout leave
    -- when it overlaps a blackout period; the filter dates select the leave that overlaps them
    SELECT t.approveddatetime::timestamp AS approveddatetime,
           t.fromdate::date AS fromdate,
           t.leavetypeid::int AS leavetypeid,
           COALESCE(t.locationid, j1.locationid)::int AS locationid,
           t.requestdate::date AS requestdate,
           t.teamleaveid::int AS teamleaveid,
           t.teammemberuid::int AS teammemberuid,
           t.todate::date AS todate,
           lt.teamleavetypename::varchar AS leavetypename,
           j1.displayname::varchar AS teammemberuserdisplayname,
           j2.displayname::varchar AS approvedbyuserdisplayname,
           (t.approveddatetime IS NOT NULL) AS isapproved,
           (t.approveddatetime IS NULL) AS isnotapproved,
           (CASE WHEN t.approveddatetime IS NOT NULL THEN 1 WHEN bo.isblackout THEN 3 ELSE 2 END)::int AS trafficlightid,
           j3.holidayname::varchar AS holidayname,
           telrarel_workingdaycount(t.teammemberuid, t.fromdate, t.todate)::int AS workingdaycount,
           t.leaveyear::int AS leaveyear,
           j4.locationname::varchar AS locationname,
           j1.jobtitleid::int AS jobtitleid,
           jt.jobtitlename::varchar AS jobtitlename,
           bo.isblackout AS isblackout,
           p_filterfromdate AS filterfromdate,
           p_filtertodate AS filtertodate,
           la.displayname::varchar AS leaveapproveruserdisplayname,
           j1.leaveapproveruid::int AS leaveapproveruid,
           COALESCE(t.alternativeleaveapproveruid, j1.alternativeleaveapproveruid)::int AS alternativeleaveapproveruid,
           t.noofhours::numeric AS noofhours
    FROM teamleave t
    LEFT JOIN dbuser j1 ON j1.dbuserid = t.teammemberuid
    LEFT JOIN dbuser j2 ON j2.dbuserid = t.approvedbyuid
    LEFT JOIN dbuser la ON la.dbuserid = j1.leaveapproveruid
    LEFT JOIN teamholiday j3 ON j3.teamholidayid = t.teamholidayid
    LEFT JOIN location j4 ON j4.locationid = COALESCE(t.locationid, j1.locationid)
    LEFT JOIN jobtitle jt ON jt.jobtitleid = j1.jobtitleid
    LEFT JOIN teamleavetype lt ON lt.teamleavetypeid = t.leavetypeid
    CROSS JOIN LATERAL (SELECT EXISTS (SELECT FROM teamleaveblackout b WHERE b.fromdate <= t.todate AND b.todate >= t.fromdate) AS isblackout) bo
    WHERE (p_leavetypeid IS NULL OR t.leavetypeid = p_leavetypeid)
      AND (p_locationid IS NULL OR COALESCE(t.locationid, j1.locationid) = p_locationid)
      AND (p_teammemberuid IS NULL OR t.teammemberuid = p_teammemberuid)
      AND (p_isapproved IS NOT TRUE OR t.approveddatetime IS NOT NULL)
      AND (p_isnotapproved IS NOT TRUE OR t.approveddatetime IS NULL)
      AND (p_leaveyear IS NULL OR t.leaveyear = p_leaveyear)
      AND (p_jobtitleid IS NULL OR j1.jobtitleid = p_jobtitleid)
      AND (p_filterfromdate IS NULL OR t.todate >= p_filterfromdate)
      AND (p_filtertodate IS NULL OR t.fromdate <= p_filtertodate)
      AND (p_leaveapproveruid IS NULL OR p_leaveapproveruid IN (j1.leaveapproveruid, COALESCE(t.alternativeleaveapproveruid, j1.alternativeleaveapproveruid)))
    ORDER BY t.fromdate, t.teamleaveid
$$;

-- usp_GetTeamLeaveAllowance (get-entity)
CREATE FUNCTION usp_getteamleaveallowance(
    p_dbuserid int DEFAULT NULL,
    p_teamleaveid int DEFAULT NULL)
RETURNS TABLE (approvedleavedays int, approvedsickdays int, dbuserid int, leaveallowance int, leaveyear int, locationid int, remainingleaveallowance int, remainingsickleaveallowance int, sickleaveallowance int, teamholidayallowance int, totalleaveallowance int, approvedleavetodatedays int, remainingleavetodateallowance int, teamleaveid int, teamleaveallowanceid int, leavetypename varchar, teammemberuserdisplayname varchar, trafficlightid int, totalleavetodateallowance int, workingdaycount int, warningtext varchar, teamleavetext varchar)
LANGUAGE sql STABLE AS $$
    -- A member's year: the allowance set for it (else the location's defaults), the public holidays
    -- on working days, and the approved annual and sick leave in working days, in all and up to
    -- today (the allowance to date is the year's share so far). With a leave, its days are
    -- weighed against what remains.
    WITH lv AS (SELECT v.* FROM teamleave v WHERE v.teamleaveid = p_teamleaveid),
    k AS (
        SELECT a.dbuserid, a.leaveyear FROM teamleaveallowance a
        WHERE (p_dbuserid IS NULL OR a.dbuserid = p_dbuserid)
          AND (p_teamleaveid IS NULL OR (a.dbuserid, a.leaveyear) IN (SELECT lv.teammemberuid, lv.leaveyear FROM lv))
        UNION
        SELECT u.dbuserid, COALESCE((SELECT lv.leaveyear FROM lv), extract(year FROM current_date)::int)
        FROM dbuser u WHERE u.dbuserid = COALESCE(p_dbuserid, (SELECT lv.teammemberuid FROM lv))
    ), f AS (
        SELECT k.dbuserid, k.leaveyear, a.teamleaveallowanceid, u.displayname, COALESCE(a.locationid, u.locationid) AS locationid,
               COALESCE(a.leaveallowance, l.defaultleaveallowance, 0) AS leaveallowance,
               COALESCE(a.sickleaveallowance, l.defaultsickleaveallowance, 0) AS sickleaveallowance,
               (SELECT count(*) FROM teamholiday h WHERE h.locationid = COALESCE(a.locationid, u.locationid) AND extract(year FROM h.holidaydate) = k.leaveyear
                  AND CASE WHEN u.workpatternid = 2 THEN extract(dow FROM h.holidaydate) BETWEEN 0 AND 4 ELSE extract(isodow FROM h.holidaydate) BETWEEN 1 AND 5 END) AS holidays,
               (SELECT sum(telrarel_workingdaycount(v.teammemberuid, v.fromdate, v.todate)) FROM teamleave v
                WHERE v.teammemberuid = k.dbuserid AND v.leaveyear = k.leaveyear AND v.approveddatetime IS NOT NULL AND v.leavetypeid = 1) AS leavedays,
               (SELECT sum(telrarel_workingdaycount(v.teammemberuid, v.fromdate, least(v.todate, current_date))) FROM teamleave v
                WHERE v.teammemberuid = k.dbuserid AND v.leaveyear = k.leaveyear AND v.approveddatetime IS NOT NULL AND v.leavetypeid = 1 AND v.fromdate <= current_date) AS leavetodatedays,
               (SELECT sum(telrarel_workingdaycount(v.teammemberuid, v.fromdate, v.todate)) FROM teamleave v
                WHERE v.teammemberuid = k.dbuserid AND v.leaveyear = k.leaveyear AND v.approveddatetime IS NOT NULL AND v.leavetypeid = 2) AS sickdays,
               (SELECT telrarel_workingdaycount(lv.teammemberuid, lv.fromdate, lv.todate) FROM lv) AS leavecount,
               (SELECT lt.teamleavetypename FROM lv JOIN teamleavetype lt ON lt.teamleavetypeid = lv.leavetypeid) AS leavetypename,
               (SELECT lv.leavetypeid FROM lv) AS leavetypeid,
               (SELECT to_char(lv.fromdate, 'DD Mon YYYY') || ' to ' || to_char(lv.todate, 'DD Mon YYYY') FROM lv) AS leavedates,
               least(1.0, greatest(0.0, (current_date - make_date(k.leaveyear, 1, 1) + 1) / 365.0)) AS yearshare
        FROM k
        JOIN dbuser u ON u.dbuserid = k.dbuserid
        LEFT JOIN teamleaveallowance a ON a.dbuserid = k.dbuserid AND a.leaveyear = k.leaveyear
        LEFT JOIN location l ON l.locationid = COALESCE(a.locationid, u.locationid)
    )
    SELECT COALESCE(f.leavedays, 0)::int AS approvedleavedays,
           COALESCE(f.sickdays, 0)::int AS approvedsickdays,
           f.dbuserid::int AS dbuserid,
           f.leaveallowance::int AS leaveallowance,
           f.leaveyear::int AS leaveyear,
           f.locationid::int AS locationid,
           (f.leaveallowance - COALESCE(f.leavedays, 0))::int AS remainingleaveallowance,
           (f.sickleaveallowance - COALESCE(f.sickdays, 0))::int AS remainingsickleaveallowance,
           f.sickleaveallowance::int AS sickleaveallowance,
           f.holidays::int AS teamholidayallowance,
           f.leaveallowance::int AS totalleaveallowance,
           COALESCE(f.leavetodatedays, 0)::int AS approvedleavetodatedays,
           (round(f.leaveallowance * f.yearshare) - COALESCE(f.leavetodatedays, 0))::int AS remainingleavetodateallowance,
           p_teamleaveid AS teamleaveid,
           f.teamleaveallowanceid::int AS teamleaveallowanceid,
           f.leavetypename::varchar AS leavetypename,
           f.displayname::varchar AS teammemberuserdisplayname,
           (CASE WHEN f.leaveallowance - COALESCE(f.leavedays, 0) < 0 THEN 3
                 WHEN f.leavetypeid = 1 AND f.leavecount > f.leaveallowance - COALESCE(f.leavedays, 0) THEN 2 ELSE 1 END)::int AS trafficlightid,
           round(f.leaveallowance * f.yearshare)::int AS totalleavetodateallowance,
           COALESCE(f.leavecount, 0)::int AS workingdaycount,
           CASE WHEN f.leavetypeid = 1 AND f.leavecount > f.leaveallowance - COALESCE(f.leavedays, 0)
                THEN 'This leave is ' || (f.leavecount - (f.leaveallowance - COALESCE(f.leavedays, 0))) || ' day(s) more than the remaining allowance' END::varchar AS warningtext,
           CASE WHEN f.leavedates IS NOT NULL THEN f.leavetypename || ': ' || f.leavecount || ' working day(s), ' || f.leavedates END::varchar AS teamleavetext
    FROM f
    ORDER BY f.dbuserid, f.leaveyear
$$;

-- usp_GetTeamLeaveBlackout (get-entity)
CREATE FUNCTION usp_getteamleaveblackout(
    p_teamleaveblackoutid int DEFAULT NULL,
    p_filterfromdate date DEFAULT NULL,
    p_filterleaveyear int DEFAULT NULL,
    p_filtertodate date DEFAULT NULL)
RETURNS TABLE (fromdate date, teamleaveblackoutid int, todate date, filterfromdate date, filterleaveyear int, filtertodate date)
LANGUAGE sql STABLE AS $$
    SELECT t.fromdate::date AS fromdate,
           t.teamleaveblackoutid::int AS teamleaveblackoutid,
           t.todate::date AS todate,
           p_filterfromdate AS filterfromdate,
           p_filterleaveyear AS filterleaveyear,
           p_filtertodate AS filtertodate
    FROM teamleaveblackout t
    WHERE (p_teamleaveblackoutid IS NULL OR t.teamleaveblackoutid = p_teamleaveblackoutid)
      AND (p_filterfromdate IS NULL OR t.todate >= p_filterfromdate)
      AND (p_filtertodate IS NULL OR t.fromdate <= p_filtertodate)
      AND (p_filterleaveyear IS NULL OR p_filterleaveyear BETWEEN extract(year FROM t.fromdate) AND extract(year FROM t.todate))
    ORDER BY t.fromdate, t.teamleaveblackoutid
$$;

-- usp_GetTeamRole (get-entity)
CREATE FUNCTION usp_getteamrole(
    p_teamroleid int DEFAULT NULL,
    p_hasrolekpi boolean DEFAULT NULL,
    p_hasqualityrating boolean DEFAULT NULL)
RETURNS TABLE (teamroleid int, teamrolename varchar, hasrolekpi boolean, hasqualityrating boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.teamroleid::int AS teamroleid,
           t.teamrolename::varchar AS teamrolename,
           COALESCE(t.hasrolekpi, false) AS hasrolekpi,
           COALESCE(t.hasqualityrating, false) AS hasqualityrating
    FROM teamrole t
    WHERE (p_teamroleid IS NULL OR t.teamroleid = p_teamroleid)
      AND (p_hasrolekpi IS NOT TRUE OR t.hasrolekpi)
      AND (p_hasqualityrating IS NOT TRUE OR t.hasqualityrating)
    ORDER BY t.teamroleid
$$;

-- usp_GetTimesheet (get-entity)
CREATE FUNCTION usp_gettimesheet(
    p_timesheetid int DEFAULT NULL)
RETURNS TABLE (costcentreid int, projectid int, teammemberuid int, timesheetdate date, timesheethours numeric, timesheetid int, timesheettypeid int, timesheetsubtypeid int, clientid int, isinternal boolean, isproject boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.costcentreid::int AS costcentreid,
           t.projectid::int AS projectid,
           t.teammemberuid::int AS teammemberuid,
           t.timesheetdate::date AS timesheetdate,
           t.timesheethours::numeric AS timesheethours,
           t.timesheetid::int AS timesheetid,
           t.timesheettypeid::int AS timesheettypeid,
           t.timesheetsubtypeid::int AS timesheetsubtypeid,
           t.clientid::int AS clientid,
           COALESCE(t.isinternal, false) AS isinternal,
           COALESCE(t.isproject, false) AS isproject
    FROM timesheet t
    WHERE (p_timesheetid IS NULL OR t.timesheetid = p_timesheetid)
    ORDER BY t.timesheetid
$$;

-- usp_GetTimesheet_List (get-list)
CREATE FUNCTION usp_gettimesheet_list(
    p_locationid int DEFAULT NULL,
    p_teammemberuid int DEFAULT NULL,
    p_costcentreid int DEFAULT NULL,
    p_projectid int DEFAULT NULL,
    p_timesheettypeid int DEFAULT NULL,
    p_timesheetyear int DEFAULT NULL,
    p_datefrom date DEFAULT NULL,
    p_dateto date DEFAULT NULL,
    p_officeid int DEFAULT NULL,
    p_clientid int DEFAULT NULL,
    p_timesheetsubtypeid int DEFAULT NULL)
RETURNS TABLE (locationid int, locationname varchar, teammemberuid int, teammemberuserdisplayname varchar, timesheetdate date, timesheethours numeric, timesheetid int, timesheettypename varchar, costcentreid int, projectid int, timesheettypeid int, timesheetyear int, timesheetitemname varchar, officeid int, isnotmissing boolean, trafficlightid int, clientid int, clientname varchar, costcentrename varchar, officename varchar, timesheetsubtypeid int, timesheetsubtypename varchar, localaddedtext varchar, locallastupdatedtext varchar)
LANGUAGE sql STABLE AS $$
    -- the timesheets entered (isnotmissing; the item is the project, else the cost centre, else
    -- the subtype) and, for a date range, each working day of an active member (by the work
    -- pattern, from the start date, not on leave) whose hours fall short of the working hours, as
    -- a Missing row of the hours short
    (SELECT j1.locationid::int AS locationid,
           l.locationname::varchar AS locationname,
           t.teammemberuid::int AS teammemberuid,
           j1.displayname::varchar AS teammemberuserdisplayname,
           t.timesheetdate::date AS timesheetdate,
           t.timesheethours::numeric AS timesheethours,
           t.timesheetid::int AS timesheetid,
           j2.timesheettypename::varchar AS timesheettypename,
           t.costcentreid::int AS costcentreid,
           t.projectid::int AS projectid,
           t.timesheettypeid::int AS timesheettypeid,
           extract(year FROM t.timesheetdate)::int AS timesheetyear,
           COALESCE(v.projectfullname, j5.costcentrename, j6.timesheetsubtypename)::varchar AS timesheetitemname,
           j3.officeid::int AS officeid,
           true AS isnotmissing,
           (CASE WHEN t.timesheethours > COALESCE(j1.workinghours, 24) THEN 2 ELSE 1 END)::int AS trafficlightid,
           t.clientid::int AS clientid,
           concat_ws(' ', j3.firstname, j3.lastname)::varchar AS clientname,
           j5.costcentrename::varchar AS costcentrename,
           o.officename::varchar AS officename,
           t.timesheetsubtypeid::int AS timesheetsubtypeid,
           j6.timesheetsubtypename::varchar AS timesheetsubtypename,
           (to_char(t.addeddatetime, 'DD/MM/YYYY HH24:MI') || COALESCE(' by ' || ua.displayname, ''))::varchar AS localaddedtext,
           (to_char(t.updateddatetime, 'DD/MM/YYYY HH24:MI') || COALESCE(' by ' || uu.displayname, ''))::varchar AS locallastupdatedtext
    FROM timesheet t
    LEFT JOIN dbuser j1 ON j1.dbuserid = t.teammemberuid
    LEFT JOIN location l ON l.locationid = j1.locationid
    LEFT JOIN timesheettype j2 ON j2.timesheettypeid = t.timesheettypeid
    LEFT JOIN client j3 ON j3.clientid = COALESCE(t.clientid, (SELECT p.clientid FROM project p WHERE p.projectid = t.projectid))
    LEFT JOIN office o ON o.officeid = j3.officeid
    LEFT JOIN costcentre j5 ON j5.costcentreid = t.costcentreid
    LEFT JOIN timesheetsubtype j6 ON j6.timesheetsubtypeid = t.timesheetsubtypeid
    LEFT JOIN telrarel_project v ON v.projectid = t.projectid
    LEFT JOIN dbuser ua ON ua.dbuserid = t.addedbyuid
    LEFT JOIN dbuser uu ON uu.dbuserid = t.updatedbyuid
    WHERE (p_locationid IS NULL OR j1.locationid = p_locationid)
      AND (p_teammemberuid IS NULL OR t.teammemberuid = p_teammemberuid)
      AND (p_costcentreid IS NULL OR t.costcentreid = p_costcentreid)
      AND (p_projectid IS NULL OR t.projectid = p_projectid)
      AND (p_timesheettypeid IS NULL OR t.timesheettypeid = p_timesheettypeid)
      AND (p_timesheetyear IS NULL OR extract(year FROM t.timesheetdate) = p_timesheetyear)
      AND (p_datefrom IS NULL OR t.timesheetdate >= p_datefrom)
      AND (p_dateto IS NULL OR t.timesheetdate <= p_dateto)
      AND (p_officeid IS NULL OR j3.officeid = p_officeid)
      AND (p_clientid IS NULL OR j3.clientid = p_clientid)
      AND (p_timesheetsubtypeid IS NULL OR t.timesheetsubtypeid = p_timesheetsubtypeid)
    ) UNION ALL
    SELECT u.locationid::int, l.locationname::varchar, u.dbuserid::int, u.displayname::varchar, d.day::date,
           (u.workinghours - COALESCE((SELECT sum(x.timesheethours) FROM timesheet x WHERE x.teammemberuid = u.dbuserid AND x.timesheetdate = d.day), 0))::numeric,
           NULL::int, tt.timesheettypename::varchar, NULL::int, NULL::int, 3, extract(year FROM d.day)::int, tt.timesheettypename::varchar,
           NULL::int, false, 3, NULL::int, NULL::varchar, NULL::varchar, NULL::varchar, NULL::int, NULL::varchar, NULL::varchar, NULL::varchar
    FROM dbuser u
    CROSS JOIN generate_series(p_datefrom, p_dateto, interval '1 day') d (day)
    LEFT JOIN location l ON l.locationid = u.locationid
    LEFT JOIN timesheettype tt ON tt.timesheettypeid = 3
    WHERE p_datefrom IS NOT NULL AND p_dateto IS NOT NULL AND u.isactive AND u.isnotsystem AND u.workinghours > 0
      AND p_costcentreid IS NULL AND p_projectid IS NULL AND p_clientid IS NULL AND p_officeid IS NULL AND p_timesheetsubtypeid IS NULL
      AND (p_timesheettypeid IS NULL OR p_timesheettypeid = 3)
      AND (p_locationid IS NULL OR u.locationid = p_locationid)
      AND (p_teammemberuid IS NULL OR u.dbuserid = p_teammemberuid)
      AND (p_timesheetyear IS NULL OR extract(year FROM d.day) = p_timesheetyear)
      AND d.day >= COALESCE(u.startdate, d.day) AND (u.enddate IS NULL OR d.day <= u.enddate)
      AND CASE WHEN u.workpatternid = 2 THEN extract(dow FROM d.day) BETWEEN 0 AND 4 ELSE extract(isodow FROM d.day) BETWEEN 1 AND 5 END
      AND NOT EXISTS (SELECT FROM teamleave v WHERE v.teammemberuid = u.dbuserid AND d.day BETWEEN v.fromdate AND v.todate AND v.approvedbyuid IS NOT NULL)
      AND u.workinghours > COALESCE((SELECT sum(x.timesheethours) FROM timesheet x WHERE x.teammemberuid = u.dbuserid AND x.timesheetdate = d.day), 0)
    ORDER BY 5, 7

$$;

-- usp_GetWorkflowAction (get-entity)
CREATE FUNCTION usp_getworkflowaction(
    p_workflowstatusid int DEFAULT NULL,
    p_workflowtypeid int DEFAULT NULL,
    p_isactive boolean DEFAULT NULL,
    p_isnotuniversal boolean DEFAULT NULL)
RETURNS TABLE (assigntoteamroleid int, assigntoteamrolename varchar, assigntoworkflowstatusid int, assigntoworkflowstatusname varchar, isactive boolean, isnotuniversal boolean, isreviewerqualityreq boolean, issignerqualityreq boolean, workflowactionid int, workflowactionname varchar, workflowstatusid int, workflowstatusname varchar, workflowtypeid int)
LANGUAGE sql STABLE AS $$
    SELECT t.assigntoteamroleid::int AS assigntoteamroleid,
           tr.teamrolename::varchar AS assigntoteamrolename,
           t.assigntoworkflowstatusid::int AS assigntoworkflowstatusid,
           ts.workflowstatusname::varchar AS assigntoworkflowstatusname,
           COALESCE(t.isactive, false) AS isactive,
           COALESCE(t.isnotuniversal, false) AS isnotuniversal,
           COALESCE(t.isreviewerqualityreq, false) AS isreviewerqualityreq,
           COALESCE(t.issignerqualityreq, false) AS issignerqualityreq,
           t.workflowactionid::int AS workflowactionid,
           t.workflowactionname::varchar AS workflowactionname,
           t.workflowstatusid::int AS workflowstatusid,
           j1.workflowstatusname::varchar AS workflowstatusname,
           t.workflowtypeid::int AS workflowtypeid
    FROM workflowaction t
    LEFT JOIN workflowstatus j1 ON j1.workflowstatusid = t.workflowstatusid
    LEFT JOIN workflowstatus ts ON ts.workflowstatusid = t.assigntoworkflowstatusid
    LEFT JOIN teamrole tr ON tr.teamroleid = t.assigntoteamroleid
    WHERE (p_workflowstatusid IS NULL OR t.workflowstatusid = p_workflowstatusid)
      AND (p_workflowtypeid IS NULL OR t.workflowtypeid = p_workflowtypeid)
      AND (p_isactive IS NOT TRUE OR t.isactive)
      AND (p_isnotuniversal IS NOT TRUE OR t.isnotuniversal)
    ORDER BY t.workflowactionid
$$;

-- usp_GetWorkflowAction_SimpleList (get-list)
CREATE FUNCTION usp_getworkflowaction_simplelist(
    p_isactive boolean DEFAULT NULL,
    p_workflowactionid int DEFAULT NULL,
    p_workflowstatusid int DEFAULT NULL,
    p_workflowtypeid int DEFAULT NULL)
RETURNS TABLE (assigntoteamroleid int, assigntoworkflowstatusname varchar, isactive boolean, isnotcomplete boolean, workflowactionid int, workflowactionname varchar, workflowstatusid int, workflowtypeid int)
LANGUAGE sql STABLE AS $$
    SELECT t.assigntoteamroleid::int AS assigntoteamroleid,
           ts.workflowstatusname::varchar AS assigntoworkflowstatusname,
           COALESCE(t.isactive, false) AS isactive,
           NOT COALESCE(ts.iscomplete, false) AS isnotcomplete,
           t.workflowactionid::int AS workflowactionid,
           t.workflowactionname::varchar AS workflowactionname,
           t.workflowstatusid::int AS workflowstatusid,
           t.workflowtypeid::int AS workflowtypeid
    FROM workflowaction t
    LEFT JOIN workflowstatus ts ON ts.workflowstatusid = t.assigntoworkflowstatusid
    WHERE (p_isactive IS NOT TRUE OR t.isactive)
      AND (p_workflowactionid IS NULL OR t.workflowactionid = p_workflowactionid)
      AND (p_workflowstatusid IS NULL OR t.workflowstatusid = p_workflowstatusid)
      AND (p_workflowtypeid IS NULL OR t.workflowtypeid = p_workflowtypeid)
    ORDER BY t.workflowactionid
$$;

-- usp_GetWorkflowStatus_SimpleList (get-list)
CREATE FUNCTION usp_getworkflowstatus_simplelist(
    p_workflowstatusid int DEFAULT NULL)
RETURNS TABLE (workflowstatusid int, workflowstatusname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.workflowstatusid::int AS workflowstatusid,
           t.workflowstatusname::varchar AS workflowstatusname
    FROM workflowstatus t
    WHERE (p_workflowstatusid IS NULL OR t.workflowstatusid = p_workflowstatusid)
    ORDER BY t.workflowstatusid
$$;

-- usp_SaveCCHClientExportLog (save)
CREATE FUNCTION usp_savecchclientexportlog(
    p_clientexportlogid int DEFAULT NULL,
    p_clientid int DEFAULT NULL,
    p_clientref varchar DEFAULT NULL)
RETURNS TABLE (clientexportlogid int)
LANGUAGE plpgsql AS $$
BEGIN
    -- The export's own row is the one "Export To CCH" queued for the client (status 2, not sent).
    IF p_clientexportlogid IS NULL THEN
        SELECT l.clientexportlogid INTO p_clientexportlogid FROM cchclientexportlog l
        WHERE l.clientid = p_clientid AND l.clientexportstatusid = 2 ORDER BY l.clientexportlogid DESC LIMIT 1;
    END IF;
    IF p_clientexportlogid IS NULL THEN
        INSERT INTO cchclientexportlog (clientid, clientref, addedbyuid)
        VALUES (p_clientid, p_clientref, NULL)
        RETURNING cchclientexportlog.clientexportlogid INTO p_clientexportlogid;
    ELSE
        UPDATE cchclientexportlog SET clientid = p_clientid,
            clientref = p_clientref,
            updatedbyuid = NULL,
            updateddatetime = localtimestamp
        WHERE cchclientexportlog.clientexportlogid = p_clientexportlogid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'CCHClient Export Log';
        END IF;
    END IF;
    RETURN QUERY SELECT p_clientexportlogid;
END $$;

-- usp_SaveCCHTaxReturnExportLog (save)
CREATE FUNCTION usp_savecchtaxreturnexportlog(
    p_taxreturnexportlogid int DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL,
    p_cchreturnid varchar DEFAULT NULL)
RETURNS TABLE (taxreturnexportlogid int)
LANGUAGE plpgsql AS $$
BEGIN
    -- The export's own row is the one "Ready To Send To CCH" queued for the return (status 9).
    IF p_taxreturnexportlogid IS NULL THEN
        SELECT l.taxreturnexportlogid INTO p_taxreturnexportlogid FROM cchtaxreturnexportlog l
        WHERE l.taxreturnid = p_taxreturnid AND l.cchexportstatusid = 9 ORDER BY l.taxreturnexportlogid DESC LIMIT 1;
    END IF;
    IF p_taxreturnexportlogid IS NULL THEN
        INSERT INTO cchtaxreturnexportlog (taxreturnid, cchreturnid, addedbyuid)
        VALUES (p_taxreturnid, p_cchreturnid, NULL)
        RETURNING cchtaxreturnexportlog.taxreturnexportlogid INTO p_taxreturnexportlogid;
    ELSE
        UPDATE cchtaxreturnexportlog SET taxreturnid = p_taxreturnid,
            cchreturnid = p_cchreturnid,
            updatedbyuid = NULL,
            updateddatetime = localtimestamp
        WHERE cchtaxreturnexportlog.taxreturnexportlogid = p_taxreturnexportlogid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'CCHTax Return Export Log';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnexportlogid;
END $$;

-- usp_SaveCCHTaxReturnField (save)
CREATE FUNCTION usp_savecchtaxreturnfield(
    p_fieldname varchar DEFAULT NULL,
    p_taxreturnfieldid int DEFAULT NULL,
    p_taxreturnworksheetsectionid int DEFAULT NULL)
RETURNS TABLE (taxreturnfieldid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnfieldid IS NULL THEN
        INSERT INTO cchtaxreturnfield (fieldname, taxreturnworksheetsectionid, addedbyuid)
        VALUES (p_fieldname, p_taxreturnworksheetsectionid, NULL)
        RETURNING cchtaxreturnfield.taxreturnfieldid INTO p_taxreturnfieldid;
    ELSE
        UPDATE cchtaxreturnfield SET fieldname = p_fieldname,
            taxreturnworksheetsectionid = p_taxreturnworksheetsectionid,
            updatedbyuid = NULL,
            updateddatetime = localtimestamp
        WHERE cchtaxreturnfield.taxreturnfieldid = p_taxreturnfieldid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'CCHTax Return Field';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnfieldid;
END $$;

-- usp_SaveCCHTaxReturnImport (save)
CREATE FUNCTION usp_savecchtaxreturnimport(
    p_entityid int DEFAULT NULL,
    p_itemno int DEFAULT NULL,
    p_taxreturnimportid int DEFAULT NULL,
    p_value varchar DEFAULT NULL,
    p_taxreturnimportlogid int DEFAULT NULL,
    p_fieldname varchar DEFAULT NULL,
    p_worksheetname varchar DEFAULT NULL,
    p_worksheetsectionname varchar DEFAULT NULL,
    p_gridname varchar DEFAULT NULL,
    p_rowno int DEFAULT NULL,
    p_worksheetsubsectionname varchar DEFAULT NULL,
    p_pageno int DEFAULT NULL)
RETURNS TABLE (taxreturnimportid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnimportid IS NULL THEN
        INSERT INTO cchtaxreturnimport (entityid, itemno, value, taxreturnimportlogid, fieldname, worksheetname, worksheetsectionname, gridname, rowno, worksheetsubsectionname, pageno, addedbyuid)
        VALUES (p_entityid, p_itemno, p_value, p_taxreturnimportlogid, p_fieldname, p_worksheetname, p_worksheetsectionname, p_gridname, p_rowno, p_worksheetsubsectionname, p_pageno, NULL)
        RETURNING cchtaxreturnimport.taxreturnimportid INTO p_taxreturnimportid;
    ELSE
        UPDATE cchtaxreturnimport SET entityid = p_entityid,
            itemno = p_itemno,
            value = p_value,
            taxreturnimportlogid = p_taxreturnimportlogid,
            fieldname = p_fieldname,
            worksheetname = p_worksheetname,
            worksheetsectionname = p_worksheetsectionname,
            gridname = p_gridname,
            rowno = p_rowno,
            worksheetsubsectionname = p_worksheetsubsectionname,
            pageno = p_pageno,
            updatedbyuid = NULL,
            updateddatetime = localtimestamp
        WHERE cchtaxreturnimport.taxreturnimportid = p_taxreturnimportid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'CCHTax Return Import';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnimportid;
END $$;

-- usp_SaveCCHTaxReturnImportLog (save)
CREATE FUNCTION usp_savecchtaxreturnimportlog(
    p_taxreturnimportlogid int DEFAULT NULL,
    p_cchreturnid varchar DEFAULT NULL,
    p_clientref varchar DEFAULT NULL,
    p_taxyear int DEFAULT NULL)
RETURNS TABLE (taxreturnimportlogid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnimportlogid IS NULL THEN
        INSERT INTO cchtaxreturnimportlog (cchreturnid, clientref, clientid, taxyear, addedbyuid)
        VALUES (p_cchreturnid, p_clientref, (SELECT c.clientid FROM client c WHERE c.clientref = p_clientref ORDER BY c.clientid LIMIT 1), p_taxyear, NULL)
        RETURNING cchtaxreturnimportlog.taxreturnimportlogid INTO p_taxreturnimportlogid;
    ELSE
        UPDATE cchtaxreturnimportlog SET cchreturnid = p_cchreturnid,
            clientref = p_clientref,
            taxyear = p_taxyear,
            updatedbyuid = NULL,
            updateddatetime = localtimestamp
        WHERE cchtaxreturnimportlog.taxreturnimportlogid = p_taxreturnimportlogid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'CCHTax Return Import Log';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnimportlogid;
END $$;

-- usp_SaveCCHTaxReturnWorksheetSection (save)
CREATE FUNCTION usp_savecchtaxreturnworksheetsection(
    p_fragmentid int DEFAULT NULL,
    p_taxreturnworksheetsectionid int DEFAULT NULL,
    p_worksheetsectionname varchar DEFAULT NULL,
    p_sortorder int DEFAULT NULL,
    p_gridname varchar DEFAULT NULL,
    p_worksheetsubsectionname varchar DEFAULT NULL)
RETURNS TABLE (taxreturnworksheetsectionid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnworksheetsectionid IS NULL THEN
        INSERT INTO cchtaxreturnworksheetsection (fragmentid, worksheetsectionname, sortorder, gridname, worksheetsubsectionname, addedbyuid)
        VALUES (p_fragmentid, p_worksheetsectionname, p_sortorder, p_gridname, p_worksheetsubsectionname, NULL)
        RETURNING cchtaxreturnworksheetsection.taxreturnworksheetsectionid INTO p_taxreturnworksheetsectionid;
    ELSE
        UPDATE cchtaxreturnworksheetsection SET fragmentid = p_fragmentid,
            worksheetsectionname = p_worksheetsectionname,
            sortorder = p_sortorder,
            gridname = p_gridname,
            worksheetsubsectionname = p_worksheetsubsectionname,
            updatedbyuid = NULL,
            updateddatetime = localtimestamp
        WHERE cchtaxreturnworksheetsection.taxreturnworksheetsectionid = p_taxreturnworksheetsectionid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'CCHTax Return Worksheet Section';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnworksheetsectionid;
END $$;

-- usp_SaveCurrencySeries (save)
CREATE FUNCTION usp_savecurrencyseries(
    p_currencyid int DEFAULT NULL,
    p_currencyseriesid int DEFAULT NULL,
    p_currencyseriesname varchar DEFAULT NULL,
    p_exchangeratesourceid int DEFAULT NULL)
RETURNS TABLE (currencyseriesid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF COALESCE(trim(p_currencyseriesname), '') = '' THEN
        RAISE EXCEPTION '* The Currency Series name is required';
    END IF;
    IF EXISTS (SELECT FROM currencyseries x WHERE lower(x.currencyseriesname) = lower(trim(p_currencyseriesname))
               AND x.currencyseriesid IS DISTINCT FROM p_currencyseriesid AND x.currencyid IS NOT DISTINCT FROM p_currencyid) THEN
        RAISE EXCEPTION '* A Currency Series named ''%'' already exists', trim(p_currencyseriesname);
    END IF;
    IF p_currencyseriesid IS NULL THEN
        INSERT INTO currencyseries (currencyid, currencyseriesname, exchangeratesourceid, addedbyuid)
        VALUES (p_currencyid, p_currencyseriesname, p_exchangeratesourceid, NULL)
        RETURNING currencyseries.currencyseriesid INTO p_currencyseriesid;
    ELSE
        UPDATE currencyseries SET currencyid = p_currencyid,
            currencyseriesname = p_currencyseriesname,
            exchangeratesourceid = p_exchangeratesourceid,
            updatedbyuid = NULL,
            updateddatetime = localtimestamp
        WHERE currencyseries.currencyseriesid = p_currencyseriesid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Currency Series';
        END IF;
    END IF;
    RETURN QUERY SELECT p_currencyseriesid;
END $$;

-- usp_SaveEngagementLetter (save)
CREATE FUNCTION usp_saveengagementletter(
    p_currencyid int DEFAULT NULL,
    p_engagementletterid int DEFAULT NULL)
RETURNS TABLE (engagementletterid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_engagementletterid IS NULL THEN
        INSERT INTO engagementletter (currencyid, addedbyuid)
        VALUES (p_currencyid, NULL)
        RETURNING engagementletter.engagementletterid INTO p_engagementletterid;
    ELSE
        -- a new currency removes the prices on the letter's client service fees (the editor warns of it)
        UPDATE clientprice cp SET clientprice = NULL, currencyid = p_currencyid
        WHERE cp.engagementletterid = p_engagementletterid AND cp.currencyid IS DISTINCT FROM p_currencyid;
        UPDATE engagementletter SET currencyid = p_currencyid,
            updatedbyuid = NULL,
            updateddatetime = localtimestamp
        WHERE engagementletter.engagementletterid = p_engagementletterid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Engagement Letter';
        END IF;
    END IF;
    RETURN QUERY SELECT p_engagementletterid;
END $$;

-- usp_SaveExchangeRate (save)
CREATE FUNCTION usp_saveexchangerate(
    p_calendaryear int DEFAULT NULL,
    p_currencyid int DEFAULT NULL,
    p_exchangerate numeric DEFAULT NULL,
    p_exchangerateid int DEFAULT NULL,
    p_treasuryexchangerate numeric DEFAULT NULL,
    p_exchangeratesourceid int DEFAULT NULL,
    p_treasuryexchangeratesourceid int DEFAULT NULL)
RETURNS TABLE (exchangerateid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_exchangerateid IS NULL THEN
        INSERT INTO exchangerate (calendaryear, currencyid, exchangerate, treasuryexchangerate, exchangeratesourceid, treasuryexchangeratesourceid, addedbyuid)
        VALUES (p_calendaryear, p_currencyid, p_exchangerate, p_treasuryexchangerate, p_exchangeratesourceid, p_treasuryexchangeratesourceid, NULL)
        RETURNING exchangerate.exchangerateid INTO p_exchangerateid;
    ELSE
        UPDATE exchangerate SET calendaryear = p_calendaryear,
            currencyid = p_currencyid,
            exchangerate = p_exchangerate,
            treasuryexchangerate = p_treasuryexchangerate,
            exchangeratesourceid = p_exchangeratesourceid,
            treasuryexchangeratesourceid = p_treasuryexchangeratesourceid,
            updatedbyuid = NULL,
            updateddatetime = localtimestamp
        WHERE exchangerate.exchangerateid = p_exchangerateid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Exchange Rate';
        END IF;
    END IF;
    RETURN QUERY SELECT p_exchangerateid;
END $$;

-- usp_SaveExchangeRateDate (save)
CREATE FUNCTION usp_saveexchangeratedate(
    p_currencyid int DEFAULT NULL,
    p_exchangerate numeric DEFAULT NULL,
    p_exchangeratedate date DEFAULT NULL,
    p_exchangeratedateid int DEFAULT NULL,
    p_exchangeratesourceid int DEFAULT NULL)
RETURNS TABLE (exchangeratedateid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_exchangeratedateid IS NULL THEN
        INSERT INTO exchangeratedate (currencyid, exchangerate, exchangeratedate, exchangeratesourceid, addedbyuid)
        VALUES (p_currencyid, p_exchangerate, p_exchangeratedate, p_exchangeratesourceid, NULL)
        RETURNING exchangeratedate.exchangeratedateid INTO p_exchangeratedateid;
    ELSE
        UPDATE exchangeratedate SET currencyid = p_currencyid,
            exchangerate = p_exchangerate,
            exchangeratedate = p_exchangeratedate,
            exchangeratesourceid = p_exchangeratesourceid,
            updatedbyuid = NULL,
            updateddatetime = localtimestamp
        WHERE exchangeratedate.exchangeratedateid = p_exchangeratedateid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Exchange Rate Date';
        END IF;
    END IF;
    RETURN QUERY SELECT p_exchangeratedateid;
END $$;

-- usp_SaveExchangeRateSource (save)
CREATE FUNCTION usp_saveexchangeratesource(
    p_exchangeratesourceid int DEFAULT NULL,
    p_exchangeratesourcename varchar DEFAULT NULL,
    p_isfileimport boolean DEFAULT NULL)
RETURNS TABLE (exchangeratesourceid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF COALESCE(trim(p_exchangeratesourcename), '') = '' THEN
        RAISE EXCEPTION '* The Exchange Rate Source name is required';
    END IF;
    IF EXISTS (SELECT FROM exchangeratesource x WHERE lower(x.exchangeratesourcename) = lower(trim(p_exchangeratesourcename))
               AND x.exchangeratesourceid IS DISTINCT FROM p_exchangeratesourceid) THEN
        RAISE EXCEPTION '* A Exchange Rate Source named ''%'' already exists', trim(p_exchangeratesourcename);
    END IF;
    IF p_exchangeratesourceid IS NULL THEN
        INSERT INTO exchangeratesource (exchangeratesourcename, isfileimport, addedbyuid)
        VALUES (p_exchangeratesourcename, COALESCE(p_isfileimport, false), NULL)
        RETURNING exchangeratesource.exchangeratesourceid INTO p_exchangeratesourceid;
    ELSE
        UPDATE exchangeratesource SET exchangeratesourcename = p_exchangeratesourcename,
            isfileimport = COALESCE(p_isfileimport, false),
            updatedbyuid = NULL,
            updateddatetime = localtimestamp
        WHERE exchangeratesource.exchangeratesourceid = p_exchangeratesourceid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Exchange Rate Source';
        END IF;
    END IF;
    RETURN QUERY SELECT p_exchangeratesourceid;
END $$;

-- usp_SaveJobTitle (save)
CREATE FUNCTION usp_savejobtitle(
    p_isactive boolean DEFAULT NULL,
    p_jobtitleid int DEFAULT NULL,
    p_jobtitlename varchar DEFAULT NULL,
    p_jobtitlegroupid int DEFAULT NULL,
    p_targetefficiencyhours int DEFAULT NULL)
RETURNS TABLE (jobtitleid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF COALESCE(trim(p_jobtitlename), '') = '' THEN
        RAISE EXCEPTION '* The Job Title name is required';
    END IF;
    IF EXISTS (SELECT FROM jobtitle x WHERE lower(x.jobtitlename) = lower(trim(p_jobtitlename))
               AND x.jobtitleid IS DISTINCT FROM p_jobtitleid) THEN
        RAISE EXCEPTION '* A Job Title named ''%'' already exists', trim(p_jobtitlename);
    END IF;
    IF p_jobtitleid IS NULL THEN
        INSERT INTO jobtitle (isactive, jobtitlename, jobtitlegroupid, targetefficiencyhours, addedbyuid)
        VALUES (COALESCE(p_isactive, false), p_jobtitlename, p_jobtitlegroupid, p_targetefficiencyhours, NULL)
        RETURNING jobtitle.jobtitleid INTO p_jobtitleid;
    ELSE
        UPDATE jobtitle SET isactive = COALESCE(p_isactive, false),
            jobtitlename = p_jobtitlename,
            jobtitlegroupid = p_jobtitlegroupid,
            targetefficiencyhours = p_targetefficiencyhours,
            updatedbyuid = NULL,
            updateddatetime = localtimestamp
        WHERE jobtitle.jobtitleid = p_jobtitleid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Job Title';
        END IF;
    END IF;
    RETURN QUERY SELECT p_jobtitleid;
END $$;

-- usp_SaveJobTitleGroup (save)
CREATE FUNCTION usp_savejobtitlegroup(
    p_jobtitlegroupid int DEFAULT NULL,
    p_jobtitlegroupname varchar DEFAULT NULL)
RETURNS TABLE (jobtitlegroupid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF COALESCE(trim(p_jobtitlegroupname), '') = '' THEN
        RAISE EXCEPTION '* The Job Title Group name is required';
    END IF;
    IF EXISTS (SELECT FROM jobtitlegroup x WHERE lower(x.jobtitlegroupname) = lower(trim(p_jobtitlegroupname))
               AND x.jobtitlegroupid IS DISTINCT FROM p_jobtitlegroupid) THEN
        RAISE EXCEPTION '* A Job Title Group named ''%'' already exists', trim(p_jobtitlegroupname);
    END IF;
    IF p_jobtitlegroupid IS NULL THEN
        INSERT INTO jobtitlegroup (jobtitlegroupname, addedbyuid)
        VALUES (p_jobtitlegroupname, NULL)
        RETURNING jobtitlegroup.jobtitlegroupid INTO p_jobtitlegroupid;
    ELSE
        UPDATE jobtitlegroup SET jobtitlegroupname = p_jobtitlegroupname,
            updatedbyuid = NULL,
            updateddatetime = localtimestamp
        WHERE jobtitlegroup.jobtitlegroupid = p_jobtitlegroupid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Job Title Group';
        END IF;
    END IF;
    RETURN QUERY SELECT p_jobtitlegroupid;
END $$;

-- usp_SaveLocation (save)
CREATE FUNCTION usp_savelocation(
    p_locationid int DEFAULT NULL,
    p_locationname varchar DEFAULT NULL,
    p_isactive boolean DEFAULT NULL,
    p_defaultleaveallowance int DEFAULT NULL,
    p_defaultsickleaveallowance int DEFAULT NULL,
    p_defaultworkpatternid int DEFAULT NULL,
    p_timezoneid int DEFAULT NULL)
RETURNS TABLE (locationid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF COALESCE(trim(p_locationname), '') = '' THEN
        RAISE EXCEPTION '* The Location name is required';
    END IF;
    IF EXISTS (SELECT FROM location x WHERE lower(x.locationname) = lower(trim(p_locationname))
               AND x.locationid IS DISTINCT FROM p_locationid) THEN
        RAISE EXCEPTION '* A Location named ''%'' already exists', trim(p_locationname);
    END IF;
    IF p_locationid IS NULL THEN
        INSERT INTO location (locationname, isactive, defaultleaveallowance, defaultsickleaveallowance, defaultworkpatternid, timezoneid)
        VALUES (p_locationname, COALESCE(p_isactive, false), p_defaultleaveallowance, p_defaultsickleaveallowance, p_defaultworkpatternid, p_timezoneid)
        RETURNING location.locationid INTO p_locationid;
    ELSE
        UPDATE location SET locationname = p_locationname,
            isactive = COALESCE(p_isactive, false),
            defaultleaveallowance = p_defaultleaveallowance,
            defaultsickleaveallowance = p_defaultsickleaveallowance,
            defaultworkpatternid = p_defaultworkpatternid,
            timezoneid = p_timezoneid
        WHERE location.locationid = p_locationid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Location';
        END IF;
    END IF;
    RETURN QUERY SELECT p_locationid;
END $$;

-- usp_SaveOffice (save)
CREATE FUNCTION usp_saveoffice(
    p_emailsignature varchar DEFAULT NULL,
    p_engagementletteracceptancetext varchar DEFAULT NULL,
    p_engagementletteracceptanceurl varchar DEFAULT NULL,
    p_engagementletterinformationtext varchar DEFAULT NULL,
    p_engagementletterinformationurl varchar DEFAULT NULL,
    p_engagementlettertermstext varchar DEFAULT NULL,
    p_engagementlettertermsurl varchar DEFAULT NULL,
    p_officeid int DEFAULT NULL,
    p_phoneno varchar DEFAULT NULL,
    p_currencyid int DEFAULT NULL,
    p_emailremoteserverid int DEFAULT NULL,
    p_engagementlettertermsinfotext varchar DEFAULT NULL,
    p_engagementlettertermsemailtext varchar DEFAULT NULL,
    p_officename varchar DEFAULT NULL)
RETURNS TABLE (officeid int)
LANGUAGE plpgsql AS $$
BEGIN
    -- the Office screen shows the name read only: a save without one keeps the office's name
    IF p_officeid IS NULL THEN
        INSERT INTO office (emailsignature, engagementletteracceptancetext, engagementletteracceptanceurl, engagementletterinformationtext, engagementletterinformationurl, engagementlettertermstext, engagementlettertermsurl, phoneno, currencyid, emailremoteserverid, engagementlettertermsinfotext, engagementlettertermsemailtext, officename, addedbyuid)
        VALUES (p_emailsignature, p_engagementletteracceptancetext, p_engagementletteracceptanceurl, p_engagementletterinformationtext, p_engagementletterinformationurl, p_engagementlettertermstext, p_engagementlettertermsurl, p_phoneno, p_currencyid, p_emailremoteserverid, p_engagementlettertermsinfotext, p_engagementlettertermsemailtext, p_officename, NULL)
        RETURNING office.officeid INTO p_officeid;
    ELSE
        UPDATE office SET emailsignature = p_emailsignature,
            engagementletteracceptancetext = p_engagementletteracceptancetext,
            engagementletteracceptanceurl = p_engagementletteracceptanceurl,
            engagementletterinformationtext = p_engagementletterinformationtext,
            engagementletterinformationurl = p_engagementletterinformationurl,
            engagementlettertermstext = p_engagementlettertermstext,
            engagementlettertermsurl = p_engagementlettertermsurl,
            phoneno = p_phoneno,
            currencyid = p_currencyid,
            emailremoteserverid = p_emailremoteserverid,
            engagementlettertermsinfotext = p_engagementlettertermsinfotext,
            engagementlettertermsemailtext = p_engagementlettertermsemailtext,
            officename = COALESCE(p_officename, office.officename),
            updatedbyuid = NULL,
            updateddatetime = localtimestamp
        WHERE office.officeid = p_officeid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Office';
        END IF;
    END IF;
    RETURN QUERY SELECT p_officeid;
END $$;

-- usp_SaveProject (save)
CREATE FUNCTION usp_saveproject(
    p_cchformid int DEFAULT NULL,
    p_filingmethodid int DEFAULT NULL,
    p_formqty int DEFAULT NULL,
    p_parentprojectid int DEFAULT NULL,
    p_projectcomplexityid int DEFAULT NULL,
    p_projectid int DEFAULT NULL,
    p_projectname varchar DEFAULT NULL,
    p_projecttypeid int DEFAULT NULL,
    p_taxyearfrom int DEFAULT NULL,
    p_taxyearto int DEFAULT NULL,
    p_projectcomplexitynotes varchar DEFAULT NULL,
    p_clientid int DEFAULT NULL,
    p_isurgent boolean DEFAULT NULL,
    p_notes varchar DEFAULT NULL,
    p_legacyprojectid int DEFAULT NULL)
RETURNS TABLE (projectid int)
LANGUAGE plpgsql AS $$
DECLARE
    v_duedate date;
BEGIN
    -- the due date the project type gives for the last tax year (its day and month, the years after)
    SELECT make_date(COALESCE(p_taxyearto, p_taxyearfrom) + COALESCE(pt.defaultdueyearoffset, 1), pt.defaultduemonthid,
                     least(pt.defaultdueday, extract(day FROM (make_date(COALESCE(p_taxyearto, p_taxyearfrom) + COALESCE(pt.defaultdueyearoffset, 1), pt.defaultduemonthid, 1) + interval '1 month - 1 day'))::int))
    INTO v_duedate
    FROM projecttype pt
    WHERE pt.projecttypeid = p_projecttypeid AND pt.defaultduemonthid BETWEEN 1 AND 12 AND pt.defaultdueday > 0
      AND COALESCE(p_taxyearto, p_taxyearfrom) IS NOT NULL;
    IF p_projectid IS NULL THEN
        -- a new project takes its client's office and workflow type, starts at the workflow's
        -- initial status with the client's tax contact (as Tax Contact Coordinator)
        INSERT INTO project (cchformid, filingmethodid, formqty, parentprojectid, projectcomplexityid, projectname, projecttypeid, taxyearfrom, taxyearto, projectcomplexitynotes, clientid, isurgent, notes, legacyprojectid,
            officeid, workflowtypeid, assignedtoworkflowstatusid, assignedtoteamroleid, assignedtouid, originalduedate, compositeduedate, isnotcomplete, addedbyuid)
        SELECT p_cchformid, p_filingmethodid, p_formqty, p_parentprojectid, p_projectcomplexityid, p_projectname, p_projecttypeid, p_taxyearfrom, p_taxyearto, p_projectcomplexitynotes, p_clientid, COALESCE(p_isurgent, false), p_notes, p_legacyprojectid,
            c.officeid, COALESCE(c.workflowtypeid, o.workflowtypeid),
            (SELECT s.workflowstatusid FROM workflowstatus s WHERE s.isinitial AND s.isactive ORDER BY s.sortorder, s.workflowstatusid LIMIT 1),
            1, c.taxcontactuid, v_duedate, v_duedate, true, NULL
        FROM (SELECT 1) x
        LEFT JOIN client c ON c.clientid = p_clientid
        LEFT JOIN office o ON o.officeid = c.officeid
        RETURNING project.projectid INTO p_projectid;
    ELSE
        UPDATE project SET cchformid = p_cchformid,
            filingmethodid = p_filingmethodid,
            formqty = p_formqty,
            parentprojectid = p_parentprojectid,
            projectcomplexityid = p_projectcomplexityid,
            projectname = p_projectname,
            projecttypeid = p_projecttypeid,
            taxyearfrom = p_taxyearfrom,
            taxyearto = p_taxyearto,
            projectcomplexitynotes = p_projectcomplexitynotes,
            clientid = p_clientid,
            isurgent = COALESCE(p_isurgent, false),
            notes = p_notes,
            legacyprojectid = p_legacyprojectid,
            originalduedate = COALESCE(v_duedate, project.originalduedate),
            compositeduedate = CASE WHEN project.compositeduedate IS NOT DISTINCT FROM project.originalduedate
                                    THEN COALESCE(v_duedate, project.originalduedate) ELSE project.compositeduedate END,
            updatedbyuid = NULL,
            updateddatetime = localtimestamp
        WHERE project.projectid = p_projectid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Project';
        END IF;
    END IF;
    RETURN QUERY SELECT p_projectid;
END $$;

-- usp_SaveProject_AssignedToUID (save-variant)
CREATE FUNCTION usp_saveproject_assignedtouid(
    p_assignedtouid int DEFAULT NULL,
    p_projectid int DEFAULT NULL)
RETURNS TABLE (projectid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_projectid IS NULL THEN
        INSERT INTO project (assignedtouid, addedbyuid)
        VALUES (p_assignedtouid, NULL)
        RETURNING project.projectid INTO p_projectid;
    ELSE
        UPDATE project SET assignedtouid = p_assignedtouid,
            updatedbyuid = NULL,
            updateddatetime = localtimestamp
        WHERE project.projectid = p_projectid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Project';
        END IF;
    END IF;
    RETURN QUERY SELECT p_projectid;
END $$;

-- usp_SaveProjectAction (save)
CREATE FUNCTION usp_saveprojectaction(
    p_projectactionid int DEFAULT NULL,
    p_projectid int DEFAULT NULL,
    p_workflowactionid int DEFAULT NULL,
    p_assigntouid int DEFAULT NULL,
    p_isoverrideaddedby boolean DEFAULT NULL,
    p_overrideaddedbyuid int DEFAULT NULL,
    p_overrideaddeddatetime timestamp DEFAULT NULL)
RETURNS TABLE (projectactionid int)
LANGUAGE plpgsql AS $$
DECLARE
    v_action workflowaction%ROWTYPE;
    v_project project%ROWTYPE;
    v_iscomplete boolean;
BEGIN
    IF p_projectactionid IS NULL THEN
        SELECT * INTO v_action FROM workflowaction a WHERE a.workflowactionid = p_workflowactionid;
        SELECT * INTO v_project FROM project p WHERE p.projectid = p_projectid;
        SELECT COALESCE(s.iscomplete, false) INTO v_iscomplete FROM workflowstatus s WHERE s.workflowstatusid = v_action.assigntoworkflowstatusid;
        INSERT INTO projectaction (projectid, workflowactionid, assigntouid, isoverrideaddedby, overrideaddedbyuid, overrideaddeddatetime,
            workflowstatusid, workflowtypeid, assigntoteamroleid, isnotcomplete, frontloaderuid, addedbyuid)
        VALUES (p_projectid, p_workflowactionid, p_assigntouid, COALESCE(p_isoverrideaddedby, false), p_overrideaddedbyuid, p_overrideaddeddatetime,
            v_project.assignedtoworkflowstatusid, v_project.workflowtypeid, v_action.assigntoteamroleid, NOT COALESCE(v_iscomplete, false),
            CASE WHEN v_action.assigntoteamroleid = 2 THEN p_assigntouid ELSE v_project.frontloaderuid END, NULL)
        RETURNING projectaction.projectactionid INTO p_projectactionid;
        -- the work of a quality-rated team role (Frontloader, Preparer, Reviewer) that is handed on
        -- is to be assessed: one Project Quality to do for the member who held the role
        INSERT INTO projectquality (projectid, clientid, teammemberuid, teamroleid)
        SELECT v_project.projectid, v_project.clientid, v_project.assignedtouid, v_project.assignedtoteamroleid
        FROM teamrole r
        WHERE r.teamroleid = v_project.assignedtoteamroleid AND r.hasqualityrating AND v_project.assignedtouid IS NOT NULL
          AND v_project.assignedtoteamroleid IS DISTINCT FROM v_action.assigntoteamroleid
          AND NOT EXISTS (SELECT FROM projectquality q WHERE q.projectid = v_project.projectid AND q.teamroleid = r.teamroleid
                          AND q.teammemberuid = v_project.assignedtouid);
        -- the project moves to the action's status, team role and assignee
        UPDATE project p SET assignedtoworkflowstatusid = COALESCE(v_action.assigntoworkflowstatusid, p.assignedtoworkflowstatusid),
            assignedtoteamroleid = COALESCE(v_action.assigntoteamroleid, p.assignedtoteamroleid),
            assignedtouid = CASE WHEN v_iscomplete THEN NULL ELSE p_assigntouid END,
            teammemberuid = COALESCE(p_assigntouid, p.teammemberuid),
            teamroleid = COALESCE(v_action.assigntoteamroleid, p.teamroleid),
            frontloaderuid = CASE WHEN v_action.assigntoteamroleid = 2 THEN p_assigntouid ELSE p.frontloaderuid END,
            iscomplete = COALESCE(v_iscomplete, false), isnotcomplete = NOT COALESCE(v_iscomplete, false),
            completeddate = CASE WHEN v_iscomplete THEN current_date END,
            updateddatetime = localtimestamp
        WHERE p.projectid = p_projectid;
    ELSE
        UPDATE projectaction SET projectid = p_projectid,
            workflowactionid = p_workflowactionid,
            assigntouid = p_assigntouid,
            isoverrideaddedby = COALESCE(p_isoverrideaddedby, false),
            overrideaddedbyuid = p_overrideaddedbyuid,
            overrideaddeddatetime = p_overrideaddeddatetime,
            updatedbyuid = NULL,
            updateddatetime = localtimestamp
        WHERE projectaction.projectactionid = p_projectactionid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Project Action';
        END IF;
        -- a change to the project's last action changes whom the project is assigned to
        UPDATE project p SET assignedtouid = p_assigntouid, updateddatetime = localtimestamp
        WHERE p.projectid = p_projectid AND NOT p.iscomplete
          AND p_projectactionid = (SELECT max(a.projectactionid) FROM projectaction a WHERE a.projectid = p_projectid);
    END IF;
    RETURN QUERY SELECT p_projectactionid;
END $$;

-- usp_SaveProjectComplexityValue (save)
CREATE FUNCTION usp_saveprojectcomplexityvalue(
    p_maxvalue int DEFAULT NULL,
    p_minvalue int DEFAULT NULL,
    p_projectcomplexityid int DEFAULT NULL,
    p_projectcomplexitytypeid int DEFAULT NULL,
    p_projectcomplexityvalueid int DEFAULT NULL)
RETURNS TABLE (projectcomplexityvalueid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_projectcomplexityvalueid IS NULL THEN
        INSERT INTO projectcomplexityvalue (maxvalue, minvalue, projectcomplexityid, projectcomplexitytypeid, addedbyuid)
        VALUES (p_maxvalue, p_minvalue, p_projectcomplexityid, p_projectcomplexitytypeid, NULL)
        RETURNING projectcomplexityvalue.projectcomplexityvalueid INTO p_projectcomplexityvalueid;
    ELSE
        UPDATE projectcomplexityvalue SET maxvalue = p_maxvalue,
            minvalue = p_minvalue,
            projectcomplexityid = p_projectcomplexityid,
            projectcomplexitytypeid = p_projectcomplexitytypeid,
            updatedbyuid = NULL,
            updateddatetime = localtimestamp
        WHERE projectcomplexityvalue.projectcomplexityvalueid = p_projectcomplexityvalueid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Project Complexity Value';
        END IF;
    END IF;
    RETURN QUERY SELECT p_projectcomplexityvalueid;
END $$;

-- usp_SaveProjectPrice (save)
CREATE FUNCTION usp_saveprojectprice(
    p_calendaryear int DEFAULT NULL,
    p_currencyid int DEFAULT NULL,
    p_projectcomplexityid int DEFAULT NULL,
    p_projectpriceid int DEFAULT NULL,
    p_projecttypeid int DEFAULT NULL,
    p_standardprice numeric DEFAULT NULL)
RETURNS TABLE (projectpriceid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_projectpriceid IS NULL THEN
        INSERT INTO projectprice (calendaryear, currencyid, projectcomplexityid, projecttypeid, standardprice, addedbyuid)
        VALUES (p_calendaryear, p_currencyid, p_projectcomplexityid, p_projecttypeid, p_standardprice, NULL)
        RETURNING projectprice.projectpriceid INTO p_projectpriceid;
    ELSE
        UPDATE projectprice SET calendaryear = p_calendaryear,
            currencyid = p_currencyid,
            projectcomplexityid = p_projectcomplexityid,
            projecttypeid = p_projecttypeid,
            standardprice = p_standardprice,
            updatedbyuid = NULL,
            updateddatetime = localtimestamp
        WHERE projectprice.projectpriceid = p_projectpriceid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Project Price';
        END IF;
    END IF;
    RETURN QUERY SELECT p_projectpriceid;
END $$;

-- usp_SaveProjectQuality (save)
CREATE FUNCTION usp_saveprojectquality(
    p_assessmentnotes varchar DEFAULT NULL,
    p_commsqualityratingid int DEFAULT NULL,
    p_paperqualityratingid int DEFAULT NULL,
    p_projectqualityid int DEFAULT NULL,
    p_workqualityratingid int DEFAULT NULL)
RETURNS TABLE (projectqualityid int)
LANGUAGE plpgsql AS $$
BEGIN
    -- An assessment with all three ratings is complete. Its assessor is the member who took the
    -- project over from the assessed one (the project's assignee when it is rated): the database
    -- is reached under one login, so the signed-in user is not known here.
    IF p_projectqualityid IS NULL THEN
        INSERT INTO projectquality (assessmentnotes, commsqualityratingid, paperqualityratingid, workqualityratingid, addedbyuid)
        VALUES (p_assessmentnotes, p_commsqualityratingid, p_paperqualityratingid, p_workqualityratingid, NULL)
        RETURNING projectquality.projectqualityid INTO p_projectqualityid;
    ELSE
        UPDATE projectquality q SET assessmentnotes = p_assessmentnotes,
            commsqualityratingid = p_commsqualityratingid,
            paperqualityratingid = p_paperqualityratingid,
            workqualityratingid = p_workqualityratingid,
            updatedbyuid = NULL,
            updateddatetime = localtimestamp
        WHERE q.projectqualityid = p_projectqualityid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Project Quality';
        END IF;
    END IF;
    UPDATE projectquality q SET
        isprojectcomplete = (p_commsqualityratingid IS NOT NULL AND p_paperqualityratingid IS NOT NULL AND p_workqualityratingid IS NOT NULL),
        completeddatetime = CASE WHEN p_commsqualityratingid IS NOT NULL AND p_paperqualityratingid IS NOT NULL AND p_workqualityratingid IS NOT NULL
                                 THEN COALESCE(q.completeddatetime, localtimestamp) END,
        completedbyuid = CASE WHEN p_commsqualityratingid IS NOT NULL AND p_paperqualityratingid IS NOT NULL AND p_workqualityratingid IS NOT NULL
                              THEN COALESCE(q.completedbyuid, (SELECT p.assignedtouid FROM project p WHERE p.projectid = q.projectid)) END,
        projectcompleteddate = (SELECT p.completeddate FROM project p WHERE p.projectid = q.projectid)
    WHERE q.projectqualityid = p_projectqualityid;
    RETURN QUERY SELECT p_projectqualityid;
END $$;

-- usp_SaveProjectType (save)
CREATE FUNCTION usp_saveprojecttype(
    p_defaultdueday int DEFAULT NULL,
    p_defaultduemonthid int DEFAULT NULL,
    p_defaultfilingmethodid int DEFAULT NULL,
    p_hasparentproject boolean DEFAULT NULL,
    p_isactive boolean DEFAULT NULL,
    p_ismultiyear boolean DEFAULT NULL,
    p_projecttypecode varchar DEFAULT NULL,
    p_projecttypeid int DEFAULT NULL,
    p_projecttypename varchar DEFAULT NULL,
    p_taxauthorityid int DEFAULT NULL,
    p_defaultdueyearoffset int DEFAULT NULL)
RETURNS TABLE (projecttypeid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF COALESCE(trim(p_projecttypename), '') = '' THEN
        RAISE EXCEPTION '* The Project Type name is required';
    END IF;
    IF EXISTS (SELECT FROM projecttype x WHERE lower(x.projecttypename) = lower(trim(p_projecttypename))
               AND x.projecttypeid IS DISTINCT FROM p_projecttypeid) THEN
        RAISE EXCEPTION '* A Project Type named ''%'' already exists', trim(p_projecttypename);
    END IF;
    IF p_projecttypeid IS NULL THEN
        INSERT INTO projecttype (defaultdueday, defaultduemonthid, defaultfilingmethodid, hasparentproject, isactive, ismultiyear, projecttypecode, projecttypename, taxauthorityid, defaultdueyearoffset, addedbyuid)
        VALUES (p_defaultdueday, p_defaultduemonthid, p_defaultfilingmethodid, COALESCE(p_hasparentproject, false), COALESCE(p_isactive, false), COALESCE(p_ismultiyear, false), p_projecttypecode, p_projecttypename, p_taxauthorityid, p_defaultdueyearoffset, NULL)
        RETURNING projecttype.projecttypeid INTO p_projecttypeid;
    ELSE
        UPDATE projecttype SET defaultdueday = p_defaultdueday,
            defaultduemonthid = p_defaultduemonthid,
            defaultfilingmethodid = p_defaultfilingmethodid,
            hasparentproject = COALESCE(p_hasparentproject, false),
            isactive = COALESCE(p_isactive, false),
            ismultiyear = COALESCE(p_ismultiyear, false),
            projecttypecode = p_projecttypecode,
            projecttypename = p_projecttypename,
            taxauthorityid = p_taxauthorityid,
            defaultdueyearoffset = p_defaultdueyearoffset,
            updatedbyuid = NULL,
            updateddatetime = localtimestamp
        WHERE projecttype.projecttypeid = p_projecttypeid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Project Type';
        END IF;
    END IF;
    RETURN QUERY SELECT p_projecttypeid;
END $$;

-- usp_SaveProjectTypeExtensionType (save)
CREATE FUNCTION usp_saveprojecttypeextensiontype(
    p_extensiontypeid int DEFAULT NULL,
    p_projecttypeextensiontypeid int DEFAULT NULL,
    p_projecttypeid int DEFAULT NULL)
RETURNS TABLE (projecttypeextensiontypeid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_projecttypeextensiontypeid IS NULL THEN
        INSERT INTO projecttypeextensiontype (extensiontypeid, projecttypeid, addedbyuid)
        VALUES (p_extensiontypeid, p_projecttypeid, NULL)
        RETURNING projecttypeextensiontype.projecttypeextensiontypeid INTO p_projecttypeextensiontypeid;
    ELSE
        UPDATE projecttypeextensiontype SET extensiontypeid = p_extensiontypeid,
            projecttypeid = p_projecttypeid,
            updatedbyuid = NULL,
            updateddatetime = localtimestamp
        WHERE projecttypeextensiontype.projecttypeextensiontypeid = p_projecttypeextensiontypeid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Project Type Extension Type';
        END IF;
    END IF;
    RETURN QUERY SELECT p_projecttypeextensiontypeid;
END $$;

-- usp_SaveQualityDesc (save)
CREATE FUNCTION usp_savequalitydesc(
    p_qualitydescid int DEFAULT NULL,
    p_teamroleid int DEFAULT NULL,
    p_jobtitlegroupid int DEFAULT NULL,
    p_commsqualitydesc varchar DEFAULT NULL,
    p_paperqualitydesc varchar DEFAULT NULL,
    p_workqualitydesc varchar DEFAULT NULL)
RETURNS TABLE (qualitydescid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_qualitydescid IS NULL THEN
        INSERT INTO qualitydesc (teamroleid, jobtitlegroupid, commsqualitydesc, paperqualitydesc, workqualitydesc, addedbyuid)
        VALUES (p_teamroleid, p_jobtitlegroupid, p_commsqualitydesc, p_paperqualitydesc, p_workqualitydesc, NULL)
        RETURNING qualitydesc.qualitydescid INTO p_qualitydescid;
    ELSE
        UPDATE qualitydesc SET teamroleid = p_teamroleid,
            jobtitlegroupid = p_jobtitlegroupid,
            commsqualitydesc = p_commsqualitydesc,
            paperqualitydesc = p_paperqualitydesc,
            workqualitydesc = p_workqualitydesc,
            updatedbyuid = NULL,
            updateddatetime = localtimestamp
        WHERE qualitydesc.qualitydescid = p_qualitydescid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Quality Desc';
        END IF;
    END IF;
    RETURN QUERY SELECT p_qualitydescid;
END $$;

-- usp_SaveServiceLine (save)
CREATE FUNCTION usp_saveserviceline(
    p_inhousekpidays int DEFAULT NULL,
    p_servicelineid int DEFAULT NULL)
RETURNS TABLE (servicelineid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_servicelineid IS NULL THEN
        INSERT INTO serviceline (inhousekpidays, addedbyuid)
        VALUES (p_inhousekpidays, NULL)
        RETURNING serviceline.servicelineid INTO p_servicelineid;
    ELSE
        UPDATE serviceline SET inhousekpidays = p_inhousekpidays,
            updatedbyuid = NULL,
            updateddatetime = localtimestamp
        WHERE serviceline.servicelineid = p_servicelineid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Service Line';
        END IF;
    END IF;
    RETURN QUERY SELECT p_servicelineid;
END $$;

-- usp_SaveServiceLineRole (save)
CREATE FUNCTION usp_saveservicelinerole(
    p_rolekpidays int DEFAULT NULL,
    p_servicelineroleid int DEFAULT NULL)
RETURNS TABLE (servicelineroleid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_servicelineroleid IS NULL THEN
        INSERT INTO servicelinerole (rolekpidays, addedbyuid)
        VALUES (p_rolekpidays, NULL)
        RETURNING servicelinerole.servicelineroleid INTO p_servicelineroleid;
    ELSE
        UPDATE servicelinerole SET rolekpidays = p_rolekpidays,
            updatedbyuid = NULL,
            updateddatetime = localtimestamp
        WHERE servicelinerole.servicelineroleid = p_servicelineroleid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Service Line Role';
        END IF;
    END IF;
    RETURN QUERY SELECT p_servicelineroleid;
END $$;

-- usp_SaveTeamHoliday (save)
CREATE FUNCTION usp_saveteamholiday(
    p_holidaydate date DEFAULT NULL,
    p_holidayname varchar DEFAULT NULL,
    p_locationid int DEFAULT NULL,
    p_teamholidayid int DEFAULT NULL)
RETURNS TABLE (teamholidayid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_teamholidayid IS NULL THEN
        INSERT INTO teamholiday (holidaydate, holidayname, locationid, addedbyuid)
        VALUES (p_holidaydate, p_holidayname, p_locationid, NULL)
        RETURNING teamholiday.teamholidayid INTO p_teamholidayid;
    ELSE
        UPDATE teamholiday SET holidaydate = p_holidaydate,
            holidayname = p_holidayname,
            locationid = p_locationid,
            updatedbyuid = NULL,
            updateddatetime = localtimestamp
        WHERE teamholiday.teamholidayid = p_teamholidayid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Team Holiday';
        END IF;
    END IF;
    RETURN QUERY SELECT p_teamholidayid;
END $$;

-- usp_SaveTeamLeave (save)
CREATE FUNCTION usp_saveteamleave(
    p_fromdate date DEFAULT NULL,
    p_leavetypeid int DEFAULT NULL,
    p_requestdate date DEFAULT NULL,
    p_teamleaveid int DEFAULT NULL,
    p_teammemberuid int DEFAULT NULL,
    p_todate date DEFAULT NULL,
    p_leaveyear int DEFAULT NULL,
    p_teamholidayid int DEFAULT NULL,
    p_noofhours numeric DEFAULT NULL)
RETURNS TABLE (teamleaveid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_teamleaveid IS NULL THEN
        INSERT INTO teamleave (fromdate, leavetypeid, requestdate, teammemberuid, todate, leaveyear, teamholidayid, noofhours, addedbyuid)
        VALUES (p_fromdate, p_leavetypeid, p_requestdate, p_teammemberuid, p_todate, p_leaveyear, p_teamholidayid, p_noofhours, NULL)
        RETURNING teamleave.teamleaveid INTO p_teamleaveid;
    ELSE
        UPDATE teamleave SET fromdate = p_fromdate,
            leavetypeid = p_leavetypeid,
            requestdate = p_requestdate,
            teammemberuid = p_teammemberuid,
            todate = p_todate,
            leaveyear = p_leaveyear,
            teamholidayid = p_teamholidayid,
            noofhours = p_noofhours,
            updatedbyuid = NULL,
            updateddatetime = localtimestamp
        WHERE teamleave.teamleaveid = p_teamleaveid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Team Leave';
        END IF;
    END IF;
    RETURN QUERY SELECT p_teamleaveid;
END $$;

-- usp_SaveTeamLeaveAllowance (save)
CREATE FUNCTION usp_saveteamleaveallowance(
    p_leaveallowance int DEFAULT NULL,
    p_sickleaveallowance int DEFAULT NULL,
    p_teamleaveallowanceid int DEFAULT NULL)
RETURNS TABLE (teamleaveallowanceid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_teamleaveallowanceid IS NULL THEN
        INSERT INTO teamleaveallowance (leaveallowance, sickleaveallowance, addedbyuid)
        VALUES (p_leaveallowance, p_sickleaveallowance, NULL)
        RETURNING teamleaveallowance.teamleaveallowanceid INTO p_teamleaveallowanceid;
    ELSE
        UPDATE teamleaveallowance SET leaveallowance = p_leaveallowance,
            sickleaveallowance = p_sickleaveallowance,
            updatedbyuid = NULL,
            updateddatetime = localtimestamp
        WHERE teamleaveallowance.teamleaveallowanceid = p_teamleaveallowanceid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Team Leave Allowance';
        END IF;
    END IF;
    RETURN QUERY SELECT p_teamleaveallowanceid;
END $$;

-- usp_SaveTeamLeaveBlackout (save)
CREATE FUNCTION usp_saveteamleaveblackout(
    p_fromdate date DEFAULT NULL,
    p_teamleaveblackoutid int DEFAULT NULL,
    p_todate date DEFAULT NULL)
RETURNS TABLE (teamleaveblackoutid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_teamleaveblackoutid IS NULL THEN
        INSERT INTO teamleaveblackout (fromdate, todate, addedbyuid)
        VALUES (p_fromdate, p_todate, NULL)
        RETURNING teamleaveblackout.teamleaveblackoutid INTO p_teamleaveblackoutid;
    ELSE
        UPDATE teamleaveblackout SET fromdate = p_fromdate,
            todate = p_todate,
            updatedbyuid = NULL,
            updateddatetime = localtimestamp
        WHERE teamleaveblackout.teamleaveblackoutid = p_teamleaveblackoutid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Team Leave Blackout';
        END IF;
    END IF;
    RETURN QUERY SELECT p_teamleaveblackoutid;
END $$;

-- usp_SaveTimesheet (save)
CREATE FUNCTION usp_savetimesheet(
    p_costcentreid int DEFAULT NULL,
    p_projectid int DEFAULT NULL,
    p_teammemberuid int DEFAULT NULL,
    p_timesheetdate date DEFAULT NULL,
    p_timesheethours numeric DEFAULT NULL,
    p_timesheetid int DEFAULT NULL,
    p_timesheettypeid int DEFAULT NULL,
    p_timesheetsubtypeid int DEFAULT NULL)
RETURNS TABLE (timesheetid int)
LANGUAGE plpgsql AS $$
BEGIN
    -- the entry keeps its project's client and its type's flags, which the editor reads back
    IF p_timesheetid IS NULL THEN
        INSERT INTO timesheet (costcentreid, projectid, teammemberuid, timesheetdate, timesheethours, timesheettypeid, timesheetsubtypeid, clientid, isinternal, isproject, addedbyuid)
        VALUES (p_costcentreid, p_projectid, p_teammemberuid, p_timesheetdate, p_timesheethours, p_timesheettypeid, p_timesheetsubtypeid,
            (SELECT p.clientid FROM project p WHERE p.projectid = p_projectid),
            COALESCE((SELECT tt.isinternal FROM timesheettype tt WHERE tt.timesheettypeid = p_timesheettypeid), false),
            COALESCE((SELECT tt.isproject FROM timesheettype tt WHERE tt.timesheettypeid = p_timesheettypeid), false), NULL)
        RETURNING timesheet.timesheetid INTO p_timesheetid;
    ELSE
        UPDATE timesheet SET costcentreid = p_costcentreid,
            projectid = p_projectid,
            teammemberuid = p_teammemberuid,
            timesheetdate = p_timesheetdate,
            timesheethours = p_timesheethours,
            timesheettypeid = p_timesheettypeid,
            timesheetsubtypeid = p_timesheetsubtypeid,
            clientid = (SELECT p.clientid FROM project p WHERE p.projectid = p_projectid),
            isinternal = COALESCE((SELECT tt.isinternal FROM timesheettype tt WHERE tt.timesheettypeid = p_timesheettypeid), false),
            isproject = COALESCE((SELECT tt.isproject FROM timesheettype tt WHERE tt.timesheettypeid = p_timesheettypeid), false),
            updatedbyuid = NULL,
            updateddatetime = localtimestamp
        WHERE timesheet.timesheetid = p_timesheetid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Timesheet';
        END IF;
    END IF;
    RETURN QUERY SELECT p_timesheetid;
END $$;

-- usp_SaveWorkflowAction (save)
CREATE FUNCTION usp_saveworkflowaction(
    p_workflowactionid int DEFAULT NULL,
    p_workflowactionname varchar DEFAULT NULL,
    p_workflowstatusid int DEFAULT NULL,
    p_isactive boolean DEFAULT NULL,
    p_assigntoteamroleid int DEFAULT NULL,
    p_assigntoworkflowstatusid int DEFAULT NULL,
    p_workflowtypeid int DEFAULT NULL,
    p_isreviewerqualityreq boolean DEFAULT NULL,
    p_issignerqualityreq boolean DEFAULT NULL)
RETURNS TABLE (workflowactionid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF COALESCE(trim(p_workflowactionname), '') = '' THEN
        RAISE EXCEPTION '* The Workflow Action name is required';
    END IF;
    IF EXISTS (SELECT FROM workflowaction x WHERE lower(x.workflowactionname) = lower(trim(p_workflowactionname))
               AND x.workflowactionid IS DISTINCT FROM p_workflowactionid AND x.workflowtypeid IS NOT DISTINCT FROM p_workflowtypeid) THEN
        RAISE EXCEPTION '* A Workflow Action named ''%'' already exists', trim(p_workflowactionname);
    END IF;
    IF p_workflowactionid IS NULL THEN
        INSERT INTO workflowaction (workflowactionname, workflowstatusid, isactive, assigntoteamroleid, assigntoworkflowstatusid, workflowtypeid, isreviewerqualityreq, issignerqualityreq, addedbyuid)
        VALUES (p_workflowactionname, p_workflowstatusid, COALESCE(p_isactive, false), p_assigntoteamroleid, p_assigntoworkflowstatusid, p_workflowtypeid, COALESCE(p_isreviewerqualityreq, false), COALESCE(p_issignerqualityreq, false), NULL)
        RETURNING workflowaction.workflowactionid INTO p_workflowactionid;
    ELSE
        UPDATE workflowaction SET workflowactionname = p_workflowactionname,
            workflowstatusid = p_workflowstatusid,
            isactive = COALESCE(p_isactive, false),
            assigntoteamroleid = p_assigntoteamroleid,
            assigntoworkflowstatusid = p_assigntoworkflowstatusid,
            workflowtypeid = p_workflowtypeid,
            isreviewerqualityreq = COALESCE(p_isreviewerqualityreq, false),
            issignerqualityreq = COALESCE(p_issignerqualityreq, false),
            updatedbyuid = NULL,
            updateddatetime = localtimestamp
        WHERE workflowaction.workflowactionid = p_workflowactionid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Workflow Action';
        END IF;
    END IF;
    RETURN QUERY SELECT p_workflowactionid;
END $$;

-- usp_SaveWorkflowStatus (save)
CREATE FUNCTION usp_saveworkflowstatus(
    p_iscomplete boolean DEFAULT NULL,
    p_isinhouse boolean DEFAULT NULL,
    p_workflowstatusid int DEFAULT NULL,
    p_workflowstatusname varchar DEFAULT NULL,
    p_sortorder int DEFAULT NULL,
    p_isactive boolean DEFAULT NULL,
    p_isworkable boolean DEFAULT NULL)
RETURNS TABLE (workflowstatusid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF COALESCE(trim(p_workflowstatusname), '') = '' THEN
        RAISE EXCEPTION '* The Workflow Status name is required';
    END IF;
    IF EXISTS (SELECT FROM workflowstatus x WHERE lower(x.workflowstatusname) = lower(trim(p_workflowstatusname))
               AND x.workflowstatusid IS DISTINCT FROM p_workflowstatusid) THEN
        RAISE EXCEPTION '* A Workflow Status named ''%'' already exists', trim(p_workflowstatusname);
    END IF;
    IF p_workflowstatusid IS NULL THEN
        INSERT INTO workflowstatus (iscomplete, isinhouse, workflowstatusname, sortorder, isactive, isworkable, addedbyuid)
        VALUES (COALESCE(p_iscomplete, false), COALESCE(p_isinhouse, false), p_workflowstatusname, p_sortorder, COALESCE(p_isactive, false), COALESCE(p_isworkable, false), NULL)
        RETURNING workflowstatus.workflowstatusid INTO p_workflowstatusid;
    ELSE
        UPDATE workflowstatus SET iscomplete = COALESCE(p_iscomplete, false),
            isinhouse = COALESCE(p_isinhouse, false),
            workflowstatusname = p_workflowstatusname,
            sortorder = p_sortorder,
            isactive = COALESCE(p_isactive, false),
            isworkable = COALESCE(p_isworkable, false),
            updatedbyuid = NULL,
            updateddatetime = localtimestamp
        WHERE workflowstatus.workflowstatusid = p_workflowstatusid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Workflow Status';
        END IF;
    END IF;
    RETURN QUERY SELECT p_workflowstatusid;
END $$;
