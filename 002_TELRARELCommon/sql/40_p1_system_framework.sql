-- Procedures of part P1-system-framework: plain Gets (a select with the filters as parameters), Saves
-- (insert or update, handing the key back as the InputOutput column) and Deletes.

-- usp_GetDBChangeLogKey (get-entity)
CREATE FUNCTION usp_getdbchangelogkey(
    p_dbchangelogkeyid int DEFAULT NULL)
RETURNS TABLE (changelogkeyname varchar, procrootid int)
LANGUAGE sql STABLE AS $$
    SELECT t.changelogkeyname::varchar AS changelogkeyname,
           t.procrootid::int AS procrootid
    FROM dbchangelogkey t
    WHERE (p_dbchangelogkeyid IS NULL OR t.dbchangelogkeyid = p_dbchangelogkeyid)
    ORDER BY t.dbchangelogkeyid
$$;

-- usp_System_GetConfig_Deployment (system)
CREATE FUNCTION usp_system_getconfig_deployment(
    p_configid int DEFAULT NULL)
RETURNS TABLE (configid int, appid int, databaseid int, cchremoteserverid int, lastupdatedbyuid int, defaulttaxreturntypeid int, appinstanceid int, alertemailaddress varchar, applicationcolor varchar, applicationimage varchar, appnamespace varchar, backupdatetime timestamp, currentdatetime timestamp, deploymentdatetime timestamp, isdeploymentinprogress boolean, issecurityrefresh boolean, passwordmaxchangesperday int, passwordmaxlength int, passwordminlength int, reportimage varchar, testemailaddress varchar, webimage varchar, generatorroot varchar, cchcountry varchar, cchofficename varchar, webimagesmall varchar, isclientexport boolean, istaxreturnexport boolean, downloadurl varchar, webapplicationbackcolor varchar, webapplicationfilterbackcolor varchar, webapplicationfilterforecolor varchar, webapplicationforecolor varchar, cchloginfailuredatetime timestamp, iswebcaptionupdate boolean, webapplicationbuttonbackcolor varchar, webapplicationbuttonforecolor varchar, webapplicationheaderbackcolor varchar, webapplicationheaderforecolor varchar, istaxreturnconfirmnotification boolean, islivedatabase boolean, lastupdateddatetime timestamp, webapplicationreadonlycolor varchar, twofactorexpirydays int, timesheetkpitime varchar, engagementletteremailintrotext varchar, isdatasubmissionreportrequired boolean, cchtaxreturnexporttimeout varchar, cchtaxreturnexportwaittime varchar, etotaxreturnnotificationemailaddress varchar, eusttaxreturnnotificationemailaddress varchar, fftaxreturnnotificationemailaddress varchar, ishelptextupdate boolean, webicon varchar, istaxreturnconsentemailrequired boolean, webapplicationmenubackcolor varchar, webapplicationmenuforecolor varchar, isgeneratortesttemplate boolean, iswebsiteoffline boolean, iswebsiteactionnotification boolean, cchintegratorkey varchar, trainingtaxreturnnotificationemailaddress varchar, isengagementlettertermsemailrequired boolean, engagementlettertermsinfotext varchar, engagementletterccemailaddress varchar, isliveserver boolean, webapplicationbreadcrumbcolor varchar, webfooterimage varchar, passwordresetrequestexpirymins int, sessionlogouthours numeric, sessionlogoutinactivitymins int, timersleepinactivitymins int, verifyrequestexpirymins int, maxtimerintervalmins int, sqltimeoutalertcount int, smsalertemailaddress varchar, defaultazurelevelname varchar, elevatedazurelevelname varchar, twofactoraccesscodeexpirymins int, sqltimeoutelevatecount int, azurelevelelevateddatetime timestamp, logoscalefactor numeric, reportimage2 varchar, reportimage3 varchar, httpgatewaytimeoutretrywaittime int, httpinternalservererrorretrywaittime int, httprequesttimeoutretrywaittime int, httpretryattemptlimit int, httptoomanyrequestsretrywaittime int, httpunauthorizedretrywaittime int, securitywebserviceurl varchar, webserviceurl varchar, weburl varchar, webappleicon varchar, isblocksqlaccess boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.configid::int AS configid,
           t.appid::int AS appid,
           t.databaseid::int AS databaseid,
           t.cchremoteserverid::int AS cchremoteserverid,
           t.lastupdatedbyuid::int AS lastupdatedbyuid,
           t.defaulttaxreturntypeid::int AS defaulttaxreturntypeid,
           t.appinstanceid::int AS appinstanceid,
           t.alertemailaddress::varchar AS alertemailaddress,
           t.applicationcolor::varchar AS applicationcolor,
           t.applicationimage::varchar AS applicationimage,
           t.appnamespace::varchar AS appnamespace,
           t.backupdatetime::timestamp AS backupdatetime,
           t.currentdatetime::timestamp AS currentdatetime,
           t.deploymentdatetime::timestamp AS deploymentdatetime,
           COALESCE(t.isdeploymentinprogress, false) AS isdeploymentinprogress,
           COALESCE(t.issecurityrefresh, false) AS issecurityrefresh,
           t.passwordmaxchangesperday::int AS passwordmaxchangesperday,
           t.passwordmaxlength::int AS passwordmaxlength,
           t.passwordminlength::int AS passwordminlength,
           t.reportimage::varchar AS reportimage,
           t.testemailaddress::varchar AS testemailaddress,
           t.webimage::varchar AS webimage,
           t.generatorroot::varchar AS generatorroot,
           t.cchcountry::varchar AS cchcountry,
           t.cchofficename::varchar AS cchofficename,
           t.webimagesmall::varchar AS webimagesmall,
           COALESCE(t.isclientexport, false) AS isclientexport,
           COALESCE(t.istaxreturnexport, false) AS istaxreturnexport,
           t.downloadurl::varchar AS downloadurl,
           t.webapplicationbackcolor::varchar AS webapplicationbackcolor,
           t.webapplicationfilterbackcolor::varchar AS webapplicationfilterbackcolor,
           t.webapplicationfilterforecolor::varchar AS webapplicationfilterforecolor,
           t.webapplicationforecolor::varchar AS webapplicationforecolor,
           t.cchloginfailuredatetime::timestamp AS cchloginfailuredatetime,
           COALESCE(t.iswebcaptionupdate, false) AS iswebcaptionupdate,
           t.webapplicationbuttonbackcolor::varchar AS webapplicationbuttonbackcolor,
           t.webapplicationbuttonforecolor::varchar AS webapplicationbuttonforecolor,
           t.webapplicationheaderbackcolor::varchar AS webapplicationheaderbackcolor,
           t.webapplicationheaderforecolor::varchar AS webapplicationheaderforecolor,
           COALESCE(t.istaxreturnconfirmnotification, false) AS istaxreturnconfirmnotification,
           COALESCE(t.islivedatabase, false) AS islivedatabase,
           t.lastupdateddatetime::timestamp AS lastupdateddatetime,
           t.webapplicationreadonlycolor::varchar AS webapplicationreadonlycolor,
           t.twofactorexpirydays::int AS twofactorexpirydays,
           t.timesheetkpitime::varchar AS timesheetkpitime,
           t.engagementletteremailintrotext::varchar AS engagementletteremailintrotext,
           COALESCE(t.isdatasubmissionreportrequired, false) AS isdatasubmissionreportrequired,
           t.cchtaxreturnexporttimeout::varchar AS cchtaxreturnexporttimeout,
           t.cchtaxreturnexportwaittime::varchar AS cchtaxreturnexportwaittime,
           t.etotaxreturnnotificationemailaddress::varchar AS etotaxreturnnotificationemailaddress,
           t.eusttaxreturnnotificationemailaddress::varchar AS eusttaxreturnnotificationemailaddress,
           t.fftaxreturnnotificationemailaddress::varchar AS fftaxreturnnotificationemailaddress,
           COALESCE(t.ishelptextupdate, false) AS ishelptextupdate,
           t.webicon::varchar AS webicon,
           COALESCE(t.istaxreturnconsentemailrequired, false) AS istaxreturnconsentemailrequired,
           t.webapplicationmenubackcolor::varchar AS webapplicationmenubackcolor,
           t.webapplicationmenuforecolor::varchar AS webapplicationmenuforecolor,
           COALESCE(t.isgeneratortesttemplate, false) AS isgeneratortesttemplate,
           COALESCE(t.iswebsiteoffline, false) AS iswebsiteoffline,
           COALESCE(t.iswebsiteactionnotification, false) AS iswebsiteactionnotification,
           t.cchintegratorkey::varchar AS cchintegratorkey,
           t.trainingtaxreturnnotificationemailaddress::varchar AS trainingtaxreturnnotificationemailaddress,
           COALESCE(t.isengagementlettertermsemailrequired, false) AS isengagementlettertermsemailrequired,
           t.engagementlettertermsinfotext::varchar AS engagementlettertermsinfotext,
           t.engagementletterccemailaddress::varchar AS engagementletterccemailaddress,
           COALESCE(t.isliveserver, false) AS isliveserver,
           t.webapplicationbreadcrumbcolor::varchar AS webapplicationbreadcrumbcolor,
           t.webfooterimage::varchar AS webfooterimage,
           t.passwordresetrequestexpirymins::int AS passwordresetrequestexpirymins,
           t.sessionlogouthours::numeric AS sessionlogouthours,
           t.sessionlogoutinactivitymins::int AS sessionlogoutinactivitymins,
           t.timersleepinactivitymins::int AS timersleepinactivitymins,
           t.verifyrequestexpirymins::int AS verifyrequestexpirymins,
           t.maxtimerintervalmins::int AS maxtimerintervalmins,
           t.sqltimeoutalertcount::int AS sqltimeoutalertcount,
           t.smsalertemailaddress::varchar AS smsalertemailaddress,
           t.defaultazurelevelname::varchar AS defaultazurelevelname,
           t.elevatedazurelevelname::varchar AS elevatedazurelevelname,
           t.twofactoraccesscodeexpirymins::int AS twofactoraccesscodeexpirymins,
           t.sqltimeoutelevatecount::int AS sqltimeoutelevatecount,
           t.azurelevelelevateddatetime::timestamp AS azurelevelelevateddatetime,
           t.logoscalefactor::numeric AS logoscalefactor,
           t.reportimage2::varchar AS reportimage2,
           t.reportimage3::varchar AS reportimage3,
           t.httpgatewaytimeoutretrywaittime::int AS httpgatewaytimeoutretrywaittime,
           t.httpinternalservererrorretrywaittime::int AS httpinternalservererrorretrywaittime,
           t.httprequesttimeoutretrywaittime::int AS httprequesttimeoutretrywaittime,
           t.httpretryattemptlimit::int AS httpretryattemptlimit,
           t.httptoomanyrequestsretrywaittime::int AS httptoomanyrequestsretrywaittime,
           t.httpunauthorizedretrywaittime::int AS httpunauthorizedretrywaittime,
           t.securitywebserviceurl::varchar AS securitywebserviceurl,
           t.webserviceurl::varchar AS webserviceurl,
           t.weburl::varchar AS weburl,
           t.webappleicon::varchar AS webappleicon,
           COALESCE(t.isblocksqlaccess, false) AS isblocksqlaccess
    FROM config t
    WHERE (p_configid IS NULL OR t.configid = p_configid)
    ORDER BY t.configid
$$;

-- usp_System_GetConfig_MainStatus (system)
CREATE FUNCTION usp_system_getconfig_mainstatus(
    p_configid int DEFAULT NULL)
RETURNS TABLE (configid int, appid int, databaseid int, cchremoteserverid int, lastupdatedbyuid int, defaulttaxreturntypeid int, appinstanceid int, alertemailaddress varchar, applicationcolor varchar, applicationimage varchar, appnamespace varchar, backupdatetime timestamp, currentdatetime timestamp, deploymentdatetime timestamp, isdeploymentinprogress boolean, issecurityrefresh boolean, passwordmaxchangesperday int, passwordmaxlength int, passwordminlength int, reportimage varchar, testemailaddress varchar, webimage varchar, generatorroot varchar, cchcountry varchar, cchofficename varchar, webimagesmall varchar, isclientexport boolean, istaxreturnexport boolean, downloadurl varchar, webapplicationbackcolor varchar, webapplicationfilterbackcolor varchar, webapplicationfilterforecolor varchar, webapplicationforecolor varchar, cchloginfailuredatetime timestamp, iswebcaptionupdate boolean, webapplicationbuttonbackcolor varchar, webapplicationbuttonforecolor varchar, webapplicationheaderbackcolor varchar, webapplicationheaderforecolor varchar, istaxreturnconfirmnotification boolean, islivedatabase boolean, lastupdateddatetime timestamp, webapplicationreadonlycolor varchar, twofactorexpirydays int, timesheetkpitime varchar, engagementletteremailintrotext varchar, isdatasubmissionreportrequired boolean, cchtaxreturnexporttimeout varchar, cchtaxreturnexportwaittime varchar, etotaxreturnnotificationemailaddress varchar, eusttaxreturnnotificationemailaddress varchar, fftaxreturnnotificationemailaddress varchar, ishelptextupdate boolean, webicon varchar, istaxreturnconsentemailrequired boolean, webapplicationmenubackcolor varchar, webapplicationmenuforecolor varchar, isgeneratortesttemplate boolean, iswebsiteoffline boolean, iswebsiteactionnotification boolean, cchintegratorkey varchar, trainingtaxreturnnotificationemailaddress varchar, isengagementlettertermsemailrequired boolean, engagementlettertermsinfotext varchar, engagementletterccemailaddress varchar, isliveserver boolean, webapplicationbreadcrumbcolor varchar, webfooterimage varchar, passwordresetrequestexpirymins int, sessionlogouthours numeric, sessionlogoutinactivitymins int, timersleepinactivitymins int, verifyrequestexpirymins int, maxtimerintervalmins int, sqltimeoutalertcount int, smsalertemailaddress varchar, defaultazurelevelname varchar, elevatedazurelevelname varchar, twofactoraccesscodeexpirymins int, sqltimeoutelevatecount int, azurelevelelevateddatetime timestamp, logoscalefactor numeric, reportimage2 varchar, reportimage3 varchar, httpgatewaytimeoutretrywaittime int, httpinternalservererrorretrywaittime int, httprequesttimeoutretrywaittime int, httpretryattemptlimit int, httptoomanyrequestsretrywaittime int, httpunauthorizedretrywaittime int, securitywebserviceurl varchar, webserviceurl varchar, weburl varchar, webappleicon varchar, isblocksqlaccess boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.configid::int AS configid,
           t.appid::int AS appid,
           t.databaseid::int AS databaseid,
           t.cchremoteserverid::int AS cchremoteserverid,
           t.lastupdatedbyuid::int AS lastupdatedbyuid,
           t.defaulttaxreturntypeid::int AS defaulttaxreturntypeid,
           t.appinstanceid::int AS appinstanceid,
           t.alertemailaddress::varchar AS alertemailaddress,
           t.applicationcolor::varchar AS applicationcolor,
           t.applicationimage::varchar AS applicationimage,
           t.appnamespace::varchar AS appnamespace,
           t.backupdatetime::timestamp AS backupdatetime,
           t.currentdatetime::timestamp AS currentdatetime,
           t.deploymentdatetime::timestamp AS deploymentdatetime,
           COALESCE(t.isdeploymentinprogress, false) AS isdeploymentinprogress,
           COALESCE(t.issecurityrefresh, false) AS issecurityrefresh,
           t.passwordmaxchangesperday::int AS passwordmaxchangesperday,
           t.passwordmaxlength::int AS passwordmaxlength,
           t.passwordminlength::int AS passwordminlength,
           t.reportimage::varchar AS reportimage,
           t.testemailaddress::varchar AS testemailaddress,
           t.webimage::varchar AS webimage,
           t.generatorroot::varchar AS generatorroot,
           t.cchcountry::varchar AS cchcountry,
           t.cchofficename::varchar AS cchofficename,
           t.webimagesmall::varchar AS webimagesmall,
           COALESCE(t.isclientexport, false) AS isclientexport,
           COALESCE(t.istaxreturnexport, false) AS istaxreturnexport,
           t.downloadurl::varchar AS downloadurl,
           t.webapplicationbackcolor::varchar AS webapplicationbackcolor,
           t.webapplicationfilterbackcolor::varchar AS webapplicationfilterbackcolor,
           t.webapplicationfilterforecolor::varchar AS webapplicationfilterforecolor,
           t.webapplicationforecolor::varchar AS webapplicationforecolor,
           t.cchloginfailuredatetime::timestamp AS cchloginfailuredatetime,
           COALESCE(t.iswebcaptionupdate, false) AS iswebcaptionupdate,
           t.webapplicationbuttonbackcolor::varchar AS webapplicationbuttonbackcolor,
           t.webapplicationbuttonforecolor::varchar AS webapplicationbuttonforecolor,
           t.webapplicationheaderbackcolor::varchar AS webapplicationheaderbackcolor,
           t.webapplicationheaderforecolor::varchar AS webapplicationheaderforecolor,
           COALESCE(t.istaxreturnconfirmnotification, false) AS istaxreturnconfirmnotification,
           COALESCE(t.islivedatabase, false) AS islivedatabase,
           t.lastupdateddatetime::timestamp AS lastupdateddatetime,
           t.webapplicationreadonlycolor::varchar AS webapplicationreadonlycolor,
           t.twofactorexpirydays::int AS twofactorexpirydays,
           t.timesheetkpitime::varchar AS timesheetkpitime,
           t.engagementletteremailintrotext::varchar AS engagementletteremailintrotext,
           COALESCE(t.isdatasubmissionreportrequired, false) AS isdatasubmissionreportrequired,
           t.cchtaxreturnexporttimeout::varchar AS cchtaxreturnexporttimeout,
           t.cchtaxreturnexportwaittime::varchar AS cchtaxreturnexportwaittime,
           t.etotaxreturnnotificationemailaddress::varchar AS etotaxreturnnotificationemailaddress,
           t.eusttaxreturnnotificationemailaddress::varchar AS eusttaxreturnnotificationemailaddress,
           t.fftaxreturnnotificationemailaddress::varchar AS fftaxreturnnotificationemailaddress,
           COALESCE(t.ishelptextupdate, false) AS ishelptextupdate,
           t.webicon::varchar AS webicon,
           COALESCE(t.istaxreturnconsentemailrequired, false) AS istaxreturnconsentemailrequired,
           t.webapplicationmenubackcolor::varchar AS webapplicationmenubackcolor,
           t.webapplicationmenuforecolor::varchar AS webapplicationmenuforecolor,
           COALESCE(t.isgeneratortesttemplate, false) AS isgeneratortesttemplate,
           COALESCE(t.iswebsiteoffline, false) AS iswebsiteoffline,
           COALESCE(t.iswebsiteactionnotification, false) AS iswebsiteactionnotification,
           t.cchintegratorkey::varchar AS cchintegratorkey,
           t.trainingtaxreturnnotificationemailaddress::varchar AS trainingtaxreturnnotificationemailaddress,
           COALESCE(t.isengagementlettertermsemailrequired, false) AS isengagementlettertermsemailrequired,
           t.engagementlettertermsinfotext::varchar AS engagementlettertermsinfotext,
           t.engagementletterccemailaddress::varchar AS engagementletterccemailaddress,
           COALESCE(t.isliveserver, false) AS isliveserver,
           t.webapplicationbreadcrumbcolor::varchar AS webapplicationbreadcrumbcolor,
           t.webfooterimage::varchar AS webfooterimage,
           t.passwordresetrequestexpirymins::int AS passwordresetrequestexpirymins,
           t.sessionlogouthours::numeric AS sessionlogouthours,
           t.sessionlogoutinactivitymins::int AS sessionlogoutinactivitymins,
           t.timersleepinactivitymins::int AS timersleepinactivitymins,
           t.verifyrequestexpirymins::int AS verifyrequestexpirymins,
           t.maxtimerintervalmins::int AS maxtimerintervalmins,
           t.sqltimeoutalertcount::int AS sqltimeoutalertcount,
           t.smsalertemailaddress::varchar AS smsalertemailaddress,
           t.defaultazurelevelname::varchar AS defaultazurelevelname,
           t.elevatedazurelevelname::varchar AS elevatedazurelevelname,
           t.twofactoraccesscodeexpirymins::int AS twofactoraccesscodeexpirymins,
           t.sqltimeoutelevatecount::int AS sqltimeoutelevatecount,
           t.azurelevelelevateddatetime::timestamp AS azurelevelelevateddatetime,
           t.logoscalefactor::numeric AS logoscalefactor,
           t.reportimage2::varchar AS reportimage2,
           t.reportimage3::varchar AS reportimage3,
           t.httpgatewaytimeoutretrywaittime::int AS httpgatewaytimeoutretrywaittime,
           t.httpinternalservererrorretrywaittime::int AS httpinternalservererrorretrywaittime,
           t.httprequesttimeoutretrywaittime::int AS httprequesttimeoutretrywaittime,
           t.httpretryattemptlimit::int AS httpretryattemptlimit,
           t.httptoomanyrequestsretrywaittime::int AS httptoomanyrequestsretrywaittime,
           t.httpunauthorizedretrywaittime::int AS httpunauthorizedretrywaittime,
           t.securitywebserviceurl::varchar AS securitywebserviceurl,
           t.webserviceurl::varchar AS webserviceurl,
           t.weburl::varchar AS weburl,
           t.webappleicon::varchar AS webappleicon,
           COALESCE(t.isblocksqlaccess, false) AS isblocksqlaccess
    FROM config t
    WHERE (p_configid IS NULL OR t.configid = p_configid)
    ORDER BY t.configid
$$;

-- usp_System_GetConfig_SMSAlertRecipientList (system)
CREATE FUNCTION usp_system_getconfig_smsalertrecipientlist(
    p_configid int DEFAULT NULL)
RETURNS TABLE (configid int, appid int, databaseid int, cchremoteserverid int, lastupdatedbyuid int, defaulttaxreturntypeid int, appinstanceid int, alertemailaddress varchar, applicationcolor varchar, applicationimage varchar, appnamespace varchar, backupdatetime timestamp, currentdatetime timestamp, deploymentdatetime timestamp, isdeploymentinprogress boolean, issecurityrefresh boolean, passwordmaxchangesperday int, passwordmaxlength int, passwordminlength int, reportimage varchar, testemailaddress varchar, webimage varchar, generatorroot varchar, cchcountry varchar, cchofficename varchar, webimagesmall varchar, isclientexport boolean, istaxreturnexport boolean, downloadurl varchar, webapplicationbackcolor varchar, webapplicationfilterbackcolor varchar, webapplicationfilterforecolor varchar, webapplicationforecolor varchar, cchloginfailuredatetime timestamp, iswebcaptionupdate boolean, webapplicationbuttonbackcolor varchar, webapplicationbuttonforecolor varchar, webapplicationheaderbackcolor varchar, webapplicationheaderforecolor varchar, istaxreturnconfirmnotification boolean, islivedatabase boolean, lastupdateddatetime timestamp, webapplicationreadonlycolor varchar, twofactorexpirydays int, timesheetkpitime varchar, engagementletteremailintrotext varchar, isdatasubmissionreportrequired boolean, cchtaxreturnexporttimeout varchar, cchtaxreturnexportwaittime varchar, etotaxreturnnotificationemailaddress varchar, eusttaxreturnnotificationemailaddress varchar, fftaxreturnnotificationemailaddress varchar, ishelptextupdate boolean, webicon varchar, istaxreturnconsentemailrequired boolean, webapplicationmenubackcolor varchar, webapplicationmenuforecolor varchar, isgeneratortesttemplate boolean, iswebsiteoffline boolean, iswebsiteactionnotification boolean, cchintegratorkey varchar, trainingtaxreturnnotificationemailaddress varchar, isengagementlettertermsemailrequired boolean, engagementlettertermsinfotext varchar, engagementletterccemailaddress varchar, isliveserver boolean, webapplicationbreadcrumbcolor varchar, webfooterimage varchar, passwordresetrequestexpirymins int, sessionlogouthours numeric, sessionlogoutinactivitymins int, timersleepinactivitymins int, verifyrequestexpirymins int, maxtimerintervalmins int, sqltimeoutalertcount int, smsalertemailaddress varchar, defaultazurelevelname varchar, elevatedazurelevelname varchar, twofactoraccesscodeexpirymins int, sqltimeoutelevatecount int, azurelevelelevateddatetime timestamp, logoscalefactor numeric, reportimage2 varchar, reportimage3 varchar, httpgatewaytimeoutretrywaittime int, httpinternalservererrorretrywaittime int, httprequesttimeoutretrywaittime int, httpretryattemptlimit int, httptoomanyrequestsretrywaittime int, httpunauthorizedretrywaittime int, securitywebserviceurl varchar, webserviceurl varchar, weburl varchar, webappleicon varchar, isblocksqlaccess boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.configid::int AS configid,
           t.appid::int AS appid,
           t.databaseid::int AS databaseid,
           t.cchremoteserverid::int AS cchremoteserverid,
           t.lastupdatedbyuid::int AS lastupdatedbyuid,
           t.defaulttaxreturntypeid::int AS defaulttaxreturntypeid,
           t.appinstanceid::int AS appinstanceid,
           t.alertemailaddress::varchar AS alertemailaddress,
           t.applicationcolor::varchar AS applicationcolor,
           t.applicationimage::varchar AS applicationimage,
           t.appnamespace::varchar AS appnamespace,
           t.backupdatetime::timestamp AS backupdatetime,
           t.currentdatetime::timestamp AS currentdatetime,
           t.deploymentdatetime::timestamp AS deploymentdatetime,
           COALESCE(t.isdeploymentinprogress, false) AS isdeploymentinprogress,
           COALESCE(t.issecurityrefresh, false) AS issecurityrefresh,
           t.passwordmaxchangesperday::int AS passwordmaxchangesperday,
           t.passwordmaxlength::int AS passwordmaxlength,
           t.passwordminlength::int AS passwordminlength,
           t.reportimage::varchar AS reportimage,
           t.testemailaddress::varchar AS testemailaddress,
           t.webimage::varchar AS webimage,
           t.generatorroot::varchar AS generatorroot,
           t.cchcountry::varchar AS cchcountry,
           t.cchofficename::varchar AS cchofficename,
           t.webimagesmall::varchar AS webimagesmall,
           COALESCE(t.isclientexport, false) AS isclientexport,
           COALESCE(t.istaxreturnexport, false) AS istaxreturnexport,
           t.downloadurl::varchar AS downloadurl,
           t.webapplicationbackcolor::varchar AS webapplicationbackcolor,
           t.webapplicationfilterbackcolor::varchar AS webapplicationfilterbackcolor,
           t.webapplicationfilterforecolor::varchar AS webapplicationfilterforecolor,
           t.webapplicationforecolor::varchar AS webapplicationforecolor,
           t.cchloginfailuredatetime::timestamp AS cchloginfailuredatetime,
           COALESCE(t.iswebcaptionupdate, false) AS iswebcaptionupdate,
           t.webapplicationbuttonbackcolor::varchar AS webapplicationbuttonbackcolor,
           t.webapplicationbuttonforecolor::varchar AS webapplicationbuttonforecolor,
           t.webapplicationheaderbackcolor::varchar AS webapplicationheaderbackcolor,
           t.webapplicationheaderforecolor::varchar AS webapplicationheaderforecolor,
           COALESCE(t.istaxreturnconfirmnotification, false) AS istaxreturnconfirmnotification,
           COALESCE(t.islivedatabase, false) AS islivedatabase,
           t.lastupdateddatetime::timestamp AS lastupdateddatetime,
           t.webapplicationreadonlycolor::varchar AS webapplicationreadonlycolor,
           t.twofactorexpirydays::int AS twofactorexpirydays,
           t.timesheetkpitime::varchar AS timesheetkpitime,
           t.engagementletteremailintrotext::varchar AS engagementletteremailintrotext,
           COALESCE(t.isdatasubmissionreportrequired, false) AS isdatasubmissionreportrequired,
           t.cchtaxreturnexporttimeout::varchar AS cchtaxreturnexporttimeout,
           t.cchtaxreturnexportwaittime::varchar AS cchtaxreturnexportwaittime,
           t.etotaxreturnnotificationemailaddress::varchar AS etotaxreturnnotificationemailaddress,
           t.eusttaxreturnnotificationemailaddress::varchar AS eusttaxreturnnotificationemailaddress,
           t.fftaxreturnnotificationemailaddress::varchar AS fftaxreturnnotificationemailaddress,
           COALESCE(t.ishelptextupdate, false) AS ishelptextupdate,
           t.webicon::varchar AS webicon,
           COALESCE(t.istaxreturnconsentemailrequired, false) AS istaxreturnconsentemailrequired,
           t.webapplicationmenubackcolor::varchar AS webapplicationmenubackcolor,
           t.webapplicationmenuforecolor::varchar AS webapplicationmenuforecolor,
           COALESCE(t.isgeneratortesttemplate, false) AS isgeneratortesttemplate,
           COALESCE(t.iswebsiteoffline, false) AS iswebsiteoffline,
           COALESCE(t.iswebsiteactionnotification, false) AS iswebsiteactionnotification,
           t.cchintegratorkey::varchar AS cchintegratorkey,
           t.trainingtaxreturnnotificationemailaddress::varchar AS trainingtaxreturnnotificationemailaddress,
           COALESCE(t.isengagementlettertermsemailrequired, false) AS isengagementlettertermsemailrequired,
           t.engagementlettertermsinfotext::varchar AS engagementlettertermsinfotext,
           t.engagementletterccemailaddress::varchar AS engagementletterccemailaddress,
           COALESCE(t.isliveserver, false) AS isliveserver,
           t.webapplicationbreadcrumbcolor::varchar AS webapplicationbreadcrumbcolor,
           t.webfooterimage::varchar AS webfooterimage,
           t.passwordresetrequestexpirymins::int AS passwordresetrequestexpirymins,
           t.sessionlogouthours::numeric AS sessionlogouthours,
           t.sessionlogoutinactivitymins::int AS sessionlogoutinactivitymins,
           t.timersleepinactivitymins::int AS timersleepinactivitymins,
           t.verifyrequestexpirymins::int AS verifyrequestexpirymins,
           t.maxtimerintervalmins::int AS maxtimerintervalmins,
           t.sqltimeoutalertcount::int AS sqltimeoutalertcount,
           t.smsalertemailaddress::varchar AS smsalertemailaddress,
           t.defaultazurelevelname::varchar AS defaultazurelevelname,
           t.elevatedazurelevelname::varchar AS elevatedazurelevelname,
           t.twofactoraccesscodeexpirymins::int AS twofactoraccesscodeexpirymins,
           t.sqltimeoutelevatecount::int AS sqltimeoutelevatecount,
           t.azurelevelelevateddatetime::timestamp AS azurelevelelevateddatetime,
           t.logoscalefactor::numeric AS logoscalefactor,
           t.reportimage2::varchar AS reportimage2,
           t.reportimage3::varchar AS reportimage3,
           t.httpgatewaytimeoutretrywaittime::int AS httpgatewaytimeoutretrywaittime,
           t.httpinternalservererrorretrywaittime::int AS httpinternalservererrorretrywaittime,
           t.httprequesttimeoutretrywaittime::int AS httprequesttimeoutretrywaittime,
           t.httpretryattemptlimit::int AS httpretryattemptlimit,
           t.httptoomanyrequestsretrywaittime::int AS httptoomanyrequestsretrywaittime,
           t.httpunauthorizedretrywaittime::int AS httpunauthorizedretrywaittime,
           t.securitywebserviceurl::varchar AS securitywebserviceurl,
           t.webserviceurl::varchar AS webserviceurl,
           t.weburl::varchar AS weburl,
           t.webappleicon::varchar AS webappleicon,
           COALESCE(t.isblocksqlaccess, false) AS isblocksqlaccess
    FROM config t
    WHERE (p_configid IS NULL OR t.configid = p_configid)
    ORDER BY t.configid
$$;

-- usp_System_GetConfig_UpdateScript (system)
CREATE FUNCTION usp_system_getconfig_updatescript(
    p_configid int DEFAULT NULL)
RETURNS TABLE (configid int, appid int, databaseid int, cchremoteserverid int, lastupdatedbyuid int, defaulttaxreturntypeid int, appinstanceid int, alertemailaddress varchar, applicationcolor varchar, applicationimage varchar, appnamespace varchar, backupdatetime timestamp, currentdatetime timestamp, deploymentdatetime timestamp, isdeploymentinprogress boolean, issecurityrefresh boolean, passwordmaxchangesperday int, passwordmaxlength int, passwordminlength int, reportimage varchar, testemailaddress varchar, webimage varchar, generatorroot varchar, cchcountry varchar, cchofficename varchar, webimagesmall varchar, isclientexport boolean, istaxreturnexport boolean, downloadurl varchar, webapplicationbackcolor varchar, webapplicationfilterbackcolor varchar, webapplicationfilterforecolor varchar, webapplicationforecolor varchar, cchloginfailuredatetime timestamp, iswebcaptionupdate boolean, webapplicationbuttonbackcolor varchar, webapplicationbuttonforecolor varchar, webapplicationheaderbackcolor varchar, webapplicationheaderforecolor varchar, istaxreturnconfirmnotification boolean, islivedatabase boolean, lastupdateddatetime timestamp, webapplicationreadonlycolor varchar, twofactorexpirydays int, timesheetkpitime varchar, engagementletteremailintrotext varchar, isdatasubmissionreportrequired boolean, cchtaxreturnexporttimeout varchar, cchtaxreturnexportwaittime varchar, etotaxreturnnotificationemailaddress varchar, eusttaxreturnnotificationemailaddress varchar, fftaxreturnnotificationemailaddress varchar, ishelptextupdate boolean, webicon varchar, istaxreturnconsentemailrequired boolean, webapplicationmenubackcolor varchar, webapplicationmenuforecolor varchar, isgeneratortesttemplate boolean, iswebsiteoffline boolean, iswebsiteactionnotification boolean, cchintegratorkey varchar, trainingtaxreturnnotificationemailaddress varchar, isengagementlettertermsemailrequired boolean, engagementlettertermsinfotext varchar, engagementletterccemailaddress varchar, isliveserver boolean, webapplicationbreadcrumbcolor varchar, webfooterimage varchar, passwordresetrequestexpirymins int, sessionlogouthours numeric, sessionlogoutinactivitymins int, timersleepinactivitymins int, verifyrequestexpirymins int, maxtimerintervalmins int, sqltimeoutalertcount int, smsalertemailaddress varchar, defaultazurelevelname varchar, elevatedazurelevelname varchar, twofactoraccesscodeexpirymins int, sqltimeoutelevatecount int, azurelevelelevateddatetime timestamp, logoscalefactor numeric, reportimage2 varchar, reportimage3 varchar, httpgatewaytimeoutretrywaittime int, httpinternalservererrorretrywaittime int, httprequesttimeoutretrywaittime int, httpretryattemptlimit int, httptoomanyrequestsretrywaittime int, httpunauthorizedretrywaittime int, securitywebserviceurl varchar, webserviceurl varchar, weburl varchar, webappleicon varchar, isblocksqlaccess boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.configid::int AS configid,
           t.appid::int AS appid,
           t.databaseid::int AS databaseid,
           t.cchremoteserverid::int AS cchremoteserverid,
           t.lastupdatedbyuid::int AS lastupdatedbyuid,
           t.defaulttaxreturntypeid::int AS defaulttaxreturntypeid,
           t.appinstanceid::int AS appinstanceid,
           t.alertemailaddress::varchar AS alertemailaddress,
           t.applicationcolor::varchar AS applicationcolor,
           t.applicationimage::varchar AS applicationimage,
           t.appnamespace::varchar AS appnamespace,
           t.backupdatetime::timestamp AS backupdatetime,
           t.currentdatetime::timestamp AS currentdatetime,
           t.deploymentdatetime::timestamp AS deploymentdatetime,
           COALESCE(t.isdeploymentinprogress, false) AS isdeploymentinprogress,
           COALESCE(t.issecurityrefresh, false) AS issecurityrefresh,
           t.passwordmaxchangesperday::int AS passwordmaxchangesperday,
           t.passwordmaxlength::int AS passwordmaxlength,
           t.passwordminlength::int AS passwordminlength,
           t.reportimage::varchar AS reportimage,
           t.testemailaddress::varchar AS testemailaddress,
           t.webimage::varchar AS webimage,
           t.generatorroot::varchar AS generatorroot,
           t.cchcountry::varchar AS cchcountry,
           t.cchofficename::varchar AS cchofficename,
           t.webimagesmall::varchar AS webimagesmall,
           COALESCE(t.isclientexport, false) AS isclientexport,
           COALESCE(t.istaxreturnexport, false) AS istaxreturnexport,
           t.downloadurl::varchar AS downloadurl,
           t.webapplicationbackcolor::varchar AS webapplicationbackcolor,
           t.webapplicationfilterbackcolor::varchar AS webapplicationfilterbackcolor,
           t.webapplicationfilterforecolor::varchar AS webapplicationfilterforecolor,
           t.webapplicationforecolor::varchar AS webapplicationforecolor,
           t.cchloginfailuredatetime::timestamp AS cchloginfailuredatetime,
           COALESCE(t.iswebcaptionupdate, false) AS iswebcaptionupdate,
           t.webapplicationbuttonbackcolor::varchar AS webapplicationbuttonbackcolor,
           t.webapplicationbuttonforecolor::varchar AS webapplicationbuttonforecolor,
           t.webapplicationheaderbackcolor::varchar AS webapplicationheaderbackcolor,
           t.webapplicationheaderforecolor::varchar AS webapplicationheaderforecolor,
           COALESCE(t.istaxreturnconfirmnotification, false) AS istaxreturnconfirmnotification,
           COALESCE(t.islivedatabase, false) AS islivedatabase,
           t.lastupdateddatetime::timestamp AS lastupdateddatetime,
           t.webapplicationreadonlycolor::varchar AS webapplicationreadonlycolor,
           t.twofactorexpirydays::int AS twofactorexpirydays,
           t.timesheetkpitime::varchar AS timesheetkpitime,
           t.engagementletteremailintrotext::varchar AS engagementletteremailintrotext,
           COALESCE(t.isdatasubmissionreportrequired, false) AS isdatasubmissionreportrequired,
           t.cchtaxreturnexporttimeout::varchar AS cchtaxreturnexporttimeout,
           t.cchtaxreturnexportwaittime::varchar AS cchtaxreturnexportwaittime,
           t.etotaxreturnnotificationemailaddress::varchar AS etotaxreturnnotificationemailaddress,
           t.eusttaxreturnnotificationemailaddress::varchar AS eusttaxreturnnotificationemailaddress,
           t.fftaxreturnnotificationemailaddress::varchar AS fftaxreturnnotificationemailaddress,
           COALESCE(t.ishelptextupdate, false) AS ishelptextupdate,
           t.webicon::varchar AS webicon,
           COALESCE(t.istaxreturnconsentemailrequired, false) AS istaxreturnconsentemailrequired,
           t.webapplicationmenubackcolor::varchar AS webapplicationmenubackcolor,
           t.webapplicationmenuforecolor::varchar AS webapplicationmenuforecolor,
           COALESCE(t.isgeneratortesttemplate, false) AS isgeneratortesttemplate,
           COALESCE(t.iswebsiteoffline, false) AS iswebsiteoffline,
           COALESCE(t.iswebsiteactionnotification, false) AS iswebsiteactionnotification,
           t.cchintegratorkey::varchar AS cchintegratorkey,
           t.trainingtaxreturnnotificationemailaddress::varchar AS trainingtaxreturnnotificationemailaddress,
           COALESCE(t.isengagementlettertermsemailrequired, false) AS isengagementlettertermsemailrequired,
           t.engagementlettertermsinfotext::varchar AS engagementlettertermsinfotext,
           t.engagementletterccemailaddress::varchar AS engagementletterccemailaddress,
           COALESCE(t.isliveserver, false) AS isliveserver,
           t.webapplicationbreadcrumbcolor::varchar AS webapplicationbreadcrumbcolor,
           t.webfooterimage::varchar AS webfooterimage,
           t.passwordresetrequestexpirymins::int AS passwordresetrequestexpirymins,
           t.sessionlogouthours::numeric AS sessionlogouthours,
           t.sessionlogoutinactivitymins::int AS sessionlogoutinactivitymins,
           t.timersleepinactivitymins::int AS timersleepinactivitymins,
           t.verifyrequestexpirymins::int AS verifyrequestexpirymins,
           t.maxtimerintervalmins::int AS maxtimerintervalmins,
           t.sqltimeoutalertcount::int AS sqltimeoutalertcount,
           t.smsalertemailaddress::varchar AS smsalertemailaddress,
           t.defaultazurelevelname::varchar AS defaultazurelevelname,
           t.elevatedazurelevelname::varchar AS elevatedazurelevelname,
           t.twofactoraccesscodeexpirymins::int AS twofactoraccesscodeexpirymins,
           t.sqltimeoutelevatecount::int AS sqltimeoutelevatecount,
           t.azurelevelelevateddatetime::timestamp AS azurelevelelevateddatetime,
           t.logoscalefactor::numeric AS logoscalefactor,
           t.reportimage2::varchar AS reportimage2,
           t.reportimage3::varchar AS reportimage3,
           t.httpgatewaytimeoutretrywaittime::int AS httpgatewaytimeoutretrywaittime,
           t.httpinternalservererrorretrywaittime::int AS httpinternalservererrorretrywaittime,
           t.httprequesttimeoutretrywaittime::int AS httprequesttimeoutretrywaittime,
           t.httpretryattemptlimit::int AS httpretryattemptlimit,
           t.httptoomanyrequestsretrywaittime::int AS httptoomanyrequestsretrywaittime,
           t.httpunauthorizedretrywaittime::int AS httpunauthorizedretrywaittime,
           t.securitywebserviceurl::varchar AS securitywebserviceurl,
           t.webserviceurl::varchar AS webserviceurl,
           t.weburl::varchar AS weburl,
           t.webappleicon::varchar AS webappleicon,
           COALESCE(t.isblocksqlaccess, false) AS isblocksqlaccess
    FROM config t
    WHERE (p_configid IS NULL OR t.configid = p_configid)
    ORDER BY t.configid
$$;

-- usp_System_GetConfig_WebStatus (system)
CREATE FUNCTION usp_system_getconfig_webstatus(
    p_configid int DEFAULT NULL)
RETURNS TABLE (configid int, appid int, databaseid int, cchremoteserverid int, lastupdatedbyuid int, defaulttaxreturntypeid int, appinstanceid int, alertemailaddress varchar, applicationcolor varchar, applicationimage varchar, appnamespace varchar, backupdatetime timestamp, currentdatetime timestamp, deploymentdatetime timestamp, isdeploymentinprogress boolean, issecurityrefresh boolean, passwordmaxchangesperday int, passwordmaxlength int, passwordminlength int, reportimage varchar, testemailaddress varchar, webimage varchar, generatorroot varchar, cchcountry varchar, cchofficename varchar, webimagesmall varchar, isclientexport boolean, istaxreturnexport boolean, downloadurl varchar, webapplicationbackcolor varchar, webapplicationfilterbackcolor varchar, webapplicationfilterforecolor varchar, webapplicationforecolor varchar, cchloginfailuredatetime timestamp, iswebcaptionupdate boolean, webapplicationbuttonbackcolor varchar, webapplicationbuttonforecolor varchar, webapplicationheaderbackcolor varchar, webapplicationheaderforecolor varchar, istaxreturnconfirmnotification boolean, islivedatabase boolean, lastupdateddatetime timestamp, webapplicationreadonlycolor varchar, twofactorexpirydays int, timesheetkpitime varchar, engagementletteremailintrotext varchar, isdatasubmissionreportrequired boolean, cchtaxreturnexporttimeout varchar, cchtaxreturnexportwaittime varchar, etotaxreturnnotificationemailaddress varchar, eusttaxreturnnotificationemailaddress varchar, fftaxreturnnotificationemailaddress varchar, ishelptextupdate boolean, webicon varchar, istaxreturnconsentemailrequired boolean, webapplicationmenubackcolor varchar, webapplicationmenuforecolor varchar, isgeneratortesttemplate boolean, iswebsiteoffline boolean, iswebsiteactionnotification boolean, cchintegratorkey varchar, trainingtaxreturnnotificationemailaddress varchar, isengagementlettertermsemailrequired boolean, engagementlettertermsinfotext varchar, engagementletterccemailaddress varchar, isliveserver boolean, webapplicationbreadcrumbcolor varchar, webfooterimage varchar, passwordresetrequestexpirymins int, sessionlogouthours numeric, sessionlogoutinactivitymins int, timersleepinactivitymins int, verifyrequestexpirymins int, maxtimerintervalmins int, sqltimeoutalertcount int, smsalertemailaddress varchar, defaultazurelevelname varchar, elevatedazurelevelname varchar, twofactoraccesscodeexpirymins int, sqltimeoutelevatecount int, azurelevelelevateddatetime timestamp, logoscalefactor numeric, reportimage2 varchar, reportimage3 varchar, httpgatewaytimeoutretrywaittime int, httpinternalservererrorretrywaittime int, httprequesttimeoutretrywaittime int, httpretryattemptlimit int, httptoomanyrequestsretrywaittime int, httpunauthorizedretrywaittime int, securitywebserviceurl varchar, webserviceurl varchar, weburl varchar, webappleicon varchar, isblocksqlaccess boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.configid::int AS configid,
           t.appid::int AS appid,
           t.databaseid::int AS databaseid,
           t.cchremoteserverid::int AS cchremoteserverid,
           t.lastupdatedbyuid::int AS lastupdatedbyuid,
           t.defaulttaxreturntypeid::int AS defaulttaxreturntypeid,
           t.appinstanceid::int AS appinstanceid,
           t.alertemailaddress::varchar AS alertemailaddress,
           t.applicationcolor::varchar AS applicationcolor,
           t.applicationimage::varchar AS applicationimage,
           t.appnamespace::varchar AS appnamespace,
           t.backupdatetime::timestamp AS backupdatetime,
           t.currentdatetime::timestamp AS currentdatetime,
           t.deploymentdatetime::timestamp AS deploymentdatetime,
           COALESCE(t.isdeploymentinprogress, false) AS isdeploymentinprogress,
           COALESCE(t.issecurityrefresh, false) AS issecurityrefresh,
           t.passwordmaxchangesperday::int AS passwordmaxchangesperday,
           t.passwordmaxlength::int AS passwordmaxlength,
           t.passwordminlength::int AS passwordminlength,
           t.reportimage::varchar AS reportimage,
           t.testemailaddress::varchar AS testemailaddress,
           t.webimage::varchar AS webimage,
           t.generatorroot::varchar AS generatorroot,
           t.cchcountry::varchar AS cchcountry,
           t.cchofficename::varchar AS cchofficename,
           t.webimagesmall::varchar AS webimagesmall,
           COALESCE(t.isclientexport, false) AS isclientexport,
           COALESCE(t.istaxreturnexport, false) AS istaxreturnexport,
           t.downloadurl::varchar AS downloadurl,
           t.webapplicationbackcolor::varchar AS webapplicationbackcolor,
           t.webapplicationfilterbackcolor::varchar AS webapplicationfilterbackcolor,
           t.webapplicationfilterforecolor::varchar AS webapplicationfilterforecolor,
           t.webapplicationforecolor::varchar AS webapplicationforecolor,
           t.cchloginfailuredatetime::timestamp AS cchloginfailuredatetime,
           COALESCE(t.iswebcaptionupdate, false) AS iswebcaptionupdate,
           t.webapplicationbuttonbackcolor::varchar AS webapplicationbuttonbackcolor,
           t.webapplicationbuttonforecolor::varchar AS webapplicationbuttonforecolor,
           t.webapplicationheaderbackcolor::varchar AS webapplicationheaderbackcolor,
           t.webapplicationheaderforecolor::varchar AS webapplicationheaderforecolor,
           COALESCE(t.istaxreturnconfirmnotification, false) AS istaxreturnconfirmnotification,
           COALESCE(t.islivedatabase, false) AS islivedatabase,
           t.lastupdateddatetime::timestamp AS lastupdateddatetime,
           t.webapplicationreadonlycolor::varchar AS webapplicationreadonlycolor,
           t.twofactorexpirydays::int AS twofactorexpirydays,
           t.timesheetkpitime::varchar AS timesheetkpitime,
           t.engagementletteremailintrotext::varchar AS engagementletteremailintrotext,
           COALESCE(t.isdatasubmissionreportrequired, false) AS isdatasubmissionreportrequired,
           t.cchtaxreturnexporttimeout::varchar AS cchtaxreturnexporttimeout,
           t.cchtaxreturnexportwaittime::varchar AS cchtaxreturnexportwaittime,
           t.etotaxreturnnotificationemailaddress::varchar AS etotaxreturnnotificationemailaddress,
           t.eusttaxreturnnotificationemailaddress::varchar AS eusttaxreturnnotificationemailaddress,
           t.fftaxreturnnotificationemailaddress::varchar AS fftaxreturnnotificationemailaddress,
           COALESCE(t.ishelptextupdate, false) AS ishelptextupdate,
           t.webicon::varchar AS webicon,
           COALESCE(t.istaxreturnconsentemailrequired, false) AS istaxreturnconsentemailrequired,
           t.webapplicationmenubackcolor::varchar AS webapplicationmenubackcolor,
           t.webapplicationmenuforecolor::varchar AS webapplicationmenuforecolor,
           COALESCE(t.isgeneratortesttemplate, false) AS isgeneratortesttemplate,
           COALESCE(t.iswebsiteoffline, false) AS iswebsiteoffline,
           COALESCE(t.iswebsiteactionnotification, false) AS iswebsiteactionnotification,
           t.cchintegratorkey::varchar AS cchintegratorkey,
           t.trainingtaxreturnnotificationemailaddress::varchar AS trainingtaxreturnnotificationemailaddress,
           COALESCE(t.isengagementlettertermsemailrequired, false) AS isengagementlettertermsemailrequired,
           t.engagementlettertermsinfotext::varchar AS engagementlettertermsinfotext,
           t.engagementletterccemailaddress::varchar AS engagementletterccemailaddress,
           COALESCE(t.isliveserver, false) AS isliveserver,
           t.webapplicationbreadcrumbcolor::varchar AS webapplicationbreadcrumbcolor,
           t.webfooterimage::varchar AS webfooterimage,
           t.passwordresetrequestexpirymins::int AS passwordresetrequestexpirymins,
           t.sessionlogouthours::numeric AS sessionlogouthours,
           t.sessionlogoutinactivitymins::int AS sessionlogoutinactivitymins,
           t.timersleepinactivitymins::int AS timersleepinactivitymins,
           t.verifyrequestexpirymins::int AS verifyrequestexpirymins,
           t.maxtimerintervalmins::int AS maxtimerintervalmins,
           t.sqltimeoutalertcount::int AS sqltimeoutalertcount,
           t.smsalertemailaddress::varchar AS smsalertemailaddress,
           t.defaultazurelevelname::varchar AS defaultazurelevelname,
           t.elevatedazurelevelname::varchar AS elevatedazurelevelname,
           t.twofactoraccesscodeexpirymins::int AS twofactoraccesscodeexpirymins,
           t.sqltimeoutelevatecount::int AS sqltimeoutelevatecount,
           t.azurelevelelevateddatetime::timestamp AS azurelevelelevateddatetime,
           t.logoscalefactor::numeric AS logoscalefactor,
           t.reportimage2::varchar AS reportimage2,
           t.reportimage3::varchar AS reportimage3,
           t.httpgatewaytimeoutretrywaittime::int AS httpgatewaytimeoutretrywaittime,
           t.httpinternalservererrorretrywaittime::int AS httpinternalservererrorretrywaittime,
           t.httprequesttimeoutretrywaittime::int AS httprequesttimeoutretrywaittime,
           t.httpretryattemptlimit::int AS httpretryattemptlimit,
           t.httptoomanyrequestsretrywaittime::int AS httptoomanyrequestsretrywaittime,
           t.httpunauthorizedretrywaittime::int AS httpunauthorizedretrywaittime,
           t.securitywebserviceurl::varchar AS securitywebserviceurl,
           t.webserviceurl::varchar AS webserviceurl,
           t.weburl::varchar AS weburl,
           t.webappleicon::varchar AS webappleicon,
           COALESCE(t.isblocksqlaccess, false) AS isblocksqlaccess
    FROM config t
    WHERE (p_configid IS NULL OR t.configid = p_configid)
    ORDER BY t.configid
$$;

-- usp_System_GetDBScheduleJob (system)
CREATE FUNCTION usp_system_getdbschedulejob(
    p_dbschedulejobid int DEFAULT NULL)
RETURNS TABLE (isimmediate boolean, jobdisplayname varchar, jobid int, jobname varchar, operationsubtypeid int, overridequerytimeout int, parametertext varchar, requestedbyuid int)
LANGUAGE sql STABLE AS $$
    SELECT COALESCE(t.isimmediate, false) AS isimmediate,
           t.jobdisplayname::varchar AS jobdisplayname,
           t.jobid::int AS jobid,
           t.jobname::varchar AS jobname,
           t.operationsubtypeid::int AS operationsubtypeid,
           t.overridequerytimeout::int AS overridequerytimeout,
           t.parametertext::varchar AS parametertext,
           t.requestedbyuid::int AS requestedbyuid
    FROM dbschedulejob t
    WHERE (p_dbschedulejobid IS NULL OR t.dbschedulejobid = p_dbschedulejobid)
    ORDER BY t.dbschedulejobid
$$;

-- usp_System_GetDBScheduleJob_IsBlackOutTime (system)
CREATE FUNCTION usp_system_getdbschedulejob_isblackouttime(
    p_dbschedulejobid int DEFAULT NULL)
RETURNS TABLE (dbschedulejobid int, dbschedulejobname varchar, isimmediate boolean, jobdisplayname varchar, jobid int, jobname varchar, operationsubtypeid int, overridequerytimeout int, parametertext varchar, requestedbyuid int)
LANGUAGE sql STABLE AS $$
    SELECT t.dbschedulejobid::int AS dbschedulejobid,
           t.dbschedulejobname::varchar AS dbschedulejobname,
           COALESCE(t.isimmediate, false) AS isimmediate,
           t.jobdisplayname::varchar AS jobdisplayname,
           t.jobid::int AS jobid,
           t.jobname::varchar AS jobname,
           t.operationsubtypeid::int AS operationsubtypeid,
           t.overridequerytimeout::int AS overridequerytimeout,
           t.parametertext::varchar AS parametertext,
           t.requestedbyuid::int AS requestedbyuid
    FROM dbschedulejob t
    WHERE (p_dbschedulejobid IS NULL OR t.dbschedulejobid = p_dbschedulejobid)
    ORDER BY t.dbschedulejobid
$$;

-- usp_System_GetDBScheduleJob_TaskList (system)
CREATE FUNCTION usp_system_getdbschedulejob_tasklist(
    p_dbschedulejobid int DEFAULT NULL)
RETURNS TABLE (dbschedulejobid int, dbschedulejobname varchar, isimmediate boolean, jobdisplayname varchar, jobid int, jobname varchar, operationsubtypeid int, overridequerytimeout int, parametertext varchar, requestedbyuid int)
LANGUAGE sql STABLE AS $$
    SELECT t.dbschedulejobid::int AS dbschedulejobid,
           t.dbschedulejobname::varchar AS dbschedulejobname,
           COALESCE(t.isimmediate, false) AS isimmediate,
           t.jobdisplayname::varchar AS jobdisplayname,
           t.jobid::int AS jobid,
           t.jobname::varchar AS jobname,
           t.operationsubtypeid::int AS operationsubtypeid,
           t.overridequerytimeout::int AS overridequerytimeout,
           t.parametertext::varchar AS parametertext,
           t.requestedbyuid::int AS requestedbyuid
    FROM dbschedulejob t
    WHERE (p_dbschedulejobid IS NULL OR t.dbschedulejobid = p_dbschedulejobid)
    ORDER BY t.dbschedulejobid
$$;

-- usp_System_GetRemoteServer (system)
CREATE FUNCTION usp_system_getremoteserver(
    p_remoteserverid int DEFAULT NULL)
RETURNS TABLE (isautodelete boolean, loginpassword varchar, port int, remoteserverid int, servername varchar, username varchar)
LANGUAGE sql STABLE AS $$
    SELECT COALESCE(t.isautodelete, false) AS isautodelete,
           t.loginpassword::varchar AS loginpassword,
           t.port::int AS port,
           t.remoteserverid::int AS remoteserverid,
           t.servername::varchar AS servername,
           t.username::varchar AS username
    FROM remoteserver t
    WHERE (p_remoteserverid IS NULL OR t.remoteserverid = p_remoteserverid)
    ORDER BY t.remoteserverid
$$;

-- usp_System_GetRemoteServer_UpdateScript (system)
CREATE FUNCTION usp_system_getremoteserver_updatescript(
    p_remoteserverid int DEFAULT NULL)
RETURNS TABLE (remoteserverid int, isautodelete boolean, loginpassword varchar, port int, servername varchar, username varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.remoteserverid::int AS remoteserverid,
           COALESCE(t.isautodelete, false) AS isautodelete,
           t.loginpassword::varchar AS loginpassword,
           t.port::int AS port,
           t.servername::varchar AS servername,
           t.username::varchar AS username
    FROM remoteserver t
    WHERE (p_remoteserverid IS NULL OR t.remoteserverid = p_remoteserverid)
    ORDER BY t.remoteserverid
$$;

-- usp_System_GetRemoteServerType (system)
CREATE FUNCTION usp_system_getremoteservertype(
    p_remoteservertypeid int DEFAULT NULL)
RETURNS TABLE (remoteservertypeid int, remoteservertypename varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.remoteservertypeid::int AS remoteservertypeid,
           t.remoteservertypename::varchar AS remoteservertypename
    FROM remoteservertype t
    WHERE (p_remoteservertypeid IS NULL OR t.remoteservertypeid = p_remoteservertypeid)
    ORDER BY t.remoteservertypeid
$$;

-- usp_System_GetTrafficLight (system)
CREATE FUNCTION usp_system_gettrafficlight()
RETURNS TABLE (trafficlightid int, trafficlightname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.trafficlightid::int AS trafficlightid,
           t.trafficlightname::varchar AS trafficlightname
    FROM trafficlight t
    ORDER BY t.trafficlightid
$$;
