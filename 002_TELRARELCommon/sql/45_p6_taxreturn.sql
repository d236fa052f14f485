-- Procedures of part P6-taxreturn: plain Gets (a select with the filters as parameters), Saves
-- (insert or update, handing the key back as the InputOutput column) and Deletes.

-- A section's state (QuestionStatus) on a tax return, read from the answers its editor saves: the
-- section's own Y/N answer column (<section>ynanswerid), or the columns named below where the
-- section keeps its answers under other names (FBAR asks nothing: its accounts, taxfbar, are its
-- answers; Home History, Property Expense and the Non-US self-employment expenses and vehicles:
-- the rows they list). Not Started while none is given, In Progress
-- while some are, Complete once all are.
CREATE FUNCTION telrarel_sectionstatusid(p_taxreturnid int, p_screenname varchar)
RETURNS int
LANGUAGE sql STABLE AS $$
    SELECT CASE WHEN count(*) FILTER (WHERE j.r ->> k.k IS NOT NULL) = 0 THEN 1
                WHEN count(*) FILTER (WHERE j.r ->> k.k IS NULL) = 0 THEN 3
                ELSE 2 END
    FROM (SELECT to_jsonb(t) || jsonb_build_object('taxfbarid', (SELECT min(f.taxfbarid) FROM taxfbar f WHERE f.taxreturnid = t.taxreturnid),
                 'hastaxhomehistory', NULLIF(EXISTS (SELECT FROM taxhomehistory h WHERE h.taxreturnid = t.taxreturnid), false),
                 'hastaxpropertyexpense', NULLIF(EXISTS (SELECT FROM taxpropertyexpense c WHERE c.taxreturnid = t.taxreturnid), false),
                 'hastaxselfemploymentexpense_nonus', NULLIF(EXISTS (SELECT FROM taxselfemploymentexpense c WHERE c.taxreturnid = t.taxreturnid AND c.currencyid IS NOT NULL), false),
                 'hastaxselfemploymentvehicle_nonus', NULLIF(EXISTS (SELECT FROM taxselfemploymentvehicle c WHERE c.taxreturnid = t.taxreturnid AND EXISTS (SELECT FROM taxselfemployment s WHERE s.taxselfemploymentid = c.taxselfemploymentid AND s.currencyid IS NOT NULL)), false)) AS r
          FROM taxreturn t WHERE t.taxreturnid = p_taxreturnid) j
    CROSS JOIN LATERAL unnest(CASE lower(substr(p_screenname, 11))
        WHEN 'start' THEN ARRAY['taxyear', 'countryid']
        WHEN 'client' THEN ARRAY['firstname', 'lastname', 'birthdate']
        WHEN 'nationality' THEN ARRAY['nationalitytypeid']
        WHEN 'bankaccount' THEN ARRAY['usbankynanswerid']
        WHEN 'residentialaddress' THEN ARRAY['residentialstreetaddress', 'residentialcountryid']
        WHEN 'maritalstatus' THEN ARRAY['maritalstatusid']
        WHEN 'nonusemploymentincome' THEN ARRAY['nonusemploymentynanswerid']
        WHEN 'usemploymentincome' THEN ARRAY['usemploymentynanswerid']
        WHEN 'dateleftus' THEN ARRAY['livedinusynanswerid']
        WHEN 'lasttaxfileyear' THEN ARRAY['lasttaxfileyeartypeid']
        WHEN 'gift' THEN ARRAY['receivedgiftynanswerid', 'receivedcorporategiftynanswerid', 'givengiftynanswerid']
        WHEN 'expenses' THEN ARRAY['usexpenseynanswerid', 'nonusexpenseynanswerid']
        WHEN 'nonustaxpaid' THEN ARRAY['nonustaxynanswerid']
        WHEN 'ustaxpaid' THEN ARRAY['ustaxynanswerid']
        WHEN 'propertyexpense' THEN ARRAY['hastaxpropertyexpense']
        WHEN 'propertyimprovement' THEN ARRAY['propertyincomeynanswerid']
        WHEN 'capitalgainpropertyimprovement' THEN ARRAY['capitalgainpropertyynanswerid']
        WHEN 'capitalgainpropertyrentalperiod' THEN ARRAY['capitalgainpropertyynanswerid']
        WHEN 'nonusselfemploymentexpense' THEN ARRAY['hastaxselfemploymentexpense_nonus']
        WHEN 'nonusselfemploymentvehicle' THEN ARRAY['hastaxselfemploymentvehicle_nonus']
        WHEN 'usselfemploymentexpense' THEN ARRAY['usselfemploymentynanswerid']
        WHEN 'usselfemploymentvehicle' THEN ARRAY['usselfemploymentynanswerid']
        WHEN 'uscharitycontribution' THEN ARRAY['usexpenseynanswerid']
        WHEN 'pficsale' THEN ARRAY['pficynanswerid']
        WHEN 'statefilingidentity' THEN ARRAY['identitytypeid']
        WHEN 'homehistory' THEN ARRAY['hastaxhomehistory']
        WHEN 'fbar' THEN ARRAY['taxfbarid']
        ELSE ARRAY[lower(substr(p_screenname, 11)) || 'ynanswerid'] END) AS k(k)
$$;

CREATE FUNCTION telrarel_questionstatusname(p_questionstatusid int)
RETURNS varchar
LANGUAGE sql IMMUTABLE AS $$
    SELECT (ARRAY['Not Started', 'In Progress', 'Complete', 'File Upload Req'])[p_questionstatusid]::varchar
$$;

-- The traffic light of a section's state: Red while not started, Amber in progress, Green complete.
CREATE FUNCTION telrarel_questionstatustrafficlightid(p_questionstatusid int)
RETURNS int
LANGUAGE sql IMMUTABLE AS $$
    SELECT (ARRAY[3, 2, 1, 2])[p_questionstatusid]
$$;

-- A tax return's traffic light by its status: Green complete, Grey cancelled, Red rejected, Blue
-- proforma pending, Amber while it is being worked on.
CREATE FUNCTION telrarel_taxreturntrafficlightid(p_taxreturnstatusid int)
RETURNS int
LANGUAGE sql IMMUTABLE AS $$
    SELECT CASE p_taxreturnstatusid WHEN 3 THEN 1 WHEN 2 THEN 7 WHEN 4 THEN 3 WHEN 9 THEN 4 ELSE 2 END
$$;

-- A TDO version's full name: its name and version number.
CREATE FUNCTION telrarel_taxreturntypefullname(p_taxreturntypeid int)
RETURNS varchar
LANGUAGE sql STABLE AS $$
    SELECT concat_ws(' ', tt.taxreturntypename, 'v' || tt.versionno)::varchar FROM taxreturntype tt WHERE tt.taxreturntypeid = p_taxreturntypeid
$$;

CREATE FUNCTION telrarel_ynanswername(p_ynanswerid int)
RETURNS varchar
LANGUAGE sql STABLE AS $$
    SELECT y.ynanswername::varchar FROM ynanswer y WHERE y.ynanswerid = p_ynanswerid
$$;

-- An office's name (the office table holds it once its admin screen saves it).
CREATE FUNCTION telrarel_officename(p_officeid int)
RETURNS varchar
LANGUAGE sql STABLE AS $$
    SELECT (to_jsonb(o) ->> 'officename')::varchar FROM office o WHERE o.officeid = p_officeid
$$;

CREATE FUNCTION telrarel_userdisplayname(p_dbuserid int)
RETURNS varchar
LANGUAGE sql STABLE AS $$
    SELECT u.displayname::varchar FROM dbuser u WHERE u.dbuserid = p_dbuserid
$$;

-- The sum of a column of one of a tax return's tax-entity lists (46_p7_tax_entities.sql, loaded
-- after this file, works out their US$ figures), as the section Gets total them.
CREATE FUNCTION telrarel_taxentitysum(p_list varchar, p_column varchar, p_taxreturnid int, p_tsjtypename varchar DEFAULT NULL, p_nottsjtypename varchar DEFAULT NULL)
RETURNS numeric
LANGUAGE plpgsql STABLE AS $$
DECLARE
    v numeric;
BEGIN
    EXECUTE format('SELECT sum(l.%I) FROM %I(p_taxreturnid => $1) l', p_column, p_list)
        || CASE WHEN p_tsjtypename IS NULL AND p_nottsjtypename IS NULL THEN ''
                ELSE ' WHERE ($2 IS NULL OR l.tsjtypename = $2) AND ($3 IS NULL OR l.tsjtypename IS DISTINCT FROM $3)' END
        INTO v USING p_taxreturnid, p_tsjtypename, p_nottsjtypename;
    RETURN v;
END $$;

-- The US$ sum of a tax return's expenses (taxexpense) of the given categories (Enums.ExpenseCategory:
-- 1 US, 2 Non US, 3 FEIE), of one expense type by name or of all; each row's US$ amount as its
-- editor's list shows it (taxentity_usd, in 46_p7_tax_entities.sql, loaded after this file).
CREATE FUNCTION telrarel_taxexpenseusdsum(p_taxreturnid int, p_expensecategoryids int[], p_expensetypename varchar DEFAULT NULL)
RETURNS numeric
LANGUAGE plpgsql STABLE AS $$
BEGIN
    RETURN (SELECT sum(taxentity_usd(e.expenseamt, e.currencyid, e.taxreturnid)) FROM taxexpense e
            LEFT JOIN expensetype x ON x.expensetypeid = e.expensetypeid
            WHERE e.taxreturnid = p_taxreturnid AND e.expensecategoryid = ANY (p_expensecategoryids)
              AND (p_expensetypename IS NULL OR x.expensetypename = p_expensetypename));
END $$;

-- Days of the tax year spent outside the US by the taxpayer (or spouse): the year less the days
-- between arrival and departure of the trips to the US.
CREATE FUNCTION telrarel_nonusdaysfulltext(p_taxreturnid int, p_isspouse boolean)
RETURNS varchar
LANGUAGE sql STABLE AS $$
    SELECT ((make_date(t.taxyear + 1, 1, 1) - make_date(t.taxyear, 1, 1))
            - COALESCE(sum(LEAST(tr.departuredate, make_date(t.taxyear, 12, 31)) - GREATEST(tr.arrivaldate, make_date(t.taxyear, 1, 1)) + 1)
                       FILTER (WHERE tr.arrivaldate <= make_date(t.taxyear, 12, 31) AND tr.departuredate >= make_date(t.taxyear, 1, 1)), 0)
           || ' days outside the US')::varchar
    FROM taxreturn t
    LEFT JOIN taxtrip tr ON tr.taxreturnid = t.taxreturnid AND (tr.tsjtypeid = 3 OR tr.tsjtypeid = CASE WHEN p_isspouse THEN 2 ELSE 1 END)
    WHERE t.taxreturnid = p_taxreturnid AND t.taxyear IS NOT NULL
    GROUP BY t.taxyear
$$;

