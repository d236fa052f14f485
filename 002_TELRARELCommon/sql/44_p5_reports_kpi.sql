-- Procedures of part P5-reports-kpi: plain Gets (a select with the filters as parameters), Saves
-- (insert or update, handing the key back as the InputOutput column) and Deletes.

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
    SELECT t.officeid::int AS officeid,
           t.projectcomplexityid::int AS projectcomplexityid,
           j1.projectcomplexityname::varchar AS projectcomplexityname,
           0::int AS projectcount,
           NULL::numeric AS projectpercent,
           t.workflowtypeid::int AS workflowtypeid,
           COALESCE(t.parentprojectid IS NULL, false) AS hasnoparentproject,
           t.inhousekpireportstatusid::int AS inhousekpireportstatusid,
           NULL::varchar AS inhousekpireportstatusname,
           NULL::int AS officeid_servicelineid,
           0::int AS projecttaxyearcount,
           NULL::numeric AS projecttaxyearpercent
    FROM project t
    LEFT JOIN legacyproject j1 ON j1.legacyprojectid = t.legacyprojectid
    WHERE (p_officeid IS NULL OR t.officeid = p_officeid)
      AND (p_projectcomplexityid IS NULL OR t.projectcomplexityid = p_projectcomplexityid)
      AND (p_workflowtypeid IS NULL OR t.workflowtypeid = p_workflowtypeid)
      AND (p_inhousekpireportstatusid IS NULL OR t.inhousekpireportstatusid = p_inhousekpireportstatusid)
    ORDER BY t.projectid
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
    SELECT t.completeddate::date AS completeddate,
           NULL::numeric AS inhousedays,
           NULL::int AS inhousekpidays,
           NULL::varchar AS projectfullname,
           t.projectid::int AS projectid,
           t.officeid::int AS officeid,
           j1.officename::varchar AS officename,
           t.workflowtypeid::int AS workflowtypeid,
           j2.workflowtypename::varchar AS workflowtypename,
           NULL::varchar AS inhousekpireportstatusname,
           t.projectcomplexityid::int AS projectcomplexityid,
           j1.projectcomplexityname::varchar AS projectcomplexityname,
           COALESCE(t.parentprojectid IS NULL, false) AS hasnoparentproject,
           COALESCE(j3.hasparentproject, false) AS hasparentproject,
           t.inhousekpireportstatusid::int AS inhousekpireportstatusid,
           NULL::int AS officeid_servicelineid,
           NULL::varchar AS officeid_servicelinename,
           0::int AS taxyearcount
    FROM project t
    LEFT JOIN legacyproject j1 ON j1.legacyprojectid = t.legacyprojectid
    LEFT JOIN workflowtype j2 ON j2.workflowtypeid = t.workflowtypeid
    LEFT JOIN projecttype j3 ON j3.projecttypeid = t.projecttypeid
    WHERE (p_officeid IS NULL OR t.officeid = p_officeid)
      AND (p_workflowtypeid IS NULL OR t.workflowtypeid = p_workflowtypeid)
      AND (p_projectcomplexityid IS NULL OR t.projectcomplexityid = p_projectcomplexityid)
      AND (p_inhousekpireportstatusid IS NULL OR t.inhousekpireportstatusid = p_inhousekpireportstatusid)
    ORDER BY t.projectid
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
    SELECT 0::int AS projectcount,
           NULL::numeric AS projectpercent,
           t.officeid::int AS officeid,
           t.workflowtypeid::int AS workflowtypeid,
           t.projectcomplexityid::int AS projectcomplexityid,
           COALESCE(t.parentprojectid IS NULL, false) AS hasnoparentproject,
           t.inhousekpireportstatusid::int AS inhousekpireportstatusid,
           NULL::varchar AS inhousekpireportstatusname,
           NULL::int AS officeid_servicelineid,
           0::int AS projecttaxyearcount,
           NULL::numeric AS projecttaxyearpercent
    FROM project t
    WHERE (p_officeid IS NULL OR t.officeid = p_officeid)
      AND (p_workflowtypeid IS NULL OR t.workflowtypeid = p_workflowtypeid)
      AND (p_projectcomplexityid IS NULL OR t.projectcomplexityid = p_projectcomplexityid)
    ORDER BY t.projectid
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
    SELECT t.completeddate::date AS completeddate,
           NULL::varchar AS projectfullname,
           t.projectid::int AS projectid,
           NULL::int AS rolekpidays,
           NULL::varchar AS teammemberuserdiplayname,
           NULL::numeric AS teamroledays,
           j1.teamrolename::varchar AS teamrolename,
           t.teamroleid::int AS teamroleid,
           COALESCE(t.parentprojectid IS NULL, false) AS hasnoparentproject,
           t.officeid::int AS officeid,
           j2.officename::varchar AS officename,
           t.workflowtypeid::int AS workflowtypeid,
           j3.workflowtypename::varchar AS workflowtypename,
           NULL::varchar AS jobtitlename,
           COALESCE(j4.hasparentproject, false) AS hasparentproject,
           t.jobtitlegroupid::int AS jobtitlegroupid,
           j5.jobtitlegroupname::varchar AS jobtitlegroupname,
           j2.projectcomplexityname::varchar AS projectcomplexityname,
           t.rolekpireportstatusid::int AS rolekpireportstatusid,
           NULL::varchar AS rolekpireportstatusname,
           t.teammemberuid::int AS teammemberuid,
           NULL::varchar AS usergroupname,
           t.parentusergroupid::int AS parentusergroupid,
           NULL::varchar AS officeid_servicelinename,
           false AS isteammemberactive
    FROM project t
    LEFT JOIN teamrole j1 ON j1.teamroleid = t.teamroleid
    LEFT JOIN legacyproject j2 ON j2.legacyprojectid = t.legacyprojectid
    LEFT JOIN workflowtype j3 ON j3.workflowtypeid = t.workflowtypeid
    LEFT JOIN projecttype j4 ON j4.projecttypeid = t.projecttypeid
    LEFT JOIN jobtitlegroup j5 ON j5.jobtitlegroupid = t.jobtitlegroupid
    WHERE (p_teamroleid IS NULL OR t.teamroleid = p_teamroleid)
      AND (p_officeid IS NULL OR t.officeid = p_officeid)
      AND (p_workflowtypeid IS NULL OR t.workflowtypeid = p_workflowtypeid)
      AND (p_jobtitlegroupid IS NULL OR t.jobtitlegroupid = p_jobtitlegroupid)
      AND (p_rolekpireportstatusid IS NULL OR t.rolekpireportstatusid = p_rolekpireportstatusid)
      AND (p_teammemberuid IS NULL OR t.teammemberuid = p_teammemberuid)
      AND (p_parentusergroupid IS NULL OR t.parentusergroupid = p_parentusergroupid)
    ORDER BY t.projectid
