-- Procedures of part P2-security: plain Gets (a select with the filters as parameters), Saves
-- (insert or update, handing the key back as the InputOutput column) and Deletes.

-- usp_DeleteDBUserTeamRole (delete)
CREATE FUNCTION usp_deletedbuserteamrole(
    p_dbuserteamroleid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM dbuserteamrole WHERE dbuserteamrole.dbuserteamroleid = p_dbuserteamroleid;
$$;

-- usp_GetDBUser_Internal (get-special)
CREATE FUNCTION usp_getdbuser_internal(
    p_dbuserid int DEFAULT NULL)
RETURNS TABLE (cchreportname varchar, coachuid int, dbuserid int, displayname varchar, emailaddress varchar, isactive boolean, jobtitleid int, leaveapproveruid int, locationid int, phoneno varchar, usergroupid int, userinitials varchar, username varchar, userroleid int, workinghours int, workpatternid int, assignedprojectcount int, isworkingtodayortomorrow boolean, nextworkingdate date, enddate date, startdate date, alternativeleaveapproveruid int, isleaveapprover boolean, hastwofactor boolean, userteamrolecount int, cafno varchar, cpano varchar, ptinno varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.cchreportname::varchar AS cchreportname,
           t.coachuid::int AS coachuid,
           t.dbuserid::int AS dbuserid,
           t.displayname::varchar AS displayname,
           t.emailaddress::varchar AS emailaddress,
           COALESCE(t.isactive, false) AS isactive,
           t.jobtitleid::int AS jobtitleid,
           t.leaveapproveruid::int AS leaveapproveruid,
           t.locationid::int AS locationid,
           t.phoneno::varchar AS phoneno,
           t.usergroupid::int AS usergroupid,
           t.userinitials::varchar AS userinitials,
           t.username::varchar AS username,
           t.userroleid::int AS userroleid,
           t.workinghours::int AS workinghours,
           t.workpatternid::int AS workpatternid,
           (SELECT count(*) FROM project p WHERE p.assignedtouid = t.dbuserid AND NOT p.iscomplete)::int AS assignedprojectcount,
           COALESCE(t.nextworkingdate <= current_date + 1, false) AS isworkingtodayortomorrow,
           t.nextworkingdate::date AS nextworkingdate,
           t.enddate::date AS enddate,
           t.startdate::date AS startdate,
           t.alternativeleaveapproveruid::int AS alternativeleaveapproveruid,
           EXISTS (SELECT FROM dbuser a WHERE t.dbuserid IN (a.leaveapproveruid, a.alternativeleaveapproveruid)) AS isleaveapprover,
           COALESCE(t.hastwofactor, false) AS hastwofactor,
           (SELECT count(*) FROM dbuserteamrole r WHERE r.dbuserid = t.dbuserid)::int AS userteamrolecount,
           t.cafno::varchar AS cafno,
           t.cpano::varchar AS cpano,
           t.ptinno::varchar AS ptinno
    FROM dbuser t
    WHERE (p_dbuserid IS NULL OR t.dbuserid = p_dbuserid)
    ORDER BY t.dbuserid
$$;

-- usp_GetDBUser_Search (get-list)
CREATE FUNCTION usp_getdbuser_search(
    p_dbuserid int DEFAULT NULL,
    p_projectid int DEFAULT NULL,
    p_teamroleid int DEFAULT NULL,
    p_dbsearchtext varchar DEFAULT NULL,
    p_isactive boolean DEFAULT NULL)
RETURNS TABLE (dbuserid int, displayname varchar, locationname varchar, projectid int, teamroleid int, maxprojectcomplexityname varchar, dbuserrankname varchar, assigntoteamrolename varchar, assignedatriskprojectcount int, assignedefficiencyhours numeric, assignedefficiencyhourspercent numeric, assignedprojectcount int, isworkingtomorrowandnotassigned boolean, targetworkloadpercent numeric, nextworkingdate date, teamroleworkloadpercent numeric, totalworkinghours numeric, isactive boolean, trafficlightid int, assignedurgenthours numeric)
LANGUAGE sql STABLE AS $$
    -- A user's workload: the projects assigned to the user and not complete, each weighed by its
    -- form count (hours), against the user's working hours; with a team role, only the users who
    -- hold it, ranked by their share of that role's assigned projects. Percents are fractions (the
    -- grid formats them).
    WITH w AS (
        SELECT t.dbuserid, t.displayname, t.nextworkingdate, t.isactive, t.locationid, t.workinghours,
               r.maxprojectcomplexityid, r.targetworkloadpercent,
               (SELECT count(*) FROM project p WHERE p.assignedtouid = t.dbuserid AND NOT p.iscomplete) AS assigned,
               (SELECT count(*) FROM project p WHERE p.assignedtouid = t.dbuserid AND NOT p.iscomplete AND p.kpistatusid = 3) AS atrisk,
               (SELECT count(*) FROM project p WHERE p.assignedtouid = t.dbuserid AND NOT p.iscomplete AND p.assignedtoteamroleid = p_teamroleid) AS roleassigned,
               (SELECT sum(COALESCE(p.formqty, 1)) FROM project p WHERE p.assignedtouid = t.dbuserid AND NOT p.iscomplete) AS hours,
               (SELECT sum(COALESCE(p.formqty, 1)) FROM project p WHERE p.assignedtouid = t.dbuserid AND NOT p.iscomplete AND p.isurgent) AS urgenthours
        FROM dbuser t
        LEFT JOIN dbuserteamrole r ON r.dbuserid = t.dbuserid AND r.teamroleid = p_teamroleid
        WHERE (p_teamroleid IS NULL OR r.dbuserteamroleid IS NOT NULL)
    ), s AS (
        SELECT w.*, CASE WHEN sum(w.roleassigned) OVER () > 0 THEN round(1.0 * w.roleassigned / sum(w.roleassigned) OVER (), 4) ELSE 0 END AS rolepercent
        FROM w
    )
    SELECT s.dbuserid::int AS dbuserid,
           s.displayname::varchar AS displayname,
           j1.locationname::varchar AS locationname,
           p_projectid AS projectid,
           p_teamroleid AS teamroleid,
           c.projectcomplexityname::varchar AS maxprojectcomplexityname,
           CASE WHEN p_teamroleid IS NOT NULL THEN (rank() OVER (ORDER BY s.rolepercent - COALESCE(s.targetworkloadpercent, 0), s.assigned))::varchar END AS dbuserrankname,
           tr.teamrolename::varchar AS assigntoteamrolename,
           s.atrisk::int AS assignedatriskprojectcount,
           COALESCE(s.hours, 0)::numeric AS assignedefficiencyhours,
           CASE WHEN s.workinghours > 0 THEN round(1.0 * COALESCE(s.hours, 0) / s.workinghours, 4) ELSE 0 END::numeric AS assignedefficiencyhourspercent,
           s.assigned::int AS assignedprojectcount,
           (COALESCE(s.nextworkingdate <= current_date + 1, false) AND s.assigned = 0) AS isworkingtomorrowandnotassigned,
           s.targetworkloadpercent::numeric AS targetworkloadpercent,
           s.nextworkingdate::date AS nextworkingdate,
           s.rolepercent::numeric AS teamroleworkloadpercent,
           s.workinghours::numeric AS totalworkinghours,
           COALESCE(s.isactive, false) AS isactive,
           (CASE WHEN s.targetworkloadpercent IS NOT NULL AND s.rolepercent > s.targetworkloadpercent THEN 3 ELSE 1 END)::int AS trafficlightid,
           COALESCE(s.urgenthours, 0)::numeric AS assignedurgenthours
    FROM s
    LEFT JOIN location j1 ON j1.locationid = s.locationid
    LEFT JOIN projectcomplexity c ON c.projectcomplexityid = s.maxprojectcomplexityid
    LEFT JOIN teamrole tr ON tr.teamroleid = p_teamroleid
    JOIN dbuser t ON t.dbuserid = s.dbuserid
    WHERE (p_dbuserid IS NULL OR t.dbuserid = p_dbuserid)
      AND (p_dbsearchtext IS NULL OR concat_ws(' ', t.emailaddress, t.userinitials, t.username, t.phoneno, t.cchreportname, t.displayname) ILIKE '%' || p_dbsearchtext || '%')
      AND (p_isactive IS NOT TRUE OR t.isactive)
    ORDER BY t.dbuserid
$$;

-- usp_GetDBUser_SimpleList (get-list)
CREATE FUNCTION usp_getdbuser_simplelist(
    p_dbuserid int DEFAULT NULL,
    p_locationid int DEFAULT NULL,
    p_isactive boolean DEFAULT NULL)
RETURNS TABLE (dbuserid int, displayname varchar, locationid int, isactive boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.dbuserid::int AS dbuserid,
           t.displayname::varchar AS displayname,
           t.locationid::int AS locationid,
           COALESCE(t.isactive, false) AS isactive
    FROM dbuser t
    WHERE (p_dbuserid IS NULL OR t.dbuserid = p_dbuserid)
      AND (p_locationid IS NULL OR t.locationid = p_locationid)
      AND (p_isactive IS NOT TRUE OR t.isactive)
    ORDER BY t.dbuserid
$$;

-- usp_GetDBUser_TeamMemberList (get-list)
CREATE FUNCTION usp_getdbuser_teammemberlist(
    p_newalternativeleaveapproveruid int DEFAULT NULL,
    p_newcoachuid int DEFAULT NULL,
    p_newleaveapproveruid int DEFAULT NULL,
    p_teammemberuid int DEFAULT NULL)
RETURNS TABLE (alternativeleaveapproverdisplayname varchar, alternativeleaveapproveruid int, coachdisplayname varchar, dbuserid int, displayname varchar, isselected boolean, leaveapproverdisplayname varchar, leaveapproveruid int, newalternativeleaveapproveruid int, newcoachuid int, newleaveapproveruid int, teammemberuid int)
LANGUAGE sql STABLE AS $$
    -- the users whose coach, leave approver or alternative leave approver is the team member,
    -- with the replacements the screen is about to hand them to
    SELECT j1.displayname::varchar AS alternativeleaveapproverdisplayname,
           t.alternativeleaveapproveruid::int AS alternativeleaveapproveruid,
           j2.displayname::varchar AS coachdisplayname,
           t.dbuserid::int AS dbuserid,
           t.displayname::varchar AS displayname,
           false AS isselected,
           j3.displayname::varchar AS leaveapproverdisplayname,
           t.leaveapproveruid::int AS leaveapproveruid,
           p_newalternativeleaveapproveruid AS newalternativeleaveapproveruid,
           p_newcoachuid AS newcoachuid,
           p_newleaveapproveruid AS newleaveapproveruid,
           p_teammemberuid AS teammemberuid
    FROM dbuser t
    LEFT JOIN dbuser j1 ON j1.dbuserid = t.alternativeleaveapproveruid
    LEFT JOIN dbuser j2 ON j2.dbuserid = t.coachuid
    LEFT JOIN dbuser j3 ON j3.dbuserid = t.leaveapproveruid
    WHERE p_teammemberuid IN (t.alternativeleaveapproveruid, t.coachuid, t.leaveapproveruid)
    ORDER BY t.dbuserid
$$;

-- usp_GetDBUser_TeamRole (get-special)
CREATE FUNCTION usp_getdbuser_teamrole(
    p_isadmin boolean DEFAULT NULL,
    p_issalesperson boolean DEFAULT NULL,
    p_istaxcontact boolean DEFAULT NULL)
RETURNS TABLE (dbuserid int, displayname varchar, isadmin boolean, issalesperson boolean, istaxcontact boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.dbuserid::int AS dbuserid,
           t.displayname::varchar AS displayname,
           COALESCE(EXISTS (SELECT FROM dbuserteamrole x WHERE x.dbuserid = t.dbuserid AND x.teamroleid IN (7, 8)), false) AS isadmin,
           COALESCE(EXISTS (SELECT FROM dbuserteamrole x WHERE x.dbuserid = t.dbuserid AND x.teamroleid IN (9)), false) AS issalesperson,
           COALESCE(EXISTS (SELECT FROM dbuserteamrole x WHERE x.dbuserid = t.dbuserid AND x.teamroleid IN (1)), false) AS istaxcontact
    FROM dbuser t
    WHERE (p_isadmin IS NOT TRUE OR EXISTS (SELECT FROM dbuserteamrole x WHERE x.dbuserid = t.dbuserid AND x.teamroleid IN (7, 8)))
      AND (p_issalesperson IS NOT TRUE OR EXISTS (SELECT FROM dbuserteamrole x WHERE x.dbuserid = t.dbuserid AND x.teamroleid = 9))
      AND (p_istaxcontact IS NOT TRUE OR EXISTS (SELECT FROM dbuserteamrole x WHERE x.dbuserid = t.dbuserid AND x.teamroleid = 1))
    ORDER BY t.dbuserid
$$;

-- usp_GetDBUser_WebEmailVerify (get-special)
CREATE FUNCTION usp_getdbuser_webemailverify(
    p_dbuserid int DEFAULT NULL)
RETURNS TABLE (companyname varchar, compositeusername varchar, displayname varchar, emailaddress varchar, emailremoteserverid int, isadminsignup boolean, isemailaddresschanged boolean, iseustserviceline boolean, officephoneno varchar, replytodisplayname varchar, replytoemailaddress varchar, validationcode varchar, workflowtypename varchar)
LANGUAGE sql STABLE AS $$
    -- a web user is a client's user: the mail goes out under the client's office and workflow
    -- (company), replying to the office's mail server. The database keeps no record of whether an
    -- administrator signed the user up or the address was changed (the web site knows), so
    -- isadminsignup and isemailaddresschanged are false: the plain sign-up text.
    SELECT COALESCE(w.companyname, cf.appnamespace)::varchar AS companyname,
           t.username::varchar AS compositeusername,
           t.displayname::varchar AS displayname,
           t.emailaddress::varchar AS emailaddress,
           COALESCE(t.emailremoteserverid, o.emailremoteserverid, 1)::int AS emailremoteserverid,
           false AS isadminsignup,
           false AS isemailaddresschanged,
           COALESCE(o.iseust, false) AS iseustserviceline,
           o.phoneno::varchar AS officephoneno,
           COALESCE(rs.displayname, cf.appnamespace)::varchar AS replytodisplayname,
           rs.username::varchar AS replytoemailaddress,
           t.validationcode::varchar AS validationcode,
           w.workflowtypename::varchar AS workflowtypename
    FROM dbuser t
    LEFT JOIN client c ON c.dbuserid = t.dbuserid
    LEFT JOIN office o ON o.officeid = c.officeid
    LEFT JOIN workflowtype w ON w.workflowtypeid = COALESCE(c.workflowtypeid, o.workflowtypeid)
    LEFT JOIN remoteserver rs ON rs.remoteserverid = COALESCE(t.emailremoteserverid, o.emailremoteserverid, 1)
    CROSS JOIN (SELECT x.appnamespace FROM config x ORDER BY x.configid LIMIT 1) cf
    WHERE (p_dbuserid IS NULL OR t.dbuserid = p_dbuserid)
    ORDER BY t.dbuserid
$$;

-- usp_GetDBUserTeamRole (get-entity)
CREATE FUNCTION usp_getdbuserteamrole(
    p_dbuserid int DEFAULT NULL)
RETURNS TABLE (dbuserid int, dbuserteamroleid int, maxprojectcomplexityid int, teamroleid int, targetworkloadpercent numeric, taxauthorityid int)
LANGUAGE sql STABLE AS $$
    SELECT t.dbuserid::int AS dbuserid,
           t.dbuserteamroleid::int AS dbuserteamroleid,
           t.maxprojectcomplexityid::int AS maxprojectcomplexityid,
           t.teamroleid::int AS teamroleid,
           t.targetworkloadpercent::numeric AS targetworkloadpercent,
           t.taxauthorityid::int AS taxauthorityid
    FROM dbuserteamrole t
    WHERE (p_dbuserid IS NULL OR t.dbuserid = p_dbuserid)
    ORDER BY t.dbuserteamroleid
$$;

-- usp_Permissions_DeleteDBUser (security)
CREATE FUNCTION usp_permissions_deletedbuser(
    p_dbuserid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    -- the record and all associated data: the user's team roles and leave allowances
    DELETE FROM dbuserteamrole WHERE dbuserteamrole.dbuserid = p_dbuserid;
    DELETE FROM teamleaveallowance WHERE teamleaveallowance.dbuserid = p_dbuserid;
    DELETE FROM dbuser WHERE dbuser.dbuserid = p_dbuserid;
$$;

-- usp_Permissions_GetDBUser_IsAllPasswordResetEmailPending (security)
CREATE FUNCTION usp_permissions_getdbuser_isallpasswordresetemailpending(
    p_dbuserid int DEFAULT NULL)
RETURNS TABLE (compositeusername varchar, dbuserid int, displayname varchar, emailaddress varchar, emailremoteserverid int, iswebpasswordresetrequest boolean, iswebuser boolean, temporarypassword varchar, validationcode varchar)
LANGUAGE sql STABLE AS $$
    -- the users whose password reset e-mail is still to go (status Password Reset Email Pending)
    SELECT t.username::varchar AS compositeusername,
           t.dbuserid::int AS dbuserid,
           t.displayname::varchar AS displayname,
           t.emailaddress::varchar AS emailaddress,
           COALESCE(t.emailremoteserverid, 1)::int AS emailremoteserverid,
           (t.validationcode IS NOT NULL AND t.temporarypassword IS NULL) AS iswebpasswordresetrequest,
           COALESCE(t.iswebuser, false) AS iswebuser,
           t.temporarypassword::varchar AS temporarypassword,
           t.validationcode::varchar AS validationcode
    FROM dbuser t
    WHERE t.dbuserstatusid IN (3, 5, 9)
      AND (p_dbuserid IS NULL OR t.dbuserid = p_dbuserid)
    ORDER BY t.dbuserid
$$;

-- usp_Permissions_GetDBUser_IsTwoFactorAuthenticatorEmailPending (security)
CREATE FUNCTION usp_permissions_getdbuser_istwofactorauthenticatoremailpending(
    p_dbuserid int DEFAULT NULL)
RETURNS TABLE (compositeusername varchar, dbuserid int, emailaddress varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.username::varchar AS compositeusername,
           t.dbuserid::int AS dbuserid,
           t.emailaddress::varchar AS emailaddress
    FROM dbuser t
    WHERE t.dbuserstatusid = 4
      AND (p_dbuserid IS NULL OR t.dbuserid = p_dbuserid)
    ORDER BY t.dbuserid
$$;

-- usp_Permissions_GetDBUser_IsVerifyEmailPending (security)
CREATE FUNCTION usp_permissions_getdbuser_isverifyemailpending(
    p_dbuserid int DEFAULT NULL)
RETURNS TABLE (compositeusername varchar, dbuserid int, emailaddress varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.username::varchar AS compositeusername,
           t.dbuserid::int AS dbuserid,
           t.emailaddress::varchar AS emailaddress
    FROM dbuser t
    WHERE t.dbuserstatusid IN (1, 13)
      AND (p_dbuserid IS NULL OR t.dbuserid = p_dbuserid)
    ORDER BY t.dbuserid
$$;

-- usp_Permissions_GetDBUser_Options (security)
CREATE FUNCTION usp_permissions_getdbuser_options(
    p_dbuserid int DEFAULT NULL,
    p_haschangelog boolean DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (dbuserid int, emailaddress varchar, isactive boolean, userinitials varchar, username varchar, userroleid int, phoneno varchar, jobtitleid int, leaveapproveruid int, locationid int, usergroupid int, workinghours int, workpatternid int, cchreportname varchar, coachuid int, displayname varchar, enddate date, startdate date, alternativeleaveapproveruid int, hastwofactor boolean, cafno varchar, cpano varchar, ptinno varchar, nextworkingdate date, emailremoteserverid int, iswebuser boolean, forcedlogoutdatetime timestamp, lastlogindatetime timestamp)
LANGUAGE sql STABLE AS $$
    SELECT t.dbuserid::int AS dbuserid,
           t.emailaddress::varchar AS emailaddress,
           COALESCE(t.isactive, false) AS isactive,
           t.userinitials::varchar AS userinitials,
           t.username::varchar AS username,
           t.userroleid::int AS userroleid,
           t.phoneno::varchar AS phoneno,
           t.jobtitleid::int AS jobtitleid,
           t.leaveapproveruid::int AS leaveapproveruid,
           t.locationid::int AS locationid,
           t.usergroupid::int AS usergroupid,
           t.workinghours::int AS workinghours,
           t.workpatternid::int AS workpatternid,
           t.cchreportname::varchar AS cchreportname,
           t.coachuid::int AS coachuid,
           t.displayname::varchar AS displayname,
           t.enddate::date AS enddate,
           t.startdate::date AS startdate,
           t.alternativeleaveapproveruid::int AS alternativeleaveapproveruid,
           COALESCE(t.hastwofactor, false) AS hastwofactor,
           t.cafno::varchar AS cafno,
           t.cpano::varchar AS cpano,
           t.ptinno::varchar AS ptinno,
           t.nextworkingdate::date AS nextworkingdate,
           t.emailremoteserverid::int AS emailremoteserverid,
           COALESCE(t.iswebuser, false) AS iswebuser,
           t.forcedlogoutdatetime::timestamp AS forcedlogoutdatetime,
           t.lastlogindatetime::timestamp AS lastlogindatetime
    FROM dbuser t
    WHERE (p_dbuserid IS NULL OR t.dbuserid = p_dbuserid)
    ORDER BY t.dbuserid
$$;

-- usp_Permissions_GetDBUser_SQLServerList (security)
CREATE FUNCTION usp_permissions_getdbuser_sqlserverlist(
    p_isnotsystem boolean DEFAULT NULL)
RETURNS TABLE (dbuserid int, isnotsystem boolean, username varchar, isallpasswordresetemailpending boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.dbuserid::int AS dbuserid,
           COALESCE(t.isnotsystem, false) AS isnotsystem,
           t.username::varchar AS username,
           -- a reset, verification or two-factor e-mail still to go: a missing login waits for it
           COALESCE(t.dbuserstatusid IN (1, 3, 4, 5, 9, 13), false) AS isallpasswordresetemailpending
    FROM dbuser t
    -- the active users who sign in with a SQL login (a web user signs in through the web site)
    WHERE (p_isnotsystem IS NOT TRUE OR t.isnotsystem)
      AND t.isactive AND t.dbusertypeid = 1 AND NOT t.iswebuser
    ORDER BY t.dbuserid
$$;

-- usp_Permissions_GetTwoFactorType (security)
CREATE FUNCTION usp_permissions_gettwofactortype(
    p_twofactortypeid int DEFAULT NULL)
RETURNS TABLE (twofactortypeid int, twofactortypename varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.twofactortypeid::int AS twofactortypeid,
           t.twofactortypename::varchar AS twofactortypename
    FROM twofactortype t
    WHERE (p_twofactortypeid IS NULL OR t.twofactortypeid = p_twofactortypeid)
    ORDER BY t.twofactortypeid
$$;

-- usp_SaveDBUserTeamRole (save)
CREATE FUNCTION usp_savedbuserteamrole(
    p_dbuserid int DEFAULT NULL,
    p_dbuserteamroleid int DEFAULT NULL,
    p_maxprojectcomplexityid int DEFAULT NULL,
    p_teamroleid int DEFAULT NULL,
    p_targetworkloadpercent numeric DEFAULT NULL,
    p_taxauthorityid int DEFAULT NULL)
RETURNS TABLE (dbuserteamroleid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_dbuserteamroleid IS NULL THEN
        INSERT INTO dbuserteamrole (dbuserid, maxprojectcomplexityid, teamroleid, targetworkloadpercent, taxauthorityid, addedbyuid)
        VALUES (p_dbuserid, p_maxprojectcomplexityid, p_teamroleid, p_targetworkloadpercent, p_taxauthorityid, NULL)
        RETURNING dbuserteamrole.dbuserteamroleid INTO p_dbuserteamroleid;
    ELSE
        UPDATE dbuserteamrole SET dbuserid = p_dbuserid,
            maxprojectcomplexityid = p_maxprojectcomplexityid,
            teamroleid = p_teamroleid,
            targetworkloadpercent = p_targetworkloadpercent,
            taxauthorityid = p_taxauthorityid,
            updatedbyuid = NULL,
            updateddatetime = localtimestamp
        WHERE dbuserteamrole.dbuserteamroleid = p_dbuserteamroleid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'DBUser Team Role';
        END IF;
    END IF;
    RETURN QUERY SELECT p_dbuserteamroleid;
END $$;