-- usp_DeleteTaxReturn (delete)
CREATE FUNCTION usp_deletetaxreturn(
    p_taxreturnid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM taxreturn WHERE taxreturn.taxreturnid = p_taxreturnid;
$$;

-- usp_DeleteTaxReturnFile (delete)
CREATE FUNCTION usp_deletetaxreturnfile(
    p_taxreturnfileid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM taxreturnfile WHERE taxreturnfile.taxreturnfileid = p_taxreturnfileid;
$$;

-- usp_DeleteTaxReturnType (delete)
CREATE FUNCTION usp_deletetaxreturntype(
    p_taxreturntypeid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM taxreturntype WHERE taxreturntype.taxreturntypeid = p_taxreturntypeid;
$$;

-- usp_DeleteTaxReturnTypeCaption (delete)
CREATE FUNCTION usp_deletetaxreturntypecaption(
    p_taxreturntypecaptionid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM taxreturntypecaption WHERE taxreturntypecaption.taxreturntypecaptionid = p_taxreturntypecaptionid;
$$;

-- usp_GetTaxReturn (get-entity)
CREATE FUNCTION usp_gettaxreturn(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (feieyear int, taxreturnid int, taxyear int, usdeparturedate date, taxreturnfullname varchar, calcfilingstatusname varchar, calcforeigntaxstatusname varchar, calcresidencestatusname varchar, filingstatusid int, foreigntaxstatusid int, residencestatusid int, taxreturnstatusname varchar, trafficlightid int, childtaxcreditnotes varchar, filingnotes varchar, foreigntaxnotes varchar, residencenotes varchar, bfr_ynanswername varchar, compositemaritalstatustext varchar, greencard_ynanswername varchar, haschildtaxcreditqualifyingdependent_ynanswername varchar, inclspouse_ynanswername varchar, nationalityisbfrapproved_ynanswername varchar, nationalityfullname varchar, nonususdtaxamt numeric, iscomplete boolean, isconfirmed boolean, isnotcomplete boolean, isnotconfirmed boolean, hasheadofhouseholdqualifyingdependent_ynanswername varchar, clientid int, taxreturnfilecount int, taxreturnnotes varchar, iscancelled boolean, isnotcancelled boolean, frontloadreviewstatusid int, calcfrontloadreviewstatusname varchar, taxreturnstatusid_isopen boolean, usr_ynanswername varchar, nonusemployment_ynanswername varchar, nonusselfemployment_ynanswername varchar, usemployment_ynanswername varchar, usretirement_ynanswername varchar, usselfemployment_ynanswername varchar, isnotreadytosendtocch boolean, cchresponsetext varchar, cchreturnid varchar, cchreturnversion int, frontloaderuid int, isclientsenttocch boolean, calcffeligibilityreviewstatusname varchar, ffeligibilityreviewstatusid int, senttocchtext varchar, cchbusinessunitname varchar, cchconfigurationsetname varchar, cchofficename varchar, cchreturngroupname varchar, spouseamericanorgreencard_ynanswername varchar, taxreturntypefullname varchar, clientref varchar, taxreturnstatusid_iscancelled boolean, taxreturnstatusid_iscomplete boolean, taxreturnstatusid_isffeligibilityreview boolean, taxreturnstatusid_isfrontloadreviewpassed boolean, taxreturnstatusid_isfrontloadreviewrequired boolean, taxreturnstatusid_isinfrontloadreview boolean, taxreturnstatusid_isrejected boolean, istrainingoffice boolean, isnotvalidnationality boolean, countryname varchar, addeddatetime timestamp, capitalgainqty int, capitalgainynanswerid int, fbarqty int, fbarynanswerid int, form3520qty int, form3520ynanswerid int, form5471qty int, form5471ynanswerid int, form8621qty int, form8621ynanswerid int, form8858qty int, form8858ynanswerid int, form8865qty int, form8865ynanswerid int, form8938qty int, form8938ynanswerid int, ftcpaymenttypeid int, isstreamlineprocess boolean, istreatyresourcing boolean, missinginfonotes varchar, otherparticularsnotes varchar, projectcomplexityid int, projecttypeid int, rentalpropertyqty int, rentalpropertyynanswerid int, selfemploymentqty int, selfemploymentynanswerid int, adminuserdisplayname varchar, officename varchar, signeruserdisplayname varchar, taxcontactuserdisplayname varchar, projectcomplexityname varchar, calcchildtaxcreditstatusname varchar, childtaxcreditstatusid int, salespersonuserdisplayname varchar, cchexportstatusid_isexportfailed boolean, cchexportstatusid_isexportsuccess boolean, cchexportstatusid_isreadytosendtocch boolean, cchexportstatusname varchar, cchexporttrafficlightid int, taxreturnstatusid_isproformapending boolean, confirmeddatetime timestamp, cchexportstatusid_hasnoerror boolean, cchexportstatusid_isexportwithwarning boolean, calcspouseforeigntaxstatusname varchar, calcspouseresidencestatusname varchar, spouseforeigntaxstatusid int, spouseresidencestatusid int, nonusdaysfulltext varchar, spousenonusdaysfulltext varchar, sbfr_ynanswername varchar, spousefeieyear int, spousenonususdtaxamt numeric, spouseusdeparturedate date, susr_ynanswername varchar, spousenationalityisbfrapproved_ynanswername varchar, hasproformadata boolean, hasnotexportprojectlastyear boolean, clientfullname varchar, hasnomaritalstatus boolean, taxreturnshortname varchar, cchexportstatusid_isallexportsuccess boolean, irsconsent2_ynanswername varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.feieyear::int AS feieyear,
           t.taxreturnid::int AS taxreturnid,
           t.taxyear::int AS taxyear,
           t.usdeparturedate::date AS usdeparturedate,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname,
           (SELECT x.filingstatusname FROM filingstatus x WHERE x.filingstatusid = t.filingstatusid)::varchar AS calcfilingstatusname,
           (SELECT x.foreigntaxstatusname FROM foreigntaxstatus x WHERE x.foreigntaxstatusid = t.foreigntaxstatusid)::varchar AS calcforeigntaxstatusname,
           (SELECT x.residencestatusname FROM residencestatus x WHERE x.residencestatusid = t.residencestatusid)::varchar AS calcresidencestatusname,
           t.filingstatusid::int AS filingstatusid,
           t.foreigntaxstatusid::int AS foreigntaxstatusid,
           t.residencestatusid::int AS residencestatusid,
           j1.taxreturnstatusname::varchar AS taxreturnstatusname,
           telrarel_taxreturntrafficlightid(t.taxreturnstatusid) AS trafficlightid,
           t.childtaxcreditnotes::varchar AS childtaxcreditnotes,
           t.filingnotes::varchar AS filingnotes,
           t.foreigntaxnotes::varchar AS foreigntaxnotes,
           t.residencenotes::varchar AS residencenotes,
           telrarel_ynanswername(t.bfrynanswerid) AS bfr_ynanswername,
           (SELECT CASE WHEN x.isother THEN COALESCE(t.maritalstatustext, x.maritalstatusname) ELSE x.maritalstatusname END FROM maritalstatus x WHERE x.maritalstatusid = t.maritalstatusid)::varchar AS compositemaritalstatustext,
           telrarel_ynanswername(t.greencardynanswerid) AS greencard_ynanswername,
           telrarel_ynanswername(CASE WHEN EXISTS (SELECT FROM taxdependent d WHERE d.taxreturnid = t.taxreturnid AND d.ischildtaxcreditqualifyingdependent) THEN 1 ELSE 2 END) AS haschildtaxcreditqualifyingdependent_ynanswername,
           telrarel_ynanswername(t.inclspouseynanswerid) AS inclspouse_ynanswername,
           telrarel_ynanswername(CASE WHEN (SELECT x.isbfrapproved FROM country x WHERE x.countryid = t.nationalitycountry1id) THEN 1 ELSE 2 END) AS nationalityisbfrapproved_ynanswername,
           concat_ws(': ', (SELECT x.nationalitytypename FROM nationalitytype x WHERE x.nationalitytypeid = t.nationalitytypeid), (SELECT string_agg(x.countryname, ', ' ORDER BY x.countryname) FROM country x WHERE x.countryid IN (t.nationalitycountry1id, t.nationalitycountry2id, t.nationalitycountry3id)))::varchar AS nationalityfullname,
           telrarel_taxentitysum('usp_gettaxpayment_nonuslist', 'usdtaxamt', t.taxreturnid, NULL, 'Spouse') AS nonususdtaxamt,
           COALESCE(t.iscomplete, false) AS iscomplete,
           COALESCE(t.isconfirmed, false) AS isconfirmed,
           COALESCE(t.isnotcomplete, false) AS isnotcomplete,
           COALESCE(t.isnotconfirmed, false) AS isnotconfirmed,
           telrarel_ynanswername(CASE WHEN EXISTS (SELECT FROM taxdependent d WHERE d.taxreturnid = t.taxreturnid AND d.isheadofhouseholdqualifyingdependent) THEN 1 ELSE 2 END) AS hasheadofhouseholdqualifyingdependent_ynanswername,
           t.clientid::int AS clientid,
           (SELECT count(*) FROM taxreturnfile c WHERE c.taxreturnid = t.taxreturnid)::int AS taxreturnfilecount,
           t.taxreturnnotes::varchar AS taxreturnnotes,
           COALESCE(t.iscancelled, false) AS iscancelled,
           COALESCE(t.isnotcancelled, false) AS isnotcancelled,
           t.frontloadreviewstatusid::int AS frontloadreviewstatusid,
           (SELECT x.reviewstatusname FROM reviewstatus x WHERE x.reviewstatusid = t.frontloadreviewstatusid)::varchar AS calcfrontloadreviewstatusname,
           COALESCE(t.taxreturnstatusid = 1, false) AS taxreturnstatusid_isopen,
           telrarel_ynanswername(t.usreturnynanswerid) AS usr_ynanswername,
           telrarel_ynanswername(t.nonusemploymentynanswerid) AS nonusemployment_ynanswername,
           telrarel_ynanswername(t.nonusselfemploymentynanswerid) AS nonusselfemployment_ynanswername,
           telrarel_ynanswername(t.usemploymentynanswerid) AS usemployment_ynanswername,
           telrarel_ynanswername(t.usretirementynanswerid) AS usretirement_ynanswername,
           telrarel_ynanswername(t.usselfemploymentynanswerid) AS usselfemployment_ynanswername,
           COALESCE(t.isnotreadytosendtocch, false) AS isnotreadytosendtocch,
           (to_jsonb(lg) ->> 'errormessage')::varchar AS cchresponsetext,
           lg.cchreturnid::varchar AS cchreturnid,
           COALESCE(t.cchreturnversion, 1)::int AS cchreturnversion,
           t.frontloaderuid::int AS frontloaderuid,
           COALESCE(j2.issenttocch OR t.isclientsenttocch, false) AS isclientsenttocch,
           (SELECT x.reviewstatusname FROM reviewstatus x WHERE x.reviewstatusid = t.ffeligibilityreviewstatusid)::varchar AS calcffeligibilityreviewstatusname,
           t.ffeligibilityreviewstatusid::int AS ffeligibilityreviewstatusid,
           CASE WHEN lg.cchexportstatusid IN (11, 12) THEN 'Sent to CCH ' || to_char(lg.updateddatetime, 'DD/MM/YYYY HH24:MI') END::varchar AS senttocchtext,
           -- no table or setting holds the CCH business unit or configuration set (CCH's own lists): none
           NULL::varchar AS cchbusinessunitname,
           NULL::varchar AS cchconfigurationsetname,
           CASE WHEN t.istrainingoffice THEN 'Training' ELSE COALESCE((SELECT o.cchofficename FROM office o WHERE o.officeid = j2.officeid), (SELECT cf.cchofficename FROM config cf ORDER BY cf.configid LIMIT 1)) END::varchar AS cchofficename,
           (SELECT w.workflowtypename FROM workflowtype w WHERE w.workflowtypeid = COALESCE(t.workflowtypeid, j2.workflowtypeid, (SELECT o.workflowtypeid FROM office o WHERE o.officeid = j2.officeid)))::varchar AS cchreturngroupname,
           telrarel_ynanswername(t.spouseamericanorgreencardynanswerid) AS spouseamericanorgreencard_ynanswername,
           telrarel_taxreturntypefullname(t.taxreturntypeid) AS taxreturntypefullname,
           j2.clientref::varchar AS clientref,
           COALESCE(t.taxreturnstatusid = 2, false) AS taxreturnstatusid_iscancelled,
           COALESCE(t.taxreturnstatusid = 3, false) AS taxreturnstatusid_iscomplete,
           COALESCE(t.taxreturnstatusid = 5, false) AS taxreturnstatusid_isffeligibilityreview,
           COALESCE(t.taxreturnstatusid = 7, false) AS taxreturnstatusid_isfrontloadreviewpassed,
           COALESCE(t.taxreturnstatusid = 6, false) AS taxreturnstatusid_isfrontloadreviewrequired,
           COALESCE(t.taxreturnstatusid = 8, false) AS taxreturnstatusid_isinfrontloadreview,
           COALESCE(t.taxreturnstatusid = 4, false) AS taxreturnstatusid_isrejected,
           (t.istrainingoffice OR COALESCE((SELECT o.cchofficename = 'Training' FROM office o WHERE o.officeid = j2.officeid), false)) AS istrainingoffice, -- or its client's office is CCH's Training office
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           j3.countryname::varchar AS countryname,
           t.addeddatetime::timestamp AS addeddatetime,
           t.capitalgainqty::int AS capitalgainqty,
           t.capitalgainynanswerid::int AS capitalgainynanswerid,
           t.fbarqty::int AS fbarqty,
           t.fbarynanswerid::int AS fbarynanswerid,
           t.form3520qty::int AS form3520qty,
           t.form3520ynanswerid::int AS form3520ynanswerid,
           t.form5471qty::int AS form5471qty,
           t.form5471ynanswerid::int AS form5471ynanswerid,
           t.form8621qty::int AS form8621qty,
           t.form8621ynanswerid::int AS form8621ynanswerid,
           t.form8858qty::int AS form8858qty,
           t.form8858ynanswerid::int AS form8858ynanswerid,
           t.form8865qty::int AS form8865qty,
           t.form8865ynanswerid::int AS form8865ynanswerid,
           t.form8938qty::int AS form8938qty,
           t.form8938ynanswerid::int AS form8938ynanswerid,
           t.ftcpaymenttypeid::int AS ftcpaymenttypeid,
           COALESCE(t.isstreamlineprocess, false) AS isstreamlineprocess,
           COALESCE(t.istreatyresourcing, false) AS istreatyresourcing,
           t.missinginfonotes::varchar AS missinginfonotes,
           t.otherparticularsnotes::varchar AS otherparticularsnotes,
           t.projectcomplexityid::int AS projectcomplexityid,
           t.projecttypeid::int AS projecttypeid,
           t.rentalpropertyqty::int AS rentalpropertyqty,
           t.rentalpropertyynanswerid::int AS rentalpropertyynanswerid,
           t.selfemploymentqty::int AS selfemploymentqty,
           t.selfemploymentynanswerid::int AS selfemploymentynanswerid,
           telrarel_userdisplayname(j2.adminuid) AS adminuserdisplayname,
           telrarel_officename(j2.officeid) AS officename,
           (SELECT telrarel_userdisplayname(p.teammemberuid) FROM project p WHERE p.clientid = t.clientid AND p.teamroleid = 5 AND t.taxyear BETWEEN COALESCE(p.taxyearfrom, t.taxyear) AND COALESCE(p.taxyearto, t.taxyear) ORDER BY p.projectid DESC LIMIT 1) AS signeruserdisplayname,
           telrarel_userdisplayname(j2.taxcontactuid) AS taxcontactuserdisplayname,
           j4.projectcomplexityname::varchar AS projectcomplexityname,
           (SELECT x.taxcreditstatusname FROM taxcreditstatus x WHERE x.taxcreditstatusid = t.childtaxcreditstatusid)::varchar AS calcchildtaxcreditstatusname,
           t.childtaxcreditstatusid::int AS childtaxcreditstatusid,
           telrarel_userdisplayname(j2.salespersonuid) AS salespersonuserdisplayname,
           COALESCE(lg.cchexportstatusid = 10, false) AS cchexportstatusid_isexportfailed,
           COALESCE(lg.cchexportstatusid = 12, false) AS cchexportstatusid_isexportsuccess,
           COALESCE(lg.cchexportstatusid IN (3, 9), false) AS cchexportstatusid_isreadytosendtocch,
           (SELECT x.cchexportstatusname FROM cchexportstatus x WHERE x.cchexportstatusid = lg.cchexportstatusid)::varchar AS cchexportstatusname,
           t.cchexporttrafficlightid::int AS cchexporttrafficlightid,
           COALESCE(t.taxreturnstatusid = 9, false) AS taxreturnstatusid_isproformapending,
           t.confirmeddatetime::timestamp AS confirmeddatetime,
           COALESCE(lg.cchexportstatusid <> 10, true) AS cchexportstatusid_hasnoerror,
           COALESCE(lg.cchexportstatusid = 11, false) AS cchexportstatusid_isexportwithwarning,
           (SELECT x.foreigntaxstatusname FROM foreigntaxstatus x WHERE x.foreigntaxstatusid = t.spouseforeigntaxstatusid)::varchar AS calcspouseforeigntaxstatusname,
           (SELECT x.residencestatusname FROM residencestatus x WHERE x.residencestatusid = t.spouseresidencestatusid)::varchar AS calcspouseresidencestatusname,
           t.spouseforeigntaxstatusid::int AS spouseforeigntaxstatusid,
           t.spouseresidencestatusid::int AS spouseresidencestatusid,
           telrarel_nonusdaysfulltext(t.taxreturnid, false) AS nonusdaysfulltext,
           telrarel_nonusdaysfulltext(t.taxreturnid, true) AS spousenonusdaysfulltext,
           telrarel_ynanswername(t.spousebfrynanswerid) AS sbfr_ynanswername,
           t.spousefeieyear::int AS spousefeieyear,
           telrarel_taxentitysum('usp_gettaxpayment_nonuslist', 'usdtaxamt', t.taxreturnid, 'Spouse') AS spousenonususdtaxamt,
           t.spouseusdeparturedate::date AS spouseusdeparturedate,
           telrarel_ynanswername(t.spouseusreturnynanswerid) AS susr_ynanswername,
           telrarel_ynanswername(CASE WHEN (SELECT x.isbfrapproved FROM country x WHERE x.countryid = t.spousenationalitycountry1id) THEN 1 ELSE 2 END) AS spousenationalityisbfrapproved_ynanswername,
           false AS hasproformadata,
           false AS hasnotexportprojectlastyear,
           concat_ws(' ', j5.firstname, j5.lastname)::varchar AS clientfullname,
           (t.maritalstatusid IS NULL) AS hasnomaritalstatus,
           concat_ws(' ', t.taxyear, (SELECT tt.taxreturntypename FROM taxreturntype tt WHERE tt.taxreturntypeid = t.taxreturntypeid))::varchar AS taxreturnshortname,
           COALESCE(lg.cchexportstatusid IN (11, 12), false) AS cchexportstatusid_isallexportsuccess,
           telrarel_ynanswername(t.irsconsent2ynanswerid) AS irsconsent2_ynanswername
    FROM taxreturn t
    LEFT JOIN taxreturnstatus j1 ON j1.taxreturnstatusid = t.taxreturnstatusid
    LEFT JOIN client j2 ON j2.clientid = t.clientid
    LEFT JOIN country j3 ON j3.countryid = t.countryid
    LEFT JOIN projectcomplexity j4 ON j4.projectcomplexityid = t.projectcomplexityid
    LEFT JOIN client j5 ON j5.clientid = t.clientid
    LEFT JOIN LATERAL (SELECT l.* FROM cchtaxreturnexportlog l WHERE l.taxreturnid = t.taxreturnid ORDER BY l.taxreturnexportlogid DESC LIMIT 1) lg ON true
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_AdvanceChildTaxCredit (get-section)
CREATE FUNCTION usp_gettaxreturn_advancechildtaxcredit(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (advancechildtaxcreditynanswerid int, clientid int, taxreturnid int, taxreturntypeid int, taxyear int, hastaxadvancechildtaxcredit boolean, hastaxreturnfile_advancechildtaxcredit boolean, isnotvalidnationality boolean, taxreturnstatusid_isfinal boolean, versionno int, winscreenid int, taxreturnstatusid_isnotopen boolean, taxreturnfullname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.advancechildtaxcreditynanswerid::int AS advancechildtaxcreditynanswerid,
           t.clientid::int AS clientid,
           t.taxreturnid::int AS taxreturnid,
           t.taxreturntypeid::int AS taxreturntypeid,
           t.taxyear::int AS taxyear,
           COALESCE(EXISTS (SELECT FROM taxadvancechildtaxcredit c WHERE c.taxreturnid = t.taxreturnid), false) AS hastaxadvancechildtaxcredit,
           false AS hastaxreturnfile_advancechildtaxcredit,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           (SELECT tt.versionno FROM taxreturntype tt WHERE tt.taxreturntypeid = t.taxreturntypeid)::int AS versionno,
           t.winscreenid::int AS winscreenid,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_AlimonyPaid (get-section)
CREATE FUNCTION usp_gettaxreturn_alimonypaid(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (alimonypaidynanswerid int, clientid int, hastaxalimony_paid boolean, isnotvalidnationality boolean, taxreturnid int, taxreturnstatusid_isfinal boolean, taxreturnstatusid_isnotopen boolean, taxreturntypeid int, taxyear int, winscreenid int, taxreturnfullname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.alimonypaidynanswerid::int AS alimonypaidynanswerid,
           t.clientid::int AS clientid,
           COALESCE(EXISTS (SELECT FROM taxalimony c WHERE c.taxreturnid = t.taxreturnid AND c.ispaid), false) AS hastaxalimony_paid,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           t.taxreturnid::int AS taxreturnid,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           t.taxreturntypeid::int AS taxreturntypeid,
           t.taxyear::int AS taxyear,
           t.winscreenid::int AS winscreenid,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_AlimonyReceived (get-section)
CREATE FUNCTION usp_gettaxreturn_alimonyreceived(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (alimonyreceivedynanswerid int, clientid int, hastaxalimony_received boolean, isnotvalidnationality boolean, taxreturnid int, taxreturnstatusid_isfinal boolean, taxreturnstatusid_isnotopen boolean, taxreturntypeid int, taxyear int, winscreenid int, taxreturnfullname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.alimonyreceivedynanswerid::int AS alimonyreceivedynanswerid,
           t.clientid::int AS clientid,
           COALESCE(EXISTS (SELECT FROM taxalimony c WHERE c.taxreturnid = t.taxreturnid AND NOT c.ispaid), false) AS hastaxalimony_received,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           t.taxreturnid::int AS taxreturnid,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           t.taxreturntypeid::int AS taxreturntypeid,
           t.taxyear::int AS taxyear,
           t.winscreenid::int AS winscreenid,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_BankAccount (get-section)
CREATE FUNCTION usp_gettaxreturn_bankaccount(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, taxreturnid int, usbankaccountno varchar, usbankaccounttypeid int, usbankroutingno varchar, taxyear int, taxreturntypeid int, isnotvalidnationality boolean, taxreturnstatusid_isfinal boolean, winscreenid int, taxreturnstatusid_isnotopen boolean, usbankynanswerid int, taxreturnfullname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.taxreturnid::int AS taxreturnid,
           t.usbankaccountno::varchar AS usbankaccountno,
           t.usbankaccounttypeid::int AS usbankaccounttypeid,
           t.usbankroutingno::varchar AS usbankroutingno,
           t.taxyear::int AS taxyear,
           t.taxreturntypeid::int AS taxreturntypeid,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           t.winscreenid::int AS winscreenid,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           t.usbankynanswerid::int AS usbankynanswerid,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_BFR (get-section)
CREATE FUNCTION usp_gettaxreturn_bfr(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (bfrynanswerid int, clientid int, taxreturnid int, feie_isyes boolean, taxyear int, taxreturntypeid int, spousebfrynanswerid int, inclspouse_isno boolean, isnotvalidnationality boolean, taxreturnstatusid_isfinal boolean, versionno int, winscreenid int, taxreturnstatusid_isnotopen boolean, taxreturnfullname varchar, hasproformadata boolean, spousefeie_isyes boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.bfrynanswerid::int AS bfrynanswerid,
           t.clientid::int AS clientid,
           t.taxreturnid::int AS taxreturnid,
           COALESCE(t.feieynanswerid = 1, false) AS feie_isyes,
           t.taxyear::int AS taxyear,
           t.taxreturntypeid::int AS taxreturntypeid,
           t.spousebfrynanswerid::int AS spousebfrynanswerid,
           COALESCE(t.inclspouseynanswerid = 2, false) AS inclspouse_isno,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           (SELECT tt.versionno FROM taxreturntype tt WHERE tt.taxreturntypeid = t.taxreturntypeid)::int AS versionno,
           t.winscreenid::int AS winscreenid,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname,
           false AS hasproformadata,
           COALESCE(t.spousefeieynanswerid = 1, false) AS spousefeie_isyes
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_CapitalGainProperty (get-section)
CREATE FUNCTION usp_gettaxreturn_capitalgainproperty(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (capitalgainpropertyynanswerid int, clientid int, taxreturnid int, hastaxcapitalgainproperty boolean, hastaxreturnfile_capitalgainproperty boolean, taxyear int, taxreturntypeid int, isnotvalidnationality boolean, taxreturnstatusid_isfinal boolean, winscreenid int, taxreturnstatusid_isnotopen boolean, taxreturnfullname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.capitalgainpropertyynanswerid::int AS capitalgainpropertyynanswerid,
           t.clientid::int AS clientid,
           t.taxreturnid::int AS taxreturnid,
           COALESCE(EXISTS (SELECT FROM taxcapitalgainproperty c WHERE c.taxreturnid = t.taxreturnid), false) AS hastaxcapitalgainproperty,
           false AS hastaxreturnfile_capitalgainproperty,
           t.taxyear::int AS taxyear,
           t.taxreturntypeid::int AS taxreturntypeid,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           t.winscreenid::int AS winscreenid,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_CapitalGainPropertyImprovement (get-section)
CREATE FUNCTION usp_gettaxreturn_capitalgainpropertyimprovement(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, isnotvalidnationality boolean, taxreturnid int, taxreturnstatusid_isfinal boolean, taxreturnstatusid_isnotopen boolean, taxreturntypeid int, taxyear int, winscreenid int, hastaxcapitalgainpropertyimprovement boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           t.taxreturnid::int AS taxreturnid,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           t.taxreturntypeid::int AS taxreturntypeid,
           t.taxyear::int AS taxyear,
           t.winscreenid::int AS winscreenid,
           COALESCE(EXISTS (SELECT FROM taxcapitalgainpropertyimprovement c WHERE c.taxreturnid = t.taxreturnid), false) AS hastaxcapitalgainpropertyimprovement
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_CapitalGainPropertyRentalPeriod (get-section)
CREATE FUNCTION usp_gettaxreturn_capitalgainpropertyrentalperiod(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, hastaxcapitalgainpropertyrental boolean, isnotvalidnationality boolean, taxreturnid int, taxreturnstatusid_isfinal boolean, taxreturnstatusid_isnotopen boolean, taxreturntypeid int, taxyear int, winscreenid int)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           COALESCE(EXISTS (SELECT FROM taxcapitalgainpropertyrentalperiod c WHERE c.taxreturnid = t.taxreturnid), false) AS hastaxcapitalgainpropertyrental,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           t.taxreturnid::int AS taxreturnid,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           t.taxreturntypeid::int AS taxreturntypeid,
           t.taxyear::int AS taxyear,
           t.winscreenid::int AS winscreenid
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_Client (get-section)
CREATE FUNCTION usp_gettaxreturn_client(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (birthdate date, clientid int, firstname varchar, lastname varchar, middlename varchar, occupation varchar, sexid int, taxreturnid int, taxyear int, taxreturntypeid int, taxreturnstatusid_isfinal boolean, winscreenid int, taxreturnstatusid_isnotopen boolean, taxreturnfullname varchar, hasproformadata boolean, isplaceholdersocialsecurityno boolean, compositesocialsecurityno varchar, emailaddress varchar, phonecodecountryid int, phoneno varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.birthdate::date AS birthdate,
           t.clientid::int AS clientid,
           t.firstname::varchar AS firstname,
           t.lastname::varchar AS lastname,
           t.middlename::varchar AS middlename,
           t.occupation::varchar AS occupation,
           t.sexid::int AS sexid,
           t.taxreturnid::int AS taxreturnid,
           t.taxyear::int AS taxyear,
           t.taxreturntypeid::int AS taxreturntypeid,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           t.winscreenid::int AS winscreenid,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname,
           false AS hasproformadata,
           false AS isplaceholdersocialsecurityno,
           t.compositesocialsecurityno::varchar AS compositesocialsecurityno,
           COALESCE(NULLIF(j1.emailaddress, ''), j1.compositeemailaddress)::varchar AS emailaddress,
           t.phonecodecountryid::int AS phonecodecountryid,
           t.phoneno::varchar AS phoneno
    FROM taxreturn t
    LEFT JOIN client j1 ON j1.clientid = t.clientid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_CopyFromList (get-list)
CREATE FUNCTION usp_gettaxreturn_copyfromlist(
    p_clientid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int, taxyearfullname varchar, clientid int)
LANGUAGE sql STABLE AS $$
    SELECT t.taxreturnid::int AS taxreturnid,
           concat_ws(' ', t.taxyear, telrarel_taxreturntypefullname(t.taxreturntypeid))::varchar AS taxyearfullname,
           t.clientid::int AS clientid
    FROM taxreturn t
    WHERE (p_clientid IS NULL OR t.clientid = p_clientid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_CorrespondenceAddress (get-section)
CREATE FUNCTION usp_gettaxreturn_correspondenceaddress(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, correspondencecountryid int, correspondencecounty varchar, correspondencepostcode varchar, correspondencetown varchar, taxreturnid int, correspondenceusstateid int, taxyear int, taxreturntypeid int, correspondenceaddressynanswerid int, isnotvalidnationality boolean, taxreturnstatusid_isfinal boolean, winscreenid int, taxreturnstatusid_isnotopen boolean, taxreturnfullname varchar, correspondencestreetaddress varchar, correspondenceapartmentno varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.correspondencecountryid::int AS correspondencecountryid,
           t.correspondencecounty::varchar AS correspondencecounty,
           t.correspondencepostcode::varchar AS correspondencepostcode,
           t.correspondencetown::varchar AS correspondencetown,
           t.taxreturnid::int AS taxreturnid,
           t.correspondenceusstateid::int AS correspondenceusstateid,
           t.taxyear::int AS taxyear,
           t.taxreturntypeid::int AS taxreturntypeid,
           t.correspondenceaddressynanswerid::int AS correspondenceaddressynanswerid,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           t.winscreenid::int AS winscreenid,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname,
           t.correspondencestreetaddress::varchar AS correspondencestreetaddress,
           t.correspondenceapartmentno::varchar AS correspondenceapartmentno
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_DataSubmissionReport (get-report)
CREATE FUNCTION usp_gettaxreturn_datasubmissionreport(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, clientname varchar, clientref varchar, taxreturnid int, taxreturntypeid int, taxyear int, workflowtypeid int, confirmeddatetime timestamp, taxreturntypefullname varchar, inclspouse_isyes boolean, emailaddress varchar, phonenotext varchar, clientsortname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           concat_ws(' ', j1.firstname, j1.lastname)::varchar AS clientname,
           j2.clientref::varchar AS clientref,
           t.taxreturnid::int AS taxreturnid,
           t.taxreturntypeid::int AS taxreturntypeid,
           t.taxyear::int AS taxyear,
           t.workflowtypeid::int AS workflowtypeid,
           t.confirmeddatetime::timestamp AS confirmeddatetime,
           telrarel_taxreturntypefullname(t.taxreturntypeid) AS taxreturntypefullname,
           COALESCE(t.inclspouseynanswerid = 1, false) AS inclspouse_isyes,
           COALESCE(NULLIF(j2.emailaddress, ''), j2.compositeemailaddress)::varchar AS emailaddress,
           j2.phoneno::varchar AS phonenotext,
           concat_ws(', ', j1.lastname, j1.firstname)::varchar AS clientsortname
    FROM taxreturn t
    LEFT JOIN client j1 ON j1.clientid = t.clientid
    LEFT JOIN client j2 ON j2.clientid = t.clientid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_DataSubmissionReportRequired (get-report)
CREATE FUNCTION usp_gettaxreturn_datasubmissionreportrequired()
RETURNS TABLE (taxreturnfullname varchar, taxreturnid int, clientid int)
LANGUAGE sql STABLE AS $$
    SELECT concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname,
           t.taxreturnid::int AS taxreturnid,
           t.clientid::int AS clientid
    FROM taxreturn t
    -- the submitted returns with no data submission report yet
    WHERE t.isconfirmed AND t.datasubmissionreportfilerefid IS NULL
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_DateLeftUS (get-section)
CREATE FUNCTION usp_gettaxreturn_dateleftus(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, taxreturnid int, usdeparturedate date, usreturnynanswerid int, usdeparturetext varchar, usreturndate date, taxyear int, taxreturntypeid int, spouseusdeparturedate date, spouseusreturndate date, spouseusreturnynanswerid int, isnotvalidnationality boolean, taxreturnstatusid_isfinal boolean, winscreenid int, taxreturnstatusid_isnotopen boolean, inclspouse_isno boolean, taxreturnfullname varchar, livedinusynanswerid int, spouselivedinusynanswerid int, isproformalivedinus boolean, isproformaspouselivedinus boolean, versionno int)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.taxreturnid::int AS taxreturnid,
           t.usdeparturedate::date AS usdeparturedate,
           t.usreturnynanswerid::int AS usreturnynanswerid,
           t.usdeparturetext::varchar AS usdeparturetext,
           t.usreturndate::date AS usreturndate,
           t.taxyear::int AS taxyear,
           t.taxreturntypeid::int AS taxreturntypeid,
           t.spouseusdeparturedate::date AS spouseusdeparturedate,
           t.spouseusreturndate::date AS spouseusreturndate,
           t.spouseusreturnynanswerid::int AS spouseusreturnynanswerid,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           t.winscreenid::int AS winscreenid,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           COALESCE(t.inclspouseynanswerid = 2, false) AS inclspouse_isno,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname,
           t.livedinusynanswerid::int AS livedinusynanswerid,
           t.spouselivedinusynanswerid::int AS spouselivedinusynanswerid,
           false AS isproformalivedinus,
           false AS isproformaspouselivedinus,
           (SELECT tt.versionno FROM taxreturntype tt WHERE tt.taxreturntypeid = t.taxreturntypeid)::int AS versionno
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_Dependent (get-section)
CREATE FUNCTION usp_gettaxreturn_dependent(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, dependentynanswerid int, spousedependentynanswerid int, taxreturnid int, hastaxdependent boolean, hohcontributionynanswerid int, taxyear int, taxreturntypeid int, taxreturnstatusid_isfinal boolean, isnotvalidnationality boolean, winscreenid int, taxreturnstatusid_isnotopen boolean, taxreturnfullname varchar, spousegreencardynanswerid_isno boolean, spousenationalitytypeid_isother boolean, inclspouse_isnotno boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.dependentynanswerid::int AS dependentynanswerid,
           t.spousedependentynanswerid::int AS spousedependentynanswerid,
           t.taxreturnid::int AS taxreturnid,
           COALESCE(EXISTS (SELECT FROM taxdependent c WHERE c.taxreturnid = t.taxreturnid), false) AS hastaxdependent,
           t.hohcontributionynanswerid::int AS hohcontributionynanswerid,
           t.taxyear::int AS taxyear,
           t.taxreturntypeid::int AS taxreturntypeid,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           t.winscreenid::int AS winscreenid,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname,
           COALESCE(t.spousegreencardynanswerid = 2, false) AS spousegreencardynanswerid_isno,
           COALESCE(t.spousenationalitytypeid = 3, false) AS spousenationalitytypeid_isother,
           COALESCE(t.inclspouseynanswerid IS DISTINCT FROM 2, false) AS inclspouse_isnotno
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_DependentExpense (get-section)
CREATE FUNCTION usp_gettaxreturn_dependentexpense(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, dependentexpenseynanswerid int, taxreturnid int, hastaxdependentexpense boolean, taxyear int, taxreturntypeid int, isnotvalidnationality boolean, taxreturnstatusid_isfinal boolean, winscreenid int, taxreturnstatusid_isnotopen boolean, taxreturnfullname varchar, hastaxdependentprovider boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.dependentexpenseynanswerid::int AS dependentexpenseynanswerid,
           t.taxreturnid::int AS taxreturnid,
           COALESCE(EXISTS (SELECT FROM taxdependentexpense c WHERE c.taxreturnid = t.taxreturnid), false) AS hastaxdependentexpense,
           t.taxyear::int AS taxyear,
           t.taxreturntypeid::int AS taxreturntypeid,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           t.winscreenid::int AS winscreenid,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname,
           COALESCE(EXISTS (SELECT FROM taxdependentprovider c WHERE c.taxreturnid = t.taxreturnid), false) AS hastaxdependentprovider
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_EducationExpense (get-section)
CREATE FUNCTION usp_gettaxreturn_educationexpense(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, educationexpenseynanswerid int, taxreturnid int, taxreturntypeid int, taxyear int, isnotvalidnationality boolean, taxreturnstatusid_isfinal boolean, winscreenid int, taxreturnstatusid_isnotopen boolean, taxreturnfullname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.educationexpenseynanswerid::int AS educationexpenseynanswerid,
           t.taxreturnid::int AS taxreturnid,
           t.taxreturntypeid::int AS taxreturntypeid,
           t.taxyear::int AS taxyear,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           t.winscreenid::int AS winscreenid,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_Expenses (get-section)
CREATE FUNCTION usp_gettaxreturn_expenses(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, taxreturnid int, hastaxreturnfile_usmortgageinterest boolean, nonusexpenseynanswerid int, usexpenseynanswerid int, taxyear int, taxreturntypeid int, isnotvalidnationality boolean, taxreturnstatusid_isfinal boolean, winscreenid int, taxreturnstatusid_isnotopen boolean, hastaxexpense_nonus boolean, hastaxexpense_us boolean, taxreturnfullname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.taxreturnid::int AS taxreturnid,
           false AS hastaxreturnfile_usmortgageinterest,
           t.nonusexpenseynanswerid::int AS nonusexpenseynanswerid,
           t.usexpenseynanswerid::int AS usexpenseynanswerid,
           t.taxyear::int AS taxyear,
           t.taxreturntypeid::int AS taxreturntypeid,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           t.winscreenid::int AS winscreenid,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           COALESCE(EXISTS (SELECT FROM taxexpense c WHERE c.taxreturnid = t.taxreturnid AND c.expensecategoryid = 2), false) AS hastaxexpense_nonus,
           COALESCE(EXISTS (SELECT FROM taxexpense c WHERE c.taxreturnid = t.taxreturnid AND c.expensecategoryid = 1), false) AS hastaxexpense_us,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_FATCAAsset (get-section)
CREATE FUNCTION usp_gettaxreturn_fatcaasset(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, fatcaassetynanswerid int, taxreturnid int, taxyear int, taxreturntypeid int, isnotvalidnationality boolean, taxreturnstatusid_isfinal boolean, winscreenid int, taxreturnstatusid_isnotopen boolean, taxreturnfullname varchar, fbarassetcountrytext varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.fatcaassetynanswerid::int AS fatcaassetynanswerid,
           t.taxreturnid::int AS taxreturnid,
           t.taxyear::int AS taxyear,
           t.taxreturntypeid::int AS taxreturntypeid,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           t.winscreenid::int AS winscreenid,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname,
           t.fbarassetcountrytext::varchar AS fbarassetcountrytext
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_FBAR (get-section)
CREATE FUNCTION usp_gettaxreturn_fbar(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, hastaxfbar boolean, isnotvalidnationality boolean, taxreturnfullname varchar, taxreturnid int, taxreturnstatusid_isfinal boolean, taxreturnstatusid_isnotopen boolean, taxreturntypeid int, taxyear int, winscreenid int, hastaxreturnfile_ffastatement boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           COALESCE(EXISTS (SELECT FROM taxfbar c WHERE c.taxreturnid = t.taxreturnid), false) AS hastaxfbar,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname,
           t.taxreturnid::int AS taxreturnid,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           t.taxreturntypeid::int AS taxreturntypeid,
           t.taxyear::int AS taxyear,
           t.winscreenid::int AS winscreenid,
           false AS hastaxreturnfile_ffastatement
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_FBARAsset (get-section)
CREATE FUNCTION usp_gettaxreturn_fbarasset(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, fbarassetynanswerid int, taxreturnid int, foreignaccountynanswerid int, taxyear int, taxreturntypeid int, isnotvalidnationality boolean, taxreturnstatusid_isfinal boolean, winscreenid int, taxreturnstatusid_isnotopen boolean, taxreturnfullname varchar, fbarfiledynanswerid int, fbarfilingreqynanswerid int, hastaxreturnfile_fincen114 boolean, versionno int, usdtotalhighestpeakbalance numeric, usdtotalyearendbalance numeric)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.fbarassetynanswerid::int AS fbarassetynanswerid,
           t.taxreturnid::int AS taxreturnid,
           t.foreignaccountynanswerid::int AS foreignaccountynanswerid,
           t.taxyear::int AS taxyear,
           t.taxreturntypeid::int AS taxreturntypeid,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           t.winscreenid::int AS winscreenid,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname,
           t.fbarfiledynanswerid::int AS fbarfiledynanswerid,
           t.fbarfilingreqynanswerid::int AS fbarfilingreqynanswerid,
           false AS hastaxreturnfile_fincen114,
           (SELECT tt.versionno FROM taxreturntype tt WHERE tt.taxreturntypeid = t.taxreturntypeid)::int AS versionno,
           telrarel_taxentitysum('usp_gettaxfbar_list', 'usdhighestpeakbalance', t.taxreturnid) AS usdtotalhighestpeakbalance,
           telrarel_taxentitysum('usp_gettaxfbar_list', 'usdyearendbalance', t.taxreturnid) AS usdtotalyearendbalance
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_FEIE (get-section)
CREATE FUNCTION usp_gettaxreturn_feie(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, feieyear int, feieynanswerid int, taxreturnid int, taxyear int, taxreturntypeid int, spousefeieyear int, spousefeieynanswerid int, isnotvalidnationality boolean, taxreturnstatusid_isfinal boolean, winscreenid int, taxreturnstatusid_isnotopen boolean, inclspouse_isno boolean, versionno int, taxreturnfullname varchar, isproformafeie boolean, isproformaspousefeie boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.feieyear::int AS feieyear,
           t.feieynanswerid::int AS feieynanswerid,
           t.taxreturnid::int AS taxreturnid,
           t.taxyear::int AS taxyear,
           t.taxreturntypeid::int AS taxreturntypeid,
           t.spousefeieyear::int AS spousefeieyear,
           t.spousefeieynanswerid::int AS spousefeieynanswerid,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           t.winscreenid::int AS winscreenid,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           COALESCE(t.inclspouseynanswerid = 2, false) AS inclspouse_isno,
           (SELECT tt.versionno FROM taxreturntype tt WHERE tt.taxreturntypeid = t.taxreturntypeid)::int AS versionno,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname,
           false AS isproformafeie,
           false AS isproformaspousefeie
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_FEIEExpense (get-section)
CREATE FUNCTION usp_gettaxreturn_feieexpense(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, feieexpenseynanswerid int, hastaxexpense_feie boolean, isnotvalidnationality boolean, taxreturnfullname varchar, taxreturnid int, taxreturnstatusid_isfinal boolean, taxreturnstatusid_isnotopen boolean, taxreturntypeid int, taxyear int, winscreenid int)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.feieexpenseynanswerid::int AS feieexpenseynanswerid,
           COALESCE(EXISTS (SELECT FROM taxexpense c WHERE c.taxreturnid = t.taxreturnid AND c.expensecategoryid = 3), false) AS hastaxexpense_feie,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname,
           t.taxreturnid::int AS taxreturnid,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           t.taxreturntypeid::int AS taxreturntypeid,
           t.taxyear::int AS taxyear,
           t.winscreenid::int AS winscreenid
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_FrontloadChecklistReport (get-report)
CREATE FUNCTION usp_gettaxreturn_frontloadchecklistreport(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (childtaxcreditnotes varchar, clientid int, clientname varchar, clientref varchar, countryname varchar, filingnotes varchar, filingstatusname varchar, firstname varchar, foreigntaxnotes varchar, foreigntaxstatusname varchar, lastname varchar, residencenotes varchar, residencestatusname varchar, taxreturnid int, taxreturnnotes varchar, taxyear int, adminuserdisplayname varchar, capitalgainqty int, fbarqty int, form3520qty int, form5471qty int, form8621qty int, form8858qty int, form8865qty int, form8938qty int, ftcpaymenttypename varchar, isstreamlineprocess boolean, istreatyresourcing boolean, officename varchar, projectcomplexityname varchar, rentalpropertyqty int, selfemploymentqty int, signeruserdisplayname varchar, taxcontactuserdisplayname varchar, taxreturntypename varchar, missinginfonotes varchar, capitalgain_ynanswername varchar, fbar_ynanswername varchar, form3520_ynanswername varchar, form5471_ynanswername varchar, form8621_ynanswername varchar, form8858_ynanswername varchar, form8865_ynanswername varchar, form8938_ynanswername varchar, otherfile_ynanswername varchar, rentalpropert_ynanswername varchar, selfemployment_ynanswername varchar, statefiling_ynanswername varchar, childtaxcreditstatusname varchar, workflowtypeid int, irsconsent2_ynanswername varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.childtaxcreditnotes::varchar AS childtaxcreditnotes,
           t.clientid::int AS clientid,
           concat_ws(' ', j1.firstname, j1.lastname)::varchar AS clientname,
           j2.clientref::varchar AS clientref,
           j3.countryname::varchar AS countryname,
           t.filingnotes::varchar AS filingnotes,
           j4.filingstatusname::varchar AS filingstatusname,
           t.firstname::varchar AS firstname,
           t.foreigntaxnotes::varchar AS foreigntaxnotes,
           j5.foreigntaxstatusname::varchar AS foreigntaxstatusname,
           t.lastname::varchar AS lastname,
           t.residencenotes::varchar AS residencenotes,
           j6.residencestatusname::varchar AS residencestatusname,
           t.taxreturnid::int AS taxreturnid,
           t.taxreturnnotes::varchar AS taxreturnnotes,
           t.taxyear::int AS taxyear,
           telrarel_userdisplayname(j2.adminuid) AS adminuserdisplayname,
           t.capitalgainqty::int AS capitalgainqty,
           t.fbarqty::int AS fbarqty,
           t.form3520qty::int AS form3520qty,
           t.form5471qty::int AS form5471qty,
           t.form8621qty::int AS form8621qty,
           t.form8858qty::int AS form8858qty,
           t.form8865qty::int AS form8865qty,
           t.form8938qty::int AS form8938qty,
           j7.ftcpaymenttypename::varchar AS ftcpaymenttypename,
           COALESCE(t.isstreamlineprocess, false) AS isstreamlineprocess,
           COALESCE(t.istreatyresourcing, false) AS istreatyresourcing,
           telrarel_officename(j2.officeid) AS officename,
           j8.projectcomplexityname::varchar AS projectcomplexityname,
           t.rentalpropertyqty::int AS rentalpropertyqty,
           t.selfemploymentqty::int AS selfemploymentqty,
           (SELECT telrarel_userdisplayname(p.teammemberuid) FROM project p WHERE p.clientid = t.clientid AND p.teamroleid = 5 AND t.taxyear BETWEEN COALESCE(p.taxyearfrom, t.taxyear) AND COALESCE(p.taxyearto, t.taxyear) ORDER BY p.projectid DESC LIMIT 1) AS signeruserdisplayname,
           telrarel_userdisplayname(j2.taxcontactuid) AS taxcontactuserdisplayname,
           j9.taxreturntypename::varchar AS taxreturntypename,
           t.missinginfonotes::varchar AS missinginfonotes,
           telrarel_ynanswername(t.capitalgainynanswerid) AS capitalgain_ynanswername,
           telrarel_ynanswername(t.fbarynanswerid) AS fbar_ynanswername,
           telrarel_ynanswername(t.form3520ynanswerid) AS form3520_ynanswername,
           telrarel_ynanswername(t.form5471ynanswerid) AS form5471_ynanswername,
           telrarel_ynanswername(t.form8621ynanswerid) AS form8621_ynanswername,
           telrarel_ynanswername(t.form8858ynanswerid) AS form8858_ynanswername,
           telrarel_ynanswername(t.form8865ynanswerid) AS form8865_ynanswername,
           telrarel_ynanswername(t.form8938ynanswerid) AS form8938_ynanswername,
           telrarel_ynanswername(t.otherfileynanswerid) AS otherfile_ynanswername,
           telrarel_ynanswername(t.rentalpropertyynanswerid) AS rentalpropert_ynanswername,
           telrarel_ynanswername(t.selfemploymentynanswerid) AS selfemployment_ynanswername,
           telrarel_ynanswername(t.statefilingynanswerid) AS statefiling_ynanswername,
           (SELECT x.taxcreditstatusname FROM taxcreditstatus x WHERE x.taxcreditstatusid = t.childtaxcreditstatusid)::varchar AS childtaxcreditstatusname,
           t.workflowtypeid::int AS workflowtypeid,
           telrarel_ynanswername(t.irsconsent2ynanswerid) AS irsconsent2_ynanswername
    FROM taxreturn t
    LEFT JOIN client j1 ON j1.clientid = t.clientid
    LEFT JOIN client j2 ON j2.clientid = t.clientid
    LEFT JOIN country j3 ON j3.countryid = t.countryid
    LEFT JOIN filingstatus j4 ON j4.filingstatusid = t.filingstatusid
    LEFT JOIN foreigntaxstatus j5 ON j5.foreigntaxstatusid = t.foreigntaxstatusid
    LEFT JOIN residencestatus j6 ON j6.residencestatusid = t.residencestatusid
    LEFT JOIN ftcpaymenttype j7 ON j7.ftcpaymenttypeid = t.ftcpaymenttypeid
    LEFT JOIN projectcomplexity j8 ON j8.projectcomplexityid = t.projectcomplexityid
    LEFT JOIN taxreturntype j9 ON j9.taxreturntypeid = t.taxreturntypeid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_Gift (get-section)
CREATE FUNCTION usp_gettaxreturn_gift(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, givengiftynanswerid int, receivedcorporategiftynanswerid int, receivedgiftynanswerid int, taxreturnid int, hastaxgift_fromcorp boolean, hastaxgift_fromperson boolean, hastaxgift_toperson boolean, taxyear int, taxreturntypeid int, isnotvalidnationality boolean, taxreturnstatusid_isfinal boolean, winscreenid int, taxreturnstatusid_isnotopen boolean, taxreturnfullname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.givengiftynanswerid::int AS givengiftynanswerid,
           t.receivedcorporategiftynanswerid::int AS receivedcorporategiftynanswerid,
           t.receivedgiftynanswerid::int AS receivedgiftynanswerid,
           t.taxreturnid::int AS taxreturnid,
           EXISTS (SELECT FROM taxgift c WHERE c.taxreturnid = t.taxreturnid AND c.isfromcorp) AS hastaxgift_fromcorp,
           EXISTS (SELECT FROM taxgift c WHERE c.taxreturnid = t.taxreturnid AND NOT c.isfromcorp AND NOT c.istoperson) AS hastaxgift_fromperson,
           EXISTS (SELECT FROM taxgift c WHERE c.taxreturnid = t.taxreturnid AND c.istoperson) AS hastaxgift_toperson,
           t.taxyear::int AS taxyear,
           t.taxreturntypeid::int AS taxreturntypeid,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           t.winscreenid::int AS winscreenid,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_Health (get-section)
CREATE FUNCTION usp_gettaxreturn_health(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (healthynanswerid int, taxreturnid int, clientid int, hastaxreturnfile_health boolean, taxyear int, taxreturntypeid int, isnotvalidnationality boolean, taxreturnstatusid_isfinal boolean, winscreenid int, taxreturnstatusid_isnotopen boolean, taxreturnfullname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.healthynanswerid::int AS healthynanswerid,
           t.taxreturnid::int AS taxreturnid,
           t.clientid::int AS clientid,
           false AS hastaxreturnfile_health,
           t.taxyear::int AS taxyear,
           t.taxreturntypeid::int AS taxreturntypeid,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           t.winscreenid::int AS winscreenid,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_HomeHistory (get-section)
CREATE FUNCTION usp_gettaxreturn_homehistory(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, hastaxhomehistory boolean, isnotvalidnationality boolean, taxreturnid int, taxreturnstatusid_isfinal boolean, taxreturnstatusid_isnotopen boolean, taxreturntypeid int, taxyear int, winscreenid int)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           COALESCE(EXISTS (SELECT FROM taxhomehistory c WHERE c.taxreturnid = t.taxreturnid), false) AS hastaxhomehistory,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           t.taxreturnid::int AS taxreturnid,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           t.taxreturntypeid::int AS taxreturntypeid,
           t.taxyear::int AS taxyear,
           t.winscreenid::int AS winscreenid
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_Household (get-section)
CREATE FUNCTION usp_gettaxreturn_household(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, householdynanswerid int, taxreturnid int, hastaxhousehold boolean, taxyear int, taxreturntypeid int, isnotvalidnationality boolean, taxreturnstatusid_isfinal boolean, winscreenid int, taxreturnstatusid_isnotopen boolean, taxreturnfullname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.householdynanswerid::int AS householdynanswerid,
           t.taxreturnid::int AS taxreturnid,
           COALESCE(EXISTS (SELECT FROM taxhousehold c WHERE c.taxreturnid = t.taxreturnid), false) AS hastaxhousehold,
           t.taxyear::int AS taxyear,
           t.taxreturntypeid::int AS taxreturntypeid,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           t.winscreenid::int AS winscreenid,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_HSAContribution (get-section)
CREATE FUNCTION usp_gettaxreturn_hsacontribution(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, hsacontributionamt numeric, hsacontributionynanswerid int, hsacoveragetypeid int, taxreturnid int, taxreturntypeid int, taxyear int, isnotvalidnationality boolean, taxreturnstatusid_isfinal boolean, winscreenid int, taxreturnstatusid_isnotopen boolean, taxreturnfullname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.hsacontributionamt::numeric AS hsacontributionamt,
           t.hsacontributionynanswerid::int AS hsacontributionynanswerid,
           t.hsacoveragetypeid::int AS hsacoveragetypeid,
           t.taxreturnid::int AS taxreturnid,
           t.taxreturntypeid::int AS taxreturntypeid,
           t.taxyear::int AS taxyear,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           t.winscreenid::int AS winscreenid,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_HSADistribution (get-section)
CREATE FUNCTION usp_gettaxreturn_hsadistribution(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, hsadistributionexpenseamt numeric, hsadistributionynanswerid int, taxreturnid int, taxreturntypeid int, taxyear int, hastaxreturnfile_hsadistribution boolean, isnotvalidnationality boolean, taxreturnstatusid_isfinal boolean, winscreenid int, taxreturnstatusid_isnotopen boolean, taxreturnfullname varchar, hsadistributionprioryearexpenseamt numeric)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.hsadistributionexpenseamt::numeric AS hsadistributionexpenseamt,
           t.hsadistributionynanswerid::int AS hsadistributionynanswerid,
           t.taxreturnid::int AS taxreturnid,
           t.taxreturntypeid::int AS taxreturntypeid,
           t.taxyear::int AS taxyear,
           false AS hastaxreturnfile_hsadistribution,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           t.winscreenid::int AS winscreenid,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname,
           (SELECT p.hsadistributionexpenseamt FROM taxreturn p WHERE p.clientid = t.clientid AND p.taxyear = t.taxyear - 1 ORDER BY p.taxreturnid DESC LIMIT 1)::numeric AS hsadistributionprioryearexpenseamt
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_IPPIN (get-section)
CREATE FUNCTION usp_gettaxreturn_ippin(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, inclspouse_isno boolean, ippin varchar, ippinynanswerid int, isnotvalidnationality boolean, spouseippin varchar, spouseippinynanswerid int, taxreturnid int, taxreturnstatusid_isfinal boolean, taxreturnstatusid_isnotopen boolean, taxreturntypeid int, taxyear int, winscreenid int, taxreturntypefullname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           COALESCE(t.inclspouseynanswerid = 2, false) AS inclspouse_isno,
           t.ippin::varchar AS ippin,
           t.ippinynanswerid::int AS ippinynanswerid,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           t.spouseippin::varchar AS spouseippin,
           t.spouseippinynanswerid::int AS spouseippinynanswerid,
           t.taxreturnid::int AS taxreturnid,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           t.taxreturntypeid::int AS taxreturntypeid,
           t.taxyear::int AS taxyear,
           t.winscreenid::int AS winscreenid,
           telrarel_taxreturntypefullname(t.taxreturntypeid) AS taxreturntypefullname
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_IRAAccount (get-section)
CREATE FUNCTION usp_gettaxreturn_iraaccount(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, iraaccountynanswerid int, taxreturnid int, taxyear int, taxreturntypeid int, iradataynanswerid int, hastaxiracontribution boolean, isnotvalidnationality boolean, taxreturnstatusid_isfinal boolean, winscreenid int, taxreturnstatusid_isnotopen boolean, taxreturnfullname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.iraaccountynanswerid::int AS iraaccountynanswerid,
           t.taxreturnid::int AS taxreturnid,
           t.taxyear::int AS taxyear,
           t.taxreturntypeid::int AS taxreturntypeid,
           t.iradataynanswerid::int AS iradataynanswerid,
           COALESCE(EXISTS (SELECT FROM taxiracontribution c WHERE c.taxreturnid = t.taxreturnid), false) AS hastaxiracontribution,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           t.winscreenid::int AS winscreenid,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_IRSConsent1 (get-section)
CREATE FUNCTION usp_gettaxreturn_irsconsent1(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, irsconsent1datetime timestamp, irsconsent1firstname varchar, irsconsent1lastname varchar, irsconsent1ynanswerid int, taxreturnfullname varchar, taxreturnid int, taxreturnstatusid_isfinal boolean, taxreturnstatusid_isnotopen boolean, taxreturntypeid int, winscreenid int, versionno int, hasconsent boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.irsconsent1datetime::timestamp AS irsconsent1datetime,
           t.irsconsent1firstname::varchar AS irsconsent1firstname,
           t.irsconsent1lastname::varchar AS irsconsent1lastname,
           t.irsconsent1ynanswerid::int AS irsconsent1ynanswerid,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname,
           t.taxreturnid::int AS taxreturnid,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           t.taxreturntypeid::int AS taxreturntypeid,
           t.winscreenid::int AS winscreenid,
           (SELECT tt.versionno FROM taxreturntype tt WHERE tt.taxreturntypeid = t.taxreturntypeid)::int AS versionno,
           COALESCE(t.consentynanswerid = 1, false) AS hasconsent
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_IRSConsent2 (get-section)
CREATE FUNCTION usp_gettaxreturn_irsconsent2(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, irsconsent2firstname varchar, irsconsent2lastname varchar, irsconsent2ynanswerid int, taxreturnfullname varchar, taxreturnid int, taxreturnstatusid_isfinal boolean, taxreturnstatusid_isnotopen boolean, taxreturntypeid int, winscreenid int, versionno int, hasconsent boolean, irsconsent2datetime timestamp)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.irsconsent2firstname::varchar AS irsconsent2firstname,
           t.irsconsent2lastname::varchar AS irsconsent2lastname,
           t.irsconsent2ynanswerid::int AS irsconsent2ynanswerid,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname,
           t.taxreturnid::int AS taxreturnid,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           t.taxreturntypeid::int AS taxreturntypeid,
           t.winscreenid::int AS winscreenid,
           (SELECT tt.versionno FROM taxreturntype tt WHERE tt.taxreturntypeid = t.taxreturntypeid)::int AS versionno,
           COALESCE(t.consentynanswerid = 1, false) AS hasconsent,
           t.irsconsent2datetime::timestamp AS irsconsent2datetime
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_IRSStimulusPayment (get-section)
CREATE FUNCTION usp_gettaxreturn_irsstimuluspayment(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, irsnotice1444ynanswerid int, irsstimulus2ndpaymentynanswerid int, irsstimuluspaymentynanswerid int, taxreturnid int, taxreturntypeid int, taxyear int, hastaxreturnfile_irsnotice1444 boolean, irsstimulus2ndpaymentamt numeric, irsstimuluspaymentamt numeric, isnotvalidnationality boolean, taxreturnstatusid_isfinal boolean, winscreenid int, taxreturnstatusid_isnotopen boolean, taxreturnfullname varchar, irsstimulus3rdpaymentamt numeric, irsstimulus3rdpaymentynanswerid int)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.irsnotice1444ynanswerid::int AS irsnotice1444ynanswerid,
           t.irsstimulus2ndpaymentynanswerid::int AS irsstimulus2ndpaymentynanswerid,
           t.irsstimuluspaymentynanswerid::int AS irsstimuluspaymentynanswerid,
           t.taxreturnid::int AS taxreturnid,
           t.taxreturntypeid::int AS taxreturntypeid,
           t.taxyear::int AS taxyear,
           false AS hastaxreturnfile_irsnotice1444,
           t.irsstimulus2ndpaymentamt::numeric AS irsstimulus2ndpaymentamt,
           t.irsstimuluspaymentamt::numeric AS irsstimuluspaymentamt,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           t.winscreenid::int AS winscreenid,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname,
           t.irsstimulus3rdpaymentamt::numeric AS irsstimulus3rdpaymentamt,
           t.irsstimulus3rdpaymentynanswerid::int AS irsstimulus3rdpaymentynanswerid
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_ISA (get-section)
CREATE FUNCTION usp_gettaxreturn_isa(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, isanotes varchar, isatypeid int, isaynanswerid int, taxreturnid int, taxyear int, taxreturntypeid int, isnotvalidnationality boolean, taxreturnstatusid_isfinal boolean, versionno int, winscreenid int, taxreturnstatusid_isnotopen boolean, taxreturnfullname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.isanotes::varchar AS isanotes,
           t.isatypeid::int AS isatypeid,
           t.isaynanswerid::int AS isaynanswerid,
           t.taxreturnid::int AS taxreturnid,
           t.taxyear::int AS taxyear,
           t.taxreturntypeid::int AS taxreturntypeid,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           (SELECT tt.versionno FROM taxreturntype tt WHERE tt.taxreturntypeid = t.taxreturntypeid)::int AS versionno,
           t.winscreenid::int AS winscreenid,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_IsConfirmNotification (get-report)
CREATE FUNCTION usp_gettaxreturn_isconfirmnotification()
RETURNS TABLE (clientname varchar, compositeemailremoteserverid int, emailaddress varchar, officename varchar, taxreturnfullname varchar, taxreturnid int, taxreturnstatusname varchar, taxreturntypename varchar, taxyear int, workflowtypeid int)
LANGUAGE sql STABLE AS $$
    -- the submitted returns whose office has not yet been told, each under its client's or
    -- office's mail server, as the other mailers send
    SELECT concat_ws(' ', j1.firstname, j1.lastname)::varchar AS clientname,
           COALESCE(t.compositeemailremoteserverid, t.emailremoteserverid, j1.emailremoteserverid, o.emailremoteserverid, 1)::int AS compositeemailremoteserverid,
           COALESCE(NULLIF(j1.emailaddress, ''), j1.compositeemailaddress)::varchar AS emailaddress,
           telrarel_officename(j1.officeid) AS officename,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname,
           t.taxreturnid::int AS taxreturnid,
           j3.taxreturnstatusname::varchar AS taxreturnstatusname,
           j4.taxreturntypename::varchar AS taxreturntypename,
           t.taxyear::int AS taxyear,
           COALESCE(t.workflowtypeid, j1.workflowtypeid, o.workflowtypeid)::int AS workflowtypeid
    FROM taxreturn t
    LEFT JOIN client j1 ON j1.clientid = t.clientid
    LEFT JOIN office o ON o.officeid = j1.officeid
    LEFT JOIN taxreturnstatus j3 ON j3.taxreturnstatusid = t.taxreturnstatusid
    LEFT JOIN taxreturntype j4 ON j4.taxreturntypeid = t.taxreturntypeid
    WHERE t.isconfirmnotification
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_IsConsentEmailRequired (get-section)
CREATE FUNCTION usp_gettaxreturn_isconsentemailrequired(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientname varchar, companyname varchar, emailaddress varchar, emailremoteserverid int, firstname varchar, iseustserviceline boolean, officephoneno varchar, replytodisplayname varchar, replytoemailaddress varchar, taxreturnid int, taxyear int, workflowtypename varchar)
LANGUAGE sql STABLE AS $$
    -- each return under its client's office workflow (company) and mail server, replying to that
    -- server's sender, as the tax return reminder does
    SELECT concat_ws(' ', j1.firstname, j1.lastname)::varchar AS clientname,
           COALESCE(j2.companyname, cf.appnamespace)::varchar AS companyname,
           COALESCE(NULLIF(j1.emailaddress, ''), j1.compositeemailaddress)::varchar AS emailaddress,
           rs.remoteserverid::int AS emailremoteserverid,
           t.firstname::varchar AS firstname,
           COALESCE(o.iseust, false) AS iseustserviceline,
           o.phoneno::varchar AS officephoneno,
           COALESCE(rs.displayname, cf.appnamespace)::varchar AS replytodisplayname,
           rs.username::varchar AS replytoemailaddress,
           t.taxreturnid::int AS taxreturnid,
           t.taxyear::int AS taxyear,
           j2.workflowtypename::varchar AS workflowtypename
    FROM taxreturn t
    LEFT JOIN client j1 ON j1.clientid = t.clientid
    LEFT JOIN office o ON o.officeid = j1.officeid
    LEFT JOIN workflowtype j2 ON j2.workflowtypeid = COALESCE(t.workflowtypeid, j1.workflowtypeid, o.workflowtypeid)
    LEFT JOIN remoteserver rs ON rs.remoteserverid = COALESCE(t.emailremoteserverid, j1.emailremoteserverid, o.emailremoteserverid, 1)
    CROSS JOIN (SELECT x.appnamespace FROM config x ORDER BY x.configid LIMIT 1) cf
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
      -- the returns whose terms consent is Yes and whose consent email has not been sent
      AND t.termsconsentynanswerid = 1 AND t.consentemailsentdatetime IS NULL
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_LastTaxFileYear (get-section)
CREATE FUNCTION usp_gettaxreturn_lasttaxfileyear(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, lasttaxfileyeartext varchar, lasttaxfileyeartypeid int, taxfilebyid int, taxreturnid int, hastaxreturnfile_lasttaxfileyear boolean, taxyear int, taxreturntypeid int, isnotvalidnationality boolean, taxreturnstatusid_isfinal boolean, winscreenid int, taxreturnstatusid_isnotopen boolean, taxreturnfullname varchar, workflowtypeid int)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.lasttaxfileyeartext::varchar AS lasttaxfileyeartext,
           t.lasttaxfileyeartypeid::int AS lasttaxfileyeartypeid,
           t.taxfilebyid::int AS taxfilebyid,
           t.taxreturnid::int AS taxreturnid,
           false AS hastaxreturnfile_lasttaxfileyear,
           t.taxyear::int AS taxyear,
           t.taxreturntypeid::int AS taxreturntypeid,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           t.winscreenid::int AS winscreenid,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname,
           COALESCE(t.workflowtypeid, (SELECT COALESCE(c.workflowtypeid, o.workflowtypeid) FROM client c LEFT JOIN office o ON o.officeid = c.officeid WHERE c.clientid = t.clientid))::int AS workflowtypeid
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_LifeInsurance (get-section)
CREATE FUNCTION usp_gettaxreturn_lifeinsurance(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, lifeinsurancenotes varchar, lifeinsurancetypeid int, lifeinsuranceynanswerid int, taxreturnid int, taxyear int, taxreturntypeid int, isnotvalidnationality boolean, taxreturnstatusid_isfinal boolean, versionno int, winscreenid int, taxreturnstatusid_isnotopen boolean, taxreturnfullname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.lifeinsurancenotes::varchar AS lifeinsurancenotes,
           t.lifeinsurancetypeid::int AS lifeinsurancetypeid,
           t.lifeinsuranceynanswerid::int AS lifeinsuranceynanswerid,
           t.taxreturnid::int AS taxreturnid,
           t.taxyear::int AS taxyear,
           t.taxreturntypeid::int AS taxreturntypeid,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           (SELECT tt.versionno FROM taxreturntype tt WHERE tt.taxreturntypeid = t.taxreturntypeid)::int AS versionno,
           t.winscreenid::int AS winscreenid,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_List (get-list)
CREATE FUNCTION usp_gettaxreturn_list(
    p_taxyear int DEFAULT NULL,
    p_clientid int DEFAULT NULL,
    p_frontloaderuid int DEFAULT NULL,
    p_taxreturntypeid int DEFAULT NULL,
    p_filtertaxreturnstatusid int DEFAULT NULL,
    p_salespersonuid int DEFAULT NULL,
    p_officeid int DEFAULT NULL)
RETURNS TABLE (emailaddress varchar, taxreturnid int, displayname varchar, taxyear int, taxreturnstatusname varchar, trafficlightid int, clientid int, taxreturnfilecount int, clientref varchar, frontloaderuid int, taxreturntypeid int, filtertaxreturnstatusid int, frontloaderuserdisplayname varchar, taxreturntypefullname varchar, salespersonuid int, confirmeddatetime timestamp, starteddate date, hasproformadata boolean, officeid int, officename varchar)
LANGUAGE sql STABLE AS $$
    SELECT COALESCE(NULLIF(j1.emailaddress, ''), j1.compositeemailaddress)::varchar AS emailaddress,
           t.taxreturnid::int AS taxreturnid,
           concat_ws(' ', j1.firstname, j1.lastname)::varchar AS displayname,
           t.taxyear::int AS taxyear,
           j2.taxreturnstatusname::varchar AS taxreturnstatusname,
           telrarel_taxreturntrafficlightid(t.taxreturnstatusid) AS trafficlightid,
           t.clientid::int AS clientid,
           (SELECT count(*) FROM taxreturnfile c WHERE c.taxreturnid = t.taxreturnid)::int AS taxreturnfilecount,
           j1.clientref::varchar AS clientref,
           t.frontloaderuid::int AS frontloaderuid,
           t.taxreturntypeid::int AS taxreturntypeid,
           t.taxreturnstatusid::int AS filtertaxreturnstatusid,
           j3.displayname::varchar AS frontloaderuserdisplayname,
           telrarel_taxreturntypefullname(t.taxreturntypeid) AS taxreturntypefullname,
           j1.salespersonuid::int AS salespersonuid,
           t.confirmeddatetime::timestamp AS confirmeddatetime,
           t.starteddate::date AS starteddate,
           COALESCE(t.proformaynanswerid = 1, false) AS hasproformadata,
           j1.officeid::int AS officeid,
           telrarel_officename(j1.officeid) AS officename
    FROM taxreturn t
    LEFT JOIN client j1 ON j1.clientid = t.clientid
    LEFT JOIN taxreturnstatus j2 ON j2.taxreturnstatusid = t.taxreturnstatusid
    LEFT JOIN dbuser j3 ON j3.dbuserid = t.frontloaderuid
    WHERE (p_taxyear IS NULL OR t.taxyear = p_taxyear)
      AND (p_clientid IS NULL OR t.clientid = p_clientid)
      AND (p_frontloaderuid IS NULL OR t.frontloaderuid = p_frontloaderuid)
      AND (p_taxreturntypeid IS NULL OR t.taxreturntypeid = p_taxreturntypeid)
      AND (p_filtertaxreturnstatusid IS NULL OR t.taxreturnstatusid = p_filtertaxreturnstatusid
           OR (p_filtertaxreturnstatusid = -1 AND COALESCE(t.taxreturnstatusid, 1) <> 3))
      AND (p_salespersonuid IS NULL OR j1.salespersonuid = p_salespersonuid)
      AND (p_officeid IS NULL OR j1.officeid = p_officeid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_MaritalStatus (get-section)
CREATE FUNCTION usp_gettaxreturn_maritalstatus(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (inclspouseynanswerid int, maritalstatusid int, maritalstatustext varchar, spousedeductionid int, spousegreencardynanswerid int, taxreturnid int, clientid int, spousebirthdate date, spousefirstname varchar, spouselastname varchar, taxyear int, taxreturntypeid int, spouseamericanorgreencardynanswerid int, spouseemailaddress varchar, spouseforeignincomeynanswerid int, spouselivedusenddate date, spouselivedusstartdate date, spouselivedusynanswerid int, spousemiddlename varchar, spousenationalitycountry1id int, spousenationalitycountry2id int, spousenationalitycountry3id int, spousenationalitytypeid int, spouseoccupation varchar, spousevisatypeid int, isnotvalidnationality boolean, taxreturnstatusid_isfinal boolean, versionno int, winscreenid int, taxreturnstatusid_isnotopen boolean, taxreturnfullname varchar, spouselivedwithenddate date, spouselivedwithid int, spouselivedwithstartdate date, isproformamaritalstatus boolean, hasproformadata boolean, spousevisatypetext varchar, isplaceholderspousesocialsecurityno boolean, compositespousesocialsecurityno varchar, hasprevyearmaritalstatusdata boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.inclspouseynanswerid::int AS inclspouseynanswerid,
           t.maritalstatusid::int AS maritalstatusid,
           t.maritalstatustext::varchar AS maritalstatustext,
           t.spousedeductionid::int AS spousedeductionid,
           t.spousegreencardynanswerid::int AS spousegreencardynanswerid,
           t.taxreturnid::int AS taxreturnid,
           t.clientid::int AS clientid,
           t.spousebirthdate::date AS spousebirthdate,
           t.spousefirstname::varchar AS spousefirstname,
           t.spouselastname::varchar AS spouselastname,
           t.taxyear::int AS taxyear,
           t.taxreturntypeid::int AS taxreturntypeid,
           t.spouseamericanorgreencardynanswerid::int AS spouseamericanorgreencardynanswerid,
           t.spouseemailaddress::varchar AS spouseemailaddress,
           t.spouseforeignincomeynanswerid::int AS spouseforeignincomeynanswerid,
           t.spouselivedusenddate::date AS spouselivedusenddate,
           t.spouselivedusstartdate::date AS spouselivedusstartdate,
           t.spouselivedusynanswerid::int AS spouselivedusynanswerid,
           t.spousemiddlename::varchar AS spousemiddlename,
           t.spousenationalitycountry1id::int AS spousenationalitycountry1id,
           t.spousenationalitycountry2id::int AS spousenationalitycountry2id,
           t.spousenationalitycountry3id::int AS spousenationalitycountry3id,
           t.spousenationalitytypeid::int AS spousenationalitytypeid,
           t.spouseoccupation::varchar AS spouseoccupation,
           t.spousevisatypeid::int AS spousevisatypeid,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           (SELECT tt.versionno FROM taxreturntype tt WHERE tt.taxreturntypeid = t.taxreturntypeid)::int AS versionno,
           t.winscreenid::int AS winscreenid,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname,
           t.spouselivedwithenddate::date AS spouselivedwithenddate,
           t.spouselivedwithid::int AS spouselivedwithid,
           t.spouselivedwithstartdate::date AS spouselivedwithstartdate,
           COALESCE(t.isproformamaritalstatus, false) AS isproformamaritalstatus,
           false AS hasproformadata,
           t.spousevisatypetext::varchar AS spousevisatypetext,
           false AS isplaceholderspousesocialsecurityno,
           t.compositespousesocialsecurityno::varchar AS compositespousesocialsecurityno,
           false AS hasprevyearmaritalstatusdata
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_Nationality (get-section)
CREATE FUNCTION usp_gettaxreturn_nationality(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (greencardynanswerid int, nationalitycountry1id int, nationalitycountry2id int, nationalitycountry3id int, nationalitytypeid int, taxreturnid int, usincomeynanswerid int, clientid int, visatypeid int, taxyear int, taxreturntypeid int, expatriatedynanswerid int, livedusenddate date, livedusstartdate date, livedusynanswerid int, versionno int, taxreturnstatusid_isfinal boolean, winscreenid int, userdependentynanswerid int, taxreturnstatusid_isnotopen boolean, taxreturnfullname varchar, isproformanationality boolean, visatypetext varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.greencardynanswerid::int AS greencardynanswerid,
           t.nationalitycountry1id::int AS nationalitycountry1id,
           t.nationalitycountry2id::int AS nationalitycountry2id,
           t.nationalitycountry3id::int AS nationalitycountry3id,
           t.nationalitytypeid::int AS nationalitytypeid,
           t.taxreturnid::int AS taxreturnid,
           t.usincomeynanswerid::int AS usincomeynanswerid,
           t.clientid::int AS clientid,
           t.visatypeid::int AS visatypeid,
           t.taxyear::int AS taxyear,
           t.taxreturntypeid::int AS taxreturntypeid,
           t.expatriatedynanswerid::int AS expatriatedynanswerid,
           t.livedusenddate::date AS livedusenddate,
           t.livedusstartdate::date AS livedusstartdate,
           t.livedusynanswerid::int AS livedusynanswerid,
           (SELECT tt.versionno FROM taxreturntype tt WHERE tt.taxreturntypeid = t.taxreturntypeid)::int AS versionno,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           t.winscreenid::int AS winscreenid,
           t.userdependentynanswerid::int AS userdependentynanswerid,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname,
           COALESCE(t.isproformanationality, false) AS isproformanationality,
           t.visatypetext::varchar AS visatypetext
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_NonUSCapitalGainNonProperty (get-section)
CREATE FUNCTION usp_gettaxreturn_nonuscapitalgainnonproperty(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, nonuscapitalgainnonpropertyynanswerid int, taxreturnid int, hastaxcapitalgain boolean, taxyear int, taxreturntypeid int, isnotvalidnationality boolean, taxreturnstatusid_isfinal boolean, winscreenid int, taxreturnstatusid_isnotopen boolean, taxreturnfullname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.nonuscapitalgainnonpropertyynanswerid::int AS nonuscapitalgainnonpropertyynanswerid,
           t.taxreturnid::int AS taxreturnid,
           COALESCE(EXISTS (SELECT FROM taxcapitalgain c WHERE c.taxreturnid = t.taxreturnid), false) AS hastaxcapitalgain,
           t.taxyear::int AS taxyear,
           t.taxreturntypeid::int AS taxreturntypeid,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           t.winscreenid::int AS winscreenid,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_NonUSCompany (get-section)
CREATE FUNCTION usp_gettaxreturn_nonuscompany(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, nonuscompanynotes varchar, nonuscompanyynanswerid int, taxreturnid int, taxyear int, taxreturntypeid int, nonuscompany10percentynanswerid int, nonuscompany50percentynanswerid int, nonuscompanyacquiredthisyearynanswerid int, nonuscompanyfamilyacquiredthisyearynanswerid int, nonuscompanyfamilypercentid int, nonuscompanyfamilyynanswerid int, hastaxcompany boolean, isnotvalidnationality boolean, taxreturnstatusid_isfinal boolean, winscreenid int, taxreturnstatusid_isnotopen boolean, versionno int, taxreturnfullname varchar, nonuscompanyquestionnaireynanswerid int)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.nonuscompanynotes::varchar AS nonuscompanynotes,
           t.nonuscompanyynanswerid::int AS nonuscompanyynanswerid,
           t.taxreturnid::int AS taxreturnid,
           t.taxyear::int AS taxyear,
           t.taxreturntypeid::int AS taxreturntypeid,
           t.nonuscompany10percentynanswerid::int AS nonuscompany10percentynanswerid,
           t.nonuscompany50percentynanswerid::int AS nonuscompany50percentynanswerid,
           t.nonuscompanyacquiredthisyearynanswerid::int AS nonuscompanyacquiredthisyearynanswerid,
           t.nonuscompanyfamilyacquiredthisyearynanswerid::int AS nonuscompanyfamilyacquiredthisyearynanswerid,
           t.nonuscompanyfamilypercentid::int AS nonuscompanyfamilypercentid,
           t.nonuscompanyfamilyynanswerid::int AS nonuscompanyfamilyynanswerid,
           COALESCE(EXISTS (SELECT FROM taxcompany c WHERE c.taxreturnid = t.taxreturnid), false) AS hastaxcompany,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           t.winscreenid::int AS winscreenid,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           (SELECT tt.versionno FROM taxreturntype tt WHERE tt.taxreturntypeid = t.taxreturntypeid)::int AS versionno,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname,
           t.nonuscompanyquestionnaireynanswerid::int AS nonuscompanyquestionnaireynanswerid
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_NonUSDividend (get-section)
CREATE FUNCTION usp_gettaxreturn_nonusdividend(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, nonusdividendynanswerid int, taxreturnid int, taxyear int, taxreturntypeid int, isnotvalidnationality boolean, taxreturnstatusid_isfinal boolean, winscreenid int, taxreturnstatusid_isnotopen boolean, hastaxdividend_nonus boolean, taxreturnfullname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.nonusdividendynanswerid::int AS nonusdividendynanswerid,
           t.taxreturnid::int AS taxreturnid,
           t.taxyear::int AS taxyear,
           t.taxreturntypeid::int AS taxreturntypeid,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           t.winscreenid::int AS winscreenid,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           COALESCE(EXISTS (SELECT FROM taxdividend c WHERE c.taxreturnid = t.taxreturnid AND c.currencyid IS NOT NULL), false) AS hastaxdividend_nonus,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_NonUSEmployerPension (get-section)
CREATE FUNCTION usp_gettaxreturn_nonusemployerpension(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, nonusemployerpensionnotes varchar, nonusemployerpensionynanswerid int, taxreturnid int, taxyear int, taxreturntypeid int, isnotvalidnationality boolean, taxreturnstatusid_isfinal boolean, versionno int, winscreenid int, taxreturnstatusid_isnotopen boolean, taxreturnfullname varchar, nonusemployerpensioncontributiontypeid int)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.nonusemployerpensionnotes::varchar AS nonusemployerpensionnotes,
           t.nonusemployerpensionynanswerid::int AS nonusemployerpensionynanswerid,
           t.taxreturnid::int AS taxreturnid,
           t.taxyear::int AS taxyear,
           t.taxreturntypeid::int AS taxreturntypeid,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           (SELECT tt.versionno FROM taxreturntype tt WHERE tt.taxreturntypeid = t.taxreturntypeid)::int AS versionno,
           t.winscreenid::int AS winscreenid,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname,
           t.nonusemployerpensioncontributiontypeid::int AS nonusemployerpensioncontributiontypeid
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_NonUSEmployment (get-section)
CREATE FUNCTION usp_gettaxreturn_nonusemployment(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, nonusemploymentynanswerid int, taxreturnid int, taxyear int, taxreturntypeid int, isnotvalidnationality boolean, taxreturnstatusid_isfinal boolean, winscreenid int, hastaxemployer boolean, taxreturnstatusid_isnotopen boolean, taxreturnfullname varchar, usdtotalincomeamt numeric, usdtotaltaxamt numeric, nonusemploymentstockoptionfileynanswerid int, nonusemploymentstockoptionynanswerid int)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.nonusemploymentynanswerid::int AS nonusemploymentynanswerid,
           t.taxreturnid::int AS taxreturnid,
           t.taxyear::int AS taxyear,
           t.taxreturntypeid::int AS taxreturntypeid,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           t.winscreenid::int AS winscreenid,
           COALESCE(EXISTS (SELECT FROM taxemployer c WHERE c.taxreturnid = t.taxreturnid), false) AS hastaxemployer,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname,
           telrarel_taxentitysum('usp_gettaxemployment_list', 'usdincomeamt', t.taxreturnid) AS usdtotalincomeamt,
           telrarel_taxentitysum('usp_gettaxemployment_list', 'usdtaxamt', t.taxreturnid) AS usdtotaltaxamt,
           t.nonusemploymentstockoptionfileynanswerid::int AS nonusemploymentstockoptionfileynanswerid,
           t.nonusemploymentstockoptionynanswerid::int AS nonusemploymentstockoptionynanswerid
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_NonUSEmploymentIncome (get-section)
CREATE FUNCTION usp_gettaxreturn_nonusemploymentincome(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, hastaxemployment boolean, hastaxreturnfile_nonusemployment boolean, isnotvalidnationality boolean, taxreturnid int, taxreturnstatusid_isfinal boolean, taxreturntypeid int, taxyear int, winscreenid int, taxreturnstatusid_isnotopen boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           COALESCE(EXISTS (SELECT FROM taxemployment c WHERE c.taxreturnid = t.taxreturnid), false) AS hastaxemployment,
           false AS hastaxreturnfile_nonusemployment,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           t.taxreturnid::int AS taxreturnid,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           t.taxreturntypeid::int AS taxreturntypeid,
           t.taxyear::int AS taxyear,
           t.winscreenid::int AS winscreenid,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_NonUSEmploymentStockOption (get-section)
CREATE FUNCTION usp_gettaxreturn_nonusemploymentstockoption(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, isnotvalidnationality boolean, taxreturnid int, taxreturnstatusid_isfinal boolean, versionno int, taxreturnstatusid_isnotopen boolean, taxreturntypeid int, taxyear int, winscreenid int, hastaxemploymentstockoption_nonus boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           t.taxreturnid::int AS taxreturnid,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           (SELECT tt.versionno FROM taxreturntype tt WHERE tt.taxreturntypeid = t.taxreturntypeid)::int AS versionno,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           t.taxreturntypeid::int AS taxreturntypeid,
           t.taxyear::int AS taxyear,
           t.winscreenid::int AS winscreenid,
           COALESCE(EXISTS (SELECT FROM taxemploymentstockoption c WHERE c.taxreturnid = t.taxreturnid AND c.taxemployerid IS NOT NULL), false) AS hastaxemploymentstockoption_nonus
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_NonUSFund (get-section)
CREATE FUNCTION usp_gettaxreturn_nonusfund(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, nonusfundnotes varchar, nonusfundynanswerid int, taxreturnid int, taxyear int, taxreturntypeid int, isnotvalidnationality boolean, taxreturnstatusid_isfinal boolean, versionno int, winscreenid int, taxreturnstatusid_isnotopen boolean, taxreturnfullname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.nonusfundnotes::varchar AS nonusfundnotes,
           t.nonusfundynanswerid::int AS nonusfundynanswerid,
           t.taxreturnid::int AS taxreturnid,
           t.taxyear::int AS taxyear,
           t.taxreturntypeid::int AS taxreturntypeid,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           (SELECT tt.versionno FROM taxreturntype tt WHERE tt.taxreturntypeid = t.taxreturntypeid)::int AS versionno,
           t.winscreenid::int AS winscreenid,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_NonUSInterest (get-section)
CREATE FUNCTION usp_gettaxreturn_nonusinterest(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, nonusinterestynanswerid int, taxreturnid int, taxyear int, taxreturntypeid int, isnotvalidnationality boolean, taxreturnstatusid_isfinal boolean, winscreenid int, taxreturnstatusid_isnotopen boolean, hastaxinterest_nonus boolean, taxreturnfullname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.nonusinterestynanswerid::int AS nonusinterestynanswerid,
           t.taxreturnid::int AS taxreturnid,
           t.taxyear::int AS taxyear,
           t.taxreturntypeid::int AS taxreturntypeid,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           t.winscreenid::int AS winscreenid,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           EXISTS (SELECT FROM taxinterest c WHERE c.taxreturnid = t.taxreturnid AND c.currencyid IS NOT NULL) AS hastaxinterest_nonus,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_NonUSPartnership (get-section)
CREATE FUNCTION usp_gettaxreturn_nonuspartnership(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, nonuspartnershipnotes varchar, nonuspartnershipynanswerid int, taxreturnid int, taxyear int, taxreturntypeid int, isnotvalidnationality boolean, taxreturnstatusid_isfinal boolean, winscreenid int, taxreturnstatusid_isnotopen boolean, taxreturnfullname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.nonuspartnershipnotes::varchar AS nonuspartnershipnotes,
           t.nonuspartnershipynanswerid::int AS nonuspartnershipynanswerid,
           t.taxreturnid::int AS taxreturnid,
           t.taxyear::int AS taxyear,
           t.taxreturntypeid::int AS taxreturntypeid,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           t.winscreenid::int AS winscreenid,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_NonUSPrivatePension (get-section)
CREATE FUNCTION usp_gettaxreturn_nonusprivatepension(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, nonusprivatepensionnotes varchar, nonusprivatepensionynanswerid int, taxreturnid int, taxyear int, taxreturntypeid int, isnotvalidnationality boolean, taxreturnstatusid_isfinal boolean, versionno int, winscreenid int, taxreturnstatusid_isnotopen boolean, taxreturnfullname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.nonusprivatepensionnotes::varchar AS nonusprivatepensionnotes,
           t.nonusprivatepensionynanswerid::int AS nonusprivatepensionynanswerid,
           t.taxreturnid::int AS taxreturnid,
           t.taxyear::int AS taxyear,
           t.taxreturntypeid::int AS taxreturntypeid,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           (SELECT tt.versionno FROM taxreturntype tt WHERE tt.taxreturntypeid = t.taxreturntypeid)::int AS versionno,
           t.winscreenid::int AS winscreenid,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_NonUSSelfEmployment (get-section)
CREATE FUNCTION usp_gettaxreturn_nonusselfemployment(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, nonusselfemploymentynanswerid int, taxreturnid int, taxyear int, taxreturntypeid int, hastaxselfemployment_nonus boolean, winscreenid int, isnotvalidnationality boolean, taxreturnstatusid_isfinal boolean, taxreturnstatusid_isnotopen boolean, taxreturnfullname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.nonusselfemploymentynanswerid::int AS nonusselfemploymentynanswerid,
           t.taxreturnid::int AS taxreturnid,
           t.taxyear::int AS taxyear,
           t.taxreturntypeid::int AS taxreturntypeid,
           COALESCE(EXISTS (SELECT FROM taxselfemployment c WHERE c.taxreturnid = t.taxreturnid AND c.currencyid IS NOT NULL), false) AS hastaxselfemployment_nonus,
           t.winscreenid::int AS winscreenid,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_NonUSSelfEmploymentExpense (get-section)
CREATE FUNCTION usp_gettaxreturn_nonusselfemploymentexpense(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, taxreturnid int, taxyear int, taxreturntypeid int, isnotvalidnationality boolean, taxreturnstatusid_isfinal boolean, winscreenid int, taxreturnstatusid_isnotopen boolean, hastaxselfemploymentexpense_nonus boolean, hasproformadata boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.taxreturnid::int AS taxreturnid,
           t.taxyear::int AS taxyear,
           t.taxreturntypeid::int AS taxreturntypeid,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           t.winscreenid::int AS winscreenid,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           COALESCE(EXISTS (SELECT FROM taxselfemploymentexpense c WHERE c.taxreturnid = t.taxreturnid AND c.currencyid IS NOT NULL), false) AS hastaxselfemploymentexpense_nonus,
           false AS hasproformadata
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_NonUSSelfEmploymentVehicle (get-section)
CREATE FUNCTION usp_gettaxreturn_nonusselfemploymentvehicle(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, isnotvalidnationality boolean, taxreturnid int, taxreturnstatusid_isfinal boolean, taxreturnstatusid_isnotopen boolean, taxreturntypeid int, taxyear int, winscreenid int, hastaxselfemploymentvehicle_nonus boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           t.taxreturnid::int AS taxreturnid,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           t.taxreturntypeid::int AS taxreturntypeid,
           t.taxyear::int AS taxyear,
           t.winscreenid::int AS winscreenid,
           COALESCE(EXISTS (SELECT FROM taxselfemploymentvehicle c WHERE c.taxreturnid = t.taxreturnid AND EXISTS (SELECT FROM taxselfemployment s WHERE s.taxselfemploymentid = c.taxselfemploymentid AND s.currencyid IS NOT NULL)), false) AS hastaxselfemploymentvehicle_nonus
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_NonUSTaxPaid (get-section)
CREATE FUNCTION usp_gettaxreturn_nonustaxpaid(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, taxreturnid int, nonustaxynanswerid int, hastaxpayment_nonus boolean, taxyear int, taxreturntypeid int, nonustaxreturnynanswerid int, hastaxreturnfile_nonustaxpaiddocument boolean, isnotvalidnationality boolean, taxreturnstatusid_isfinal boolean, winscreenid int, taxreturnstatusid_isnotopen boolean, taxreturnfullname varchar, nonustaxreturnfileynanswerid int, versionno int)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.taxreturnid::int AS taxreturnid,
           t.nonustaxynanswerid::int AS nonustaxynanswerid,
           COALESCE(EXISTS (SELECT FROM taxpayment c WHERE c.taxreturnid = t.taxreturnid AND c.countryid IS NOT NULL), false) AS hastaxpayment_nonus,
           t.taxyear::int AS taxyear,
           t.taxreturntypeid::int AS taxreturntypeid,
           t.nonustaxreturnynanswerid::int AS nonustaxreturnynanswerid,
           false AS hastaxreturnfile_nonustaxpaiddocument,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           t.winscreenid::int AS winscreenid,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname,
           t.nonustaxreturnfileynanswerid::int AS nonustaxreturnfileynanswerid,
           (SELECT tt.versionno FROM taxreturntype tt WHERE tt.taxreturntypeid = t.taxreturntypeid)::int AS versionno
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_NonUSTrust (get-section)
CREATE FUNCTION usp_gettaxreturn_nonustrust(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, nonustrustynanswerid int, taxreturnid int, taxyear int, taxreturntypeid int, isnotvalidnationality boolean, taxreturnstatusid_isfinal boolean, winscreenid int, taxreturnstatusid_isnotopen boolean, taxreturnfullname varchar, nonustrustquestionnaireynanswerid int)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.nonustrustynanswerid::int AS nonustrustynanswerid,
           t.taxreturnid::int AS taxreturnid,
           t.taxyear::int AS taxyear,
           t.taxreturntypeid::int AS taxreturntypeid,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           t.winscreenid::int AS winscreenid,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname,
           t.nonustrustquestionnaireynanswerid::int AS nonustrustquestionnaireynanswerid
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_NonUSUnemploymentBenefit (get-section)
CREATE FUNCTION usp_gettaxreturn_nonusunemploymentbenefit(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, nonusunemploymentbenefitynanswerid int, taxreturnid int, taxreturntypeid int, taxyear int, hastaxunemploymentbenefit boolean, isnotvalidnationality boolean, taxreturnstatusid_isfinal boolean, winscreenid int, taxreturnstatusid_isnotopen boolean, taxreturnfullname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.nonusunemploymentbenefitynanswerid::int AS nonusunemploymentbenefitynanswerid,
           t.taxreturnid::int AS taxreturnid,
           t.taxreturntypeid::int AS taxreturntypeid,
           t.taxyear::int AS taxyear,
           COALESCE(EXISTS (SELECT FROM taxunemploymentbenefit c WHERE c.taxreturnid = t.taxreturnid), false) AS hastaxunemploymentbenefit,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           t.winscreenid::int AS winscreenid,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_OtherInfo (get-section)
CREATE FUNCTION usp_gettaxreturn_otherinfo(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, otherinfotext varchar, otherinfoynanswerid int, taxreturnid int, taxyear int, taxreturntypeid int, isnotvalidnationality boolean, taxreturnstatusid_isfinal boolean, otherfileynanswerid int, hastaxreturnfile_otherinfo boolean, versionno int, winscreenid int, taxreturnstatusid_isnotopen boolean, taxreturnfullname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.otherinfotext::varchar AS otherinfotext,
           t.otherinfoynanswerid::int AS otherinfoynanswerid,
           t.taxreturnid::int AS taxreturnid,
           t.taxyear::int AS taxyear,
           t.taxreturntypeid::int AS taxreturntypeid,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           t.otherfileynanswerid::int AS otherfileynanswerid,
           false AS hastaxreturnfile_otherinfo,
           (SELECT tt.versionno FROM taxreturntype tt WHERE tt.taxreturntypeid = t.taxreturntypeid)::int AS versionno,
           t.winscreenid::int AS winscreenid,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_PFIC (get-section)
CREATE FUNCTION usp_gettaxreturn_pfic(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, pficynanswerid int, taxreturnid int, taxreturntypeid int, taxyear int, isnotvalidnationality boolean, taxreturnstatusid_isfinal boolean, winscreenid int, taxreturnstatusid_isnotopen boolean, taxreturnfullname varchar, hastaxpfic boolean, pficcriteriaynanswerid int, pficstatementynanswerid int, versionno int, hastaxreturnfile_pficstatement boolean, hastaxreturnfile_qefstatement boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.pficynanswerid::int AS pficynanswerid,
           t.taxreturnid::int AS taxreturnid,
           t.taxreturntypeid::int AS taxreturntypeid,
           t.taxyear::int AS taxyear,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           t.winscreenid::int AS winscreenid,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname,
           COALESCE(EXISTS (SELECT FROM taxpfic c WHERE c.taxreturnid = t.taxreturnid), false) AS hastaxpfic,
           t.pficcriteriaynanswerid::int AS pficcriteriaynanswerid,
           t.pficstatementynanswerid::int AS pficstatementynanswerid,
           (SELECT tt.versionno FROM taxreturntype tt WHERE tt.taxreturntypeid = t.taxreturntypeid)::int AS versionno,
           false AS hastaxreturnfile_pficstatement,
           false AS hastaxreturnfile_qefstatement
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_PFICSale (get-section)
CREATE FUNCTION usp_gettaxreturn_pficsale(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, hastaxpficsale boolean, isnotvalidnationality boolean, taxreturnid int, taxreturnstatusid_isfinal boolean, taxreturnstatusid_isnotopen boolean, taxreturntypeid int, taxyear int, winscreenid int)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           COALESCE(EXISTS (SELECT FROM taxpficsale c WHERE c.taxreturnid = t.taxreturnid), false) AS hastaxpficsale,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           t.taxreturnid::int AS taxreturnid,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           t.taxreturntypeid::int AS taxreturntypeid,
           t.taxyear::int AS taxyear,
           t.winscreenid::int AS winscreenid
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_ProformaPendingList (get-report)
CREATE FUNCTION usp_gettaxreturn_proformapendinglist(
    p_taxyear int DEFAULT NULL,
    p_clientstatusid int DEFAULT NULL,
    p_taxcontactuid int DEFAULT NULL,
    p_dbsearchtext varchar DEFAULT NULL,
    p_officeid int DEFAULT NULL)
RETURNS TABLE (clientid int, clientref varchar, clientstatusname varchar, displayname varchar, taxreturnid int, taxyear int, trafficlightid int, addeddatetime timestamp, clientstatusid int, taxcontactuid int, emailaddress varchar, officeid int, officename varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           j1.clientref::varchar AS clientref,
           (SELECT x.clientstatusname FROM clientstatus x WHERE x.clientstatusid = CASE WHEN NOT COALESCE(j1.hasuser, false) THEN 3 WHEN j1.dbuserid IS NOT NULL AND (SELECT u.isactive FROM dbuser u WHERE u.dbuserid = j1.dbuserid) THEN 1 ELSE 2 END)::varchar AS clientstatusname,
           concat_ws(' ', j1.firstname, j1.lastname)::varchar AS displayname,
           t.taxreturnid::int AS taxreturnid,
           t.taxyear::int AS taxyear,
           telrarel_taxreturntrafficlightid(t.taxreturnstatusid) AS trafficlightid,
           t.addeddatetime::timestamp AS addeddatetime,
           CASE WHEN NOT COALESCE(j1.hasuser, false) THEN 3 WHEN j1.dbuserid IS NOT NULL AND (SELECT u.isactive FROM dbuser u WHERE u.dbuserid = j1.dbuserid) THEN 1 ELSE 2 END AS clientstatusid,
           j1.taxcontactuid::int AS taxcontactuid,
           COALESCE(NULLIF(j1.emailaddress, ''), j1.compositeemailaddress)::varchar AS emailaddress,
           j1.officeid::int AS officeid,
           telrarel_officename(j1.officeid) AS officename
    FROM taxreturn t
    LEFT JOIN client j1 ON j1.clientid = t.clientid
    WHERE (p_taxyear IS NULL OR t.taxyear = p_taxyear)
      AND (p_dbsearchtext IS NULL OR concat_ws(' ', t.usbankaccountno, t.usbankroutingno, t.firstname, t.middlename, t.lastname, t.compositesocialsecurityno) ILIKE '%' || p_dbsearchtext || '%')
      AND t.taxreturnstatusid = 9
      AND (p_clientstatusid IS NULL OR CASE WHEN NOT COALESCE(j1.hasuser, false) THEN 3 WHEN j1.dbuserid IS NOT NULL AND (SELECT u.isactive FROM dbuser u WHERE u.dbuserid = j1.dbuserid) THEN 1 ELSE 2 END = p_clientstatusid)
      AND (p_taxcontactuid IS NULL OR j1.taxcontactuid = p_taxcontactuid)
      AND (p_officeid IS NULL OR j1.officeid = p_officeid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_PropertyExpense (get-section)
CREATE FUNCTION usp_gettaxreturn_propertyexpense(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, hastaxpropertyexpense boolean, taxreturnid int, hastaxreturnfile_uspropertymortgageinterest boolean, taxyear int, taxreturntypeid int, isnotvalidnationality boolean, taxreturnstatusid_isfinal boolean, winscreenid int, taxreturnstatusid_isnotopen boolean, taxreturnfullname varchar, hasproformadata boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           COALESCE(EXISTS (SELECT FROM taxpropertyexpense c WHERE c.taxreturnid = t.taxreturnid), false) AS hastaxpropertyexpense,
           t.taxreturnid::int AS taxreturnid,
           false AS hastaxreturnfile_uspropertymortgageinterest,
           t.taxyear::int AS taxyear,
           t.taxreturntypeid::int AS taxreturntypeid,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           t.winscreenid::int AS winscreenid,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname,
           false AS hasproformadata
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_PropertyImprovement (get-section)
CREATE FUNCTION usp_gettaxreturn_propertyimprovement(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (hastaxpropertyimprovement boolean, isnotvalidnationality boolean, taxreturnid int, taxreturnstatusid_isfinal boolean, taxreturnstatusid_isnotopen boolean, taxreturntypeid int, winscreenid int, taxyear int, clientid int)
LANGUAGE sql STABLE AS $$
    SELECT COALESCE(EXISTS (SELECT FROM taxpropertyimprovement c WHERE c.taxreturnid = t.taxreturnid), false) AS hastaxpropertyimprovement,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           t.taxreturnid::int AS taxreturnid,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           t.taxreturntypeid::int AS taxreturntypeid,
           t.winscreenid::int AS winscreenid,
           t.taxyear::int AS taxyear,
           t.clientid::int AS clientid
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_PropertyIncome (get-section)
CREATE FUNCTION usp_gettaxreturn_propertyincome(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, hastaxproperty boolean, propertyincomeynanswerid int, taxreturnid int, taxyear int, taxreturntypeid int, hastaxreturnfile_propertyincome boolean, isnotvalidnationality boolean, taxreturnstatusid_isfinal boolean, winscreenid int, taxreturnstatusid_isnotopen boolean, taxreturnfullname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           COALESCE(EXISTS (SELECT FROM taxproperty c WHERE c.taxreturnid = t.taxreturnid), false) AS hastaxproperty,
           t.propertyincomeynanswerid::int AS propertyincomeynanswerid,
           t.taxreturnid::int AS taxreturnid,
           t.taxyear::int AS taxyear,
           t.taxreturntypeid::int AS taxreturntypeid,
           false AS hastaxreturnfile_propertyincome,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           t.winscreenid::int AS winscreenid,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_QualifiedHealthPlan (get-section)
CREATE FUNCTION usp_gettaxreturn_qualifiedhealthplan(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (qualifiedhealthplanynanswerid int, qualifiedhealthplanadvancepaymentynanswerid int, taxreturnid int, clientid int, isnotvalidnationality boolean, taxreturnstatusid_isfinal boolean, taxreturnstatusid_isnotopen boolean, taxreturntypeid int, taxyear int, winscreenid int, hastaxreturnfile_qualifiedhealthplan boolean, taxreturnfullname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.qualifiedhealthplanynanswerid::int AS qualifiedhealthplanynanswerid,
           t.qualifiedhealthplanadvancepaymentynanswerid::int AS qualifiedhealthplanadvancepaymentynanswerid,
           t.taxreturnid::int AS taxreturnid,
           t.clientid::int AS clientid,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           t.taxreturntypeid::int AS taxreturntypeid,
           t.taxyear::int AS taxyear,
           t.winscreenid::int AS winscreenid,
           false AS hastaxreturnfile_qualifiedhealthplan,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_QuestionScreen (get-section)
CREATE FUNCTION usp_gettaxreturn_questionscreen(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (screenfullname varchar, taxreturnid int, questionscreenid int, clientid int, trafficlightid int, caption varchar, questionstatusid int)
LANGUAGE sql STABLE AS $$
    SELECT concat_ws('.', (SELECT ws.screenname FROM winscreen ws WHERE ws.winscreenid = j1.winscreenid), j1.screenname)::varchar AS screenfullname,
           t.taxreturnid::int AS taxreturnid,
           t.questionscreenid::int AS questionscreenid,
           t.clientid::int AS clientid,
           telrarel_questionstatustrafficlightid(COALESCE(t.questionstatusid, 1)) AS trafficlightid,
           j1.caption::varchar AS caption,
           t.questionstatusid::int AS questionstatusid
    FROM taxreturn t
    LEFT JOIN questionscreen j1 ON j1.questionscreenid = t.questionscreenid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_QuestionScreenCount (get-report)
CREATE FUNCTION usp_gettaxreturn_questionscreencount(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, iscancelled boolean, isnotvalidnationality boolean, nationalitytypeid int, taxreturncount int, taxreturnid int, taxreturntypeid int, taxyear int, isquestionscreencomplete boolean, questionscreencompletepercent numeric, taxreturnstatusid_isopen boolean, isdatasubmissionreportrequired boolean, datasubmissionreportfilerefid int, hasconsent boolean, taxreturnopencount int)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           COALESCE(t.iscancelled, false) AS iscancelled,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           t.nationalitytypeid::int AS nationalitytypeid,
           (SELECT count(*) FROM taxreturn c WHERE c.clientid = t.clientid)::int AS taxreturncount,
           t.taxreturnid::int AS taxreturnid,
           t.taxreturntypeid::int AS taxreturntypeid,
           t.taxyear::int AS taxyear,
           COALESCE((SELECT round(100.0 * count(*) FILTER (WHERE telrarel_sectionstatusid(t.taxreturnid, ws.screenname) = 3) / NULLIF(count(*), 0), 2) FROM winscreen ws WHERE t.taxreturntypeid IS NOT NULL) = 100, false) AS isquestionscreencomplete,
           (SELECT round(100.0 * count(*) FILTER (WHERE telrarel_sectionstatusid(t.taxreturnid, ws.screenname) = 3) / NULLIF(count(*), 0), 2) FROM winscreen ws WHERE t.taxreturntypeid IS NOT NULL)::numeric AS questionscreencompletepercent,
           COALESCE(t.taxreturnstatusid = 1, false) AS taxreturnstatusid_isopen,
           COALESCE((SELECT cf.isdatasubmissionreportrequired FROM config cf ORDER BY cf.configid LIMIT 1) AND t.datasubmissionreportfilerefid IS NULL, false) AS isdatasubmissionreportrequired,
           t.datasubmissionreportfilerefid::int AS datasubmissionreportfilerefid,
           COALESCE(t.consentynanswerid = 1, false) AS hasconsent,
           (SELECT count(*) FROM taxreturn c WHERE c.clientid = t.clientid AND COALESCE(c.taxreturnstatusid, 1) = 1)::int AS taxreturnopencount
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_QuestionSet (get-section)
CREATE FUNCTION usp_gettaxreturn_questionset(
    p_questionid int DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL,
    p_isflagged boolean DEFAULT NULL,
    p_isvalid boolean DEFAULT NULL,
    p_reportsectionid int DEFAULT NULL)
RETURNS TABLE (questionid int, questiontext varchar, taxreturnid int, trafficlightid int, sortorder int, isflagged boolean, clientid int, menuitemscreenfullname varchar, isvalid boolean, reportsectionid int)
LANGUAGE sql STABLE AS $$
    SELECT q.questionid::int AS questionid,
           q.questiontext::varchar AS questiontext,
           t.taxreturnid::int AS taxreturnid,
           telrarel_questionstatustrafficlightid(s.questionstatusid) AS trafficlightid,
           q.sortorder::int AS sortorder,
           false AS isflagged,
           t.clientid::int AS clientid,
           (SELECT concat_ws('.', ws.screenname, qs.screenname) FROM winscreen ws JOIN questionscreen qs ON qs.winscreenid = ws.winscreenid AND qs.ismenuitem
            WHERE ws.questionid = q.questionid ORDER BY ws.sortorder, qs.sortorder LIMIT 1)::varchar AS menuitemscreenfullname,
           (s.questionstatusid IS NOT NULL) AS isvalid,
           q.reportsectionid::int AS reportsectionid
    FROM taxreturn t
    CROSS JOIN question q
    CROSS JOIN LATERAL (SELECT min(telrarel_sectionstatusid(t.taxreturnid, ws.screenname)) AS questionstatusid
                        FROM winscreen ws WHERE ws.questionid = q.questionid AND t.taxreturntypeid IS NOT NULL) s
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
      AND (p_questionid IS NULL OR q.questionid = p_questionid)
      -- nothing flags a question set (no screen or procedure stores a flag), so none is flagged
      AND (p_isflagged IS NULL OR p_isflagged = false)
      AND (p_isvalid IS NULL OR (s.questionstatusid IS NOT NULL) = p_isvalid)
      AND (p_reportsectionid IS NULL OR q.reportsectionid = p_reportsectionid)
    ORDER BY t.taxreturnid, q.sortorder
$$;

-- usp_GetTaxReturn_ReadyToSendToCCH (get-report)
CREATE FUNCTION usp_gettaxreturn_readytosendtocch()
RETURNS TABLE (cchreturnid varchar, taxreturnid int, clientid int)
LANGUAGE sql STABLE AS $$
    SELECT COALESCE(lg.cchreturnid, (SELECT i.cchreturnid FROM cchtaxreturnimportlog i WHERE i.clientid = t.clientid AND i.taxyear = t.taxyear ORDER BY i.taxreturnimportlogid DESC LIMIT 1),
               t.taxyear || 'I:' || j1.clientref || ':V' || COALESCE(t.cchreturnversion, 1))::varchar AS cchreturnid,
           t.taxreturnid::int AS taxreturnid,
           t.clientid::int AS clientid
    FROM taxreturn t
    LEFT JOIN client j1 ON j1.clientid = t.clientid
    JOIN LATERAL (SELECT l.* FROM cchtaxreturnexportlog l WHERE l.taxreturnid = t.taxreturnid ORDER BY l.taxreturnexportlogid DESC LIMIT 1) lg ON lg.cchexportstatusid = 9
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_ResidentialAddress (get-section)
CREATE FUNCTION usp_gettaxreturn_residentialaddress(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, residentialcountryid int, residentialcounty varchar, residentialpostcode varchar, residentialtown varchar, taxreturnid int, residentialusstateid int, taxyear int, taxreturntypeid int, residencetypeid int, isnotvalidnationality boolean, taxreturnstatusid_isfinal boolean, versionno int, winscreenid int, taxreturnstatusid_isnotopen boolean, taxreturnfullname varchar, residentialapartmentno varchar, residentialstreetaddress varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.residentialcountryid::int AS residentialcountryid,
           t.residentialcounty::varchar AS residentialcounty,
           t.residentialpostcode::varchar AS residentialpostcode,
           t.residentialtown::varchar AS residentialtown,
           t.taxreturnid::int AS taxreturnid,
           t.residentialusstateid::int AS residentialusstateid,
           t.taxyear::int AS taxyear,
           t.taxreturntypeid::int AS taxreturntypeid,
           t.residencetypeid::int AS residencetypeid,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           (SELECT tt.versionno FROM taxreturntype tt WHERE tt.taxreturntypeid = t.taxreturntypeid)::int AS versionno,
           t.winscreenid::int AS winscreenid,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname,
           t.residentialapartmentno::varchar AS residentialapartmentno,
           t.residentialstreetaddress::varchar AS residentialstreetaddress
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_Search (get-list)
CREATE FUNCTION usp_gettaxreturn_search(
    p_taxreturnid int DEFAULT NULL,
    p_dbsearchtext varchar DEFAULT NULL)
RETURNS TABLE (displayname varchar, taxreturnfullname varchar, taxreturnid int, taxreturnstatusname varchar, taxyear int, trafficlightid int, emailaddress varchar)
LANGUAGE sql STABLE AS $$
    SELECT concat_ws(' ', j2.firstname, j2.lastname)::varchar AS displayname,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname,
           t.taxreturnid::int AS taxreturnid,
           j1.taxreturnstatusname::varchar AS taxreturnstatusname,
           t.taxyear::int AS taxyear,
           telrarel_taxreturntrafficlightid(t.taxreturnstatusid) AS trafficlightid,
           j2.emailaddress::varchar AS emailaddress
    FROM taxreturn t
    LEFT JOIN taxreturnstatus j1 ON j1.taxreturnstatusid = t.taxreturnstatusid
    LEFT JOIN client j2 ON j2.clientid = t.clientid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
      AND (p_dbsearchtext IS NULL OR concat_ws(' ', t.usbankaccountno, t.usbankroutingno, t.firstname, t.middlename, t.lastname, t.compositesocialsecurityno) ILIKE '%' || p_dbsearchtext || '%')
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_Simple (get-section)
CREATE FUNCTION usp_gettaxreturn_simple(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int, taxreturnfullname varchar, clientid int, taxreturnfilecount int, taxreturntypeid int, inclspouse_isno boolean, taxreturnstatusid_isfinal boolean, versionno int, taxreturnstatusid_isnotopen boolean, isversion2orgreater boolean, isversion1 boolean, taxreturnstatusid_iscancelled boolean, hastaxreturnfile boolean, inclspouse_isyes boolean, taxreturntypename varchar, taxyear int, isversion3orless boolean, isversion4orgreater boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.taxreturnid::int AS taxreturnid,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname,
           t.clientid::int AS clientid,
           (SELECT count(*) FROM taxreturnfile c WHERE c.taxreturnid = t.taxreturnid)::int AS taxreturnfilecount,
           t.taxreturntypeid::int AS taxreturntypeid,
           COALESCE(t.inclspouseynanswerid = 2, false) AS inclspouse_isno,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           (SELECT tt.versionno FROM taxreturntype tt WHERE tt.taxreturntypeid = t.taxreturntypeid)::int AS versionno,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           false AS isversion2orgreater,
           false AS isversion1,
           COALESCE(t.taxreturnstatusid = 2, false) AS taxreturnstatusid_iscancelled,
           COALESCE(EXISTS (SELECT FROM taxreturnfile c WHERE c.taxreturnid = t.taxreturnid), false) AS hastaxreturnfile,
           COALESCE(t.inclspouseynanswerid = 1, false) AS inclspouse_isyes,
           j1.taxreturntypename::varchar AS taxreturntypename,
           t.taxyear::int AS taxyear,
           false AS isversion3orless,
           false AS isversion4orgreater
    FROM taxreturn t
    LEFT JOIN taxreturntype j1 ON j1.taxreturntypeid = t.taxreturntypeid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_SIPP (get-section)
CREATE FUNCTION usp_gettaxreturn_sipp(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, sippnotes varchar, sippynanswerid int, taxreturnid int, taxyear int, taxreturntypeid int, isnotvalidnationality boolean, taxreturnstatusid_isfinal boolean, versionno int, winscreenid int, taxreturnstatusid_isnotopen boolean, taxreturnfullname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.sippnotes::varchar AS sippnotes,
           t.sippynanswerid::int AS sippynanswerid,
           t.taxreturnid::int AS taxreturnid,
           t.taxyear::int AS taxyear,
           t.taxreturntypeid::int AS taxreturntypeid,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           (SELECT tt.versionno FROM taxreturntype tt WHERE tt.taxreturntypeid = t.taxreturntypeid)::int AS versionno,
           t.winscreenid::int AS winscreenid,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_Start (get-section)
CREATE FUNCTION usp_gettaxreturn_start(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int, clientid int, consentynanswerid int, copyfrom_isyes boolean, copyfromynanswerid int, countryid int, fromtaxreturnid int, taxreturnfullname varchar, taxreturnstatusid_isfinal boolean, taxreturnstatusid_isnotopen boolean, taxreturntypeid int, taxyear int, versionno int, winscreenid int, proformaynanswerid int, proforma_isyes boolean, validatebirthdate date, compositevalidatesocialsecurityno varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.taxreturnid::int AS taxreturnid,
           t.clientid::int AS clientid,
           t.consentynanswerid::int AS consentynanswerid,
           COALESCE(t.copyfromynanswerid = 1, false) AS copyfrom_isyes,
           t.copyfromynanswerid::int AS copyfromynanswerid,
           t.countryid::int AS countryid,
           t.fromtaxreturnid::int AS fromtaxreturnid,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           t.taxreturntypeid::int AS taxreturntypeid,
           t.taxyear::int AS taxyear,
           (SELECT tt.versionno FROM taxreturntype tt WHERE tt.taxreturntypeid = t.taxreturntypeid)::int AS versionno,
           t.winscreenid::int AS winscreenid,
           t.proformaynanswerid::int AS proformaynanswerid,
           COALESCE(t.proformaynanswerid = 1, false) AS proforma_isyes,
           t.validatebirthdate::date AS validatebirthdate,
           t.compositevalidatesocialsecurityno::varchar AS compositevalidatesocialsecurityno
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_StateFiling (get-section)
CREATE FUNCTION usp_gettaxreturn_statefiling(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, statefilingynanswerid int, taxreturnid int, taxreturntypeid int, taxyear int, hastaxstatefiling boolean, isnotvalidnationality boolean, taxreturnstatusid_isfinal boolean, versionno int, winscreenid int, taxreturnstatusid_isnotopen boolean, taxreturnfullname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.statefilingynanswerid::int AS statefilingynanswerid,
           t.taxreturnid::int AS taxreturnid,
           t.taxreturntypeid::int AS taxreturntypeid,
           t.taxyear::int AS taxyear,
           COALESCE(EXISTS (SELECT FROM taxstatefiling c WHERE c.taxreturnid = t.taxreturnid), false) AS hastaxstatefiling,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           (SELECT tt.versionno FROM taxreturntype tt WHERE tt.taxreturntypeid = t.taxreturntypeid)::int AS versionno,
           t.winscreenid::int AS winscreenid,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_StateFilingIdentity (get-section)
CREATE FUNCTION usp_gettaxreturn_statefilingidentity(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, identityexpirydate date, identityissuedate date, identityissuingusstateid int, identityno varchar, identitytypeid int, isnotvalidnationality boolean, spouseidentityexpirydate date, spouseidentityissuedate date, spouseidentityissuingusstateid int, spouseidentityno varchar, spouseidentitytypeid int, taxreturnfullname varchar, taxreturnid int, taxreturnstatusid_isfinal boolean, taxreturnstatusid_isnotopen boolean, taxreturntypeid int, taxyear int, versionno int, winscreenid int, hasstatefilingidentity_isallspouse boolean, hasstatefilingidentity_isalltaxpayer boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.identityexpirydate::date AS identityexpirydate,
           t.identityissuedate::date AS identityissuedate,
           t.identityissuingusstateid::int AS identityissuingusstateid,
           t.identityno::varchar AS identityno,
           t.identitytypeid::int AS identitytypeid,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           t.spouseidentityexpirydate::date AS spouseidentityexpirydate,
           t.spouseidentityissuedate::date AS spouseidentityissuedate,
           t.spouseidentityissuingusstateid::int AS spouseidentityissuingusstateid,
           t.spouseidentityno::varchar AS spouseidentityno,
           t.spouseidentitytypeid::int AS spouseidentitytypeid,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname,
           t.taxreturnid::int AS taxreturnid,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           t.taxreturntypeid::int AS taxreturntypeid,
           t.taxyear::int AS taxyear,
           (SELECT tt.versionno FROM taxreturntype tt WHERE tt.taxreturntypeid = t.taxreturntypeid)::int AS versionno,
           t.winscreenid::int AS winscreenid,
           false AS hasstatefilingidentity_isallspouse,
           false AS hasstatefilingidentity_isalltaxpayer
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_SubTitleList (get-list)
CREATE FUNCTION usp_gettaxreturn_subtitlelist(
    p_taxreturnid int DEFAULT NULL,
    p_clientid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int, taxyear int, clientid int)
LANGUAGE sql STABLE AS $$
    SELECT t.taxreturnid::int AS taxreturnid,
           t.taxyear::int AS taxyear,
           t.clientid::int AS clientid
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
      AND (p_clientid IS NULL OR t.clientid = p_clientid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_TermsConsent (get-section)
CREATE FUNCTION usp_gettaxreturn_termsconsent(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, taxreturnfullname varchar, taxreturnid int, taxreturnstatusid_isfinal boolean, taxreturnstatusid_isnotopen boolean, taxreturntypeid int, termsconsentynanswerid int, winscreenid int, versionno int, hasconsent boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname,
           t.taxreturnid::int AS taxreturnid,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           t.taxreturntypeid::int AS taxreturntypeid,
           t.termsconsentynanswerid::int AS termsconsentynanswerid,
           t.winscreenid::int AS winscreenid,
           (SELECT tt.versionno FROM taxreturntype tt WHERE tt.taxreturntypeid = t.taxreturntypeid)::int AS versionno,
           COALESCE(t.consentynanswerid = 1, false) AS hasconsent
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_USCapitalGainNonProperty (get-section)
CREATE FUNCTION usp_gettaxreturn_uscapitalgainnonproperty(
    p_taxreturnid int DEFAULT NULL,
    p_uscapitalgainnonpropertyynanswerid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (clientid int, taxreturnid int, uscapitalgainnonpropertyynanswerid int, hastaxreturnfile_uscapitalgainnonproperty boolean, taxyear int, taxreturntypeid int, isnotvalidnationality boolean, taxreturnstatusid_isfinal boolean, winscreenid int, taxreturnstatusid_isnotopen boolean, taxreturnfullname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.taxreturnid::int AS taxreturnid,
           t.uscapitalgainnonpropertyynanswerid::int AS uscapitalgainnonpropertyynanswerid,
           false AS hastaxreturnfile_uscapitalgainnonproperty,
           t.taxyear::int AS taxyear,
           t.taxreturntypeid::int AS taxreturntypeid,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           t.winscreenid::int AS winscreenid,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_USCharityContribution (get-section)
CREATE FUNCTION usp_gettaxreturn_uscharitycontribution(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, hastaxcharitycontribution boolean, isnotvalidnationality boolean, taxreturnid int, taxreturnstatusid_isfinal boolean, taxreturnstatusid_isnotopen boolean, taxreturntypeid int, taxyear int, winscreenid int, versionno int)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           COALESCE(EXISTS (SELECT FROM taxcharitycontribution c WHERE c.taxreturnid = t.taxreturnid), false) AS hastaxcharitycontribution,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           t.taxreturnid::int AS taxreturnid,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           t.taxreturntypeid::int AS taxreturntypeid,
           t.taxyear::int AS taxyear,
           t.winscreenid::int AS winscreenid,
           (SELECT tt.versionno FROM taxreturntype tt WHERE tt.taxreturntypeid = t.taxreturntypeid)::int AS versionno
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_USDividend (get-section)
CREATE FUNCTION usp_gettaxreturn_usdividend(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, taxreturnid int, usdividendynanswerid int, hastaxreturnfile_usdividend boolean, taxyear int, taxreturntypeid int, isnotvalidnationality boolean, taxreturnstatusid_isfinal boolean, versionno int, winscreenid int, usdividendform1099answertypeid int, taxreturnstatusid_isnotopen boolean, hastaxdividend_us boolean, taxreturnfullname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.taxreturnid::int AS taxreturnid,
           t.usdividendynanswerid::int AS usdividendynanswerid,
           false AS hastaxreturnfile_usdividend,
           t.taxyear::int AS taxyear,
           t.taxreturntypeid::int AS taxreturntypeid,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           (SELECT tt.versionno FROM taxreturntype tt WHERE tt.taxreturntypeid = t.taxreturntypeid)::int AS versionno,
           t.winscreenid::int AS winscreenid,
           t.usdividendform1099answertypeid::int AS usdividendform1099answertypeid,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           COALESCE(EXISTS (SELECT FROM taxdividend c WHERE c.taxreturnid = t.taxreturnid AND c.currencyid IS NULL), false) AS hastaxdividend_us,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_USEmploymentIncome (get-section)
CREATE FUNCTION usp_gettaxreturn_usemploymentincome(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, hastaxreturnfile_usemployment boolean, isnotvalidnationality boolean, taxreturnid int, taxreturnstatusid_isfinal boolean, taxreturntypeid int, taxyear int, usemploymentstockoptionynanswerid int, usemploymentynanswerid int, versionno int, winscreenid int, taxreturnstatusid_isnotopen boolean, hastaxemploymentstockoption_us boolean, taxreturnfullname varchar, usemploymentstockoptionfileynanswerid int)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           false AS hastaxreturnfile_usemployment,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           t.taxreturnid::int AS taxreturnid,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           t.taxreturntypeid::int AS taxreturntypeid,
           t.taxyear::int AS taxyear,
           t.usemploymentstockoptionynanswerid::int AS usemploymentstockoptionynanswerid,
           t.usemploymentynanswerid::int AS usemploymentynanswerid,
           (SELECT tt.versionno FROM taxreturntype tt WHERE tt.taxreturntypeid = t.taxreturntypeid)::int AS versionno,
           t.winscreenid::int AS winscreenid,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           COALESCE(EXISTS (SELECT FROM taxemploymentstockoption c WHERE c.taxreturnid = t.taxreturnid AND c.taxemployerid IS NULL), false) AS hastaxemploymentstockoption_us,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname,
           t.usemploymentstockoptionfileynanswerid::int AS usemploymentstockoptionfileynanswerid
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_USEmploymentStockOption (get-section)
CREATE FUNCTION usp_gettaxreturn_usemploymentstockoption(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, isnotvalidnationality boolean, taxreturnid int, taxreturntypeid int, taxyear int, versionno int, winscreenid int, hastaxreturnfile_employmentstockoption boolean, taxreturnstatusid_isnotopen boolean, hastaxemploymentstockoption_us boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           t.taxreturnid::int AS taxreturnid,
           t.taxreturntypeid::int AS taxreturntypeid,
           t.taxyear::int AS taxyear,
           (SELECT tt.versionno FROM taxreturntype tt WHERE tt.taxreturntypeid = t.taxreturntypeid)::int AS versionno,
           t.winscreenid::int AS winscreenid,
           false AS hastaxreturnfile_employmentstockoption,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           COALESCE(EXISTS (SELECT FROM taxemploymentstockoption c WHERE c.taxreturnid = t.taxreturnid AND c.taxemployerid IS NULL), false) AS hastaxemploymentstockoption_us
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_USGovtPayment (get-section)
CREATE FUNCTION usp_gettaxreturn_usgovtpayment(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, taxreturnid int, taxreturntypeid int, taxyear int, usgovtpaymentynanswerid int, hastaxreturnfile_usgovtpayment boolean, isnotvalidnationality boolean, taxreturnstatusid_isfinal boolean, winscreenid int, taxreturnstatusid_isnotopen boolean, taxreturnfullname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.taxreturnid::int AS taxreturnid,
           t.taxreturntypeid::int AS taxreturntypeid,
           t.taxyear::int AS taxyear,
           t.usgovtpaymentynanswerid::int AS usgovtpaymentynanswerid,
           false AS hastaxreturnfile_usgovtpayment,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           t.winscreenid::int AS winscreenid,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_USInterest (get-section)
CREATE FUNCTION usp_gettaxreturn_usinterest(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, taxreturnid int, usinterestynanswerid int, hastaxreturnfile_usinterest boolean, taxyear int, taxreturntypeid int, isnotvalidnationality boolean, taxreturnstatusid_isfinal boolean, winscreenid int, versionno int, usinterestform1099answertypeid int, taxreturnstatusid_isnotopen boolean, hastaxinterest_us boolean, taxreturnfullname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.taxreturnid::int AS taxreturnid,
           t.usinterestynanswerid::int AS usinterestynanswerid,
           false AS hastaxreturnfile_usinterest,
           t.taxyear::int AS taxyear,
           t.taxreturntypeid::int AS taxreturntypeid,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           t.winscreenid::int AS winscreenid,
           (SELECT tt.versionno FROM taxreturntype tt WHERE tt.taxreturntypeid = t.taxreturntypeid)::int AS versionno,
           t.usinterestform1099answertypeid::int AS usinterestform1099answertypeid,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           EXISTS (SELECT FROM taxinterest c WHERE c.taxreturnid = t.taxreturnid AND c.currencyid IS NULL) AS hastaxinterest_us,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_USPartnership (get-section)
CREATE FUNCTION usp_gettaxreturn_uspartnership(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, taxreturnid int, uspartnershipynanswerid int, hastaxreturnfile_uspartnership boolean, taxyear int, taxreturntypeid int, isnotvalidnationality boolean, taxreturnstatusid_isfinal boolean, winscreenid int, taxreturnstatusid_isnotopen boolean, taxreturnfullname varchar, uspartnershipschedulek1availabilitytypeid int, versionno int)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.taxreturnid::int AS taxreturnid,
           t.uspartnershipynanswerid::int AS uspartnershipynanswerid,
           false AS hastaxreturnfile_uspartnership,
           t.taxyear::int AS taxyear,
           t.taxreturntypeid::int AS taxreturntypeid,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           t.winscreenid::int AS winscreenid,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname,
           t.uspartnershipschedulek1availabilitytypeid::int AS uspartnershipschedulek1availabilitytypeid,
           (SELECT tt.versionno FROM taxreturntype tt WHERE tt.taxreturntypeid = t.taxreturntypeid)::int AS versionno
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_USProperty (get-section)
CREATE FUNCTION usp_gettaxreturn_usproperty(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, taxreturnid int, uspropertyenergysavingtext varchar, uspropertyenergysavingynanswerid int, uspropertyftbynanswerid int, uspropertypurchasemonth int, uspropertypurchaseyear int, uspropertyynanswerid int, taxyear int, taxreturntypeid int, isnotvalidnationality boolean, taxreturnstatusid_isfinal boolean, winscreenid int, taxreturnstatusid_isnotopen boolean, taxreturnfullname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.taxreturnid::int AS taxreturnid,
           t.uspropertyenergysavingtext::varchar AS uspropertyenergysavingtext,
           t.uspropertyenergysavingynanswerid::int AS uspropertyenergysavingynanswerid,
           t.uspropertyftbynanswerid::int AS uspropertyftbynanswerid,
           t.uspropertypurchasemonth::int AS uspropertypurchasemonth,
           t.uspropertypurchaseyear::int AS uspropertypurchaseyear,
           t.uspropertyynanswerid::int AS uspropertyynanswerid,
           t.taxyear::int AS taxyear,
           t.taxreturntypeid::int AS taxreturntypeid,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           t.winscreenid::int AS winscreenid,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_USRetirement (get-section)
CREATE FUNCTION usp_gettaxreturn_usretirement(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, isnotvalidnationality boolean, taxreturnfullname varchar, taxreturnid int, taxreturnstatusid_isfinal boolean, usretirementynanswerid int)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname,
           t.taxreturnid::int AS taxreturnid,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           t.usretirementynanswerid::int AS usretirementynanswerid
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_USSelfEmployment (get-section)
CREATE FUNCTION usp_gettaxreturn_usselfemployment(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, taxreturnid int, usselfemploymentynanswerid int, hastaxreturnfile_usselfemployment boolean, taxyear int, taxreturntypeid int, hastaxselfemployment_us boolean, winscreenid int, isnotvalidnationality boolean, taxreturnstatusid_isfinal boolean, taxreturnstatusid_isnotopen boolean, taxreturnfullname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.taxreturnid::int AS taxreturnid,
           t.usselfemploymentynanswerid::int AS usselfemploymentynanswerid,
           false AS hastaxreturnfile_usselfemployment,
           t.taxyear::int AS taxyear,
           t.taxreturntypeid::int AS taxreturntypeid,
           COALESCE(EXISTS (SELECT FROM taxselfemployment c WHERE c.taxreturnid = t.taxreturnid AND c.currencyid IS NULL), false) AS hastaxselfemployment_us,
           t.winscreenid::int AS winscreenid,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_USSelfEmploymentExpense (get-section)
CREATE FUNCTION usp_gettaxreturn_usselfemploymentexpense(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int, hasproformadata boolean, hastaxselfemploymentexpense_us boolean, isnotvalidnationality boolean, taxreturnstatusid_isfinal boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.taxreturnid::int AS taxreturnid,
           false AS hasproformadata,
           COALESCE(EXISTS (SELECT FROM taxselfemploymentexpense c WHERE c.taxreturnid = t.taxreturnid AND c.currencyid IS NULL), false) AS hastaxselfemploymentexpense_us,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_USSelfEmploymentVehicle (get-section)
CREATE FUNCTION usp_gettaxreturn_usselfemploymentvehicle(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, isnotvalidnationality boolean, taxreturnid int, taxreturnstatusid_isfinal boolean, taxreturnstatusid_isnotopen boolean, taxreturntypeid int, taxyear int, winscreenid int, hastaxselfemploymentvehicle_us boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           t.taxreturnid::int AS taxreturnid,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           t.taxreturntypeid::int AS taxreturntypeid,
           t.taxyear::int AS taxyear,
           t.winscreenid::int AS winscreenid,
           COALESCE(EXISTS (SELECT FROM taxselfemploymentvehicle c WHERE c.taxreturnid = t.taxreturnid AND EXISTS (SELECT FROM taxselfemployment s WHERE s.taxselfemploymentid = c.taxselfemploymentid AND s.currencyid IS NULL)), false) AS hastaxselfemploymentvehicle_us
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_USStudentLoan (get-section)
CREATE FUNCTION usp_gettaxreturn_usstudentloan(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, taxreturnid int, usstudentloanynanswerid int, hastaxreturnfile_usstudentloan boolean, taxyear int, taxreturntypeid int, hastaxreturnfile_usstudentloanexpense boolean, isnotvalidnationality boolean, taxreturnstatusid_isfinal boolean, winscreenid int, taxreturnstatusid_isnotopen boolean, taxreturnfullname varchar, taxreturnstatusid int)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.taxreturnid::int AS taxreturnid,
           t.usstudentloanynanswerid::int AS usstudentloanynanswerid,
           false AS hastaxreturnfile_usstudentloan,
           t.taxyear::int AS taxyear,
           t.taxreturntypeid::int AS taxreturntypeid,
           false AS hastaxreturnfile_usstudentloanexpense,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           t.winscreenid::int AS winscreenid,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname,
           -- the return's status, which the silo's change log reads
           t.taxreturnstatusid::int AS taxreturnstatusid
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_USTaxPaid (get-section)
CREATE FUNCTION usp_gettaxreturn_ustaxpaid(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, irsynanswerid int, taxreturnid int, usstatetaxynanswerid int, ustaxynanswerid int, hastaxpayment_irs boolean, hastaxpayment_usstate boolean, taxyear int, taxreturntypeid int, isnotvalidnationality boolean, taxreturnstatusid_isfinal boolean, winscreenid int, taxreturnstatusid_isnotopen boolean, taxreturnfullname varchar, ustaxprioryearoverpaymentamt numeric, hasproformadata boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.irsynanswerid::int AS irsynanswerid,
           t.taxreturnid::int AS taxreturnid,
           t.usstatetaxynanswerid::int AS usstatetaxynanswerid,
           t.ustaxynanswerid::int AS ustaxynanswerid,
           EXISTS (SELECT FROM taxpayment p WHERE p.taxreturnid = t.taxreturnid AND p.usstateid IS NULL AND p.countryid IS NOT DISTINCT FROM 2) AS hastaxpayment_irs,
           EXISTS (SELECT FROM taxpayment p WHERE p.taxreturnid = t.taxreturnid AND p.usstateid IS NOT NULL) AS hastaxpayment_usstate,
           t.taxyear::int AS taxyear,
           t.taxreturntypeid::int AS taxreturntypeid,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           t.winscreenid::int AS winscreenid,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname,
           (SELECT sum(p.taxamt) FROM taxpayment p WHERE p.taxreturnid = t.taxreturnid AND p.taxpaymenttypeid = 2 AND p.taxdate < make_date(t.taxyear, 1, 1))::numeric AS ustaxprioryearoverpaymentamt,
           false AS hasproformadata
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_USTravel (get-section)
CREATE FUNCTION usp_gettaxreturn_ustravel(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, taxreturnid int, ustravelynanswerid int, hastaxtrip boolean, taxyear int, taxreturntypeid int, isnotvalidnationality boolean, taxreturnstatusid_isfinal boolean, winscreenid int, taxreturnstatusid_isnotopen boolean, taxreturnfullname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.taxreturnid::int AS taxreturnid,
           t.ustravelynanswerid::int AS ustravelynanswerid,
           COALESCE(EXISTS (SELECT FROM taxtrip c WHERE c.taxreturnid = t.taxreturnid), false) AS hastaxtrip,
           t.taxyear::int AS taxyear,
           t.taxreturntypeid::int AS taxreturntypeid,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           t.winscreenid::int AS winscreenid,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_USUnemploymentBenefit (get-section)
CREATE FUNCTION usp_gettaxreturn_usunemploymentbenefit(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, taxreturnid int, taxreturntypeid int, taxyear int, usunemploymentbenefitynanswerid int, hastaxreturnfile_usunemploymentbenefit boolean, isnotvalidnationality boolean, taxreturnstatusid_isfinal boolean, winscreenid int, taxreturnstatusid_isnotopen boolean, taxreturnfullname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.taxreturnid::int AS taxreturnid,
           t.taxreturntypeid::int AS taxreturntypeid,
           t.taxyear::int AS taxyear,
           t.usunemploymentbenefitynanswerid::int AS usunemploymentbenefitynanswerid,
           false AS hastaxreturnfile_usunemploymentbenefit,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           t.winscreenid::int AS winscreenid,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_ValidQuestionSet (get-section)
CREATE FUNCTION usp_gettaxreturn_validquestionset(
    p_taxreturnid int DEFAULT NULL,
    p_winscreenid int DEFAULT NULL)
RETURNS TABLE (menuitemscreenfullname varchar, taxreturnid int, winscreenid int, clientid int)
LANGUAGE sql STABLE AS $$
    SELECT (SELECT concat_ws('.', ws.screenname, qs.screenname) FROM winscreen ws JOIN questionscreen qs ON qs.winscreenid = ws.winscreenid AND qs.ismenuitem WHERE ws.winscreenid = COALESCE(p_winscreenid, t.winscreenid) ORDER BY qs.sortorder LIMIT 1)::varchar AS menuitemscreenfullname,
           t.taxreturnid::int AS taxreturnid,
           t.winscreenid::int AS winscreenid,
           t.clientid::int AS clientid
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
      AND (p_winscreenid IS NULL OR t.winscreenid = p_winscreenid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_VirtualCurrency (get-section)
CREATE FUNCTION usp_gettaxreturn_virtualcurrency(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, taxreturnid int, virtualcurrencynotes varchar, virtualcurrencyynanswerid int, taxyear int, taxreturntypeid int, hastaxreturnfile_virtualcurrency boolean, isnotvalidnationality boolean, taxreturnstatusid_isfinal boolean, winscreenid int, taxreturnstatusid_isnotopen boolean, taxreturnfullname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.taxreturnid::int AS taxreturnid,
           t.virtualcurrencynotes::varchar AS virtualcurrencynotes,
           t.virtualcurrencyynanswerid::int AS virtualcurrencyynanswerid,
           t.taxyear::int AS taxyear,
           t.taxreturntypeid::int AS taxreturntypeid,
           false AS hastaxreturnfile_virtualcurrency,
           COALESCE(t.isnotvalidnationality, false) AS isnotvalidnationality,
           COALESCE(t.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           t.winscreenid::int AS winscreenid,
           COALESCE(COALESCE(t.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           concat_ws(' ', t.firstname, t.lastname, '(' || t.taxyear || ')')::varchar AS taxreturnfullname
    FROM taxreturn t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_WebList (get-list)
CREATE FUNCTION usp_gettaxreturn_weblist(
    p_clientid int DEFAULT NULL,
    p_taxreturnstatusid_isopen boolean DEFAULT NULL)
RETURNS TABLE (taxreturnid int, taxreturnstatusid int, taxreturntypename varchar, taxyear int, trafficlightid int, consentynanswerid int, clientid int, taxreturnstatusid_isopen boolean, firstname varchar, lastname varchar, middlename varchar, irsconsent1ynanswerid int, irsconsent2ynanswerid int, termsconsentynanswerid int, webtaxreturnstatusname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.taxreturnid::int AS taxreturnid,
           t.taxreturnstatusid::int AS taxreturnstatusid,
           j1.taxreturntypename::varchar AS taxreturntypename,
           t.taxyear::int AS taxyear,
           telrarel_taxreturntrafficlightid(t.taxreturnstatusid) AS trafficlightid,
           t.consentynanswerid::int AS consentynanswerid,
           t.clientid::int AS clientid,
           COALESCE(t.taxreturnstatusid = 1, false) AS taxreturnstatusid_isopen,
           t.firstname::varchar AS firstname,
           t.lastname::varchar AS lastname,
           t.middlename::varchar AS middlename,
           t.irsconsent1ynanswerid::int AS irsconsent1ynanswerid,
           t.irsconsent2ynanswerid::int AS irsconsent2ynanswerid,
           t.termsconsentynanswerid::int AS termsconsentynanswerid,
           (SELECT x.taxreturnstatusname FROM taxreturnstatus x WHERE x.taxreturnstatusid = t.taxreturnstatusid)::varchar AS webtaxreturnstatusname
    FROM taxreturn t
    LEFT JOIN taxreturntype j1 ON j1.taxreturntypeid = t.taxreturntypeid
    WHERE (p_clientid IS NULL OR t.clientid = p_clientid)
      AND (p_taxreturnstatusid_isopen IS NULL OR COALESCE(t.taxreturnstatusid = 1, false) = p_taxreturnstatusid_isopen)
    ORDER BY t.taxreturnid
$$;

-- usp_GetTaxReturn_WinScreenList (get-list)
CREATE FUNCTION usp_gettaxreturn_winscreenlist(
    p_taxreturnid int DEFAULT NULL,
    p_questionid int DEFAULT NULL)
RETURNS TABLE (caption varchar, isbankaccount boolean, isbfr boolean, iscapitalgainproperty boolean, isclient boolean, iscorrespondenceaddress boolean, isdateleftus boolean, isdependent boolean, isexpenses boolean, isfeie boolean, isflagged boolean, isgift boolean, ishealth boolean, ishousehold boolean, isiraaccount boolean, isirsstimuluspayment boolean, isisa boolean, islasttaxfileyear boolean, islifeinsurance boolean, ismaritalstatus boolean, isnationality boolean, isnonuscapitalgainnonproperty boolean, isnonusdividend boolean, isnonusemployerpension boolean, isnonusemployment boolean, isnonusfund boolean, isnonusinterest boolean, isnonuspartnership boolean, isnonusprivatepension boolean, isnonusselfemploymentexpense boolean, isnonustaxpaid boolean, isnonustrust boolean, isotherinfo boolean, ispropertyexpense boolean, ispropertyincome boolean, isresidentialaddress boolean, issipp boolean, isstatefiling boolean, isuscapitalgainnonproperty boolean, isusdividend boolean, isusinterest boolean, isuspartnership boolean, isusproperty boolean, isusretirement boolean, isusselfemployment boolean, isusselfemploymentexpense boolean, isusstudentloan boolean, isustaxpaid boolean, isustravel boolean, isvirtualcurrency boolean, questionstatusname varchar, taxreturnid int, trafficlightid int, winscreenid int, questiontext varchar, questionid int, isadvancechildtaxcredit boolean, isdependentexpense boolean, iseducationexpense boolean, ishsacontribution boolean, ishsadistribution boolean, isnonuscompany boolean, isnonusselfemployment boolean, isnonusunemploymentbenefit boolean, ispfic boolean, isusgovtpayment boolean, isusunemploymentbenefit boolean, isfbar boolean, isnonusemploymentincome boolean, isusemploymentincome boolean, isnonusemploymentstockoption boolean, isfatcaasset boolean, isfbarasset boolean, isnonusselfemploymentvehicle boolean, isusselfemploymentvehicle boolean, isalimonypaid boolean, isalimonyreceived boolean, isuscharitycontribution boolean, isfeieexpense boolean, ispficsale boolean, isirsconsent1 boolean, isirsconsent2 boolean, istermsconsent boolean, isstart boolean, ispropertyimprovement boolean, iscapitalgainpropertyimprovement boolean, iscapitalgainpropertyrentalperiod boolean, isstatefilingidentity boolean, ishomehistory boolean, isippin boolean, isqualifiedhealthplan boolean)
LANGUAGE sql STABLE AS $$
    SELECT ws.caption::varchar AS caption,
           COALESCE(lower(ws.screenname) = 'taxreturn_bankaccount', false) AS isbankaccount,
           COALESCE(lower(ws.screenname) = 'taxreturn_bfr', false) AS isbfr,
           COALESCE(lower(ws.screenname) = 'taxreturn_capitalgainproperty', false) AS iscapitalgainproperty,
           COALESCE(lower(ws.screenname) = 'taxreturn_client', false) AS isclient,
           COALESCE(lower(ws.screenname) = 'taxreturn_correspondenceaddress', false) AS iscorrespondenceaddress,
           COALESCE(lower(ws.screenname) = 'taxreturn_dateleftus', false) AS isdateleftus,
           COALESCE(lower(ws.screenname) = 'taxreturn_dependent', false) AS isdependent,
           COALESCE(lower(ws.screenname) = 'taxreturn_expenses', false) AS isexpenses,
           COALESCE(lower(ws.screenname) = 'taxreturn_feie', false) AS isfeie,
           false AS isflagged,
           COALESCE(lower(ws.screenname) = 'taxreturn_gift', false) AS isgift,
           COALESCE(lower(ws.screenname) = 'taxreturn_health', false) AS ishealth,
           COALESCE(lower(ws.screenname) = 'taxreturn_household', false) AS ishousehold,
           COALESCE(lower(ws.screenname) = 'taxreturn_iraaccount', false) AS isiraaccount,
           COALESCE(lower(ws.screenname) = 'taxreturn_irsstimuluspayment', false) AS isirsstimuluspayment,
           COALESCE(lower(ws.screenname) = 'taxreturn_isa', false) AS isisa,
           COALESCE(lower(ws.screenname) = 'taxreturn_lasttaxfileyear', false) AS islasttaxfileyear,
           COALESCE(lower(ws.screenname) = 'taxreturn_lifeinsurance', false) AS islifeinsurance,
           COALESCE(lower(ws.screenname) = 'taxreturn_maritalstatus', false) AS ismaritalstatus,
           COALESCE(lower(ws.screenname) = 'taxreturn_nationality', false) AS isnationality,
           COALESCE(lower(ws.screenname) = 'taxreturn_nonuscapitalgainnonproperty', false) AS isnonuscapitalgainnonproperty,
           COALESCE(lower(ws.screenname) = 'taxreturn_nonusdividend', false) AS isnonusdividend,
           COALESCE(lower(ws.screenname) = 'taxreturn_nonusemployerpension', false) AS isnonusemployerpension,
           COALESCE(lower(ws.screenname) = 'taxreturn_nonusemployment', false) AS isnonusemployment,
           COALESCE(lower(ws.screenname) = 'taxreturn_nonusfund', false) AS isnonusfund,
           COALESCE(lower(ws.screenname) = 'taxreturn_nonusinterest', false) AS isnonusinterest,
           COALESCE(lower(ws.screenname) = 'taxreturn_nonuspartnership', false) AS isnonuspartnership,
           COALESCE(lower(ws.screenname) = 'taxreturn_nonusprivatepension', false) AS isnonusprivatepension,
           COALESCE(lower(ws.screenname) = 'taxreturn_nonusselfemploymentexpense', false) AS isnonusselfemploymentexpense,
           COALESCE(lower(ws.screenname) = 'taxreturn_nonustaxpaid', false) AS isnonustaxpaid,
           COALESCE(lower(ws.screenname) = 'taxreturn_nonustrust', false) AS isnonustrust,
           COALESCE(lower(ws.screenname) = 'taxreturn_otherinfo', false) AS isotherinfo,
           COALESCE(lower(ws.screenname) = 'taxreturn_propertyexpense', false) AS ispropertyexpense,
           COALESCE(lower(ws.screenname) = 'taxreturn_propertyincome', false) AS ispropertyincome,
           COALESCE(lower(ws.screenname) = 'taxreturn_residentialaddress', false) AS isresidentialaddress,
           COALESCE(lower(ws.screenname) = 'taxreturn_sipp', false) AS issipp,
           COALESCE(lower(ws.screenname) = 'taxreturn_statefiling', false) AS isstatefiling,
           COALESCE(lower(ws.screenname) = 'taxreturn_uscapitalgainnonproperty', false) AS isuscapitalgainnonproperty,
           COALESCE(lower(ws.screenname) = 'taxreturn_usdividend', false) AS isusdividend,
           COALESCE(lower(ws.screenname) = 'taxreturn_usinterest', false) AS isusinterest,
           COALESCE(lower(ws.screenname) = 'taxreturn_uspartnership', false) AS isuspartnership,
           COALESCE(lower(ws.screenname) = 'taxreturn_usproperty', false) AS isusproperty,
           COALESCE(lower(ws.screenname) = 'taxreturn_usretirement', false) AS isusretirement,
           COALESCE(lower(ws.screenname) = 'taxreturn_usselfemployment', false) AS isusselfemployment,
           COALESCE(lower(ws.screenname) = 'taxreturn_usselfemploymentexpense', false) AS isusselfemploymentexpense,
           COALESCE(lower(ws.screenname) = 'taxreturn_usstudentloan', false) AS isusstudentloan,
           COALESCE(lower(ws.screenname) = 'taxreturn_ustaxpaid', false) AS isustaxpaid,
           COALESCE(lower(ws.screenname) = 'taxreturn_ustravel', false) AS isustravel,
           COALESCE(lower(ws.screenname) = 'taxreturn_virtualcurrency', false) AS isvirtualcurrency,
           telrarel_questionstatusname(s.questionstatusid) AS questionstatusname,
           t.taxreturnid::int AS taxreturnid,
           telrarel_questionstatustrafficlightid(s.questionstatusid) AS trafficlightid,
           ws.winscreenid::int AS winscreenid,
           j1.questiontext::varchar AS questiontext,
           ws.questionid::int AS questionid,
           COALESCE(lower(ws.screenname) = 'taxreturn_advancechildtaxcredit', false) AS isadvancechildtaxcredit,
           COALESCE(lower(ws.screenname) = 'taxreturn_dependentexpense', false) AS isdependentexpense,
           COALESCE(lower(ws.screenname) = 'taxreturn_educationexpense', false) AS iseducationexpense,
           COALESCE(lower(ws.screenname) = 'taxreturn_hsacontribution', false) AS ishsacontribution,
           COALESCE(lower(ws.screenname) = 'taxreturn_hsadistribution', false) AS ishsadistribution,
           COALESCE(lower(ws.screenname) = 'taxreturn_nonuscompany', false) AS isnonuscompany,
           COALESCE(lower(ws.screenname) = 'taxreturn_nonusselfemployment', false) AS isnonusselfemployment,
           COALESCE(lower(ws.screenname) = 'taxreturn_nonusunemploymentbenefit', false) AS isnonusunemploymentbenefit,
           COALESCE(lower(ws.screenname) = 'taxreturn_pfic', false) AS ispfic,
           COALESCE(lower(ws.screenname) = 'taxreturn_usgovtpayment', false) AS isusgovtpayment,
           COALESCE(lower(ws.screenname) = 'taxreturn_usunemploymentbenefit', false) AS isusunemploymentbenefit,
           COALESCE(lower(ws.screenname) = 'taxreturn_fbar', false) AS isfbar,
           COALESCE(lower(ws.screenname) = 'taxreturn_nonusemploymentincome', false) AS isnonusemploymentincome,
           COALESCE(lower(ws.screenname) = 'taxreturn_usemploymentincome', false) AS isusemploymentincome,
           COALESCE(lower(ws.screenname) = 'taxreturn_nonusemploymentstockoption', false) AS isnonusemploymentstockoption,
           COALESCE(lower(ws.screenname) = 'taxreturn_fatcaasset', false) AS isfatcaasset,
           COALESCE(lower(ws.screenname) = 'taxreturn_fbarasset', false) AS isfbarasset,
           COALESCE(lower(ws.screenname) = 'taxreturn_nonusselfemploymentvehicle', false) AS isnonusselfemploymentvehicle,
           COALESCE(lower(ws.screenname) = 'taxreturn_usselfemploymentvehicle', false) AS isusselfemploymentvehicle,
           COALESCE(lower(ws.screenname) = 'taxreturn_alimonypaid', false) AS isalimonypaid,
           COALESCE(lower(ws.screenname) = 'taxreturn_alimonyreceived', false) AS isalimonyreceived,
           COALESCE(lower(ws.screenname) = 'taxreturn_uscharitycontribution', false) AS isuscharitycontribution,
           COALESCE(lower(ws.screenname) = 'taxreturn_feieexpense', false) AS isfeieexpense,
           COALESCE(lower(ws.screenname) = 'taxreturn_pficsale', false) AS ispficsale,
           COALESCE(lower(ws.screenname) = 'taxreturn_irsconsent1', false) AS isirsconsent1,
           COALESCE(lower(ws.screenname) = 'taxreturn_irsconsent2', false) AS isirsconsent2,
           COALESCE(lower(ws.screenname) = 'taxreturn_termsconsent', false) AS istermsconsent,
           COALESCE(lower(ws.screenname) = 'taxreturn_start', false) AS isstart,
           COALESCE(lower(ws.screenname) = 'taxreturn_propertyimprovement', false) AS ispropertyimprovement,
           COALESCE(lower(ws.screenname) = 'taxreturn_capitalgainpropertyimprovement', false) AS iscapitalgainpropertyimprovement,
           COALESCE(lower(ws.screenname) = 'taxreturn_capitalgainpropertyrentalperiod', false) AS iscapitalgainpropertyrentalperiod,
           COALESCE(lower(ws.screenname) = 'taxreturn_statefilingidentity', false) AS isstatefilingidentity,
           COALESCE(lower(ws.screenname) = 'taxreturn_homehistory', false) AS ishomehistory,
           COALESCE(lower(ws.screenname) = 'taxreturn_ippin', false) AS isippin,
           COALESCE(lower(ws.screenname) = 'taxreturn_qualifiedhealthplan', false) AS isqualifiedhealthplan
    FROM taxreturn t
    JOIN winscreen ws ON t.taxreturntypeid IS NOT NULL
    LEFT JOIN question j1 ON j1.questionid = ws.questionid
    CROSS JOIN LATERAL (SELECT telrarel_sectionstatusid(t.taxreturnid, ws.screenname) AS questionstatusid) s
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
      AND (p_questionid IS NULL OR ws.questionid = p_questionid)
    ORDER BY t.taxreturnid, j1.sortorder, ws.sortorder
$$;

-- usp_GetTaxReturnComplexity (get-entity)
CREATE FUNCTION usp_gettaxreturncomplexity(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (calcprojectcomplexityname varchar, complexityvalue numeric, overrideprojectcomplexityid int, projectcomplexitytypename varchar, taxreturncomplexityid int, taxreturnid int)
LANGUAGE sql STABLE AS $$
    SELECT (SELECT x.projectcomplexityname FROM projectcomplexity x WHERE x.projectcomplexityid = COALESCE(t.overrideprojectcomplexityid, j.projectcomplexityid))::varchar AS calcprojectcomplexityname,
           COALESCE(t.overrideprojectcomplexityid, j.projectcomplexityid)::numeric AS complexityvalue,
           t.overrideprojectcomplexityid::int AS overrideprojectcomplexityid,
           (SELECT x.projectcomplexityname FROM projectcomplexity x WHERE x.projectcomplexityid = j.projectcomplexityid)::varchar AS projectcomplexitytypename,
           t.taxreturncomplexityid::int AS taxreturncomplexityid,
           t.taxreturnid::int AS taxreturnid
    FROM taxreturncomplexity t
    LEFT JOIN taxreturn j ON j.taxreturnid = t.taxreturnid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturncomplexityid
$$;

-- usp_GetTaxReturnFile (get-entity)
CREATE FUNCTION usp_gettaxreturnfile(
    p_taxreturnfileid int DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL,
    p_filesubtypeid int DEFAULT NULL)
RETURNS TABLE (filesubtypename varchar, taxreturnfileid int, taxreturnid int, clientid int, filesubtypeid int, isnotdatasubmission boolean, filerefid int, filesizemb varchar, lastupdatedtext varchar, filenameandextension varchar, filereffullname varchar)
LANGUAGE sql STABLE AS $$
    SELECT j1.filesubtypename::varchar AS filesubtypename,
           t.taxreturnfileid::int AS taxreturnfileid,
           t.taxreturnid::int AS taxreturnid,
           t.clientid::int AS clientid,
           t.filesubtypeid::int AS filesubtypeid,
           COALESCE(t.isnotdatasubmission, false) AS isnotdatasubmission,
           t.filerefid::int AS filerefid,
           round(j2.filesize / 1048576.0, 2)::varchar AS filesizemb,
           to_char(COALESCE(t.updateddatetime, t.addeddatetime), 'DD/MM/YYYY HH24:MI')::varchar AS lastupdatedtext,
           concat(j2.filename, j2.fileextension)::varchar AS filenameandextension,
           j2.filereffullname::varchar AS filereffullname
    FROM taxreturnfile t
    LEFT JOIN filesubtype j1 ON j1.filesubtypeid = t.filesubtypeid
    LEFT JOIN fileref j2 ON j2.filerefid = t.filerefid
    WHERE (p_taxreturnfileid IS NULL OR t.taxreturnfileid = p_taxreturnfileid)
      AND (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
      AND (p_filesubtypeid IS NULL OR t.filesubtypeid = p_filesubtypeid)
    ORDER BY t.taxreturnfileid
$$;

-- usp_GetTaxReturnTypeCaption_All (get-special)
CREATE FUNCTION usp_gettaxreturntypecaption_all(
    p_taxreturntypecaptionid int DEFAULT NULL,
    p_taxreturntypeid int DEFAULT NULL,
    p_screenid int DEFAULT NULL,
    p_isnotextralabel boolean DEFAULT NULL,
    p_questionid int DEFAULT NULL,
    p_cchexportquestioninfostatusid int DEFAULT NULL,
    p_cchimportquestioninfostatusid int DEFAULT NULL,
    p_copyquestioninfostatusid int DEFAULT NULL,
    p_dbsearchtext varchar DEFAULT NULL,
    p_isnotmastercaption boolean DEFAULT NULL)
RETURNS TABLE (captionid int, taxreturntypecaptionid int, taxreturntypeid int, columnname varchar, screenid int, trafficlightid int, screenfullcaption varchar, shortcaption varchar, isnotextralabel boolean, caption varchar, taxreturntypefullname varchar, mastercaption varchar, questionid int, questiontext varchar, cchexportquestioninfostatusid int, cchimportquestioninfostatusid int, copyquestioninfostatusid int, internalnotes varchar, cchexportquestioninfostatusname varchar, cchimportquestioninfostatusname varchar, copyquestioninfostatusname varchar, shortinternalnotes varchar, isnotmastercaption boolean, helptextid int, hasscreencontrolid boolean, hashelptextid boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.captionid::int AS captionid,
           t.taxreturntypecaptionid::int AS taxreturntypecaptionid,
           t.taxreturntypeid::int AS taxreturntypeid,
           sc.controlname::varchar AS columnname,
           sc.screenid::int AS screenid,
           CASE WHEN t.caption IS DISTINCT FROM (SELECT m.caption FROM taxreturntypecaption m JOIN taxreturntype mt ON mt.taxreturntypeid = m.taxreturntypeid AND mt.ismaster WHERE m.captionid = t.captionid ORDER BY m.taxreturntypecaptionid LIMIT 1) THEN 2 ELSE 1 END AS trafficlightid,
           s.screenfullcaption::varchar AS screenfullcaption,
           left(t.caption, 50)::varchar AS shortcaption,
           (t.screencontrolid IS NOT NULL) AS isnotextralabel,
           t.caption::varchar AS caption,
           telrarel_taxreturntypefullname(t.taxreturntypeid) AS taxreturntypefullname,
           (SELECT m.caption FROM taxreturntypecaption m JOIN taxreturntype mt ON mt.taxreturntypeid = m.taxreturntypeid AND mt.ismaster WHERE m.captionid = t.captionid ORDER BY m.taxreturntypecaptionid LIMIT 1)::varchar AS mastercaption,
           -- a screen's question set is its win screen's (the same screen name)
           ws.questionid::int AS questionid,
           (SELECT q.questiontext FROM question q WHERE q.questionid = ws.questionid)::varchar AS questiontext,
           t.cchexportquestioninfostatusid::int AS cchexportquestioninfostatusid,
           t.cchimportquestioninfostatusid::int AS cchimportquestioninfostatusid,
           t.copyquestioninfostatusid::int AS copyquestioninfostatusid,
           t.internalnotes::varchar AS internalnotes,
           (SELECT x.questioninfostatusname FROM questioninfostatus x WHERE x.questioninfostatusid = t.cchexportquestioninfostatusid)::varchar AS cchexportquestioninfostatusname,
           (SELECT x.questioninfostatusname FROM questioninfostatus x WHERE x.questioninfostatusid = t.cchimportquestioninfostatusid)::varchar AS cchimportquestioninfostatusname,
           (SELECT x.questioninfostatusname FROM questioninfostatus x WHERE x.questioninfostatusid = t.copyquestioninfostatusid)::varchar AS copyquestioninfostatusname,
           left(t.internalnotes, 50)::varchar AS shortinternalnotes,
           NOT COALESCE((SELECT tt.ismaster FROM taxreturntype tt WHERE tt.taxreturntypeid = t.taxreturntypeid), false) AS isnotmastercaption,
           -- a caption's help text is the one saved under its caption id (Help Text >> saves it so)
           (SELECT h.helptextid FROM helptext h WHERE h.captionid = t.captionid ORDER BY h.helptextid LIMIT 1)::int AS helptextid,
           (t.screencontrolid IS NOT NULL) AS hasscreencontrolid,
           EXISTS (SELECT FROM helptext h WHERE h.captionid = t.captionid) AS hashelptextid
    FROM taxreturntypecaption t
    LEFT JOIN dbscreencontrol sc ON sc.screencontrolid = t.screencontrolid
    LEFT JOIN dbscreen s ON s.screenid = sc.screenid
    LEFT JOIN winscreen ws ON ws.screenname = s.screenname
    WHERE (p_taxreturntypecaptionid IS NULL OR t.taxreturntypecaptionid = p_taxreturntypecaptionid)
      AND (p_taxreturntypeid IS NULL OR t.taxreturntypeid = p_taxreturntypeid)
      AND (p_screenid IS NULL OR sc.screenid = p_screenid)
      AND (p_cchexportquestioninfostatusid IS NULL OR t.cchexportquestioninfostatusid = p_cchexportquestioninfostatusid)
      AND (p_cchimportquestioninfostatusid IS NULL OR t.cchimportquestioninfostatusid = p_cchimportquestioninfostatusid)
      AND (p_copyquestioninfostatusid IS NULL OR t.copyquestioninfostatusid = p_copyquestioninfostatusid)
      AND (p_dbsearchtext IS NULL OR concat_ws(' ', t.caption, t.internalnotes) ILIKE '%' || p_dbsearchtext || '%')
      AND (p_isnotmastercaption IS NOT TRUE OR NOT COALESCE((SELECT tt.ismaster FROM taxreturntype tt WHERE tt.taxreturntypeid = t.taxreturntypeid), false))
      AND (p_isnotextralabel IS NOT TRUE OR t.screencontrolid IS NOT NULL)
    ORDER BY t.taxreturntypecaptionid
$$;

-- usp_GetTaxReturnTypeCaption_List (get-list)
CREATE FUNCTION usp_gettaxreturntypecaption_list()
RETURNS TABLE (caption varchar, screencontrolid int, cellid int, taxreturntypeid int)
LANGUAGE sql STABLE AS $$
    SELECT t.caption::varchar AS caption,
           t.screencontrolid::int AS screencontrolid,
           t.cellid::int AS cellid,
           t.taxreturntypeid::int AS taxreturntypeid
    FROM taxreturntypecaption t
    ORDER BY t.taxreturntypecaptionid
$$;

-- usp_GetTaxReturnTypeTaxPeriod (get-entity)
CREATE FUNCTION usp_gettaxreturntypetaxperiod(
    p_isactive boolean DEFAULT NULL,
    p_taxreturntypeid int DEFAULT NULL)
RETURNS TABLE (isactive boolean, taxperiodid int, taxreturntypeid int, taxreturntypetaxperiodid int, taxperiodname varchar)
LANGUAGE sql STABLE AS $$
    SELECT COALESCE(t.isactive, false) AS isactive,
           t.taxperiodid::int AS taxperiodid,
           t.taxreturntypeid::int AS taxreturntypeid,
           t.taxreturntypetaxperiodid::int AS taxreturntypetaxperiodid,
           j1.taxperiodname::varchar AS taxperiodname
    FROM taxreturntypetaxperiod t
    LEFT JOIN taxperiod j1 ON j1.taxperiodid = t.taxperiodid
    WHERE (p_isactive IS NOT TRUE OR t.isactive)
      AND (p_taxreturntypeid IS NULL OR t.taxreturntypeid = p_taxreturntypeid)
    ORDER BY t.taxreturntypetaxperiodid
$$;

-- usp_GetTopData_TaxReturn (get-special)
CREATE FUNCTION usp_gettopdata_taxreturn(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientref varchar, emailaddress varchar, firstname varchar, hasusbankaccount boolean, lastname varchar, outputfilename varchar, outputfilepath varchar, socialsecurityno varchar, taxreturnid int, taxyear int, templateid int, topid_name varchar, topkey_name varchar, usbankaccountno varchar, usbankroutingno varchar, compositecorrespondencecounty varchar, compositecorrespondencepostcode varchar, compositecorrespondencetown varchar, cchbusinessunitname varchar, cchofficename varchar, cchreturngroupname varchar, hastaxcapitalgain boolean, hastaxproperty boolean, iscompositecorrespondenceus boolean, cchbankaccounttypename varchar, cchfilingstatusname varchar, feiecounty varchar, feiepostcode varchar, feietown varchar, presencetestenddateustext varchar, presenceteststartdateustext varchar, residentialcounty varchar, residentialpostcode varchar, residentialtown varchar, usdeparturedateustext varchar, feieyear int, isallfeie boolean, citizenrycchtaxcountrycode varchar, compositecorrespondencecchtaxcountrycode varchar, feiecchtaxcountrycode varchar, residentialcchtaxcountrycode varchar, bonafidepostcode varchar, bonafidetown varchar, hasbonafidebeenrentedtext boolean, hastaxpayment_us boolean, feie_usdamt numeric, residencestatusid_isbfr boolean, usornonus_medical_usdamt numeric, bonafidestreetaddress varchar, compositecorrespondencestreetaddress varchar, residentialstreetaddress varchar, bonafideusstatecode varchar, compositecorrespondenceusstatecode varchar, virtualcurrency_ynanswername varchar, spousebirthdateustext varchar, compositespousesocialsecurityno varchar, spousefirstname varchar, spouselastname varchar, cchoptimizationname varchar, fbarasset_isyes boolean, foreignaccount_isyes boolean, hasselfemploymenttaxexemption boolean, usreturndateustext varchar, feieemployername varchar, feie_isus boolean, residential_isus boolean, cchreturnversion int, irsstimulus2ndpayment_isyes boolean, irsstimuluspayment_isyes boolean, is2019orlater varchar, is2020orlater varchar, clientformattedname varchar, is2018orearlier varchar, birthdateustext varchar, occupation varchar, cchconfigurationsetname varchar, cchcountry varchar, hasnonusselfemploymentorpropertyincome boolean, irsstimulus2ndpaymentamt numeric, irsstimuluspaymentamt numeric, nonusselfemploymentcountrytext varchar, is2020orearlier varchar, inclspouse_isyes boolean, usornonus_charitycontributioncash_usdamt numeric, usornonus_nonusmortgageinterest_usdamt numeric, usornonus_personalpropertytax_usdamt numeric, usornonus_usmortgageinterest_usdamt numeric, compositecorrespondenceapartmentno varchar, compositevisatypetext varchar, middleinitial varchar, spouseemailaddress varchar, spousemiddleinitial varchar, spouseoccupation varchar, deletetemplateid int, hastaxdependent_matchanddelete boolean, hastaxdependent_matchandupdate boolean, ismatchanddeletereq boolean, hasusbankaccountno_matchanddelete boolean, prevusbankaccountno varchar, hasfeieemployment boolean, cchresidencetypename varchar, hastaxdividend_matchandupdate boolean, hastaxinterest_matchandupdate boolean, cchidentitytypename varchar, identityissuingusstatecode varchar, identityno varchar, spousecchidentitytypename varchar, spouseidentityissuingusstatecode varchar, spouseidentityno varchar, hastaxalimony_paid_matchanddelete boolean, hastaxalimony_paid_matchandupdate boolean, hastaxalimony_received_matchanddelete boolean, hsacontribution_isyes boolean, hsacontributionamt numeric, hastaxiracontribution_matchanddelete boolean, hastaxiracontribution_matchandupdate boolean, hsadistributionexpenseamt numeric, spousedependent_isyes boolean, spouse_isallfeie boolean, spousefeie_isus boolean, spousefeiecchtaxcountrycode varchar, spousefeiecounty varchar, spousefeiepostcode varchar, spousefeietown varchar, spousefeieemployername varchar, compositespousevisatypetext varchar, hasspousebonafidebeenrentedtext boolean, irsstimulus3rdpayment_isyes boolean, irsstimulus3rdpaymentamt numeric, is2021orearlier varchar, is2021orlater varchar, spousebonafidepostcode varchar, spousebonafidestreetaddress varchar, spousebonafidetown varchar, spousebonafideusstatecode varchar, spousecitizenrycchtaxcountrycode varchar, spousepresencetestenddateustext varchar, spousepresenceteststartdateustext varchar, spouseusdeparturedateustext varchar, spouseusreturndateustext varchar, hastaxfbar_matchandupdate boolean, hastaxselfemployment_matchanddelete boolean, hastaxselfemployment_matchandupdate boolean, hastaxpayment_usstateestimatetaxes boolean, hastaxpayment_usstateextensionpayment boolean, hastaxcharitycontribution boolean, hastaxcharitycontribution_fairmarketvalue5000orless boolean, hastaxcharitycontribution_fairmarketvaluegreatthan5000 boolean, ismarriedfilingjointly boolean, hastaxdependentprovider_matchanddelete boolean, hastaxdependentprovider_matchandupdate boolean, feie_cchemployertypename varchar, hasspousefeieemployment boolean, spousefeie_cchemployertypename varchar, hastaxpayment_prioryearbalance boolean, identityexpirydateustext varchar, identityissuedateustext varchar, spouseidentityexpirydateustext varchar, spouseidentityissuedateustext varchar, cchhsacoveragetypename varchar, is2022orlater varchar, cchtsjtypename_scha varchar, hasspouseselfemploymenttaxexemption boolean, spouse_cchoptimizationname varchar, feiefullstreetaddress varchar, spousefeiefullstreetaddress varchar, hastaxproperty_matchanddelete boolean, hastaxproperty_matchandupdate boolean, hasgeneraldata_matchanddelete boolean, hasinterest1099_matchanddelete boolean, hasinterest1099_matchandupdate boolean, hasrecoveryrebatecredit_matchandupdate boolean, hasschaitemizeddeductions_matchandupdate boolean, hasselfemployment_notus boolean, hastaxemployer_matchanddelete boolean, hastaxemployer_matchandupdate boolean, phonecodeandno varchar, feie_otheremployertypename varchar, spousefeie_otheremployertypename varchar, hasotherincome_matchandupdate boolean, livedinus_isyes boolean, spouselivedinus_isyes boolean, hasproforma boolean, hastaxdividend boolean, hastaxinterest boolean, iseustserviceline boolean, taxcontactuserinitials varchar, hasproformataxhomehistory_spouse boolean, hasproformataxhomehistory_taxpayer boolean, ippin varchar, spouseippin varchar, isversion5orgreater boolean, istaxfbar_suppressprinting boolean, hastaxfbar_matchanddelete boolean, compositecorrespondencecch3166countrycode varchar, compositefbarassetcountrytext varchar)
LANGUAGE sql STABLE AS $$
    SELECT j1.clientref::varchar AS clientref,
           COALESCE(NULLIF(j1.emailaddress, ''), j1.compositeemailaddress)::varchar AS emailaddress,
           t.firstname::varchar AS firstname,
           false AS hasusbankaccount,
           t.lastname::varchar AS lastname,
           ('TaxReturn' || t.taxreturnid || '.xml')::varchar AS outputfilename,
           (SELECT c.generatorroot || '/Output' FROM config c LIMIT 1)::varchar AS outputfilepath,
           COALESCE(NULLIF(j1.socialsecurityno, ''), j1.compositesocialsecurityno)::varchar AS socialsecurityno,
           t.taxreturnid::int AS taxreturnid,
           t.taxyear::int AS taxyear,
           COALESCE(t.templateid, (SELECT min(tp.templateid) FROM template tp))::int AS templateid,
           -- no code reads these (the first commit's generator that named the top row's id and key is not in it): none
           NULL::varchar AS topid_name,
           NULL::varchar AS topkey_name,
           t.usbankaccountno::varchar AS usbankaccountno,
           t.usbankroutingno::varchar AS usbankroutingno,
           (CASE WHEN COALESCE(t.correspondenceaddressynanswerid = 1, false) THEN t.correspondencecounty ELSE t.residentialcounty END)::varchar AS compositecorrespondencecounty,
           (CASE WHEN COALESCE(t.correspondenceaddressynanswerid = 1, false) THEN t.correspondencepostcode ELSE t.residentialpostcode END)::varchar AS compositecorrespondencepostcode,
           (CASE WHEN COALESCE(t.correspondenceaddressynanswerid = 1, false) THEN t.correspondencetown ELSE t.residentialtown END)::varchar AS compositecorrespondencetown,
           -- no table or setting holds the CCH business unit (CCH's own list): none
           NULL::varchar AS cchbusinessunitname,
           CASE WHEN j1.istrainingoffice THEN 'Training' ELSE COALESCE((SELECT o.cchofficename FROM office o WHERE o.officeid = j1.officeid), (SELECT c.cchofficename FROM config c LIMIT 1)) END::varchar AS cchofficename,
           (SELECT w.workflowtypename FROM workflowtype w WHERE w.workflowtypeid = COALESCE(t.workflowtypeid, j1.workflowtypeid, (SELECT o.workflowtypeid FROM office o WHERE o.officeid = j1.officeid)))::varchar AS cchreturngroupname,
           COALESCE(EXISTS (SELECT FROM taxcapitalgain c WHERE c.taxreturnid = t.taxreturnid), false) AS hastaxcapitalgain,
           COALESCE(EXISTS (SELECT FROM taxproperty c WHERE c.taxreturnid = t.taxreturnid), false) AS hastaxproperty,
           false AS iscompositecorrespondenceus,
           (SELECT x.bankaccounttypename FROM bankaccounttype x WHERE x.bankaccounttypeid = t.usbankaccounttypeid)::varchar AS cchbankaccounttypename,
           j2.filingstatusname::varchar AS cchfilingstatusname,
           (SELECT a.county FROM taxemployer e LEFT JOIN address a ON a.addressid = e.employeraddressid WHERE e.taxreturnid = t.taxreturnid AND e.tsjtypeid = 1 ORDER BY e.employmentstartdate NULLS LAST, e.taxemployerid LIMIT 1)::varchar AS feiecounty,
           (SELECT a.postcode FROM taxemployer e LEFT JOIN address a ON a.addressid = e.employeraddressid WHERE e.taxreturnid = t.taxreturnid AND e.tsjtypeid = 1 ORDER BY e.employmentstartdate NULLS LAST, e.taxemployerid LIMIT 1)::varchar AS feiepostcode,
           (SELECT a.town FROM taxemployer e LEFT JOIN address a ON a.addressid = e.employeraddressid WHERE e.taxreturnid = t.taxreturnid AND e.tsjtypeid = 1 ORDER BY e.employmentstartdate NULLS LAST, e.taxemployerid LIMIT 1)::varchar AS feietown,
           (CASE WHEN t.residencestatusid = 2 THEN to_char(make_date(COALESCE(t.feieyear, t.taxyear), 12, 31), 'MM/DD/YYYY') END)::varchar AS presencetestenddateustext,
           (CASE WHEN t.residencestatusid = 2 THEN to_char(make_date(COALESCE(t.feieyear, t.taxyear), 1, 1), 'MM/DD/YYYY') END)::varchar AS presenceteststartdateustext,
           t.residentialcounty::varchar AS residentialcounty,
           t.residentialpostcode::varchar AS residentialpostcode,
           t.residentialtown::varchar AS residentialtown,
           to_char(t.usdeparturedate, 'MM/DD/YYYY')::varchar AS usdeparturedateustext,
           t.feieyear::int AS feieyear,
           false AS isallfeie,
           (SELECT x.cchtaxcountrycode FROM country x WHERE x.countryid = t.nationalitycountry1id)::varchar AS citizenrycchtaxcountrycode,
           (SELECT x.cchtaxcountrycode FROM country x WHERE x.countryid = CASE WHEN COALESCE(t.correspondenceaddressynanswerid = 1, false) THEN t.correspondencecountryid ELSE t.residentialcountryid END)::varchar AS compositecorrespondencecchtaxcountrycode,
           (SELECT (SELECT x.cchtaxcountrycode FROM country x WHERE x.countryid = a.countryid) FROM taxemployer e LEFT JOIN address a ON a.addressid = e.employeraddressid WHERE e.taxreturnid = t.taxreturnid AND e.tsjtypeid = 1 ORDER BY e.employmentstartdate NULLS LAST, e.taxemployerid LIMIT 1)::varchar AS feiecchtaxcountrycode,
           (SELECT x.cchtaxcountrycode FROM country x WHERE x.countryid = t.residentialcountryid)::varchar AS residentialcchtaxcountrycode,
           (CASE WHEN COALESCE(t.residencestatusid = 1, false) THEN t.residentialpostcode END)::varchar AS bonafidepostcode,
           (CASE WHEN COALESCE(t.residencestatusid = 1, false) THEN t.residentialtown END)::varchar AS bonafidetown,
           false AS hasbonafidebeenrentedtext,
           false AS hastaxpayment_us,
           telrarel_taxexpenseusdsum(t.taxreturnid, ARRAY[3]) AS feie_usdamt,
           COALESCE(t.residencestatusid = 1, false) AS residencestatusid_isbfr,
           telrarel_taxexpenseusdsum(t.taxreturnid, ARRAY[1, 2], 'Medical') AS usornonus_medical_usdamt,
           (CASE WHEN COALESCE(t.residencestatusid = 1, false) THEN concat_ws(', ', t.residentialapartmentno, t.residentialstreetaddress) END)::varchar AS bonafidestreetaddress,
           (CASE WHEN COALESCE(t.correspondenceaddressynanswerid = 1, false) THEN t.correspondencestreetaddress ELSE t.residentialstreetaddress END)::varchar AS compositecorrespondencestreetaddress,
           t.residentialstreetaddress::varchar AS residentialstreetaddress,
           (CASE WHEN COALESCE(t.residencestatusid = 1, false) THEN (SELECT x.usstatecode FROM usstate x WHERE x.usstateid = t.residentialusstateid) END)::varchar AS bonafideusstatecode,
           (SELECT x.usstatecode FROM usstate x WHERE x.usstateid = CASE WHEN COALESCE(t.correspondenceaddressynanswerid = 1, false) THEN t.correspondenceusstateid ELSE t.residentialusstateid END)::varchar AS compositecorrespondenceusstatecode,
           telrarel_ynanswername(t.virtualcurrencyynanswerid) AS virtualcurrency_ynanswername,
           to_char(t.spousebirthdate, 'MM/DD/YYYY')::varchar AS spousebirthdateustext,
           t.compositespousesocialsecurityno::varchar AS compositespousesocialsecurityno,
           t.spousefirstname::varchar AS spousefirstname,
           t.spouselastname::varchar AS spouselastname,
           (SELECT x.foreigntaxstatusname FROM foreigntaxstatus x WHERE x.foreigntaxstatusid = t.foreigntaxstatusid)::varchar AS cchoptimizationname,
           COALESCE(t.fbarassetynanswerid = 1, false) AS fbarasset_isyes,
           COALESCE(t.foreignaccountynanswerid = 1, false) AS foreignaccount_isyes,
           false AS hasselfemploymenttaxexemption,
           to_char(t.usreturndate, 'MM/DD/YYYY')::varchar AS usreturndateustext,
           (SELECT e.employername FROM taxemployer e LEFT JOIN address a ON a.addressid = e.employeraddressid WHERE e.taxreturnid = t.taxreturnid AND e.tsjtypeid = 1 ORDER BY e.employmentstartdate NULLS LAST, e.taxemployerid LIMIT 1)::varchar AS feieemployername,
           false AS feie_isus,
           false AS residential_isus,
           COALESCE(t.cchreturnversion, 1)::int AS cchreturnversion,
           COALESCE(t.irsstimulus2ndpaymentynanswerid = 1, false) AS irsstimulus2ndpayment_isyes,
           COALESCE(t.irsstimuluspaymentynanswerid = 1, false) AS irsstimuluspayment_isyes,
           (CASE WHEN t.taxyear >= 2019 THEN 'True' ELSE 'False' END)::varchar AS is2019orlater,
           (CASE WHEN t.taxyear >= 2020 THEN 'True' ELSE 'False' END)::varchar AS is2020orlater,
           concat_ws(' ', t.lastname || ',', t.firstname, left(t.middlename, 1))::varchar AS clientformattedname,
           (CASE WHEN t.taxyear <= 2018 THEN 'True' ELSE 'False' END)::varchar AS is2018orearlier,
           to_char(t.birthdate, 'MM/DD/YYYY')::varchar AS birthdateustext,
           t.occupation::varchar AS occupation,
           -- no table or setting holds the CCH configuration set (CCH's own list): none
           NULL::varchar AS cchconfigurationsetname,
           (SELECT c.cchcountry FROM config c LIMIT 1)::varchar AS cchcountry,
           false AS hasnonusselfemploymentorpropertyincome,
           t.irsstimulus2ndpaymentamt::numeric AS irsstimulus2ndpaymentamt,
           t.irsstimuluspaymentamt::numeric AS irsstimuluspaymentamt,
           (SELECT string_agg(DISTINCT x.countryname, ', ') FROM taxselfemployment s JOIN address a ON a.addressid = s.addressid JOIN country x ON x.countryid = a.countryid WHERE s.taxreturnid = t.taxreturnid AND NOT x.isus)::varchar AS nonusselfemploymentcountrytext,
           (CASE WHEN t.taxyear <= 2020 THEN 'True' ELSE 'False' END)::varchar AS is2020orearlier,
           COALESCE(t.inclspouseynanswerid = 1, false) AS inclspouse_isyes,
           telrarel_taxexpenseusdsum(t.taxreturnid, ARRAY[1, 2], 'Charity Contribution (Cash)') AS usornonus_charitycontributioncash_usdamt,
           telrarel_taxexpenseusdsum(t.taxreturnid, ARRAY[1, 2], 'Non US Mortgage Interest') AS usornonus_nonusmortgageinterest_usdamt,
           telrarel_taxexpenseusdsum(t.taxreturnid, ARRAY[1, 2], 'Personal Property Tax') AS usornonus_personalpropertytax_usdamt,
           telrarel_taxexpenseusdsum(t.taxreturnid, ARRAY[1, 2], 'US Mortgage Interest') AS usornonus_usmortgageinterest_usdamt,
           (CASE WHEN COALESCE(t.correspondenceaddressynanswerid = 1, false) THEN t.correspondenceapartmentno ELSE t.residentialapartmentno END)::varchar AS compositecorrespondenceapartmentno,
           (SELECT CASE WHEN x.isother THEN COALESCE(t.visatypetext, x.visatypename) ELSE x.visatypename END FROM visatype x WHERE x.visatypeid = t.visatypeid)::varchar AS compositevisatypetext,
           left(t.middlename, 1)::varchar AS middleinitial,
           t.spouseemailaddress::varchar AS spouseemailaddress,
           left(t.spousemiddlename, 1)::varchar AS spousemiddleinitial,
           t.spouseoccupation::varchar AS spouseoccupation,
           t.deletetemplateid::int AS deletetemplateid,
           false AS hastaxdependent_matchanddelete,
           false AS hastaxdependent_matchandupdate,
           false AS ismatchanddeletereq,
           false AS hasusbankaccountno_matchanddelete,
           (SELECT p.usbankaccountno FROM taxreturn p WHERE p.clientid = t.clientid AND p.taxyear = t.taxyear - 1 ORDER BY p.taxreturnid DESC LIMIT 1)::varchar AS prevusbankaccountno,
           false AS hasfeieemployment,
           (SELECT x.residencetypename FROM residencetype x WHERE x.residencetypeid = t.residencetypeid)::varchar AS cchresidencetypename,
           false AS hastaxdividend_matchandupdate,
           false AS hastaxinterest_matchandupdate,
           (SELECT x.identitytypename FROM identitytype x WHERE x.identitytypeid = t.identitytypeid)::varchar AS cchidentitytypename,
           (SELECT x.usstatecode FROM usstate x WHERE x.usstateid = t.identityissuingusstateid)::varchar AS identityissuingusstatecode,
           t.identityno::varchar AS identityno,
           (SELECT x.identitytypename FROM identitytype x WHERE x.identitytypeid = t.spouseidentitytypeid)::varchar AS spousecchidentitytypename,
           (SELECT x.usstatecode FROM usstate x WHERE x.usstateid = t.spouseidentityissuingusstateid)::varchar AS spouseidentityissuingusstatecode,
           t.spouseidentityno::varchar AS spouseidentityno,
           false AS hastaxalimony_paid_matchanddelete,
           false AS hastaxalimony_paid_matchandupdate,
           false AS hastaxalimony_received_matchanddelete,
           COALESCE(t.hsacontributionynanswerid = 1, false) AS hsacontribution_isyes,
           t.hsacontributionamt::numeric AS hsacontributionamt,
           false AS hastaxiracontribution_matchanddelete,
           false AS hastaxiracontribution_matchandupdate,
           t.hsadistributionexpenseamt::numeric AS hsadistributionexpenseamt,
           COALESCE(t.spousedependentynanswerid = 1, false) AS spousedependent_isyes,
           false AS spouse_isallfeie,
           false AS spousefeie_isus,
           (SELECT (SELECT x.cchtaxcountrycode FROM country x WHERE x.countryid = a.countryid) FROM taxemployer e LEFT JOIN address a ON a.addressid = e.employeraddressid WHERE e.taxreturnid = t.taxreturnid AND e.tsjtypeid = 2 ORDER BY e.employmentstartdate NULLS LAST, e.taxemployerid LIMIT 1)::varchar AS spousefeiecchtaxcountrycode,
           (SELECT a.county FROM taxemployer e LEFT JOIN address a ON a.addressid = e.employeraddressid WHERE e.taxreturnid = t.taxreturnid AND e.tsjtypeid = 2 ORDER BY e.employmentstartdate NULLS LAST, e.taxemployerid LIMIT 1)::varchar AS spousefeiecounty,
           (SELECT a.postcode FROM taxemployer e LEFT JOIN address a ON a.addressid = e.employeraddressid WHERE e.taxreturnid = t.taxreturnid AND e.tsjtypeid = 2 ORDER BY e.employmentstartdate NULLS LAST, e.taxemployerid LIMIT 1)::varchar AS spousefeiepostcode,
           (SELECT a.town FROM taxemployer e LEFT JOIN address a ON a.addressid = e.employeraddressid WHERE e.taxreturnid = t.taxreturnid AND e.tsjtypeid = 2 ORDER BY e.employmentstartdate NULLS LAST, e.taxemployerid LIMIT 1)::varchar AS spousefeietown,
           (SELECT e.employername FROM taxemployer e LEFT JOIN address a ON a.addressid = e.employeraddressid WHERE e.taxreturnid = t.taxreturnid AND e.tsjtypeid = 2 ORDER BY e.employmentstartdate NULLS LAST, e.taxemployerid LIMIT 1)::varchar AS spousefeieemployername,
           (SELECT CASE WHEN x.isother THEN COALESCE(t.spousevisatypetext, x.visatypename) ELSE x.visatypename END FROM visatype x WHERE x.visatypeid = t.spousevisatypeid)::varchar AS compositespousevisatypetext,
           false AS hasspousebonafidebeenrentedtext,
           COALESCE(t.irsstimulus3rdpaymentynanswerid = 1, false) AS irsstimulus3rdpayment_isyes,
           t.irsstimulus3rdpaymentamt::numeric AS irsstimulus3rdpaymentamt,
           (CASE WHEN t.taxyear <= 2021 THEN 'True' ELSE 'False' END)::varchar AS is2021orearlier,
           (CASE WHEN t.taxyear >= 2021 THEN 'True' ELSE 'False' END)::varchar AS is2021orlater,
           (CASE WHEN COALESCE(t.spouseresidencestatusid = 1, false) THEN t.residentialpostcode END)::varchar AS spousebonafidepostcode,
           (CASE WHEN COALESCE(t.spouseresidencestatusid = 1, false) THEN concat_ws(', ', t.residentialapartmentno, t.residentialstreetaddress) END)::varchar AS spousebonafidestreetaddress,
           (CASE WHEN COALESCE(t.spouseresidencestatusid = 1, false) THEN t.residentialtown END)::varchar AS spousebonafidetown,
           (CASE WHEN COALESCE(t.spouseresidencestatusid = 1, false) THEN (SELECT x.usstatecode FROM usstate x WHERE x.usstateid = t.residentialusstateid) END)::varchar AS spousebonafideusstatecode,
           (SELECT x.cchtaxcountrycode FROM country x WHERE x.countryid = t.spousenationalitycountry1id)::varchar AS spousecitizenrycchtaxcountrycode,
           (CASE WHEN t.spouseresidencestatusid = 2 THEN to_char(make_date(COALESCE(t.spousefeieyear, t.taxyear), 12, 31), 'MM/DD/YYYY') END)::varchar AS spousepresencetestenddateustext,
           (CASE WHEN t.spouseresidencestatusid = 2 THEN to_char(make_date(COALESCE(t.spousefeieyear, t.taxyear), 1, 1), 'MM/DD/YYYY') END)::varchar AS spousepresenceteststartdateustext,
           to_char(t.spouseusdeparturedate, 'MM/DD/YYYY')::varchar AS spouseusdeparturedateustext,
           to_char(t.spouseusreturndate, 'MM/DD/YYYY')::varchar AS spouseusreturndateustext,
           false AS hastaxfbar_matchandupdate,
           false AS hastaxselfemployment_matchanddelete,
           false AS hastaxselfemployment_matchandupdate,
           false AS hastaxpayment_usstateestimatetaxes,
           false AS hastaxpayment_usstateextensionpayment,
           COALESCE(EXISTS (SELECT FROM taxcharitycontribution c WHERE c.taxreturnid = t.taxreturnid), false) AS hastaxcharitycontribution,
           false AS hastaxcharitycontribution_fairmarketvalue5000orless,
           false AS hastaxcharitycontribution_fairmarketvaluegreatthan5000,
           COALESCE(j2.ismarriedfilingjointly, false) AS ismarriedfilingjointly,
           false AS hastaxdependentprovider_matchanddelete,
           false AS hastaxdependentprovider_matchandupdate,
           (SELECT (SELECT x.employertypename FROM employertype x WHERE x.employertypeid = e.employertypeid) FROM taxemployer e LEFT JOIN address a ON a.addressid = e.employeraddressid WHERE e.taxreturnid = t.taxreturnid AND e.tsjtypeid = 1 ORDER BY e.employmentstartdate NULLS LAST, e.taxemployerid LIMIT 1)::varchar AS feie_cchemployertypename,
           false AS hasspousefeieemployment,
           (SELECT (SELECT x.employertypename FROM employertype x WHERE x.employertypeid = e.employertypeid) FROM taxemployer e LEFT JOIN address a ON a.addressid = e.employeraddressid WHERE e.taxreturnid = t.taxreturnid AND e.tsjtypeid = 2 ORDER BY e.employmentstartdate NULLS LAST, e.taxemployerid LIMIT 1)::varchar AS spousefeie_cchemployertypename,
           false AS hastaxpayment_prioryearbalance,
           to_char(t.identityexpirydate, 'MM/DD/YYYY')::varchar AS identityexpirydateustext,
           to_char(t.identityissuedate, 'MM/DD/YYYY')::varchar AS identityissuedateustext,
           to_char(t.spouseidentityexpirydate, 'MM/DD/YYYY')::varchar AS spouseidentityexpirydateustext,
           to_char(t.spouseidentityissuedate, 'MM/DD/YYYY')::varchar AS spouseidentityissuedateustext,
           (SELECT x.hsacoveragetypename FROM hsacoveragetype x WHERE x.hsacoveragetypeid = t.hsacoveragetypeid)::varchar AS cchhsacoveragetypename,
           (CASE WHEN t.taxyear >= 2022 THEN 'True' ELSE 'False' END)::varchar AS is2022orlater,
           (CASE WHEN COALESCE(j2.ismarriedfilingjointly, false) THEN 'Joint' ELSE 'Taxpayer' END)::varchar AS cchtsjtypename_scha,
           false AS hasspouseselfemploymenttaxexemption,
           (SELECT x.foreigntaxstatusname FROM foreigntaxstatus x WHERE x.foreigntaxstatusid = t.spouseforeigntaxstatusid)::varchar AS spouse_cchoptimizationname,
           (SELECT concat_ws(', ', a.apartmentno, a.streetaddress) FROM taxemployer e LEFT JOIN address a ON a.addressid = e.employeraddressid WHERE e.taxreturnid = t.taxreturnid AND e.tsjtypeid = 1 ORDER BY e.employmentstartdate NULLS LAST, e.taxemployerid LIMIT 1)::varchar AS feiefullstreetaddress,
           (SELECT concat_ws(', ', a.apartmentno, a.streetaddress) FROM taxemployer e LEFT JOIN address a ON a.addressid = e.employeraddressid WHERE e.taxreturnid = t.taxreturnid AND e.tsjtypeid = 2 ORDER BY e.employmentstartdate NULLS LAST, e.taxemployerid LIMIT 1)::varchar AS spousefeiefullstreetaddress,
           false AS hastaxproperty_matchanddelete,
           false AS hastaxproperty_matchandupdate,
           false AS hasgeneraldata_matchanddelete,
           false AS hasinterest1099_matchanddelete,
           false AS hasinterest1099_matchandupdate,
           false AS hasrecoveryrebatecredit_matchandupdate,
           false AS hasschaitemizeddeductions_matchandupdate,
           false AS hasselfemployment_notus,
           false AS hastaxemployer_matchanddelete,
           false AS hastaxemployer_matchandupdate,
           t.phoneno::varchar AS phonecodeandno,
           (SELECT e.otheremployertypename FROM taxemployer e LEFT JOIN address a ON a.addressid = e.employeraddressid WHERE e.taxreturnid = t.taxreturnid AND e.tsjtypeid = 1 ORDER BY e.employmentstartdate NULLS LAST, e.taxemployerid LIMIT 1)::varchar AS feie_otheremployertypename,
           (SELECT e.otheremployertypename FROM taxemployer e LEFT JOIN address a ON a.addressid = e.employeraddressid WHERE e.taxreturnid = t.taxreturnid AND e.tsjtypeid = 2 ORDER BY e.employmentstartdate NULLS LAST, e.taxemployerid LIMIT 1)::varchar AS spousefeie_otheremployertypename,
           false AS hasotherincome_matchandupdate,
           COALESCE(t.livedinusynanswerid = 1, false) AS livedinus_isyes,
           COALESCE(t.spouselivedinusynanswerid = 1, false) AS spouselivedinus_isyes,
           COALESCE(t.proformaynanswerid = 1, false) AS hasproforma,
           COALESCE(EXISTS (SELECT FROM taxdividend c WHERE c.taxreturnid = t.taxreturnid), false) AS hastaxdividend,
           COALESCE(EXISTS (SELECT FROM taxinterest c WHERE c.taxreturnid = t.taxreturnid), false) AS hastaxinterest,
           false AS iseustserviceline,
           (SELECT u.userinitials FROM dbuser u WHERE u.dbuserid = j1.taxcontactuid)::varchar AS taxcontactuserinitials,
           false AS hasproformataxhomehistory_spouse,
           false AS hasproformataxhomehistory_taxpayer,
           t.ippin::varchar AS ippin,
           t.spouseippin::varchar AS spouseippin,
           false AS isversion5orgreater,
           false AS istaxfbar_suppressprinting,
           false AS hastaxfbar_matchanddelete,
           (SELECT x.cchclientcountrycode FROM country x WHERE x.countryid = CASE WHEN COALESCE(t.correspondenceaddressynanswerid = 1, false) THEN t.correspondencecountryid ELSE t.residentialcountryid END)::varchar AS compositecorrespondencecch3166countrycode,
           t.fbarassetcountrytext::varchar AS compositefbarassetcountrytext
    FROM taxreturn t
    LEFT JOIN client j1 ON j1.clientid = t.clientid
    LEFT JOIN filingstatus j2 ON j2.filingstatusid = t.filingstatusid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxreturnid
$$;

-- usp_SaveTaxReturn_AdvanceChildTaxCredit (save-section)
CREATE FUNCTION usp_savetaxreturn_advancechildtaxcredit(
    p_taxreturnid int DEFAULT NULL,
    p_advancechildtaxcreditynanswerid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (advancechildtaxcreditynanswerid, addedbyuid)
        VALUES (p_advancechildtaxcreditynanswerid, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET advancechildtaxcreditynanswerid = p_advancechildtaxcreditynanswerid,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_AlimonyPaid (save-section)
CREATE FUNCTION usp_savetaxreturn_alimonypaid(
    p_taxreturnid int DEFAULT NULL,
    p_alimonypaidynanswerid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (alimonypaidynanswerid, addedbyuid)
        VALUES (p_alimonypaidynanswerid, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET alimonypaidynanswerid = p_alimonypaidynanswerid,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_AlimonyReceived (save-section)
CREATE FUNCTION usp_savetaxreturn_alimonyreceived(
    p_taxreturnid int DEFAULT NULL,
    p_alimonyreceivedynanswerid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (alimonyreceivedynanswerid, addedbyuid)
        VALUES (p_alimonyreceivedynanswerid, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET alimonyreceivedynanswerid = p_alimonyreceivedynanswerid,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_BankAccount (save-section)
CREATE FUNCTION usp_savetaxreturn_bankaccount(
    p_taxreturnid int DEFAULT NULL,
    p_usbankynanswerid int DEFAULT NULL,
    p_usbankaccountno varchar DEFAULT NULL,
    p_usbankroutingno varchar DEFAULT NULL,
    p_usbankaccounttypeid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (usbankynanswerid, usbankaccountno, usbankroutingno, usbankaccounttypeid, addedbyuid)
        VALUES (p_usbankynanswerid, p_usbankaccountno, p_usbankroutingno, p_usbankaccounttypeid, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET usbankynanswerid = p_usbankynanswerid,
            usbankaccountno = p_usbankaccountno,
            usbankroutingno = p_usbankroutingno,
            usbankaccounttypeid = p_usbankaccounttypeid,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_BFR (save-section)
CREATE FUNCTION usp_savetaxreturn_bfr(
    p_taxreturnid int DEFAULT NULL,
    p_bfrynanswerid int DEFAULT NULL,
    p_spousebfrynanswerid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (bfrynanswerid, spousebfrynanswerid, addedbyuid)
        VALUES (p_bfrynanswerid, p_spousebfrynanswerid, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET bfrynanswerid = p_bfrynanswerid,
            spousebfrynanswerid = p_spousebfrynanswerid,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_CapitalGainProperty (save-section)
CREATE FUNCTION usp_savetaxreturn_capitalgainproperty(
    p_taxreturnid int DEFAULT NULL,
    p_capitalgainpropertyynanswerid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (capitalgainpropertyynanswerid, addedbyuid)
        VALUES (p_capitalgainpropertyynanswerid, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET capitalgainpropertyynanswerid = p_capitalgainpropertyynanswerid,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_Client (save-section)
CREATE FUNCTION usp_savetaxreturn_client(
    p_taxreturnid int DEFAULT NULL,
    p_firstname varchar DEFAULT NULL,
    p_middlename varchar DEFAULT NULL,
    p_lastname varchar DEFAULT NULL,
    p_sexid int DEFAULT NULL,
    p_birthdate date DEFAULT NULL,
    p_compositesocialsecurityno varchar DEFAULT NULL,
    p_occupation varchar DEFAULT NULL,
    p_phonecodecountryid int DEFAULT NULL,
    p_phoneno varchar DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (firstname, middlename, lastname, sexid, birthdate, compositesocialsecurityno, occupation, phonecodecountryid, phoneno, addedbyuid)
        VALUES (p_firstname, p_middlename, p_lastname, p_sexid, p_birthdate, p_compositesocialsecurityno, p_occupation, p_phonecodecountryid, p_phoneno, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET firstname = p_firstname,
            middlename = p_middlename,
            lastname = p_lastname,
            sexid = p_sexid,
            birthdate = p_birthdate,
            compositesocialsecurityno = p_compositesocialsecurityno,
            occupation = p_occupation,
            phonecodecountryid = p_phonecodecountryid,
            phoneno = p_phoneno,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_ConsentEmailSentDateTime (save-section)
CREATE FUNCTION usp_savetaxreturn_consentemailsentdatetime(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (addedbyuid)
        VALUES (NULL)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET consentemailsentdatetime = localtimestamp,
            updatedbyuid = NULL,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_CorrespondenceAddress (save-section)
CREATE FUNCTION usp_savetaxreturn_correspondenceaddress(
    p_taxreturnid int DEFAULT NULL,
    p_correspondenceaddressynanswerid int DEFAULT NULL,
    p_correspondencetown varchar DEFAULT NULL,
    p_correspondencecountryid int DEFAULT NULL,
    p_correspondencecounty varchar DEFAULT NULL,
    p_correspondenceusstateid int DEFAULT NULL,
    p_correspondencepostcode varchar DEFAULT NULL,
    p_webuid int DEFAULT NULL,
    p_correspondenceapartmentno varchar DEFAULT NULL,
    p_correspondencestreetaddress varchar DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (correspondenceaddressynanswerid, correspondencetown, correspondencecountryid, correspondencecounty, correspondenceusstateid, correspondencepostcode, correspondenceapartmentno, correspondencestreetaddress, addedbyuid)
        VALUES (p_correspondenceaddressynanswerid, p_correspondencetown, p_correspondencecountryid, p_correspondencecounty, p_correspondenceusstateid, p_correspondencepostcode, p_correspondenceapartmentno, p_correspondencestreetaddress, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET correspondenceaddressynanswerid = p_correspondenceaddressynanswerid,
            correspondencetown = p_correspondencetown,
            correspondencecountryid = p_correspondencecountryid,
            correspondencecounty = p_correspondencecounty,
            correspondenceusstateid = p_correspondenceusstateid,
            correspondencepostcode = p_correspondencepostcode,
            correspondenceapartmentno = p_correspondenceapartmentno,
            correspondencestreetaddress = p_correspondencestreetaddress,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_DateLeftUS (save-section)
CREATE FUNCTION usp_savetaxreturn_dateleftus(
    p_taxreturnid int DEFAULT NULL,
    p_livedinusynanswerid int DEFAULT NULL,
    p_usdeparturedate date DEFAULT NULL,
    p_usreturnynanswerid int DEFAULT NULL,
    p_usdeparturetext varchar DEFAULT NULL,
    p_usreturndate date DEFAULT NULL,
    p_spouselivedinusynanswerid int DEFAULT NULL,
    p_spouseusdeparturedate date DEFAULT NULL,
    p_spouseusreturndate date DEFAULT NULL,
    p_spouseusreturnynanswerid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (livedinusynanswerid, usdeparturedate, usreturnynanswerid, usdeparturetext, usreturndate, spouselivedinusynanswerid, spouseusdeparturedate, spouseusreturndate, spouseusreturnynanswerid, addedbyuid)
        VALUES (p_livedinusynanswerid, p_usdeparturedate, p_usreturnynanswerid, p_usdeparturetext, p_usreturndate, p_spouselivedinusynanswerid, p_spouseusdeparturedate, p_spouseusreturndate, p_spouseusreturnynanswerid, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET livedinusynanswerid = p_livedinusynanswerid,
            usdeparturedate = p_usdeparturedate,
            usreturnynanswerid = p_usreturnynanswerid,
            usdeparturetext = p_usdeparturetext,
            usreturndate = p_usreturndate,
            spouselivedinusynanswerid = p_spouselivedinusynanswerid,
            spouseusdeparturedate = p_spouseusdeparturedate,
            spouseusreturndate = p_spouseusreturndate,
            spouseusreturnynanswerid = p_spouseusreturnynanswerid,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_Dependent (save-section)
CREATE FUNCTION usp_savetaxreturn_dependent(
    p_taxreturnid int DEFAULT NULL,
    p_dependentynanswerid int DEFAULT NULL,
    p_hohcontributionynanswerid int DEFAULT NULL,
    p_spousedependentynanswerid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (dependentynanswerid, hohcontributionynanswerid, spousedependentynanswerid, addedbyuid)
        VALUES (p_dependentynanswerid, p_hohcontributionynanswerid, p_spousedependentynanswerid, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET dependentynanswerid = p_dependentynanswerid,
            hohcontributionynanswerid = p_hohcontributionynanswerid,
            spousedependentynanswerid = p_spousedependentynanswerid,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_DependentExpense (save-section)
CREATE FUNCTION usp_savetaxreturn_dependentexpense(
    p_taxreturnid int DEFAULT NULL,
    p_dependentexpenseynanswerid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (dependentexpenseynanswerid, addedbyuid)
        VALUES (p_dependentexpenseynanswerid, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET dependentexpenseynanswerid = p_dependentexpenseynanswerid,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_EducationExpense (save-section)
CREATE FUNCTION usp_savetaxreturn_educationexpense(
    p_taxreturnid int DEFAULT NULL,
    p_educationexpenseynanswerid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (educationexpenseynanswerid, addedbyuid)
        VALUES (p_educationexpenseynanswerid, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET educationexpenseynanswerid = p_educationexpenseynanswerid,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_Expenses (save-section)
CREATE FUNCTION usp_savetaxreturn_expenses(
    p_taxreturnid int DEFAULT NULL,
    p_nonusexpenseynanswerid int DEFAULT NULL,
    p_usexpenseynanswerid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (nonusexpenseynanswerid, usexpenseynanswerid, addedbyuid)
        VALUES (p_nonusexpenseynanswerid, p_usexpenseynanswerid, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET nonusexpenseynanswerid = p_nonusexpenseynanswerid,
            usexpenseynanswerid = p_usexpenseynanswerid,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_FATCAAsset (save-section)
CREATE FUNCTION usp_savetaxreturn_fatcaasset(
    p_taxreturnid int DEFAULT NULL,
    p_fatcaassetynanswerid int DEFAULT NULL,
    p_fbarassetcountrytext varchar DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (fatcaassetynanswerid, fbarassetcountrytext, addedbyuid)
        VALUES (p_fatcaassetynanswerid, p_fbarassetcountrytext, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET fatcaassetynanswerid = p_fatcaassetynanswerid,
            fbarassetcountrytext = p_fbarassetcountrytext,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_FBARAsset (save-section)
CREATE FUNCTION usp_savetaxreturn_fbarasset(
    p_taxreturnid int DEFAULT NULL,
    p_foreignaccountynanswerid int DEFAULT NULL,
    p_fbarassetynanswerid int DEFAULT NULL,
    p_fbarfiledynanswerid int DEFAULT NULL,
    p_fbarfilingreqynanswerid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (foreignaccountynanswerid, fbarassetynanswerid, fbarfiledynanswerid, fbarfilingreqynanswerid, addedbyuid)
        VALUES (p_foreignaccountynanswerid, p_fbarassetynanswerid, p_fbarfiledynanswerid, p_fbarfilingreqynanswerid, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET foreignaccountynanswerid = p_foreignaccountynanswerid,
            fbarassetynanswerid = p_fbarassetynanswerid,
            fbarfiledynanswerid = p_fbarfiledynanswerid,
            fbarfilingreqynanswerid = p_fbarfilingreqynanswerid,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_FEIE (save-section)
CREATE FUNCTION usp_savetaxreturn_feie(
    p_taxreturnid int DEFAULT NULL,
    p_feieynanswerid int DEFAULT NULL,
    p_feieyear int DEFAULT NULL,
    p_spousefeieynanswerid int DEFAULT NULL,
    p_spousefeieyear int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (feieynanswerid, feieyear, spousefeieynanswerid, spousefeieyear, addedbyuid)
        VALUES (p_feieynanswerid, p_feieyear, p_spousefeieynanswerid, p_spousefeieyear, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET feieynanswerid = p_feieynanswerid,
            feieyear = p_feieyear,
            spousefeieynanswerid = p_spousefeieynanswerid,
            spousefeieyear = p_spousefeieyear,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_FEIEExpense (save-section)
CREATE FUNCTION usp_savetaxreturn_feieexpense(
    p_taxreturnid int DEFAULT NULL,
    p_feieexpenseynanswerid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (feieexpenseynanswerid, addedbyuid)
        VALUES (p_feieexpenseynanswerid, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET feieexpenseynanswerid = p_feieexpenseynanswerid,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_Filing (save-section)
CREATE FUNCTION usp_savetaxreturn_filing(
    p_taxreturnid int DEFAULT NULL,
    p_capitalgainynanswerid int DEFAULT NULL,
    p_capitalgainqty int DEFAULT NULL,
    p_childtaxcreditnotes varchar DEFAULT NULL,
    p_fbarynanswerid int DEFAULT NULL,
    p_fbarqty int DEFAULT NULL,
    p_filingstatusid int DEFAULT NULL,
    p_filingnotes varchar DEFAULT NULL,
    p_foreigntaxstatusid int DEFAULT NULL,
    p_spouseforeigntaxstatusid int DEFAULT NULL,
    p_foreigntaxnotes varchar DEFAULT NULL,
    p_form3520ynanswerid int DEFAULT NULL,
    p_form3520qty int DEFAULT NULL,
    p_form5471ynanswerid int DEFAULT NULL,
    p_form5471qty int DEFAULT NULL,
    p_form8621ynanswerid int DEFAULT NULL,
    p_form8621qty int DEFAULT NULL,
    p_form8858ynanswerid int DEFAULT NULL,
    p_form8858qty int DEFAULT NULL,
    p_form8865ynanswerid int DEFAULT NULL,
    p_form8865qty int DEFAULT NULL,
    p_form8938ynanswerid int DEFAULT NULL,
    p_form8938qty int DEFAULT NULL,
    p_ftcpaymenttypeid int DEFAULT NULL,
    p_isstreamlineprocess boolean DEFAULT NULL,
    p_istreatyresourcing boolean DEFAULT NULL,
    p_otherparticularsnotes varchar DEFAULT NULL,
    p_projectcomplexityid int DEFAULT NULL,
    p_projecttypeid int DEFAULT NULL,
    p_rentalpropertyynanswerid int DEFAULT NULL,
    p_rentalpropertyqty int DEFAULT NULL,
    p_residencestatusid int DEFAULT NULL,
    p_spouseresidencestatusid int DEFAULT NULL,
    p_childtaxcreditstatusid int DEFAULT NULL,
    p_residencenotes varchar DEFAULT NULL,
    p_selfemploymentynanswerid int DEFAULT NULL,
    p_selfemploymentqty int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (capitalgainynanswerid, capitalgainqty, childtaxcreditnotes, fbarynanswerid, fbarqty, filingstatusid, filingnotes, foreigntaxstatusid, spouseforeigntaxstatusid, foreigntaxnotes, form3520ynanswerid, form3520qty, form5471ynanswerid, form5471qty, form8621ynanswerid, form8621qty, form8858ynanswerid, form8858qty, form8865ynanswerid, form8865qty, form8938ynanswerid, form8938qty, ftcpaymenttypeid, isstreamlineprocess, istreatyresourcing, otherparticularsnotes, projectcomplexityid, projecttypeid, rentalpropertyynanswerid, rentalpropertyqty, residencestatusid, spouseresidencestatusid, childtaxcreditstatusid, residencenotes, selfemploymentynanswerid, selfemploymentqty, addedbyuid)
        VALUES (p_capitalgainynanswerid, p_capitalgainqty, p_childtaxcreditnotes, p_fbarynanswerid, p_fbarqty, p_filingstatusid, p_filingnotes, p_foreigntaxstatusid, p_spouseforeigntaxstatusid, p_foreigntaxnotes, p_form3520ynanswerid, p_form3520qty, p_form5471ynanswerid, p_form5471qty, p_form8621ynanswerid, p_form8621qty, p_form8858ynanswerid, p_form8858qty, p_form8865ynanswerid, p_form8865qty, p_form8938ynanswerid, p_form8938qty, p_ftcpaymenttypeid, COALESCE(p_isstreamlineprocess, false), COALESCE(p_istreatyresourcing, false), p_otherparticularsnotes, p_projectcomplexityid, p_projecttypeid, p_rentalpropertyynanswerid, p_rentalpropertyqty, p_residencestatusid, p_spouseresidencestatusid, p_childtaxcreditstatusid, p_residencenotes, p_selfemploymentynanswerid, p_selfemploymentqty, NULL)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET capitalgainynanswerid = p_capitalgainynanswerid,
            capitalgainqty = p_capitalgainqty,
            childtaxcreditnotes = p_childtaxcreditnotes,
            fbarynanswerid = p_fbarynanswerid,
            fbarqty = p_fbarqty,
            filingstatusid = p_filingstatusid,
            filingnotes = p_filingnotes,
            foreigntaxstatusid = p_foreigntaxstatusid,
            spouseforeigntaxstatusid = p_spouseforeigntaxstatusid,
            foreigntaxnotes = p_foreigntaxnotes,
            form3520ynanswerid = p_form3520ynanswerid,
            form3520qty = p_form3520qty,
            form5471ynanswerid = p_form5471ynanswerid,
            form5471qty = p_form5471qty,
            form8621ynanswerid = p_form8621ynanswerid,
            form8621qty = p_form8621qty,
            form8858ynanswerid = p_form8858ynanswerid,
            form8858qty = p_form8858qty,
            form8865ynanswerid = p_form8865ynanswerid,
            form8865qty = p_form8865qty,
            form8938ynanswerid = p_form8938ynanswerid,
            form8938qty = p_form8938qty,
            ftcpaymenttypeid = p_ftcpaymenttypeid,
            isstreamlineprocess = COALESCE(p_isstreamlineprocess, false),
            istreatyresourcing = COALESCE(p_istreatyresourcing, false),
            otherparticularsnotes = p_otherparticularsnotes,
            projectcomplexityid = p_projectcomplexityid,
            projecttypeid = p_projecttypeid,
            rentalpropertyynanswerid = p_rentalpropertyynanswerid,
            rentalpropertyqty = p_rentalpropertyqty,
            residencestatusid = p_residencestatusid,
            spouseresidencestatusid = p_spouseresidencestatusid,
            childtaxcreditstatusid = p_childtaxcreditstatusid,
            residencenotes = p_residencenotes,
            selfemploymentynanswerid = p_selfemploymentynanswerid,
            selfemploymentqty = p_selfemploymentqty,
            updatedbyuid = NULL,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_Gift (save-section)
CREATE FUNCTION usp_savetaxreturn_gift(
    p_taxreturnid int DEFAULT NULL,
    p_receivedgiftynanswerid int DEFAULT NULL,
    p_receivedcorporategiftynanswerid int DEFAULT NULL,
    p_givengiftynanswerid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (receivedgiftynanswerid, receivedcorporategiftynanswerid, givengiftynanswerid, addedbyuid)
        VALUES (p_receivedgiftynanswerid, p_receivedcorporategiftynanswerid, p_givengiftynanswerid, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET receivedgiftynanswerid = p_receivedgiftynanswerid,
            receivedcorporategiftynanswerid = p_receivedcorporategiftynanswerid,
            givengiftynanswerid = p_givengiftynanswerid,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_Health (save-section)
CREATE FUNCTION usp_savetaxreturn_health(
    p_taxreturnid int DEFAULT NULL,
    p_healthynanswerid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (healthynanswerid, addedbyuid)
        VALUES (p_healthynanswerid, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET healthynanswerid = p_healthynanswerid,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_Household (save-section)
CREATE FUNCTION usp_savetaxreturn_household(
    p_taxreturnid int DEFAULT NULL,
    p_householdynanswerid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (householdynanswerid, addedbyuid)
        VALUES (p_householdynanswerid, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET householdynanswerid = p_householdynanswerid,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_HSAContribution (save-section)
CREATE FUNCTION usp_savetaxreturn_hsacontribution(
    p_taxreturnid int DEFAULT NULL,
    p_hsacontributionynanswerid int DEFAULT NULL,
    p_hsacontributionamt numeric DEFAULT NULL,
    p_hsacoveragetypeid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (hsacontributionynanswerid, hsacontributionamt, hsacoveragetypeid, addedbyuid)
        VALUES (p_hsacontributionynanswerid, p_hsacontributionamt, p_hsacoveragetypeid, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET hsacontributionynanswerid = p_hsacontributionynanswerid,
            hsacontributionamt = p_hsacontributionamt,
            hsacoveragetypeid = p_hsacoveragetypeid,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_HSADistribution (save-section)
CREATE FUNCTION usp_savetaxreturn_hsadistribution(
    p_taxreturnid int DEFAULT NULL,
    p_hsadistributionynanswerid int DEFAULT NULL,
    p_hsadistributionexpenseamt numeric DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (hsadistributionynanswerid, hsadistributionexpenseamt, addedbyuid)
        VALUES (p_hsadistributionynanswerid, p_hsadistributionexpenseamt, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET hsadistributionynanswerid = p_hsadistributionynanswerid,
            hsadistributionexpenseamt = p_hsadistributionexpenseamt,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_IPPIN (save-section)
CREATE FUNCTION usp_savetaxreturn_ippin(
    p_taxreturnid int DEFAULT NULL,
    p_ippinynanswerid int DEFAULT NULL,
    p_ippin varchar DEFAULT NULL,
    p_spouseippinynanswerid int DEFAULT NULL,
    p_spouseippin varchar DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (ippinynanswerid, ippin, spouseippinynanswerid, spouseippin, addedbyuid)
        VALUES (p_ippinynanswerid, p_ippin, p_spouseippinynanswerid, p_spouseippin, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET ippinynanswerid = p_ippinynanswerid,
            ippin = p_ippin,
            spouseippinynanswerid = p_spouseippinynanswerid,
            spouseippin = p_spouseippin,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_IRAAccount (save-section)
CREATE FUNCTION usp_savetaxreturn_iraaccount(
    p_taxreturnid int DEFAULT NULL,
    p_iraaccountynanswerid int DEFAULT NULL,
    p_iradataynanswerid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (iraaccountynanswerid, iradataynanswerid, addedbyuid)
        VALUES (p_iraaccountynanswerid, p_iradataynanswerid, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET iraaccountynanswerid = p_iraaccountynanswerid,
            iradataynanswerid = p_iradataynanswerid,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_IRSConsent1 (save-section)
CREATE FUNCTION usp_savetaxreturn_irsconsent1(
    p_taxreturnid int DEFAULT NULL,
    p_irsconsent1firstname varchar DEFAULT NULL,
    p_irsconsent1lastname varchar DEFAULT NULL,
    p_irsconsent1ynanswerid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (irsconsent1firstname, irsconsent1lastname, irsconsent1ynanswerid, addedbyuid)
        VALUES (p_irsconsent1firstname, p_irsconsent1lastname, p_irsconsent1ynanswerid, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET irsconsent1firstname = p_irsconsent1firstname,
            irsconsent1lastname = p_irsconsent1lastname,
            irsconsent1ynanswerid = p_irsconsent1ynanswerid,
            -- the consent's date and time: when it was first answered Yes
            irsconsent1datetime = CASE WHEN p_irsconsent1ynanswerid = 1 THEN COALESCE(taxreturn.irsconsent1datetime, localtimestamp) END,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_IRSConsent2 (save-section)
CREATE FUNCTION usp_savetaxreturn_irsconsent2(
    p_taxreturnid int DEFAULT NULL,
    p_irsconsent2firstname varchar DEFAULT NULL,
    p_irsconsent2lastname varchar DEFAULT NULL,
    p_irsconsent2ynanswerid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (irsconsent2firstname, irsconsent2lastname, irsconsent2ynanswerid, addedbyuid)
        VALUES (p_irsconsent2firstname, p_irsconsent2lastname, p_irsconsent2ynanswerid, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET irsconsent2firstname = p_irsconsent2firstname,
            irsconsent2lastname = p_irsconsent2lastname,
            irsconsent2ynanswerid = p_irsconsent2ynanswerid,
            -- the consent's date and time: when it was first answered Yes
            irsconsent2datetime = CASE WHEN p_irsconsent2ynanswerid = 1 THEN COALESCE(taxreturn.irsconsent2datetime, localtimestamp) END,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_IRSStimulusPayment (save-section)
CREATE FUNCTION usp_savetaxreturn_irsstimuluspayment(
    p_taxreturnid int DEFAULT NULL,
    p_irsstimuluspaymentynanswerid int DEFAULT NULL,
    p_irsstimuluspaymentamt numeric DEFAULT NULL,
    p_irsstimulus2ndpaymentynanswerid int DEFAULT NULL,
    p_irsstimulus2ndpaymentamt numeric DEFAULT NULL,
    p_irsstimulus3rdpaymentynanswerid int DEFAULT NULL,
    p_irsstimulus3rdpaymentamt numeric DEFAULT NULL,
    p_irsnotice1444ynanswerid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (irsstimuluspaymentynanswerid, irsstimuluspaymentamt, irsstimulus2ndpaymentynanswerid, irsstimulus2ndpaymentamt, irsstimulus3rdpaymentynanswerid, irsstimulus3rdpaymentamt, irsnotice1444ynanswerid, addedbyuid)
        VALUES (p_irsstimuluspaymentynanswerid, p_irsstimuluspaymentamt, p_irsstimulus2ndpaymentynanswerid, p_irsstimulus2ndpaymentamt, p_irsstimulus3rdpaymentynanswerid, p_irsstimulus3rdpaymentamt, p_irsnotice1444ynanswerid, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET irsstimuluspaymentynanswerid = p_irsstimuluspaymentynanswerid,
            irsstimuluspaymentamt = p_irsstimuluspaymentamt,
            irsstimulus2ndpaymentynanswerid = p_irsstimulus2ndpaymentynanswerid,
            irsstimulus2ndpaymentamt = p_irsstimulus2ndpaymentamt,
            irsstimulus3rdpaymentynanswerid = p_irsstimulus3rdpaymentynanswerid,
            irsstimulus3rdpaymentamt = p_irsstimulus3rdpaymentamt,
            irsnotice1444ynanswerid = p_irsnotice1444ynanswerid,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_ISA (save-section)
CREATE FUNCTION usp_savetaxreturn_isa(
    p_taxreturnid int DEFAULT NULL,
    p_isaynanswerid int DEFAULT NULL,
    p_isatypeid int DEFAULT NULL,
    p_isanotes varchar DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (isaynanswerid, isatypeid, isanotes, addedbyuid)
        VALUES (p_isaynanswerid, p_isatypeid, p_isanotes, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET isaynanswerid = p_isaynanswerid,
            isatypeid = p_isatypeid,
            isanotes = p_isanotes,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_IsConfirmNotification (save-section)
CREATE FUNCTION usp_savetaxreturn_isconfirmnotification(
    p_isconfirmnotification boolean DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (isconfirmnotification, addedbyuid)
        VALUES (COALESCE(p_isconfirmnotification, false), NULL)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET isconfirmnotification = COALESCE(p_isconfirmnotification, false),
            updatedbyuid = NULL,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_LastTaxFileYear (save-section)
CREATE FUNCTION usp_savetaxreturn_lasttaxfileyear(
    p_taxreturnid int DEFAULT NULL,
    p_lasttaxfileyeartypeid int DEFAULT NULL,
    p_taxfilebyid int DEFAULT NULL,
    p_lasttaxfileyeartext varchar DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (lasttaxfileyeartypeid, taxfilebyid, lasttaxfileyeartext, addedbyuid)
        VALUES (p_lasttaxfileyeartypeid, p_taxfilebyid, p_lasttaxfileyeartext, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET lasttaxfileyeartypeid = p_lasttaxfileyeartypeid,
            taxfilebyid = p_taxfilebyid,
            lasttaxfileyeartext = p_lasttaxfileyeartext,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_LifeInsurance (save-section)
CREATE FUNCTION usp_savetaxreturn_lifeinsurance(
    p_taxreturnid int DEFAULT NULL,
    p_lifeinsuranceynanswerid int DEFAULT NULL,
    p_lifeinsurancetypeid int DEFAULT NULL,
    p_lifeinsurancenotes varchar DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (lifeinsuranceynanswerid, lifeinsurancetypeid, lifeinsurancenotes, addedbyuid)
        VALUES (p_lifeinsuranceynanswerid, p_lifeinsurancetypeid, p_lifeinsurancenotes, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET lifeinsuranceynanswerid = p_lifeinsuranceynanswerid,
            lifeinsurancetypeid = p_lifeinsurancetypeid,
            lifeinsurancenotes = p_lifeinsurancenotes,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_Main (save-section)
CREATE FUNCTION usp_savetaxreturn_main(
    p_taxreturnid int DEFAULT NULL,
    p_ffeligibilityreviewstatusid int DEFAULT NULL,
    p_frontloadreviewstatusid int DEFAULT NULL,
    p_cchreturnversion int DEFAULT NULL,
    p_frontloaderuid int DEFAULT NULL,
    p_taxreturnnotes varchar DEFAULT NULL,
    p_missinginfonotes varchar DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (ffeligibilityreviewstatusid, frontloadreviewstatusid, cchreturnversion, frontloaderuid, taxreturnnotes, missinginfonotes, addedbyuid)
        VALUES (p_ffeligibilityreviewstatusid, p_frontloadreviewstatusid, p_cchreturnversion, p_frontloaderuid, p_taxreturnnotes, p_missinginfonotes, NULL)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET ffeligibilityreviewstatusid = p_ffeligibilityreviewstatusid,
            frontloadreviewstatusid = p_frontloadreviewstatusid,
            cchreturnversion = p_cchreturnversion,
            frontloaderuid = p_frontloaderuid,
            taxreturnnotes = p_taxreturnnotes,
            missinginfonotes = p_missinginfonotes,
            updatedbyuid = NULL,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_MaritalStatus (save-section)
CREATE FUNCTION usp_savetaxreturn_maritalstatus(
    p_taxreturnid int DEFAULT NULL,
    p_maritalstatusid int DEFAULT NULL,
    p_maritalstatustext varchar DEFAULT NULL,
    p_spousefirstname varchar DEFAULT NULL,
    p_spousemiddlename varchar DEFAULT NULL,
    p_spouselastname varchar DEFAULT NULL,
    p_spouseamericanorgreencardynanswerid int DEFAULT NULL,
    p_spousenationalitytypeid int DEFAULT NULL,
    p_spousenationalitycountry1id int DEFAULT NULL,
    p_spousenationalitycountry2id int DEFAULT NULL,
    p_spousenationalitycountry3id int DEFAULT NULL,
    p_spousegreencardynanswerid int DEFAULT NULL,
    p_spouselivedusynanswerid int DEFAULT NULL,
    p_spouselivedusstartdate date DEFAULT NULL,
    p_spouselivedusenddate date DEFAULT NULL,
    p_spousevisatypeid int DEFAULT NULL,
    p_spousevisatypetext varchar DEFAULT NULL,
    p_spousebirthdate date DEFAULT NULL,
    p_compositespousesocialsecurityno varchar DEFAULT NULL,
    p_spouseoccupation varchar DEFAULT NULL,
    p_spouseemailaddress varchar DEFAULT NULL,
    p_inclspouseynanswerid int DEFAULT NULL,
    p_spousedeductionid int DEFAULT NULL,
    p_spouseforeignincomeynanswerid int DEFAULT NULL,
    p_webuid int DEFAULT NULL,
    p_spouselivedwithenddate date DEFAULT NULL,
    p_spouselivedwithid int DEFAULT NULL,
    p_spouselivedwithstartdate date DEFAULT NULL,
    p_isproformamaritalstatus boolean DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (maritalstatusid, maritalstatustext, spousefirstname, spousemiddlename, spouselastname, spouseamericanorgreencardynanswerid, spousenationalitytypeid, spousenationalitycountry1id, spousenationalitycountry2id, spousenationalitycountry3id, spousegreencardynanswerid, spouselivedusynanswerid, spouselivedusstartdate, spouselivedusenddate, spousevisatypeid, spousevisatypetext, spousebirthdate, compositespousesocialsecurityno, spouseoccupation, spouseemailaddress, inclspouseynanswerid, spousedeductionid, spouseforeignincomeynanswerid, spouselivedwithenddate, spouselivedwithid, spouselivedwithstartdate, isproformamaritalstatus, addedbyuid)
        VALUES (p_maritalstatusid, p_maritalstatustext, p_spousefirstname, p_spousemiddlename, p_spouselastname, p_spouseamericanorgreencardynanswerid, p_spousenationalitytypeid, p_spousenationalitycountry1id, p_spousenationalitycountry2id, p_spousenationalitycountry3id, p_spousegreencardynanswerid, p_spouselivedusynanswerid, p_spouselivedusstartdate, p_spouselivedusenddate, p_spousevisatypeid, p_spousevisatypetext, p_spousebirthdate, p_compositespousesocialsecurityno, p_spouseoccupation, p_spouseemailaddress, p_inclspouseynanswerid, p_spousedeductionid, p_spouseforeignincomeynanswerid, p_spouselivedwithenddate, p_spouselivedwithid, p_spouselivedwithstartdate, COALESCE(p_isproformamaritalstatus, false), p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET maritalstatusid = p_maritalstatusid,
            maritalstatustext = p_maritalstatustext,
            spousefirstname = p_spousefirstname,
            spousemiddlename = p_spousemiddlename,
            spouselastname = p_spouselastname,
            spouseamericanorgreencardynanswerid = p_spouseamericanorgreencardynanswerid,
            spousenationalitytypeid = p_spousenationalitytypeid,
            spousenationalitycountry1id = p_spousenationalitycountry1id,
            spousenationalitycountry2id = p_spousenationalitycountry2id,
            spousenationalitycountry3id = p_spousenationalitycountry3id,
            spousegreencardynanswerid = p_spousegreencardynanswerid,
            spouselivedusynanswerid = p_spouselivedusynanswerid,
            spouselivedusstartdate = p_spouselivedusstartdate,
            spouselivedusenddate = p_spouselivedusenddate,
            spousevisatypeid = p_spousevisatypeid,
            spousevisatypetext = p_spousevisatypetext,
            spousebirthdate = p_spousebirthdate,
            compositespousesocialsecurityno = p_compositespousesocialsecurityno,
            spouseoccupation = p_spouseoccupation,
            spouseemailaddress = p_spouseemailaddress,
            inclspouseynanswerid = p_inclspouseynanswerid,
            spousedeductionid = p_spousedeductionid,
            spouseforeignincomeynanswerid = p_spouseforeignincomeynanswerid,
            spouselivedwithenddate = p_spouselivedwithenddate,
            spouselivedwithid = p_spouselivedwithid,
            spouselivedwithstartdate = p_spouselivedwithstartdate,
            isproformamaritalstatus = COALESCE(p_isproformamaritalstatus, false),
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_Nationality (save-section)
CREATE FUNCTION usp_savetaxreturn_nationality(
    p_taxreturnid int DEFAULT NULL,
    p_nationalitytypeid int DEFAULT NULL,
    p_nationalitycountry1id int DEFAULT NULL,
    p_nationalitycountry2id int DEFAULT NULL,
    p_nationalitycountry3id int DEFAULT NULL,
    p_greencardynanswerid int DEFAULT NULL,
    p_livedusynanswerid int DEFAULT NULL,
    p_livedusstartdate date DEFAULT NULL,
    p_livedusenddate date DEFAULT NULL,
    p_usincomeynanswerid int DEFAULT NULL,
    p_visatypeid int DEFAULT NULL,
    p_visatypetext varchar DEFAULT NULL,
    p_expatriatedynanswerid int DEFAULT NULL,
    p_userdependentynanswerid int DEFAULT NULL,
    p_webuid int DEFAULT NULL,
    p_isproformanationality boolean DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (nationalitytypeid, nationalitycountry1id, nationalitycountry2id, nationalitycountry3id, greencardynanswerid, livedusynanswerid, livedusstartdate, livedusenddate, usincomeynanswerid, visatypeid, visatypetext, expatriatedynanswerid, userdependentynanswerid, isproformanationality, addedbyuid)
        VALUES (p_nationalitytypeid, p_nationalitycountry1id, p_nationalitycountry2id, p_nationalitycountry3id, p_greencardynanswerid, p_livedusynanswerid, p_livedusstartdate, p_livedusenddate, p_usincomeynanswerid, p_visatypeid, p_visatypetext, p_expatriatedynanswerid, p_userdependentynanswerid, COALESCE(p_isproformanationality, false), p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET nationalitytypeid = p_nationalitytypeid,
            nationalitycountry1id = p_nationalitycountry1id,
            nationalitycountry2id = p_nationalitycountry2id,
            nationalitycountry3id = p_nationalitycountry3id,
            greencardynanswerid = p_greencardynanswerid,
            livedusynanswerid = p_livedusynanswerid,
            livedusstartdate = p_livedusstartdate,
            livedusenddate = p_livedusenddate,
            usincomeynanswerid = p_usincomeynanswerid,
            visatypeid = p_visatypeid,
            visatypetext = p_visatypetext,
            expatriatedynanswerid = p_expatriatedynanswerid,
            userdependentynanswerid = p_userdependentynanswerid,
            isproformanationality = COALESCE(p_isproformanationality, false),
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_NonUSCapitalGainNonProperty (save-section)
CREATE FUNCTION usp_savetaxreturn_nonuscapitalgainnonproperty(
    p_taxreturnid int DEFAULT NULL,
    p_nonuscapitalgainnonpropertyynanswerid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (nonuscapitalgainnonpropertyynanswerid, addedbyuid)
        VALUES (p_nonuscapitalgainnonpropertyynanswerid, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET nonuscapitalgainnonpropertyynanswerid = p_nonuscapitalgainnonpropertyynanswerid,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_NonUSCompany (save-section)
CREATE FUNCTION usp_savetaxreturn_nonuscompany(
    p_taxreturnid int DEFAULT NULL,
    p_nonuscompanyynanswerid int DEFAULT NULL,
    p_nonuscompany10percentynanswerid int DEFAULT NULL,
    p_nonuscompany50percentynanswerid int DEFAULT NULL,
    p_nonuscompanyacquiredthisyearynanswerid int DEFAULT NULL,
    p_nonuscompanyfamilyynanswerid int DEFAULT NULL,
    p_nonuscompanyfamilypercentid int DEFAULT NULL,
    p_nonuscompanyfamilyacquiredthisyearynanswerid int DEFAULT NULL,
    p_nonuscompanyquestionnaireynanswerid int DEFAULT NULL,
    p_nonuscompanynotes varchar DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (nonuscompanyynanswerid, nonuscompany10percentynanswerid, nonuscompany50percentynanswerid, nonuscompanyacquiredthisyearynanswerid, nonuscompanyfamilyynanswerid, nonuscompanyfamilypercentid, nonuscompanyfamilyacquiredthisyearynanswerid, nonuscompanyquestionnaireynanswerid, nonuscompanynotes, addedbyuid)
        VALUES (p_nonuscompanyynanswerid, p_nonuscompany10percentynanswerid, p_nonuscompany50percentynanswerid, p_nonuscompanyacquiredthisyearynanswerid, p_nonuscompanyfamilyynanswerid, p_nonuscompanyfamilypercentid, p_nonuscompanyfamilyacquiredthisyearynanswerid, p_nonuscompanyquestionnaireynanswerid, p_nonuscompanynotes, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET nonuscompanyynanswerid = p_nonuscompanyynanswerid,
            nonuscompany10percentynanswerid = p_nonuscompany10percentynanswerid,
            nonuscompany50percentynanswerid = p_nonuscompany50percentynanswerid,
            nonuscompanyacquiredthisyearynanswerid = p_nonuscompanyacquiredthisyearynanswerid,
            nonuscompanyfamilyynanswerid = p_nonuscompanyfamilyynanswerid,
            nonuscompanyfamilypercentid = p_nonuscompanyfamilypercentid,
            nonuscompanyfamilyacquiredthisyearynanswerid = p_nonuscompanyfamilyacquiredthisyearynanswerid,
            nonuscompanyquestionnaireynanswerid = p_nonuscompanyquestionnaireynanswerid,
            nonuscompanynotes = p_nonuscompanynotes,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_NonUSDividend (save-section)
CREATE FUNCTION usp_savetaxreturn_nonusdividend(
    p_taxreturnid int DEFAULT NULL,
    p_nonusdividendynanswerid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (nonusdividendynanswerid, addedbyuid)
        VALUES (p_nonusdividendynanswerid, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET nonusdividendynanswerid = p_nonusdividendynanswerid,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_NonUSEmployerPension (save-section)
CREATE FUNCTION usp_savetaxreturn_nonusemployerpension(
    p_taxreturnid int DEFAULT NULL,
    p_nonusemployerpensionynanswerid int DEFAULT NULL,
    p_nonusemployerpensioncontributiontypeid int DEFAULT NULL,
    p_nonusemployerpensionnotes varchar DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (nonusemployerpensionynanswerid, nonusemployerpensioncontributiontypeid, nonusemployerpensionnotes, addedbyuid)
        VALUES (p_nonusemployerpensionynanswerid, p_nonusemployerpensioncontributiontypeid, p_nonusemployerpensionnotes, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET nonusemployerpensionynanswerid = p_nonusemployerpensionynanswerid,
            nonusemployerpensioncontributiontypeid = p_nonusemployerpensioncontributiontypeid,
            nonusemployerpensionnotes = p_nonusemployerpensionnotes,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_NonUSEmployment (save-section)
CREATE FUNCTION usp_savetaxreturn_nonusemployment(
    p_taxreturnid int DEFAULT NULL,
    p_nonusemploymentynanswerid int DEFAULT NULL,
    p_webuid int DEFAULT NULL,
    p_nonusemploymentstockoptionfileynanswerid int DEFAULT NULL,
    p_nonusemploymentstockoptionynanswerid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (nonusemploymentynanswerid, nonusemploymentstockoptionfileynanswerid, nonusemploymentstockoptionynanswerid, addedbyuid)
        VALUES (p_nonusemploymentynanswerid, p_nonusemploymentstockoptionfileynanswerid, p_nonusemploymentstockoptionynanswerid, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET nonusemploymentynanswerid = p_nonusemploymentynanswerid,
            nonusemploymentstockoptionfileynanswerid = p_nonusemploymentstockoptionfileynanswerid,
            nonusemploymentstockoptionynanswerid = p_nonusemploymentstockoptionynanswerid,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_NonUSFund (save-section)
CREATE FUNCTION usp_savetaxreturn_nonusfund(
    p_taxreturnid int DEFAULT NULL,
    p_nonusfundynanswerid int DEFAULT NULL,
    p_nonusfundnotes varchar DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (nonusfundynanswerid, nonusfundnotes, addedbyuid)
        VALUES (p_nonusfundynanswerid, p_nonusfundnotes, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET nonusfundynanswerid = p_nonusfundynanswerid,
            nonusfundnotes = p_nonusfundnotes,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_NonUSInterest (save-section)
CREATE FUNCTION usp_savetaxreturn_nonusinterest(
    p_taxreturnid int DEFAULT NULL,
    p_nonusinterestynanswerid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (nonusinterestynanswerid, addedbyuid)
        VALUES (p_nonusinterestynanswerid, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET nonusinterestynanswerid = p_nonusinterestynanswerid,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_NonUSPartnership (save-section)
CREATE FUNCTION usp_savetaxreturn_nonuspartnership(
    p_taxreturnid int DEFAULT NULL,
    p_nonuspartnershipynanswerid int DEFAULT NULL,
    p_nonuspartnershipnotes varchar DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (nonuspartnershipynanswerid, nonuspartnershipnotes, addedbyuid)
        VALUES (p_nonuspartnershipynanswerid, p_nonuspartnershipnotes, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET nonuspartnershipynanswerid = p_nonuspartnershipynanswerid,
            nonuspartnershipnotes = p_nonuspartnershipnotes,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_NonUSPrivatePension (save-section)
CREATE FUNCTION usp_savetaxreturn_nonusprivatepension(
    p_taxreturnid int DEFAULT NULL,
    p_nonusprivatepensionynanswerid int DEFAULT NULL,
    p_nonusprivatepensionnotes varchar DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (nonusprivatepensionynanswerid, nonusprivatepensionnotes, addedbyuid)
        VALUES (p_nonusprivatepensionynanswerid, p_nonusprivatepensionnotes, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET nonusprivatepensionynanswerid = p_nonusprivatepensionynanswerid,
            nonusprivatepensionnotes = p_nonusprivatepensionnotes,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_NonUSSelfEmployment (save-section)
CREATE FUNCTION usp_savetaxreturn_nonusselfemployment(
    p_taxreturnid int DEFAULT NULL,
    p_nonusselfemploymentynanswerid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (nonusselfemploymentynanswerid, addedbyuid)
        VALUES (p_nonusselfemploymentynanswerid, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET nonusselfemploymentynanswerid = p_nonusselfemploymentynanswerid,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_NonUSTaxPaid (save-section)
CREATE FUNCTION usp_savetaxreturn_nonustaxpaid(
    p_taxreturnid int DEFAULT NULL,
    p_nonustaxynanswerid int DEFAULT NULL,
    p_nonustaxreturnynanswerid int DEFAULT NULL,
    p_nonustaxreturnfileynanswerid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (nonustaxynanswerid, nonustaxreturnynanswerid, nonustaxreturnfileynanswerid, addedbyuid)
        VALUES (p_nonustaxynanswerid, p_nonustaxreturnynanswerid, p_nonustaxreturnfileynanswerid, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET nonustaxynanswerid = p_nonustaxynanswerid,
            nonustaxreturnynanswerid = p_nonustaxreturnynanswerid,
            nonustaxreturnfileynanswerid = p_nonustaxreturnfileynanswerid,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_NonUSTrust (save-section)
CREATE FUNCTION usp_savetaxreturn_nonustrust(
    p_taxreturnid int DEFAULT NULL,
    p_nonustrustynanswerid int DEFAULT NULL,
    p_nonustrustquestionnaireynanswerid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (nonustrustynanswerid, nonustrustquestionnaireynanswerid, addedbyuid)
        VALUES (p_nonustrustynanswerid, p_nonustrustquestionnaireynanswerid, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET nonustrustynanswerid = p_nonustrustynanswerid,
            nonustrustquestionnaireynanswerid = p_nonustrustquestionnaireynanswerid,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_NonUSUnemploymentBenefit (save-section)
CREATE FUNCTION usp_savetaxreturn_nonusunemploymentbenefit(
    p_taxreturnid int DEFAULT NULL,
    p_nonusunemploymentbenefitynanswerid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (nonusunemploymentbenefitynanswerid, addedbyuid)
        VALUES (p_nonusunemploymentbenefitynanswerid, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET nonusunemploymentbenefitynanswerid = p_nonusunemploymentbenefitynanswerid,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_OtherInfo (save-section)
CREATE FUNCTION usp_savetaxreturn_otherinfo(
    p_taxreturnid int DEFAULT NULL,
    p_otherinfoynanswerid int DEFAULT NULL,
    p_otherinfotext varchar DEFAULT NULL,
    p_otherfileynanswerid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (otherinfoynanswerid, otherinfotext, otherfileynanswerid, addedbyuid)
        VALUES (p_otherinfoynanswerid, p_otherinfotext, p_otherfileynanswerid, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET otherinfoynanswerid = p_otherinfoynanswerid,
            otherinfotext = p_otherinfotext,
            otherfileynanswerid = p_otherfileynanswerid,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_PFIC (save-section)
CREATE FUNCTION usp_savetaxreturn_pfic(
    p_pficynanswerid int DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL,
    p_webuid int DEFAULT NULL,
    p_pficcriteriaynanswerid int DEFAULT NULL,
    p_pficstatementynanswerid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (pficynanswerid, pficcriteriaynanswerid, pficstatementynanswerid, addedbyuid)
        VALUES (p_pficynanswerid, p_pficcriteriaynanswerid, p_pficstatementynanswerid, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET pficynanswerid = p_pficynanswerid,
            pficcriteriaynanswerid = p_pficcriteriaynanswerid,
            pficstatementynanswerid = p_pficstatementynanswerid,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_PropertyIncome (save-section)
CREATE FUNCTION usp_savetaxreturn_propertyincome(
    p_taxreturnid int DEFAULT NULL,
    p_propertyincomeynanswerid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (propertyincomeynanswerid, addedbyuid)
        VALUES (p_propertyincomeynanswerid, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET propertyincomeynanswerid = p_propertyincomeynanswerid,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_QualifiedHealthPlan (save-section)
CREATE FUNCTION usp_savetaxreturn_qualifiedhealthplan(
    p_qualifiedhealthplanynanswerid int DEFAULT NULL,
    p_qualifiedhealthplanadvancepaymentynanswerid int DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (qualifiedhealthplanynanswerid, qualifiedhealthplanadvancepaymentynanswerid, addedbyuid)
        VALUES (p_qualifiedhealthplanynanswerid, p_qualifiedhealthplanadvancepaymentynanswerid, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET qualifiedhealthplanynanswerid = p_qualifiedhealthplanynanswerid,
            qualifiedhealthplanadvancepaymentynanswerid = p_qualifiedhealthplanadvancepaymentynanswerid,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_ResidentialAddress (save-section)
CREATE FUNCTION usp_savetaxreturn_residentialaddress(
    p_taxreturnid int DEFAULT NULL,
    p_residentialtown varchar DEFAULT NULL,
    p_residentialcountryid int DEFAULT NULL,
    p_residentialcounty varchar DEFAULT NULL,
    p_residentialusstateid int DEFAULT NULL,
    p_residentialpostcode varchar DEFAULT NULL,
    p_residencetypeid int DEFAULT NULL,
    p_webuid int DEFAULT NULL,
    p_residentialapartmentno varchar DEFAULT NULL,
    p_residentialstreetaddress varchar DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (residentialtown, residentialcountryid, residentialcounty, residentialusstateid, residentialpostcode, residencetypeid, residentialapartmentno, residentialstreetaddress, addedbyuid)
        VALUES (p_residentialtown, p_residentialcountryid, p_residentialcounty, p_residentialusstateid, p_residentialpostcode, p_residencetypeid, p_residentialapartmentno, p_residentialstreetaddress, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET residentialtown = p_residentialtown,
            residentialcountryid = p_residentialcountryid,
            residentialcounty = p_residentialcounty,
            residentialusstateid = p_residentialusstateid,
            residentialpostcode = p_residentialpostcode,
            residencetypeid = p_residencetypeid,
            residentialapartmentno = p_residentialapartmentno,
            residentialstreetaddress = p_residentialstreetaddress,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_SIPP (save-section)
CREATE FUNCTION usp_savetaxreturn_sipp(
    p_taxreturnid int DEFAULT NULL,
    p_sippynanswerid int DEFAULT NULL,
    p_sippnotes varchar DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (sippynanswerid, sippnotes, addedbyuid)
        VALUES (p_sippynanswerid, p_sippnotes, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET sippynanswerid = p_sippynanswerid,
            sippnotes = p_sippnotes,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_Start (save-section)
CREATE FUNCTION usp_savetaxreturn_start(
    p_taxreturnid int DEFAULT NULL,
    p_clientid int DEFAULT NULL,
    p_taxyear int DEFAULT NULL,
    p_proformaynanswerid int DEFAULT NULL,
    p_validatebirthdate date DEFAULT NULL,
    p_compositevalidatesocialsecurityno varchar DEFAULT NULL,
    p_copyfromynanswerid int DEFAULT NULL,
    p_fromtaxreturnid int DEFAULT NULL,
    p_countryid int DEFAULT NULL,
    p_consentynanswerid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        -- A new tax return starts open, under the TDO version set for its country on Countries (else the default one), as the first
        -- version of its CCH return, not yet ready to send to CCH, with its client's details.
        INSERT INTO taxreturn (clientid, taxyear, proformaynanswerid, validatebirthdate, compositevalidatesocialsecurityno, copyfromynanswerid, fromtaxreturnid, countryid, consentynanswerid, addedbyuid,
            taxreturntypeid, taxreturnstatusid, isnotcomplete, isnotcancelled, isnotconfirmed, isnotreadytosendtocch, cchreturnversion, starteddate,
            firstname, middlename, lastname, birthdate, compositesocialsecurityno, phonecodecountryid, phoneno)
        SELECT p_clientid, p_taxyear, p_proformaynanswerid, p_validatebirthdate, p_compositevalidatesocialsecurityno, p_copyfromynanswerid, p_fromtaxreturnid, p_countryid, p_consentynanswerid, p_webuid,
            COALESCE((SELECT co.taxreturntypeid FROM country co WHERE co.countryid = p_countryid), (SELECT cf.defaulttaxreturntypeid FROM config cf ORDER BY cf.configid LIMIT 1)), 1, true, true, true, true, 1, current_date,
            c.firstname, c.middlename, c.lastname, c.birthdate, c.compositesocialsecurityno, c.phonecodecountryid, c.phoneno
        FROM (SELECT) x LEFT JOIN client c ON c.clientid = p_clientid
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET clientid = p_clientid,
            taxyear = p_taxyear,
            proformaynanswerid = p_proformaynanswerid,
            validatebirthdate = p_validatebirthdate,
            compositevalidatesocialsecurityno = p_compositevalidatesocialsecurityno,
            copyfromynanswerid = p_copyfromynanswerid,
            fromtaxreturnid = p_fromtaxreturnid,
            countryid = p_countryid,
            consentynanswerid = p_consentynanswerid,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_StateFiling (save-section)
CREATE FUNCTION usp_savetaxreturn_statefiling(
    p_taxreturnid int DEFAULT NULL,
    p_statefilingynanswerid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (statefilingynanswerid, addedbyuid)
        VALUES (p_statefilingynanswerid, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET statefilingynanswerid = p_statefilingynanswerid,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_StateFilingIdentity (save-section)
CREATE FUNCTION usp_savetaxreturn_statefilingidentity(
    p_taxreturnid int DEFAULT NULL,
    p_webuid int DEFAULT NULL,
    p_identityissuingusstateid int DEFAULT NULL,
    p_identitytypeid int DEFAULT NULL,
    p_identityno varchar DEFAULT NULL,
    p_identityissuedate date DEFAULT NULL,
    p_identityexpirydate date DEFAULT NULL,
    p_spouseidentityissuingusstateid int DEFAULT NULL,
    p_spouseidentitytypeid int DEFAULT NULL,
    p_spouseidentityno varchar DEFAULT NULL,
    p_spouseidentityissuedate date DEFAULT NULL,
    p_spouseidentityexpirydate date DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (identityissuingusstateid, identitytypeid, identityno, identityissuedate, identityexpirydate, spouseidentityissuingusstateid, spouseidentitytypeid, spouseidentityno, spouseidentityissuedate, spouseidentityexpirydate, addedbyuid)
        VALUES (p_identityissuingusstateid, p_identitytypeid, p_identityno, p_identityissuedate, p_identityexpirydate, p_spouseidentityissuingusstateid, p_spouseidentitytypeid, p_spouseidentityno, p_spouseidentityissuedate, p_spouseidentityexpirydate, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET identityissuingusstateid = p_identityissuingusstateid,
            identitytypeid = p_identitytypeid,
            identityno = p_identityno,
            identityissuedate = p_identityissuedate,
            identityexpirydate = p_identityexpirydate,
            spouseidentityissuingusstateid = p_spouseidentityissuingusstateid,
            spouseidentitytypeid = p_spouseidentitytypeid,
            spouseidentityno = p_spouseidentityno,
            spouseidentityissuedate = p_spouseidentityissuedate,
            spouseidentityexpirydate = p_spouseidentityexpirydate,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_TermsConsent (save-section)
CREATE FUNCTION usp_savetaxreturn_termsconsent(
    p_taxreturnid int DEFAULT NULL,
    p_termsconsentynanswerid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (termsconsentynanswerid, addedbyuid)
        VALUES (p_termsconsentynanswerid, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET termsconsentynanswerid = p_termsconsentynanswerid,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_USCapitalGainNonProperty (save-section)
CREATE FUNCTION usp_savetaxreturn_uscapitalgainnonproperty(
    p_taxreturnid int DEFAULT NULL,
    p_uscapitalgainnonpropertyynanswerid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (uscapitalgainnonpropertyynanswerid, addedbyuid)
        VALUES (p_uscapitalgainnonpropertyynanswerid, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET uscapitalgainnonpropertyynanswerid = p_uscapitalgainnonpropertyynanswerid,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_USDividend (save-section)
CREATE FUNCTION usp_savetaxreturn_usdividend(
    p_taxreturnid int DEFAULT NULL,
    p_usdividendynanswerid int DEFAULT NULL,
    p_webuid int DEFAULT NULL,
    p_usdividendform1099answertypeid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (usdividendynanswerid, usdividendform1099answertypeid, addedbyuid)
        VALUES (p_usdividendynanswerid, p_usdividendform1099answertypeid, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET usdividendynanswerid = p_usdividendynanswerid,
            usdividendform1099answertypeid = p_usdividendform1099answertypeid,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_USEmploymentIncome (save-section)
CREATE FUNCTION usp_savetaxreturn_usemploymentincome(
    p_taxreturnid int DEFAULT NULL,
    p_usemploymentstockoptionynanswerid int DEFAULT NULL,
    p_usemploymentynanswerid int DEFAULT NULL,
    p_webuid int DEFAULT NULL,
    p_usemploymentstockoptionfileynanswerid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (usemploymentstockoptionynanswerid, usemploymentynanswerid, usemploymentstockoptionfileynanswerid, addedbyuid)
        VALUES (p_usemploymentstockoptionynanswerid, p_usemploymentynanswerid, p_usemploymentstockoptionfileynanswerid, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET usemploymentstockoptionynanswerid = p_usemploymentstockoptionynanswerid,
            usemploymentynanswerid = p_usemploymentynanswerid,
            usemploymentstockoptionfileynanswerid = p_usemploymentstockoptionfileynanswerid,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_USGovtPayment (save-section)
CREATE FUNCTION usp_savetaxreturn_usgovtpayment(
    p_taxreturnid int DEFAULT NULL,
    p_usgovtpaymentynanswerid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (usgovtpaymentynanswerid, addedbyuid)
        VALUES (p_usgovtpaymentynanswerid, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET usgovtpaymentynanswerid = p_usgovtpaymentynanswerid,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_USInterest (save-section)
CREATE FUNCTION usp_savetaxreturn_usinterest(
    p_taxreturnid int DEFAULT NULL,
    p_usinterestynanswerid int DEFAULT NULL,
    p_usinterestform1099answertypeid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (usinterestynanswerid, usinterestform1099answertypeid, addedbyuid)
        VALUES (p_usinterestynanswerid, p_usinterestform1099answertypeid, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET usinterestynanswerid = p_usinterestynanswerid,
            usinterestform1099answertypeid = p_usinterestform1099answertypeid,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_USPartnership (save-section)
CREATE FUNCTION usp_savetaxreturn_uspartnership(
    p_taxreturnid int DEFAULT NULL,
    p_uspartnershipynanswerid int DEFAULT NULL,
    p_uspartnershipschedulek1availabilitytypeid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (uspartnershipynanswerid, uspartnershipschedulek1availabilitytypeid, addedbyuid)
        VALUES (p_uspartnershipynanswerid, p_uspartnershipschedulek1availabilitytypeid, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET uspartnershipynanswerid = p_uspartnershipynanswerid,
            uspartnershipschedulek1availabilitytypeid = p_uspartnershipschedulek1availabilitytypeid,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_USProperty (save-section)
CREATE FUNCTION usp_savetaxreturn_usproperty(
    p_taxreturnid int DEFAULT NULL,
    p_uspropertyenergysavingtext varchar DEFAULT NULL,
    p_uspropertyenergysavingynanswerid int DEFAULT NULL,
    p_uspropertyftbynanswerid int DEFAULT NULL,
    p_uspropertypurchasemonth int DEFAULT NULL,
    p_uspropertypurchaseyear int DEFAULT NULL,
    p_uspropertyynanswerid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (uspropertyenergysavingtext, uspropertyenergysavingynanswerid, uspropertyftbynanswerid, uspropertypurchasemonth, uspropertypurchaseyear, uspropertyynanswerid, addedbyuid)
        VALUES (p_uspropertyenergysavingtext, p_uspropertyenergysavingynanswerid, p_uspropertyftbynanswerid, p_uspropertypurchasemonth, p_uspropertypurchaseyear, p_uspropertyynanswerid, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET uspropertyenergysavingtext = p_uspropertyenergysavingtext,
            uspropertyenergysavingynanswerid = p_uspropertyenergysavingynanswerid,
            uspropertyftbynanswerid = p_uspropertyftbynanswerid,
            uspropertypurchasemonth = p_uspropertypurchasemonth,
            uspropertypurchaseyear = p_uspropertypurchaseyear,
            uspropertyynanswerid = p_uspropertyynanswerid,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_USRetirement (save-section)
CREATE FUNCTION usp_savetaxreturn_usretirement(
    p_taxreturnid int DEFAULT NULL,
    p_usretirementynanswerid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (usretirementynanswerid, addedbyuid)
        VALUES (p_usretirementynanswerid, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET usretirementynanswerid = p_usretirementynanswerid,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_USSelfEmployment (save-section)
CREATE FUNCTION usp_savetaxreturn_usselfemployment(
    p_taxreturnid int DEFAULT NULL,
    p_usselfemploymentynanswerid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (usselfemploymentynanswerid, addedbyuid)
        VALUES (p_usselfemploymentynanswerid, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET usselfemploymentynanswerid = p_usselfemploymentynanswerid,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_USStudentLoan (save-section)
CREATE FUNCTION usp_savetaxreturn_usstudentloan(
    p_taxreturnid int DEFAULT NULL,
    p_usstudentloanynanswerid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (usstudentloanynanswerid, addedbyuid)
        VALUES (p_usstudentloanynanswerid, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET usstudentloanynanswerid = p_usstudentloanynanswerid,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_USTaxPaid (save-section)
CREATE FUNCTION usp_savetaxreturn_ustaxpaid(
    p_taxreturnid int DEFAULT NULL,
    p_ustaxynanswerid int DEFAULT NULL,
    p_irsynanswerid int DEFAULT NULL,
    p_usstatetaxynanswerid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (ustaxynanswerid, irsynanswerid, usstatetaxynanswerid, addedbyuid)
        VALUES (p_ustaxynanswerid, p_irsynanswerid, p_usstatetaxynanswerid, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET ustaxynanswerid = p_ustaxynanswerid,
            irsynanswerid = p_irsynanswerid,
            usstatetaxynanswerid = p_usstatetaxynanswerid,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_USTravel (save-section)
CREATE FUNCTION usp_savetaxreturn_ustravel(
    p_taxreturnid int DEFAULT NULL,
    p_ustravelynanswerid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (ustravelynanswerid, addedbyuid)
        VALUES (p_ustravelynanswerid, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET ustravelynanswerid = p_ustravelynanswerid,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_USUnemploymentBenefit (save-section)
CREATE FUNCTION usp_savetaxreturn_usunemploymentbenefit(
    p_taxreturnid int DEFAULT NULL,
    p_usunemploymentbenefitynanswerid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (usunemploymentbenefitynanswerid, addedbyuid)
        VALUES (p_usunemploymentbenefitynanswerid, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET usunemploymentbenefitynanswerid = p_usunemploymentbenefitynanswerid,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturn_VirtualCurrency (save-section)
CREATE FUNCTION usp_savetaxreturn_virtualcurrency(
    p_taxreturnid int DEFAULT NULL,
    p_virtualcurrencynotes varchar DEFAULT NULL,
    p_virtualcurrencyynanswerid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnid IS NULL THEN
        INSERT INTO taxreturn (virtualcurrencynotes, virtualcurrencyynanswerid, addedbyuid)
        VALUES (p_virtualcurrencynotes, p_virtualcurrencyynanswerid, p_webuid)
        RETURNING taxreturn.taxreturnid INTO p_taxreturnid;
    ELSE
        UPDATE taxreturn SET virtualcurrencynotes = p_virtualcurrencynotes,
            virtualcurrencyynanswerid = p_virtualcurrencyynanswerid,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturn.taxreturnid = p_taxreturnid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnid;
END $$;

-- usp_SaveTaxReturnComplexity (save)
CREATE FUNCTION usp_savetaxreturncomplexity(
    p_overrideprojectcomplexityid int DEFAULT NULL,
    p_taxreturncomplexityid int DEFAULT NULL)
RETURNS TABLE (taxreturncomplexityid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturncomplexityid IS NULL THEN
        INSERT INTO taxreturncomplexity (overrideprojectcomplexityid, addedbyuid)
        VALUES (p_overrideprojectcomplexityid, NULL)
        RETURNING taxreturncomplexity.taxreturncomplexityid INTO p_taxreturncomplexityid;
    ELSE
        UPDATE taxreturncomplexity SET overrideprojectcomplexityid = p_overrideprojectcomplexityid,
            updatedbyuid = NULL,
            updateddatetime = localtimestamp
        WHERE taxreturncomplexity.taxreturncomplexityid = p_taxreturncomplexityid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return Complexity';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturncomplexityid;
END $$;

-- usp_SaveTaxReturnFile (save)
CREATE FUNCTION usp_savetaxreturnfile(
    p_taxreturnfileid int DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL,
    p_filerefid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxreturnfileid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturnfileid IS NULL THEN
        -- the file's type is its file reference's (FileUploadHelper sets it there); 16 = Data Submission
        INSERT INTO taxreturnfile (taxreturnid, filerefid, filesubtypeid, isnotdatasubmission, addedbyuid)
        SELECT p_taxreturnid, p_filerefid, f.filesubtypeid, f.filesubtypeid IS DISTINCT FROM 16, p_webuid
        FROM (SELECT (SELECT r.filesubtypeid FROM fileref r WHERE r.filerefid = p_filerefid) AS filesubtypeid) f
        RETURNING taxreturnfile.taxreturnfileid INTO p_taxreturnfileid;
        -- a Data Submission file is the return's data submission report
        UPDATE taxreturn t SET datasubmissionreportfilerefid = p_filerefid
        WHERE t.taxreturnid = p_taxreturnid AND EXISTS (SELECT FROM fileref r WHERE r.filerefid = p_filerefid AND r.filesubtypeid = 16);
    ELSE
        UPDATE taxreturnfile SET taxreturnid = p_taxreturnid,
            filerefid = p_filerefid,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxreturnfile.taxreturnfileid = p_taxreturnfileid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return File';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturnfileid;
END $$;

-- usp_SaveTaxReturnType (save)
CREATE FUNCTION usp_savetaxreturntype(
    p_taxreturntypeid int DEFAULT NULL,
    p_taxreturntypename varchar DEFAULT NULL)
RETURNS TABLE (taxreturntypeid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF COALESCE(trim(p_taxreturntypename), '') = '' THEN
        RAISE EXCEPTION '* The Tax Return Type name is required';
    END IF;
    IF EXISTS (SELECT FROM taxreturntype x WHERE lower(x.taxreturntypename) = lower(trim(p_taxreturntypename))
               AND x.taxreturntypeid IS DISTINCT FROM p_taxreturntypeid) THEN
        RAISE EXCEPTION '* A Tax Return Type named ''%'' already exists', trim(p_taxreturntypename);
    END IF;
    IF p_taxreturntypeid IS NULL THEN
        -- a new TDO version takes the next version number
        INSERT INTO taxreturntype (taxreturntypename, versionno, addedbyuid)
        VALUES (p_taxreturntypename, (SELECT COALESCE(max(x.versionno), 0) + 1 FROM taxreturntype x), NULL)
        RETURNING taxreturntype.taxreturntypeid INTO p_taxreturntypeid;
        -- and every tax period and income type, active, as the seeded versions
        INSERT INTO taxreturntypetaxperiod (taxperiodid, isactive, taxreturntypeid)
            SELECT p.taxperiodid, true, p_taxreturntypeid FROM taxperiod p ORDER BY p.taxperiodid;
        INSERT INTO taxreturntypeincometype (incometypeid, isactive, taxreturntypeid)
            SELECT i.incometypeid, true, p_taxreturntypeid FROM incometype i ORDER BY i.incometypeid;
    ELSE
        UPDATE taxreturntype SET taxreturntypename = p_taxreturntypename,
            updatedbyuid = NULL,
            updateddatetime = localtimestamp
        WHERE taxreturntype.taxreturntypeid = p_taxreturntypeid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return Type';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturntypeid;
END $$;

-- usp_SaveTaxReturnTypeCaption (save)
CREATE FUNCTION usp_savetaxreturntypecaption(
    p_caption varchar DEFAULT NULL,
    p_captionid int DEFAULT NULL,
    p_taxreturntypecaptionid int DEFAULT NULL,
    p_taxreturntypeid int DEFAULT NULL,
    p_cchexportquestioninfostatusid int DEFAULT NULL,
    p_cchimportquestioninfostatusid int DEFAULT NULL,
    p_copyquestioninfostatusid int DEFAULT NULL,
    p_internalnotes varchar DEFAULT NULL)
RETURNS TABLE (taxreturntypecaptionid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturntypecaptionid IS NULL THEN
        INSERT INTO taxreturntypecaption (caption, captionid, taxreturntypeid, cchexportquestioninfostatusid, cchimportquestioninfostatusid, copyquestioninfostatusid, internalnotes, addedbyuid)
        VALUES (p_caption, p_captionid, p_taxreturntypeid, p_cchexportquestioninfostatusid, p_cchimportquestioninfostatusid, p_copyquestioninfostatusid, p_internalnotes, NULL)
        RETURNING taxreturntypecaption.taxreturntypecaptionid INTO p_taxreturntypecaptionid;
    ELSE
        UPDATE taxreturntypecaption SET caption = p_caption,
            captionid = p_captionid,
            taxreturntypeid = p_taxreturntypeid,
            cchexportquestioninfostatusid = p_cchexportquestioninfostatusid,
            cchimportquestioninfostatusid = p_cchimportquestioninfostatusid,
            copyquestioninfostatusid = p_copyquestioninfostatusid,
            internalnotes = p_internalnotes,
            updatedbyuid = NULL,
            updateddatetime = localtimestamp
        WHERE taxreturntypecaption.taxreturntypecaptionid = p_taxreturntypecaptionid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return Type Caption';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturntypecaptionid;
END $$;

-- usp_SaveTaxReturnTypeCountry (save)
CREATE FUNCTION usp_savetaxreturntypecountry(
    p_countryid int DEFAULT NULL,
    p_taxreturntypeid int DEFAULT NULL)
RETURNS TABLE (countryid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_countryid IS NULL THEN
        INSERT INTO taxreturntypecountry (taxreturntypeid, addedbyuid)
        VALUES (p_taxreturntypeid, NULL)
        RETURNING taxreturntypecountry.countryid INTO p_countryid;
    ELSE
        UPDATE taxreturntypecountry SET taxreturntypeid = p_taxreturntypeid,
            updatedbyuid = NULL,
            updateddatetime = localtimestamp
        WHERE taxreturntypecountry.countryid = p_countryid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return Type Country';
        END IF;
    END IF;
    RETURN QUERY SELECT p_countryid;
END $$;

-- usp_SaveTaxReturnTypeIncomeType (save)
CREATE FUNCTION usp_savetaxreturntypeincometype(
    p_incometypeid int DEFAULT NULL,
    p_isactive boolean DEFAULT NULL,
    p_taxreturntypeid int DEFAULT NULL,
    p_taxreturntypeincometypeid int DEFAULT NULL)
RETURNS TABLE (taxreturntypeincometypeid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturntypeincometypeid IS NULL THEN
        INSERT INTO taxreturntypeincometype (incometypeid, isactive, taxreturntypeid, addedbyuid)
        VALUES (p_incometypeid, COALESCE(p_isactive, false), p_taxreturntypeid, NULL)
        RETURNING taxreturntypeincometype.taxreturntypeincometypeid INTO p_taxreturntypeincometypeid;
    ELSE
        UPDATE taxreturntypeincometype SET incometypeid = p_incometypeid,
            isactive = COALESCE(p_isactive, false),
            taxreturntypeid = p_taxreturntypeid,
            updatedbyuid = NULL,
            updateddatetime = localtimestamp
        WHERE taxreturntypeincometype.taxreturntypeincometypeid = p_taxreturntypeincometypeid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return Type Income Type';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturntypeincometypeid;
END $$;

-- usp_SaveTaxReturnTypeTaxPeriod (save)
CREATE FUNCTION usp_savetaxreturntypetaxperiod(
    p_isactive boolean DEFAULT NULL,
    p_taxperiodid int DEFAULT NULL,
    p_taxreturntypeid int DEFAULT NULL,
    p_taxreturntypetaxperiodid int DEFAULT NULL)
RETURNS TABLE (taxreturntypetaxperiodid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxreturntypetaxperiodid IS NULL THEN
        INSERT INTO taxreturntypetaxperiod (isactive, taxperiodid, taxreturntypeid, addedbyuid)
        VALUES (COALESCE(p_isactive, false), p_taxperiodid, p_taxreturntypeid, NULL)
        RETURNING taxreturntypetaxperiod.taxreturntypetaxperiodid INTO p_taxreturntypetaxperiodid;
    ELSE
        UPDATE taxreturntypetaxperiod SET isactive = COALESCE(p_isactive, false),
            taxperiodid = p_taxperiodid,
            taxreturntypeid = p_taxreturntypeid,
            updatedbyuid = NULL,
            updateddatetime = localtimestamp
        WHERE taxreturntypetaxperiod.taxreturntypetaxperiodid = p_taxreturntypetaxperiodid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Return Type Tax Period';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxreturntypetaxperiodid;
END $$;