$$;

-- usp_GetProject_DIRKPIPerformanceByTeamMemberSummaryList (get-report)
CREATE FUNCTION usp_getproject_dirkpiperformancebyteammembersummarylist(
    p_projectid int DEFAULT NULL)
RETURNS TABLE (exceededkpibylargemargincount int, exceededkpibylargemarginpeergrouppercent numeric, exceededkpibylargemarginpercent numeric, exceededkpibysmallmargincount int, exceededkpibysmallmarginpeergrouppercent numeric, exceededkpibysmallmarginpercent numeric, hasnoparentproject boolean, isteammemberactive boolean, jobtitlegroupid int, jobtitlegroupname varchar, jobtitlename varchar, metkpicount int, metkpipeergrouppercent numeric, metkpipercent numeric, officeid int, parentusergroupid int, teammemberuid int, teammemberuserdiplayname varchar, teamroleid int, teamrolename varchar, usergroupname varchar, withinkpibylargemargincount int, withinkpibylargemarginpeergrouppercent numeric, withinkpibylargemarginpercent numeric, workflowtypeid int)
LANGUAGE sql STABLE AS $$
    SELECT 0::int AS exceededkpibylargemargincount,
           NULL::numeric AS exceededkpibylargemarginpeergrouppercent,
           NULL::numeric AS exceededkpibylargemarginpercent,
           0::int AS exceededkpibysmallmargincount,
           NULL::numeric AS exceededkpibysmallmarginpeergrouppercent,
           NULL::numeric AS exceededkpibysmallmarginpercent,
           COALESCE(t.parentprojectid IS NULL, false) AS hasnoparentproject,
           false AS isteammemberactive,
           t.jobtitlegroupid::int AS jobtitlegroupid,
           j1.jobtitlegroupname::varchar AS jobtitlegroupname,
           NULL::varchar AS jobtitlename,
           0::int AS metkpicount,
           NULL::numeric AS metkpipeergrouppercent,
           NULL::numeric AS metkpipercent,
           t.officeid::int AS officeid,
           t.parentusergroupid::int AS parentusergroupid,
           t.teammemberuid::int AS teammemberuid,
           NULL::varchar AS teammemberuserdiplayname,
           t.teamroleid::int AS teamroleid,
           j2.teamrolename::varchar AS teamrolename,
           NULL::varchar AS usergroupname,
           0::int AS withinkpibylargemargincount,
           NULL::numeric AS withinkpibylargemarginpeergrouppercent,
           NULL::numeric AS withinkpibylargemarginpercent,
           t.workflowtypeid::int AS workflowtypeid
    FROM project t
    LEFT JOIN jobtitlegroup j1 ON j1.jobtitlegroupid = t.jobtitlegroupid
    LEFT JOIN teamrole j2 ON j2.teamroleid = t.teamroleid
    WHERE (p_projectid IS NULL OR t.projectid = p_projectid)
    ORDER BY t.projectid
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
    SELECT t.completeddate::date AS completeddate,
           NULL::varchar AS projectfullname,
           t.projectid::int AS projectid,
           NULL::int AS rolekpidays,
           NULL::numeric AS teamroledays,
           j1.teamrolename::varchar AS teamrolename,
           t.officeid::int AS officeid,
           j2.officename::varchar AS officename,
           t.workflowtypeid::int AS workflowtypeid,
           j3.workflowtypename::varchar AS workflowtypename,
           NULL::varchar AS rolekpireportstatusname,
           COALESCE(t.parentprojectid IS NULL, false) AS hasnoparentproject,
           t.teamroleid::int AS teamroleid,
           COALESCE(j4.hasparentproject, false) AS hasparentproject,
           j2.projectcomplexityname::varchar AS projectcomplexityname,
           t.rolekpireportstatusid::int AS rolekpireportstatusid,
           NULL::varchar AS officeid_servicelinename
    FROM project t
    LEFT JOIN teamrole j1 ON j1.teamroleid = t.teamroleid
    LEFT JOIN legacyproject j2 ON j2.legacyprojectid = t.legacyprojectid
    LEFT JOIN workflowtype j3 ON j3.workflowtypeid = t.workflowtypeid
    LEFT JOIN projecttype j4 ON j4.projecttypeid = t.projecttypeid
    WHERE (p_officeid IS NULL OR t.officeid = p_officeid)
      AND (p_workflowtypeid IS NULL OR t.workflowtypeid = p_workflowtypeid)
      AND (p_teamroleid IS NULL OR t.teamroleid = p_teamroleid)
      AND (p_rolekpireportstatusid IS NULL OR t.rolekpireportstatusid = p_rolekpireportstatusid)
    ORDER BY t.projectid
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
    SELECT 0::int AS projectcount,
           NULL::numeric AS projectpercent,
           j1.teamrolename::varchar AS teamrolename,
           t.officeid::int AS officeid,
           t.workflowtypeid::int AS workflowtypeid,
           COALESCE(t.parentprojectid IS NULL, false) AS hasnoparentproject,
           t.teamroleid::int AS teamroleid,
           t.rolekpireportstatusid::int AS rolekpireportstatusid,
           NULL::varchar AS rolekpireportstatusname
    FROM project t
    LEFT JOIN teamrole j1 ON j1.teamroleid = t.teamroleid
    WHERE (p_officeid IS NULL OR t.officeid = p_officeid)
      AND (p_workflowtypeid IS NULL OR t.workflowtypeid = p_workflowtypeid)
      AND (p_teamroleid IS NULL OR t.teamroleid = p_teamroleid)
    ORDER BY t.projectid
