-- Procedures of part P3-lookups-client: plain Gets (a select with the filters as parameters), Saves
-- (insert or update, handing the key back as the InputOutput column) and Deletes.

-- usp_DeleteClient (delete)
CREATE FUNCTION usp_deleteclient(
    p_clientid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM client WHERE client.clientid = p_clientid;
$$;

-- usp_DeleteClientExtensionType (delete)
CREATE FUNCTION usp_deleteclientextensiontype(
    p_clientextensiontypeid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM clientextensiontype WHERE clientextensiontype.clientextensiontypeid = p_clientextensiontypeid;
$$;

-- usp_DeleteClientPrice (delete)
CREATE FUNCTION usp_deleteclientprice(
    p_clientpriceid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM clientprice WHERE clientprice.clientpriceid = p_clientpriceid;
$$;

-- usp_DeleteExtensionType (delete)
CREATE FUNCTION usp_deleteextensiontype(
    p_extensiontypeid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM extensiontype WHERE extensiontype.extensiontypeid = p_extensiontypeid;
$$;

-- usp_DeleteFileRef (delete)
CREATE FUNCTION usp_deletefileref(
    p_filerefid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM fileref WHERE fileref.filerefid = p_filerefid;
$$;

-- usp_DeleteHelpText (delete)
CREATE FUNCTION usp_deletehelptext(
    p_helptextid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM helptext WHERE helptext.helptextid = p_helptextid;
$$;

-- usp_DeleteQuestionScreen (delete)
CREATE FUNCTION usp_deletequestionscreen(
    p_questionscreenid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM questionscreen WHERE questionscreen.questionscreenid = p_questionscreenid;
$$;

-- usp_DeleteTemplateFile (delete)
CREATE FUNCTION usp_deletetemplatefile(
    p_templatefileid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM templatefile WHERE templatefile.templatefileid = p_templatefileid;
$$;

-- usp_DeleteWinScreen (delete)
CREATE FUNCTION usp_deletewinscreen(
    p_winscreenid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM winscreen WHERE winscreen.winscreenid = p_winscreenid;
$$;

-- usp_GetAccountOwnershipType (get-lookup)
CREATE FUNCTION usp_getaccountownershiptype(
    p_accountownershiptypeid int DEFAULT NULL)
RETURNS TABLE (accountownershiptypeid int, accountownershiptypename varchar, isjointaccountwithothers boolean, issignatureauthority boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.accountownershiptypeid::int AS accountownershiptypeid,
           t.accountownershiptypename::varchar AS accountownershiptypename,
           COALESCE(t.isjointaccountwithothers, false) AS isjointaccountwithothers,
           COALESCE(t.issignatureauthority, false) AS issignatureauthority
    FROM accountownershiptype t
    WHERE (p_accountownershiptypeid IS NULL OR t.accountownershiptypeid = p_accountownershiptypeid)
    ORDER BY t.accountownershiptypeid
$$;

-- usp_GetAddress (get-entity)
CREATE FUNCTION usp_getaddress(
    p_addressid int DEFAULT NULL)
RETURNS TABLE (addressid int, apartmentno varchar, countryid int, county varchar, fulladdress varchar, isuk boolean, isus boolean, postcode varchar, postcodeurl varchar, shortaddress varchar, streetaddress varchar, taxreturnid int, town varchar, usstateid int, clientid int)
LANGUAGE sql STABLE AS $$
    SELECT t.addressid::int AS addressid,
           t.apartmentno::varchar AS apartmentno,
           t.countryid::int AS countryid,
           t.county::varchar AS county,
           concat_ws(', ', NULLIF(t.apartmentno, ''), NULLIF(t.streetaddress, ''), NULLIF(t.town, ''), NULLIF(t.county, ''),
                     s.usstatecode, NULLIF(t.postcode, ''), c.countryname)::varchar AS fulladdress,
           -- UK / US as the address's country is (the save sets no flag of its own)
           COALESCE(t.isuk OR c.isuk, false) AS isuk,
           COALESCE(t.isus OR c.isus, false) AS isus,
           t.postcode::varchar AS postcode,
           CASE WHEN NULLIF(t.postcode, '') IS NOT NULL THEN 'https://www.google.com/maps/search/?api=1&query=' || replace(t.postcode, ' ', '+') END::varchar AS postcodeurl,
           concat_ws(', ', NULLIF(t.streetaddress, ''), NULLIF(t.town, ''), NULLIF(t.postcode, ''))::varchar AS shortaddress,
           t.streetaddress::varchar AS streetaddress,
           t.taxreturnid::int AS taxreturnid,
           t.town::varchar AS town,
           t.usstateid::int AS usstateid,
           t.clientid::int AS clientid
    FROM address t
    LEFT JOIN usstate s ON s.usstateid = t.usstateid
    LEFT JOIN country c ON c.countryid = t.countryid
    WHERE (p_addressid IS NULL OR t.addressid = p_addressid)
    ORDER BY t.addressid
$$;

-- usp_GetAffiliation (get-entity)
CREATE FUNCTION usp_getaffiliation(
    p_isactive boolean DEFAULT NULL)
RETURNS TABLE (affiliationid int, affiliationname varchar, isactive boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.affiliationid::int AS affiliationid,
           t.affiliationname::varchar AS affiliationname,
           COALESCE(t.isactive, false) AS isactive
    FROM affiliation t
    WHERE (p_isactive IS NOT TRUE OR t.isactive)
    ORDER BY t.affiliationid
$$;

-- usp_SaveAffiliation (save)
CREATE FUNCTION usp_saveaffiliation(
    p_affiliationid int DEFAULT NULL,
    p_affiliationname varchar DEFAULT NULL,
    p_isactive boolean DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (affiliationid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF COALESCE(trim(p_affiliationname), '') = '' THEN
        RAISE EXCEPTION '* The Affiliation name is required';
    END IF;
    IF EXISTS (SELECT FROM affiliation x WHERE lower(x.affiliationname) = lower(trim(p_affiliationname))
               AND x.affiliationid IS DISTINCT FROM p_affiliationid) THEN
        RAISE EXCEPTION '* An Affiliation named ''%'' already exists', trim(p_affiliationname);
    END IF;
    IF p_affiliationid IS NULL THEN
        INSERT INTO affiliation (affiliationname, isactive)
        VALUES (trim(p_affiliationname), COALESCE(p_isactive, false))
        RETURNING affiliation.affiliationid INTO p_affiliationid;
    ELSE
        UPDATE affiliation SET affiliationname = trim(p_affiliationname),
            isactive = COALESCE(p_isactive, affiliation.isactive)
        WHERE affiliation.affiliationid = p_affiliationid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Affiliation';
        END IF;
    END IF;
    RETURN QUERY SELECT p_affiliationid;
END $$;

-- usp_DeleteAffiliation (delete)
CREATE FUNCTION usp_deleteaffiliation(
    p_affiliationid int DEFAULT NULL)
RETURNS void
LANGUAGE plpgsql AS $$
BEGIN
    IF EXISTS (SELECT FROM client c WHERE c.affiliationid = p_affiliationid) THEN
        RAISE EXCEPTION '* The Affiliation is held by clients and cannot be deleted';
    END IF;
    DELETE FROM affiliation WHERE affiliation.affiliationid = p_affiliationid;
END $$;

-- usp_GetBankAccountType (get-lookup)
CREATE FUNCTION usp_getbankaccounttype(
    p_bankaccounttypeid int DEFAULT NULL)
RETURNS TABLE (bankaccounttypeid int, bankaccounttypename varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.bankaccounttypeid::int AS bankaccounttypeid,
           t.bankaccounttypename::varchar AS bankaccounttypename
    FROM bankaccounttype t
    WHERE (p_bankaccounttypeid IS NULL OR t.bankaccounttypeid = p_bankaccounttypeid)
    ORDER BY t.bankaccounttypeid
$$;

-- usp_GetBenefitType (get-lookup)
CREATE FUNCTION usp_getbenefittype(
    p_benefittypeid int DEFAULT NULL)
RETURNS TABLE (benefittypeid int, benefittypename varchar, isother boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.benefittypeid::int AS benefittypeid,
           t.benefittypename::varchar AS benefittypename,
           COALESCE(t.isother, false) AS isother
    FROM benefittype t
    WHERE (p_benefittypeid IS NULL OR t.benefittypeid = p_benefittypeid)
    ORDER BY t.benefittypeid
$$;

-- usp_GetBusinessActivity (get-entity)
CREATE FUNCTION usp_getbusinessactivity(
    p_businessactivityid int DEFAULT NULL,
    p_businessactivityareaid int DEFAULT NULL)
RETURNS TABLE (businessactivityid int, businessactivityname varchar, businessactivityareaid int, businessactivityfullname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.businessactivityid::int AS businessactivityid,
           t.businessactivityname::varchar AS businessactivityname,
           t.businessactivityareaid::int AS businessactivityareaid,
           t.businessactivityfullname::varchar AS businessactivityfullname
    FROM businessactivity t
    WHERE (p_businessactivityid IS NULL OR t.businessactivityid = p_businessactivityid)
      AND (p_businessactivityareaid IS NULL OR t.businessactivityareaid = p_businessactivityareaid)
    ORDER BY t.businessactivityid
$$;

-- usp_GetBusinessActivityArea (get-entity)
CREATE FUNCTION usp_getbusinessactivityarea(
    p_businessactivityareaid int DEFAULT NULL)
RETURNS TABLE (businessactivityareaid int, businessactivityareaname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.businessactivityareaid::int AS businessactivityareaid,
           t.businessactivityareaname::varchar AS businessactivityareaname
    FROM businessactivityarea t
    WHERE (p_businessactivityareaid IS NULL OR t.businessactivityareaid = p_businessactivityareaid)
    ORDER BY t.businessactivityareaid
$$;

-- usp_GetCanadianTFSAType (get-lookup)
CREATE FUNCTION usp_getcanadiantfsatype(
    p_canadiantfsatypeid int DEFAULT NULL)
RETURNS TABLE (canadiantfsatypeid int, canadiantfsatypename varchar, isannuitycontract boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.canadiantfsatypeid::int AS canadiantfsatypeid,
           t.canadiantfsatypename::varchar AS canadiantfsatypename,
           COALESCE(t.isannuitycontract, false) AS isannuitycontract
    FROM canadiantfsatype t
    WHERE (p_canadiantfsatypeid IS NULL OR t.canadiantfsatypeid = p_canadiantfsatypeid)
    ORDER BY t.canadiantfsatypeid
$$;

-- usp_GetCCHClientExportStatus (get-lookup)
CREATE FUNCTION usp_getcchclientexportstatus(
    p_cchclientexportstatusid int DEFAULT NULL)
RETURNS TABLE (cchclientexportstatusid int, cchclientexportstatusname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.cchclientexportstatusid::int AS cchclientexportstatusid,
           t.cchclientexportstatusname::varchar AS cchclientexportstatusname
    FROM cchclientexportstatus t
    WHERE (p_cchclientexportstatusid IS NULL OR t.cchclientexportstatusid = p_cchclientexportstatusid)
    ORDER BY t.cchclientexportstatusid
$$;

-- usp_GetCCHExportStatus (get-lookup)
CREATE FUNCTION usp_getcchexportstatus(
    p_cchexportstatusid int DEFAULT NULL)
RETURNS TABLE (cchexportstatusid int, cchexportstatusname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.cchexportstatusid::int AS cchexportstatusid,
           t.cchexportstatusname::varchar AS cchexportstatusname
    FROM cchexportstatus t
    WHERE (p_cchexportstatusid IS NULL OR t.cchexportstatusid = p_cchexportstatusid)
    ORDER BY t.cchexportstatusid
$$;

-- usp_GetCCHImportStatus (get-lookup)
CREATE FUNCTION usp_getcchimportstatus(
    p_cchimportstatusid int DEFAULT NULL)
RETURNS TABLE (cchimportstatusid int, cchimportstatusname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.cchimportstatusid::int AS cchimportstatusid,
           t.cchimportstatusname::varchar AS cchimportstatusname
    FROM cchimportstatus t
    WHERE (p_cchimportstatusid IS NULL OR t.cchimportstatusid = p_cchimportstatusid)
    ORDER BY t.cchimportstatusid
$$;

-- usp_GetCCHTaxReturnWorksheetSection (get-lookup)
CREATE FUNCTION usp_getcchtaxreturnworksheetsection(
    p_fragmentid int DEFAULT NULL)
RETURNS TABLE (fragmentid int, taxreturnworksheetsectionid int, worksheetsectionname varchar, worksheetsectionfullname varchar, sortorder int, gridname varchar, worksheetsubsectionname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.fragmentid::int AS fragmentid,
           t.taxreturnworksheetsectionid::int AS taxreturnworksheetsectionid,
           t.worksheetsectionname::varchar AS worksheetsectionname,
           (concat_ws(' - ', (SELECT f.worksheetname FROM fragment f WHERE f.fragmentid = t.fragmentid), t.worksheetsectionname, t.worksheetsubsectionname))::varchar AS worksheetsectionfullname,
           t.sortorder::int AS sortorder,
           t.gridname::varchar AS gridname,
           t.worksheetsubsectionname::varchar AS worksheetsubsectionname
    FROM cchtaxreturnworksheetsection t
    WHERE (p_fragmentid IS NULL OR t.fragmentid = p_fragmentid)
    ORDER BY t.taxreturnworksheetsectionid
$$;

-- usp_GetChangeLog (get-entity)
CREATE FUNCTION usp_getchangelog(
    p_changelogid int DEFAULT NULL)
RETURNS TABLE (addedtext varchar, changelogid int, changelogtypename varchar, changetext varchar, itemname varchar, itemtypename varchar, parentitemname varchar, trafficlightid int, clientid int)
LANGUAGE sql STABLE AS $$
    SELECT (to_char(t.addeddatetime, 'DD/MM/YYYY HH24:MI') || COALESCE(' by ' || (SELECT u.displayname FROM dbuser u WHERE u.dbuserid = t.addedbyuid), ''))::varchar AS addedtext,
           t.changelogid::int AS changelogid,
           j1.changelogtypename::varchar AS changelogtypename,
           t.changetext::varchar AS changetext,
           t.itemname::varchar AS itemname,
           (t.itemname)::varchar AS itemtypename,
           t.parentitemname::varchar AS parentitemname,
           (CASE t.changelogtypeid WHEN 1 THEN 1 WHEN 2 THEN 2 WHEN 3 THEN 3 ELSE 4 END)::int AS trafficlightid,
           t.clientid::int AS clientid
    FROM changelog t
    LEFT JOIN changelogtype j1 ON j1.changelogtypeid = t.changelogtypeid
    WHERE (p_changelogid IS NULL OR t.changelogid = p_changelogid)
    ORDER BY t.changelogid
$$;

-- usp_GetChangeLog_List (get-list)
CREATE FUNCTION usp_getchangelog_list(
    p_datefrom date DEFAULT NULL,
    p_dateto date DEFAULT NULL,
    p_addedbyuid int DEFAULT NULL,
    p_changelogtypeid int DEFAULT NULL,
    p_procrootid int DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (addedbyuid int, addedtext varchar, changelogid int, changelogtypeid int, changelogtypename varchar, itemname varchar, itemtypename varchar, procrootid int, shortchangetext varchar, taxreturnid int, trafficlightid int, clientid int, filerefid int, hasfileref boolean)
LANGUAGE sql STABLE AS $$
    SELECT (t.addedbyuid)::int AS addedbyuid,
           (to_char(t.addeddatetime, 'DD/MM/YYYY HH24:MI') || COALESCE(' by ' || (SELECT u.displayname FROM dbuser u WHERE u.dbuserid = t.addedbyuid), ''))::varchar AS addedtext,
           t.changelogid::int AS changelogid,
           t.changelogtypeid::int AS changelogtypeid,
           j1.changelogtypename::varchar AS changelogtypename,
           t.itemname::varchar AS itemname,
           (t.itemname)::varchar AS itemtypename,
           t.procrootid::int AS procrootid,
           (CASE WHEN length(t.changetext) > 100 THEN left(t.changetext, 97) || '...' ELSE t.changetext END)::varchar AS shortchangetext,
           -- The tax return a row logs: its parent, or the row's item where it logs a section of the
           -- return itself (the silos log the return as the parent of its entities); Address and
           -- Client Price rows log no return
           (CASE WHEN COALESCE(t.procrootid, 0) NOT IN (9126, 10633) THEN COALESCE(t.parentitemid, t.itemid) END)::int AS taxreturnid,
           (CASE t.changelogtypeid WHEN 1 THEN 1 WHEN 2 THEN 2 WHEN 3 THEN 3 ELSE 4 END)::int AS trafficlightid,
           t.clientid::int AS clientid,
           t.filerefid::int AS filerefid,
           (t.filerefid IS NOT NULL)::boolean AS hasfileref
    FROM changelog t
    LEFT JOIN changelogtype j1 ON j1.changelogtypeid = t.changelogtypeid
    WHERE (p_changelogtypeid IS NULL OR t.changelogtypeid = p_changelogtypeid)
      AND (p_procrootid IS NULL OR t.procrootid = p_procrootid)
      AND (p_datefrom IS NULL OR t.addeddatetime::date >= p_datefrom)
      AND (p_dateto IS NULL OR t.addeddatetime::date <= p_dateto)
      AND (p_addedbyuid IS NULL OR t.addedbyuid = p_addedbyuid)
      AND (p_taxreturnid IS NULL OR (COALESCE(t.procrootid, 0) NOT IN (9126, 10633) AND COALESCE(t.parentitemid, t.itemid) = p_taxreturnid))
    ORDER BY t.changelogid
$$;

-- usp_GetChangeLog_ReportList (get-report)
CREATE FUNCTION usp_getchangelog_reportlist(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (addedtext varchar, changelogtypename varchar, changetext varchar, itemname varchar, itemtypename varchar, taxreturnid int)
LANGUAGE sql STABLE AS $$
    SELECT (to_char(t.addeddatetime, 'DD/MM/YYYY HH24:MI') || COALESCE(' by ' || (SELECT u.displayname FROM dbuser u WHERE u.dbuserid = t.addedbyuid), ''))::varchar AS addedtext,
           j1.changelogtypename::varchar AS changelogtypename,
           t.changetext::varchar AS changetext,
           t.itemname::varchar AS itemname,
           (t.itemname)::varchar AS itemtypename,
           (p_taxreturnid)::int AS taxreturnid
    FROM changelog t
    LEFT JOIN changelogtype j1 ON j1.changelogtypeid = t.changelogtypeid
    WHERE p_taxreturnid IS NULL OR (COALESCE(t.procrootid, 0) NOT IN (9126, 10633) AND COALESCE(t.parentitemid, t.itemid) = p_taxreturnid)
    ORDER BY t.changelogid
$$;

-- usp_GetChangeLogType (get-lookup)
CREATE FUNCTION usp_getchangelogtype()
RETURNS TABLE (changelogtypeid int, changelogtypename varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.changelogtypeid::int AS changelogtypeid,
           t.changelogtypename::varchar AS changelogtypename
    FROM changelogtype t
    ORDER BY t.changelogtypeid
$$;

-- usp_GetClient (get-entity)
CREATE FUNCTION usp_getclient(
    p_clientid int DEFAULT NULL)
RETURNS TABLE (adminuid int, affiliationid int, birthdate date, cchresponsetext varchar, clientexportstatusid_isduplicatessn boolean, clientexportstatusid_isnotverified boolean, clientexportstatusname varchar, clientid int, clientref varchar, correspondencefulladdress varchar, currentcountryid int, firstname varchar, hasnamemismatch boolean, isactive boolean, isnotcchfailure boolean, isreadytosendtocch boolean, issenttocch boolean, istrainingoffice boolean, lastconfirmedtaxreturnid int, lastconfirmedtaxyear int, lastname varchar, middlename varchar, occupation varchar, officeid int, officename varchar, phoneno varchar, residentialfulladdress varchar, salespersonuid int, senttocchtext varchar, taxcontactuid int, taxreturnopencount int, trafficlightid int, hasuser boolean, clientname varchar, iswebuser boolean, phonecodecountryid int, workflowtypeid int, hastaxreturnreminder boolean, companyname varchar, spouseemailaddress varchar, compositeemailaddress varchar, compositesocialsecurityno varchar, hastwofactor boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.adminuid::int AS adminuid,
           t.affiliationid::int AS affiliationid,
           t.birthdate::date AS birthdate,
           lx.errormessage::varchar AS cchresponsetext,
           COALESCE(lx.clientexportstatusid = 7, false) AS clientexportstatusid_isduplicatessn,
           COALESCE(lx.clientexportstatusid = 6, false) AS clientexportstatusid_isnotverified,
           xs.cchclientexportstatusname::varchar AS clientexportstatusname,
           t.clientid::int AS clientid,
           t.clientref::varchar AS clientref,
           (SELECT concat_ws(', ', NULLIF(r.correspondenceapartmentno, ''), NULLIF(r.correspondencestreetaddress, ''), NULLIF(r.correspondencetown, ''), NULLIF(r.correspondencecounty, ''),
                    (SELECT s.usstatecode FROM usstate s WHERE s.usstateid = r.correspondenceusstateid), NULLIF(r.correspondencepostcode, ''),
                    (SELECT c.countryname FROM country c WHERE c.countryid = r.correspondencecountryid))
            FROM taxreturn r WHERE r.clientid = t.clientid ORDER BY r.taxyear DESC, r.taxreturnid DESC LIMIT 1)::varchar AS correspondencefulladdress,
           t.currentcountryid::int AS currentcountryid,
           t.firstname::varchar AS firstname,
           false AS hasnamemismatch, -- the name on the tax return is not held apart from the client's
           COALESCE(t.isactive, false) AS isactive,
           COALESCE(t.isnotcchfailure, false) AS isnotcchfailure,
           COALESCE(t.isreadytosendtocch, false) AS isreadytosendtocch,
           COALESCE(t.issenttocch, false) AS issenttocch,
           (t.istrainingoffice OR COALESCE(o.cchofficename = 'Training', false)) AS istrainingoffice, -- or its office is CCH's Training office
           t.lastconfirmedtaxreturnid::int AS lastconfirmedtaxreturnid,
           (SELECT r.taxyear FROM taxreturn r WHERE r.taxreturnid = t.lastconfirmedtaxreturnid)::int AS lastconfirmedtaxyear,
           t.lastname::varchar AS lastname,
           t.middlename::varchar AS middlename,
           (SELECT r.occupation FROM taxreturn r WHERE r.clientid = t.clientid ORDER BY r.taxyear DESC, r.taxreturnid DESC LIMIT 1)::varchar AS occupation,
           t.officeid::int AS officeid,
           o.officename::varchar AS officename,
           t.phoneno::varchar AS phoneno,
           (SELECT concat_ws(', ', NULLIF(r.residentialapartmentno, ''), NULLIF(r.residentialstreetaddress, ''), NULLIF(r.residentialtown, ''), NULLIF(r.residentialcounty, ''),
                    (SELECT s.usstatecode FROM usstate s WHERE s.usstateid = r.residentialusstateid), NULLIF(r.residentialpostcode, ''),
                    (SELECT c.countryname FROM country c WHERE c.countryid = r.residentialcountryid))
            FROM taxreturn r WHERE r.clientid = t.clientid ORDER BY r.taxyear DESC, r.taxreturnid DESC LIMIT 1)::varchar AS residentialfulladdress,
           t.salespersonuid::int AS salespersonuid,
           CASE WHEN t.issenttocch THEN 'Sent to CCH' WHEN t.isreadytosendtocch THEN 'Ready to send to CCH' ELSE 'Not sent to CCH' END::varchar AS senttocchtext,
           t.taxcontactuid::int AS taxcontactuid,
           (SELECT count(*) FROM taxreturn r WHERE r.clientid = t.clientid AND r.taxreturnstatusid IS DISTINCT FROM 2 AND r.taxreturnstatusid IS DISTINCT FROM 3)::int AS taxreturnopencount,
           (CASE WHEN NOT t.isactive THEN 7 WHEN lx.errormessage IS NOT NULL THEN 3 ELSE 1 END)::int AS trafficlightid,
           COALESCE(t.hasuser, false) AS hasuser,
           concat_ws(' ', t.firstname, t.lastname)::varchar AS clientname,
           COALESCE(t.iswebuser, false) AS iswebuser,
           t.phonecodecountryid::int AS phonecodecountryid,
           t.workflowtypeid::int AS workflowtypeid,
           COALESCE(t.hastaxreturnreminder, false) AS hastaxreturnreminder,
           j1.companyname::varchar AS companyname,
           (SELECT r.spouseemailaddress FROM taxreturn r WHERE r.clientid = t.clientid ORDER BY r.taxyear DESC, r.taxreturnid DESC LIMIT 1)::varchar AS spouseemailaddress,
           t.compositeemailaddress::varchar AS compositeemailaddress,
           t.compositesocialsecurityno::varchar AS compositesocialsecurityno,
           COALESCE(t.hastwofactor, false) AS hastwofactor
    FROM client t
    LEFT JOIN workflowtype j1 ON j1.workflowtypeid = t.workflowtypeid
    LEFT JOIN office o ON o.officeid = t.officeid
    LEFT JOIN LATERAL (SELECT l.clientexportstatusid, l.errormessage FROM cchclientexportlog l WHERE l.clientid = t.clientid
                       ORDER BY l.clientexportlogid DESC LIMIT 1) lx ON true
    LEFT JOIN cchclientexportstatus xs ON xs.cchclientexportstatusid = lx.clientexportstatusid
    WHERE (p_clientid IS NULL OR t.clientid = p_clientid)
    ORDER BY t.clientid
$$;

-- usp_GetClient_CCHExport (get-report)
CREATE FUNCTION usp_getclient_cchexport(
    p_clientid int DEFAULT NULL)
RETURNS TABLE (birthdate date, cchclientsortname varchar, cchofficename varchar, cchreturngroupname varchar, clientid int, clientref varchar, correspondenceapartmentno varchar, correspondencecchclientcountrycode varchar, correspondencecounty varchar, correspondencepostcode varchar, correspondencestreetaddress varchar, correspondencetown varchar, correspondenceusstatecode varchar, emailaddress varchar, firstname varchar, hascorrespondenceaddress boolean, hasresidentialaddress boolean, lastname varchar, middlename varchar, occupation varchar, phoneno varchar, residentialapartmentno varchar, residentialcchclientcountrycode varchar, residentialcounty varchar, residentialpostcode varchar, residentialstreetaddress varchar, residentialtown varchar, residentialusstatecode varchar, socialsecurityno varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.birthdate::date AS birthdate,
           (concat_ws(', ', t.lastname, concat_ws(' ', t.firstname, t.middlename)))::varchar AS cchclientsortname,
           CASE WHEN t.istrainingoffice THEN 'Training' ELSE COALESCE((SELECT o.cchofficename FROM office o WHERE o.officeid = t.officeid), (SELECT c.cchofficename FROM config c ORDER BY c.configid LIMIT 1)) END::varchar AS cchofficename,
           ((SELECT w.workflowtypename FROM workflowtype w WHERE w.workflowtypeid = COALESCE(t.workflowtypeid, (SELECT o.workflowtypeid FROM office o WHERE o.officeid = t.officeid))))::varchar AS cchreturngroupname,
           t.clientid::int AS clientid,
           t.clientref::varchar AS clientref,
           (r.correspondenceapartmentno)::varchar AS correspondenceapartmentno,
           ((SELECT c.cchclientcountrycode FROM country c WHERE c.countryid = r.correspondencecountryid))::varchar AS correspondencecchclientcountrycode,
           (r.correspondencecounty)::varchar AS correspondencecounty,
           (r.correspondencepostcode)::varchar AS correspondencepostcode,
           (r.correspondencestreetaddress)::varchar AS correspondencestreetaddress,
           (r.correspondencetown)::varchar AS correspondencetown,
           ((SELECT s.usstatecode FROM usstate s WHERE s.usstateid = r.correspondenceusstateid))::varchar AS correspondenceusstatecode,
           COALESCE(NULLIF(t.emailaddress, ''), t.compositeemailaddress)::varchar AS emailaddress,
           t.firstname::varchar AS firstname,
           (COALESCE(r.correspondencestreetaddress, '') <> '')::boolean AS hascorrespondenceaddress,
           (COALESCE(r.residentialstreetaddress, '') <> '')::boolean AS hasresidentialaddress,
           t.lastname::varchar AS lastname,
           t.middlename::varchar AS middlename,
           (r.occupation)::varchar AS occupation,
           t.phoneno::varchar AS phoneno,
           (r.residentialapartmentno)::varchar AS residentialapartmentno,
           ((SELECT c.cchclientcountrycode FROM country c WHERE c.countryid = r.residentialcountryid))::varchar AS residentialcchclientcountrycode,
           (r.residentialcounty)::varchar AS residentialcounty,
           (r.residentialpostcode)::varchar AS residentialpostcode,
           (r.residentialstreetaddress)::varchar AS residentialstreetaddress,
           (r.residentialtown)::varchar AS residentialtown,
           ((SELECT s.usstatecode FROM usstate s WHERE s.usstateid = r.residentialusstateid))::varchar AS residentialusstatecode,
           COALESCE(NULLIF(t.socialsecurityno, ''), t.compositesocialsecurityno)::varchar AS socialsecurityno
    FROM client t
    LEFT JOIN LATERAL (SELECT x.* FROM taxreturn x WHERE x.clientid = t.clientid ORDER BY x.taxyear DESC, x.taxreturnid DESC LIMIT 1) r ON true
    WHERE (p_clientid IS NULL OR t.clientid = p_clientid)
    ORDER BY t.clientid
$$;

-- usp_GetClient_List (get-list)
CREATE FUNCTION usp_getclient_list(
    p_dbsearchtext varchar DEFAULT NULL,
    p_adminuid int DEFAULT NULL,
    p_affiliationid int DEFAULT NULL,
    p_officeid int DEFAULT NULL,
    p_salespersonuid int DEFAULT NULL,
    p_taxcontactuid int DEFAULT NULL,
    p_isactive boolean DEFAULT NULL)
RETURNS TABLE (adminuid int, adminuserdisplayname varchar, affiliationid int, affiliationname varchar, clientid int, clientref varchar, emailaddress varchar, isnotverified boolean, officeid int, officename varchar, projectcount int, salespersonuid int, salespersonuserdisplayname varchar, taxcontactuid int, taxcontactuserdisplayname varchar, taxreturncount int, dbuserid int, hasuser boolean, clientname varchar, legacyprojectcount int, displayname varchar, hastwofactor boolean, canhaveadminpasswordreset boolean, trafficlightid int, userstatusname varchar, isactive boolean, canhavetwofactorauthenticatoremail boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.adminuid::int AS adminuid,
           j1.displayname::varchar AS adminuserdisplayname,
           t.affiliationid::int AS affiliationid,
           j2.affiliationname::varchar AS affiliationname,
           t.clientid::int AS clientid,
           t.clientref::varchar AS clientref,
           COALESCE(NULLIF(t.emailaddress, ''), t.compositeemailaddress)::varchar AS emailaddress,
           COALESCE(j5.dbuserstatusid IN (1, 2), false) AS isnotverified,
           t.officeid::int AS officeid,
           o.officename::varchar AS officename,
           (SELECT count(*) FROM project c WHERE c.clientid = t.clientid)::int AS projectcount,
           t.salespersonuid::int AS salespersonuid,
           j3.displayname::varchar AS salespersonuserdisplayname,
           t.taxcontactuid::int AS taxcontactuid,
           j4.displayname::varchar AS taxcontactuserdisplayname,
           (SELECT count(*) FROM taxreturn c WHERE c.clientid = t.clientid)::int AS taxreturncount,
           t.dbuserid::int AS dbuserid,
           COALESCE(t.hasuser, false) AS hasuser,
           concat_ws(' ', t.firstname, t.lastname)::varchar AS clientname,
           (SELECT count(*) FROM legacyproject c WHERE c.clientid = t.clientid)::int AS legacyprojectcount,
           j5.displayname::varchar AS displayname,
           COALESCE(t.hastwofactor, false) AS hastwofactor,
           COALESCE(j5.isactive AND j5.dbuserstatusid NOT IN (1, 2), false) AS canhaveadminpasswordreset,
           (CASE WHEN NOT t.isactive THEN 7 WHEN j5.dbuserstatusid IN (1, 2) THEN 2 ELSE 1 END)::int AS trafficlightid,
           CASE j5.dbuserstatusid WHEN 1 THEN 'Verify Email Pending' WHEN 2 THEN 'Not Verified' WHEN 3 THEN 'Password Reset Email Pending'
               WHEN 4 THEN 'Two Factor Email Pending' WHEN 7 THEN 'Valid' WHEN 8 THEN 'Locked' END::varchar AS userstatusname,
           COALESCE(t.isactive, false) AS isactive,
           COALESCE(j5.isactive AND t.hastwofactor, false) AS canhavetwofactorauthenticatoremail
    FROM client t
    LEFT JOIN dbuser j1 ON j1.dbuserid = t.adminuid
    LEFT JOIN affiliation j2 ON j2.affiliationid = t.affiliationid
    LEFT JOIN dbuser j3 ON j3.dbuserid = t.salespersonuid
    LEFT JOIN dbuser j4 ON j4.dbuserid = t.taxcontactuid
    LEFT JOIN dbuser j5 ON j5.dbuserid = t.dbuserid
    LEFT JOIN office o ON o.officeid = t.officeid
    WHERE (p_dbsearchtext IS NULL OR concat_ws(' ', t.clientref, t.firstname, t.lastname, t.middlename, t.phoneno, t.emailaddress, t.compositeemailaddress) ILIKE '%' || p_dbsearchtext || '%')
      AND (p_adminuid IS NULL OR t.adminuid = p_adminuid)
      AND (p_affiliationid IS NULL OR t.affiliationid = p_affiliationid)
      AND (p_officeid IS NULL OR t.officeid = p_officeid)
      AND (p_salespersonuid IS NULL OR t.salespersonuid = p_salespersonuid)
      AND (p_taxcontactuid IS NULL OR t.taxcontactuid = p_taxcontactuid)
      AND (p_isactive IS NOT TRUE OR t.isactive)
    ORDER BY t.clientid
$$;

-- usp_GetClient_ReadyToSendToCCH (get-report)
CREATE FUNCTION usp_getclient_readytosendtocch()
RETURNS TABLE (clientid int, clientname varchar, clientref varchar)
LANGUAGE sql STABLE AS $$
    -- the clients marked ready to send and not yet sent to CCH
    SELECT t.clientid::int AS clientid,
           concat_ws(' ', t.firstname, t.lastname)::varchar AS clientname,
           t.clientref::varchar AS clientref
    FROM client t
    WHERE t.isreadytosendtocch
    ORDER BY t.clientid
$$;

-- usp_GetClient_Search (get-list)
CREATE FUNCTION usp_getclient_search(
    p_clientid int DEFAULT NULL,
    p_dbsearchtext varchar DEFAULT NULL)
RETURNS TABLE (clientid int, clientname varchar, clientref varchar, emailaddress varchar, isactive boolean, officename varchar, taxcontactuserdisplayname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           concat_ws(' ', t.firstname, t.lastname)::varchar AS clientname,
           t.clientref::varchar AS clientref,
           COALESCE(NULLIF(t.emailaddress, ''), t.compositeemailaddress)::varchar AS emailaddress,
           COALESCE(t.isactive, false) AS isactive,
           o.officename::varchar AS officename,
           j1.displayname::varchar AS taxcontactuserdisplayname
    FROM client t
    LEFT JOIN dbuser j1 ON j1.dbuserid = t.taxcontactuid
    LEFT JOIN office o ON o.officeid = t.officeid
    WHERE (p_clientid IS NULL OR t.clientid = p_clientid)
      AND (p_dbsearchtext IS NULL OR concat_ws(' ', t.clientref, t.firstname, t.lastname, t.middlename, t.emailaddress, t.compositeemailaddress) ILIKE '%' || p_dbsearchtext || '%')
    ORDER BY t.clientid
$$;

-- usp_GetClient_TaxReturnReminderList (get-report)
CREATE FUNCTION usp_getclient_taxreturnreminderlist(
    p_clientid int DEFAULT NULL)
RETURNS TABLE (clientid int, clientname varchar, companyname varchar, emailaddress varchar, emailremoteserverid int, firstname varchar, iseustserviceline boolean, officephoneno varchar, replytodisplayname varchar, replytoemailaddress varchar, workflowtypename varchar)
LANGUAGE sql STABLE AS $$
    -- the active clients taking reminders whose tax questionnaire is still open (Open or Proforma
    -- Pending) and who have not been reminded since it was added, under their office's workflow
    -- (company) and mail server
    SELECT t.clientid::int AS clientid,
           concat_ws(' ', t.firstname, t.lastname)::varchar AS clientname,
           COALESCE(j1.companyname, cf.appnamespace)::varchar AS companyname,
           COALESCE(NULLIF(t.emailaddress, ''), t.compositeemailaddress)::varchar AS emailaddress,
           COALESCE(t.emailremoteserverid, o.emailremoteserverid, 1)::int AS emailremoteserverid,
           t.firstname::varchar AS firstname,
           COALESCE(o.iseust, false) AS iseustserviceline,
           o.phoneno::varchar AS officephoneno,
           COALESCE(rs.displayname, cf.appnamespace)::varchar AS replytodisplayname,
           rs.username::varchar AS replytoemailaddress,
           j1.workflowtypename::varchar AS workflowtypename
    FROM client t
    LEFT JOIN office o ON o.officeid = t.officeid
    LEFT JOIN workflowtype j1 ON j1.workflowtypeid = COALESCE(t.workflowtypeid, o.workflowtypeid)
    LEFT JOIN remoteserver rs ON rs.remoteserverid = COALESCE(t.emailremoteserverid, o.emailremoteserverid, 1)
    CROSS JOIN (SELECT x.appnamespace FROM config x ORDER BY x.configid LIMIT 1) cf
    WHERE t.hastaxreturnreminder AND t.isactive AND COALESCE(NULLIF(t.emailaddress, ''), t.compositeemailaddress) <> ''
      AND EXISTS (SELECT FROM taxreturn r WHERE r.clientid = t.clientid AND r.taxreturnstatusid IN (1, 9)
                  AND (t.taxreturnremindersentdatetime IS NULL OR t.taxreturnremindersentdatetime < r.addeddatetime))
      AND (p_clientid IS NULL OR t.clientid = p_clientid)
    ORDER BY t.clientid
$$;

-- usp_GetClient_TeamMemberList (get-list)
CREATE FUNCTION usp_getclient_teammemberlist(
    p_teammemberuid int DEFAULT NULL,
    p_newadminuid int DEFAULT NULL,
    p_newsalespersonuid int DEFAULT NULL,
    p_newtaxcontactuid int DEFAULT NULL)
RETURNS TABLE (adminuserdisplayname varchar, clientid int, clientname varchar, salespersonuserdisplayname varchar, taxcontactuserdisplayname varchar, teammemberuid int, isselected boolean, newadminuid int, newsalespersonuid int, newtaxcontactuid int)
LANGUAGE sql STABLE AS $$
    -- the clients whose admin, salesperson or tax contact is the team member, with the
    -- replacements the screen is about to hand them to
    SELECT j1.displayname::varchar AS adminuserdisplayname,
           t.clientid::int AS clientid,
           concat_ws(' ', t.firstname, t.lastname)::varchar AS clientname,
           j2.displayname::varchar AS salespersonuserdisplayname,
           j3.displayname::varchar AS taxcontactuserdisplayname,
           p_teammemberuid AS teammemberuid,
           false AS isselected,
           p_newadminuid AS newadminuid,
           p_newsalespersonuid AS newsalespersonuid,
           p_newtaxcontactuid AS newtaxcontactuid
    FROM client t
    LEFT JOIN dbuser j1 ON j1.dbuserid = t.adminuid
    LEFT JOIN dbuser j2 ON j2.dbuserid = t.salespersonuid
    LEFT JOIN dbuser j3 ON j3.dbuserid = t.taxcontactuid
    WHERE p_teammemberuid IN (t.adminuid, t.salespersonuid, t.taxcontactuid)
    ORDER BY t.clientid
$$;

-- usp_GetClientExtensionType (get-lookup)
CREATE FUNCTION usp_getclientextensiontype(
    p_clientextensiontypeid int DEFAULT NULL)
RETURNS TABLE (clientextensiontypeid int, extensiondate date, extensionstatusid int, extensiontypeid int, taxauthorityid int, taxauthorityname varchar, taxyear int, clientid int, clientname varchar, isfiled boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.clientextensiontypeid::int AS clientextensiontypeid,
           t.extensiondate::date AS extensiondate,
           t.extensionstatusid::int AS extensionstatusid,
           t.extensiontypeid::int AS extensiontypeid,
           t.taxauthorityid::int AS taxauthorityid,
           j1.taxauthorityname::varchar AS taxauthorityname,
           t.taxyear::int AS taxyear,
           t.clientid::int AS clientid,
           concat_ws(' ', j2.firstname, j2.lastname)::varchar AS clientname,
           COALESCE(t.isfiled, false) AS isfiled
    FROM clientextensiontype t
    LEFT JOIN taxauthority j1 ON j1.taxauthorityid = t.taxauthorityid
    LEFT JOIN client j2 ON j2.clientid = t.clientid
    WHERE (p_clientextensiontypeid IS NULL OR t.clientextensiontypeid = p_clientextensiontypeid)
    ORDER BY t.clientextensiontypeid
$$;

-- usp_GetClientExtensionType_ByProjectID (get-report)
CREATE FUNCTION usp_getclientextensiontype_byprojectid(
    p_filterprojectid int DEFAULT NULL)
RETURNS TABLE (clientextensiontypeid int, extensiondate date, extensionstatusname varchar, extensiontypename varchar, taxauthorityname varchar, taxyear int, trafficlightid int, filterprojectid int, projecttypecode varchar, clientname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientextensiontypeid::int AS clientextensiontypeid,
           t.extensiondate::date AS extensiondate,
           j1.extensionstatusname::varchar AS extensionstatusname,
           j2.extensiontypename::varchar AS extensiontypename,
           j3.taxauthorityname::varchar AS taxauthorityname,
           t.taxyear::int AS taxyear,
           (CASE WHEN t.isfiled THEN 4 WHEN t.extensiondate < current_date THEN 3 ELSE 1 END)::int AS trafficlightid,
           (p_filterprojectid)::int AS filterprojectid,
           ((SELECT pt.projecttypecode FROM project p JOIN projecttype pt ON pt.projecttypeid = p.projecttypeid WHERE p.projectid = p_filterprojectid))::varchar AS projecttypecode,
           concat_ws(' ', j4.firstname, j4.lastname)::varchar AS clientname
    FROM clientextensiontype t
    LEFT JOIN extensionstatus j1 ON j1.extensionstatusid = t.extensionstatusid
    LEFT JOIN extensiontype j2 ON j2.extensiontypeid = t.extensiontypeid
    LEFT JOIN taxauthority j3 ON j3.taxauthorityid = t.taxauthorityid
    LEFT JOIN client j4 ON j4.clientid = t.clientid
    WHERE p_filterprojectid IS NULL OR EXISTS (SELECT FROM project p WHERE p.projectid = p_filterprojectid AND p.clientid = t.clientid
          AND t.taxyear BETWEEN p.taxyearfrom AND COALESCE(p.taxyearto, p.taxyearfrom))
    ORDER BY t.clientextensiontypeid
$$;

-- usp_GetClientExtensionType_List (get-list)
CREATE FUNCTION usp_getclientextensiontype_list(
    p_extensionstatusid int DEFAULT NULL,
    p_extensiontypeid int DEFAULT NULL,
    p_taxauthorityid int DEFAULT NULL,
    p_taxyear int DEFAULT NULL,
    p_adminuid int DEFAULT NULL,
    p_taxcontactuid int DEFAULT NULL,
    p_clientid int DEFAULT NULL)
RETURNS TABLE (clientextensiontypeid int, extensiondate date, extensionstatusid int, extensiontypeid int, taxauthorityid int, taxauthorityname varchar, taxyear int, adminuid int, extensionstatusname varchar, extensiontypename varchar, taxcontactuid int, trafficlightid int, clientid int, clientname varchar, addedtext varchar, lastupdatedtext varchar, clientref varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientextensiontypeid::int AS clientextensiontypeid,
           t.extensiondate::date AS extensiondate,
           t.extensionstatusid::int AS extensionstatusid,
           t.extensiontypeid::int AS extensiontypeid,
           t.taxauthorityid::int AS taxauthorityid,
           j1.taxauthorityname::varchar AS taxauthorityname,
           t.taxyear::int AS taxyear,
           j2.adminuid::int AS adminuid,
           j3.extensionstatusname::varchar AS extensionstatusname,
           j4.extensiontypename::varchar AS extensiontypename,
           j2.taxcontactuid::int AS taxcontactuid,
           (CASE WHEN t.isfiled THEN 4 WHEN t.extensiondate < current_date THEN 3 ELSE 1 END)::int AS trafficlightid,
           t.clientid::int AS clientid,
           concat_ws(' ', j5.firstname, j5.lastname)::varchar AS clientname,
           (to_char(t.addeddatetime, 'DD/MM/YYYY HH24:MI') || COALESCE(' by ' || (SELECT u.displayname FROM dbuser u WHERE u.dbuserid = t.addedbyuid), ''))::varchar AS addedtext,
           (to_char(COALESCE(t.updateddatetime, t.addeddatetime), 'DD/MM/YYYY HH24:MI') || COALESCE(' by ' || (SELECT u.displayname FROM dbuser u WHERE u.dbuserid = COALESCE(t.updatedbyuid, t.addedbyuid)), ''))::varchar AS lastupdatedtext,
           j2.clientref::varchar AS clientref
    FROM clientextensiontype t
    LEFT JOIN taxauthority j1 ON j1.taxauthorityid = t.taxauthorityid
    LEFT JOIN client j2 ON j2.clientid = t.clientid
    LEFT JOIN extensionstatus j3 ON j3.extensionstatusid = t.extensionstatusid
    LEFT JOIN extensiontype j4 ON j4.extensiontypeid = t.extensiontypeid
    LEFT JOIN client j5 ON j5.clientid = t.clientid
    WHERE (p_extensionstatusid IS NULL OR t.extensionstatusid = p_extensionstatusid)
      AND (p_extensiontypeid IS NULL OR t.extensiontypeid = p_extensiontypeid)
      AND (p_taxauthorityid IS NULL OR t.taxauthorityid = p_taxauthorityid)
      AND (p_taxyear IS NULL OR t.taxyear = p_taxyear)
      AND (p_clientid IS NULL OR t.clientid = p_clientid)
      AND (p_adminuid IS NULL OR j2.adminuid = p_adminuid)
      AND (p_taxcontactuid IS NULL OR j2.taxcontactuid = p_taxcontactuid)
    ORDER BY t.clientextensiontypeid
$$;

-- usp_GetClientPrice (get-entity)
CREATE FUNCTION usp_getclientprice(
    p_clientpriceid int DEFAULT NULL)
RETURNS TABLE (calendaryear int, clientid int, clientprice numeric, clientpriceid int, currencyid int, formqty int, projectcomplexityid int, projecttypeid int, clientpricepercent numeric, standardprice numeric, clientfullpricetext varchar, prevyearclientfullpricetext varchar, standardfullpricetext varchar, prevyearclientpricetext varchar, prevyearclientprice numeric, prevyearcurrencyid int, taxyearfrom int, taxyearto int, clientpricefullname varchar, engagementletterid int, currencycode varchar)
LANGUAGE sql STABLE AS $$
    -- a price in full is the price for each form times the forms; the previous year's is the
    -- client's price for the same project type and complexity in the calendar year before
    SELECT t.calendaryear::int AS calendaryear,
           t.clientid::int AS clientid,
           t.clientprice::numeric AS clientprice,
           t.clientpriceid::int AS clientpriceid,
           t.currencyid::int AS currencyid,
           t.formqty::int AS formqty,
           t.projectcomplexityid::int AS projectcomplexityid,
           t.projecttypeid::int AS projecttypeid,
           (CASE WHEN t.standardprice > 0 THEN round(100 * t.clientprice / t.standardprice, 2) END)::numeric AS clientpricepercent,
           t.standardprice::numeric AS standardprice,
           (j1.currencycode || ' ' || to_char(t.clientprice * COALESCE(t.formqty, 1), 'FM999,999,990.00'))::varchar AS clientfullpricetext,
           (py.currencycode || ' ' || to_char(py.clientprice * COALESCE(py.formqty, 1), 'FM999,999,990.00'))::varchar AS prevyearclientfullpricetext,
           (j1.currencycode || ' ' || to_char(t.standardprice * COALESCE(t.formqty, 1), 'FM999,999,990.00'))::varchar AS standardfullpricetext,
           (py.currencycode || ' ' || to_char(py.clientprice, 'FM999,999,990.00'))::varchar AS prevyearclientpricetext,
           py.clientprice::numeric AS prevyearclientprice,
           COALESCE(t.prevyearcurrencyid, py.currencyid)::int AS prevyearcurrencyid,
           t.taxyearfrom::int AS taxyearfrom,
           t.taxyearto::int AS taxyearto,
           concat_ws(' - ', pt.projecttypecode, pc.projectcomplexityname, t.calendaryear::varchar)::varchar AS clientpricefullname,
           t.engagementletterid::int AS engagementletterid,
           j1.currencycode::varchar AS currencycode
    FROM clientprice t
    LEFT JOIN currency j1 ON j1.currencyid = t.currencyid
    LEFT JOIN projecttype pt ON pt.projecttypeid = t.projecttypeid
    LEFT JOIN projectcomplexity pc ON pc.projectcomplexityid = t.projectcomplexityid
    LEFT JOIN LATERAL (SELECT p.clientprice, p.formqty, p.currencyid, c.currencycode FROM clientprice p LEFT JOIN currency c ON c.currencyid = p.currencyid
                       WHERE p.clientid = t.clientid AND p.projecttypeid = t.projecttypeid AND p.projectcomplexityid IS NOT DISTINCT FROM t.projectcomplexityid
                         AND p.calendaryear = t.calendaryear - 1 ORDER BY p.clientpriceid DESC LIMIT 1) py ON true
    WHERE (p_clientpriceid IS NULL OR t.clientpriceid = p_clientpriceid)
    ORDER BY t.clientpriceid
$$;

-- usp_GetClientPrice_List (get-list)
CREATE FUNCTION usp_getclientprice_list(
    p_calendaryear int DEFAULT NULL,
    p_clientid int DEFAULT NULL,
    p_hasprice boolean DEFAULT NULL,
    p_officeid int DEFAULT NULL,
    p_projecttypeid int DEFAULT NULL,
    p_taxcontactuid int DEFAULT NULL,
    p_engagementletterid int DEFAULT NULL)
RETURNS TABLE (calendaryear int, clientfullpricetext varchar, clientid int, clientname varchar, clientpriceid int, clientpricepercent numeric, clientpricetext varchar, clientref varchar, formqty int, hasprice boolean, officeid int, officename varchar, prevyearclientfullpricetext varchar, prevyearclientpricetext varchar, projectcomplexityname varchar, projecttypecode varchar, projecttypeid int, standardfullpricetext varchar, standardpricetext varchar, taxcontactuid int, taxcontactuserdisplayname varchar, trafficlightid int, clientprice numeric, projecttypename varchar, taxyeartext varchar, itemqty int, engagementletterstatusname varchar, engagementletterid int, prevtaxyearfrom varchar, taxyearfrom int)
LANGUAGE sql STABLE AS $$
    SELECT t.calendaryear::int AS calendaryear,
           p.clientfullpricetext::varchar AS clientfullpricetext,
           t.clientid::int AS clientid,
           concat_ws(' ', j2.firstname, j2.lastname)::varchar AS clientname,
           t.clientpriceid::int AS clientpriceid,
           p.clientpricepercent::numeric AS clientpricepercent,
           (p.currencycode || ' ' || to_char(t.clientprice, 'FM999,999,990.00'))::varchar AS clientpricetext,
           j2.clientref::varchar AS clientref,
           t.formqty::int AS formqty,
           (t.clientprice IS NOT NULL) AS hasprice,
           j2.officeid::int AS officeid,
           o.officename::varchar AS officename,
           p.prevyearclientfullpricetext::varchar AS prevyearclientfullpricetext,
           p.prevyearclientpricetext::varchar AS prevyearclientpricetext,
           j3.projectcomplexityname::varchar AS projectcomplexityname,
           j4.projecttypecode::varchar AS projecttypecode,
           t.projecttypeid::int AS projecttypeid,
           p.standardfullpricetext::varchar AS standardfullpricetext,
           (p.currencycode || ' ' || to_char(t.standardprice, 'FM999,999,990.00'))::varchar AS standardpricetext,
           j2.taxcontactuid::int AS taxcontactuid,
           u.displayname::varchar AS taxcontactuserdisplayname,
           (CASE WHEN t.clientprice IS NULL THEN 3 WHEN t.clientprice < t.standardprice THEN 2 ELSE 1 END)::int AS trafficlightid,
           t.clientprice::numeric AS clientprice,
           j4.projecttypename::varchar AS projecttypename,
           (t.taxyearfrom::varchar || CASE WHEN t.taxyearto IS DISTINCT FROM t.taxyearfrom AND t.taxyearto IS NOT NULL THEN '-' || t.taxyearto ELSE '' END)::varchar AS taxyeartext,
           COALESCE(t.formqty, 1)::int AS itemqty,
           (SELECT s.engagementletterstatusname FROM engagementletterstatus s WHERE s.engagementletterstatusid = CASE WHEN e.isnotrequired THEN 1 WHEN e.isaccepted THEN 5
                WHEN e.isdeclined THEN 6 WHEN e.issent THEN 4 WHEN e.isreadytosend THEN 3 ELSE 2 END)::varchar AS engagementletterstatusname,
           t.engagementletterid::int AS engagementletterid,
           (t.taxyearfrom - 1)::varchar AS prevtaxyearfrom,
           t.taxyearfrom::int AS taxyearfrom
    FROM clientprice t
    JOIN usp_getclientprice() p ON p.clientpriceid = t.clientpriceid
    LEFT JOIN client j2 ON j2.clientid = t.clientid
    LEFT JOIN office o ON o.officeid = j2.officeid
    LEFT JOIN dbuser u ON u.dbuserid = j2.taxcontactuid
    LEFT JOIN projectcomplexity j3 ON j3.projectcomplexityid = t.projectcomplexityid
    LEFT JOIN projecttype j4 ON j4.projecttypeid = t.projecttypeid
    LEFT JOIN engagementletter e ON e.engagementletterid = t.engagementletterid
    WHERE (p_calendaryear IS NULL OR t.calendaryear = p_calendaryear)
      AND (p_clientid IS NULL OR t.clientid = p_clientid)
      AND (p_hasprice IS NOT TRUE OR t.clientprice IS NOT NULL)
      AND (p_officeid IS NULL OR j2.officeid = p_officeid)
      AND (p_projecttypeid IS NULL OR t.projecttypeid = p_projecttypeid)
      AND (p_taxcontactuid IS NULL OR j2.taxcontactuid = p_taxcontactuid)
      AND (p_engagementletterid IS NULL OR t.engagementletterid = p_engagementletterid)
    ORDER BY t.clientpriceid
$$;

-- usp_GetClientPrice_PrevYear (get-special)
CREATE FUNCTION usp_getclientprice_prevyear(
    p_projectcomplexityid int DEFAULT NULL,
    p_projecttypeid int DEFAULT NULL,
    p_engagementletterid int DEFAULT NULL)
RETURNS TABLE (clientfullpricetext varchar, clientprice numeric, clientpricetext varchar, currencyid int)
LANGUAGE sql STABLE AS $$
    -- the price the letter's client had for the type and complexity in the year before the letter's
    SELECT (c.currencycode || ' ' || to_char(t.clientprice * COALESCE(t.formqty, 1), 'FM999,999,990.00'))::varchar AS clientfullpricetext,
           t.clientprice::numeric AS clientprice,
           (c.currencycode || ' ' || to_char(t.clientprice, 'FM999,999,990.00'))::varchar AS clientpricetext,
           t.currencyid::int AS currencyid
    FROM clientprice t
    JOIN engagementletter e ON e.engagementletterid = p_engagementletterid
    LEFT JOIN currency c ON c.currencyid = t.currencyid
    WHERE t.clientid = e.clientid AND t.calendaryear = e.calendaryear - 1
      AND (p_projectcomplexityid IS NULL OR t.projectcomplexityid = p_projectcomplexityid)
      AND (p_projecttypeid IS NULL OR t.projecttypeid = p_projecttypeid)
    ORDER BY t.clientpriceid DESC
    LIMIT 1
$$;

-- usp_GetClientStatus (get-lookup)
CREATE FUNCTION usp_getclientstatus(
    p_clientstatusid int DEFAULT NULL)
RETURNS TABLE (clientstatusid int, clientstatusname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientstatusid::int AS clientstatusid,
           t.clientstatusname::varchar AS clientstatusname
    FROM clientstatus t
    WHERE (p_clientstatusid IS NULL OR t.clientstatusid = p_clientstatusid)
    ORDER BY t.clientstatusid
$$;

-- usp_GetCompensationType (get-lookup)
CREATE FUNCTION usp_getcompensationtype(
    p_compensationtypeid int DEFAULT NULL)
RETURNS TABLE (compensationtypeid int, compensationtypename varchar, isother boolean, isrestrictedstockunits boolean, isnotrestrictedstockunits boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.compensationtypeid::int AS compensationtypeid,
           t.compensationtypename::varchar AS compensationtypename,
           COALESCE(t.isother, false) AS isother,
           COALESCE(t.isrestrictedstockunits, false) AS isrestrictedstockunits,
           COALESCE(t.isnotrestrictedstockunits, false) AS isnotrestrictedstockunits
    FROM compensationtype t
    WHERE (p_compensationtypeid IS NULL OR t.compensationtypeid = p_compensationtypeid)
    ORDER BY t.compensationtypeid
$$;

-- usp_GetCountry (get-lookup)
CREATE FUNCTION usp_getcountry(
    p_countryid int DEFAULT NULL,
    p_isnotus boolean DEFAULT NULL,
    p_isiso3166country boolean DEFAULT NULL,
    p_isstandardcountry boolean DEFAULT NULL)
RETURNS TABLE (countryid int, countryname varchar, isbfrapproved boolean, cchclientcountrycode varchar, cchtaxcountrycode varchar, isnotus boolean, isus boolean, taxreturntypeid int, isuk boolean, isselfemploymenttaxexempt boolean, hastaxcompanysocialsecurityagreement boolean, isukorcanada boolean, iscanada boolean, isiso3166country boolean, isstandardcountry boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.countryid::int AS countryid,
           t.countryname::varchar AS countryname,
           COALESCE(t.isbfrapproved, false) AS isbfrapproved,
           t.cchclientcountrycode::varchar AS cchclientcountrycode,
           t.cchtaxcountrycode::varchar AS cchtaxcountrycode,
           COALESCE(t.isnotus, false) AS isnotus,
           COALESCE(t.isus, false) AS isus,
           t.taxreturntypeid::int AS taxreturntypeid,
           COALESCE(t.isuk, false) AS isuk,
           COALESCE(t.isselfemploymenttaxexempt, false) AS isselfemploymenttaxexempt,
           COALESCE(t.hastaxcompanysocialsecurityagreement, false) AS hastaxcompanysocialsecurityagreement,
           COALESCE(t.isukorcanada, false) AS isukorcanada,
           COALESCE(t.iscanada, false) AS iscanada,
           COALESCE(t.isiso3166country, false) AS isiso3166country,
           COALESCE(t.isstandardcountry, false) AS isstandardcountry
    FROM country t
    WHERE (p_countryid IS NULL OR t.countryid = p_countryid)
      AND (p_isnotus IS NOT TRUE OR t.isnotus)
      AND (p_isiso3166country IS NOT TRUE OR t.isiso3166country)
      AND (p_isstandardcountry IS NOT TRUE OR t.isstandardcountry)
    ORDER BY t.countryid
$$;

-- usp_GetCountry_PhoneCode (get-special)
CREATE FUNCTION usp_getcountry_phonecode(
    p_countryid int DEFAULT NULL)
RETURNS TABLE (countryid int, displayphonecode varchar)
LANGUAGE sql STABLE AS $$
    -- the database holds no dialling codes (no screen or seed gives them): the country's name
    SELECT t.countryid::int AS countryid,
           t.countryname::varchar AS displayphonecode
    FROM country t
    WHERE (p_countryid IS NULL OR t.countryid = p_countryid)
    ORDER BY t.countryid
$$;

-- usp_GetCurrency (get-lookup)
CREATE FUNCTION usp_getcurrency(
    p_currencyid int DEFAULT NULL,
    p_isclientprice boolean DEFAULT NULL,
    p_isnotusd boolean DEFAULT NULL)
RETURNS TABLE (currencycode varchar, currencyid int, cchcurrencytext varchar, isclientprice boolean, isnotusd boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.currencycode::varchar AS currencycode,
           t.currencyid::int AS currencyid,
           t.cchcurrencytext::varchar AS cchcurrencytext,
           COALESCE(t.isclientprice, false) AS isclientprice,
           COALESCE(t.isnotusd, false) AS isnotusd
    FROM currency t
    WHERE (p_currencyid IS NULL OR t.currencyid = p_currencyid)
      AND (p_isclientprice IS NOT TRUE OR t.isclientprice)
      AND (p_isnotusd IS NOT TRUE OR t.isnotusd)
    ORDER BY t.currencyid
$$;

-- usp_GetDBFragmentField (get-entity)
CREATE FUNCTION usp_getdbfragmentfield(
    p_fragmentfieldid int DEFAULT NULL,
    p_fragmentid int DEFAULT NULL,
    p_screencontrolid int DEFAULT NULL)
RETURNS TABLE (businesslogictext varchar, controlcaption varchar, fragmentfieldfullname varchar, fragmentfieldid int, fragmentid int, iscomplete boolean, screencaption varchar, screencontrolid int, shortbusinesslogictext varchar, sortorder int, trafficlightid int, worksheetname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.businesslogictext::varchar AS businesslogictext,
           ((SELECT c.caption FROM taxreturntypecaption c WHERE c.screencontrolid = t.screencontrolid ORDER BY c.taxreturntypeid DESC LIMIT 1))::varchar AS controlcaption,
           (concat_ws(' - ', j1.worksheetname, (SELECT c.caption FROM taxreturntypecaption c WHERE c.screencontrolid = t.screencontrolid ORDER BY c.taxreturntypeid DESC LIMIT 1)))::varchar AS fragmentfieldfullname,
           t.fragmentfieldid::int AS fragmentfieldid,
           t.fragmentid::int AS fragmentid,
           COALESCE(t.iscomplete, false) AS iscomplete,
           s.screenfullcaption::varchar AS screencaption,
           t.screencontrolid::int AS screencontrolid,
           (CASE WHEN length(t.businesslogictext) > 100 THEN left(t.businesslogictext, 97) || '...' ELSE t.businesslogictext END)::varchar AS shortbusinesslogictext,
           t.sortorder::int AS sortorder,
           (CASE WHEN t.iscomplete THEN 1 ELSE 2 END)::int AS trafficlightid,
           j1.worksheetname::varchar AS worksheetname
    FROM dbfragmentfield t
    LEFT JOIN fragment j1 ON j1.fragmentid = t.fragmentid
    LEFT JOIN dbscreencontrol sc ON sc.screencontrolid = t.screencontrolid
    LEFT JOIN dbscreen s ON s.screenid = sc.screenid
    WHERE (p_fragmentfieldid IS NULL OR t.fragmentfieldid = p_fragmentfieldid)
      AND (p_fragmentid IS NULL OR t.fragmentid = p_fragmentid)
      AND (p_screencontrolid IS NULL OR t.screencontrolid = p_screencontrolid)
    ORDER BY t.fragmentfieldid
$$;

-- usp_GetEmployerType (get-lookup)
CREATE FUNCTION usp_getemployertype(
    p_employertypeid int DEFAULT NULL)
RETURNS TABLE (employertypeid int, employertypename varchar, isother boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.employertypeid::int AS employertypeid,
           t.employertypename::varchar AS employertypename,
           COALESCE(t.isother, false) AS isother
    FROM employertype t
    WHERE (p_employertypeid IS NULL OR t.employertypeid = p_employertypeid)
    ORDER BY t.employertypeid
$$;

-- usp_GetEngagementLetterStatus (get-lookup)
CREATE FUNCTION usp_getengagementletterstatus(
    p_engagementletterstatusid int DEFAULT NULL)
RETURNS TABLE (engagementletterstatusid int, engagementletterstatusname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.engagementletterstatusid::int AS engagementletterstatusid,
           t.engagementletterstatusname::varchar AS engagementletterstatusname
    FROM engagementletterstatus t
    WHERE (p_engagementletterstatusid IS NULL OR t.engagementletterstatusid = p_engagementletterstatusid)
    ORDER BY t.engagementletterstatusid
$$;

-- usp_GetExpenseCategory (get-lookup)
CREATE FUNCTION usp_getexpensecategory(
    p_expensecategoryid int DEFAULT NULL)
RETURNS TABLE (expensecategoryid int, expensecategoryname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.expensecategoryid::int AS expensecategoryid,
           t.expensecategoryname::varchar AS expensecategoryname
    FROM expensecategory t
    WHERE (p_expensecategoryid IS NULL OR t.expensecategoryid = p_expensecategoryid)
    ORDER BY t.expensecategoryid
$$;

-- usp_GetExpenseType (get-lookup)
CREATE FUNCTION usp_getexpensetype(
    p_expensetypeid int DEFAULT NULL,
    p_expensecategoryid int DEFAULT NULL,
    p_isalltaxselfemployment boolean DEFAULT NULL)
RETURNS TABLE (expensetypeid int, expensetypename varchar, expensecategoryid int, isother boolean, isalltaxselfemployment boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.expensetypeid::int AS expensetypeid,
           t.expensetypename::varchar AS expensetypename,
           t.expensecategoryid::int AS expensecategoryid,
           COALESCE(t.isother, false) AS isother,
           COALESCE(t.isalltaxselfemployment, false) AS isalltaxselfemployment
    FROM expensetype t
    WHERE (p_expensetypeid IS NULL OR t.expensetypeid = p_expensetypeid)
      AND (p_expensecategoryid IS NULL OR t.expensecategoryid = p_expensecategoryid)
      AND (p_isalltaxselfemployment IS NOT TRUE OR t.isalltaxselfemployment)
    ORDER BY t.expensetypeid
$$;

-- usp_GetExpenseType_ByTaxProperty (get-special)
CREATE FUNCTION usp_getexpensetype_bytaxproperty(
    p_taxpropertyid int DEFAULT NULL)
RETURNS TABLE (expensetypeid int, expensetypename varchar, taxpropertyid int, isother boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.expensetypeid::int AS expensetypeid,
           t.expensetypename::varchar AS expensetypename,
           (p_taxpropertyid)::int AS taxpropertyid,
           COALESCE(t.isother, false) AS isother
    FROM expensetype t
    -- The property expense types: in no category (US, Non US, FEIE) and not self-employment
    WHERE t.expensecategoryid IS NULL AND NOT t.isalltaxselfemployment
    ORDER BY t.expensetypeid
$$;

-- usp_GetExtensionStatus (get-lookup)
CREATE FUNCTION usp_getextensionstatus(
    p_extensionstatusid int DEFAULT NULL)
RETURNS TABLE (extensionstatusid int, extensionstatusname varchar, isfiled boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.extensionstatusid::int AS extensionstatusid,
           t.extensionstatusname::varchar AS extensionstatusname,
           COALESCE(t.isfiled, false) AS isfiled
    FROM extensionstatus t
    WHERE (p_extensionstatusid IS NULL OR t.extensionstatusid = p_extensionstatusid)
    ORDER BY t.extensionstatusid
$$;

-- usp_GetExtensionType (get-lookup)
CREATE FUNCTION usp_getextensiontype(
    p_taxauthorityid int DEFAULT NULL,
    p_isactive boolean DEFAULT NULL,
    p_filterprojecttypeid int DEFAULT NULL)
RETURNS TABLE (extensiondueday int, extensionduemonthid int, extensiontypeid int, extensiontypename varchar, taxauthorityid int, isactive boolean, filterprojecttypeid int, extensiondueyearoffset int, hasextensiondueday boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.extensiondueday::int AS extensiondueday,
           t.extensionduemonthid::int AS extensionduemonthid,
           t.extensiontypeid::int AS extensiontypeid,
           t.extensiontypename::varchar AS extensiontypename,
           t.taxauthorityid::int AS taxauthorityid,
           COALESCE(t.isactive, false) AS isactive,
           (p_filterprojecttypeid)::int AS filterprojecttypeid,
           t.extensiondueyearoffset::int AS extensiondueyearoffset,
           false AS hasextensiondueday
    FROM extensiontype t
    WHERE (p_taxauthorityid IS NULL OR t.taxauthorityid = p_taxauthorityid)
      AND (p_isactive IS NOT TRUE OR t.isactive)
      AND (p_filterprojecttypeid IS NULL OR EXISTS (SELECT FROM projecttypeextensiontype x WHERE x.extensiontypeid = t.extensiontypeid AND x.projecttypeid = p_filterprojecttypeid))
    ORDER BY t.extensiontypeid
$$;

-- usp_GetExtensionType_ExtensionDate (get-special)
CREATE FUNCTION usp_getextensiontype_extensiondate(
    p_extensiontypeid int DEFAULT NULL,
    p_taxyear int DEFAULT NULL)
RETURNS TABLE (extensiondate date, extensiontypeid int, taxyear int)
LANGUAGE sql STABLE AS $$
    -- the type's date, else its day and month in the year after the tax year (its year offset)
    SELECT COALESCE(t.extensiondate, CASE WHEN t.extensionduemonthid BETWEEN 1 AND 12 AND t.extensiondueday > 0 AND p_taxyear IS NOT NULL
               THEN make_date(p_taxyear + COALESCE(t.extensiondueyearoffset, 1), t.extensionduemonthid, least(t.extensiondueday,
                    extract(day FROM make_date(p_taxyear + COALESCE(t.extensiondueyearoffset, 1), t.extensionduemonthid, 1) + interval '1 month - 1 day')::int)) END)::date AS extensiondate,
           t.extensiontypeid::int AS extensiontypeid,
           (p_taxyear)::int AS taxyear
    FROM extensiontype t
    WHERE (p_extensiontypeid IS NULL OR t.extensiontypeid = p_extensiontypeid)
    ORDER BY t.extensiontypeid
$$;

-- usp_GetFBARAccountType (get-lookup)
CREATE FUNCTION usp_getfbaraccounttype(
    p_fbaraccounttypeid int DEFAULT NULL,
    p_accountownershiptypeid int DEFAULT NULL)
RETURNS TABLE (fbaraccounttypeid int, fbaraccounttypename varchar, islifeinsurance boolean, isother boolean, issip boolean, istpsa boolean, accountownershiptypeid int, isbank boolean, hassipcriteria boolean, hasshares boolean, isemployerpension boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.fbaraccounttypeid::int AS fbaraccounttypeid,
           t.fbaraccounttypename::varchar AS fbaraccounttypename,
           COALESCE(t.islifeinsurance, false) AS islifeinsurance,
           COALESCE(t.isother, false) AS isother,
           COALESCE(t.issip, false) AS issip,
           COALESCE(t.istpsa, false) AS istpsa,
           t.accountownershiptypeid::int AS accountownershiptypeid,
           COALESCE(t.isbank, false) AS isbank,
           COALESCE(t.hassipcriteria, false) AS hassipcriteria,
           COALESCE(t.hasshares, false) AS hasshares,
           COALESCE(t.isemployerpension, false) AS isemployerpension
    FROM fbaraccounttype t
    WHERE (p_fbaraccounttypeid IS NULL OR t.fbaraccounttypeid = p_fbaraccounttypeid)
      -- a type tied to no ownership type is open to every ownership
      AND (p_accountownershiptypeid IS NULL OR t.accountownershiptypeid IS NULL OR t.accountownershiptypeid = p_accountownershiptypeid)
    ORDER BY t.fbaraccounttypeid
$$;

-- usp_GetFileRef (get-entity)
CREATE FUNCTION usp_getfileref(
    p_filerefid int DEFAULT NULL)
RETURNS TABLE (fileextension varchar, filename varchar, filereffullname varchar, filerefid int, filestoragename varchar, filesubtypeadminname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.fileextension::varchar AS fileextension,
           t.filename::varchar AS filename,
           t.filereffullname::varchar AS filereffullname,
           t.filerefid::int AS filerefid,
           t.filestoragename::varchar AS filestoragename,
           t.filesubtypeadminname::varchar AS filesubtypeadminname
    FROM fileref t
    WHERE (p_filerefid IS NULL OR t.filerefid = p_filerefid)
    ORDER BY t.filerefid
$$;

-- usp_GetFileRef_FileStorageList (get-list)
CREATE FUNCTION usp_getfileref_filestoragelist(
    p_filerefid int DEFAULT NULL)
RETURNS TABLE (filerefid int, filestoragename varchar, filereffullname varchar, fileextension varchar, filename varchar, filesubtypeadminname varchar)
LANGUAGE sql STABLE AS $$
    -- Jobs/FileChecker reads the storage name second and takes the last row's as the highest id
    SELECT t.filerefid::int AS filerefid,
           COALESCE(t.filestoragename, t.filerefid::varchar)::varchar AS filestoragename,
           t.filereffullname::varchar AS filereffullname,
           t.fileextension::varchar AS fileextension,
           t.filename::varchar AS filename,
           t.filesubtypeadminname::varchar AS filesubtypeadminname
    FROM fileref t
    WHERE (p_filerefid IS NULL OR t.filerefid = p_filerefid)
    ORDER BY t.filerefid
$$;

-- usp_GetFileSubType (get-lookup)
CREATE FUNCTION usp_getfilesubtype(
    p_filesubtypeid int DEFAULT NULL,
    p_istaxreturnfile boolean DEFAULT NULL)
RETURNS TABLE (filesubtypeid int, filesubtypename varchar, maxfilesizemb varchar, extensionlist varchar, filefilter varchar, istaxreturnfile boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.filesubtypeid::int AS filesubtypeid,
           t.filesubtypename::varchar AS filesubtypename,
           t.maxfilesizemb::varchar AS maxfilesizemb,
           t.extensionlist::varchar AS extensionlist,
           t.filefilter::varchar AS filefilter,
           COALESCE(t.istaxreturnfile, false) AS istaxreturnfile
    FROM filesubtype t
    WHERE (p_filesubtypeid IS NULL OR t.filesubtypeid = p_filesubtypeid)
      AND (p_istaxreturnfile IS NOT TRUE OR t.istaxreturnfile)
    ORDER BY t.filesubtypeid
$$;

-- usp_GetFilingMethod (get-lookup)
CREATE FUNCTION usp_getfilingmethod()
RETURNS TABLE (filingmethodid int, filingmethodname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.filingmethodid::int AS filingmethodid,
           t.filingmethodname::varchar AS filingmethodname
    FROM filingmethod t
    ORDER BY t.filingmethodid
$$;

-- usp_GetFilingStatus (get-lookup)
CREATE FUNCTION usp_getfilingstatus(
    p_filingstatusid int DEFAULT NULL)
RETURNS TABLE (filingstatusid int, filingstatusname varchar, ismarriedfilingjointly boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.filingstatusid::int AS filingstatusid,
           t.filingstatusname::varchar AS filingstatusname,
           COALESCE(t.ismarriedfilingjointly, false) AS ismarriedfilingjointly
    FROM filingstatus t
    WHERE (p_filingstatusid IS NULL OR t.filingstatusid = p_filingstatusid)
    ORDER BY t.filingstatusid
$$;

-- usp_GetForeignTaxStatus (get-lookup)
CREATE FUNCTION usp_getforeigntaxstatus(
    p_foreigntaxstatusid int DEFAULT NULL)
RETURNS TABLE (foreigntaxstatusid int, foreigntaxstatusname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.foreigntaxstatusid::int AS foreigntaxstatusid,
           t.foreigntaxstatusname::varchar AS foreigntaxstatusname
    FROM foreigntaxstatus t
    WHERE (p_foreigntaxstatusid IS NULL OR t.foreigntaxstatusid = p_foreigntaxstatusid)
    ORDER BY t.foreigntaxstatusid
$$;

-- usp_GetForm1099AnswerType (get-lookup)
CREATE FUNCTION usp_getform1099answertype(
    p_form1099answertypeid int DEFAULT NULL)
RETURNS TABLE (form1099answername varchar, form1099answertypeid int, isyesforall boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.form1099answername::varchar AS form1099answername,
           t.form1099answertypeid::int AS form1099answertypeid,
           COALESCE(t.isyesforall, false) AS isyesforall
    FROM form1099answertype t
    WHERE (p_form1099answertypeid IS NULL OR t.form1099answertypeid = p_form1099answertypeid)
    ORDER BY t.form1099answertypeid
$$;

-- usp_GetForm5471FiledType (get-lookup)
CREATE FUNCTION usp_getform5471filedtype(
    p_filedtypeid int DEFAULT NULL)
RETURNS TABLE (filedtypeid int, filedtypename varchar, isyes boolean, isno boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.filedtypeid::int AS filedtypeid,
           t.filedtypename::varchar AS filedtypename,
           COALESCE(t.isyes, false) AS isyes,
           COALESCE(t.isno, false) AS isno
    FROM form5471filedtype t
    WHERE (p_filedtypeid IS NULL OR t.filedtypeid = p_filedtypeid)
    ORDER BY t.form5471filedtypeid
$$;

-- usp_GetFragment (get-entity)
CREATE FUNCTION usp_getfragment(
    p_fragmentid int DEFAULT NULL)
RETURNS TABLE (fragmentid int, worksheetname varchar, formattedfragmenttext varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.fragmentid::int AS fragmentid,
           t.worksheetname::varchar AS worksheetname,
           t.formattedfragmenttext::varchar AS formattedfragmenttext
    FROM fragment t
    WHERE (p_fragmentid IS NULL OR t.fragmentid = p_fragmentid)
    ORDER BY t.fragmentid
$$;

-- usp_GetFTCPaymentType (get-lookup)
CREATE FUNCTION usp_getftcpaymenttype(
    p_ftcpaymenttypeid int DEFAULT NULL)
RETURNS TABLE (ftcpaymenttypeid int, ftcpaymenttypename varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.ftcpaymenttypeid::int AS ftcpaymenttypeid,
           t.ftcpaymenttypename::varchar AS ftcpaymenttypename
    FROM ftcpaymenttype t
    WHERE (p_ftcpaymenttypeid IS NULL OR t.ftcpaymenttypeid = p_ftcpaymenttypeid)
    ORDER BY t.ftcpaymenttypeid
$$;

-- usp_GetGiftCorpType (get-lookup)
CREATE FUNCTION usp_getgiftcorptype(
    p_giftcorptypeid int DEFAULT NULL)
RETURNS TABLE (giftcorptypeid int, giftcorptypename varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.giftcorptypeid::int AS giftcorptypeid,
           t.giftcorptypename::varchar AS giftcorptypename
    FROM giftcorptype t
    WHERE (p_giftcorptypeid IS NULL OR t.giftcorptypeid = p_giftcorptypeid)
    ORDER BY t.giftcorptypeid
$$;

-- usp_GetHelpText (get-entity)
CREATE FUNCTION usp_gethelptext(
    p_screencontrolid int DEFAULT NULL)
RETURNS TABLE (filerefid int, helptext varchar, screencontrolid int, videourl varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.filerefid::int AS filerefid,
           t.helptext::varchar AS helptext,
           t.screencontrolid::int AS screencontrolid,
           t.videourl::varchar AS videourl
    FROM helptext t
    WHERE (p_screencontrolid IS NULL OR t.screencontrolid = p_screencontrolid)
    ORDER BY t.helptextid
$$;

-- usp_GetHelpText_All (get-special)
CREATE FUNCTION usp_gethelptext_all(
    p_helptextid int DEFAULT NULL,
    p_screenid int DEFAULT NULL,
    p_hashelptext boolean DEFAULT NULL)
RETURNS TABLE (captionid int, columnname varchar, filerefid int, hasfilerefid boolean, helptext varchar, helptextid int, isactive boolean, screenfullcaption varchar, screenid int, shorthelptext varchar, videourl varchar, columnfullname varchar, hashelptext boolean, filereffullname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.captionid::int AS captionid,
           ((SELECT c.caption FROM taxreturntypecaption c WHERE c.captionid = t.captionid ORDER BY c.taxreturntypeid DESC LIMIT 1))::varchar AS columnname,
           t.filerefid::int AS filerefid,
           (t.filerefid IS NOT NULL)::boolean AS hasfilerefid,
           t.helptext::varchar AS helptext,
           t.helptextid::int AS helptextid,
           COALESCE(t.isactive, false) AS isactive,
           s.screenfullcaption::varchar AS screenfullcaption,
           sc.screenid::int AS screenid,
           (CASE WHEN length(t.helptext) > 100 THEN left(t.helptext, 97) || '...' ELSE t.helptext END)::varchar AS shorthelptext,
           t.videourl::varchar AS videourl,
           (concat_ws(' - ', (SELECT c.caption FROM taxreturntypecaption c WHERE c.captionid = t.captionid ORDER BY c.taxreturntypeid DESC LIMIT 1), left(t.helptext, 50)))::varchar AS columnfullname,
           COALESCE(COALESCE(t.helptext, '') <> '', false) AS hashelptext,
           j1.filereffullname::varchar AS filereffullname
    FROM helptext t
    LEFT JOIN fileref j1 ON j1.filerefid = t.filerefid
    -- its screen is its caption's (a help text is saved under a caption id)
    LEFT JOIN dbscreencontrol sc ON sc.screencontrolid = COALESCE(t.screencontrolid, (SELECT c.screencontrolid FROM taxreturntypecaption c WHERE c.captionid = t.captionid AND c.screencontrolid IS NOT NULL ORDER BY c.taxreturntypeid DESC LIMIT 1))
    LEFT JOIN dbscreen s ON s.screenid = sc.screenid
    WHERE (p_helptextid IS NULL OR t.helptextid = p_helptextid)
      AND (p_screenid IS NULL OR sc.screenid = p_screenid)
      AND (p_hashelptext IS NOT TRUE OR COALESCE(t.helptext, '') <> '')
    ORDER BY t.helptextid
$$;

-- usp_GetHSACoverageType (get-lookup)
CREATE FUNCTION usp_gethsacoveragetype(
    p_hsacoveragetypeid int DEFAULT NULL)
RETURNS TABLE (hsacoveragetypeid int, hsacoveragetypename varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.hsacoveragetypeid::int AS hsacoveragetypeid,
           t.hsacoveragetypename::varchar AS hsacoveragetypename
    FROM hsacoveragetype t
    WHERE (p_hsacoveragetypeid IS NULL OR t.hsacoveragetypeid = p_hsacoveragetypeid)
    ORDER BY t.hsacoveragetypeid
$$;

-- usp_GetIdentityType (get-lookup)
CREATE FUNCTION usp_getidentitytype(
    p_identitytypeid int DEFAULT NULL)
RETURNS TABLE (identitytypeid int, identitytypename varchar, isnoidentification boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.identitytypeid::int AS identitytypeid,
           t.identitytypename::varchar AS identitytypename,
           COALESCE(t.isnoidentification, false) AS isnoidentification
    FROM identitytype t
    WHERE (p_identitytypeid IS NULL OR t.identitytypeid = p_identitytypeid)
    ORDER BY t.identitytypeid
$$;

-- usp_GetImprovementType (get-lookup)
CREATE FUNCTION usp_getimprovementtype(
    p_improvementtypeid int DEFAULT NULL)
RETURNS TABLE (improvementtypeid int, improvementtypename varchar, isother boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.improvementtypeid::int AS improvementtypeid,
           t.improvementtypename::varchar AS improvementtypename,
           COALESCE(t.isother, false) AS isother
    FROM improvementtype t
    WHERE (p_improvementtypeid IS NULL OR t.improvementtypeid = p_improvementtypeid)
    ORDER BY t.improvementtypeid
$$;

-- usp_GetIncomeType (get-lookup)
CREATE FUNCTION usp_getincometype(
    p_incometypeid int DEFAULT NULL)
RETURNS TABLE (incometypename varchar, isother boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.incometypename::varchar AS incometypename,
           COALESCE(t.isother, false) AS isother
    FROM incometype t
    WHERE (p_incometypeid IS NULL OR t.incometypeid = p_incometypeid)
    ORDER BY t.incometypeid
$$;

-- usp_GetIRAType (get-lookup)
CREATE FUNCTION usp_getiratype(
    p_iratypeid int DEFAULT NULL)
RETURNS TABLE (iratypeid int, iratypename varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.iratypeid::int AS iratypeid,
           t.iratypename::varchar AS iratypename
    FROM iratype t
    WHERE (p_iratypeid IS NULL OR t.iratypeid = p_iratypeid)
    ORDER BY t.iratypeid
$$;

-- usp_GetISAType (get-lookup)
CREATE FUNCTION usp_getisatype(
    p_isatypeid int DEFAULT NULL)
RETURNS TABLE (isatypeid int, isatypename varchar, iscash boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.isatypeid::int AS isatypeid,
           t.isatypename::varchar AS isatypename,
           COALESCE(t.iscash, false) AS iscash
    FROM isatype t
    WHERE (p_isatypeid IS NULL OR t.isatypeid = p_isatypeid)
    ORDER BY t.isatypeid
$$;

-- usp_GetJobTitle (get-lookup)
CREATE FUNCTION usp_getjobtitle(
    p_isactive boolean DEFAULT NULL)
RETURNS TABLE (isactive boolean, jobtitleid int, jobtitlename varchar, jobtitlegroupid int, targetefficiencyhours numeric)
LANGUAGE sql STABLE AS $$
    SELECT COALESCE(t.isactive, false) AS isactive,
           t.jobtitleid::int AS jobtitleid,
           t.jobtitlename::varchar AS jobtitlename,
           t.jobtitlegroupid::int AS jobtitlegroupid,
           t.targetefficiencyhours::numeric AS targetefficiencyhours
    FROM jobtitle t
    WHERE (p_isactive IS NOT TRUE OR t.isactive)
    ORDER BY t.jobtitleid
$$;

-- usp_GetJobTitleGroup (get-lookup)
CREATE FUNCTION usp_getjobtitlegroup()
RETURNS TABLE (jobtitlegroupid int, jobtitlegroupname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.jobtitlegroupid::int AS jobtitlegroupid,
           t.jobtitlegroupname::varchar AS jobtitlegroupname
    FROM jobtitlegroup t
    ORDER BY t.jobtitlegroupid
$$;

-- usp_GetKPIReportStatus (get-lookup)
CREATE FUNCTION usp_getkpireportstatus()
RETURNS TABLE (kpireportstatusid int, kpireportstatusname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.kpireportstatusid::int AS kpireportstatusid,
           t.kpireportstatusname::varchar AS kpireportstatusname
    FROM kpireportstatus t
    ORDER BY t.kpireportstatusid
$$;

-- usp_GetKPIStatus (get-lookup)
CREATE FUNCTION usp_getkpistatus(
    p_isrole boolean DEFAULT NULL)
RETURNS TABLE (kpistatusid int, kpistatusname varchar, isrole boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.kpistatusid::int AS kpistatusid,
           t.kpistatusname::varchar AS kpistatusname,
           COALESCE(t.isrole, false) AS isrole
    FROM kpistatus t
    WHERE (p_isrole IS NOT TRUE OR t.isrole)
    ORDER BY t.kpistatusid
$$;

-- usp_GetLastTaxFileYearType (get-lookup)
CREATE FUNCTION usp_getlasttaxfileyeartype(
    p_lasttaxfileyeartypeid int DEFAULT NULL)
RETURNS TABLE (lasttaxfileyeartypeid int, lasttaxfileyeartypename varchar, isneverorother boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.lasttaxfileyeartypeid::int AS lasttaxfileyeartypeid,
           t.lasttaxfileyeartypename::varchar AS lasttaxfileyeartypename,
           COALESCE(t.isneverorother, false) AS isneverorother
    FROM lasttaxfileyeartype t
    WHERE (p_lasttaxfileyeartypeid IS NULL OR t.lasttaxfileyeartypeid = p_lasttaxfileyeartypeid)
    ORDER BY t.lasttaxfileyeartypeid
$$;

-- usp_GetLegacyProjectStatus (get-lookup)
CREATE FUNCTION usp_getlegacyprojectstatus()
RETURNS TABLE (legacyprojectstatusid int, projectstatusname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.legacyprojectstatusid::int AS legacyprojectstatusid,
           t.projectstatusname::varchar AS projectstatusname
    FROM legacyprojectstatus t
    ORDER BY t.legacyprojectstatusid
$$;

-- usp_GetLifeInsuranceType (get-lookup)
CREATE FUNCTION usp_getlifeinsurancetype(
    p_lifeinsurancetypeid int DEFAULT NULL)
RETURNS TABLE (lifeinsurancetypeid int, lifeinsurancetypename varchar, iswholelife boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.lifeinsurancetypeid::int AS lifeinsurancetypeid,
           t.lifeinsurancetypename::varchar AS lifeinsurancetypename,
           COALESCE(t.iswholelife, false) AS iswholelife
    FROM lifeinsurancetype t
    WHERE (p_lifeinsurancetypeid IS NULL OR t.lifeinsurancetypeid = p_lifeinsurancetypeid)
    ORDER BY t.lifeinsurancetypeid
$$;

-- usp_GetLivedWith (get-entity)
CREATE FUNCTION usp_getlivedwith(
    p_livedwithid int DEFAULT NULL)
RETURNS TABLE (ispartyear boolean, livedwithid int, livedwithname varchar)
LANGUAGE sql STABLE AS $$
    SELECT COALESCE(t.ispartyear, false) AS ispartyear,
           t.livedwithid::int AS livedwithid,
           t.livedwithname::varchar AS livedwithname
    FROM livedwith t
    WHERE (p_livedwithid IS NULL OR t.livedwithid = p_livedwithid)
    ORDER BY t.livedwithid
$$;

-- usp_GetLocation (get-lookup)
CREATE FUNCTION usp_getlocation(
    p_locationid int DEFAULT NULL,
    p_locationname varchar DEFAULT NULL,
    p_isactive boolean DEFAULT NULL,
    p_defaultleaveallowance int DEFAULT NULL,
    p_defaultsickleaveallowance int DEFAULT NULL,
    p_defaultworkpatternid int DEFAULT NULL,
    p_timezoneid int DEFAULT NULL)
RETURNS TABLE (defaultleaveallowance int, defaultsickleaveallowance int, defaultworkpatternid int, isactive boolean, locationid int, locationname varchar, timezoneid int)
LANGUAGE sql STABLE AS $$
    SELECT t.defaultleaveallowance::int AS defaultleaveallowance,
           t.defaultsickleaveallowance::int AS defaultsickleaveallowance,
           t.defaultworkpatternid::int AS defaultworkpatternid,
           COALESCE(t.isactive, false) AS isactive,
           t.locationid::int AS locationid,
           t.locationname::varchar AS locationname,
           t.timezoneid::int AS timezoneid
    FROM location t
    WHERE (p_locationid IS NULL OR t.locationid = p_locationid)
      AND (p_locationname IS NULL OR t.locationname = p_locationname)
      AND (p_isactive IS NOT TRUE OR t.isactive)
      AND (p_defaultleaveallowance IS NULL OR t.defaultleaveallowance = p_defaultleaveallowance)
      AND (p_defaultsickleaveallowance IS NULL OR t.defaultsickleaveallowance = p_defaultsickleaveallowance)
      AND (p_defaultworkpatternid IS NULL OR t.defaultworkpatternid = p_defaultworkpatternid)
      AND (p_timezoneid IS NULL OR t.timezoneid = p_timezoneid)
    ORDER BY t.locationid
$$;

-- usp_GetMaritalStatus (get-lookup)
CREATE FUNCTION usp_getmaritalstatus(
    p_maritalstatusid int DEFAULT NULL)
RETURNS TABLE (maritalstatusid int, maritalstatusname varchar, ismarried boolean, isother boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.maritalstatusid::int AS maritalstatusid,
           t.maritalstatusname::varchar AS maritalstatusname,
           COALESCE(t.ismarried, false) AS ismarried,
           COALESCE(t.isother, false) AS isother
    FROM maritalstatus t
    WHERE (p_maritalstatusid IS NULL OR t.maritalstatusid = p_maritalstatusid)
    ORDER BY t.maritalstatusid
$$;

-- usp_GetMonthOfYear (get-lookup)
CREATE FUNCTION usp_getmonthofyear()
RETURNS TABLE (monthname varchar, monthofyearid int)
LANGUAGE sql STABLE AS $$
    SELECT t.monthname::varchar AS monthname,
           t.monthofyearid::int AS monthofyearid
    FROM monthofyear t
    ORDER BY t.monthofyearid
$$;

-- usp_GetNationalityType (get-lookup)
CREATE FUNCTION usp_getnationalitytype(
    p_nationalitytypeid int DEFAULT NULL)
RETURNS TABLE (nationalitytypeid int, nationalitytypename varchar, isamerican boolean, isother boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.nationalitytypeid::int AS nationalitytypeid,
           t.nationalitytypename::varchar AS nationalitytypename,
           COALESCE(t.isamerican, false) AS isamerican,
           COALESCE(t.isother, false) AS isother
    FROM nationalitytype t
    WHERE (p_nationalitytypeid IS NULL OR t.nationalitytypeid = p_nationalitytypeid)
    ORDER BY t.nationalitytypeid
$$;

-- usp_GetOffice (get-lookup)
CREATE FUNCTION usp_getoffice(
    p_officeid int DEFAULT NULL)
RETURNS TABLE (currencyid int, emailremoteserverid int, emailsignature varchar, engagementletteracceptancetext varchar, engagementletteracceptanceurl varchar, engagementletterinformationtext varchar, engagementletterinformationurl varchar, engagementlettertermsemailtext varchar, engagementlettertermsinfotext varchar, engagementlettertermstext varchar, engagementlettertermsurl varchar, iseust boolean, iseustdubai boolean, iseustmelbourne boolean, officename varchar, phoneno varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.currencyid::int AS currencyid,
           t.emailremoteserverid::int AS emailremoteserverid,
           t.emailsignature::varchar AS emailsignature,
           t.engagementletteracceptancetext::varchar AS engagementletteracceptancetext,
           t.engagementletteracceptanceurl::varchar AS engagementletteracceptanceurl,
           t.engagementletterinformationtext::varchar AS engagementletterinformationtext,
           t.engagementletterinformationurl::varchar AS engagementletterinformationurl,
           t.engagementlettertermsemailtext::varchar AS engagementlettertermsemailtext,
           t.engagementlettertermsinfotext::varchar AS engagementlettertermsinfotext,
           t.engagementlettertermstext::varchar AS engagementlettertermstext,
           t.engagementlettertermsurl::varchar AS engagementlettertermsurl,
           COALESCE(t.iseust, false) AS iseust,
           COALESCE(t.iseustdubai, false) AS iseustdubai,
           COALESCE(t.iseustmelbourne, false) AS iseustmelbourne,
           t.officename::varchar AS officename,
           t.phoneno::varchar AS phoneno
    FROM office t
    WHERE (p_officeid IS NULL OR t.officeid = p_officeid)
    ORDER BY t.officeid
$$;

-- usp_GetParentUserGroup (get-lookup)
CREATE FUNCTION usp_getparentusergroup()
RETURNS TABLE (parentusergroupid int, parentusergroupname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.parentusergroupid::int AS parentusergroupid,
           t.parentusergroupname::varchar AS parentusergroupname
    FROM parentusergroup t
    ORDER BY t.parentusergroupid
$$;

-- usp_GetPaymentBasisType (get-lookup)
CREATE FUNCTION usp_getpaymentbasistype(
    p_paymentbasistypeid int DEFAULT NULL,
    p_taxauthoritytypeid int DEFAULT NULL)
RETURNS TABLE (paymentbasistypeid int, paymentbasistypename varchar, taxauthoritytypeid int)
LANGUAGE sql STABLE AS $$
    SELECT t.paymentbasistypeid::int AS paymentbasistypeid,
           t.paymentbasistypename::varchar AS paymentbasistypename,
           t.taxauthoritytypeid::int AS taxauthoritytypeid
    FROM paymentbasistype t
    WHERE (p_paymentbasistypeid IS NULL OR t.paymentbasistypeid = p_paymentbasistypeid)
      AND (p_taxauthoritytypeid IS NULL OR t.taxauthoritytypeid = p_taxauthoritytypeid)
    ORDER BY t.paymentbasistypeid
$$;

-- usp_GetPensionContributionType (get-lookup)
CREATE FUNCTION usp_getpensioncontributiontype(
    p_pensioncontributiontypeid int DEFAULT NULL)
RETURNS TABLE (pensioncontributiontypeid int, pensioncontributiontypename varchar, isnotmorethanemployer boolean, ismorethanemployer boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.pensioncontributiontypeid::int AS pensioncontributiontypeid,
           t.pensioncontributiontypename::varchar AS pensioncontributiontypename,
           COALESCE(t.isnotmorethanemployer, false) AS isnotmorethanemployer,
           COALESCE(t.ismorethanemployer, false) AS ismorethanemployer
    FROM pensioncontributiontype t
    WHERE (p_pensioncontributiontypeid IS NULL OR t.pensioncontributiontypeid = p_pensioncontributiontypeid)
    ORDER BY t.pensioncontributiontypeid
$$;

-- usp_GetPensionType (get-lookup)
CREATE FUNCTION usp_getpensiontype(
    p_pensiontypeid int DEFAULT NULL)
RETURNS TABLE (pensiontypeid int, pensiontypename varchar, isdefinedcontribution boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.pensiontypeid::int AS pensiontypeid,
           t.pensiontypename::varchar AS pensiontypename,
           COALESCE(t.isdefinedcontribution, false) AS isdefinedcontribution
    FROM pensiontype t
    WHERE (p_pensiontypeid IS NULL OR t.pensiontypeid = p_pensiontypeid)
    ORDER BY t.pensiontypeid
$$;

-- usp_GetProjectComplexityType (get-lookup)
CREATE FUNCTION usp_getprojectcomplexitytype()
RETURNS TABLE (projectcomplexitytypeid int, projectcomplexitytypename varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.projectcomplexitytypeid::int AS projectcomplexitytypeid,
           t.projectcomplexitytypename::varchar AS projectcomplexitytypename
    FROM projectcomplexitytype t
    ORDER BY t.projectcomplexitytypeid
$$;

-- usp_GetProjectStatus (get-lookup)
CREATE FUNCTION usp_getprojectstatus()
RETURNS TABLE (projectstatusid int, projectstatusname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.projectstatusid::int AS projectstatusid,
           t.projectstatusname::varchar AS projectstatusname
    FROM projectstatus t
    ORDER BY t.projectstatusid
$$;

-- usp_GetProjectType (get-lookup)
CREATE FUNCTION usp_getprojecttype(
    p_isactive boolean DEFAULT NULL,
    p_projecttypeid int DEFAULT NULL,
    p_taxauthorityid int DEFAULT NULL,
    p_filterextensiontypeid int DEFAULT NULL)
RETURNS TABLE (defaultdueday int, defaultduemonthid int, defaultfilingmethodid int, hasparentproject boolean, isactive boolean, ismultiyear boolean, projecttypecode varchar, projecttypeid int, projecttypename varchar, taxauthorityid int, defaultduemonthname varchar, defaultfilingmethodname varchar, taxauthorityname varchar, filterextensiontypeid int, defaultdueyearoffset int)
LANGUAGE sql STABLE AS $$
    SELECT t.defaultdueday::int AS defaultdueday,
           t.defaultduemonthid::int AS defaultduemonthid,
           t.defaultfilingmethodid::int AS defaultfilingmethodid,
           COALESCE(t.hasparentproject, false) AS hasparentproject,
           COALESCE(t.isactive, false) AS isactive,
           COALESCE(t.ismultiyear, false) AS ismultiyear,
           t.projecttypecode::varchar AS projecttypecode,
           t.projecttypeid::int AS projecttypeid,
           t.projecttypename::varchar AS projecttypename,
           t.taxauthorityid::int AS taxauthorityid,
           (to_char(make_date(2000, t.defaultduemonthid, 1), 'FMMonth'))::varchar AS defaultduemonthname,
           ((SELECT f.filingmethodname FROM filingmethod f WHERE f.filingmethodid = t.defaultfilingmethodid))::varchar AS defaultfilingmethodname,
           j1.taxauthorityname::varchar AS taxauthorityname,
           (p_filterextensiontypeid)::int AS filterextensiontypeid,
           t.defaultdueyearoffset::int AS defaultdueyearoffset
    FROM projecttype t
    LEFT JOIN taxauthority j1 ON j1.taxauthorityid = t.taxauthorityid
    WHERE (p_isactive IS NOT TRUE OR t.isactive)
      AND (p_projecttypeid IS NULL OR t.projecttypeid = p_projecttypeid)
      AND (p_taxauthorityid IS NULL OR t.taxauthorityid = p_taxauthorityid)
      AND (p_filterextensiontypeid IS NULL OR EXISTS (SELECT FROM projecttypeextensiontype x WHERE x.projecttypeid = t.projecttypeid AND x.extensiontypeid = p_filterextensiontypeid))
    ORDER BY t.projecttypeid
$$;

-- usp_GetProjectTypeExtensionType (get-lookup)
CREATE FUNCTION usp_getprojecttypeextensiontype(
    p_projecttypeid int DEFAULT NULL)
RETURNS TABLE (extensiontypeid int, projecttypeextensiontypeid int, projecttypeid int)
LANGUAGE sql STABLE AS $$
    SELECT t.extensiontypeid::int AS extensiontypeid,
           t.projecttypeextensiontypeid::int AS projecttypeextensiontypeid,
           t.projecttypeid::int AS projecttypeid
    FROM projecttypeextensiontype t
    WHERE (p_projecttypeid IS NULL OR t.projecttypeid = p_projecttypeid)
    ORDER BY t.projecttypeextensiontypeid
$$;

-- usp_GetProviderType (get-lookup)
CREATE FUNCTION usp_getprovidertype(
    p_providertypeid int DEFAULT NULL)
RETURNS TABLE (providertypeid int, providertypename varchar, isnotus boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.providertypeid::int AS providertypeid,
           t.providertypename::varchar AS providertypename,
           COALESCE(t.isnotus, false) AS isnotus
    FROM providertype t
    WHERE (p_providertypeid IS NULL OR t.providertypeid = p_providertypeid)
    ORDER BY t.providertypeid
$$;

-- usp_GetQualityRating (get-lookup)
CREATE FUNCTION usp_getqualityrating()
RETURNS TABLE (qualityratingid int, rating varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.qualityratingid::int AS qualityratingid,
           t.rating::varchar AS rating
    FROM qualityrating t
    ORDER BY t.qualityratingid
$$;

-- usp_GetQuestionInfoStatus (get-lookup)
CREATE FUNCTION usp_getquestioninfostatus()
RETURNS TABLE (questioninfostatusid int, questioninfostatusname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.questioninfostatusid::int AS questioninfostatusid,
           t.questioninfostatusname::varchar AS questioninfostatusname
    FROM questioninfostatus t
    ORDER BY t.questioninfostatusid
$$;

-- usp_GetQuestionScreen (get-entity)
CREATE FUNCTION usp_getquestionscreen(
    p_winscreenid int DEFAULT NULL,
    p_questionid int DEFAULT NULL)
RETURNS TABLE (ismenuitem boolean, questionscreenid int, screenname varchar, sortorder int, winscreenid int, questionid int, caption varchar, iseditor boolean)
LANGUAGE sql STABLE AS $$
    SELECT COALESCE(t.ismenuitem, false) AS ismenuitem,
           t.questionscreenid::int AS questionscreenid,
           t.screenname::varchar AS screenname,
           t.sortorder::int AS sortorder,
           t.winscreenid::int AS winscreenid,
           t.questionid::int AS questionid,
           t.caption::varchar AS caption,
           COALESCE(t.iseditor, false) AS iseditor
    FROM questionscreen t
    WHERE (p_winscreenid IS NULL OR t.winscreenid = p_winscreenid)
      AND (p_questionid IS NULL OR t.questionid = p_questionid)
    ORDER BY t.questionscreenid
$$;

-- usp_GetReportSection (get-lookup)
CREATE FUNCTION usp_getreportsection(
    p_reportsectionid int DEFAULT NULL)
RETURNS TABLE (reportsectionid int, reportsectionname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.reportsectionid::int AS reportsectionid,
           t.reportsectionname::varchar AS reportsectionname
    FROM reportsection t
    WHERE (p_reportsectionid IS NULL OR t.reportsectionid = p_reportsectionid)
    ORDER BY t.reportsectionid
$$;

-- usp_GetResidenceStatus (get-lookup)
CREATE FUNCTION usp_getresidencestatus(
    p_residencestatusid int DEFAULT NULL)
RETURNS TABLE (residencestatusid int, residencestatusname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.residencestatusid::int AS residencestatusid,
           t.residencestatusname::varchar AS residencestatusname
    FROM residencestatus t
    WHERE (p_residencestatusid IS NULL OR t.residencestatusid = p_residencestatusid)
    ORDER BY t.residencestatusid
$$;

-- usp_GetResidenceType (get-lookup)
CREATE FUNCTION usp_getresidencetype(
    p_residencetypeid int DEFAULT NULL)
RETURNS TABLE (residencetypeid int, residencetypename varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.residencetypeid::int AS residencetypeid,
           t.residencetypename::varchar AS residencetypename
    FROM residencetype t
    WHERE (p_residencetypeid IS NULL OR t.residencetypeid = p_residencetypeid)
    ORDER BY t.residencetypeid
$$;

-- usp_GetReviewStatus (get-lookup)
CREATE FUNCTION usp_getreviewstatus(
    p_reviewstatusid int DEFAULT NULL,
    p_ispass boolean DEFAULT NULL)
RETURNS TABLE (reviewstatusid int, reviewstatusname varchar, ispass boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.reviewstatusid::int AS reviewstatusid,
           t.reviewstatusname::varchar AS reviewstatusname,
           COALESCE(t.ispass, false) AS ispass
    FROM reviewstatus t
    WHERE (p_reviewstatusid IS NULL OR t.reviewstatusid = p_reviewstatusid)
      AND (p_ispass IS NOT TRUE OR t.ispass)
    ORDER BY t.reviewstatusid
$$;

-- usp_GetReviewStatus_FFEligibility (get-special)
CREATE FUNCTION usp_getreviewstatus_ffeligibility()
RETURNS TABLE (reviewstatusid int, reviewstatusname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.reviewstatusid::int AS reviewstatusid,
           t.reviewstatusname::varchar AS reviewstatusname
    FROM reviewstatus t
    ORDER BY t.reviewstatusid
$$;

-- usp_GetScheduleK1AvailabilityType (get-lookup)
CREATE FUNCTION usp_getschedulek1availabilitytype(
    p_availabilitytypeid int DEFAULT NULL)
RETURNS TABLE (availabilitytypeid int, availabilitytypename varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.availabilitytypeid::int AS availabilitytypeid,
           t.availabilitytypename::varchar AS availabilitytypename
    FROM schedulek1availabilitytype t
    WHERE (p_availabilitytypeid IS NULL OR t.availabilitytypeid = p_availabilitytypeid)
    ORDER BY t.schedulek1availabilitytypeid
$$;

-- usp_GetServiceLine (get-lookup)
CREATE FUNCTION usp_getserviceline(
    p_hasoffice boolean DEFAULT NULL)
RETURNS TABLE (inhousekpidays int, servicelineid int, servicelinename varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.inhousekpidays::int AS inhousekpidays,
           t.servicelineid::int AS servicelineid,
           t.servicelinename::varchar AS servicelinename
    FROM serviceline t
    WHERE (p_hasoffice IS NOT TRUE OR EXISTS (SELECT FROM office o WHERE o.servicelineid = t.servicelineid))
    ORDER BY t.servicelineid
$$;

-- usp_GetSex (get-lookup)
CREATE FUNCTION usp_getsex(
    p_sexid int DEFAULT NULL)
RETURNS TABLE (sexid int, sexname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.sexid::int AS sexid,
           t.sexname::varchar AS sexname
    FROM sex t
    WHERE (p_sexid IS NULL OR t.sexid = p_sexid)
    ORDER BY t.sexid
$$;

-- usp_GetSignatureAuthorityRefType (get-lookup)
CREATE FUNCTION usp_getsignatureauthorityreftype(
    p_signatureauthorityreftypeid int DEFAULT NULL)
RETURNS TABLE (signatureauthorityreftypeid int, signatureauthorityreftypename varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.signatureauthorityreftypeid::int AS signatureauthorityreftypeid,
           t.signatureauthorityreftypename::varchar AS signatureauthorityreftypename
    FROM signatureauthorityreftype t
    WHERE (p_signatureauthorityreftypeid IS NULL OR t.signatureauthorityreftypeid = p_signatureauthorityreftypeid)
    ORDER BY t.signatureauthorityreftypeid
$$;

-- usp_GetSIPType (get-lookup)
CREATE FUNCTION usp_getsiptype(
    p_siptypeid int DEFAULT NULL)
RETURNS TABLE (siptypeid int, siptypename varchar, isother boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.siptypeid::int AS siptypeid,
           t.siptypename::varchar AS siptypename,
           COALESCE(t.isother, false) AS isother
    FROM siptype t
    WHERE (p_siptypeid IS NULL OR t.siptypeid = p_siptypeid)
    ORDER BY t.siptypeid
$$;

-- usp_GetSpouseDeduction (get-entity)
CREATE FUNCTION usp_getspousededuction(
    p_spousedeductionid int DEFAULT NULL)
RETURNS TABLE (spousedeductionid int, spousedeductionname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.spousedeductionid::int AS spousedeductionid,
           t.spousedeductionname::varchar AS spousedeductionname
    FROM spousededuction t
    WHERE (p_spousedeductionid IS NULL OR t.spousedeductionid = p_spousedeductionid)
    ORDER BY t.spousedeductionid
$$;

-- usp_GetTaxAuthority (get-lookup)
CREATE FUNCTION usp_gettaxauthority(
    p_isactive boolean DEFAULT NULL,
    p_taxauthorityid int DEFAULT NULL)
RETURNS TABLE (isactive boolean, taxauthorityid int, taxauthorityname varchar)
LANGUAGE sql STABLE AS $$
    SELECT COALESCE(t.isactive, false) AS isactive,
           t.taxauthorityid::int AS taxauthorityid,
           t.taxauthorityname::varchar AS taxauthorityname
    FROM taxauthority t
    WHERE (p_isactive IS NOT TRUE OR t.isactive)
      AND (p_taxauthorityid IS NULL OR t.taxauthorityid = p_taxauthorityid)
    ORDER BY t.taxauthorityid
$$;

-- usp_GetTaxCreditStatus (get-lookup)
CREATE FUNCTION usp_gettaxcreditstatus(
    p_taxcreditstatusid int DEFAULT NULL)
RETURNS TABLE (taxcreditstatusid int, taxcreditstatusname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.taxcreditstatusid::int AS taxcreditstatusid,
           t.taxcreditstatusname::varchar AS taxcreditstatusname
    FROM taxcreditstatus t
    WHERE (p_taxcreditstatusid IS NULL OR t.taxcreditstatusid = p_taxcreditstatusid)
    ORDER BY t.taxcreditstatusid
$$;

-- usp_GetTaxPaymentType (get-lookup)
CREATE FUNCTION usp_gettaxpaymenttype(
    p_taxpaymenttypeid int DEFAULT NULL)
RETURNS TABLE (taxpaymenttypeid int, taxpaymenttypename varchar, ispayment boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.taxpaymenttypeid::int AS taxpaymenttypeid,
           t.taxpaymenttypename::varchar AS taxpaymenttypename,
           COALESCE(t.ispayment, false) AS ispayment
    FROM taxpaymenttype t
    WHERE (p_taxpaymenttypeid IS NULL OR t.taxpaymenttypeid = p_taxpaymenttypeid)
    ORDER BY t.taxpaymenttypeid
$$;

-- usp_GetTaxPreferredSavingsAccountType (get-lookup)
CREATE FUNCTION usp_gettaxpreferredsavingsaccounttype(
    p_taxpreferredsavingsaccounttypeid int DEFAULT NULL,
    p_countryid int DEFAULT NULL)
RETURNS TABLE (taxpreferredsavingsaccounttypeid int, taxpreferredsavingsaccounttypename varchar, isisa boolean, isother boolean, isresp boolean, istfsa boolean, countryid int)
LANGUAGE sql STABLE AS $$
    SELECT t.taxpreferredsavingsaccounttypeid::int AS taxpreferredsavingsaccounttypeid,
           t.taxpreferredsavingsaccounttypename::varchar AS taxpreferredsavingsaccounttypename,
           COALESCE(t.isisa, false) AS isisa,
           COALESCE(t.isother, false) AS isother,
           COALESCE(t.isresp, false) AS isresp,
           COALESCE(t.istfsa, false) AS istfsa,
           t.countryid::int AS countryid
    FROM taxpreferredsavingsaccounttype t
    WHERE (p_taxpreferredsavingsaccounttypeid IS NULL OR t.taxpreferredsavingsaccounttypeid = p_taxpreferredsavingsaccounttypeid)
      AND (p_countryid IS NULL OR t.countryid = p_countryid)
    ORDER BY t.taxpreferredsavingsaccounttypeid
$$;

-- usp_GetTaxRelationship (get-lookup)
CREATE FUNCTION usp_gettaxrelationship(
    p_taxrelationshipid int DEFAULT NULL,
    p_isnotspouse boolean DEFAULT NULL)
RETURNS TABLE (taxrelationshipid int, taxrelationshipname varchar, isother boolean, isnotspouse boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.taxrelationshipid::int AS taxrelationshipid,
           t.taxrelationshipname::varchar AS taxrelationshipname,
           COALESCE(t.isother, false) AS isother,
           COALESCE(t.isnotspouse, false) AS isnotspouse
    FROM taxrelationship t
    WHERE (p_taxrelationshipid IS NULL OR t.taxrelationshipid = p_taxrelationshipid)
      AND (p_isnotspouse IS NOT TRUE OR t.isnotspouse)
    ORDER BY t.taxrelationshipid
$$;

-- usp_GetTaxReturnStatus (get-lookup)
CREATE FUNCTION usp_gettaxreturnstatus()
RETURNS TABLE (taxreturnstatusid int, taxreturnstatusname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.taxreturnstatusid::int AS taxreturnstatusid,
           t.taxreturnstatusname::varchar AS taxreturnstatusname
    FROM taxreturnstatus t
    ORDER BY t.taxreturnstatusid
$$;

-- usp_GetTaxReturnType (get-lookup)
CREATE FUNCTION usp_gettaxreturntype()
RETURNS TABLE (taxreturntypeid int, taxreturntypename varchar, ismaster boolean, isnotmaster boolean, taxreturntypefullname varchar, versionno int)
LANGUAGE sql STABLE AS $$
    SELECT t.taxreturntypeid::int AS taxreturntypeid,
           t.taxreturntypename::varchar AS taxreturntypename,
           COALESCE(t.ismaster, false) AS ismaster,
           COALESCE(t.isnotmaster, false) AS isnotmaster,
           (concat_ws(' - ', t.taxreturntypename, CASE WHEN t.ismaster THEN 'Master' END))::varchar AS taxreturntypefullname,
           t.versionno::int AS versionno
    FROM taxreturntype t
    ORDER BY t.taxreturntypeid
$$;

-- usp_GetTaxReturnTypeIncomeType (get-lookup)
CREATE FUNCTION usp_gettaxreturntypeincometype(
    p_isactive boolean DEFAULT NULL,
    p_taxreturntypeid int DEFAULT NULL)
RETURNS TABLE (incometypeid int, isactive boolean, taxreturntypeid int, taxreturntypeincometypeid int, incometypename varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.incometypeid::int AS incometypeid,
           COALESCE(t.isactive, false) AS isactive,
           t.taxreturntypeid::int AS taxreturntypeid,
           t.taxreturntypeincometypeid::int AS taxreturntypeincometypeid,
           j1.incometypename::varchar AS incometypename
    FROM taxreturntypeincometype t
    LEFT JOIN incometype j1 ON j1.incometypeid = t.incometypeid
    WHERE (p_isactive IS NOT TRUE OR t.isactive)
      AND (p_taxreturntypeid IS NULL OR t.taxreturntypeid = p_taxreturntypeid)
    ORDER BY t.taxreturntypeincometypeid
$$;

-- usp_GetTaxType (get-lookup)
CREATE FUNCTION usp_gettaxtype(
    p_taxtypeid int DEFAULT NULL)
RETURNS TABLE (taxtypeid int, taxtypename varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.taxtypeid::int AS taxtypeid,
           t.taxtypename::varchar AS taxtypename
    FROM taxtype t
    WHERE (p_taxtypeid IS NULL OR t.taxtypeid = p_taxtypeid)
    ORDER BY t.taxtypeid
$$;

-- usp_GetTeamLeaveType (get-lookup)
CREATE FUNCTION usp_getteamleavetype()
RETURNS TABLE (leavetypeid int, leavetypename varchar, ispublicholiday boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.teamleavetypeid::int AS leavetypeid,
           t.teamleavetypename::varchar AS leavetypename,
           COALESCE(t.ispublicholiday, false) AS ispublicholiday
    FROM teamleavetype t
    ORDER BY t.teamleavetypeid
$$;

-- usp_GetTemplate (get-entity)
CREATE FUNCTION usp_gettemplate(
    p_templateid int DEFAULT NULL)
RETURNS TABLE (templatefullname varchar, templateid int)
LANGUAGE sql STABLE AS $$
    SELECT t.templatefullname::varchar AS templatefullname,
           t.templateid::int AS templateid
    FROM template t
    WHERE (p_templateid IS NULL OR t.templateid = p_templateid)
    ORDER BY t.templateid
$$;

-- usp_GetTemplateFile (get-entity)
CREATE FUNCTION usp_gettemplatefile(
    p_templatefileid int DEFAULT NULL)
RETURNS TABLE (filename varchar, filerefid int, lastupdatedtext varchar, templatedesc varchar, templatefileid int, templatename varchar, addedtext varchar, filereffullname varchar)
LANGUAGE sql STABLE AS $$
    SELECT j1.filename::varchar AS filename,
           t.filerefid::int AS filerefid,
           (to_char(COALESCE(t.updateddatetime, t.addeddatetime), 'DD/MM/YYYY HH24:MI') || COALESCE(' by ' || (SELECT u.displayname FROM dbuser u WHERE u.dbuserid = COALESCE(t.updatedbyuid, t.addedbyuid)), ''))::varchar AS lastupdatedtext,
           t.templatedesc::varchar AS templatedesc,
           t.templatefileid::int AS templatefileid,
           t.templatename::varchar AS templatename,
           (to_char(t.addeddatetime, 'DD/MM/YYYY HH24:MI') || COALESCE(' by ' || (SELECT u.displayname FROM dbuser u WHERE u.dbuserid = t.addedbyuid), ''))::varchar AS addedtext,
           j1.filereffullname::varchar AS filereffullname
    FROM templatefile t
    LEFT JOIN fileref j1 ON j1.filerefid = t.filerefid
    WHERE (p_templatefileid IS NULL OR t.templatefileid = p_templatefileid)
    ORDER BY t.templatefileid
$$;

-- usp_GetTimesheetSubType (get-lookup)
CREATE FUNCTION usp_gettimesheetsubtype(
    p_timesheetsubtypeid int DEFAULT NULL)
RETURNS TABLE (timesheetsubtypeid int, timesheetsubtypename varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.timesheetsubtypeid::int AS timesheetsubtypeid,
           t.timesheetsubtypename::varchar AS timesheetsubtypename
    FROM timesheetsubtype t
    WHERE (p_timesheetsubtypeid IS NULL OR t.timesheetsubtypeid = p_timesheetsubtypeid)
    ORDER BY t.timesheetsubtypeid
$$;

-- usp_GetTimesheetType (get-lookup)
CREATE FUNCTION usp_gettimesheettype(
    p_timesheettypeid int DEFAULT NULL)
RETURNS TABLE (isinternal boolean, isproject boolean, timesheettypeid int, timesheettypename varchar)
LANGUAGE sql STABLE AS $$
    SELECT COALESCE(t.isinternal, false) AS isinternal,
           COALESCE(t.isproject, false) AS isproject,
           t.timesheettypeid::int AS timesheettypeid,
           t.timesheettypename::varchar AS timesheettypename
    FROM timesheettype t
    WHERE (p_timesheettypeid IS NULL OR t.timesheettypeid = p_timesheettypeid)
    ORDER BY t.timesheettypeid
$$;

-- usp_GetTimeZone (get-lookup)
CREATE FUNCTION usp_gettimezone()
RETURNS TABLE (timezoneid int, timezonename varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.timezoneid::int AS timezoneid,
           t.timezonename::varchar AS timezonename
    FROM timezone t
    ORDER BY t.timezoneid
$$;

-- usp_GetTSJType (get-lookup)
CREATE FUNCTION usp_gettsjtype(
    p_tsjtypeid int DEFAULT NULL)
RETURNS TABLE (tsjtypeid int, tsjtypename varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.tsjtypeid::int AS tsjtypeid,
           t.tsjtypename::varchar AS tsjtypename
    FROM tsjtype t
    WHERE (p_tsjtypeid IS NULL OR t.tsjtypeid = p_tsjtypeid)
    ORDER BY t.tsjtypeid
$$;

-- usp_GetTSJType_Usage (get-special)
CREATE FUNCTION usp_gettsjtype_usage(
    p_taxreturnid int DEFAULT NULL,
    p_isnottaxpayer boolean DEFAULT NULL)
RETURNS TABLE (taxreturnid int, isnottaxpayer boolean, clientid int)
LANGUAGE plpgsql STABLE AS $$
DECLARE
    v_table record;
BEGIN
    -- the tax return's items held for someone other than the taxpayer (spouse or joint): every table
    -- with a tax return and a TSJ type is asked, one row an item
    FOR v_table IN SELECT c.table_name FROM information_schema.columns c
                   JOIN information_schema.columns r ON r.table_schema = c.table_schema AND r.table_name = c.table_name AND r.column_name = 'taxreturnid'
                   WHERE c.table_schema = current_schema() AND c.column_name = 'tsjtypeid' LOOP
        RETURN QUERY EXECUTE format('SELECT x.taxreturnid::int, (x.tsjtypeid IS DISTINCT FROM 1), r.clientid::int FROM %I x JOIN taxreturn r ON r.taxreturnid = x.taxreturnid
            WHERE x.taxreturnid = $1 AND ($2 IS NOT TRUE OR x.tsjtypeid IS DISTINCT FROM 1)', v_table.table_name)
            USING p_taxreturnid, p_isnottaxpayer;
    END LOOP;
END $$;

-- usp_GetUserGroup (get-lookup)
CREATE FUNCTION usp_getusergroup(
    p_usergroupid int DEFAULT NULL)
RETURNS TABLE (usergroupid int, usergroupname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.usergroupid::int AS usergroupid,
           t.usergroupname::varchar AS usergroupname
    FROM usergroup t
    WHERE (p_usergroupid IS NULL OR t.usergroupid = p_usergroupid)
    ORDER BY t.usergroupid
$$;

-- usp_GetUSState (get-lookup)
CREATE FUNCTION usp_getusstate(
    p_usstateid int DEFAULT NULL,
    p_hasstatefiling boolean DEFAULT NULL)
RETURNS TABLE (usstateid int, usstatename varchar, usstatecode varchar, hasstatefiling boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.usstateid::int AS usstateid,
           t.usstatename::varchar AS usstatename,
           t.usstatecode::varchar AS usstatecode,
           COALESCE(t.hasstatefiling, false) AS hasstatefiling
    FROM usstate t
    WHERE (p_usstateid IS NULL OR t.usstateid = p_usstateid)
      AND (p_hasstatefiling IS NOT TRUE OR t.hasstatefiling)
    ORDER BY t.usstateid
$$;

-- usp_GetVisaType (get-lookup)
CREATE FUNCTION usp_getvisatype(
    p_visatypeid int DEFAULT NULL)
RETURNS TABLE (isother boolean, visatypeid int, visatypename varchar)
LANGUAGE sql STABLE AS $$
    SELECT COALESCE(t.isother, false) AS isother,
           t.visatypeid::int AS visatypeid,
           t.visatypename::varchar AS visatypename
    FROM visatype t
    WHERE (p_visatypeid IS NULL OR t.visatypeid = p_visatypeid)
    ORDER BY t.visatypeid
$$;

-- usp_GetWinScreen (get-entity)
CREATE FUNCTION usp_getwinscreen(
    p_questionid int DEFAULT NULL)
RETURNS TABLE (caption varchar, questionid int, screenname varchar, sortorder int, winscreenid int)
LANGUAGE sql STABLE AS $$
    SELECT t.caption::varchar AS caption,
           t.questionid::int AS questionid,
           t.screenname::varchar AS screenname,
           t.sortorder::int AS sortorder,
           t.winscreenid::int AS winscreenid
    FROM winscreen t
    WHERE (p_questionid IS NULL OR t.questionid = p_questionid)
    ORDER BY t.winscreenid
$$;

-- usp_GetWorkflowStatus (get-lookup)
CREATE FUNCTION usp_getworkflowstatus(
    p_workflowstatusid int DEFAULT NULL,
    p_isactive boolean DEFAULT NULL)
RETURNS TABLE (iscomplete boolean, isinhouse boolean, workflowstatusid int, workflowstatusname varchar, sortorder int, workflowactionstatuscount int, isinitial boolean, trafficlightid int, isactive boolean, workflowactionassigntostatuscount int, isworkable boolean)
LANGUAGE sql STABLE AS $$
    SELECT COALESCE(t.iscomplete, false) AS iscomplete,
           COALESCE(t.isinhouse, false) AS isinhouse,
           t.workflowstatusid::int AS workflowstatusid,
           t.workflowstatusname::varchar AS workflowstatusname,
           t.sortorder::int AS sortorder,
           (SELECT count(*) FROM workflowaction a WHERE a.workflowstatusid = t.workflowstatusid)::int AS workflowactionstatuscount,
           COALESCE(t.isinitial, false) AS isinitial,
           (CASE WHEN NOT t.isactive THEN 7 WHEN t.iscomplete THEN 4 ELSE 1 END)::int AS trafficlightid,
           COALESCE(t.isactive, false) AS isactive,
           (SELECT count(*) FROM workflowaction a WHERE a.assigntoworkflowstatusid = t.workflowstatusid)::int AS workflowactionassigntostatuscount,
           COALESCE(t.isworkable, false) AS isworkable
    FROM workflowstatus t
    WHERE (p_workflowstatusid IS NULL OR t.workflowstatusid = p_workflowstatusid)
      AND (p_isactive IS NOT TRUE OR t.isactive)
    ORDER BY t.workflowstatusid
$$;

-- usp_GetWorkflowType (get-lookup)
CREATE FUNCTION usp_getworkflowtype(
    p_workflowtypeid int DEFAULT NULL,
    p_workflowtypename varchar DEFAULT NULL)
RETURNS TABLE (workflowtypeid int, workflowtypename varchar, webbuttonbackcolorhex varchar, webbuttonforecolorhex varchar, webheaderbackcolorhex varchar, webheaderforecolorhex varchar, weblogo varchar, weblogosmall varchar, companyname varchar, webicon varchar, webappleicon varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.workflowtypeid::int AS workflowtypeid,
           t.workflowtypename::varchar AS workflowtypename,
           t.webbuttonbackcolorhex::varchar AS webbuttonbackcolorhex,
           t.webbuttonforecolorhex::varchar AS webbuttonforecolorhex,
           t.webheaderbackcolorhex::varchar AS webheaderbackcolorhex,
           t.webheaderforecolorhex::varchar AS webheaderforecolorhex,
           t.weblogo::varchar AS weblogo,
           t.weblogosmall::varchar AS weblogosmall,
           t.companyname::varchar AS companyname,
           t.webicon::varchar AS webicon,
           t.webappleicon::varchar AS webappleicon
    FROM workflowtype t
    WHERE (p_workflowtypeid IS NULL OR t.workflowtypeid = p_workflowtypeid)
      AND (p_workflowtypename IS NULL OR t.workflowtypename = p_workflowtypename)
    ORDER BY t.workflowtypeid
$$;

-- usp_GetWorkPattern (get-lookup)
CREATE FUNCTION usp_getworkpattern()
RETURNS TABLE (workpatternid int, workpatternname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.workpatternid::int AS workpatternid,
           t.workpatternname::varchar AS workpatternname
    FROM workpattern t
    ORDER BY t.workpatternid
$$;

-- usp_GetYNAnswer (get-lookup)
CREATE FUNCTION usp_getynanswer(
    p_isyes boolean DEFAULT NULL,
    p_ynanswerid int DEFAULT NULL,
    p_isnotunsure boolean DEFAULT NULL)
RETURNS TABLE (isno boolean, isyes boolean, ynanswerid int, ynanswername varchar, isnotunsure boolean, isnotyes boolean)
LANGUAGE sql STABLE AS $$
    SELECT COALESCE(t.isno, false) AS isno,
           COALESCE(t.isyes, false) AS isyes,
           t.ynanswerid::int AS ynanswerid,
           t.ynanswername::varchar AS ynanswername,
           COALESCE(t.isnotunsure, false) AS isnotunsure,
           COALESCE(t.isnotyes, false) AS isnotyes
    FROM ynanswer t
    WHERE (p_ynanswerid IS NULL OR t.ynanswerid = p_ynanswerid)
      AND (p_isyes IS NOT TRUE OR t.isyes)
      AND (p_isnotunsure IS NOT TRUE OR t.isnotunsure)
    ORDER BY t.ynanswerid
$$;

-- usp_SaveAddress (save)
CREATE FUNCTION usp_saveaddress(
    p_addressid int DEFAULT NULL,
    p_town varchar DEFAULT NULL,
    p_county varchar DEFAULT NULL,
    p_usstateid int DEFAULT NULL,
    p_postcode varchar DEFAULT NULL,
    p_countryid int DEFAULT NULL,
    p_webuid int DEFAULT NULL,
    p_apartmentno varchar DEFAULT NULL,
    p_streetaddress varchar DEFAULT NULL)
RETURNS TABLE (addressid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_addressid IS NULL THEN
        INSERT INTO address (town, county, usstateid, postcode, countryid, apartmentno, streetaddress, addedbyuid)
        VALUES (p_town, p_county, p_usstateid, p_postcode, p_countryid, p_apartmentno, p_streetaddress, p_webuid)
        RETURNING address.addressid INTO p_addressid;
    ELSE
        UPDATE address SET town = p_town,
            county = p_county,
            usstateid = p_usstateid,
            postcode = p_postcode,
            countryid = p_countryid,
            apartmentno = p_apartmentno,
            streetaddress = p_streetaddress,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE address.addressid = p_addressid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Address';
        END IF;
    END IF;
    RETURN QUERY SELECT p_addressid;
END $$;

-- usp_SaveChangeLog (save)
CREATE FUNCTION usp_savechangelog(
    p_changelogid int DEFAULT NULL,
    p_changelogtypeid int DEFAULT NULL,
    p_changetext varchar DEFAULT NULL,
    p_itemid int DEFAULT NULL,
    p_itemname varchar DEFAULT NULL,
    p_parentitemid int DEFAULT NULL,
    p_parentitemname varchar DEFAULT NULL,
    p_procrootid int DEFAULT NULL,
    p_webuid int DEFAULT NULL,
    p_filerefid int DEFAULT NULL)
RETURNS TABLE (changelogid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_changelogid IS NULL THEN
        INSERT INTO changelog (changelogtypeid, changetext, itemid, itemname, parentitemid, parentitemname, procrootid, filerefid, addedbyuid)
        VALUES (p_changelogtypeid, p_changetext, p_itemid, p_itemname, p_parentitemid, p_parentitemname, p_procrootid, p_filerefid, p_webuid)
        RETURNING changelog.changelogid INTO p_changelogid;
    ELSE
        UPDATE changelog SET changelogtypeid = p_changelogtypeid,
            changetext = p_changetext,
            itemid = p_itemid,
            itemname = p_itemname,
            parentitemid = p_parentitemid,
            parentitemname = p_parentitemname,
            procrootid = p_procrootid,
            filerefid = p_filerefid,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE changelog.changelogid = p_changelogid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Change Log';
        END IF;
    END IF;
    RETURN QUERY SELECT p_changelogid;
END $$;

-- usp_SaveClient (save)
CREATE FUNCTION usp_saveclient(
    p_adminuid int DEFAULT NULL,
    p_affiliationid int DEFAULT NULL,
    p_clientid int DEFAULT NULL,
    p_clientref varchar DEFAULT NULL,
    p_currentcountryid int DEFAULT NULL,
    p_firstname varchar DEFAULT NULL,
    p_isactive boolean DEFAULT NULL,
    p_lastname varchar DEFAULT NULL,
    p_middlename varchar DEFAULT NULL,
    p_officeid int DEFAULT NULL,
    p_phoneno varchar DEFAULT NULL,
    p_salespersonuid int DEFAULT NULL,
    p_taxcontactuid int DEFAULT NULL,
    p_hasuser boolean DEFAULT NULL,
    p_webuid int DEFAULT NULL,
    p_phonecodecountryid int DEFAULT NULL,
    p_hastaxreturnreminder boolean DEFAULT NULL,
    p_compositeemailaddress varchar DEFAULT NULL,
    p_compositesocialsecurityno varchar DEFAULT NULL,
    p_hastwofactor boolean DEFAULT NULL)
RETURNS TABLE (clientid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_clientid IS NULL THEN
        INSERT INTO client (adminuid, affiliationid, clientref, currentcountryid, firstname, isactive, lastname, middlename, officeid, phoneno, salespersonuid, taxcontactuid, hasuser, phonecodecountryid, hastaxreturnreminder, compositeemailaddress, compositesocialsecurityno, hastwofactor, addedbyuid)
        VALUES (p_adminuid, p_affiliationid, p_clientref, p_currentcountryid, p_firstname, COALESCE(p_isactive, false), p_lastname, p_middlename, p_officeid, p_phoneno, p_salespersonuid, p_taxcontactuid, COALESCE(p_hasuser, false), p_phonecodecountryid, COALESCE(p_hastaxreturnreminder, false), p_compositeemailaddress, p_compositesocialsecurityno, COALESCE(p_hastwofactor, false), p_webuid)
        RETURNING client.clientid INTO p_clientid;
    ELSE
        UPDATE client SET adminuid = p_adminuid,
            affiliationid = p_affiliationid,
            clientref = p_clientref,
            currentcountryid = p_currentcountryid,
            firstname = p_firstname,
            isactive = COALESCE(p_isactive, false),
            lastname = p_lastname,
            middlename = p_middlename,
            officeid = p_officeid,
            phoneno = p_phoneno,
            salespersonuid = p_salespersonuid,
            taxcontactuid = p_taxcontactuid,
            hasuser = COALESCE(p_hasuser, false),
            phonecodecountryid = p_phonecodecountryid,
            hastaxreturnreminder = COALESCE(p_hastaxreturnreminder, false),
            compositeemailaddress = p_compositeemailaddress,
            compositesocialsecurityno = p_compositesocialsecurityno,
            hastwofactor = COALESCE(p_hastwofactor, false),
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE client.clientid = p_clientid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Client';
        END IF;
    END IF;
    RETURN QUERY SELECT p_clientid;
END $$;

-- usp_SaveClient_WebSignUp (save-variant)
CREATE FUNCTION usp_saveclient_websignup(
    p_clientid int DEFAULT NULL,
    p_emailaddress varchar DEFAULT NULL,
    p_firstname varchar DEFAULT NULL,
    p_lastname varchar DEFAULT NULL,
    p_middlename varchar DEFAULT NULL,
    p_phoneno varchar DEFAULT NULL,
    p_socialsecurityno varchar DEFAULT NULL,
    p_userpassword varchar DEFAULT NULL,
    p_phonecodecountryid int DEFAULT NULL,
    p_webuid int DEFAULT NULL,
    p_workflowtypeid int DEFAULT NULL)
RETURNS TABLE (clientid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_clientid IS NULL THEN
        INSERT INTO client (emailaddress, firstname, lastname, middlename, phoneno, socialsecurityno, userpassword, phonecodecountryid, workflowtypeid, addedbyuid)
        VALUES (p_emailaddress, p_firstname, p_lastname, p_middlename, p_phoneno, p_socialsecurityno, p_userpassword, p_phonecodecountryid, p_workflowtypeid, p_webuid)
        RETURNING client.clientid INTO p_clientid;
    ELSE
        UPDATE client SET emailaddress = p_emailaddress,
            firstname = p_firstname,
            lastname = p_lastname,
            middlename = p_middlename,
            phoneno = p_phoneno,
            socialsecurityno = p_socialsecurityno,
            userpassword = p_userpassword,
            phonecodecountryid = p_phonecodecountryid,
            workflowtypeid = p_workflowtypeid,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE client.clientid = p_clientid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Client';
        END IF;
    END IF;
    RETURN QUERY SELECT p_clientid;
END $$;

-- usp_SaveClientExtensionType (save)
CREATE FUNCTION usp_saveclientextensiontype(
    p_clientextensiontypeid int DEFAULT NULL,
    p_extensiondate date DEFAULT NULL,
    p_extensionstatusid int DEFAULT NULL,
    p_extensiontypeid int DEFAULT NULL,
    p_taxyear int DEFAULT NULL,
    p_clientid int DEFAULT NULL)
RETURNS TABLE (clientextensiontypeid int)
LANGUAGE plpgsql AS $$
BEGIN
    -- the extension is for its type's tax authority, and filed when its status says so (the lists
    -- filter and colour by both)
    IF p_clientextensiontypeid IS NULL THEN
        INSERT INTO clientextensiontype (extensiondate, extensionstatusid, extensiontypeid, taxyear, clientid, taxauthorityid, isfiled, addedbyuid)
        VALUES (p_extensiondate, p_extensionstatusid, p_extensiontypeid, p_taxyear, p_clientid,
            (SELECT x.taxauthorityid FROM extensiontype x WHERE x.extensiontypeid = p_extensiontypeid),
            COALESCE((SELECT x.isfiled FROM extensionstatus x WHERE x.extensionstatusid = p_extensionstatusid), false), NULL)
        RETURNING clientextensiontype.clientextensiontypeid INTO p_clientextensiontypeid;
    ELSE
        UPDATE clientextensiontype SET extensiondate = p_extensiondate,
            extensionstatusid = p_extensionstatusid,
            extensiontypeid = p_extensiontypeid,
            taxyear = p_taxyear,
            clientid = p_clientid,
            taxauthorityid = (SELECT x.taxauthorityid FROM extensiontype x WHERE x.extensiontypeid = p_extensiontypeid),
            isfiled = COALESCE((SELECT x.isfiled FROM extensionstatus x WHERE x.extensionstatusid = p_extensionstatusid), false),
            updatedbyuid = NULL,
            updateddatetime = localtimestamp
        WHERE clientextensiontype.clientextensiontypeid = p_clientextensiontypeid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Client Extension Type';
        END IF;
    END IF;
    RETURN QUERY SELECT p_clientextensiontypeid;
END $$;

-- usp_SaveClientPrice (save)
CREATE FUNCTION usp_saveclientprice(
    p_clientpriceid int DEFAULT NULL,
    p_engagementletterid int DEFAULT NULL,
    p_projecttypeid int DEFAULT NULL,
    p_projectcomplexityid int DEFAULT NULL,
    p_taxyearfrom int DEFAULT NULL,
    p_taxyearto int DEFAULT NULL,
    p_formqty int DEFAULT NULL,
    p_clientprice numeric DEFAULT NULL,
    p_standardprice numeric DEFAULT NULL)
RETURNS TABLE (clientpriceid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_clientpriceid IS NULL THEN
        INSERT INTO clientprice (engagementletterid, projecttypeid, projectcomplexityid, taxyearfrom, taxyearto, formqty, clientprice, standardprice, addedbyuid)
        VALUES (p_engagementletterid, p_projecttypeid, p_projectcomplexityid, p_taxyearfrom, p_taxyearto, p_formqty, p_clientprice, p_standardprice, NULL)
        RETURNING clientprice.clientpriceid INTO p_clientpriceid;
    ELSE
        UPDATE clientprice SET engagementletterid = p_engagementletterid,
            projecttypeid = p_projecttypeid,
            projectcomplexityid = p_projectcomplexityid,
            taxyearfrom = p_taxyearfrom,
            taxyearto = p_taxyearto,
            formqty = p_formqty,
            clientprice = p_clientprice,
            standardprice = p_standardprice,
            updatedbyuid = NULL,
            updateddatetime = localtimestamp
        WHERE clientprice.clientpriceid = p_clientpriceid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Client Price';
        END IF;
    END IF;
    -- a fee is its letter's client's, for its engagement year, in its currency (the lists read them from the fee)
    UPDATE clientprice cp SET calendaryear = e.calendaryear, clientid = e.clientid, currencyid = e.currencyid
    FROM engagementletter e WHERE e.engagementletterid = cp.engagementletterid AND cp.clientpriceid = p_clientpriceid;
    RETURN QUERY SELECT p_clientpriceid;
END $$;

-- usp_SaveDBFragmentField (save)
CREATE FUNCTION usp_savedbfragmentfield(
    p_businesslogictext varchar DEFAULT NULL,
    p_fragmentfieldid int DEFAULT NULL,
    p_iscomplete boolean DEFAULT NULL,
    p_screencontrolid int DEFAULT NULL,
    p_sortorder int DEFAULT NULL)
RETURNS TABLE (fragmentfieldid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_fragmentfieldid IS NULL THEN
        INSERT INTO dbfragmentfield (businesslogictext, iscomplete, screencontrolid, sortorder, addedbyuid)
        VALUES (p_businesslogictext, COALESCE(p_iscomplete, false), p_screencontrolid, p_sortorder, NULL)
        RETURNING dbfragmentfield.fragmentfieldid INTO p_fragmentfieldid;
    ELSE
        UPDATE dbfragmentfield SET businesslogictext = p_businesslogictext,
            iscomplete = COALESCE(p_iscomplete, false),
            screencontrolid = p_screencontrolid,
            sortorder = p_sortorder,
            updatedbyuid = NULL,
            updateddatetime = localtimestamp
        WHERE dbfragmentfield.fragmentfieldid = p_fragmentfieldid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'DBFragment Field';
        END IF;
    END IF;
    RETURN QUERY SELECT p_fragmentfieldid;
END $$;

-- usp_SaveExtensionType (save)
CREATE FUNCTION usp_saveextensiontype(
    p_extensiondueday int DEFAULT NULL,
    p_extensionduemonthid int DEFAULT NULL,
    p_extensiontypeid int DEFAULT NULL,
    p_extensiontypename varchar DEFAULT NULL,
    p_isactive boolean DEFAULT NULL,
    p_taxauthorityid int DEFAULT NULL,
    p_extensiondueyearoffset int DEFAULT NULL)
RETURNS TABLE (extensiontypeid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF COALESCE(trim(p_extensiontypename), '') = '' THEN
        RAISE EXCEPTION '* The Extension Type name is required';
    END IF;
    IF EXISTS (SELECT FROM extensiontype x WHERE lower(x.extensiontypename) = lower(trim(p_extensiontypename))
               AND x.extensiontypeid IS DISTINCT FROM p_extensiontypeid) THEN
        RAISE EXCEPTION '* A Extension Type named ''%'' already exists', trim(p_extensiontypename);
    END IF;
    IF p_extensiontypeid IS NULL THEN
        INSERT INTO extensiontype (extensiondueday, extensionduemonthid, extensiontypename, isactive, taxauthorityid, extensiondueyearoffset, addedbyuid)
        VALUES (p_extensiondueday, p_extensionduemonthid, p_extensiontypename, COALESCE(p_isactive, false), p_taxauthorityid, p_extensiondueyearoffset, NULL)
        RETURNING extensiontype.extensiontypeid INTO p_extensiontypeid;
    ELSE
        UPDATE extensiontype SET extensiondueday = p_extensiondueday,
            extensionduemonthid = p_extensionduemonthid,
            extensiontypename = p_extensiontypename,
            isactive = COALESCE(p_isactive, false),
            taxauthorityid = p_taxauthorityid,
            extensiondueyearoffset = p_extensiondueyearoffset,
            updatedbyuid = NULL,
            updateddatetime = localtimestamp
        WHERE extensiontype.extensiontypeid = p_extensiontypeid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Extension Type';
        END IF;
    END IF;
    RETURN QUERY SELECT p_extensiontypeid;
END $$;

-- usp_SaveHelpText (save)
CREATE FUNCTION usp_savehelptext(
    p_captionid int DEFAULT NULL,
    p_filerefid int DEFAULT NULL,
    p_helptext varchar DEFAULT NULL,
    p_helptextid int DEFAULT NULL,
    p_isactive boolean DEFAULT NULL,
    p_videourl varchar DEFAULT NULL)
RETURNS TABLE (helptextid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_helptextid IS NULL THEN
        INSERT INTO helptext (captionid, filerefid, helptext, isactive, videourl, addedbyuid)
        VALUES (p_captionid, p_filerefid, p_helptext, COALESCE(p_isactive, false), p_videourl, NULL)
        RETURNING helptext.helptextid INTO p_helptextid;
    ELSE
        UPDATE helptext SET captionid = p_captionid,
            filerefid = p_filerefid,
            helptext = p_helptext,
            isactive = COALESCE(p_isactive, false),
            videourl = p_videourl,
            updatedbyuid = NULL,
            updateddatetime = localtimestamp
        WHERE helptext.helptextid = p_helptextid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Help Text';
        END IF;
    END IF;
    RETURN QUERY SELECT p_helptextid;
END $$;

-- usp_SaveQuestionScreen (save)
CREATE FUNCTION usp_savequestionscreen(
    p_ismenuitem boolean DEFAULT NULL,
    p_questionscreenid int DEFAULT NULL,
    p_screenname varchar DEFAULT NULL,
    p_sortorder int DEFAULT NULL,
    p_winscreenid int DEFAULT NULL,
    p_caption varchar DEFAULT NULL,
    p_iseditor boolean DEFAULT NULL)
RETURNS TABLE (questionscreenid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_questionscreenid IS NULL THEN
        -- A web screen's question set follows from its win screen.
        INSERT INTO questionscreen (ismenuitem, screenname, sortorder, winscreenid, caption, iseditor, addedbyuid, questionid)
        VALUES (COALESCE(p_ismenuitem, false), p_screenname, p_sortorder, p_winscreenid, p_caption, COALESCE(p_iseditor, false), NULL,
            (SELECT w.questionid FROM winscreen w WHERE w.winscreenid = p_winscreenid))
        RETURNING questionscreen.questionscreenid INTO p_questionscreenid;
    ELSE
        UPDATE questionscreen SET ismenuitem = COALESCE(p_ismenuitem, false),
            screenname = p_screenname,
            sortorder = p_sortorder,
            winscreenid = p_winscreenid,
            questionid = (SELECT w.questionid FROM winscreen w WHERE w.winscreenid = p_winscreenid),
            caption = p_caption,
            iseditor = COALESCE(p_iseditor, false),
            updatedbyuid = NULL,
            updateddatetime = localtimestamp
        WHERE questionscreen.questionscreenid = p_questionscreenid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Question Screen';
        END IF;
    END IF;
    RETURN QUERY SELECT p_questionscreenid;
END $$;

-- usp_SaveTemplateFile (save)
CREATE FUNCTION usp_savetemplatefile(
    p_filerefid int DEFAULT NULL,
    p_templatedesc varchar DEFAULT NULL,
    p_templatefileid int DEFAULT NULL,
    p_templatename varchar DEFAULT NULL)
RETURNS TABLE (templatefileid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_templatefileid IS NULL THEN
        INSERT INTO templatefile (filerefid, templatedesc, templatename, addedbyuid)
        VALUES (p_filerefid, p_templatedesc, p_templatename, NULL)
        RETURNING templatefile.templatefileid INTO p_templatefileid;
    ELSE
        UPDATE templatefile SET filerefid = p_filerefid,
            templatedesc = p_templatedesc,
            templatename = p_templatename,
            updatedbyuid = NULL,
            updateddatetime = localtimestamp
        WHERE templatefile.templatefileid = p_templatefileid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Template File';
        END IF;
    END IF;
    RETURN QUERY SELECT p_templatefileid;
END $$;

-- usp_SaveWinScreen (save)
CREATE FUNCTION usp_savewinscreen(
    p_caption varchar DEFAULT NULL,
    p_questionid int DEFAULT NULL,
    p_screenname varchar DEFAULT NULL,
    p_sortorder int DEFAULT NULL,
    p_winscreenid int DEFAULT NULL)
RETURNS TABLE (winscreenid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_winscreenid IS NULL THEN
        INSERT INTO winscreen (caption, questionid, screenname, sortorder, addedbyuid)
        VALUES (p_caption, p_questionid, p_screenname, p_sortorder, NULL)
        RETURNING winscreen.winscreenid INTO p_winscreenid;
    ELSE
        UPDATE winscreen SET caption = p_caption,
            questionid = p_questionid,
            screenname = p_screenname,
            sortorder = p_sortorder,
            updatedbyuid = NULL,
            updateddatetime = localtimestamp
        WHERE winscreen.winscreenid = p_winscreenid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Win Screen';
        END IF;
    END IF;
    RETURN QUERY SELECT p_winscreenid;
END $$;
