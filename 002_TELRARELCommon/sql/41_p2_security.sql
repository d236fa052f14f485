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
RETURNS TABLE (cchreportname varchar, coachuid int, dbuserid int, displayname varchar, emailaddress varchar, isactive boolean, jobtitleid int, leaveapproveruid int, locationid int, phoneno varchar, usergroupid int, userinitials varchar, username varchar, userroleid int, workinghours numeric, workpatternid int, assignedprojectcount int, isworkingtodayortomorrow boolean, nextworkingdate date, enddate date, startdate date, alternativeleaveapproveruid int, isleaveapprover boolean, hastwofactor boolean, userteamrolecount int, cafno varchar, cpano varchar, ptinno varchar)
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
           t.workinghours::numeric AS workinghours,
           t.workpatternid::int AS workpatternid,
           0::int AS assignedprojectcount,
           false AS isworkingtodayortomorrow,
           t.nextworkingdate::date AS nextworkingdate,
           t.enddate::date AS enddate,
           t.startdate::date AS startdate,
           t.alternativeleaveapproveruid::int AS alternativeleaveapproveruid,
           false AS isleaveapprover,
           COALESCE(t.hastwofactor, false) AS hastwofactor,
           0::int AS userteamrolecount,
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
    SELECT t.dbuserid::int AS dbuserid,
           t.displayname::varchar AS displayname,
           j1.locationname::varchar AS locationname,
           NULL::int AS projectid,
           NULL::int AS teamroleid,
           NULL::varchar AS maxprojectcomplexityname,
           NULL::varchar AS dbuserrankname,
           NULL::varchar AS assigntoteamrolename,
           0::int AS assignedatriskprojectcount,
           NULL::numeric AS assignedefficiencyhours,
           NULL::numeric AS assignedefficiencyhourspercent,
           0::int AS assignedprojectcount,
           false AS isworkingtomorrowandnotassigned,
           NULL::numeric AS targetworkloadpercent,
           t.nextworkingdate::date AS nextworkingdate,
           NULL::numeric AS teamroleworkloadpercent,
           NULL::numeric AS totalworkinghours,
           COALESCE(t.isactive, false) AS isactive,
           NULL::int AS trafficlightid,
           NULL::numeric AS assignedurgenthours
    FROM dbuser t
    LEFT JOIN location j1 ON j1.locationid = t.locationid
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
    SELECT j1.displayname::varchar AS alternativeleaveapproverdisplayname,
           t.alternativeleaveapproveruid::int AS alternativeleaveapproveruid,
           j2.displayname::varchar AS coachdisplayname,
           t.dbuserid::int AS dbuserid,
           t.displayname::varchar AS displayname,
           false AS isselected,
           j3.displayname::varchar AS leaveapproverdisplayname,
           t.leaveapproveruid::int AS leaveapproveruid,
           NULL::int AS newalternativeleaveapproveruid,
           NULL::int AS newcoachuid,
           NULL::int AS newleaveapproveruid,
           NULL::int AS teammemberuid
    FROM dbuser t
    LEFT JOIN dbuser j1 ON j1.dbuserid = t.alternativeleaveapproveruid
    LEFT JOIN dbuser j2 ON j2.dbuserid = t.coachuid
    LEFT JOIN dbuser j3 ON j3.dbuserid = t.leaveapproveruid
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
    ORDER BY t.dbuserid
$$;

-- usp_GetDBUser_WebEmailVerify (get-special)
CREATE FUNCTION usp_getdbuser_webemailverify(
    p_dbuserid int DEFAULT NULL)
RETURNS TABLE (companyname varchar, compositeusername varchar, displayname varchar, emailaddress varchar, emailremoteserverid int, isadminsignup boolean, isemailaddresschanged boolean, iseustserviceline boolean, officephoneno varchar, replytodisplayname varchar, replytoemailaddress varchar, validationcode varchar, workflowtypename varchar)
LANGUAGE sql STABLE AS $$
    SELECT NULL::varchar AS companyname,
           NULL::varchar AS compositeusername,
           t.displayname::varchar AS displayname,
           t.emailaddress::varchar AS emailaddress,
           t.emailremoteserverid::int AS emailremoteserverid,
           false AS isadminsignup,
           false AS isemailaddresschanged,
           false AS iseustserviceline,
           NULL::varchar AS officephoneno,
           NULL::varchar AS replytodisplayname,
           NULL::varchar AS replytoemailaddress,
           NULL::varchar AS validationcode,
           NULL::varchar AS workflowtypename
    FROM dbuser t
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
    DELETE FROM dbuser WHERE dbuser.dbuserid = p_dbuserid;
$$;

-- usp_Permissions_GetDBUser_IsAllPasswordResetEmailPending (security)
CREATE FUNCTION usp_permissions_getdbuser_isallpasswordresetemailpending(
    p_dbuserid int DEFAULT NULL)
RETURNS TABLE (compositeusername varchar, dbuserid int, displayname varchar, emailaddress varchar, emailremoteserverid int, iswebpasswordresetrequest boolean, iswebuser boolean, temporarypassword varchar, validationcode varchar)
LANGUAGE sql STABLE AS $$
    SELECT NULL::varchar AS compositeusername,
           t.dbuserid::int AS dbuserid,
           t.displayname::varchar AS displayname,
           t.emailaddress::varchar AS emailaddress,
           t.emailremoteserverid::int AS emailremoteserverid,
           false AS iswebpasswordresetrequest,
           COALESCE(t.iswebuser, false) AS iswebuser,
           NULL::varchar AS temporarypassword,
           NULL::varchar AS validationcode
    FROM dbuser t
    WHERE (p_dbuserid IS NULL OR t.dbuserid = p_dbuserid)
    ORDER BY t.dbuserid
$$;

-- usp_Permissions_GetDBUser_IsTwoFactorAuthenticatorEmailPending (security)
CREATE FUNCTION usp_permissions_getdbuser_istwofactorauthenticatoremailpending(
    p_dbuserid int DEFAULT NULL)
RETURNS TABLE (compositeusername varchar, dbuserid int, emailaddress varchar)
LANGUAGE sql STABLE AS $$
    SELECT NULL::varchar AS compositeusername,
           t.dbuserid::int AS dbuserid,
           t.emailaddress::varchar AS emailaddress
    FROM dbuser t
    WHERE (p_dbuserid IS NULL OR t.dbuserid = p_dbuserid)
    ORDER BY t.dbuserid
$$;

-- usp_Permissions_GetDBUser_IsVerifyEmailPending (security)
CREATE FUNCTION usp_permissions_getdbuser_isverifyemailpending(
    p_dbuserid int DEFAULT NULL)
RETURNS TABLE (compositeusername varchar, dbuserid int, emailaddress varchar)
LANGUAGE sql STABLE AS $$
    SELECT NULL::varchar AS compositeusername,
           t.dbuserid::int AS dbuserid,
           t.emailaddress::varchar AS emailaddress
    FROM dbuser t
    WHERE (p_dbuserid IS NULL OR t.dbuserid = p_dbuserid)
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
           false AS isallpasswordresetemailpending
    FROM dbuser t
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