$$;

-- usp_GetProject_HasWorkFlowTypeChangedCount (get-report)
CREATE FUNCTION usp_getproject_hasworkflowtypechangedcount(
    p_clientid int DEFAULT NULL,
    p_newofficeid int DEFAULT NULL)
RETURNS TABLE (workflowtypechangedcount int, clientid int, newofficeid int)
LANGUAGE sql STABLE AS $$
    SELECT 0::int AS workflowtypechangedcount,
           t.clientid::int AS clientid,
           NULL::int AS newofficeid
    FROM project t
    WHERE (p_clientid IS NULL OR t.clientid = p_clientid)
    ORDER BY t.projectid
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
    SELECT NULL::numeric AS inhousedays,
           NULL::int AS inhousekpidays,
           NULL::varchar AS inhousekpistatusname,
           NULL::varchar AS projectfullname,
           t.projectid::int AS projectid,
           NULL::int AS rolekpidays,
           NULL::varchar AS rolekpistatusname,
           NULL::numeric AS teamroledays,
           j1.teamrolename::varchar AS teamrolename,
           COALESCE(t.parentprojectid IS NULL, false) AS hasnoparentproject,
           COALESCE(j2.hasparentproject, false) AS hasparentproject,
           j3.officename::varchar AS officename,
           j3.projectcomplexityname::varchar AS projectcomplexityname,
           NULL::varchar AS servicelinename,
           j4.workflowtypename::varchar AS workflowtypename,
           NULL::int AS inhousekpistatusid,
           NULL::int AS rolekpistatusid,
           t.teamroleid::int AS teamroleid,
           NULL::numeric AS projectefficiencyhours,
           NULL::numeric AS efficiencyhours,
           t.formqty::int AS formqty,
           0::int AS taxyearcount
    FROM project t
    LEFT JOIN teamrole j1 ON j1.teamroleid = t.teamroleid
    LEFT JOIN projecttype j2 ON j2.projecttypeid = t.projecttypeid
    LEFT JOIN legacyproject j3 ON j3.legacyprojectid = t.legacyprojectid
    LEFT JOIN workflowtype j4 ON j4.workflowtypeid = t.workflowtypeid
    WHERE (p_teamroleid IS NULL OR t.teamroleid = p_teamroleid)
    ORDER BY t.projectid
$$;

-- usp_GetProject_PipelinePerformanceByTeamRoleSummaryList (get-report)
CREATE FUNCTION usp_getproject_pipelineperformancebyteamrolesummarylist(
    p_hasnoparentproject boolean DEFAULT NULL,
    p_reportdate date DEFAULT NULL)
RETURNS TABLE (inhouseatriskcount int, inhouseexceededcount int, inhousewithincount int, roleexceededcount int, rolewithincount int, teamroleid int, teamrolename varchar, teamrolecount int, notyetinhousecount int, hasnoparentproject boolean, efficiencyhours numeric, efficiencyhourspercent numeric)
LANGUAGE sql STABLE AS $$
    SELECT 0::int AS inhouseatriskcount,
           0::int AS inhouseexceededcount,
           0::int AS inhousewithincount,
           0::int AS roleexceededcount,
           0::int AS rolewithincount,
           t.teamroleid::int AS teamroleid,
           j1.teamrolename::varchar AS teamrolename,
           0::int AS teamrolecount,
           0::int AS notyetinhousecount,
           COALESCE(t.parentprojectid IS NULL, false) AS hasnoparentproject,
           NULL::numeric AS efficiencyhours,
           NULL::numeric AS efficiencyhourspercent
    FROM project t
    LEFT JOIN teamrole j1 ON j1.teamroleid = t.teamroleid
    ORDER BY t.projectid
$$;

-- usp_GetProject_PipelinePerformanceList (get-report)
CREATE FUNCTION usp_getproject_pipelineperformancelist(
    p_hasnoparentproject boolean DEFAULT NULL,
    p_reportdate date DEFAULT NULL,
    p_inhousekpistatusid int DEFAULT NULL)
RETURNS TABLE (projectfullname varchar, projectid int, trafficlightid int, hasnoparentproject boolean, hasparentproject boolean, officename varchar, projectcomplexityname varchar, servicelinename varchar, workflowtypename varchar, inhousekpistatusid int, inhousekpistatusname varchar, taxyearcount int, inhousedays numeric, inhousekpidays int)
LANGUAGE sql STABLE AS $$
    SELECT NULL::varchar AS projectfullname,
           t.projectid::int AS projectid,
           NULL::int AS trafficlightid,
           COALESCE(t.parentprojectid IS NULL, false) AS hasnoparentproject,
           COALESCE(j1.hasparentproject, false) AS hasparentproject,
           j2.officename::varchar AS officename,
           j2.projectcomplexityname::varchar AS projectcomplexityname,
           NULL::varchar AS servicelinename,
           j3.workflowtypename::varchar AS workflowtypename,
           NULL::int AS inhousekpistatusid,
           NULL::varchar AS inhousekpistatusname,
           0::int AS taxyearcount,
           NULL::numeric AS inhousedays,
           NULL::int AS inhousekpidays
    FROM project t
    LEFT JOIN projecttype j1 ON j1.projecttypeid = t.projecttypeid
    LEFT JOIN legacyproject j2 ON j2.legacyprojectid = t.legacyprojectid
    LEFT JOIN workflowtype j3 ON j3.workflowtypeid = t.workflowtypeid
    ORDER BY t.projectid
$$;

-- usp_GetProject_PipelinePerformanceSummaryList (get-report)
CREATE FUNCTION usp_getproject_pipelineperformancesummarylist(
    p_hasnoparentproject boolean DEFAULT NULL,
    p_reportdate date DEFAULT NULL)
RETURNS TABLE (kpistatusid int, kpistatusname varchar, projectcount int, trafficlightid int, hasnoparentproject boolean, projectpercent numeric, projecttaxyearcount int, projecttaxyearpercent numeric)
LANGUAGE sql STABLE AS $$
    SELECT t.kpistatusid::int AS kpistatusid,
           j1.kpistatusname::varchar AS kpistatusname,
           0::int AS projectcount,
           NULL::int AS trafficlightid,
           COALESCE(t.parentprojectid IS NULL, false) AS hasnoparentproject,
           NULL::numeric AS projectpercent,
           0::int AS projecttaxyearcount,
           NULL::numeric AS projecttaxyearpercent
    FROM project t
    LEFT JOIN kpistatus j1 ON j1.kpistatusid = t.kpistatusid
    ORDER BY t.projectid
$$;

-- usp_GetProjectEfficiency (get-report)
CREATE FUNCTION usp_getprojectefficiency(
    p_projectefficiencyid int DEFAULT NULL)
RETURNS TABLE (clientid int, efficiencyhours numeric, overrideefficiencyhours numeric, projectcomplexityname varchar, projectefficiencyid int, projectfullname varchar, teammemberuserdisplayname varchar, teamrolename varchar, notes varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           NULL::numeric AS efficiencyhours,
           t.overrideefficiencyhours::numeric AS overrideefficiencyhours,
           NULL::varchar AS projectcomplexityname,
           t.projectefficiencyid::int AS projectefficiencyid,
           NULL::varchar AS projectfullname,
           NULL::varchar AS teammemberuserdisplayname,
           NULL::varchar AS teamrolename,
           t.notes::varchar AS notes
    FROM projectefficiency t
    WHERE (p_projectefficiencyid IS NULL OR t.projectefficiencyid = p_projectefficiencyid)
    ORDER BY t.projectefficiencyid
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
    SELECT t.clientid::int AS clientid,
           concat_ws(' ', j1.firstname, j1.lastname)::varchar AS clientname,
           NULL::int AS jobtitlegroupid,
           NULL::varchar AS jobtitlegroupname,
           NULL::varchar AS jobtitlename,
           NULL::int AS parentusergroupid,
           NULL::int AS teammemberuid,
           NULL::varchar AS teammemberuserdisplayname,
           NULL::numeric AS totalefficiencyhours,
           NULL::numeric AS totaltimesheethours,
           NULL::varchar AS usergroupname,
           NULL::int AS locationid,
           NULL::varchar AS locationname,
           j2.officeid::int AS officeid,
           NULL::int AS officeid_servicelineid,
           COALESCE(t.completeddate IS NULL, false) AS isnotcomplete,
           NULL::numeric AS totalpendingefficiencyhours,
           COALESCE(t.completeddate IS NOT NULL, false) AS iscomplete,
           false AS isteammemberactive,
           NULL::numeric AS totalpendingnotworkableefficiencyhours,
           NULL::numeric AS totalpendingworkablenonurgentefficiencyhours,
           NULL::numeric AS totalpendingworkableurgentefficiencyhours
    FROM projectefficiency t
    LEFT JOIN client j1 ON j1.clientid = t.clientid
    LEFT JOIN client j2 ON j2.clientid = t.clientid
    WHERE (p_clientid IS NULL OR t.clientid = p_clientid)
    ORDER BY t.projectefficiencyid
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
    SELECT t.clientid::int AS clientid,
           concat_ws(' ', j1.firstname, j1.lastname)::varchar AS clientname,
           t.completeddate::date AS completeddate,
           COALESCE(t.completeddate IS NULL, false) AS isnotcomplete,
           NULL::varchar AS jobtitlegroupname,
           NULL::varchar AS jobtitlename,
           NULL::int AS locationid,
           NULL::varchar AS locationname,
           j2.officeid::int AS officeid,
           NULL::int AS officeid_servicelineid,
           NULL::varchar AS officeid_servicelinename,
           NULL::varchar AS officename,
           NULL::varchar AS projectcomplexityname,
           NULL::varchar AS projectfullname,
           NULL::int AS projectid,
           NULL::int AS teammemberuid,
           NULL::varchar AS teammemberuserdisplayname,
           NULL::numeric AS totalefficiencyhours,
           NULL::numeric AS totaltimesheethours,
           NULL::varchar AS usergroupname,
           NULL::varchar AS workflowtypename,
           NULL::numeric AS totalpendingefficiencyhours,
           COALESCE(t.completeddate IS NOT NULL, false) AS iscomplete,
           NULL::varchar AS assignedtoworkflowstatusname,
           false AS isteammemberactive,
           NULL::numeric AS totalpendingnotworkableefficiencyhours,
           NULL::numeric AS totalpendingworkablenonurgentefficiencyhours,
           NULL::numeric AS totalpendingworkableurgentefficiencyhours
    FROM projectefficiency t
    LEFT JOIN client j1 ON j1.clientid = t.clientid
    LEFT JOIN client j2 ON j2.clientid = t.clientid
    WHERE (p_clientid IS NULL OR t.clientid = p_clientid)
    ORDER BY t.projectefficiencyid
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
    SELECT NULL::numeric AS averagepeergroupefficiencyhours,
           COALESCE(t.completeddate IS NULL, false) AS isnotcomplete,
           NULL::int AS jobtitlegroupid,
           NULL::varchar AS jobtitlegroupname,
           NULL::varchar AS jobtitlename,
           NULL::int AS locationid,
           j1.officeid::int AS officeid,
           NULL::int AS officeid_servicelineid,
           NULL::int AS parentusergroupid,
           NULL::int AS teammemberuid,
           NULL::varchar AS teammemberuserdisplayname,
           NULL::numeric AS totalefficiencyhours,
           NULL::numeric AS totaltimesheethours,
           NULL::varchar AS usergroupname,
           NULL::varchar AS locationname,
           NULL::numeric AS totalpendingefficiencyhours,
           COALESCE(t.completeddate IS NOT NULL, false) AS iscomplete,
           NULL::numeric AS targetefficiencyhours,
           false AS isteammemberactive,
           NULL::numeric AS totalpendingnotworkableefficiencyhours,
           NULL::numeric AS totalpendingworkablenonurgentefficiencyhours,
           NULL::numeric AS totalpendingworkableurgentefficiencyhours
    FROM projectefficiency t
    LEFT JOIN client j1 ON j1.clientid = t.clientid
    ORDER BY t.projectefficiencyid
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
    SELECT t.completeddate::date AS completeddate,
           NULL::numeric AS compositeefficiencyhours,
           NULL::numeric AS efficiencyhours,
           0::int AS formqty,
           COALESCE(t.completeddate IS NULL, false) AS isnotcomplete,
           t.overrideefficiencyhours::numeric AS overrideefficiencyhours,
           NULL::int AS projectid,
           0::int AS taxyearcount,
           NULL::int AS teammemberuid,
           NULL::int AS teamroleid,
           t.clientid::int AS clientid,
           t.projectefficiencyid::int AS projectefficiencyid,
           concat_ws(' ', j1.firstname, j1.lastname)::varchar AS clientname,
           NULL::varchar AS jobtitlegroupname,
           NULL::varchar AS jobtitlename,
           NULL::varchar AS officeid_servicelinename,
           NULL::varchar AS officename,
           NULL::varchar AS projectcomplexityname,
           NULL::varchar AS projectfullname,
           NULL::varchar AS teammemberuserdisplayname,
           NULL::varchar AS teamrolename,
           NULL::varchar AS usergroupname,
           NULL::varchar AS workflowtypename,
           NULL::numeric AS completedefficiencyhours,
           NULL::int AS locationid,
           NULL::varchar AS locationname,
           j2.officeid::int AS officeid,
           NULL::int AS officeid_servicelineid,
           COALESCE(t.completeddate IS NOT NULL, false) AS iscomplete,
           NULL::varchar AS assignedtoworkflowstatusname,
           NULL::varchar AS shortnotes,
           t.notes::varchar AS notes,
           false AS isteammemberactive,
           NULL::numeric AS pendingnotworkableefficiencyhours,
           NULL::numeric AS pendingworkablenonurgentefficiencyhours,
           NULL::numeric AS pendingworkableurgentefficiencyhours
    FROM projectefficiency t
    LEFT JOIN client j1 ON j1.clientid = t.clientid
    LEFT JOIN client j2 ON j2.clientid = t.clientid
    WHERE (p_clientid IS NULL OR t.clientid = p_clientid)
    ORDER BY t.projectefficiencyid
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
    SELECT NULL::varchar AS assignedtoworkflowstatusname,
           t.clientid::int AS clientid,
           concat_ws(' ', j1.firstname, j1.lastname)::varchar AS clientname,
           t.completeddate::date AS completeddate,
           NULL::numeric AS completedefficiencyhours,
           NULL::numeric AS compositeefficiencyhours,
           NULL::numeric AS efficiencyhours,
           0::int AS formqty,
           NULL::varchar AS officeid_servicelinename,
           NULL::varchar AS officename,
           t.overrideefficiencyhours::numeric AS overrideefficiencyhours,
           NULL::numeric AS pendingnotworkableefficiencyhours,
           NULL::numeric AS pendingworkablenonurgentefficiencyhours,
           NULL::numeric AS pendingworkableurgentefficiencyhours,
           NULL::varchar AS projectcomplexityname,
           t.projectefficiencyid::int AS projectefficiencyid,
           NULL::varchar AS projectfullname,
           NULL::int AS projectid,
           0::int AS taxyearcount,
           NULL::int AS teammemberuid,
           NULL::int AS teamroleid,
           NULL::varchar AS teamrolename,
           NULL::varchar AS workflowtypename
    FROM projectefficiency t
    LEFT JOIN client j1 ON j1.clientid = t.clientid
    WHERE (p_clientid IS NULL OR t.clientid = p_clientid)
    ORDER BY t.projectefficiencyid
$$;

-- usp_GetProjectQuality_ByAssessorList (get-report)
CREATE FUNCTION usp_getprojectquality_byassessorlist(
    p_datefrom date DEFAULT NULL,
    p_dateto date DEFAULT NULL)
RETURNS TABLE (averagecommsqualityrating varchar, averagepaperqualityrating varchar, averagepeergroupcommsqualityrating varchar, averagepeergrouppaperqualityrating varchar, averagepeergroupworkqualityrating varchar, averageworkqualityrating varchar, completedbyuid int, completeduserdisplayname varchar, averagepeergroupqualityrating varchar, averagequalityrating varchar, totalratingcount int)
LANGUAGE sql STABLE AS $$
    SELECT NULL::varchar AS averagecommsqualityrating,
           NULL::varchar AS averagepaperqualityrating,
           NULL::varchar AS averagepeergroupcommsqualityrating,
           NULL::varchar AS averagepeergrouppaperqualityrating,
           NULL::varchar AS averagepeergroupworkqualityrating,
           NULL::varchar AS averageworkqualityrating,
           t.completedbyuid::int AS completedbyuid,
           NULL::varchar AS completeduserdisplayname,
           NULL::varchar AS averagepeergroupqualityrating,
           NULL::varchar AS averagequalityrating,
           0::int AS totalratingcount
    FROM projectquality t
    ORDER BY t.projectqualityid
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
    SELECT NULL::varchar AS averagecommsqualityrating,
           NULL::varchar AS averagepaperqualityrating,
           NULL::varchar AS averagepeergroupcommsqualityrating,
           NULL::varchar AS averagepeergrouppaperqualityrating,
           NULL::varchar AS averagepeergroupworkqualityrating,
           NULL::varchar AS averageworkqualityrating,
           j1.jobtitlegroupid::int AS jobtitlegroupid,
           NULL::varchar AS jobtitlegroupname,
           j1.parentusergroupid::int AS parentusergroupid,
           NULL::varchar AS parentusergroupname,
           t.teammemberuid::int AS teammemberuid,
           j2.displayname::varchar AS teammemberuserdisplayname,
           NULL::int AS locationid,
           NULL::varchar AS locationname,
           NULL::varchar AS jobtitlename,
           NULL::varchar AS averagepeergroupqualityrating,
           NULL::varchar AS averagequalityrating,
           0::int AS totalratingcount
    FROM projectquality t
    LEFT JOIN project j1 ON j1.projectid = t.projectid
    LEFT JOIN dbuser j2 ON j2.dbuserid = t.teammemberuid
    WHERE (p_teammemberuid IS NULL OR t.teammemberuid = p_teammemberuid)
    ORDER BY t.projectqualityid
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
    SELECT NULL::varchar AS averagecommsqualityrating,
           NULL::varchar AS averagepaperqualityrating,
           NULL::varchar AS averagepeergroupcommsqualityrating,
           NULL::varchar AS averagepeergrouppaperqualityrating,
           NULL::varchar AS averagepeergroupworkqualityrating,
           NULL::varchar AS averageworkqualityrating,
           j1.jobtitlegroupid::int AS jobtitlegroupid,
           NULL::varchar AS jobtitlegroupname,
           j1.parentusergroupid::int AS parentusergroupid,
           NULL::varchar AS parentusergroupname,
           t.teammemberuid::int AS teammemberuid,
           j2.displayname::varchar AS teammemberuserdisplayname,
           t.teamroleid::int AS teamroleid,
           j3.teamrolename::varchar AS teamrolename,
           NULL::int AS locationid,
           NULL::varchar AS locationname,
           NULL::varchar AS jobtitlename,
           NULL::varchar AS averagepeergroupqualityrating,
           NULL::varchar AS averagequalityrating,
           0::int AS totalratingcount
    FROM projectquality t
    LEFT JOIN project j1 ON j1.projectid = t.projectid
    LEFT JOIN dbuser j2 ON j2.dbuserid = t.teammemberuid
    LEFT JOIN teamrole j3 ON j3.teamroleid = t.teamroleid
    WHERE (p_teammemberuid IS NULL OR t.teammemberuid = p_teammemberuid)
      AND (p_teamroleid IS NULL OR t.teamroleid = p_teamroleid)
    ORDER BY t.projectqualityid
$$;

-- usp_GetProjectQuality_Count (get-report)
CREATE FUNCTION usp_getprojectquality_count()
RETURNS TABLE (todocount int)
LANGUAGE sql STABLE AS $$
    SELECT 0::int AS todocount
    FROM projectquality t
    ORDER BY t.projectqualityid
$$;

-- usp_GetProjectQuality_List (get-list)
CREATE FUNCTION usp_getprojectquality_list(
    p_projectid int DEFAULT NULL)
RETURNS TABLE (projectid int, projectqualityid int, projectqualitystatusname varchar, qualityteamrolename varchar, teammemberuserdisplayname varchar, teamrolename varchar, trafficlightid int, jobtitlegroupname varchar, compositecommsqualityratingtext varchar, compositepaperqualityratingtext varchar, compositeshortassessmentnotes varchar, compositeworkqualityratingtext varchar, completeddatetime timestamp, completeduserdisplayname varchar, caneditprojectquality boolean, compositeefficiencyhours numeric, teammemberuid int, clientid int, teamroleid int, isnotrequired boolean, istodo boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.projectid::int AS projectid,
           t.projectqualityid::int AS projectqualityid,
           NULL::varchar AS projectqualitystatusname,
           NULL::varchar AS qualityteamrolename,
           j1.displayname::varchar AS teammemberuserdisplayname,
           j2.teamrolename::varchar AS teamrolename,
           NULL::int AS trafficlightid,
           NULL::varchar AS jobtitlegroupname,
           NULL::varchar AS compositecommsqualityratingtext,
           NULL::varchar AS compositepaperqualityratingtext,
           NULL::varchar AS compositeshortassessmentnotes,
           NULL::varchar AS compositeworkqualityratingtext,
           t.completeddatetime::timestamp AS completeddatetime,
           NULL::varchar AS completeduserdisplayname,
           false AS caneditprojectquality,
           NULL::numeric AS compositeefficiencyhours,
           t.teammemberuid::int AS teammemberuid,
           t.clientid::int AS clientid,
           t.teamroleid::int AS teamroleid,
           false AS isnotrequired,
           false AS istodo
    FROM projectquality t
    LEFT JOIN dbuser j1 ON j1.dbuserid = t.teammemberuid
    LEFT JOIN teamrole j2 ON j2.teamroleid = t.teamroleid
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
    SELECT NULL::varchar AS averagequalityrating,
           t.assessmentnotes::varchar AS assessmentnotes,
           NULL::varchar AS commsqualityrating,
           j1.jobtitlegroupid::int AS jobtitlegroupid,
           NULL::varchar AS jobtitlegroupname,
           NULL::varchar AS paperqualityrating,
           j1.parentusergroupid::int AS parentusergroupid,
           NULL::varchar AS parentusergroupname,
           t.projectid::int AS projectid,
           t.projectcompleteddate::date AS projectcompleteddate,
           NULL::varchar AS projectfullname,
           t.projectqualityid::int AS projectqualityid,
           NULL::varchar AS shortassessmentnotes,
           NULL::int AS locationid,
           NULL::varchar AS locationname,
           NULL::varchar AS jobtitlename,
           t.completedbyuid::int AS completedbyuid,
           NULL::varchar AS completeduserdisplayname,
           NULL::varchar AS qualityteamrolename,
           t.teammemberuid::int AS teammemberuid,
           j2.displayname::varchar AS teammemberuserdisplayname,
           t.teamroleid::int AS teamroleid,
           j3.teamrolename::varchar AS teamrolename,
           NULL::varchar AS workqualityrating
    FROM projectquality t
    LEFT JOIN project j1 ON j1.projectid = t.projectid
    LEFT JOIN dbuser j2 ON j2.dbuserid = t.teammemberuid
    LEFT JOIN teamrole j3 ON j3.teamroleid = t.teamroleid
    WHERE (p_teammemberuid IS NULL OR t.teammemberuid = p_teammemberuid)
      AND (p_teamroleid IS NULL OR t.teamroleid = p_teamroleid)
      AND (p_completedbyuid IS NULL OR t.completedbyuid = p_completedbyuid)
    ORDER BY t.projectqualityid
$$;

-- usp_GetProjectQuality_ToDoList (get-list)
CREATE FUNCTION usp_getprojectquality_todolist(
    p_qualityteammemberuid int DEFAULT NULL)
RETURNS TABLE (jobtitlegroupname varchar, projectfullname varchar, projectid int, projectqualityid int, qualityteammemberuid int, qualityteamrolename varchar, teammemberuserdisplayname varchar, teamrolename varchar, trafficlightid int, parentusergroupname varchar, qualityusertext varchar, isnotrequired boolean, istodo boolean)
LANGUAGE sql STABLE AS $$
    SELECT NULL::varchar AS jobtitlegroupname,
           NULL::varchar AS projectfullname,
           t.projectid::int AS projectid,
           t.projectqualityid::int AS projectqualityid,
           NULL::int AS qualityteammemberuid,
           NULL::varchar AS qualityteamrolename,
           j1.displayname::varchar AS teammemberuserdisplayname,
           j2.teamrolename::varchar AS teamrolename,
           NULL::int AS trafficlightid,
           NULL::varchar AS parentusergroupname,
           NULL::varchar AS qualityusertext,
           false AS isnotrequired,
           false AS istodo
    FROM projectquality t
    LEFT JOIN dbuser j1 ON j1.dbuserid = t.teammemberuid
    LEFT JOIN teamrole j2 ON j2.teamroleid = t.teamroleid
    ORDER BY t.projectqualityid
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
