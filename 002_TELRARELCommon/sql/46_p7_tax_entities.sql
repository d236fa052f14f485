-- Procedures of part P7-tax-entities: plain Gets (a select with the filters as parameters), Saves
-- (insert or update, handing the key back as the InputOutput column) and Deletes.

-- The US$ figures of the tax entities. An exchange rate is on the division basis (US$ = amount /
-- rate, as the Exchange Rates screens say). US$ itself is 1. Another currency takes the daily rate
-- (exchangeratedate, the latest on or before p_date in the same year) when the figure has a date,
-- else the annual average of the calendar year (the date's, or else the tax return's tax year)
-- from exchangerate; p_treasury takes that year's year end (Treasury) rate, as the FBAR does. A
-- currency with no rate for the year gives NULL. A row with no currency is in US$: the US editors
-- (US interest, dividends, payments, self-employment ...) take their amounts in US$ and send none.
CREATE FUNCTION taxentity_rate(p_currencyid int, p_taxreturnid int, p_date date DEFAULT NULL, p_treasury boolean DEFAULT false)
RETURNS numeric
LANGUAGE sql STABLE AS $$
    SELECT CASE WHEN p_currencyid IS NULL OR c.currencycode = 'USD' THEN 1::numeric ELSE COALESCE(
               (SELECT d.exchangerate FROM exchangeratedate d
                WHERE NOT p_treasury AND d.currencyid = c.currencyid AND d.exchangeratedate <= p_date
                  AND extract(year FROM d.exchangeratedate) = extract(year FROM p_date)
                ORDER BY d.exchangeratedate DESC LIMIT 1),
               (SELECT CASE WHEN p_treasury THEN e.treasuryexchangerate ELSE e.exchangerate END FROM exchangerate e
                WHERE e.currencyid = c.currencyid
                  AND e.calendaryear = COALESCE(extract(year FROM p_date)::int, (SELECT r.taxyear FROM taxreturn r WHERE r.taxreturnid = p_taxreturnid))
                ORDER BY e.exchangerateid DESC LIMIT 1)) END
    FROM (SELECT p_currencyid AS currencyid) p
    LEFT JOIN currency c ON c.currencyid = p.currencyid
$$;

CREATE FUNCTION taxentity_usd(p_amt numeric, p_currencyid int, p_taxreturnid int, p_date date DEFAULT NULL, p_treasury boolean DEFAULT false)
RETURNS numeric
LANGUAGE sql STABLE AS $$
    SELECT round(p_amt / NULLIF(taxentity_rate(p_currencyid, p_taxreturnid, p_date, p_treasury), 0), 2)
$$;

-- The rate as the section lists and the DataSubmission report show it under the figure; none for
-- US$ (the report prints the text only when there is one).
CREATE FUNCTION taxentity_ratetext(p_currencyid int, p_taxreturnid int, p_date date DEFAULT NULL, p_treasury boolean DEFAULT false)
RETURNS varchar
LANGUAGE sql STABLE AS $$
    SELECT (CASE WHEN x.rate IS NULL THEN 'No ' || x.basis || ' exchange rate for ' || c.currencycode
                 ELSE 'US$1 = ' || to_char(x.rate, 'FM999,999,990.0000') || ' ' || c.currencycode || ' (' || x.basis || ')' END)::varchar
    FROM currency c
    LEFT JOIN LATERAL (SELECT d.exchangeratedate FROM exchangeratedate d
                       WHERE NOT p_treasury AND d.currencyid = c.currencyid AND d.exchangeratedate <= p_date
                         AND extract(year FROM d.exchangeratedate) = extract(year FROM p_date)
                       ORDER BY d.exchangeratedate DESC LIMIT 1) d ON true,
         LATERAL (SELECT taxentity_rate(p_currencyid, p_taxreturnid, p_date, p_treasury) AS rate,
                         CASE WHEN p_date IS NOT NULL AND NOT p_treasury AND d.exchangeratedate IS NOT NULL THEN to_char(d.exchangeratedate, 'MM/DD/YYYY')
                              ELSE COALESCE(extract(year FROM p_date)::int, (SELECT r.taxyear FROM taxreturn r WHERE r.taxreturnid = p_taxreturnid))
                                   || CASE WHEN p_treasury THEN ' year end' ELSE ' annual average' END END AS basis) x
    WHERE c.currencyid = p_currencyid AND c.currencycode <> 'USD'
$$;

-- The status of a tax entity's row in its section list and drop-down (Enums.QuestionStatus and
-- Enums.TrafficLight): Complete and green once the figures its editor asks for are in, else In
-- Progress and amber. Each Get passes the test for its own table.
CREATE FUNCTION taxentity_questionstatusname(p_iscomplete boolean)
RETURNS varchar
LANGUAGE sql IMMUTABLE AS $$
    SELECT (CASE WHEN p_iscomplete THEN 'Complete' ELSE 'In Progress' END)::varchar
$$;

CREATE FUNCTION taxentity_trafficlightid(p_iscomplete boolean)
RETURNS int
LANGUAGE sql IMMUTABLE AS $$
    SELECT CASE WHEN p_iscomplete THEN 1 ELSE 2 END
$$;

-- An address on one line: in full, or short (street, town and country).
CREATE FUNCTION taxentity_address(p_addressid int, p_full boolean)
RETURNS varchar
LANGUAGE sql STABLE AS $$
    SELECT NULLIF(CASE WHEN p_full THEN concat_ws(', ', NULLIF(a.apartmentno, ''), NULLIF(a.streetaddress, ''), NULLIF(a.town, ''), NULLIF(a.county, ''), s.usstatecode, NULLIF(a.postcode, ''), c.countryname)
                       ELSE concat_ws(', ', NULLIF(a.streetaddress, ''), NULLIF(a.town, ''), c.countryname) END, '')::varchar
    FROM address a
    LEFT JOIN usstate s ON s.usstateid = a.usstateid
    LEFT JOIN country c ON c.countryid = a.countryid
    WHERE a.addressid = p_addressid
$$;

-- usp_DeleteTaxAdvanceChildTaxCredit (delete)
CREATE FUNCTION usp_deletetaxadvancechildtaxcredit(
    p_taxadvancechildtaxcreditid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM taxadvancechildtaxcredit WHERE taxadvancechildtaxcredit.taxadvancechildtaxcreditid = p_taxadvancechildtaxcreditid;
$$;

-- usp_DeleteTaxAlimony (delete)
CREATE FUNCTION usp_deletetaxalimony(
    p_taxalimonyid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM taxalimony WHERE taxalimony.taxalimonyid = p_taxalimonyid;
$$;

-- usp_DeleteTaxAuthority (delete)
CREATE FUNCTION usp_deletetaxauthority(
    p_taxauthorityid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM taxauthority WHERE taxauthority.taxauthorityid = p_taxauthorityid;
$$;

-- usp_DeleteTaxCapitalGain (delete)
CREATE FUNCTION usp_deletetaxcapitalgain(
    p_taxcapitalgainid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM taxcapitalgain WHERE taxcapitalgain.taxcapitalgainid = p_taxcapitalgainid;
$$;

-- usp_DeleteTaxCapitalGainProperty (delete)
CREATE FUNCTION usp_deletetaxcapitalgainproperty(
    p_taxcapitalgainpropertyid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM taxcapitalgainproperty WHERE taxcapitalgainproperty.taxcapitalgainpropertyid = p_taxcapitalgainpropertyid;
$$;

-- usp_DeleteTaxCapitalGainPropertyImprovement (delete)
CREATE FUNCTION usp_deletetaxcapitalgainpropertyimprovement(
    p_taxcapitalgainpropertyimprovementid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM taxcapitalgainpropertyimprovement WHERE taxcapitalgainpropertyimprovement.taxcapitalgainpropertyimprovementid = p_taxcapitalgainpropertyimprovementid;
$$;

-- usp_DeleteTaxCapitalGainPropertyRentalPeriod (delete)
CREATE FUNCTION usp_deletetaxcapitalgainpropertyrentalperiod(
    p_taxcapitalgainpropertyrentalperiodid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM taxcapitalgainpropertyrentalperiod WHERE taxcapitalgainpropertyrentalperiod.taxcapitalgainpropertyrentalperiodid = p_taxcapitalgainpropertyrentalperiodid;
$$;

-- usp_DeleteTaxCharityContribution (delete)
CREATE FUNCTION usp_deletetaxcharitycontribution(
    p_taxcharitycontributionid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM taxcharitycontribution WHERE taxcharitycontribution.taxcharitycontributionid = p_taxcharitycontributionid;
$$;

-- usp_DeleteTaxCompany (delete)
CREATE FUNCTION usp_deletetaxcompany(
    p_taxcompanyid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM taxcompany WHERE taxcompany.taxcompanyid = p_taxcompanyid;
$$;

-- usp_DeleteTaxDependent (delete)
CREATE FUNCTION usp_deletetaxdependent(
    p_taxdependentid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM taxdependent WHERE taxdependent.taxdependentid = p_taxdependentid;
$$;

-- usp_DeleteTaxDependentExpense (delete)
CREATE FUNCTION usp_deletetaxdependentexpense(
    p_taxdependentexpenseid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM taxdependentexpense WHERE taxdependentexpense.taxdependentexpenseid = p_taxdependentexpenseid;
$$;

-- usp_DeleteTaxDependentProvider (delete)
CREATE FUNCTION usp_deletetaxdependentprovider(
    p_taxdependentproviderid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM taxdependentprovider WHERE taxdependentprovider.taxdependentproviderid = p_taxdependentproviderid;
$$;

-- usp_DeleteTaxDividend (delete)
CREATE FUNCTION usp_deletetaxdividend(
    p_taxdividendid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM taxdividend WHERE taxdividend.taxdividendid = p_taxdividendid;
$$;

-- usp_DeleteTaxEmployer (delete)
CREATE FUNCTION usp_deletetaxemployer(
    p_taxemployerid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM taxemployer WHERE taxemployer.taxemployerid = p_taxemployerid;
$$;

-- usp_DeleteTaxEmployment (delete)
CREATE FUNCTION usp_deletetaxemployment(
    p_taxemploymentid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM taxemployment WHERE taxemployment.taxemploymentid = p_taxemploymentid;
$$;

-- usp_DeleteTaxEmploymentStockOption (delete)
CREATE FUNCTION usp_deletetaxemploymentstockoption(
    p_taxemploymentstockoptionid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM taxemploymentstockoption WHERE taxemploymentstockoption.taxemploymentstockoptionid = p_taxemploymentstockoptionid;
$$;

-- usp_DeleteTaxExpense (delete)
CREATE FUNCTION usp_deletetaxexpense(
    p_taxexpenseid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM taxexpense WHERE taxexpense.taxexpenseid = p_taxexpenseid;
$$;

-- usp_DeleteTaxFBAR (delete)
CREATE FUNCTION usp_deletetaxfbar(
    p_taxfbarid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM taxfbar WHERE taxfbar.taxfbarid = p_taxfbarid;
$$;

-- usp_DeleteTaxGift (delete)
CREATE FUNCTION usp_deletetaxgift(
    p_taxgiftid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM taxgift WHERE taxgift.taxgiftid = p_taxgiftid;
$$;

-- usp_DeleteTaxHomeHistory (delete)
CREATE FUNCTION usp_deletetaxhomehistory(
    p_taxhomehistoryid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    -- The home before the deleted one now ends where the next one starts (usp_savetaxhomehistory)
    UPDATE taxhomehistory h SET enddate = (SELECT min(n.startdate) - 1 FROM taxhomehistory n
        WHERE n.taxreturnid = h.taxreturnid AND n.tsjtypeid IS NOT DISTINCT FROM h.tsjtypeid AND n.startdate > h.startdate AND n.taxhomehistoryid <> p_taxhomehistoryid)
    WHERE h.taxreturnid = (SELECT d.taxreturnid FROM taxhomehistory d WHERE d.taxhomehistoryid = p_taxhomehistoryid);
    DELETE FROM taxhomehistory WHERE taxhomehistory.taxhomehistoryid = p_taxhomehistoryid;
$$;

-- usp_DeleteTaxHousehold (delete)
CREATE FUNCTION usp_deletetaxhousehold(
    p_taxhouseholdid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM taxhousehold WHERE taxhousehold.taxhouseholdid = p_taxhouseholdid;
$$;

-- usp_DeleteTaxInterest (delete)
CREATE FUNCTION usp_deletetaxinterest(
    p_taxinterestid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM taxinterest WHERE taxinterest.taxinterestid = p_taxinterestid;
$$;

-- usp_DeleteTaxIRAContribution (delete)
CREATE FUNCTION usp_deletetaxiracontribution(
    p_taxiracontributionid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM taxiracontribution WHERE taxiracontribution.taxiracontributionid = p_taxiracontributionid;
$$;

-- usp_DeleteTaxPayment (delete)
CREATE FUNCTION usp_deletetaxpayment(
    p_taxpaymentid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM taxpayment WHERE taxpayment.taxpaymentid = p_taxpaymentid;
$$;

-- usp_DeleteTaxPFIC (delete)
CREATE FUNCTION usp_deletetaxpfic(
    p_taxpficid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM taxpfic WHERE taxpfic.taxpficid = p_taxpficid;
$$;

-- usp_DeleteTaxPFICSale (delete)
CREATE FUNCTION usp_deletetaxpficsale(
    p_taxpficsaleid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM taxpficsale WHERE taxpficsale.taxpficsaleid = p_taxpficsaleid;
$$;

-- usp_DeleteTaxProperty (delete)
CREATE FUNCTION usp_deletetaxproperty(
    p_taxpropertyid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM taxproperty WHERE taxproperty.taxpropertyid = p_taxpropertyid;
$$;

-- usp_DeleteTaxPropertyExpense (delete)
CREATE FUNCTION usp_deletetaxpropertyexpense(
    p_taxpropertyexpenseid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM taxpropertyexpense WHERE taxpropertyexpense.taxpropertyexpenseid = p_taxpropertyexpenseid;
$$;

-- usp_DeleteTaxPropertyImprovement (delete)
CREATE FUNCTION usp_deletetaxpropertyimprovement(
    p_taxpropertyimprovementid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM taxpropertyimprovement WHERE taxpropertyimprovement.taxpropertyimprovementid = p_taxpropertyimprovementid;
$$;

-- usp_DeleteTaxSelfEmployment (delete)
CREATE FUNCTION usp_deletetaxselfemployment(
    p_taxselfemploymentid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM taxselfemployment WHERE taxselfemployment.taxselfemploymentid = p_taxselfemploymentid;
$$;

-- usp_DeleteTaxSelfEmploymentExpense (delete)
CREATE FUNCTION usp_deletetaxselfemploymentexpense(
    p_taxselfemploymentexpenseid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM taxselfemploymentexpense WHERE taxselfemploymentexpense.taxselfemploymentexpenseid = p_taxselfemploymentexpenseid;
$$;

-- usp_DeleteTaxSelfEmploymentVehicle (delete)
CREATE FUNCTION usp_deletetaxselfemploymentvehicle(
    p_taxselfemploymentvehicleid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM taxselfemploymentvehicle WHERE taxselfemploymentvehicle.taxselfemploymentvehicleid = p_taxselfemploymentvehicleid;
$$;

-- usp_DeleteTaxStateFiling (delete)
CREATE FUNCTION usp_deletetaxstatefiling(
    p_taxstatefilingid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM taxstatefiling WHERE taxstatefiling.taxstatefilingid = p_taxstatefilingid;
$$;

-- usp_DeleteTaxThreshold (delete)
CREATE FUNCTION usp_deletetaxthreshold(
    p_taxthresholdid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM taxthreshold WHERE taxthreshold.taxthresholdid = p_taxthresholdid;
$$;

-- usp_DeleteTaxTrip (delete)
CREATE FUNCTION usp_deletetaxtrip(
    p_taxtripid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM taxtrip WHERE taxtrip.taxtripid = p_taxtripid;
$$;

-- usp_DeleteTaxUnemploymentBenefit (delete)
CREATE FUNCTION usp_deletetaxunemploymentbenefit(
    p_taxunemploymentbenefitid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM taxunemploymentbenefit WHERE taxunemploymentbenefit.taxunemploymentbenefitid = p_taxunemploymentbenefitid;
$$;

-- usp_GetTaxAdvanceChildTaxCredit (get-entity)
CREATE FUNCTION usp_gettaxadvancechildtaxcredit(
    p_taxadvancechildtaxcreditid int DEFAULT NULL)
RETURNS TABLE (clientid int, creditamt numeric, creditdate date, taxadvancechildtaxcreditfullname varchar, taxadvancechildtaxcreditid int, taxreturnid int, taxreturnstatusid_isfinal boolean, taxreturnstatusid_isnotopen boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.creditamt::numeric AS creditamt,
           t.creditdate::date AS creditdate,
           NULLIF(concat_ws(' - ', to_char(t.creditdate, 'MM/DD/YYYY'), to_char(t.creditamt, 'FM999,999,999,990.00')), '')::varchar AS taxadvancechildtaxcreditfullname,
           t.taxadvancechildtaxcreditid::int AS taxadvancechildtaxcreditid,
           t.taxreturnid::int AS taxreturnid,
           COALESCE(j1.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           COALESCE(COALESCE(j1.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen
    FROM taxadvancechildtaxcredit t
    LEFT JOIN taxreturn j1 ON j1.taxreturnid = t.taxreturnid
    WHERE (p_taxadvancechildtaxcreditid IS NULL OR t.taxadvancechildtaxcreditid = p_taxadvancechildtaxcreditid)
    ORDER BY t.taxadvancechildtaxcreditid
$$;

-- usp_GetTaxAdvanceChildTaxCredit_List (get-list)
CREATE FUNCTION usp_gettaxadvancechildtaxcredit_list(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (creditamt numeric, creditdate date, taxadvancechildtaxcreditid int, taxreturnid int)
LANGUAGE sql STABLE AS $$
    SELECT t.creditamt::numeric AS creditamt,
           t.creditdate::date AS creditdate,
           t.taxadvancechildtaxcreditid::int AS taxadvancechildtaxcreditid,
           t.taxreturnid::int AS taxreturnid
    FROM taxadvancechildtaxcredit t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxadvancechildtaxcreditid
$$;

-- usp_GetTaxAdvanceChildTaxCredit_SimpleList (get-list)
CREATE FUNCTION usp_gettaxadvancechildtaxcredit_simplelist(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int, taxadvancechildtaxcreditfullname varchar, taxadvancechildtaxcreditid int, clientid int)
LANGUAGE sql STABLE AS $$
    SELECT t.taxreturnid::int AS taxreturnid,
           NULLIF(concat_ws(' - ', to_char(t.creditdate, 'MM/DD/YYYY'), to_char(t.creditamt, 'FM999,999,999,990.00')), '')::varchar AS taxadvancechildtaxcreditfullname,
           t.taxadvancechildtaxcreditid::int AS taxadvancechildtaxcreditid,
           t.clientid::int AS clientid
    FROM taxadvancechildtaxcredit t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxadvancechildtaxcreditid
$$;

-- usp_GetTaxAlimony (get-entity)
CREATE FUNCTION usp_gettaxalimony(
    p_taxalimonyid int DEFAULT NULL)
RETURNS TABLE (agreementdate date, alimonyamt numeric, clientid int, currencyid int, socialsecurityno varchar, taxalimonyid int, taxreturnid int, tsjtypeid int, inclspouse_isno boolean, taxreturnstatusid_isfinal boolean, taxreturnstatusid_isnotopen boolean, alimonyfullname varchar, versionno int, exchangerate numeric, usdalimonyamt numeric, prioryearalimonyamtusd numeric, hasproformadata boolean, exchangeratetext varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.agreementdate::date AS agreementdate,
           t.alimonyamt::numeric AS alimonyamt,
           t.clientid::int AS clientid,
           t.currencyid::int AS currencyid,
           t.socialsecurityno::varchar AS socialsecurityno,
           t.taxalimonyid::int AS taxalimonyid,
           t.taxreturnid::int AS taxreturnid,
           t.tsjtypeid::int AS tsjtypeid,
           COALESCE((SELECT r.inclspouseynanswerid = 2 FROM taxreturn r WHERE r.taxreturnid = t.taxreturnid), false) AS inclspouse_isno,
           COALESCE(j1.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           COALESCE(COALESCE(j1.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           NULLIF(concat_ws(' - ', t.socialsecurityno, to_char(t.agreementdate, 'MM/DD/YYYY')), '')::varchar AS alimonyfullname,
           (SELECT s.versionno FROM usp_gettaxreturn_simple(t.taxreturnid) s)::int AS versionno,
           taxentity_rate(t.currencyid, t.taxreturnid)::numeric AS exchangerate,
           taxentity_usd(t.alimonyamt, t.currencyid, t.taxreturnid)::numeric AS usdalimonyamt,
           (SELECT sum(taxentity_usd(p.alimonyamt, p.currencyid, p.taxreturnid)) FROM taxalimony p JOIN taxreturn pr ON pr.taxreturnid = p.taxreturnid JOIN taxreturn cr ON cr.taxreturnid = t.taxreturnid WHERE pr.clientid = cr.clientid AND pr.taxyear = cr.taxyear - 1 AND p.socialsecurityno IS NOT DISTINCT FROM t.socialsecurityno AND p.tsjtypeid IS NOT DISTINCT FROM t.tsjtypeid)::numeric AS prioryearalimonyamtusd,
           EXISTS (SELECT 1 FROM taxalimony p JOIN taxreturn pr ON pr.taxreturnid = p.taxreturnid JOIN taxreturn cr ON cr.taxreturnid = t.taxreturnid WHERE pr.clientid = cr.clientid AND pr.taxyear = cr.taxyear - 1) AS hasproformadata,
           taxentity_ratetext(t.currencyid, t.taxreturnid)::varchar AS exchangeratetext
    FROM taxalimony t
    LEFT JOIN taxreturn j1 ON j1.taxreturnid = t.taxreturnid
    WHERE (p_taxalimonyid IS NULL OR t.taxalimonyid = p_taxalimonyid)
    ORDER BY t.taxalimonyid
$$;

-- usp_GetTaxAlimony_CodeGen (get-list)
CREATE FUNCTION usp_gettaxalimony_codegen(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (agreementdateustext varchar, ispaid boolean, isreceived boolean, pageno varchar, socialsecurityno varchar, taxreturnid int, usdalimonyamt numeric, cchtsjtypename varchar, isactive boolean, isnotactive boolean)
LANGUAGE sql STABLE AS $$
    SELECT to_char(t.agreementdate, 'MM/DD/YYYY')::varchar AS agreementdateustext,
           t.ispaid AS ispaid,
           NOT t.ispaid AS isreceived,
           (row_number() OVER (PARTITION BY t.taxreturnid ORDER BY t.taxalimonyid))::varchar AS pageno,
           t.socialsecurityno::varchar AS socialsecurityno,
           t.taxreturnid::int AS taxreturnid,
           taxentity_usd(t.alimonyamt, t.currencyid, t.taxreturnid)::numeric AS usdalimonyamt,
           (SELECT left(x.tsjtypename, 1) FROM tsjtype x WHERE x.tsjtypeid = t.tsjtypeid)::varchar AS cchtsjtypename,
           COALESCE(j1.isactive, false) AS isactive,
           NOT COALESCE(j1.isactive, false) AS isnotactive
    FROM taxalimony t
    LEFT JOIN client j1 ON j1.clientid = t.clientid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxalimonyid
$$;

-- usp_GetTaxAlimony_PaidList (get-list)
CREATE FUNCTION usp_gettaxalimony_paidlist(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (agreementdate date, alimonyamt numeric, currencycode varchar, socialsecurityno varchar, taxalimonyid int, taxreturnid int, tsjtypename varchar, usdalimonyamt numeric, questionstatusname varchar, trafficlightid int, exchangeratetext varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.agreementdate::date AS agreementdate,
           t.alimonyamt::numeric AS alimonyamt,
           j1.currencycode::varchar AS currencycode,
           t.socialsecurityno::varchar AS socialsecurityno,
           t.taxalimonyid::int AS taxalimonyid,
           t.taxreturnid::int AS taxreturnid,
           j2.tsjtypename::varchar AS tsjtypename,
           taxentity_usd(t.alimonyamt, t.currencyid, t.taxreturnid)::numeric AS usdalimonyamt,
           taxentity_questionstatusname(t.alimonyamt IS NOT NULL AND t.currencyid IS NOT NULL)::varchar AS questionstatusname,
           taxentity_trafficlightid(t.alimonyamt IS NOT NULL AND t.currencyid IS NOT NULL)::int AS trafficlightid,
           taxentity_ratetext(t.currencyid, t.taxreturnid)::varchar AS exchangeratetext
    FROM taxalimony t
    LEFT JOIN currency j1 ON j1.currencyid = t.currencyid
    LEFT JOIN tsjtype j2 ON j2.tsjtypeid = t.tsjtypeid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
      AND t.ispaid
    ORDER BY t.taxalimonyid
$$;

-- usp_GetTaxAlimony_PaidSimpleList (get-list)
CREATE FUNCTION usp_gettaxalimony_paidsimplelist(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (alimonyfullname varchar, clientid int, taxalimonyid int, taxreturnid int, trafficlightid int)
LANGUAGE sql STABLE AS $$
    SELECT NULLIF(concat_ws(' - ', t.socialsecurityno, to_char(t.agreementdate, 'MM/DD/YYYY')), '')::varchar AS alimonyfullname,
           t.clientid::int AS clientid,
           t.taxalimonyid::int AS taxalimonyid,
           t.taxreturnid::int AS taxreturnid,
           taxentity_trafficlightid(t.alimonyamt IS NOT NULL AND t.currencyid IS NOT NULL)::int AS trafficlightid
    FROM taxalimony t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
      AND t.ispaid
    ORDER BY t.taxalimonyid
$$;

-- usp_GetTaxAlimony_ReceivedList (get-list)
CREATE FUNCTION usp_gettaxalimony_receivedlist(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (agreementdate date, alimonyamt numeric, currencycode varchar, taxalimonyid int, taxreturnid int, tsjtypename varchar, usdalimonyamt numeric, questionstatusname varchar, trafficlightid int, exchangeratetext varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.agreementdate::date AS agreementdate,
           t.alimonyamt::numeric AS alimonyamt,
           j1.currencycode::varchar AS currencycode,
           t.taxalimonyid::int AS taxalimonyid,
           t.taxreturnid::int AS taxreturnid,
           j2.tsjtypename::varchar AS tsjtypename,
           taxentity_usd(t.alimonyamt, t.currencyid, t.taxreturnid)::numeric AS usdalimonyamt,
           taxentity_questionstatusname(t.alimonyamt IS NOT NULL AND t.currencyid IS NOT NULL)::varchar AS questionstatusname,
           taxentity_trafficlightid(t.alimonyamt IS NOT NULL AND t.currencyid IS NOT NULL)::int AS trafficlightid,
           taxentity_ratetext(t.currencyid, t.taxreturnid)::varchar AS exchangeratetext
    FROM taxalimony t
    LEFT JOIN currency j1 ON j1.currencyid = t.currencyid
    LEFT JOIN tsjtype j2 ON j2.tsjtypeid = t.tsjtypeid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
      AND NOT t.ispaid
    ORDER BY t.taxalimonyid
$$;

-- usp_GetTaxAlimony_ReceivedSimpleList (get-list)
CREATE FUNCTION usp_gettaxalimony_receivedsimplelist(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (alimonyfullname varchar, clientid int, taxalimonyid int, taxreturnid int, trafficlightid int)
LANGUAGE sql STABLE AS $$
    SELECT NULLIF(concat_ws(' - ', t.socialsecurityno, to_char(t.agreementdate, 'MM/DD/YYYY')), '')::varchar AS alimonyfullname,
           t.clientid::int AS clientid,
           t.taxalimonyid::int AS taxalimonyid,
           t.taxreturnid::int AS taxreturnid,
           taxentity_trafficlightid(t.alimonyamt IS NOT NULL AND t.currencyid IS NOT NULL)::int AS trafficlightid
    FROM taxalimony t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
      AND NOT t.ispaid
    ORDER BY t.taxalimonyid
$$;

-- usp_GetTaxCapitalGain (get-entity)
CREATE FUNCTION usp_gettaxcapitalgain(
    p_taxcapitalgainid int DEFAULT NULL)
RETURNS TABLE (currencyid int, purchasedate date, purchaseprice numeric, saledate date, saleprice numeric, sharename varchar, shareqty numeric, taxcapitalgainid int, taxreturnid int, clientid int, taxcapitalgainfullname varchar, countryid int, tsjtypeid int, taxreturnstatusid_isfinal boolean, taxreturnstatusid_isnotopen boolean, inclspouse_isno boolean, versionno int, usdpurchaseprice numeric, usdsaleprice numeric, compositepurchaseexchangeratedatetext varchar, compositesaleexchangeratedatetext varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.currencyid::int AS currencyid,
           t.purchasedate::date AS purchasedate,
           t.purchaseprice::numeric AS purchaseprice,
           t.saledate::date AS saledate,
           t.saleprice::numeric AS saleprice,
           t.sharename::varchar AS sharename,
           t.shareqty::numeric AS shareqty,
           t.taxcapitalgainid::int AS taxcapitalgainid,
           t.taxreturnid::int AS taxreturnid,
           t.clientid::int AS clientid,
           t.sharename::varchar AS taxcapitalgainfullname,
           t.countryid::int AS countryid,
           t.tsjtypeid::int AS tsjtypeid,
           COALESCE(j1.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           COALESCE(COALESCE(j1.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           COALESCE((SELECT r.inclspouseynanswerid = 2 FROM taxreturn r WHERE r.taxreturnid = t.taxreturnid), false) AS inclspouse_isno,
           (SELECT s.versionno FROM usp_gettaxreturn_simple(t.taxreturnid) s)::int AS versionno,
           taxentity_usd(t.purchaseprice, t.currencyid, t.taxreturnid, t.purchasedate)::numeric AS usdpurchaseprice,
           taxentity_usd(t.saleprice, t.currencyid, t.taxreturnid, t.saledate)::numeric AS usdsaleprice,
           taxentity_ratetext(t.currencyid, t.taxreturnid, t.purchasedate)::varchar AS compositepurchaseexchangeratedatetext,
           taxentity_ratetext(t.currencyid, t.taxreturnid, t.saledate)::varchar AS compositesaleexchangeratedatetext
    FROM taxcapitalgain t
    LEFT JOIN taxreturn j1 ON j1.taxreturnid = t.taxreturnid
    WHERE (p_taxcapitalgainid IS NULL OR t.taxcapitalgainid = p_taxcapitalgainid)
    ORDER BY t.taxcapitalgainid
$$;

-- usp_GetTaxCapitalGain_CodeGen (get-list)
CREATE FUNCTION usp_gettaxcapitalgain_codegen(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (sharename varchar, shareqty numeric, taxreturnid int, usdpurchaseprice numeric, usdsaleprice numeric, purchasedateustext varchar, saledateustext varchar, cchtaxcountrycode varchar, isus boolean, cchtsjtypename varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.sharename::varchar AS sharename,
           t.shareqty::numeric AS shareqty,
           t.taxreturnid::int AS taxreturnid,
           taxentity_usd(t.purchaseprice, t.currencyid, t.taxreturnid, t.purchasedate)::numeric AS usdpurchaseprice,
           taxentity_usd(t.saleprice, t.currencyid, t.taxreturnid, t.saledate)::numeric AS usdsaleprice,
           to_char(t.purchasedate, 'MM/DD/YYYY')::varchar AS purchasedateustext,
           to_char(t.saledate, 'MM/DD/YYYY')::varchar AS saledateustext,
           j1.cchtaxcountrycode::varchar AS cchtaxcountrycode,
           COALESCE(j1.isus, false) AS isus,
           (SELECT left(x.tsjtypename, 1) FROM tsjtype x WHERE x.tsjtypeid = t.tsjtypeid)::varchar AS cchtsjtypename
    FROM taxcapitalgain t
    LEFT JOIN country j1 ON j1.countryid = t.countryid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxcapitalgainid
$$;

-- usp_GetTaxCapitalGain_List (get-list)
CREATE FUNCTION usp_gettaxcapitalgain_list(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, purchasedate date, purchaseprice numeric, saledate date, saleprice numeric, sharename varchar, shareqty numeric, taxcapitalgainid int, taxreturnid int, usdpurchaseprice numeric, usdsaleprice numeric, currencycode varchar, tsjtypename varchar, countryname varchar, compositepurchaseexchangeratedatetext varchar, compositesaleexchangeratedatetext varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.purchasedate::date AS purchasedate,
           t.purchaseprice::numeric AS purchaseprice,
           t.saledate::date AS saledate,
           t.saleprice::numeric AS saleprice,
           t.sharename::varchar AS sharename,
           t.shareqty::numeric AS shareqty,
           t.taxcapitalgainid::int AS taxcapitalgainid,
           t.taxreturnid::int AS taxreturnid,
           taxentity_usd(t.purchaseprice, t.currencyid, t.taxreturnid, t.purchasedate)::numeric AS usdpurchaseprice,
           taxentity_usd(t.saleprice, t.currencyid, t.taxreturnid, t.saledate)::numeric AS usdsaleprice,
           j1.currencycode::varchar AS currencycode,
           j2.tsjtypename::varchar AS tsjtypename,
           j3.countryname::varchar AS countryname,
           taxentity_ratetext(t.currencyid, t.taxreturnid, t.purchasedate)::varchar AS compositepurchaseexchangeratedatetext,
           taxentity_ratetext(t.currencyid, t.taxreturnid, t.saledate)::varchar AS compositesaleexchangeratedatetext
    FROM taxcapitalgain t
    LEFT JOIN currency j1 ON j1.currencyid = t.currencyid
    LEFT JOIN tsjtype j2 ON j2.tsjtypeid = t.tsjtypeid
    LEFT JOIN country j3 ON j3.countryid = t.countryid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxcapitalgainid
$$;

-- usp_GetTaxCapitalGain_SimpleList (get-list)
CREATE FUNCTION usp_gettaxcapitalgain_simplelist(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, taxcapitalgainfullname varchar, taxcapitalgainid int, taxreturnid int)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.sharename::varchar AS taxcapitalgainfullname,
           t.taxcapitalgainid::int AS taxcapitalgainid,
           t.taxreturnid::int AS taxreturnid
    FROM taxcapitalgain t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxcapitalgainid
$$;

-- usp_GetTaxCapitalGainProperty (get-entity)
CREATE FUNCTION usp_gettaxcapitalgainproperty(
    p_taxcapitalgainpropertyid int DEFAULT NULL)
RETURNS TABLE (propertyaddressid int, purchasedate date, purchaseprice numeric, saledate date, saleprice numeric, taxcapitalgainpropertyid int, taxreturnid int, currencyid int, propertyfulladdress varchar, clientid int, everrentedynanswerid int, taxcapitalgainpropertyfullname varchar, homeexclusionynanswerid int, othersaleynanswerid int, primaryresidenceynanswerid int, isowned2years boolean, propertyimprovementynanswerid int, noofrentaldays int, saleexpensetext varchar, hassaleexpenseamt boolean, saleexpenseamt numeric, settlementamt numeric, settlementcurrencyid int, settlementdate date, settlementynanswerid int, tsjtypeid int, taxreturnstatusid_isfinal boolean, taxreturnstatusid_isnotopen boolean, hasaddressid boolean, hasnoaddressid boolean, inclspouse_isno boolean, versionno int, isversion2orgreater boolean, settlement_isyes boolean, mortgageoriginationdate date, isus boolean, usdpurchaseprice numeric, usdsaleprice numeric, usdsettlementamt numeric, usdsettlementamtdiff numeric, mortgagelastnegotiateddate date, usdmortgageoriginationamt numeric, compositemortgageoriginationexchangeratedatetext varchar, compositepurchaseexchangeratedatetext varchar, compositesaleexchangeratedatetext varchar, compositesettlementexchangeratedatetext varchar, usdsaleexpenseamt numeric)
LANGUAGE sql STABLE AS $$
    SELECT t.propertyaddressid::int AS propertyaddressid,
           t.purchasedate::date AS purchasedate,
           t.purchaseprice::numeric AS purchaseprice,
           t.saledate::date AS saledate,
           t.saleprice::numeric AS saleprice,
           t.taxcapitalgainpropertyid::int AS taxcapitalgainpropertyid,
           t.taxreturnid::int AS taxreturnid,
           t.currencyid::int AS currencyid,
           taxentity_address(t.propertyaddressid, true)::varchar AS propertyfulladdress,
           t.clientid::int AS clientid,
           t.everrentedynanswerid::int AS everrentedynanswerid,
           taxentity_address(t.propertyaddressid, false)::varchar AS taxcapitalgainpropertyfullname,
           t.homeexclusionynanswerid::int AS homeexclusionynanswerid,
           t.othersaleynanswerid::int AS othersaleynanswerid,
           t.primaryresidenceynanswerid::int AS primaryresidenceynanswerid,
           COALESCE(t.isowned2years, false) AS isowned2years,
           t.propertyimprovementynanswerid::int AS propertyimprovementynanswerid,
           t.noofrentaldays::int AS noofrentaldays,
           t.saleexpensetext::varchar AS saleexpensetext,
           COALESCE(t.saleexpenseamt <> 0, false) AS hassaleexpenseamt,
           t.saleexpenseamt::numeric AS saleexpenseamt,
           t.settlementamt::numeric AS settlementamt,
           t.settlementcurrencyid::int AS settlementcurrencyid,
           t.settlementdate::date AS settlementdate,
           t.settlementynanswerid::int AS settlementynanswerid,
           t.tsjtypeid::int AS tsjtypeid,
           COALESCE(j1.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           COALESCE(COALESCE(j1.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           t.propertyaddressid IS NOT NULL AS hasaddressid,
           t.propertyaddressid IS NULL AS hasnoaddressid,
           COALESCE((SELECT r.inclspouseynanswerid = 2 FROM taxreturn r WHERE r.taxreturnid = t.taxreturnid), false) AS inclspouse_isno,
           (SELECT s.versionno FROM usp_gettaxreturn_simple(t.taxreturnid) s)::int AS versionno,
           COALESCE(t.isversion2orgreater, false) AS isversion2orgreater,
           COALESCE(t.settlementynanswerid = 1, false) AS settlement_isyes,
           t.mortgageoriginationdate::date AS mortgageoriginationdate,
           COALESCE(t.isus, false) AS isus,
           taxentity_usd(t.purchaseprice, t.currencyid, t.taxreturnid, t.purchasedate)::numeric AS usdpurchaseprice,
           taxentity_usd(t.saleprice, t.currencyid, t.taxreturnid, t.saledate)::numeric AS usdsaleprice,
           taxentity_usd(t.settlementamt, t.settlementcurrencyid, t.taxreturnid, t.settlementdate)::numeric AS usdsettlementamt,
           taxentity_usd(t.settlementamt, t.settlementcurrencyid, t.taxreturnid, t.settlementdate) - taxentity_usd(t.settlementamt, t.settlementcurrencyid, t.taxreturnid, t.mortgageoriginationdate)::numeric AS usdsettlementamtdiff,
           t.mortgagelastnegotiateddate::date AS mortgagelastnegotiateddate,
           taxentity_usd(t.settlementamt, t.settlementcurrencyid, t.taxreturnid, t.mortgageoriginationdate)::numeric AS usdmortgageoriginationamt,
           taxentity_ratetext(t.settlementcurrencyid, t.taxreturnid, t.mortgageoriginationdate)::varchar AS compositemortgageoriginationexchangeratedatetext,
           taxentity_ratetext(t.currencyid, t.taxreturnid, t.purchasedate)::varchar AS compositepurchaseexchangeratedatetext,
           taxentity_ratetext(t.currencyid, t.taxreturnid, t.saledate)::varchar AS compositesaleexchangeratedatetext,
           taxentity_ratetext(t.settlementcurrencyid, t.taxreturnid, t.settlementdate)::varchar AS compositesettlementexchangeratedatetext,
           taxentity_usd(t.saleexpenseamt, t.currencyid, t.taxreturnid, t.saledate)::numeric AS usdsaleexpenseamt
    FROM taxcapitalgainproperty t
    LEFT JOIN taxreturn j1 ON j1.taxreturnid = t.taxreturnid
    WHERE (p_taxcapitalgainpropertyid IS NULL OR t.taxcapitalgainpropertyid = p_taxcapitalgainpropertyid)
    ORDER BY t.taxcapitalgainpropertyid
$$;

-- usp_GetTaxCapitalGainProperty_CodeGen (get-list)
CREATE FUNCTION usp_gettaxcapitalgainproperty_codegen(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (cchtsjtypename varchar, isspouse boolean, saleexpenseamt numeric, taxreturnid int, totalusdimprovementamt numeric, usdpurchaseprice numeric, usdsaleprice numeric, homeexclusion_isyes boolean, pageno varchar, primaryresidence_isno boolean, purchasedateustext varchar, saledateustext varchar)
LANGUAGE sql STABLE AS $$
    SELECT (SELECT left(x.tsjtypename, 1) FROM tsjtype x WHERE x.tsjtypeid = t.tsjtypeid)::varchar AS cchtsjtypename,
           COALESCE(t.tsjtypeid = 2, false) AS isspouse,
           t.saleexpenseamt::numeric AS saleexpenseamt,
           t.taxreturnid::int AS taxreturnid,
           (SELECT sum(taxentity_usd(i.improvementamt, i.currencyid, i.taxreturnid, i.improvementdate)) FROM taxcapitalgainpropertyimprovement i WHERE i.taxcapitalgainpropertyid = t.taxcapitalgainpropertyid)::numeric AS totalusdimprovementamt,
           taxentity_usd(t.purchaseprice, t.currencyid, t.taxreturnid, t.purchasedate)::numeric AS usdpurchaseprice,
           taxentity_usd(t.saleprice, t.currencyid, t.taxreturnid, t.saledate)::numeric AS usdsaleprice,
           COALESCE(t.homeexclusionynanswerid = 1, false) AS homeexclusion_isyes,
           (row_number() OVER (PARTITION BY t.taxreturnid ORDER BY t.taxcapitalgainpropertyid))::varchar AS pageno,
           COALESCE(t.primaryresidenceynanswerid = 2, false) AS primaryresidence_isno,
           to_char(t.purchasedate, 'MM/DD/YYYY')::varchar AS purchasedateustext,
           to_char(t.saledate, 'MM/DD/YYYY')::varchar AS saledateustext
    FROM taxcapitalgainproperty t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxcapitalgainpropertyid
$$;

-- usp_GetTaxCapitalGainProperty_List (get-list)
CREATE FUNCTION usp_gettaxcapitalgainproperty_list(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, currencycode varchar, everrented_ynanswername varchar, propertyshortaddress varchar, purchasedate date, purchaseprice numeric, saledate date, saleprice numeric, taxcapitalgainpropertyid int, taxreturnid int, usdpurchaseprice numeric, usdsaleprice numeric, homeexclusion_ynanswername varchar, othersale_ynanswername varchar, primaryresidence_ynanswername varchar, propertyimprovement_ynanswername varchar, saleexpenseamt numeric, settlement_ynanswername varchar, settlementamt numeric, settlementcurrencycode varchar, settlementdate date, tsjtypename varchar, shortsaleexpensetext varchar, usdsettlementamt numeric, usdsettlementamtdiff numeric, mortgagelastnegotiateddate date, mortgageoriginationdate date, usdmortgageoriginationamt numeric, salecurrencycode varchar, compositemortgageoriginationexchangeratedatetext varchar, compositepurchaseexchangeratedatetext varchar, compositesaleexchangeratedatetext varchar, compositesettlementexchangeratedatetext varchar, usdsaleexpenseamt numeric, cchtsjtypename varchar, isspouse boolean, totalusdimprovementamt numeric)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           j1.currencycode::varchar AS currencycode,
           (SELECT y.ynanswername FROM ynanswer y WHERE y.ynanswerid = t.everrentedynanswerid)::varchar AS everrented_ynanswername,
           taxentity_address(t.propertyaddressid, false)::varchar AS propertyshortaddress,
           t.purchasedate::date AS purchasedate,
           t.purchaseprice::numeric AS purchaseprice,
           t.saledate::date AS saledate,
           t.saleprice::numeric AS saleprice,
           t.taxcapitalgainpropertyid::int AS taxcapitalgainpropertyid,
           t.taxreturnid::int AS taxreturnid,
           taxentity_usd(t.purchaseprice, t.currencyid, t.taxreturnid, t.purchasedate)::numeric AS usdpurchaseprice,
           taxentity_usd(t.saleprice, t.currencyid, t.taxreturnid, t.saledate)::numeric AS usdsaleprice,
           (SELECT y.ynanswername FROM ynanswer y WHERE y.ynanswerid = t.homeexclusionynanswerid)::varchar AS homeexclusion_ynanswername,
           (SELECT y.ynanswername FROM ynanswer y WHERE y.ynanswerid = t.othersaleynanswerid)::varchar AS othersale_ynanswername,
           (SELECT y.ynanswername FROM ynanswer y WHERE y.ynanswerid = t.primaryresidenceynanswerid)::varchar AS primaryresidence_ynanswername,
           (SELECT y.ynanswername FROM ynanswer y WHERE y.ynanswerid = t.propertyimprovementynanswerid)::varchar AS propertyimprovement_ynanswername,
           t.saleexpenseamt::numeric AS saleexpenseamt,
           (SELECT y.ynanswername FROM ynanswer y WHERE y.ynanswerid = t.settlementynanswerid)::varchar AS settlement_ynanswername,
           t.settlementamt::numeric AS settlementamt,
           (SELECT c.currencycode FROM currency c WHERE c.currencyid = t.settlementcurrencyid)::varchar AS settlementcurrencycode,
           t.settlementdate::date AS settlementdate,
           j2.tsjtypename::varchar AS tsjtypename,
           left(t.saleexpensetext, 50)::varchar AS shortsaleexpensetext,
           taxentity_usd(t.settlementamt, t.settlementcurrencyid, t.taxreturnid, t.settlementdate)::numeric AS usdsettlementamt,
           taxentity_usd(t.settlementamt, t.settlementcurrencyid, t.taxreturnid, t.settlementdate) - taxentity_usd(t.settlementamt, t.settlementcurrencyid, t.taxreturnid, t.mortgageoriginationdate)::numeric AS usdsettlementamtdiff,
           t.mortgagelastnegotiateddate::date AS mortgagelastnegotiateddate,
           t.mortgageoriginationdate::date AS mortgageoriginationdate,
           taxentity_usd(t.settlementamt, t.settlementcurrencyid, t.taxreturnid, t.mortgageoriginationdate)::numeric AS usdmortgageoriginationamt,
           (SELECT c.currencycode FROM currency c WHERE c.currencyid = t.currencyid)::varchar AS salecurrencycode,
           taxentity_ratetext(t.settlementcurrencyid, t.taxreturnid, t.mortgageoriginationdate)::varchar AS compositemortgageoriginationexchangeratedatetext,
           taxentity_ratetext(t.currencyid, t.taxreturnid, t.purchasedate)::varchar AS compositepurchaseexchangeratedatetext,
           taxentity_ratetext(t.currencyid, t.taxreturnid, t.saledate)::varchar AS compositesaleexchangeratedatetext,
           taxentity_ratetext(t.settlementcurrencyid, t.taxreturnid, t.settlementdate)::varchar AS compositesettlementexchangeratedatetext,
           taxentity_usd(t.saleexpenseamt, t.currencyid, t.taxreturnid, t.saledate)::numeric AS usdsaleexpenseamt,
           (SELECT left(x.tsjtypename, 1) FROM tsjtype x WHERE x.tsjtypeid = t.tsjtypeid)::varchar AS cchtsjtypename,
           COALESCE(t.tsjtypeid = 2, false) AS isspouse,
           (SELECT sum(taxentity_usd(i.improvementamt, i.currencyid, i.taxreturnid, i.improvementdate)) FROM taxcapitalgainpropertyimprovement i WHERE i.taxcapitalgainpropertyid = t.taxcapitalgainpropertyid)::numeric AS totalusdimprovementamt
    FROM taxcapitalgainproperty t
    LEFT JOIN currency j1 ON j1.currencyid = t.currencyid
    LEFT JOIN tsjtype j2 ON j2.tsjtypeid = t.tsjtypeid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxcapitalgainpropertyid
$$;

-- usp_GetTaxCapitalGainProperty_SimpleList (get-list)
CREATE FUNCTION usp_gettaxcapitalgainproperty_simplelist(
    p_taxcapitalgainpropertyid int DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL,
    p_haspropertyimprovement boolean DEFAULT NULL,
    p_hasrented boolean DEFAULT NULL)
RETURNS TABLE (clientid int, taxcapitalgainpropertyfullname varchar, taxcapitalgainpropertyid int, taxreturnid int, haspropertyimprovement boolean, hasrented boolean, propertyshortaddress varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           taxentity_address(t.propertyaddressid, false)::varchar AS taxcapitalgainpropertyfullname,
           t.taxcapitalgainpropertyid::int AS taxcapitalgainpropertyid,
           t.taxreturnid::int AS taxreturnid,
           COALESCE(t.propertyimprovementynanswerid = 1, false) AS haspropertyimprovement,
           COALESCE(t.everrentedynanswerid = 1, false) AS hasrented,
           taxentity_address(t.propertyaddressid, false)::varchar AS propertyshortaddress
    FROM taxcapitalgainproperty t
    WHERE (p_taxcapitalgainpropertyid IS NULL OR t.taxcapitalgainpropertyid = p_taxcapitalgainpropertyid)
      AND (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxcapitalgainpropertyid
$$;

-- usp_GetTaxCapitalGainPropertyImprovement (get-entity)
CREATE FUNCTION usp_gettaxcapitalgainpropertyimprovement(
    p_taxcapitalgainpropertyimprovementid int DEFAULT NULL)
RETURNS TABLE (currencyid int, improvementamt numeric, improvementdate date, improvementtypeid int, otherimprovementtext varchar, taxcapitalgainpropertyid int, taxcapitalgainpropertyimprovementid int, clientid int, taxreturnid int, usdimprovementamt numeric, propertyimprovementfullname varchar, propertyshortaddress varchar, compositeimprovementexchangeratedatetext varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.currencyid::int AS currencyid,
           t.improvementamt::numeric AS improvementamt,
           t.improvementdate::date AS improvementdate,
           t.improvementtypeid::int AS improvementtypeid,
           t.otherimprovementtext::varchar AS otherimprovementtext,
           t.taxcapitalgainpropertyid::int AS taxcapitalgainpropertyid,
           t.taxcapitalgainpropertyimprovementid::int AS taxcapitalgainpropertyimprovementid,
           t.clientid::int AS clientid,
           t.taxreturnid::int AS taxreturnid,
           taxentity_usd(t.improvementamt, t.currencyid, t.taxreturnid, t.improvementdate)::numeric AS usdimprovementamt,
           NULLIF(concat_ws(' - ', (SELECT CASE WHEN x.isother THEN COALESCE(t.otherimprovementtext, x.improvementtypename) ELSE x.improvementtypename END FROM improvementtype x WHERE x.improvementtypeid = t.improvementtypeid), to_char(t.improvementdate, 'MM/DD/YYYY')), '')::varchar AS propertyimprovementfullname,
           (SELECT taxentity_address(p.propertyaddressid, false) FROM taxcapitalgainproperty p WHERE p.taxcapitalgainpropertyid = t.taxcapitalgainpropertyid)::varchar AS propertyshortaddress,
           taxentity_ratetext(t.currencyid, t.taxreturnid, t.improvementdate)::varchar AS compositeimprovementexchangeratedatetext
    FROM taxcapitalgainpropertyimprovement t
    WHERE (p_taxcapitalgainpropertyimprovementid IS NULL OR t.taxcapitalgainpropertyimprovementid = p_taxcapitalgainpropertyimprovementid)
    ORDER BY t.taxcapitalgainpropertyimprovementid
$$;

-- usp_GetTaxCapitalGainPropertyImprovement_List (get-list)
CREATE FUNCTION usp_gettaxcapitalgainpropertyimprovement_list(
    p_taxcapitalgainpropertyid int DEFAULT NULL)
RETURNS TABLE (improvementamt numeric, improvementdate date, taxcapitalgainpropertyid int, taxcapitalgainpropertyimprovementid int, compositeimprovementtypename varchar, currencycode varchar, usdimprovementamt numeric, clientid int, compositeimprovementexchangeratedatetext varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.improvementamt::numeric AS improvementamt,
           t.improvementdate::date AS improvementdate,
           t.taxcapitalgainpropertyid::int AS taxcapitalgainpropertyid,
           t.taxcapitalgainpropertyimprovementid::int AS taxcapitalgainpropertyimprovementid,
           (SELECT CASE WHEN x.isother THEN COALESCE(t.otherimprovementtext, x.improvementtypename) ELSE x.improvementtypename END FROM improvementtype x WHERE x.improvementtypeid = t.improvementtypeid)::varchar AS compositeimprovementtypename,
           j1.currencycode::varchar AS currencycode,
           taxentity_usd(t.improvementamt, t.currencyid, t.taxreturnid, t.improvementdate)::numeric AS usdimprovementamt,
           t.clientid::int AS clientid,
           taxentity_ratetext(t.currencyid, t.taxreturnid, t.improvementdate)::varchar AS compositeimprovementexchangeratedatetext
    FROM taxcapitalgainpropertyimprovement t
    LEFT JOIN currency j1 ON j1.currencyid = t.currencyid
    WHERE (p_taxcapitalgainpropertyid IS NULL OR t.taxcapitalgainpropertyid = p_taxcapitalgainpropertyid)
    ORDER BY t.taxcapitalgainpropertyimprovementid
$$;

-- usp_GetTaxCapitalGainPropertyImprovement_SimpleList (get-list)
CREATE FUNCTION usp_gettaxcapitalgainpropertyimprovement_simplelist(
    p_taxcapitalgainpropertyid int DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, propertyimprovementfullname varchar, taxcapitalgainpropertyid int, taxcapitalgainpropertyimprovementid int, taxreturnid int)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           NULLIF(concat_ws(' - ', (SELECT CASE WHEN x.isother THEN COALESCE(t.otherimprovementtext, x.improvementtypename) ELSE x.improvementtypename END FROM improvementtype x WHERE x.improvementtypeid = t.improvementtypeid), to_char(t.improvementdate, 'MM/DD/YYYY')), '')::varchar AS propertyimprovementfullname,
           t.taxcapitalgainpropertyid::int AS taxcapitalgainpropertyid,
           t.taxcapitalgainpropertyimprovementid::int AS taxcapitalgainpropertyimprovementid,
           t.taxreturnid::int AS taxreturnid
    FROM taxcapitalgainpropertyimprovement t
    WHERE (p_taxcapitalgainpropertyid IS NULL OR t.taxcapitalgainpropertyid = p_taxcapitalgainpropertyid)
      AND (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxcapitalgainpropertyimprovementid
$$;

-- usp_GetTaxCapitalGainPropertyRentalPeriod (get-entity)
CREATE FUNCTION usp_gettaxcapitalgainpropertyrentalperiod(
    p_taxcapitalgainpropertyrentalperiodid int DEFAULT NULL)
RETURNS TABLE (enddate date, startdate date, taxcapitalgainpropertyid int, taxcapitalgainpropertyrentalperiodid int, clientid int, taxreturnid int, rentalperiodfullname varchar, propertyshortaddress varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.enddate::date AS enddate,
           t.startdate::date AS startdate,
           t.taxcapitalgainpropertyid::int AS taxcapitalgainpropertyid,
           t.taxcapitalgainpropertyrentalperiodid::int AS taxcapitalgainpropertyrentalperiodid,
           t.clientid::int AS clientid,
           t.taxreturnid::int AS taxreturnid,
           NULLIF(concat_ws(' - ', to_char(t.startdate, 'MM/DD/YYYY'), to_char(t.enddate, 'MM/DD/YYYY')), '')::varchar AS rentalperiodfullname,
           (SELECT taxentity_address(p.propertyaddressid, false) FROM taxcapitalgainproperty p WHERE p.taxcapitalgainpropertyid = t.taxcapitalgainpropertyid)::varchar AS propertyshortaddress
    FROM taxcapitalgainpropertyrentalperiod t
    WHERE (p_taxcapitalgainpropertyrentalperiodid IS NULL OR t.taxcapitalgainpropertyrentalperiodid = p_taxcapitalgainpropertyrentalperiodid)
    ORDER BY t.taxcapitalgainpropertyrentalperiodid
$$;

-- usp_GetTaxCapitalGainPropertyRentalPeriod_List (get-list)
CREATE FUNCTION usp_gettaxcapitalgainpropertyrentalperiod_list(
    p_taxcapitalgainpropertyid int DEFAULT NULL)
RETURNS TABLE (taxcapitalgainpropertyid int, taxcapitalgainpropertyrentalperiodid int, clientid int, rentalperiodfullname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.taxcapitalgainpropertyid::int AS taxcapitalgainpropertyid,
           t.taxcapitalgainpropertyrentalperiodid::int AS taxcapitalgainpropertyrentalperiodid,
           t.clientid::int AS clientid,
           NULLIF(concat_ws(' - ', to_char(t.startdate, 'MM/DD/YYYY'), to_char(t.enddate, 'MM/DD/YYYY')), '')::varchar AS rentalperiodfullname
    FROM taxcapitalgainpropertyrentalperiod t
    WHERE (p_taxcapitalgainpropertyid IS NULL OR t.taxcapitalgainpropertyid = p_taxcapitalgainpropertyid)
    ORDER BY t.taxcapitalgainpropertyrentalperiodid
$$;

-- usp_GetTaxCapitalGainPropertyRentalPeriod_SimpleList (get-list)
CREATE FUNCTION usp_gettaxcapitalgainpropertyrentalperiod_simplelist(
    p_taxcapitalgainpropertyid int DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, rentalperiodfullname varchar, taxcapitalgainpropertyid int, taxcapitalgainpropertyrentalperiodid int, taxreturnid int)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           NULLIF(concat_ws(' - ', to_char(t.startdate, 'MM/DD/YYYY'), to_char(t.enddate, 'MM/DD/YYYY')), '')::varchar AS rentalperiodfullname,
           t.taxcapitalgainpropertyid::int AS taxcapitalgainpropertyid,
           t.taxcapitalgainpropertyrentalperiodid::int AS taxcapitalgainpropertyrentalperiodid,
           t.taxreturnid::int AS taxreturnid
    FROM taxcapitalgainpropertyrentalperiod t
    WHERE (p_taxcapitalgainpropertyid IS NULL OR t.taxcapitalgainpropertyid = p_taxcapitalgainpropertyid)
      AND (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxcapitalgainpropertyrentalperiodid
$$;

-- usp_GetTaxCharityContribution (get-entity)
CREATE FUNCTION usp_gettaxcharitycontribution(
    p_taxcharitycontributionid int DEFAULT NULL)
RETURNS TABLE (charityaddressid int, charityname varchar, clientid int, costamt numeric, donationdate date, notes varchar, propertyacquireddate date, taxcharitycontributionid int, taxreturnid int, charityfulladdress varchar, contributionfullname varchar, hasaddressid boolean, hasnoaddressid boolean, fairmarketvalue numeric)
LANGUAGE sql STABLE AS $$
    SELECT t.charityaddressid::int AS charityaddressid,
           t.charityname::varchar AS charityname,
           t.clientid::int AS clientid,
           t.costamt::numeric AS costamt,
           t.donationdate::date AS donationdate,
           t.notes::varchar AS notes,
           t.propertyacquireddate::date AS propertyacquireddate,
           t.taxcharitycontributionid::int AS taxcharitycontributionid,
           t.taxreturnid::int AS taxreturnid,
           taxentity_address(t.charityaddressid, true)::varchar AS charityfulladdress,
           t.charityname::varchar AS contributionfullname,
           t.charityaddressid IS NOT NULL AS hasaddressid,
           t.charityaddressid IS NULL AS hasnoaddressid,
           t.fairmarketvalue::numeric AS fairmarketvalue
    FROM taxcharitycontribution t
    WHERE (p_taxcharitycontributionid IS NULL OR t.taxcharitycontributionid = p_taxcharitycontributionid)
    ORDER BY t.taxcharitycontributionid
$$;

-- usp_GetTaxCharityContribution_CodeGen (get-list)
CREATE FUNCTION usp_gettaxcharitycontribution_codegen(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (charity_isus boolean, charitycchtaxcountrycode varchar, charitycounty varchar, charityname varchar, charitypostcode varchar, charitystreetaddress varchar, charitytown varchar, charityusstatecode varchar, costamt numeric, donationdateustext varchar, fairmarketvalue numeric, isfairmarketvalue5000orless boolean, isfairmarketvaluegreatthan5000 boolean, notes varchar, propertyacquireddateustext varchar, taxreturnid int, pageno varchar)
LANGUAGE sql STABLE AS $$
    SELECT COALESCE((SELECT c.isus FROM address a JOIN country c ON c.countryid = a.countryid WHERE a.addressid = t.charityaddressid), false) AS charity_isus,
           (SELECT c.cchtaxcountrycode FROM address a JOIN country c ON c.countryid = a.countryid WHERE a.addressid = t.charityaddressid)::varchar AS charitycchtaxcountrycode,
           (SELECT a.county FROM address a WHERE a.addressid = t.charityaddressid)::varchar AS charitycounty,
           t.charityname::varchar AS charityname,
           (SELECT a.postcode FROM address a WHERE a.addressid = t.charityaddressid)::varchar AS charitypostcode,
           (SELECT concat_ws(' ', a.apartmentno, a.streetaddress) FROM address a WHERE a.addressid = t.charityaddressid)::varchar AS charitystreetaddress,
           (SELECT a.town FROM address a WHERE a.addressid = t.charityaddressid)::varchar AS charitytown,
           (SELECT s.usstatecode FROM address a JOIN usstate s ON s.usstateid = a.usstateid WHERE a.addressid = t.charityaddressid)::varchar AS charityusstatecode,
           t.costamt::numeric AS costamt,
           to_char(t.donationdate, 'MM/DD/YYYY')::varchar AS donationdateustext,
           t.fairmarketvalue::numeric AS fairmarketvalue,
           COALESCE(t.fairmarketvalue <= 5000, false) AS isfairmarketvalue5000orless,
           COALESCE(t.fairmarketvalue > 5000, false) AS isfairmarketvaluegreatthan5000,
           t.notes::varchar AS notes,
           to_char(t.propertyacquireddate, 'MM/DD/YYYY')::varchar AS propertyacquireddateustext,
           t.taxreturnid::int AS taxreturnid,
           (row_number() OVER (PARTITION BY t.taxreturnid ORDER BY t.taxcharitycontributionid))::varchar AS pageno
    FROM taxcharitycontribution t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxcharitycontributionid
$$;

-- usp_GetTaxCharityContribution_List (get-list)
CREATE FUNCTION usp_gettaxcharitycontribution_list(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (charityname varchar, charityshortaddress varchar, costamt numeric, donationdate date, fairmarketvalue numeric, propertyacquireddate date, taxcharitycontributionid int, taxreturnid int)
LANGUAGE sql STABLE AS $$
    SELECT t.charityname::varchar AS charityname,
           taxentity_address(t.charityaddressid, false)::varchar AS charityshortaddress,
           t.costamt::numeric AS costamt,
           t.donationdate::date AS donationdate,
           t.fairmarketvalue::numeric AS fairmarketvalue,
           t.propertyacquireddate::date AS propertyacquireddate,
           t.taxcharitycontributionid::int AS taxcharitycontributionid,
           t.taxreturnid::int AS taxreturnid
    FROM taxcharitycontribution t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxcharitycontributionid
$$;

-- usp_GetTaxCharityContribution_SimpleList (get-list)
CREATE FUNCTION usp_gettaxcharitycontribution_simplelist(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, taxcharitycontributionid int)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.taxcharitycontributionid::int AS taxcharitycontributionid
    FROM taxcharitycontribution t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxcharitycontributionid
$$;

-- usp_GetTaxCompany (get-entity)
CREATE FUNCTION usp_gettaxcompany(
    p_taxcompanyid int DEFAULT NULL)
RETURNS TABLE (clientid int, companyname varchar, continuetofileynanswerid int, countryid int, extensionynanswerid int, form5471filedtypeid int, ownership100percentynanswerid int, taxcompanyid int, taxreturnid int, treatasfdeynanswerid int, taxcompanyfullname varchar, completebeforeapril15ynanswerid int, hastaxcompanysocialsecurityagreement boolean, completebeforeapril15_isno boolean, continuetofile_isno boolean, form5471filedtype_isyes boolean, ownership100percent_isyes boolean, companyquestionnaireynanswerid int)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.companyname::varchar AS companyname,
           t.continuetofileynanswerid::int AS continuetofileynanswerid,
           t.countryid::int AS countryid,
           t.extensionynanswerid::int AS extensionynanswerid,
           t.form5471filedtypeid::int AS form5471filedtypeid,
           t.ownership100percentynanswerid::int AS ownership100percentynanswerid,
           t.taxcompanyid::int AS taxcompanyid,
           t.taxreturnid::int AS taxreturnid,
           t.treatasfdeynanswerid::int AS treatasfdeynanswerid,
           t.companyname::varchar AS taxcompanyfullname,
           t.completebeforeapril15ynanswerid::int AS completebeforeapril15ynanswerid,
           COALESCE(j1.hastaxcompanysocialsecurityagreement, false) AS hastaxcompanysocialsecurityagreement,
           COALESCE(t.completebeforeapril15ynanswerid = 2, false) AS completebeforeapril15_isno,
           COALESCE(t.continuetofileynanswerid = 2, false) AS continuetofile_isno,
           COALESCE(t.form5471filedtypeid = 1, false) AS form5471filedtype_isyes,
           COALESCE(t.ownership100percentynanswerid = 1, false) AS ownership100percent_isyes,
           t.companyquestionnaireynanswerid::int AS companyquestionnaireynanswerid
    FROM taxcompany t
    LEFT JOIN country j1 ON j1.countryid = t.countryid
    WHERE (p_taxcompanyid IS NULL OR t.taxcompanyid = p_taxcompanyid)
    ORDER BY t.taxcompanyid
$$;

-- usp_GetTaxCompany_List (get-list)
CREATE FUNCTION usp_gettaxcompany_list(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (companyname varchar, continuetofile_ynanswername varchar, countryname varchar, extension_ynanswername varchar, filedtypename varchar, ownership100percent_ynanswername varchar, taxcompanyid int, taxreturnid int, treatasfde_ynanswername varchar, completebeforeapril15_ynanswername varchar, questionstatusname varchar, trafficlightid int, companyquestionnaire_ynanswername varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.companyname::varchar AS companyname,
           (SELECT y.ynanswername FROM ynanswer y WHERE y.ynanswerid = t.continuetofileynanswerid)::varchar AS continuetofile_ynanswername,
           j1.countryname::varchar AS countryname,
           (SELECT y.ynanswername FROM ynanswer y WHERE y.ynanswerid = t.extensionynanswerid)::varchar AS extension_ynanswername,
           j2.filedtypename::varchar AS filedtypename,
           (SELECT y.ynanswername FROM ynanswer y WHERE y.ynanswerid = t.ownership100percentynanswerid)::varchar AS ownership100percent_ynanswername,
           t.taxcompanyid::int AS taxcompanyid,
           t.taxreturnid::int AS taxreturnid,
           (SELECT y.ynanswername FROM ynanswer y WHERE y.ynanswerid = t.treatasfdeynanswerid)::varchar AS treatasfde_ynanswername,
           (SELECT y.ynanswername FROM ynanswer y WHERE y.ynanswerid = t.completebeforeapril15ynanswerid)::varchar AS completebeforeapril15_ynanswername,
           taxentity_questionstatusname(t.companyname IS NOT NULL AND t.countryid IS NOT NULL)::varchar AS questionstatusname,
           taxentity_trafficlightid(t.companyname IS NOT NULL AND t.countryid IS NOT NULL)::int AS trafficlightid,
           (SELECT y.ynanswername FROM ynanswer y WHERE y.ynanswerid = t.companyquestionnaireynanswerid)::varchar AS companyquestionnaire_ynanswername
    FROM taxcompany t
    LEFT JOIN country j1 ON j1.countryid = t.countryid
    LEFT JOIN form5471filedtype j2 ON j2.form5471filedtypeid = t.form5471filedtypeid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxcompanyid
$$;

-- usp_GetTaxCompany_SimpleList (get-list)
CREATE FUNCTION usp_gettaxcompany_simplelist(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, taxcompanyfullname varchar, taxcompanyid int, taxreturnid int, trafficlightid int)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.companyname::varchar AS taxcompanyfullname,
           t.taxcompanyid::int AS taxcompanyid,
           t.taxreturnid::int AS taxreturnid,
           taxentity_trafficlightid(t.companyname IS NOT NULL AND t.countryid IS NOT NULL)::int AS trafficlightid
    FROM taxcompany t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxcompanyid
$$;

-- usp_GetTaxDependent (get-entity)
CREATE FUNCTION usp_gettaxdependent(
    p_taxdependentid int DEFAULT NULL)
RETURNS TABLE (birthdate date, dependentfullname varchar, taxdependentid int, taxreturnid int, contributionynanswerid int, fteynanswerid int, uscitizenynanswerid int, ischildtaxcreditqualifyingdependent boolean, dependentage int, isheadofhouseholdqualifyingdependent boolean, livedwith_ynanswername varchar, clientid int, greencardynanswerid int, firstname varchar, lastname varchar, otherrelationshiptext varchar, taxrelationshipid int, householddays int, householdynanswerid int, middlename varchar, taxreturnstatusid_isfinal boolean, taxreturnstatusid_isnotopen boolean, enddate date, startdate date, hasprevyeardata boolean, hasproformadata boolean, compositesocialsecurityno varchar, isplaceholdersocialsecurityno boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.birthdate::date AS birthdate,
           NULLIF(concat_ws(' ', t.firstname, t.middlename, t.lastname), '')::varchar AS dependentfullname,
           t.taxdependentid::int AS taxdependentid,
           t.taxreturnid::int AS taxreturnid,
           t.contributionynanswerid::int AS contributionynanswerid,
           t.fteynanswerid::int AS fteynanswerid,
           t.uscitizenynanswerid::int AS uscitizenynanswerid,
           COALESCE(t.ischildtaxcreditqualifyingdependent, false) AS ischildtaxcreditqualifyingdependent,
           extract(year FROM age(make_date((SELECT r.taxyear FROM taxreturn r WHERE r.taxreturnid = t.taxreturnid), 12, 31), t.birthdate))::int AS dependentage,
           COALESCE(t.isheadofhouseholdqualifyingdependent, false) AS isheadofhouseholdqualifyingdependent,
           (SELECT y.ynanswername FROM ynanswer y WHERE y.ynanswerid = CASE WHEN t.householddays >= 183 THEN 1 WHEN t.householddays IS NOT NULL THEN 2 END)::varchar AS livedwith_ynanswername,
           t.clientid::int AS clientid,
           t.greencardynanswerid::int AS greencardynanswerid,
           t.firstname::varchar AS firstname,
           t.lastname::varchar AS lastname,
           t.otherrelationshiptext::varchar AS otherrelationshiptext,
           t.taxrelationshipid::int AS taxrelationshipid,
           t.householddays::int AS householddays,
           t.householdynanswerid::int AS householdynanswerid,
           t.middlename::varchar AS middlename,
           COALESCE(j1.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           COALESCE(COALESCE(j1.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           t.enddate::date AS enddate,
           t.startdate::date AS startdate,
           EXISTS (SELECT 1 FROM taxdependent p JOIN taxreturn pr ON pr.taxreturnid = p.taxreturnid JOIN taxreturn cr ON cr.taxreturnid = t.taxreturnid WHERE pr.clientid = cr.clientid AND pr.taxyear = cr.taxyear - 1) AS hasprevyeardata,
           EXISTS (SELECT 1 FROM taxdependent p JOIN taxreturn pr ON pr.taxreturnid = p.taxreturnid JOIN taxreturn cr ON cr.taxreturnid = t.taxreturnid WHERE pr.clientid = cr.clientid AND pr.taxyear = cr.taxyear - 1) AS hasproformadata,
           t.compositesocialsecurityno::varchar AS compositesocialsecurityno,
           COALESCE(t.isplaceholdersocialsecurityno, false) AS isplaceholdersocialsecurityno
    FROM taxdependent t
    LEFT JOIN taxreturn j1 ON j1.taxreturnid = t.taxreturnid
    WHERE (p_taxdependentid IS NULL OR t.taxdependentid = p_taxdependentid)
    ORDER BY t.taxdependentid
$$;

-- usp_GetTaxDependent_CodeGen (get-list)
CREATE FUNCTION usp_gettaxdependent_codegen(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (socialsecurityno varchar, taxreturnid int, birthdateustext varchar, compositerelationshiptext varchar, firstname varchar, lastname varchar, middleinitial varchar, isactive boolean, isnotactive boolean)
LANGUAGE sql STABLE AS $$
    SELECT j1.socialsecurityno::varchar AS socialsecurityno,
           t.taxreturnid::int AS taxreturnid,
           to_char(t.birthdate, 'MM/DD/YYYY')::varchar AS birthdateustext,
           (SELECT CASE WHEN x.isother THEN COALESCE(t.otherrelationshiptext, x.taxrelationshipname) ELSE x.taxrelationshipname END FROM taxrelationship x WHERE x.taxrelationshipid = t.taxrelationshipid)::varchar AS compositerelationshiptext,
           t.firstname::varchar AS firstname,
           t.lastname::varchar AS lastname,
           left(t.middlename, 1)::varchar AS middleinitial,
           COALESCE(j1.isactive, false) AS isactive,
           NOT COALESCE(j1.isactive, false) AS isnotactive
    FROM taxdependent t
    LEFT JOIN client j1 ON j1.clientid = t.clientid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxdependentid
$$;

-- usp_GetTaxDependent_List (get-list)
CREATE FUNCTION usp_gettaxdependent_list(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (birthdate date, clientid int, compositerelationshiptext varchar, contribution_ynanswername varchar, dependentage int, firstname varchar, fte_ynanswername varchar, greencard_ynanswername varchar, household_ynanswername varchar, householddays int, ischildtaxcreditqualifyingdependent boolean, isheadofhouseholdqualifyingdependent boolean, lastname varchar, livedwith_ynanswername varchar, middlename varchar, socialsecurityno varchar, taxdependentid int, taxreturnid int, uscitizen_ynanswername varchar, questionstatusname varchar, enddate date, startdate date, trafficlightid int)
LANGUAGE sql STABLE AS $$
    SELECT t.birthdate::date AS birthdate,
           t.clientid::int AS clientid,
           (SELECT CASE WHEN x.isother THEN COALESCE(t.otherrelationshiptext, x.taxrelationshipname) ELSE x.taxrelationshipname END FROM taxrelationship x WHERE x.taxrelationshipid = t.taxrelationshipid)::varchar AS compositerelationshiptext,
           (SELECT y.ynanswername FROM ynanswer y WHERE y.ynanswerid = t.contributionynanswerid)::varchar AS contribution_ynanswername,
           extract(year FROM age(make_date((SELECT r.taxyear FROM taxreturn r WHERE r.taxreturnid = t.taxreturnid), 12, 31), t.birthdate))::int AS dependentage,
           t.firstname::varchar AS firstname,
           (SELECT y.ynanswername FROM ynanswer y WHERE y.ynanswerid = t.fteynanswerid)::varchar AS fte_ynanswername,
           (SELECT y.ynanswername FROM ynanswer y WHERE y.ynanswerid = t.greencardynanswerid)::varchar AS greencard_ynanswername,
           (SELECT y.ynanswername FROM ynanswer y WHERE y.ynanswerid = t.householdynanswerid)::varchar AS household_ynanswername,
           t.householddays::int AS householddays,
           COALESCE(t.ischildtaxcreditqualifyingdependent, false) AS ischildtaxcreditqualifyingdependent,
           COALESCE(t.isheadofhouseholdqualifyingdependent, false) AS isheadofhouseholdqualifyingdependent,
           t.lastname::varchar AS lastname,
           (SELECT y.ynanswername FROM ynanswer y WHERE y.ynanswerid = CASE WHEN t.householddays >= 183 THEN 1 WHEN t.householddays IS NOT NULL THEN 2 END)::varchar AS livedwith_ynanswername,
           t.middlename::varchar AS middlename,
           j1.socialsecurityno::varchar AS socialsecurityno,
           t.taxdependentid::int AS taxdependentid,
           t.taxreturnid::int AS taxreturnid,
           (SELECT y.ynanswername FROM ynanswer y WHERE y.ynanswerid = t.uscitizenynanswerid)::varchar AS uscitizen_ynanswername,
           taxentity_questionstatusname(t.firstname IS NOT NULL AND t.taxrelationshipid IS NOT NULL AND t.birthdate IS NOT NULL)::varchar AS questionstatusname,
           t.enddate::date AS enddate,
           t.startdate::date AS startdate,
           taxentity_trafficlightid(t.firstname IS NOT NULL AND t.taxrelationshipid IS NOT NULL AND t.birthdate IS NOT NULL)::int AS trafficlightid
    FROM taxdependent t
    LEFT JOIN client j1 ON j1.clientid = t.clientid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxdependentid
$$;

-- usp_GetTaxDependent_SimpleList (get-list)
CREATE FUNCTION usp_gettaxdependent_simplelist(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (dependentfullname varchar, taxdependentid int, taxreturnid int, clientid int, trafficlightid int)
LANGUAGE sql STABLE AS $$
    SELECT NULLIF(concat_ws(' ', t.firstname, t.middlename, t.lastname), '')::varchar AS dependentfullname,
           t.taxdependentid::int AS taxdependentid,
           t.taxreturnid::int AS taxreturnid,
           t.clientid::int AS clientid,
           taxentity_trafficlightid(t.firstname IS NOT NULL AND t.taxrelationshipid IS NOT NULL AND t.birthdate IS NOT NULL)::int AS trafficlightid
    FROM taxdependent t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxdependentid
$$;

-- usp_GetTaxDependentExpense (get-entity)
CREATE FUNCTION usp_gettaxdependentexpense(
    p_taxdependentexpenseid int DEFAULT NULL)
RETURNS TABLE (currencyid int, expenseamt numeric, taxdependentexpenseid int, taxdependentid int, taxreturnid int, taxdependentexpensefullname varchar, clientid int, taxreturnstatusid_isfinal boolean, taxreturnstatusid_isnotopen boolean, exchangerate numeric, usdexpenseamt numeric, taxdependentproviderid int, exchangeratetext varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.currencyid::int AS currencyid,
           t.expenseamt::numeric AS expenseamt,
           t.taxdependentexpenseid::int AS taxdependentexpenseid,
           t.taxdependentid::int AS taxdependentid,
           t.taxreturnid::int AS taxreturnid,
           NULLIF(concat_ws(' - ', (SELECT NULLIF(concat_ws(' ', d.firstname, d.lastname), '') FROM taxdependent d WHERE d.taxdependentid = t.taxdependentid), (SELECT p.providername FROM taxdependentprovider p WHERE p.taxdependentproviderid = t.taxdependentproviderid)), '')::varchar AS taxdependentexpensefullname,
           t.clientid::int AS clientid,
           COALESCE(j1.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           COALESCE(COALESCE(j1.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           taxentity_rate(t.currencyid, t.taxreturnid)::numeric AS exchangerate,
           taxentity_usd(t.expenseamt, t.currencyid, t.taxreturnid)::numeric AS usdexpenseamt,
           t.taxdependentproviderid::int AS taxdependentproviderid,
           taxentity_ratetext(t.currencyid, t.taxreturnid)::varchar AS exchangeratetext
    FROM taxdependentexpense t
    LEFT JOIN taxreturn j1 ON j1.taxreturnid = t.taxreturnid
    WHERE (p_taxdependentexpenseid IS NULL OR t.taxdependentexpenseid = p_taxdependentexpenseid)
    ORDER BY t.taxdependentexpenseid
$$;

-- usp_GetTaxDependentExpense_CodeGen (get-list)
CREATE FUNCTION usp_gettaxdependentexpense_codegen(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (taxdependentproviderid int, taxreturnid int, dependentfirstnameandmiddleinitial varchar, usdexpenseamt numeric)
LANGUAGE sql STABLE AS $$
    SELECT t.taxdependentproviderid::int AS taxdependentproviderid,
           t.taxreturnid::int AS taxreturnid,
           (SELECT concat_ws(' ', d.firstname, left(d.middlename, 1)) FROM taxdependent d WHERE d.taxdependentid = t.taxdependentid)::varchar AS dependentfirstnameandmiddleinitial,
           taxentity_usd(t.expenseamt, t.currencyid, t.taxreturnid)::numeric AS usdexpenseamt
    FROM taxdependentexpense t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxdependentexpenseid
$$;

-- usp_GetTaxDependentExpense_List (get-list)
CREATE FUNCTION usp_gettaxdependentexpense_list(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, currencycode varchar, expenseamt numeric, taxdependentexpenseid int, taxreturnid int, usdexpenseamt numeric, taxdependentexpensefullname varchar, exchangeratetext varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           j1.currencycode::varchar AS currencycode,
           t.expenseamt::numeric AS expenseamt,
           t.taxdependentexpenseid::int AS taxdependentexpenseid,
           t.taxreturnid::int AS taxreturnid,
           taxentity_usd(t.expenseamt, t.currencyid, t.taxreturnid)::numeric AS usdexpenseamt,
           NULLIF(concat_ws(' - ', (SELECT NULLIF(concat_ws(' ', d.firstname, d.lastname), '') FROM taxdependent d WHERE d.taxdependentid = t.taxdependentid), (SELECT p.providername FROM taxdependentprovider p WHERE p.taxdependentproviderid = t.taxdependentproviderid)), '')::varchar AS taxdependentexpensefullname,
           taxentity_ratetext(t.currencyid, t.taxreturnid)::varchar AS exchangeratetext
    FROM taxdependentexpense t
    LEFT JOIN currency j1 ON j1.currencyid = t.currencyid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxdependentexpenseid
$$;

-- usp_GetTaxDependentExpense_SimpleList (get-list)
CREATE FUNCTION usp_gettaxdependentexpense_simplelist(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, taxdependentexpensefullname varchar, taxdependentexpenseid int, taxreturnid int)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           NULLIF(concat_ws(' - ', (SELECT NULLIF(concat_ws(' ', d.firstname, d.lastname), '') FROM taxdependent d WHERE d.taxdependentid = t.taxdependentid), (SELECT p.providername FROM taxdependentprovider p WHERE p.taxdependentproviderid = t.taxdependentproviderid)), '')::varchar AS taxdependentexpensefullname,
           t.taxdependentexpenseid::int AS taxdependentexpenseid,
           t.taxreturnid::int AS taxreturnid
    FROM taxdependentexpense t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxdependentexpenseid
$$;

-- usp_GetTaxDependentProvider (get-entity)
CREATE FUNCTION usp_gettaxdependentprovider(
    p_taxdependentproviderid int DEFAULT NULL)
RETURNS TABLE (clientid int, hasaddressid boolean, hasnoaddressid boolean, hasproformadata boolean, provideraddressid int, providerfulladdress varchar, providername varchar, providerref varchar, providertypeid int, taxdependentproviderfullname varchar, taxdependentproviderid int, taxreturnid int, taxreturnstatusid_isfinal boolean, taxreturnstatusid_isnotopen boolean, tsjtypeid int, defaultcurrencyid int, inclspouse_isno boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.provideraddressid IS NOT NULL AS hasaddressid,
           t.provideraddressid IS NULL AS hasnoaddressid,
           EXISTS (SELECT 1 FROM taxdependentprovider p JOIN taxreturn pr ON pr.taxreturnid = p.taxreturnid JOIN taxreturn cr ON cr.taxreturnid = t.taxreturnid WHERE pr.clientid = cr.clientid AND pr.taxyear = cr.taxyear - 1) AS hasproformadata,
           t.provideraddressid::int AS provideraddressid,
           taxentity_address(t.provideraddressid, true)::varchar AS providerfulladdress,
           t.providername::varchar AS providername,
           t.providerref::varchar AS providerref,
           t.providertypeid::int AS providertypeid,
           t.providername::varchar AS taxdependentproviderfullname,
           t.taxdependentproviderid::int AS taxdependentproviderid,
           t.taxreturnid::int AS taxreturnid,
           COALESCE(j1.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           COALESCE(COALESCE(j1.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           t.tsjtypeid::int AS tsjtypeid,
           t.defaultcurrencyid::int AS defaultcurrencyid,
           COALESCE((SELECT r.inclspouseynanswerid = 2 FROM taxreturn r WHERE r.taxreturnid = t.taxreturnid), false) AS inclspouse_isno
    FROM taxdependentprovider t
    LEFT JOIN taxreturn j1 ON j1.taxreturnid = t.taxreturnid
    WHERE (p_taxdependentproviderid IS NULL OR t.taxdependentproviderid = p_taxdependentproviderid)
    ORDER BY t.taxdependentproviderid
$$;

-- usp_GetTaxDependentProvider_CodeGen (get-list)
CREATE FUNCTION usp_gettaxdependentprovider_codegen(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (cchtaxcountrycode varchar, isnotus boolean, isuscorporation boolean, isusindividual boolean, pageno varchar, postcode varchar, providername varchar, providerref varchar, streetaddress varchar, taxreturnid int, totalusdexpenseamt numeric, town varchar, usstatecode varchar, isactive boolean, isnotactive boolean, tsjtypeid int, taxdependentproviderid int, isus boolean)
LANGUAGE sql STABLE AS $$
    SELECT (SELECT c.cchtaxcountrycode FROM address a JOIN country c ON c.countryid = a.countryid WHERE a.addressid = t.provideraddressid)::varchar AS cchtaxcountrycode,
           COALESCE(j1.isnotus, false) AS isnotus,
           COALESCE(t.providertypeid = 1, false) AS isuscorporation,
           COALESCE(t.providertypeid = 2, false) AS isusindividual,
           (row_number() OVER (PARTITION BY t.taxreturnid ORDER BY t.taxdependentproviderid))::varchar AS pageno,
           (SELECT a.postcode FROM address a WHERE a.addressid = t.provideraddressid)::varchar AS postcode,
           t.providername::varchar AS providername,
           t.providerref::varchar AS providerref,
           (SELECT concat_ws(' ', a.apartmentno, a.streetaddress) FROM address a WHERE a.addressid = t.provideraddressid)::varchar AS streetaddress,
           t.taxreturnid::int AS taxreturnid,
           (SELECT sum(taxentity_usd(e.expenseamt, e.currencyid, e.taxreturnid)) FROM taxdependentexpense e WHERE e.taxdependentproviderid = t.taxdependentproviderid)::numeric AS totalusdexpenseamt,
           (SELECT a.town FROM address a WHERE a.addressid = t.provideraddressid)::varchar AS town,
           (SELECT s.usstatecode FROM address a JOIN usstate s ON s.usstateid = a.usstateid WHERE a.addressid = t.provideraddressid)::varchar AS usstatecode,
           COALESCE(j2.isactive, false) AS isactive,
           NOT COALESCE(j2.isactive, false) AS isnotactive,
           t.tsjtypeid::int AS tsjtypeid,
           t.taxdependentproviderid::int AS taxdependentproviderid,
           COALESCE(t.providertypeid IN (1, 2), false) AS isus
    FROM taxdependentprovider t
    LEFT JOIN providertype j1 ON j1.providertypeid = t.providertypeid
    LEFT JOIN client j2 ON j2.clientid = t.clientid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxdependentproviderid
$$;

-- usp_GetTaxDependentProvider_List (get-list)
CREATE FUNCTION usp_gettaxdependentprovider_list(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (taxdependentproviderid int, providername varchar, providerref varchar, providertypename varchar, taxreturnid int, clientid int, providershortaddress varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.taxdependentproviderid::int AS taxdependentproviderid,
           t.providername::varchar AS providername,
           t.providerref::varchar AS providerref,
           j1.providertypename::varchar AS providertypename,
           t.taxreturnid::int AS taxreturnid,
           t.clientid::int AS clientid,
           taxentity_address(t.provideraddressid, false)::varchar AS providershortaddress
    FROM taxdependentprovider t
    LEFT JOIN providertype j1 ON j1.providertypeid = t.providertypeid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxdependentproviderid
$$;

-- usp_GetTaxDependentProvider_SimpleList (get-list)
CREATE FUNCTION usp_gettaxdependentprovider_simplelist(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (taxdependentproviderfullname varchar, taxdependentproviderid int, taxreturnid int, clientid int)
LANGUAGE sql STABLE AS $$
    SELECT t.providername::varchar AS taxdependentproviderfullname,
           t.taxdependentproviderid::int AS taxdependentproviderid,
           t.taxreturnid::int AS taxreturnid,
           t.clientid::int AS clientid
    FROM taxdependentprovider t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxdependentproviderid
$$;

-- usp_GetTaxDependentProvider_TSJTypeCodeGen (get-list)
CREATE FUNCTION usp_gettaxdependentprovider_tsjtypecodegen(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (entityid int, taxreturnid int, tsjtypeid int, cchtsjtypename varchar, isactive boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.entityid::int AS entityid,
           t.taxreturnid::int AS taxreturnid,
           t.tsjtypeid::int AS tsjtypeid,
           (SELECT left(x.tsjtypename, 1) FROM tsjtype x WHERE x.tsjtypeid = t.tsjtypeid)::varchar AS cchtsjtypename,
           COALESCE(j1.isactive, false) AS isactive
    FROM taxdependentprovider t
    LEFT JOIN client j1 ON j1.clientid = t.clientid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxdependentproviderid
$$;

-- usp_GetTaxDividend (get-entity)
CREATE FUNCTION usp_gettaxdividend(
    p_taxdividendid int DEFAULT NULL)
RETURNS TABLE (clientid int, countryid int, currencyid int, dividendamt numeric, inclspouse_isno boolean, payername varchar, taxamt numeric, taxdividendid int, taxreturnid int, tsjtypeid int, versionno int, taxreturnstatusid_isfinal boolean, taxreturnstatusid_isnotopen boolean, taxdividendfullname varchar, exchangerate numeric, usddividendamt numeric, usdtaxamt numeric, prioryeardividendamtusd numeric, hasproformadata boolean, exchangeratetext varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.countryid::int AS countryid,
           t.currencyid::int AS currencyid,
           t.dividendamt::numeric AS dividendamt,
           COALESCE((SELECT r.inclspouseynanswerid = 2 FROM taxreturn r WHERE r.taxreturnid = t.taxreturnid), false) AS inclspouse_isno,
           t.payername::varchar AS payername,
           t.taxamt::numeric AS taxamt,
           t.taxdividendid::int AS taxdividendid,
           t.taxreturnid::int AS taxreturnid,
           t.tsjtypeid::int AS tsjtypeid,
           (SELECT s.versionno FROM usp_gettaxreturn_simple(t.taxreturnid) s)::int AS versionno,
           COALESCE(j1.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           COALESCE(COALESCE(j1.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           t.payername::varchar AS taxdividendfullname,
           taxentity_rate(t.currencyid, t.taxreturnid)::numeric AS exchangerate,
           taxentity_usd(t.dividendamt, t.currencyid, t.taxreturnid)::numeric AS usddividendamt,
           taxentity_usd(t.taxamt, t.currencyid, t.taxreturnid)::numeric AS usdtaxamt,
           (SELECT sum(taxentity_usd(p.dividendamt, p.currencyid, p.taxreturnid)) FROM taxdividend p JOIN taxreturn pr ON pr.taxreturnid = p.taxreturnid JOIN taxreturn cr ON cr.taxreturnid = t.taxreturnid WHERE pr.clientid = cr.clientid AND pr.taxyear = cr.taxyear - 1 AND p.payername IS NOT DISTINCT FROM t.payername AND p.tsjtypeid IS NOT DISTINCT FROM t.tsjtypeid)::numeric AS prioryeardividendamtusd,
           EXISTS (SELECT 1 FROM taxdividend p JOIN taxreturn pr ON pr.taxreturnid = p.taxreturnid JOIN taxreturn cr ON cr.taxreturnid = t.taxreturnid WHERE pr.clientid = cr.clientid AND pr.taxyear = cr.taxyear - 1) AS hasproformadata,
           taxentity_ratetext(t.currencyid, t.taxreturnid)::varchar AS exchangeratetext
    FROM taxdividend t
    LEFT JOIN taxreturn j1 ON j1.taxreturnid = t.taxreturnid
    WHERE (p_taxdividendid IS NULL OR t.taxdividendid = p_taxdividendid)
    ORDER BY t.taxdividendid
$$;

-- usp_GetTaxDividend_CodeGen (get-list)
CREATE FUNCTION usp_gettaxdividend_codegen(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (payername varchar, taxreturnid int, cchtaxcountrycode varchar, cchtsjtypename varchar, isactive boolean, usddividendamt numeric)
LANGUAGE sql STABLE AS $$
    SELECT t.payername::varchar AS payername,
           t.taxreturnid::int AS taxreturnid,
           j1.cchtaxcountrycode::varchar AS cchtaxcountrycode,
           (SELECT left(x.tsjtypename, 1) FROM tsjtype x WHERE x.tsjtypeid = t.tsjtypeid)::varchar AS cchtsjtypename,
           COALESCE(j2.isactive, false) AS isactive,
           taxentity_usd(t.dividendamt, t.currencyid, t.taxreturnid)::numeric AS usddividendamt
    FROM taxdividend t
    LEFT JOIN country j1 ON j1.countryid = t.countryid
    LEFT JOIN client j2 ON j2.clientid = t.clientid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxdividendid
$$;

-- usp_GetTaxDividend_NonUSList (get-list)
CREATE FUNCTION usp_gettaxdividend_nonuslist(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, countryname varchar, currencycode varchar, dividendamt numeric, payername varchar, taxamt numeric, taxdividendid int, taxreturnid int, tsjtypename varchar, usddividendamt numeric, usdtaxamt numeric, questionstatusname varchar, trafficlightid int, exchangeratetext varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           j1.countryname::varchar AS countryname,
           j2.currencycode::varchar AS currencycode,
           t.dividendamt::numeric AS dividendamt,
           t.payername::varchar AS payername,
           t.taxamt::numeric AS taxamt,
           t.taxdividendid::int AS taxdividendid,
           t.taxreturnid::int AS taxreturnid,
           j3.tsjtypename::varchar AS tsjtypename,
           taxentity_usd(t.dividendamt, t.currencyid, t.taxreturnid)::numeric AS usddividendamt,
           taxentity_usd(t.taxamt, t.currencyid, t.taxreturnid)::numeric AS usdtaxamt,
           taxentity_questionstatusname(t.payername IS NOT NULL AND t.dividendamt IS NOT NULL)::varchar AS questionstatusname,
           taxentity_trafficlightid(t.payername IS NOT NULL AND t.dividendamt IS NOT NULL)::int AS trafficlightid,
           taxentity_ratetext(t.currencyid, t.taxreturnid)::varchar AS exchangeratetext
    FROM taxdividend t
    LEFT JOIN country j1 ON j1.countryid = t.countryid
    LEFT JOIN currency j2 ON j2.currencyid = t.currencyid
    LEFT JOIN tsjtype j3 ON j3.tsjtypeid = t.tsjtypeid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
      AND t.currencyid IS NOT NULL
    ORDER BY t.taxdividendid
$$;

-- usp_GetTaxDividend_NonUSSimpleList (get-list)
CREATE FUNCTION usp_gettaxdividend_nonussimplelist(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, taxdividendfullname varchar, taxdividendid int, taxreturnid int, trafficlightid int)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.payername::varchar AS taxdividendfullname,
           t.taxdividendid::int AS taxdividendid,
           t.taxreturnid::int AS taxreturnid,
           taxentity_trafficlightid(t.payername IS NOT NULL AND t.dividendamt IS NOT NULL)::int AS trafficlightid
    FROM taxdividend t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
      AND t.currencyid IS NOT NULL
    ORDER BY t.taxdividendid
$$;

-- usp_GetTaxDividend_USList (get-list)
CREATE FUNCTION usp_gettaxdividend_uslist(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, dividendamt numeric, payername varchar, taxamt numeric, taxdividendid int, taxreturnid int, tsjtypename varchar, questionstatusname varchar, trafficlightid int)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.dividendamt::numeric AS dividendamt,
           t.payername::varchar AS payername,
           t.taxamt::numeric AS taxamt,
           t.taxdividendid::int AS taxdividendid,
           t.taxreturnid::int AS taxreturnid,
           j1.tsjtypename::varchar AS tsjtypename,
           taxentity_questionstatusname(t.payername IS NOT NULL AND t.dividendamt IS NOT NULL)::varchar AS questionstatusname,
           taxentity_trafficlightid(t.payername IS NOT NULL AND t.dividendamt IS NOT NULL)::int AS trafficlightid
    FROM taxdividend t
    LEFT JOIN tsjtype j1 ON j1.tsjtypeid = t.tsjtypeid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
      AND t.currencyid IS NULL
    ORDER BY t.taxdividendid
$$;

-- usp_GetTaxDividend_USSimpleList (get-list)
CREATE FUNCTION usp_gettaxdividend_ussimplelist(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, taxdividendfullname varchar, taxdividendid int, taxreturnid int, trafficlightid int)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.payername::varchar AS taxdividendfullname,
           t.taxdividendid::int AS taxdividendid,
           t.taxreturnid::int AS taxreturnid,
           taxentity_trafficlightid(t.payername IS NOT NULL AND t.dividendamt IS NOT NULL)::int AS trafficlightid
    FROM taxdividend t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
      AND t.currencyid IS NULL
    ORDER BY t.taxdividendid
$$;

-- usp_GetTaxEmployer (get-entity)
CREATE FUNCTION usp_gettaxemployer(
    p_taxemployerid int DEFAULT NULL)
RETURNS TABLE (employeraddressid int, employername varchar, employmentenddate date, employmentstartdate date, taxemployerid int, taxreturnid int, employerfulladdress varchar, clientid int, tsjtypeid int, inclspouse_isno boolean, versionno int, taxreturnstatusid_isfinal boolean, taxreturnstatusid_isnotopen boolean, hasaddressid boolean, hasnoaddressid boolean, usdincomeamt numeric, usdtaxamt numeric, workingdays int, defaultcurrencyid int, employertypeid int, otheremployertypename varchar, hasproformadata boolean, hasnoproformadata boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.employeraddressid::int AS employeraddressid,
           t.employername::varchar AS employername,
           t.employmentenddate::date AS employmentenddate,
           t.employmentstartdate::date AS employmentstartdate,
           t.taxemployerid::int AS taxemployerid,
           t.taxreturnid::int AS taxreturnid,
           taxentity_address(t.employeraddressid, true)::varchar AS employerfulladdress,
           t.clientid::int AS clientid,
           t.tsjtypeid::int AS tsjtypeid,
           COALESCE((SELECT r.inclspouseynanswerid = 2 FROM taxreturn r WHERE r.taxreturnid = t.taxreturnid), false) AS inclspouse_isno,
           (SELECT s.versionno FROM usp_gettaxreturn_simple(t.taxreturnid) s)::int AS versionno,
           COALESCE(j1.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           COALESCE(COALESCE(j1.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           t.employeraddressid IS NOT NULL AS hasaddressid,
           t.employeraddressid IS NULL AS hasnoaddressid,
           (SELECT sum(taxentity_usd(e.incomeamt, e.currencyid, e.taxreturnid)) FROM taxemployment e WHERE e.taxemployerid = t.taxemployerid)::numeric AS usdincomeamt,
           (SELECT sum(taxentity_usd(e.taxamt, e.currencyid, e.taxreturnid)) FROM taxemployment e WHERE e.taxemployerid = t.taxemployerid)::numeric AS usdtaxamt,
           (SELECT count(*) FROM generate_series(GREATEST(t.employmentstartdate, make_date((SELECT r.taxyear FROM taxreturn r WHERE r.taxreturnid = t.taxreturnid), 1, 1)), LEAST(COALESCE(t.employmentenddate, make_date((SELECT r.taxyear FROM taxreturn r WHERE r.taxreturnid = t.taxreturnid), 12, 31)), make_date((SELECT r.taxyear FROM taxreturn r WHERE r.taxreturnid = t.taxreturnid), 12, 31)), interval '1 day') d WHERE extract(isodow FROM d) < 6)::int AS workingdays,
           t.defaultcurrencyid::int AS defaultcurrencyid,
           t.employertypeid::int AS employertypeid,
           t.otheremployertypename::varchar AS otheremployertypename,
           EXISTS (SELECT 1 FROM taxemployer p JOIN taxreturn pr ON pr.taxreturnid = p.taxreturnid JOIN taxreturn cr ON cr.taxreturnid = t.taxreturnid WHERE pr.clientid = cr.clientid AND pr.taxyear = cr.taxyear - 1) AS hasproformadata,
           NOT EXISTS (SELECT 1 FROM taxemployer p JOIN taxreturn pr ON pr.taxreturnid = p.taxreturnid JOIN taxreturn cr ON cr.taxreturnid = t.taxreturnid WHERE pr.clientid = cr.clientid AND pr.taxyear = cr.taxyear - 1) AS hasnoproformadata
    FROM taxemployer t
    LEFT JOIN taxreturn j1 ON j1.taxreturnid = t.taxreturnid
    WHERE (p_taxemployerid IS NULL OR t.taxemployerid = p_taxemployerid)
    ORDER BY t.taxemployerid
$$;

-- usp_GetTaxEmployer_CodeGen (get-list)
CREATE FUNCTION usp_gettaxemployer_codegen(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (employername varchar, taxreturnid int, town varchar, usdincomeamt numeric, workingdays int, streetaddress varchar, cchtaxcountrycode varchar, postcode varchar, usstatecode varchar, isus boolean, hasworkingdays boolean, totalbonus_usdincomeamt numeric, totalemployerhousingvalue_usdincomeamt numeric, totalendofservicebenefit_usdincomeamt numeric, totalgrossincomeorbasesalary_usdincomeamt numeric, totalhomeleaveflight_usdincomeamt numeric, totalhousingallowance_usdincomeamt numeric, totalmisc_usdincomeamt numeric, hasotherallowancesandreimbursements boolean, hasendofservicebenefit boolean, cchtsjtypename varchar, totaltravelallowance_usdincomeamt numeric, hasendofservicebenefitorstockoption boolean, hasstockoption boolean, totalstockoption_usdincomeamt numeric, isactive boolean, isnotactive boolean, taxemployerid int)
LANGUAGE sql STABLE AS $$
    SELECT t.employername::varchar AS employername,
           t.taxreturnid::int AS taxreturnid,
           (SELECT a.town FROM address a WHERE a.addressid = t.employeraddressid)::varchar AS town,
           (SELECT sum(taxentity_usd(e.incomeamt, e.currencyid, e.taxreturnid)) FROM taxemployment e WHERE e.taxemployerid = t.taxemployerid)::numeric AS usdincomeamt,
           (SELECT count(*) FROM generate_series(GREATEST(t.employmentstartdate, make_date((SELECT r.taxyear FROM taxreturn r WHERE r.taxreturnid = t.taxreturnid), 1, 1)), LEAST(COALESCE(t.employmentenddate, make_date((SELECT r.taxyear FROM taxreturn r WHERE r.taxreturnid = t.taxreturnid), 12, 31)), make_date((SELECT r.taxyear FROM taxreturn r WHERE r.taxreturnid = t.taxreturnid), 12, 31)), interval '1 day') d WHERE extract(isodow FROM d) < 6)::int AS workingdays,
           (SELECT concat_ws(' ', a.apartmentno, a.streetaddress) FROM address a WHERE a.addressid = t.employeraddressid)::varchar AS streetaddress,
           (SELECT c.cchtaxcountrycode FROM address a JOIN country c ON c.countryid = a.countryid WHERE a.addressid = t.employeraddressid)::varchar AS cchtaxcountrycode,
           (SELECT a.postcode FROM address a WHERE a.addressid = t.employeraddressid)::varchar AS postcode,
           (SELECT s.usstatecode FROM address a JOIN usstate s ON s.usstateid = a.usstateid WHERE a.addressid = t.employeraddressid)::varchar AS usstatecode,
           COALESCE((SELECT c.isus FROM address a JOIN country c ON c.countryid = a.countryid WHERE a.addressid = t.employeraddressid), false) AS isus,
           t.employmentstartdate IS NOT NULL AS hasworkingdays,
           (SELECT sum(taxentity_usd(e.incomeamt, e.currencyid, e.taxreturnid)) FROM taxemployment e JOIN incometype x ON x.incometypeid = e.incometypeid WHERE e.taxemployerid = t.taxemployerid AND lower(regexp_replace(x.incometypename, '[^A-Za-z]', '', 'g')) = 'bonus')::numeric AS totalbonus_usdincomeamt,
           (SELECT sum(taxentity_usd(e.incomeamt, e.currencyid, e.taxreturnid)) FROM taxemployment e JOIN incometype x ON x.incometypeid = e.incometypeid WHERE e.taxemployerid = t.taxemployerid AND lower(regexp_replace(x.incometypename, '[^A-Za-z]', '', 'g')) = 'employerhousingvalue')::numeric AS totalemployerhousingvalue_usdincomeamt,
           (SELECT sum(taxentity_usd(e.incomeamt, e.currencyid, e.taxreturnid)) FROM taxemployment e JOIN incometype x ON x.incometypeid = e.incometypeid WHERE e.taxemployerid = t.taxemployerid AND lower(regexp_replace(x.incometypename, '[^A-Za-z]', '', 'g')) = 'endofservicebenefit')::numeric AS totalendofservicebenefit_usdincomeamt,
           (SELECT sum(taxentity_usd(e.incomeamt, e.currencyid, e.taxreturnid)) FROM taxemployment e WHERE e.taxemployerid = t.taxemployerid AND e.incometypeid IN (1, 15))::numeric AS totalgrossincomeorbasesalary_usdincomeamt,
           (SELECT sum(taxentity_usd(e.incomeamt, e.currencyid, e.taxreturnid)) FROM taxemployment e JOIN incometype x ON x.incometypeid = e.incometypeid WHERE e.taxemployerid = t.taxemployerid AND lower(regexp_replace(x.incometypename, '[^A-Za-z]', '', 'g')) = 'homeleaveflight')::numeric AS totalhomeleaveflight_usdincomeamt,
           (SELECT sum(taxentity_usd(e.incomeamt, e.currencyid, e.taxreturnid)) FROM taxemployment e JOIN incometype x ON x.incometypeid = e.incometypeid WHERE e.taxemployerid = t.taxemployerid AND lower(regexp_replace(x.incometypename, '[^A-Za-z]', '', 'g')) = 'housingallowance')::numeric AS totalhousingallowance_usdincomeamt,
           (SELECT sum(taxentity_usd(e.incomeamt, e.currencyid, e.taxreturnid)) FROM taxemployment e JOIN incometype x ON x.incometypeid = e.incometypeid WHERE e.taxemployerid = t.taxemployerid AND lower(regexp_replace(x.incometypename, '[^A-Za-z]', '', 'g')) = 'misc')::numeric AS totalmisc_usdincomeamt,
           (EXISTS (SELECT 1 FROM taxemployment e JOIN incometype x ON x.incometypeid = e.incometypeid WHERE e.taxemployerid = t.taxemployerid AND lower(regexp_replace(x.incometypename, '[^A-Za-z]', '', 'g')) IN ('misc', 'other', 'homeleaveflight', 'housingallowance', 'travelallownance', 'unsocialhoursallowance'))) AS hasotherallowancesandreimbursements,
           EXISTS (SELECT 1 FROM taxemployment e JOIN incometype x ON x.incometypeid = e.incometypeid WHERE e.taxemployerid = t.taxemployerid AND lower(regexp_replace(x.incometypename, '[^A-Za-z]', '', 'g')) IN ('endofservicebenefit')) AS hasendofservicebenefit,
           (SELECT left(x.tsjtypename, 1) FROM tsjtype x WHERE x.tsjtypeid = t.tsjtypeid)::varchar AS cchtsjtypename,
           (SELECT sum(taxentity_usd(e.incomeamt, e.currencyid, e.taxreturnid)) FROM taxemployment e JOIN incometype x ON x.incometypeid = e.incometypeid WHERE e.taxemployerid = t.taxemployerid AND lower(regexp_replace(x.incometypename, '[^A-Za-z]', '', 'g')) = 'travelallownance')::numeric AS totaltravelallowance_usdincomeamt,
           (EXISTS (SELECT 1 FROM taxemployment e JOIN incometype x ON x.incometypeid = e.incometypeid WHERE e.taxemployerid = t.taxemployerid AND lower(regexp_replace(x.incometypename, '[^A-Za-z]', '', 'g')) IN ('endofservicebenefit')) OR (EXISTS (SELECT 1 FROM taxemployment e JOIN incometype x ON x.incometypeid = e.incometypeid WHERE e.taxemployerid = t.taxemployerid AND lower(regexp_replace(x.incometypename, '[^A-Za-z]', '', 'g')) IN ('stockoption')) OR EXISTS (SELECT 1 FROM taxemploymentstockoption o WHERE o.taxemployerid = t.taxemployerid))) AS hasendofservicebenefitorstockoption,
           (EXISTS (SELECT 1 FROM taxemployment e JOIN incometype x ON x.incometypeid = e.incometypeid WHERE e.taxemployerid = t.taxemployerid AND lower(regexp_replace(x.incometypename, '[^A-Za-z]', '', 'g')) IN ('stockoption')) OR EXISTS (SELECT 1 FROM taxemploymentstockoption o WHERE o.taxemployerid = t.taxemployerid)) AS hasstockoption,
           (SELECT sum(taxentity_usd(e.incomeamt, e.currencyid, e.taxreturnid)) FROM taxemployment e JOIN incometype x ON x.incometypeid = e.incometypeid WHERE e.taxemployerid = t.taxemployerid AND lower(regexp_replace(x.incometypename, '[^A-Za-z]', '', 'g')) = 'stockoption')::numeric AS totalstockoption_usdincomeamt,
           COALESCE(j1.isactive, false) AS isactive,
           NOT COALESCE(j1.isactive, false) AS isnotactive,
           t.taxemployerid::int AS taxemployerid
    FROM taxemployer t
    LEFT JOIN client j1 ON j1.clientid = t.clientid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxemployerid
$$;

-- usp_GetTaxEmployer_List (get-list)
CREATE FUNCTION usp_gettaxemployer_list(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (employername varchar, employershortaddress varchar, employmentenddate date, employmentstartdate date, taxemployerid int, taxreturnid int, tsjtypename varchar, usdincomeamt numeric, usdtaxamt numeric, workingdays int, defaultcurrencycode varchar, compositeemployertypename varchar, questionstatusname varchar, trafficlightid int)
LANGUAGE sql STABLE AS $$
    SELECT t.employername::varchar AS employername,
           taxentity_address(t.employeraddressid, false)::varchar AS employershortaddress,
           t.employmentenddate::date AS employmentenddate,
           t.employmentstartdate::date AS employmentstartdate,
           t.taxemployerid::int AS taxemployerid,
           t.taxreturnid::int AS taxreturnid,
           j1.tsjtypename::varchar AS tsjtypename,
           (SELECT sum(taxentity_usd(e.incomeamt, e.currencyid, e.taxreturnid)) FROM taxemployment e WHERE e.taxemployerid = t.taxemployerid)::numeric AS usdincomeamt,
           (SELECT sum(taxentity_usd(e.taxamt, e.currencyid, e.taxreturnid)) FROM taxemployment e WHERE e.taxemployerid = t.taxemployerid)::numeric AS usdtaxamt,
           (SELECT count(*) FROM generate_series(GREATEST(t.employmentstartdate, make_date((SELECT r.taxyear FROM taxreturn r WHERE r.taxreturnid = t.taxreturnid), 1, 1)), LEAST(COALESCE(t.employmentenddate, make_date((SELECT r.taxyear FROM taxreturn r WHERE r.taxreturnid = t.taxreturnid), 12, 31)), make_date((SELECT r.taxyear FROM taxreturn r WHERE r.taxreturnid = t.taxreturnid), 12, 31)), interval '1 day') d WHERE extract(isodow FROM d) < 6)::int AS workingdays,
           (SELECT c.currencycode FROM currency c WHERE c.currencyid = t.defaultcurrencyid)::varchar AS defaultcurrencycode,
           (SELECT CASE WHEN x.isother THEN COALESCE(t.otheremployertypename, x.employertypename) ELSE x.employertypename END FROM employertype x WHERE x.employertypeid = t.employertypeid)::varchar AS compositeemployertypename,
           taxentity_questionstatusname(t.employername IS NOT NULL AND EXISTS (SELECT 1 FROM taxemployment e WHERE e.taxemployerid = t.taxemployerid))::varchar AS questionstatusname,
           taxentity_trafficlightid(t.employername IS NOT NULL AND EXISTS (SELECT 1 FROM taxemployment e WHERE e.taxemployerid = t.taxemployerid))::int AS trafficlightid
    FROM taxemployer t
    LEFT JOIN tsjtype j1 ON j1.tsjtypeid = t.tsjtypeid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxemployerid
$$;

-- usp_GetTaxEmployer_SimpleList (get-list)
CREATE FUNCTION usp_gettaxemployer_simplelist(
    p_taxemployerid int DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, employername varchar, taxemployerid int, taxreturnid int, employerfullname varchar, defaultcurrencyid int, trafficlightid int)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.employername::varchar AS employername,
           t.taxemployerid::int AS taxemployerid,
           t.taxreturnid::int AS taxreturnid,
           t.employername::varchar AS employerfullname,
           t.defaultcurrencyid::int AS defaultcurrencyid,
           taxentity_trafficlightid(t.employername IS NOT NULL AND EXISTS (SELECT 1 FROM taxemployment e WHERE e.taxemployerid = t.taxemployerid))::int AS trafficlightid
    FROM taxemployer t
    WHERE (p_taxemployerid IS NULL OR t.taxemployerid = p_taxemployerid)
      AND (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxemployerid
$$;

-- usp_GetTaxEmployment (get-entity)
CREATE FUNCTION usp_gettaxemployment(
    p_taxemploymentid int DEFAULT NULL)
RETURNS TABLE (incomeamt numeric, taxamt numeric, taxperiodid int, taxreturnid int, taxemploymentid int, clientid int, taxperiodname varchar, taxemployerid int, incometypeid int, isother boolean, taxreturntypeid int, otherincometypename varchar, taxreturnstatusid_isfinal boolean, taxreturnstatusid_isnotopen boolean, exchangerate numeric, usdincomeamt numeric, usdtaxamt numeric, currencyid int, exchangeratetext varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.incomeamt::numeric AS incomeamt,
           t.taxamt::numeric AS taxamt,
           t.taxperiodid::int AS taxperiodid,
           t.taxreturnid::int AS taxreturnid,
           t.taxemploymentid::int AS taxemploymentid,
           t.clientid::int AS clientid,
           j1.taxperiodname::varchar AS taxperiodname,
           t.taxemployerid::int AS taxemployerid,
           t.incometypeid::int AS incometypeid,
           COALESCE(t.isother, false) AS isother,
           t.taxreturntypeid::int AS taxreturntypeid,
           t.otherincometypename::varchar AS otherincometypename,
           COALESCE(j2.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           COALESCE(COALESCE(j2.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           taxentity_rate(t.currencyid, t.taxreturnid)::numeric AS exchangerate,
           taxentity_usd(t.incomeamt, t.currencyid, t.taxreturnid)::numeric AS usdincomeamt,
           taxentity_usd(t.taxamt, t.currencyid, t.taxreturnid)::numeric AS usdtaxamt,
           t.currencyid::int AS currencyid,
           taxentity_ratetext(t.currencyid, t.taxreturnid)::varchar AS exchangeratetext
    FROM taxemployment t
    LEFT JOIN taxperiod j1 ON j1.taxperiodid = t.taxperiodid
    LEFT JOIN taxreturn j2 ON j2.taxreturnid = t.taxreturnid
    WHERE (p_taxemploymentid IS NULL OR t.taxemploymentid = p_taxemploymentid)
    ORDER BY t.taxemploymentid
$$;

-- usp_GetTaxEmployment_CodeGen (get-list)
CREATE FUNCTION usp_gettaxemployment_codegen(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int, compositeincometypename varchar, totalusdincomeamt numeric, taxemployerid int)
LANGUAGE sql STABLE AS $$
    SELECT t.taxreturnid::int AS taxreturnid,
           (SELECT CASE WHEN x.isother THEN COALESCE(t.otherincometypename, x.incometypename) ELSE x.incometypename END FROM incometype x WHERE x.incometypeid = t.incometypeid)::varchar AS compositeincometypename,
           (SELECT sum(taxentity_usd(e.incomeamt, e.currencyid, e.taxreturnid)) FROM taxemployment e WHERE e.taxemployerid = t.taxemployerid AND e.incometypeid IS NOT DISTINCT FROM t.incometypeid)::numeric AS totalusdincomeamt,
           t.taxemployerid::int AS taxemployerid
    FROM taxemployment t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxemploymentid
$$;

-- usp_GetTaxEmployment_List (get-list)
CREATE FUNCTION usp_gettaxemployment_list(
    p_taxemployerid int DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, incomeamt numeric, taxamt numeric, taxemploymentid int, usdincomeamt numeric, usdtaxamt numeric, taxemployerid int, taxreturnid int, currencycode varchar, taxperiodname varchar, compositeincometypename varchar, questionstatusname varchar, trafficlightid int, exchangeratetext varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.incomeamt::numeric AS incomeamt,
           t.taxamt::numeric AS taxamt,
           t.taxemploymentid::int AS taxemploymentid,
           taxentity_usd(t.incomeamt, t.currencyid, t.taxreturnid)::numeric AS usdincomeamt,
           taxentity_usd(t.taxamt, t.currencyid, t.taxreturnid)::numeric AS usdtaxamt,
           t.taxemployerid::int AS taxemployerid,
           t.taxreturnid::int AS taxreturnid,
           j1.currencycode::varchar AS currencycode,
           j2.taxperiodname::varchar AS taxperiodname,
           (SELECT CASE WHEN x.isother THEN COALESCE(t.otherincometypename, x.incometypename) ELSE x.incometypename END FROM incometype x WHERE x.incometypeid = t.incometypeid)::varchar AS compositeincometypename,
           taxentity_questionstatusname(t.incometypeid IS NOT NULL AND t.incomeamt IS NOT NULL)::varchar AS questionstatusname,
           taxentity_trafficlightid(t.incometypeid IS NOT NULL AND t.incomeamt IS NOT NULL)::int AS trafficlightid,
           taxentity_ratetext(t.currencyid, t.taxreturnid)::varchar AS exchangeratetext
    FROM taxemployment t
    LEFT JOIN currency j1 ON j1.currencyid = t.currencyid
    LEFT JOIN taxperiod j2 ON j2.taxperiodid = t.taxperiodid
    WHERE (p_taxemployerid IS NULL OR t.taxemployerid = p_taxemployerid)
      AND (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxemploymentid
$$;

-- usp_GetTaxEmployment_SimpleList (get-list)
CREATE FUNCTION usp_gettaxemployment_simplelist(
    p_taxreturnid int DEFAULT NULL,
    p_taxemployerid int DEFAULT NULL)
RETURNS TABLE (clientid int, taxemploymentid int, taxreturnid int, taxemploymentfullname varchar, taxemployerid int, trafficlightid int)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.taxemploymentid::int AS taxemploymentid,
           t.taxreturnid::int AS taxreturnid,
           NULLIF(concat_ws(' - ', (SELECT CASE WHEN x.isother THEN COALESCE(t.otherincometypename, x.incometypename) ELSE x.incometypename END FROM incometype x WHERE x.incometypeid = t.incometypeid), (SELECT x.taxperiodname FROM taxperiod x WHERE x.taxperiodid = t.taxperiodid)), '')::varchar AS taxemploymentfullname,
           t.taxemployerid::int AS taxemployerid,
           taxentity_trafficlightid(t.incometypeid IS NOT NULL AND t.incomeamt IS NOT NULL)::int AS trafficlightid
    FROM taxemployment t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
      AND (p_taxemployerid IS NULL OR t.taxemployerid = p_taxemployerid)
    ORDER BY t.taxemploymentid
$$;

-- usp_GetTaxEmploymentStockOption (get-entity)
CREATE FUNCTION usp_gettaxemploymentstockoption(
    p_taxemploymentstockoptionid int DEFAULT NULL)
RETURNS TABLE (clientid int, compensationtypeid int, currencyid int, employername varchar, exercisedate date, exerciseprice numeric, grantdate date, grantprice numeric, othercompensationtypename varchar, taxemployerid int, taxemploymentstockoptionid int, taxreturnid int, taxreturnstatusid_isfinal boolean, taxreturnstatusid_isnotopen boolean, taxemploymentstockoptionfullname varchar, isother boolean, noofshares numeric, vestdate date, isnotrestrictedstockunits boolean, usdexerciseprice numeric, usdgrantprice numeric, compositeexerciseexchangeratedatetext varchar, compositegrantexchangeratedatetext varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.compensationtypeid::int AS compensationtypeid,
           t.currencyid::int AS currencyid,
           t.employername::varchar AS employername,
           t.exercisedate::date AS exercisedate,
           t.exerciseprice::numeric AS exerciseprice,
           t.grantdate::date AS grantdate,
           t.grantprice::numeric AS grantprice,
           t.othercompensationtypename::varchar AS othercompensationtypename,
           t.taxemployerid::int AS taxemployerid,
           t.taxemploymentstockoptionid::int AS taxemploymentstockoptionid,
           t.taxreturnid::int AS taxreturnid,
           COALESCE(j1.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           COALESCE(COALESCE(j1.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           NULLIF(concat_ws(' - ', (SELECT CASE WHEN x.isother THEN COALESCE(t.othercompensationtypename, x.compensationtypename) ELSE x.compensationtypename END FROM compensationtype x WHERE x.compensationtypeid = t.compensationtypeid), COALESCE(t.employername, (SELECT e.employername FROM taxemployer e WHERE e.taxemployerid = t.taxemployerid)), to_char(t.grantdate, 'MM/DD/YYYY')), '')::varchar AS taxemploymentstockoptionfullname,
           COALESCE(t.isother, false) AS isother,
           t.noofshares::numeric AS noofshares,
           t.vestdate::date AS vestdate,
           COALESCE(t.isnotrestrictedstockunits, false) AS isnotrestrictedstockunits,
           taxentity_usd(t.exerciseprice, t.currencyid, t.taxreturnid, t.exercisedate)::numeric AS usdexerciseprice,
           taxentity_usd(t.grantprice, t.currencyid, t.taxreturnid, t.grantdate)::numeric AS usdgrantprice,
           taxentity_ratetext(t.currencyid, t.taxreturnid, t.exercisedate)::varchar AS compositeexerciseexchangeratedatetext,
           taxentity_ratetext(t.currencyid, t.taxreturnid, t.grantdate)::varchar AS compositegrantexchangeratedatetext
    FROM taxemploymentstockoption t
    LEFT JOIN taxreturn j1 ON j1.taxreturnid = t.taxreturnid
    WHERE (p_taxemploymentstockoptionid IS NULL OR t.taxemploymentstockoptionid = p_taxemploymentstockoptionid)
    ORDER BY t.taxemploymentstockoptionid
$$;

-- usp_GetTaxEmploymentStockOption_NonUSList (get-list)
CREATE FUNCTION usp_gettaxemploymentstockoption_nonuslist(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, compositecompensationtypename varchar, compositeemployername varchar, currencycode varchar, exercisedate date, exerciseprice numeric, grantdate date, grantprice numeric, taxemploymentstockoptionid int, taxreturnid int, usdexerciseprice numeric, usdgrantprice numeric, noofshares numeric, vestdate date, compositeexerciseexchangeratedatetext varchar, compositegrantexchangeratedatetext varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           (SELECT CASE WHEN x.isother THEN COALESCE(t.othercompensationtypename, x.compensationtypename) ELSE x.compensationtypename END FROM compensationtype x WHERE x.compensationtypeid = t.compensationtypeid)::varchar AS compositecompensationtypename,
           COALESCE(t.employername, (SELECT e.employername FROM taxemployer e WHERE e.taxemployerid = t.taxemployerid))::varchar AS compositeemployername,
           j1.currencycode::varchar AS currencycode,
           t.exercisedate::date AS exercisedate,
           t.exerciseprice::numeric AS exerciseprice,
           t.grantdate::date AS grantdate,
           t.grantprice::numeric AS grantprice,
           t.taxemploymentstockoptionid::int AS taxemploymentstockoptionid,
           t.taxreturnid::int AS taxreturnid,
           taxentity_usd(t.exerciseprice, t.currencyid, t.taxreturnid, t.exercisedate)::numeric AS usdexerciseprice,
           taxentity_usd(t.grantprice, t.currencyid, t.taxreturnid, t.grantdate)::numeric AS usdgrantprice,
           t.noofshares::numeric AS noofshares,
           t.vestdate::date AS vestdate,
           taxentity_ratetext(t.currencyid, t.taxreturnid, t.exercisedate)::varchar AS compositeexerciseexchangeratedatetext,
           taxentity_ratetext(t.currencyid, t.taxreturnid, t.grantdate)::varchar AS compositegrantexchangeratedatetext
    FROM taxemploymentstockoption t
    LEFT JOIN currency j1 ON j1.currencyid = t.currencyid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
      AND t.taxemployerid IS NOT NULL
    ORDER BY t.taxemploymentstockoptionid
$$;

-- usp_GetTaxEmploymentStockOption_NonUSSimpleList (get-list)
CREATE FUNCTION usp_gettaxemploymentstockoption_nonussimplelist(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, taxemploymentstockoptionfullname varchar, taxemploymentstockoptionid int, taxreturnid int)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           NULLIF(concat_ws(' - ', (SELECT CASE WHEN x.isother THEN COALESCE(t.othercompensationtypename, x.compensationtypename) ELSE x.compensationtypename END FROM compensationtype x WHERE x.compensationtypeid = t.compensationtypeid), COALESCE(t.employername, (SELECT e.employername FROM taxemployer e WHERE e.taxemployerid = t.taxemployerid)), to_char(t.grantdate, 'MM/DD/YYYY')), '')::varchar AS taxemploymentstockoptionfullname,
           t.taxemploymentstockoptionid::int AS taxemploymentstockoptionid,
           t.taxreturnid::int AS taxreturnid
    FROM taxemploymentstockoption t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
      AND t.taxemployerid IS NOT NULL
    ORDER BY t.taxemploymentstockoptionid
$$;

-- usp_GetTaxEmploymentStockOption_USList (get-list)
CREATE FUNCTION usp_gettaxemploymentstockoption_uslist(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, compositecompensationtypename varchar, compositeemployername varchar, exercisedate date, exerciseprice numeric, grantdate date, grantprice numeric, taxemploymentstockoptionid int, taxreturnid int, currencycode varchar, noofshares numeric, vestdate date)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           (SELECT CASE WHEN x.isother THEN COALESCE(t.othercompensationtypename, x.compensationtypename) ELSE x.compensationtypename END FROM compensationtype x WHERE x.compensationtypeid = t.compensationtypeid)::varchar AS compositecompensationtypename,
           COALESCE(t.employername, (SELECT e.employername FROM taxemployer e WHERE e.taxemployerid = t.taxemployerid))::varchar AS compositeemployername,
           t.exercisedate::date AS exercisedate,
           t.exerciseprice::numeric AS exerciseprice,
           t.grantdate::date AS grantdate,
           t.grantprice::numeric AS grantprice,
           t.taxemploymentstockoptionid::int AS taxemploymentstockoptionid,
           t.taxreturnid::int AS taxreturnid,
           j1.currencycode::varchar AS currencycode,
           t.noofshares::numeric AS noofshares,
           t.vestdate::date AS vestdate
    FROM taxemploymentstockoption t
    LEFT JOIN currency j1 ON j1.currencyid = t.currencyid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
      AND t.taxemployerid IS NULL
    ORDER BY t.taxemploymentstockoptionid
$$;

-- usp_GetTaxEmploymentStockOption_USSimpleList (get-list)
CREATE FUNCTION usp_gettaxemploymentstockoption_ussimplelist(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, taxemploymentstockoptionfullname varchar, taxemploymentstockoptionid int, taxreturnid int)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           NULLIF(concat_ws(' - ', (SELECT CASE WHEN x.isother THEN COALESCE(t.othercompensationtypename, x.compensationtypename) ELSE x.compensationtypename END FROM compensationtype x WHERE x.compensationtypeid = t.compensationtypeid), COALESCE(t.employername, (SELECT e.employername FROM taxemployer e WHERE e.taxemployerid = t.taxemployerid)), to_char(t.grantdate, 'MM/DD/YYYY')), '')::varchar AS taxemploymentstockoptionfullname,
           t.taxemploymentstockoptionid::int AS taxemploymentstockoptionid,
           t.taxreturnid::int AS taxreturnid
    FROM taxemploymentstockoption t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
      AND t.taxemployerid IS NULL
    ORDER BY t.taxemploymentstockoptionid
$$;

-- usp_GetTaxExpense (get-entity)
CREATE FUNCTION usp_gettaxexpense(
    p_taxexpenseid int DEFAULT NULL)
RETURNS TABLE (expenseamt numeric, expensetypeid int, taxexpenseid int, taxreturnid int, currencyid int, clientid int, expensetypename varchar, expensecategoryid int, otherexpensetext varchar, taxreturnstatusid_isfinal boolean, taxreturnstatusid_isnotopen boolean, isother boolean, currencycode varchar, exchangerate numeric, usdexpenseamt numeric, prioryearexpenseamtusd numeric, hasproformadata boolean, exchangeratetext varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.expenseamt::numeric AS expenseamt,
           t.expensetypeid::int AS expensetypeid,
           t.taxexpenseid::int AS taxexpenseid,
           t.taxreturnid::int AS taxreturnid,
           t.currencyid::int AS currencyid,
           t.clientid::int AS clientid,
           j1.expensetypename::varchar AS expensetypename,
           t.expensecategoryid::int AS expensecategoryid,
           t.otherexpensetext::varchar AS otherexpensetext,
           COALESCE(j2.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           COALESCE(COALESCE(j2.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           COALESCE(t.isother, false) AS isother,
           j3.currencycode::varchar AS currencycode,
           taxentity_rate(t.currencyid, t.taxreturnid)::numeric AS exchangerate,
           taxentity_usd(t.expenseamt, t.currencyid, t.taxreturnid)::numeric AS usdexpenseamt,
           (SELECT sum(taxentity_usd(p.expenseamt, p.currencyid, p.taxreturnid)) FROM taxexpense p JOIN taxreturn pr ON pr.taxreturnid = p.taxreturnid JOIN taxreturn cr ON cr.taxreturnid = t.taxreturnid WHERE pr.clientid = cr.clientid AND pr.taxyear = cr.taxyear - 1 AND p.expensetypeid IS NOT DISTINCT FROM t.expensetypeid AND p.otherexpensetext IS NOT DISTINCT FROM t.otherexpensetext)::numeric AS prioryearexpenseamtusd,
           EXISTS (SELECT 1 FROM taxexpense p JOIN taxreturn pr ON pr.taxreturnid = p.taxreturnid JOIN taxreturn cr ON cr.taxreturnid = t.taxreturnid WHERE pr.clientid = cr.clientid AND pr.taxyear = cr.taxyear - 1) AS hasproformadata,
           taxentity_ratetext(t.currencyid, t.taxreturnid)::varchar AS exchangeratetext
    FROM taxexpense t
    LEFT JOIN expensetype j1 ON j1.expensetypeid = t.expensetypeid
    LEFT JOIN taxreturn j2 ON j2.taxreturnid = t.taxreturnid
    LEFT JOIN currency j3 ON j3.currencyid = t.currencyid
    WHERE (p_taxexpenseid IS NULL OR t.taxexpenseid = p_taxexpenseid)
    ORDER BY t.taxexpenseid
$$;

-- usp_GetTaxExpense_FEIEExpenseSimpleList (get-list)
CREATE FUNCTION usp_gettaxexpense_feieexpensesimplelist(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, expensefullname varchar, taxexpenseid int, taxreturnid int, trafficlightid int)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           COALESCE(CASE WHEN t.isother THEN t.otherexpensetext END, (SELECT x.expensetypename FROM expensetype x WHERE x.expensetypeid = t.expensetypeid), t.otherexpensetext)::varchar AS expensefullname,
           t.taxexpenseid::int AS taxexpenseid,
           t.taxreturnid::int AS taxreturnid,
           taxentity_trafficlightid(t.expensetypeid IS NOT NULL AND t.expenseamt IS NOT NULL)::int AS trafficlightid
    FROM taxexpense t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
      AND t.expensecategoryid = 3
    ORDER BY t.taxexpenseid
$$;

-- usp_GetTaxExpense_FEIEList (get-list)
CREATE FUNCTION usp_gettaxexpense_feielist(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, expenseamt numeric, taxexpenseid int, taxreturnid int, usdexpenseamt numeric, compositeexpensetext varchar, currencycode varchar, exchangeratetext varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.expenseamt::numeric AS expenseamt,
           t.taxexpenseid::int AS taxexpenseid,
           t.taxreturnid::int AS taxreturnid,
           taxentity_usd(t.expenseamt, t.currencyid, t.taxreturnid)::numeric AS usdexpenseamt,
           COALESCE(CASE WHEN t.isother THEN t.otherexpensetext END, (SELECT x.expensetypename FROM expensetype x WHERE x.expensetypeid = t.expensetypeid), t.otherexpensetext)::varchar AS compositeexpensetext,
           j1.currencycode::varchar AS currencycode,
           taxentity_ratetext(t.currencyid, t.taxreturnid)::varchar AS exchangeratetext
    FROM taxexpense t
    LEFT JOIN currency j1 ON j1.currencyid = t.currencyid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
      AND t.expensecategoryid = 3
    ORDER BY t.taxexpenseid
$$;

-- usp_GetTaxExpense_NonUSExpenseSimpleList (get-list)
CREATE FUNCTION usp_gettaxexpense_nonusexpensesimplelist(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, expensefullname varchar, taxexpenseid int, taxreturnid int, trafficlightid int)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           COALESCE(CASE WHEN t.isother THEN t.otherexpensetext END, (SELECT x.expensetypename FROM expensetype x WHERE x.expensetypeid = t.expensetypeid), t.otherexpensetext)::varchar AS expensefullname,
           t.taxexpenseid::int AS taxexpenseid,
           t.taxreturnid::int AS taxreturnid,
           taxentity_trafficlightid(t.expensetypeid IS NOT NULL AND t.expenseamt IS NOT NULL)::int AS trafficlightid
    FROM taxexpense t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
      AND t.expensecategoryid = 2
    ORDER BY t.taxexpenseid
$$;

-- usp_GetTaxExpense_NonUSList (get-list)
CREATE FUNCTION usp_gettaxexpense_nonuslist(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, expenseamt numeric, taxexpenseid int, taxreturnid int, usdexpenseamt numeric, compositeexpensetext varchar, currencycode varchar, questionstatusname varchar, trafficlightid int, exchangeratetext varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.expenseamt::numeric AS expenseamt,
           t.taxexpenseid::int AS taxexpenseid,
           t.taxreturnid::int AS taxreturnid,
           taxentity_usd(t.expenseamt, t.currencyid, t.taxreturnid)::numeric AS usdexpenseamt,
           COALESCE(CASE WHEN t.isother THEN t.otherexpensetext END, (SELECT x.expensetypename FROM expensetype x WHERE x.expensetypeid = t.expensetypeid), t.otherexpensetext)::varchar AS compositeexpensetext,
           j1.currencycode::varchar AS currencycode,
           taxentity_questionstatusname(t.expensetypeid IS NOT NULL AND t.expenseamt IS NOT NULL)::varchar AS questionstatusname,
           taxentity_trafficlightid(t.expensetypeid IS NOT NULL AND t.expenseamt IS NOT NULL)::int AS trafficlightid,
           taxentity_ratetext(t.currencyid, t.taxreturnid)::varchar AS exchangeratetext
    FROM taxexpense t
    LEFT JOIN currency j1 ON j1.currencyid = t.currencyid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
      AND t.expensecategoryid = 2
    ORDER BY t.taxexpenseid
$$;

-- usp_GetTaxExpense_USExpenseSimpleList (get-list)
CREATE FUNCTION usp_gettaxexpense_usexpensesimplelist(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, expensefullname varchar, taxexpenseid int, taxreturnid int, trafficlightid int)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           COALESCE(CASE WHEN t.isother THEN t.otherexpensetext END, (SELECT x.expensetypename FROM expensetype x WHERE x.expensetypeid = t.expensetypeid), t.otherexpensetext)::varchar AS expensefullname,
           t.taxexpenseid::int AS taxexpenseid,
           t.taxreturnid::int AS taxreturnid,
           taxentity_trafficlightid(t.expensetypeid IS NOT NULL AND t.expenseamt IS NOT NULL)::int AS trafficlightid
    FROM taxexpense t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
      AND t.expensecategoryid = 1
    ORDER BY t.taxexpenseid
$$;

-- usp_GetTaxExpense_USList (get-list)
CREATE FUNCTION usp_gettaxexpense_uslist(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, expenseamt numeric, taxexpenseid int, taxreturnid int, usdexpenseamt numeric, compositeexpensetext varchar, currencycode varchar, questionstatusname varchar, trafficlightid int, exchangeratetext varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.expenseamt::numeric AS expenseamt,
           t.taxexpenseid::int AS taxexpenseid,
           t.taxreturnid::int AS taxreturnid,
           taxentity_usd(t.expenseamt, t.currencyid, t.taxreturnid)::numeric AS usdexpenseamt,
           COALESCE(CASE WHEN t.isother THEN t.otherexpensetext END, (SELECT x.expensetypename FROM expensetype x WHERE x.expensetypeid = t.expensetypeid), t.otherexpensetext)::varchar AS compositeexpensetext,
           j1.currencycode::varchar AS currencycode,
           taxentity_questionstatusname(t.expensetypeid IS NOT NULL AND t.expenseamt IS NOT NULL)::varchar AS questionstatusname,
           taxentity_trafficlightid(t.expensetypeid IS NOT NULL AND t.expenseamt IS NOT NULL)::int AS trafficlightid,
           taxentity_ratetext(t.currencyid, t.taxreturnid)::varchar AS exchangeratetext
    FROM taxexpense t
    LEFT JOIN currency j1 ON j1.currencyid = t.currencyid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
      AND t.expensecategoryid = 1
    ORDER BY t.taxexpenseid
$$;

-- usp_GetTaxFBAR (get-entity)
CREATE FUNCTION usp_gettaxfbar(
    p_taxfbarid int DEFAULT NULL)
RETURNS TABLE (accountcashamt numeric, accountcurrencyid int, accountholdsyearendcashynanswerid int, accountincludessharesynanswerid int, accountownershiptypeid int, accountref varchar, bankname varchar, branchaddressid int, canadianrespthresholdynanswerid int, canadiantfsatypeid int, closedate date, closedthisyearynanswerid int, countryid int, earntinterestincomeynanswerid int, fbaraccounttypeid int, highestpeakbalance numeric, jointaccountholderrelationshiptext varchar, jointaccountholdertext varchar, lifeinsurancetypeid int, opendate date, openedthisyearynanswerid int, otheraccountcriteriaynanswerid int, otherfbaraccounttypename varchar, pensioncontributiontypeid int, pensiontypeid int, signatureauthorityname varchar, signatureauthorityref varchar, signatureauthorityrelationshiptext varchar, sipcriteriaynanswerid int, siptypeid int, taxfbarid int, taxpreferredsavingsaccounttypeid int, taxreturnid int, ukcashisaynanswerid int, ukcontractbasedgrouppensionynanswerid int, yearendbalance numeric, branchfulladdress varchar, issignatureauthority boolean, isjointaccountwithothers boolean, clientid int, fbarfullname varchar, otheraccountmedicalynanswerid int, hasaddressid boolean, hasnoaddressid boolean, usdhighestpeakbalance numeric, usdyearendbalance numeric, tsjtypeid int, signatureauthorityfirstname varchar, signatureauthorityreftypeid int, hasproformadata boolean, inclspouse_isno boolean, treasuryexchangerate numeric, treasuryexchangeratetext varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.accountcashamt::numeric AS accountcashamt,
           t.accountcurrencyid::int AS accountcurrencyid,
           t.accountholdsyearendcashynanswerid::int AS accountholdsyearendcashynanswerid,
           t.accountincludessharesynanswerid::int AS accountincludessharesynanswerid,
           t.accountownershiptypeid::int AS accountownershiptypeid,
           t.accountref::varchar AS accountref,
           t.bankname::varchar AS bankname,
           t.branchaddressid::int AS branchaddressid,
           t.canadianrespthresholdynanswerid::int AS canadianrespthresholdynanswerid,
           t.canadiantfsatypeid::int AS canadiantfsatypeid,
           t.closedate::date AS closedate,
           t.closedthisyearynanswerid::int AS closedthisyearynanswerid,
           t.countryid::int AS countryid,
           t.earntinterestincomeynanswerid::int AS earntinterestincomeynanswerid,
           t.fbaraccounttypeid::int AS fbaraccounttypeid,
           t.highestpeakbalance::numeric AS highestpeakbalance,
           t.jointaccountholderrelationshiptext::varchar AS jointaccountholderrelationshiptext,
           t.jointaccountholdertext::varchar AS jointaccountholdertext,
           t.lifeinsurancetypeid::int AS lifeinsurancetypeid,
           t.opendate::date AS opendate,
           t.openedthisyearynanswerid::int AS openedthisyearynanswerid,
           t.otheraccountcriteriaynanswerid::int AS otheraccountcriteriaynanswerid,
           t.otherfbaraccounttypename::varchar AS otherfbaraccounttypename,
           t.pensioncontributiontypeid::int AS pensioncontributiontypeid,
           t.pensiontypeid::int AS pensiontypeid,
           t.signatureauthorityname::varchar AS signatureauthorityname,
           t.signatureauthorityref::varchar AS signatureauthorityref,
           t.signatureauthorityrelationshiptext::varchar AS signatureauthorityrelationshiptext,
           t.sipcriteriaynanswerid::int AS sipcriteriaynanswerid,
           t.siptypeid::int AS siptypeid,
           t.taxfbarid::int AS taxfbarid,
           t.taxpreferredsavingsaccounttypeid::int AS taxpreferredsavingsaccounttypeid,
           t.taxreturnid::int AS taxreturnid,
           t.ukcashisaynanswerid::int AS ukcashisaynanswerid,
           t.ukcontractbasedgrouppensionynanswerid::int AS ukcontractbasedgrouppensionynanswerid,
           t.yearendbalance::numeric AS yearendbalance,
           taxentity_address(t.branchaddressid, true)::varchar AS branchfulladdress,
           COALESCE(t.issignatureauthority, false) AS issignatureauthority,
           COALESCE(t.isjointaccountwithothers, false) AS isjointaccountwithothers,
           t.clientid::int AS clientid,
           NULLIF(concat_ws(' - ', t.bankname, t.accountref), '')::varchar AS fbarfullname,
           t.otheraccountmedicalynanswerid::int AS otheraccountmedicalynanswerid,
           t.branchaddressid IS NOT NULL AS hasaddressid,
           t.branchaddressid IS NULL AS hasnoaddressid,
           taxentity_usd(t.highestpeakbalance, t.accountcurrencyid, t.taxreturnid, NULL, true)::numeric AS usdhighestpeakbalance,
           taxentity_usd(t.yearendbalance, t.accountcurrencyid, t.taxreturnid, NULL, true)::numeric AS usdyearendbalance,
           t.tsjtypeid::int AS tsjtypeid,
           t.signatureauthorityfirstname::varchar AS signatureauthorityfirstname,
           t.signatureauthorityreftypeid::int AS signatureauthorityreftypeid,
           EXISTS (SELECT 1 FROM taxfbar p JOIN taxreturn pr ON pr.taxreturnid = p.taxreturnid JOIN taxreturn cr ON cr.taxreturnid = t.taxreturnid WHERE pr.clientid = cr.clientid AND pr.taxyear = cr.taxyear - 1) AS hasproformadata,
           COALESCE((SELECT r.inclspouseynanswerid = 2 FROM taxreturn r WHERE r.taxreturnid = t.taxreturnid), false) AS inclspouse_isno,
           taxentity_rate(t.accountcurrencyid, t.taxreturnid, NULL, true)::numeric AS treasuryexchangerate,
           taxentity_ratetext(t.accountcurrencyid, t.taxreturnid, NULL, true)::varchar AS treasuryexchangeratetext
    FROM taxfbar t
    WHERE (p_taxfbarid IS NULL OR t.taxfbarid = p_taxfbarid)
    ORDER BY t.taxfbarid
$$;

-- usp_GetTaxFBAR_CodeGen (get-list)
CREATE FUNCTION usp_gettaxfbar_codegen(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (accountref varchar, bankname varchar, branchpostcode varchar, branchstatecode varchar, branchstreetaddress varchar, branchtown varchar, cchaccountownershiptypename varchar, cchsignatureauthorityreftypename varchar, cchtsjtypename varchar, closedthisyear_isyes boolean, compositenametext varchar, compositerelationshiptext varchar, openedthisyear_isyes boolean, signatureauthorityfirstname varchar, signatureauthorityref varchar, taxreturnid int, usdhighestpeakbalance numeric, branchcch3166countrycode varchar, accountdescription varchar, cchexportfbaraccounttypename varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.accountref::varchar AS accountref,
           t.bankname::varchar AS bankname,
           (SELECT a.postcode FROM address a WHERE a.addressid = t.branchaddressid)::varchar AS branchpostcode,
           (SELECT s.usstatecode FROM address a JOIN usstate s ON s.usstateid = a.usstateid WHERE a.addressid = t.branchaddressid)::varchar AS branchstatecode,
           (SELECT concat_ws(' ', a.apartmentno, a.streetaddress) FROM address a WHERE a.addressid = t.branchaddressid)::varchar AS branchstreetaddress,
           (SELECT a.town FROM address a WHERE a.addressid = t.branchaddressid)::varchar AS branchtown,
           (SELECT x.accountownershiptypename FROM accountownershiptype x WHERE x.accountownershiptypeid = t.accountownershiptypeid)::varchar AS cchaccountownershiptypename,
           (SELECT x.signatureauthorityreftypename FROM signatureauthorityreftype x WHERE x.signatureauthorityreftypeid = t.signatureauthorityreftypeid)::varchar AS cchsignatureauthorityreftypename,
           (SELECT left(x.tsjtypename, 1) FROM tsjtype x WHERE x.tsjtypeid = t.tsjtypeid)::varchar AS cchtsjtypename,
           COALESCE(t.closedthisyearynanswerid = 1, false) AS closedthisyear_isyes,
           NULLIF(concat_ws(' ', t.signatureauthorityfirstname, t.signatureauthorityname), '')::varchar AS compositenametext,
           COALESCE(t.signatureauthorityrelationshiptext, t.jointaccountholderrelationshiptext)::varchar AS compositerelationshiptext,
           COALESCE(t.openedthisyearynanswerid = 1, false) AS openedthisyear_isyes,
           t.signatureauthorityfirstname::varchar AS signatureauthorityfirstname,
           t.signatureauthorityref::varchar AS signatureauthorityref,
           t.taxreturnid::int AS taxreturnid,
           taxentity_usd(t.highestpeakbalance, t.accountcurrencyid, t.taxreturnid, NULL, true)::numeric AS usdhighestpeakbalance,
           (SELECT c.cchclientcountrycode FROM address a JOIN country c ON c.countryid = a.countryid WHERE a.addressid = t.branchaddressid)::varchar AS branchcch3166countrycode,
           NULLIF(concat_ws(' - ', (SELECT CASE WHEN x.isother THEN COALESCE(t.otherfbaraccounttypename, x.fbaraccounttypename) ELSE x.fbaraccounttypename END FROM fbaraccounttype x WHERE x.fbaraccounttypeid = t.fbaraccounttypeid), t.bankname, t.accountref), '')::varchar AS accountdescription,
           (SELECT CASE WHEN x.isother THEN COALESCE(t.otherfbaraccounttypename, x.fbaraccounttypename) ELSE x.fbaraccounttypename END FROM fbaraccounttype x WHERE x.fbaraccounttypeid = t.fbaraccounttypeid)::varchar AS cchexportfbaraccounttypename
    FROM taxfbar t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxfbarid
$$;

-- usp_GetTaxFBAR_List (get-list)
CREATE FUNCTION usp_gettaxfbar_list(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (accountref varchar, bankname varchar, taxfbarid int, taxreturnid int, accountownershiptypename varchar, clientid int, countryname varchar, questionstatusname varchar, trafficlightid int, fbaraccounttypename varchar, usdhighestpeakbalance numeric, usdyearendbalance numeric)
LANGUAGE sql STABLE AS $$
    SELECT t.accountref::varchar AS accountref,
           t.bankname::varchar AS bankname,
           t.taxfbarid::int AS taxfbarid,
           t.taxreturnid::int AS taxreturnid,
           j1.accountownershiptypename::varchar AS accountownershiptypename,
           t.clientid::int AS clientid,
           j2.countryname::varchar AS countryname,
           taxentity_questionstatusname(t.bankname IS NOT NULL AND t.highestpeakbalance IS NOT NULL AND t.yearendbalance IS NOT NULL)::varchar AS questionstatusname,
           taxentity_trafficlightid(t.bankname IS NOT NULL AND t.highestpeakbalance IS NOT NULL AND t.yearendbalance IS NOT NULL)::int AS trafficlightid,
           j3.fbaraccounttypename::varchar AS fbaraccounttypename,
           taxentity_usd(t.highestpeakbalance, t.accountcurrencyid, t.taxreturnid, NULL, true)::numeric AS usdhighestpeakbalance,
           taxentity_usd(t.yearendbalance, t.accountcurrencyid, t.taxreturnid, NULL, true)::numeric AS usdyearendbalance
    FROM taxfbar t
    LEFT JOIN accountownershiptype j1 ON j1.accountownershiptypeid = t.accountownershiptypeid
    LEFT JOIN country j2 ON j2.countryid = t.countryid
    LEFT JOIN fbaraccounttype j3 ON j3.fbaraccounttypeid = t.fbaraccounttypeid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxfbarid
$$;

-- usp_GetTaxFBAR_SimpleList (get-list)
CREATE FUNCTION usp_gettaxfbar_simplelist(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (taxfbarid int, taxreturnid int, fbarfullname varchar, clientid int, trafficlightid int)
LANGUAGE sql STABLE AS $$
    SELECT t.taxfbarid::int AS taxfbarid,
           t.taxreturnid::int AS taxreturnid,
           NULLIF(concat_ws(' - ', t.bankname, t.accountref), '')::varchar AS fbarfullname,
           t.clientid::int AS clientid,
           taxentity_trafficlightid(t.bankname IS NOT NULL AND t.highestpeakbalance IS NOT NULL AND t.yearendbalance IS NOT NULL)::int AS trafficlightid
    FROM taxfbar t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxfbarid
$$;

-- usp_GetTaxFileBy (get-entity): a filer of no workflow type is offered under every one
CREATE FUNCTION usp_gettaxfileby(
    p_taxfilebyid int DEFAULT NULL,
    p_workflowtypeid int DEFAULT NULL)
RETURNS TABLE (taxfilebyid int, taxfilebyname varchar, workflowtypeid int)
LANGUAGE sql STABLE AS $$
    SELECT t.taxfilebyid::int AS taxfilebyid,
           t.taxfilebyname::varchar AS taxfilebyname,
           t.workflowtypeid::int AS workflowtypeid
    FROM taxfileby t
    WHERE (p_taxfilebyid IS NULL OR t.taxfilebyid = p_taxfilebyid)
      AND (p_workflowtypeid IS NULL OR t.workflowtypeid IS NULL OR t.workflowtypeid = p_workflowtypeid)
    ORDER BY t.taxfilebyid
$$;

-- usp_GetTaxGift (get-entity)
CREATE FUNCTION usp_gettaxgift(
    p_taxgiftid int DEFAULT NULL)
RETURNS TABLE (currencyid int, giftamt numeric, giftdate date, giftdesc varchar, gifttofromtext varchar, taxgiftid int, taxreturnid int, giftreasontext varchar, otherrelationshiptext varchar, taxrelationshipid int, giftfullname varchar, usdgiftamt numeric, clientid int, tsjtypeid int, inclspouse_isno boolean, versionno int, taxreturnstatusid_isfinal boolean, taxreturnstatusid_isnotopen boolean, taxrelationshipid_isother boolean, giftcorptypeid int, compositeexchangeratedatetext varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.currencyid::int AS currencyid,
           t.giftamt::numeric AS giftamt,
           t.giftdate::date AS giftdate,
           t.giftdesc::varchar AS giftdesc,
           t.gifttofromtext::varchar AS gifttofromtext,
           t.taxgiftid::int AS taxgiftid,
           t.taxreturnid::int AS taxreturnid,
           t.giftreasontext::varchar AS giftreasontext,
           t.otherrelationshiptext::varchar AS otherrelationshiptext,
           t.taxrelationshipid::int AS taxrelationshipid,
           NULLIF(concat_ws(' - ', t.gifttofromtext, t.giftdesc), '')::varchar AS giftfullname,
           taxentity_usd(t.giftamt, t.currencyid, t.taxreturnid, t.giftdate)::numeric AS usdgiftamt,
           t.clientid::int AS clientid,
           t.tsjtypeid::int AS tsjtypeid,
           COALESCE((SELECT r.inclspouseynanswerid = 2 FROM taxreturn r WHERE r.taxreturnid = t.taxreturnid), false) AS inclspouse_isno,
           (SELECT s.versionno FROM usp_gettaxreturn_simple(t.taxreturnid) s)::int AS versionno,
           COALESCE(j1.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           COALESCE(COALESCE(j1.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           COALESCE(t.taxrelationshipid = 16, false) AS taxrelationshipid_isother,
           t.giftcorptypeid::int AS giftcorptypeid,
           taxentity_ratetext(t.currencyid, t.taxreturnid, t.giftdate)::varchar AS compositeexchangeratedatetext
    FROM taxgift t
    LEFT JOIN taxreturn j1 ON j1.taxreturnid = t.taxreturnid
    WHERE (p_taxgiftid IS NULL OR t.taxgiftid = p_taxgiftid)
    ORDER BY t.taxgiftid
$$;

-- usp_GetTaxGift_CodeGen (get-list)
CREATE FUNCTION usp_gettaxgift_codegen(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (giftdesc varchar, gifttofromtext varchar, isfromcorp boolean, isfromperson boolean, taxreturnid int, usdgiftamt numeric, tsjtypeid int, giftdateustext varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.giftdesc::varchar AS giftdesc,
           t.gifttofromtext::varchar AS gifttofromtext,
           t.isfromcorp AS isfromcorp,
           NOT t.isfromcorp AND NOT t.istoperson AS isfromperson,
           t.taxreturnid::int AS taxreturnid,
           taxentity_usd(t.giftamt, t.currencyid, t.taxreturnid, t.giftdate)::numeric AS usdgiftamt,
           t.tsjtypeid::int AS tsjtypeid,
           to_char(t.giftdate, 'MM/DD/YYYY')::varchar AS giftdateustext
    FROM taxgift t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxgiftid
$$;

-- usp_GetTaxGift_FromCorpList (get-list)
CREATE FUNCTION usp_gettaxgift_fromcorplist(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (currencycode varchar, giftamt numeric, giftdate date, giftdesc varchar, giftreasontext varchar, gifttofromtext varchar, taxgiftid int, taxreturnid int, tsjtypename varchar, usdgiftamt numeric, compositeexchangeratedatetext varchar)
LANGUAGE sql STABLE AS $$
    SELECT j1.currencycode::varchar AS currencycode,
           t.giftamt::numeric AS giftamt,
           t.giftdate::date AS giftdate,
           t.giftdesc::varchar AS giftdesc,
           t.giftreasontext::varchar AS giftreasontext,
           t.gifttofromtext::varchar AS gifttofromtext,
           t.taxgiftid::int AS taxgiftid,
           t.taxreturnid::int AS taxreturnid,
           j2.tsjtypename::varchar AS tsjtypename,
           taxentity_usd(t.giftamt, t.currencyid, t.taxreturnid, t.giftdate)::numeric AS usdgiftamt,
           taxentity_ratetext(t.currencyid, t.taxreturnid, t.giftdate)::varchar AS compositeexchangeratedatetext
    FROM taxgift t
    LEFT JOIN currency j1 ON j1.currencyid = t.currencyid
    LEFT JOIN tsjtype j2 ON j2.tsjtypeid = t.tsjtypeid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
      AND t.isfromcorp
    ORDER BY t.taxgiftid
$$;

-- usp_GetTaxGift_FromCorpSimpleList (get-list)
CREATE FUNCTION usp_gettaxgift_fromcorpsimplelist(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, giftfullname varchar, taxgiftid int, taxreturnid int)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           NULLIF(concat_ws(' - ', t.gifttofromtext, t.giftdesc), '')::varchar AS giftfullname,
           t.taxgiftid::int AS taxgiftid,
           t.taxreturnid::int AS taxreturnid
    FROM taxgift t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
      AND t.isfromcorp
    ORDER BY t.taxgiftid
$$;

-- usp_GetTaxGift_FromPersonList (get-list)
CREATE FUNCTION usp_gettaxgift_frompersonlist(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (compositerelationshiptext varchar, currencycode varchar, giftamt numeric, giftdate date, giftdesc varchar, giftreasontext varchar, gifttofromtext varchar, taxgiftid int, taxreturnid int, tsjtypename varchar, usdgiftamt numeric, compositeexchangeratedatetext varchar)
LANGUAGE sql STABLE AS $$
    SELECT (SELECT CASE WHEN x.isother THEN COALESCE(t.otherrelationshiptext, x.taxrelationshipname) ELSE x.taxrelationshipname END FROM taxrelationship x WHERE x.taxrelationshipid = t.taxrelationshipid)::varchar AS compositerelationshiptext,
           j1.currencycode::varchar AS currencycode,
           t.giftamt::numeric AS giftamt,
           t.giftdate::date AS giftdate,
           t.giftdesc::varchar AS giftdesc,
           t.giftreasontext::varchar AS giftreasontext,
           t.gifttofromtext::varchar AS gifttofromtext,
           t.taxgiftid::int AS taxgiftid,
           t.taxreturnid::int AS taxreturnid,
           j2.tsjtypename::varchar AS tsjtypename,
           taxentity_usd(t.giftamt, t.currencyid, t.taxreturnid, t.giftdate)::numeric AS usdgiftamt,
           taxentity_ratetext(t.currencyid, t.taxreturnid, t.giftdate)::varchar AS compositeexchangeratedatetext
    FROM taxgift t
    LEFT JOIN currency j1 ON j1.currencyid = t.currencyid
    LEFT JOIN tsjtype j2 ON j2.tsjtypeid = t.tsjtypeid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
      AND NOT t.isfromcorp AND NOT t.istoperson
    ORDER BY t.taxgiftid
$$;

-- usp_GetTaxGift_FromPersonSimpleList (get-list)
CREATE FUNCTION usp_gettaxgift_frompersonsimplelist(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, giftfullname varchar, taxgiftid int, taxreturnid int)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           NULLIF(concat_ws(' - ', t.gifttofromtext, t.giftdesc), '')::varchar AS giftfullname,
           t.taxgiftid::int AS taxgiftid,
           t.taxreturnid::int AS taxreturnid
    FROM taxgift t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
      AND NOT t.isfromcorp AND NOT t.istoperson
    ORDER BY t.taxgiftid
$$;

-- usp_GetTaxGift_ToPersonList (get-list)
CREATE FUNCTION usp_gettaxgift_topersonlist(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (taxgiftid int, taxreturnid int, gifttofromtext varchar, compositerelationshiptext varchar, giftreasontext varchar, tsjtypename varchar, compositeexchangeratedatetext varchar, currencycode varchar, giftamt numeric, usdgiftamt numeric, giftdesc varchar, giftdate date)
LANGUAGE sql STABLE AS $$
    SELECT t.taxgiftid::int AS taxgiftid,
           t.taxreturnid::int AS taxreturnid,
           t.gifttofromtext::varchar AS gifttofromtext,
           (SELECT CASE WHEN x.isother THEN COALESCE(t.otherrelationshiptext, x.taxrelationshipname) ELSE x.taxrelationshipname END FROM taxrelationship x WHERE x.taxrelationshipid = t.taxrelationshipid)::varchar AS compositerelationshiptext,
           t.giftreasontext::varchar AS giftreasontext,
           j1.tsjtypename::varchar AS tsjtypename,
           taxentity_ratetext(t.currencyid, t.taxreturnid, t.giftdate)::varchar AS compositeexchangeratedatetext,
           j2.currencycode::varchar AS currencycode,
           t.giftamt::numeric AS giftamt,
           taxentity_usd(t.giftamt, t.currencyid, t.taxreturnid, t.giftdate)::numeric AS usdgiftamt,
           t.giftdesc::varchar AS giftdesc,
           t.giftdate::date AS giftdate
    FROM taxgift t
    LEFT JOIN tsjtype j1 ON j1.tsjtypeid = t.tsjtypeid
    LEFT JOIN currency j2 ON j2.currencyid = t.currencyid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
      AND t.istoperson
    ORDER BY t.taxgiftid
$$;

-- usp_GetTaxGift_ToPersonSimpleList (get-list)
CREATE FUNCTION usp_gettaxgift_topersonsimplelist(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (taxgiftid int, taxreturnid int, giftfullname varchar, clientid int)
LANGUAGE sql STABLE AS $$
    SELECT t.taxgiftid::int AS taxgiftid,
           t.taxreturnid::int AS taxreturnid,
           NULLIF(concat_ws(' - ', t.gifttofromtext, t.giftdesc), '')::varchar AS giftfullname,
           t.clientid::int AS clientid
    FROM taxgift t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
      AND t.istoperson
    ORDER BY t.taxgiftid
$$;

-- usp_GetTaxGift_TSJTypeCodeGen (get-list)
CREATE FUNCTION usp_gettaxgift_tsjtypecodegen(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (cchtsjtypename varchar, entityid int, taxreturnid int, tsjtypeid int, hasreceivedgiftfromcorp boolean, hasreceivedgiftfromcorpabovethresholdtext boolean, hasreceivedgiftfromperson boolean, hasreceivedgiftfrompersonabovethresholdtext boolean, hasreceivedgiftsgreaterthan100000usdtext boolean)
LANGUAGE sql STABLE AS $$
    SELECT (SELECT left(x.tsjtypename, 1) FROM tsjtype x WHERE x.tsjtypeid = t.tsjtypeid)::varchar AS cchtsjtypename,
           t.entityid::int AS entityid,
           t.taxreturnid::int AS taxreturnid,
           t.tsjtypeid::int AS tsjtypeid,
           EXISTS (SELECT 1 FROM taxgift g WHERE g.taxreturnid = t.taxreturnid AND g.tsjtypeid IS NOT DISTINCT FROM t.tsjtypeid AND g.isfromcorp) AS hasreceivedgiftfromcorp,
           COALESCE((SELECT sum(taxentity_usd(g.giftamt, g.currencyid, g.taxreturnid, g.giftdate)) FROM taxgift g WHERE g.taxreturnid = t.taxreturnid AND g.tsjtypeid IS NOT DISTINCT FROM t.tsjtypeid AND g.isfromcorp) > (SELECT h.receivedcorporategiftthreshold FROM taxthreshold h JOIN taxreturn r ON r.taxyear = COALESCE(h.taxyear, h.calendaryear) WHERE r.taxreturnid = t.taxreturnid LIMIT 1), false) AS hasreceivedgiftfromcorpabovethresholdtext,
           EXISTS (SELECT 1 FROM taxgift g WHERE g.taxreturnid = t.taxreturnid AND g.tsjtypeid IS NOT DISTINCT FROM t.tsjtypeid AND NOT g.isfromcorp AND NOT g.istoperson) AS hasreceivedgiftfromperson,
           COALESCE((SELECT sum(taxentity_usd(g.giftamt, g.currencyid, g.taxreturnid, g.giftdate)) FROM taxgift g WHERE g.taxreturnid = t.taxreturnid AND g.tsjtypeid IS NOT DISTINCT FROM t.tsjtypeid AND NOT g.isfromcorp AND NOT g.istoperson) > (SELECT h.receivedgiftthreshold FROM taxthreshold h JOIN taxreturn r ON r.taxyear = COALESCE(h.taxyear, h.calendaryear) WHERE r.taxreturnid = t.taxreturnid LIMIT 1), false) AS hasreceivedgiftfrompersonabovethresholdtext,
           COALESCE((SELECT sum(taxentity_usd(g.giftamt, g.currencyid, g.taxreturnid, g.giftdate)) FROM taxgift g WHERE g.taxreturnid = t.taxreturnid AND g.tsjtypeid IS NOT DISTINCT FROM t.tsjtypeid AND NOT g.isfromcorp AND NOT g.istoperson) > 100000, false) AS hasreceivedgiftsgreaterthan100000usdtext
    FROM taxgift t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxgiftid
$$;

-- usp_GetTaxHomeHistory (get-entity)
CREATE FUNCTION usp_gettaxhomehistory(
    p_taxhomehistoryid int DEFAULT NULL)
RETURNS TABLE (clientid int, countryid int, enddate date, hasproformadata boolean, startdate date, taxhomehistoryfullname varchar, taxhomehistoryid int, taxreturnid int, taxreturnstatusid_isfinal boolean, taxreturnstatusid_isnotopen boolean, tsjtypeid int, inclspouse_isno boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.countryid::int AS countryid,
           t.enddate::date AS enddate,
           EXISTS (SELECT 1 FROM taxhomehistory p JOIN taxreturn pr ON pr.taxreturnid = p.taxreturnid JOIN taxreturn cr ON cr.taxreturnid = t.taxreturnid WHERE pr.clientid = cr.clientid AND pr.taxyear = cr.taxyear - 1) AS hasproformadata,
           t.startdate::date AS startdate,
           NULLIF(concat_ws(' - ', (SELECT x.countryname FROM country x WHERE x.countryid = t.countryid), NULLIF(concat_ws(' - ', to_char(t.startdate, 'MM/DD/YYYY'), to_char(t.enddate, 'MM/DD/YYYY')), '')), '')::varchar AS taxhomehistoryfullname,
           t.taxhomehistoryid::int AS taxhomehistoryid,
           t.taxreturnid::int AS taxreturnid,
           COALESCE(j1.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           COALESCE(COALESCE(j1.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           t.tsjtypeid::int AS tsjtypeid,
           COALESCE((SELECT r.inclspouseynanswerid = 2 FROM taxreturn r WHERE r.taxreturnid = t.taxreturnid), false) AS inclspouse_isno
    FROM taxhomehistory t
    LEFT JOIN taxreturn j1 ON j1.taxreturnid = t.taxreturnid
    WHERE (p_taxhomehistoryid IS NULL OR t.taxhomehistoryid = p_taxhomehistoryid)
    ORDER BY t.taxhomehistoryid
$$;

-- usp_GetTaxHomeHistory_CodeGen (get-list)
CREATE FUNCTION usp_gettaxhomehistory_codegen(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (cchtaxcountrycode varchar, taxreturnid int, isspouse boolean, istaxpayer boolean, enddateustext varchar, startdateustext varchar)
LANGUAGE sql STABLE AS $$
    SELECT j1.cchtaxcountrycode::varchar AS cchtaxcountrycode,
           t.taxreturnid::int AS taxreturnid,
           COALESCE(t.tsjtypeid = 2, false) AS isspouse,
           COALESCE(t.tsjtypeid = 1, false) AS istaxpayer,
           to_char(t.enddate, 'MM/DD/YYYY')::varchar AS enddateustext,
           to_char(t.startdate, 'MM/DD/YYYY')::varchar AS startdateustext
    FROM taxhomehistory t
    LEFT JOIN country j1 ON j1.countryid = t.countryid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxhomehistoryid
$$;

-- usp_GetTaxHomeHistory_List (get-list)
CREATE FUNCTION usp_gettaxhomehistory_list(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (countryname varchar, enddate date, startdate date, taxhomehistoryid int, taxreturnid int, tsjtypename varchar)
LANGUAGE sql STABLE AS $$
    SELECT j1.countryname::varchar AS countryname,
           t.enddate::date AS enddate,
           t.startdate::date AS startdate,
           t.taxhomehistoryid::int AS taxhomehistoryid,
           t.taxreturnid::int AS taxreturnid,
           j2.tsjtypename::varchar AS tsjtypename
    FROM taxhomehistory t
    LEFT JOIN country j1 ON j1.countryid = t.countryid
    LEFT JOIN tsjtype j2 ON j2.tsjtypeid = t.tsjtypeid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxhomehistoryid
$$;

-- usp_GetTaxHomeHistory_SimpleList (get-list)
CREATE FUNCTION usp_gettaxhomehistory_simplelist(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, taxhomehistoryfullname varchar, taxhomehistoryid int, taxreturnid int)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           NULLIF(concat_ws(' - ', (SELECT x.countryname FROM country x WHERE x.countryid = t.countryid), NULLIF(concat_ws(' - ', to_char(t.startdate, 'MM/DD/YYYY'), to_char(t.enddate, 'MM/DD/YYYY')), '')), '')::varchar AS taxhomehistoryfullname,
           t.taxhomehistoryid::int AS taxhomehistoryid,
           t.taxreturnid::int AS taxreturnid
    FROM taxhomehistory t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxhomehistoryid
$$;

-- usp_GetTaxHousehold (get-entity)
CREATE FUNCTION usp_gettaxhousehold(
    p_taxhouseholdid int DEFAULT NULL)
RETURNS TABLE (householddays int, householdmembername varchar, taxhouseholdid int, taxreturnid int, otherrelationshiptext varchar, taxrelationshipid int, compositerelationshiptext varchar, clientid int, firstname varchar, lastname varchar, tsjtypeid int, versionno int, inclspouse_isno boolean, taxreturnstatusid_isfinal boolean, taxreturnstatusid_isnotopen boolean, enddate date, startdate date, hasproformadata boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.householddays::int AS householddays,
           NULLIF(concat_ws(' ', t.firstname, t.lastname), '')::varchar AS householdmembername,
           t.taxhouseholdid::int AS taxhouseholdid,
           t.taxreturnid::int AS taxreturnid,
           t.otherrelationshiptext::varchar AS otherrelationshiptext,
           t.taxrelationshipid::int AS taxrelationshipid,
           (SELECT CASE WHEN x.isother THEN COALESCE(t.otherrelationshiptext, x.taxrelationshipname) ELSE x.taxrelationshipname END FROM taxrelationship x WHERE x.taxrelationshipid = t.taxrelationshipid)::varchar AS compositerelationshiptext,
           t.clientid::int AS clientid,
           t.firstname::varchar AS firstname,
           t.lastname::varchar AS lastname,
           t.tsjtypeid::int AS tsjtypeid,
           (SELECT s.versionno FROM usp_gettaxreturn_simple(t.taxreturnid) s)::int AS versionno,
           COALESCE((SELECT r.inclspouseynanswerid = 2 FROM taxreturn r WHERE r.taxreturnid = t.taxreturnid), false) AS inclspouse_isno,
           COALESCE(j1.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           COALESCE(COALESCE(j1.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           t.enddate::date AS enddate,
           t.startdate::date AS startdate,
           EXISTS (SELECT 1 FROM taxhousehold p JOIN taxreturn pr ON pr.taxreturnid = p.taxreturnid JOIN taxreturn cr ON cr.taxreturnid = t.taxreturnid WHERE pr.clientid = cr.clientid AND pr.taxyear = cr.taxyear - 1) AS hasproformadata
    FROM taxhousehold t
    LEFT JOIN taxreturn j1 ON j1.taxreturnid = t.taxreturnid
    WHERE (p_taxhouseholdid IS NULL OR t.taxhouseholdid = p_taxhouseholdid)
    ORDER BY t.taxhouseholdid
$$;

-- usp_GetTaxHousehold_CodeGen (get-list)
CREATE FUNCTION usp_gettaxhousehold_codegen(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (firstname varchar, lastname varchar, taxreturnid int, cchtaxrelationshipname varchar, ishouseholdfullyear boolean, enddateustext varchar, isallspouse boolean, isalltaxpayer boolean, startdateustext varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.firstname::varchar AS firstname,
           t.lastname::varchar AS lastname,
           t.taxreturnid::int AS taxreturnid,
           (SELECT x.taxrelationshipname FROM taxrelationship x WHERE x.taxrelationshipid = t.taxrelationshipid)::varchar AS cchtaxrelationshipname,
           COALESCE(t.householddays >= 365, false) AS ishouseholdfullyear,
           to_char(t.enddate, 'MM/DD/YYYY')::varchar AS enddateustext,
           NOT EXISTS (SELECT 1 FROM taxhousehold h WHERE h.taxreturnid = t.taxreturnid AND h.tsjtypeid IS DISTINCT FROM 2) AS isallspouse,
           NOT EXISTS (SELECT 1 FROM taxhousehold h WHERE h.taxreturnid = t.taxreturnid AND h.tsjtypeid IS DISTINCT FROM 1) AS isalltaxpayer,
           to_char(t.startdate, 'MM/DD/YYYY')::varchar AS startdateustext
    FROM taxhousehold t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxhouseholdid
$$;

-- usp_GetTaxHousehold_List (get-list)
CREATE FUNCTION usp_gettaxhousehold_list(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (compositerelationshiptext varchar, firstname varchar, householddays int, lastname varchar, taxhouseholdid int, taxreturnid int, tsjtypename varchar, questionstatusname varchar, trafficlightid int)
LANGUAGE sql STABLE AS $$
    SELECT (SELECT CASE WHEN x.isother THEN COALESCE(t.otherrelationshiptext, x.taxrelationshipname) ELSE x.taxrelationshipname END FROM taxrelationship x WHERE x.taxrelationshipid = t.taxrelationshipid)::varchar AS compositerelationshiptext,
           t.firstname::varchar AS firstname,
           t.householddays::int AS householddays,
           t.lastname::varchar AS lastname,
           t.taxhouseholdid::int AS taxhouseholdid,
           t.taxreturnid::int AS taxreturnid,
           j1.tsjtypename::varchar AS tsjtypename,
           taxentity_questionstatusname(t.firstname IS NOT NULL AND t.taxrelationshipid IS NOT NULL)::varchar AS questionstatusname,
           taxentity_trafficlightid(t.firstname IS NOT NULL AND t.taxrelationshipid IS NOT NULL)::int AS trafficlightid
    FROM taxhousehold t
    LEFT JOIN tsjtype j1 ON j1.tsjtypeid = t.tsjtypeid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxhouseholdid
$$;

-- usp_GetTaxHousehold_SimpleList (get-list)
CREATE FUNCTION usp_gettaxhousehold_simplelist(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, taxhouseholdfullname varchar, taxhouseholdid int, taxreturnid int, trafficlightid int)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           NULLIF(concat_ws(' ', t.firstname, t.lastname), '')::varchar AS taxhouseholdfullname,
           t.taxhouseholdid::int AS taxhouseholdid,
           t.taxreturnid::int AS taxreturnid,
           taxentity_trafficlightid(t.firstname IS NOT NULL AND t.taxrelationshipid IS NOT NULL)::int AS trafficlightid
    FROM taxhousehold t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxhouseholdid
$$;

-- usp_GetTaxInterest (get-entity)
CREATE FUNCTION usp_gettaxinterest(
    p_taxinterestid int DEFAULT NULL)
RETURNS TABLE (bankaccountno varchar, bankname varchar, clientid int, countryid int, currencyid int, inclspouse_isno boolean, interestamt numeric, taxamt numeric, taxinterestid int, taxreturnid int, tsjtypeid int, versionno int, taxreturnstatusid_isfinal boolean, taxreturnstatusid_isnotopen boolean, taxinterestfullname varchar, exchangerate numeric, usdinterestamt numeric, usdtaxamt numeric, form1099ynanswerid int, prioryearinterestamtusd numeric, hasproformadata boolean, form1099ynanswerid_isnotyes boolean, exchangeratetext varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.bankaccountno::varchar AS bankaccountno,
           t.bankname::varchar AS bankname,
           t.clientid::int AS clientid,
           t.countryid::int AS countryid,
           t.currencyid::int AS currencyid,
           COALESCE((SELECT r.inclspouseynanswerid = 2 FROM taxreturn r WHERE r.taxreturnid = t.taxreturnid), false) AS inclspouse_isno,
           t.interestamt::numeric AS interestamt,
           t.taxamt::numeric AS taxamt,
           t.taxinterestid::int AS taxinterestid,
           t.taxreturnid::int AS taxreturnid,
           t.tsjtypeid::int AS tsjtypeid,
           (SELECT s.versionno FROM usp_gettaxreturn_simple(t.taxreturnid) s)::int AS versionno,
           COALESCE(j1.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           COALESCE(COALESCE(j1.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           NULLIF(concat_ws(' - ', t.bankname, t.bankaccountno), '')::varchar AS taxinterestfullname,
           taxentity_rate(t.currencyid, t.taxreturnid)::numeric AS exchangerate,
           taxentity_usd(t.interestamt, t.currencyid, t.taxreturnid)::numeric AS usdinterestamt,
           taxentity_usd(t.taxamt, t.currencyid, t.taxreturnid)::numeric AS usdtaxamt,
           t.form1099ynanswerid::int AS form1099ynanswerid,
           (SELECT sum(taxentity_usd(p.interestamt, p.currencyid, p.taxreturnid)) FROM taxinterest p JOIN taxreturn pr ON pr.taxreturnid = p.taxreturnid JOIN taxreturn cr ON cr.taxreturnid = t.taxreturnid WHERE pr.clientid = cr.clientid AND pr.taxyear = cr.taxyear - 1 AND p.bankname IS NOT DISTINCT FROM t.bankname AND p.bankaccountno IS NOT DISTINCT FROM t.bankaccountno AND p.tsjtypeid IS NOT DISTINCT FROM t.tsjtypeid)::numeric AS prioryearinterestamtusd,
           EXISTS (SELECT 1 FROM taxinterest p JOIN taxreturn pr ON pr.taxreturnid = p.taxreturnid JOIN taxreturn cr ON cr.taxreturnid = t.taxreturnid WHERE pr.clientid = cr.clientid AND pr.taxyear = cr.taxyear - 1) AS hasproformadata,
           COALESCE(t.form1099ynanswerid IS DISTINCT FROM 1, false) AS form1099ynanswerid_isnotyes,
           taxentity_ratetext(t.currencyid, t.taxreturnid)::varchar AS exchangeratetext
    FROM taxinterest t
    LEFT JOIN taxreturn j1 ON j1.taxreturnid = t.taxreturnid
    WHERE (p_taxinterestid IS NULL OR t.taxinterestid = p_taxinterestid)
    ORDER BY t.taxinterestid
$$;

-- usp_GetTaxInterest_CodeGen (get-list)
CREATE FUNCTION usp_gettaxinterest_codegen(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int, usdinterestamt numeric, cchtaxcountrycode varchar, usdtaxamt numeric, isus boolean, bankaccountno varchar, bankname varchar, cchtsjtypename varchar, isactive boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.taxreturnid::int AS taxreturnid,
           taxentity_usd(t.interestamt, t.currencyid, t.taxreturnid)::numeric AS usdinterestamt,
           j1.cchtaxcountrycode::varchar AS cchtaxcountrycode,
           taxentity_usd(t.taxamt, t.currencyid, t.taxreturnid)::numeric AS usdtaxamt,
           COALESCE(j1.isus, false) AS isus,
           t.bankaccountno::varchar AS bankaccountno,
           t.bankname::varchar AS bankname,
           (SELECT left(x.tsjtypename, 1) FROM tsjtype x WHERE x.tsjtypeid = t.tsjtypeid)::varchar AS cchtsjtypename,
           COALESCE(j2.isactive, false) AS isactive
    FROM taxinterest t
    LEFT JOIN country j1 ON j1.countryid = t.countryid
    LEFT JOIN client j2 ON j2.clientid = t.clientid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxinterestid
$$;

-- usp_GetTaxInterest_NonUSList (get-list)
CREATE FUNCTION usp_gettaxinterest_nonuslist(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (bankaccountno varchar, bankname varchar, clientid int, countryname varchar, currencycode varchar, interestamt numeric, taxamt numeric, taxinterestid int, taxreturnid int, tsjtypename varchar, usdinterestamt numeric, usdtaxamt numeric, questionstatusname varchar, trafficlightid int, exchangeratetext varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.bankaccountno::varchar AS bankaccountno,
           t.bankname::varchar AS bankname,
           t.clientid::int AS clientid,
           j1.countryname::varchar AS countryname,
           j2.currencycode::varchar AS currencycode,
           t.interestamt::numeric AS interestamt,
           t.taxamt::numeric AS taxamt,
           t.taxinterestid::int AS taxinterestid,
           t.taxreturnid::int AS taxreturnid,
           j3.tsjtypename::varchar AS tsjtypename,
           taxentity_usd(t.interestamt, t.currencyid, t.taxreturnid)::numeric AS usdinterestamt,
           taxentity_usd(t.taxamt, t.currencyid, t.taxreturnid)::numeric AS usdtaxamt,
           taxentity_questionstatusname(t.bankname IS NOT NULL AND t.interestamt IS NOT NULL)::varchar AS questionstatusname,
           taxentity_trafficlightid(t.bankname IS NOT NULL AND t.interestamt IS NOT NULL)::int AS trafficlightid,
           taxentity_ratetext(t.currencyid, t.taxreturnid)::varchar AS exchangeratetext
    FROM taxinterest t
    LEFT JOIN country j1 ON j1.countryid = t.countryid
    LEFT JOIN currency j2 ON j2.currencyid = t.currencyid
    LEFT JOIN tsjtype j3 ON j3.tsjtypeid = t.tsjtypeid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
      AND t.currencyid IS NOT NULL
    ORDER BY t.taxinterestid
$$;

-- usp_GetTaxInterest_NonUSSimpleList (get-list)
CREATE FUNCTION usp_gettaxinterest_nonussimplelist(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, taxinterestfullname varchar, taxinterestid int, taxreturnid int, trafficlightid int)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           NULLIF(concat_ws(' - ', t.bankname, t.bankaccountno), '')::varchar AS taxinterestfullname,
           t.taxinterestid::int AS taxinterestid,
           t.taxreturnid::int AS taxreturnid,
           taxentity_trafficlightid(t.bankname IS NOT NULL AND t.interestamt IS NOT NULL)::int AS trafficlightid
    FROM taxinterest t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
      AND t.currencyid IS NOT NULL
    ORDER BY t.taxinterestid
$$;

-- usp_GetTaxInterest_USList (get-list)
CREATE FUNCTION usp_gettaxinterest_uslist(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (bankaccountno varchar, bankname varchar, clientid int, interestamt numeric, taxamt numeric, taxinterestid int, taxreturnid int, tsjtypename varchar, questionstatusname varchar, trafficlightid int, form1099ynanswername varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.bankaccountno::varchar AS bankaccountno,
           t.bankname::varchar AS bankname,
           t.clientid::int AS clientid,
           t.interestamt::numeric AS interestamt,
           t.taxamt::numeric AS taxamt,
           t.taxinterestid::int AS taxinterestid,
           t.taxreturnid::int AS taxreturnid,
           j1.tsjtypename::varchar AS tsjtypename,
           taxentity_questionstatusname(t.bankname IS NOT NULL AND t.interestamt IS NOT NULL)::varchar AS questionstatusname,
           taxentity_trafficlightid(t.bankname IS NOT NULL AND t.interestamt IS NOT NULL)::int AS trafficlightid,
           (SELECT y.ynanswername FROM ynanswer y WHERE y.ynanswerid = t.form1099ynanswerid)::varchar AS form1099ynanswername
    FROM taxinterest t
    LEFT JOIN tsjtype j1 ON j1.tsjtypeid = t.tsjtypeid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
      AND t.currencyid IS NULL
    ORDER BY t.taxinterestid
$$;

-- usp_GetTaxInterest_USSimpleList (get-list)
CREATE FUNCTION usp_gettaxinterest_ussimplelist(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, taxinterestfullname varchar, taxinterestid int, taxreturnid int, trafficlightid int)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           NULLIF(concat_ws(' - ', t.bankname, t.bankaccountno), '')::varchar AS taxinterestfullname,
           t.taxinterestid::int AS taxinterestid,
           t.taxreturnid::int AS taxreturnid,
           taxentity_trafficlightid(t.bankname IS NOT NULL AND t.interestamt IS NOT NULL)::int AS trafficlightid
    FROM taxinterest t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
      AND t.currencyid IS NULL
    ORDER BY t.taxinterestid
$$;

-- usp_GetTaxIRAContribution (get-entity)
CREATE FUNCTION usp_gettaxiracontribution(
    p_taxiracontributionid int DEFAULT NULL)
RETURNS TABLE (clientid int, contributionamt numeric, iratypeid int, taxiracontributionid int, taxreturnid int, tsjtypeid int, contributionfullname varchar, inclspouse_isno boolean, prioryearcontributionamt numeric, hasproformadata boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.contributionamt::numeric AS contributionamt,
           t.iratypeid::int AS iratypeid,
           t.taxiracontributionid::int AS taxiracontributionid,
           t.taxreturnid::int AS taxreturnid,
           t.tsjtypeid::int AS tsjtypeid,
           NULLIF(concat_ws(' - ', (SELECT x.iratypename FROM iratype x WHERE x.iratypeid = t.iratypeid), to_char(t.contributionamt, 'FM999,999,999,990.00')), '')::varchar AS contributionfullname,
           COALESCE((SELECT r.inclspouseynanswerid = 2 FROM taxreturn r WHERE r.taxreturnid = t.taxreturnid), false) AS inclspouse_isno,
           (SELECT sum(p.contributionamt) FROM taxiracontribution p JOIN taxreturn pr ON pr.taxreturnid = p.taxreturnid JOIN taxreturn cr ON cr.taxreturnid = t.taxreturnid WHERE pr.clientid = cr.clientid AND pr.taxyear = cr.taxyear - 1 AND p.iratypeid IS NOT DISTINCT FROM t.iratypeid AND p.tsjtypeid IS NOT DISTINCT FROM t.tsjtypeid)::numeric AS prioryearcontributionamt,
           EXISTS (SELECT 1 FROM taxiracontribution p JOIN taxreturn pr ON pr.taxreturnid = p.taxreturnid JOIN taxreturn cr ON cr.taxreturnid = t.taxreturnid WHERE pr.clientid = cr.clientid AND pr.taxyear = cr.taxyear - 1) AS hasproformadata
    FROM taxiracontribution t
    WHERE (p_taxiracontributionid IS NULL OR t.taxiracontributionid = p_taxiracontributionid)
    ORDER BY t.taxiracontributionid
$$;

-- usp_GetTaxIRAContribution_CodeGen (get-list)
CREATE FUNCTION usp_gettaxiracontribution_codegen(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (cchtsjtypename varchar, isactive boolean, isnotactive boolean, pageno varchar, taxreturnid int, rothcontributionamt numeric, traditionalcontributionamt numeric)
LANGUAGE sql STABLE AS $$
    SELECT (SELECT left(x.tsjtypename, 1) FROM tsjtype x WHERE x.tsjtypeid = t.tsjtypeid)::varchar AS cchtsjtypename,
           COALESCE(j1.isactive, false) AS isactive,
           NOT COALESCE(j1.isactive, false) AS isnotactive,
           (row_number() OVER (PARTITION BY t.taxreturnid ORDER BY t.taxiracontributionid))::varchar AS pageno,
           t.taxreturnid::int AS taxreturnid,
           CASE WHEN t.iratypeid = 2 THEN t.contributionamt END::numeric AS rothcontributionamt,
           CASE WHEN t.iratypeid = 1 THEN t.contributionamt END::numeric AS traditionalcontributionamt
    FROM taxiracontribution t
    LEFT JOIN client j1 ON j1.clientid = t.clientid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxiracontributionid
$$;

-- usp_GetTaxIRAContribution_List (get-list)
CREATE FUNCTION usp_gettaxiracontribution_list(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (taxiracontributionid int, taxreturnid int, tsjtypename varchar, questionstatusname varchar, trafficlightid int, contributionamt numeric, iratypename varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.taxiracontributionid::int AS taxiracontributionid,
           t.taxreturnid::int AS taxreturnid,
           j1.tsjtypename::varchar AS tsjtypename,
           taxentity_questionstatusname(t.iratypeid IS NOT NULL AND t.contributionamt IS NOT NULL)::varchar AS questionstatusname,
           taxentity_trafficlightid(t.iratypeid IS NOT NULL AND t.contributionamt IS NOT NULL)::int AS trafficlightid,
           t.contributionamt::numeric AS contributionamt,
           j2.iratypename::varchar AS iratypename
    FROM taxiracontribution t
    LEFT JOIN tsjtype j1 ON j1.tsjtypeid = t.tsjtypeid
    LEFT JOIN iratype j2 ON j2.iratypeid = t.iratypeid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxiracontributionid
$$;

-- usp_GetTaxIRAContribution_SimpleList (get-list)
CREATE FUNCTION usp_gettaxiracontribution_simplelist(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (taxiracontributionid int, taxreturnid int, contributionfullname varchar, clientid int, trafficlightid int)
LANGUAGE sql STABLE AS $$
    SELECT t.taxiracontributionid::int AS taxiracontributionid,
           t.taxreturnid::int AS taxreturnid,
           NULLIF(concat_ws(' - ', (SELECT x.iratypename FROM iratype x WHERE x.iratypeid = t.iratypeid), to_char(t.contributionamt, 'FM999,999,999,990.00')), '')::varchar AS contributionfullname,
           t.clientid::int AS clientid,
           taxentity_trafficlightid(t.iratypeid IS NOT NULL AND t.contributionamt IS NOT NULL)::int AS trafficlightid
    FROM taxiracontribution t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxiracontributionid
$$;

-- usp_GetTaxPayment (get-entity)
CREATE FUNCTION usp_gettaxpayment(
    p_taxpaymentid int DEFAULT NULL)
RETURNS TABLE (currencyid int, taxamt numeric, taxdate date, taxpaymentid int, taxreturnid int, countryid int, usstateid int, exchangerate numeric, usdtaxamt numeric, clientid int, taxpaymentfullname varchar, taxtypeid int, paymentbasistypeid int, taxpaymenttypeid int, tsjtypeid int, taxreturnstatusid_isfinal boolean, taxreturnstatusid_isnotopen boolean, inclspouse_isno boolean, versionno int, isversion2orgreater boolean, taxpaymenttypeid_ispayment boolean, exchangeratetext varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.currencyid::int AS currencyid,
           t.taxamt::numeric AS taxamt,
           t.taxdate::date AS taxdate,
           t.taxpaymentid::int AS taxpaymentid,
           t.taxreturnid::int AS taxreturnid,
           t.countryid::int AS countryid,
           t.usstateid::int AS usstateid,
           taxentity_rate(t.currencyid, t.taxreturnid)::numeric AS exchangerate,
           taxentity_usd(t.taxamt, t.currencyid, t.taxreturnid)::numeric AS usdtaxamt,
           t.clientid::int AS clientid,
           NULLIF(concat_ws(' - ', (SELECT x.taxpaymenttypename FROM taxpaymenttype x WHERE x.taxpaymenttypeid = t.taxpaymenttypeid), to_char(t.taxdate, 'MM/DD/YYYY'), to_char(t.taxamt, 'FM999,999,999,990.00')), '')::varchar AS taxpaymentfullname,
           t.taxtypeid::int AS taxtypeid,
           t.paymentbasistypeid::int AS paymentbasistypeid,
           t.taxpaymenttypeid::int AS taxpaymenttypeid,
           t.tsjtypeid::int AS tsjtypeid,
           COALESCE(j1.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           COALESCE(COALESCE(j1.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           COALESCE((SELECT r.inclspouseynanswerid = 2 FROM taxreturn r WHERE r.taxreturnid = t.taxreturnid), false) AS inclspouse_isno,
           (SELECT s.versionno FROM usp_gettaxreturn_simple(t.taxreturnid) s)::int AS versionno,
           COALESCE(t.isversion2orgreater, false) AS isversion2orgreater,
           COALESCE(t.taxpaymenttypeid = 1, false) AS taxpaymenttypeid_ispayment,
           taxentity_ratetext(t.currencyid, t.taxreturnid)::varchar AS exchangeratetext
    FROM taxpayment t
    LEFT JOIN taxreturn j1 ON j1.taxreturnid = t.taxreturnid
    WHERE (p_taxpaymentid IS NULL OR t.taxpaymentid = p_taxpaymentid)
    ORDER BY t.taxpaymentid
$$;

-- usp_GetTaxPayment_IRSList (get-list)
CREATE FUNCTION usp_gettaxpayment_irslist(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (currencycode varchar, taxamt numeric, taxdate date, taxpaymentid int, taxreturnid int, tsjtypename varchar, paymentbasistypename varchar, taxpaymenttypename varchar)
LANGUAGE sql STABLE AS $$
    SELECT j1.currencycode::varchar AS currencycode,
           t.taxamt::numeric AS taxamt,
           t.taxdate::date AS taxdate,
           t.taxpaymentid::int AS taxpaymentid,
           t.taxreturnid::int AS taxreturnid,
           j2.tsjtypename::varchar AS tsjtypename,
           j3.paymentbasistypename::varchar AS paymentbasistypename,
           j4.taxpaymenttypename::varchar AS taxpaymenttypename
    FROM taxpayment t
    LEFT JOIN currency j1 ON j1.currencyid = t.currencyid
    LEFT JOIN tsjtype j2 ON j2.tsjtypeid = t.tsjtypeid
    LEFT JOIN paymentbasistype j3 ON j3.paymentbasistypeid = t.paymentbasistypeid
    LEFT JOIN taxpaymenttype j4 ON j4.taxpaymenttypeid = t.taxpaymenttypeid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
      AND t.usstateid IS NULL AND t.countryid IS NULL
    ORDER BY t.taxpaymentid
$$;

-- usp_GetTaxPayment_IRSSimpleList (get-list)
CREATE FUNCTION usp_gettaxpayment_irssimplelist(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, taxpaymentfullname varchar, taxpaymentid int, taxreturnid int)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           NULLIF(concat_ws(' - ', (SELECT x.taxpaymenttypename FROM taxpaymenttype x WHERE x.taxpaymenttypeid = t.taxpaymenttypeid), to_char(t.taxdate, 'MM/DD/YYYY'), to_char(t.taxamt, 'FM999,999,999,990.00')), '')::varchar AS taxpaymentfullname,
           t.taxpaymentid::int AS taxpaymentid,
           t.taxreturnid::int AS taxreturnid
    FROM taxpayment t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
      AND t.usstateid IS NULL AND t.countryid IS NULL
    ORDER BY t.taxpaymentid
$$;

-- usp_GetTaxPayment_NonUSList (get-list)
CREATE FUNCTION usp_gettaxpayment_nonuslist(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (currencycode varchar, taxamt numeric, taxdate date, taxpaymentid int, taxreturnid int, taxtypename varchar, tsjtypename varchar, usdtaxamt numeric, countryname varchar, taxpaymenttypename varchar, exchangeratetext varchar)
LANGUAGE sql STABLE AS $$
    SELECT j1.currencycode::varchar AS currencycode,
           t.taxamt::numeric AS taxamt,
           t.taxdate::date AS taxdate,
           t.taxpaymentid::int AS taxpaymentid,
           t.taxreturnid::int AS taxreturnid,
           j2.taxtypename::varchar AS taxtypename,
           j3.tsjtypename::varchar AS tsjtypename,
           taxentity_usd(t.taxamt, t.currencyid, t.taxreturnid)::numeric AS usdtaxamt,
           j4.countryname::varchar AS countryname,
           j5.taxpaymenttypename::varchar AS taxpaymenttypename,
           taxentity_ratetext(t.currencyid, t.taxreturnid)::varchar AS exchangeratetext
    FROM taxpayment t
    LEFT JOIN currency j1 ON j1.currencyid = t.currencyid
    LEFT JOIN taxtype j2 ON j2.taxtypeid = t.taxtypeid
    LEFT JOIN tsjtype j3 ON j3.tsjtypeid = t.tsjtypeid
    LEFT JOIN country j4 ON j4.countryid = t.countryid
    LEFT JOIN taxpaymenttype j5 ON j5.taxpaymenttypeid = t.taxpaymenttypeid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
      AND t.countryid IS NOT NULL
    ORDER BY t.taxpaymentid
$$;

-- usp_GetTaxPayment_NonUSSimpleList (get-list)
CREATE FUNCTION usp_gettaxpayment_nonussimplelist(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, taxpaymentfullname varchar, taxpaymentid int, taxreturnid int)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           NULLIF(concat_ws(' - ', (SELECT x.taxpaymenttypename FROM taxpaymenttype x WHERE x.taxpaymenttypeid = t.taxpaymenttypeid), to_char(t.taxdate, 'MM/DD/YYYY'), to_char(t.taxamt, 'FM999,999,999,990.00')), '')::varchar AS taxpaymentfullname,
           t.taxpaymentid::int AS taxpaymentid,
           t.taxreturnid::int AS taxreturnid
    FROM taxpayment t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
      AND t.countryid IS NOT NULL
    ORDER BY t.taxpaymentid
$$;

-- usp_GetTaxPayment_USEstimateCodeGen (get-list)
CREATE FUNCTION usp_gettaxpayment_usestimatecodegen(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (cchtsjtypename varchar, isirs boolean, isjoint boolean, isspouse boolean, istaxpayer boolean, isusstate boolean, pageno varchar, taxdate1ustext varchar, taxdate2ustext varchar, taxdate3ustext varchar, taxdate4ustext varchar, taxreturnid int, usdtaxamt1 varchar, usdtaxamt2 varchar, usdtaxamt3 varchar, usdtaxamt4 varchar, usstatecode varchar)
LANGUAGE sql STABLE AS $$
    SELECT (SELECT left(x.tsjtypename, 1) FROM tsjtype x WHERE x.tsjtypeid = t.tsjtypeid)::varchar AS cchtsjtypename,
           t.usstateid IS NULL AND t.countryid IS NULL AS isirs,
           COALESCE(t.tsjtypeid = 3, false) AS isjoint,
           COALESCE(t.tsjtypeid = 2, false) AS isspouse,
           COALESCE(t.tsjtypeid = 1, false) AS istaxpayer,
           t.usstateid IS NOT NULL AS isusstate,
           (row_number() OVER (PARTITION BY t.taxreturnid ORDER BY t.taxpaymentid))::varchar AS pageno,
           (SELECT to_char(q.taxdate, 'MM/DD/YYYY') FROM taxpayment q WHERE q.taxreturnid = t.taxreturnid AND q.paymentbasistypeid = 1 AND q.taxtypeid IS NOT DISTINCT FROM t.taxtypeid AND q.usstateid IS NOT DISTINCT FROM t.usstateid AND q.tsjtypeid IS NOT DISTINCT FROM t.tsjtypeid ORDER BY q.taxdate, q.taxpaymentid OFFSET 0 LIMIT 1)::varchar AS taxdate1ustext,
           (SELECT to_char(q.taxdate, 'MM/DD/YYYY') FROM taxpayment q WHERE q.taxreturnid = t.taxreturnid AND q.paymentbasistypeid = 1 AND q.taxtypeid IS NOT DISTINCT FROM t.taxtypeid AND q.usstateid IS NOT DISTINCT FROM t.usstateid AND q.tsjtypeid IS NOT DISTINCT FROM t.tsjtypeid ORDER BY q.taxdate, q.taxpaymentid OFFSET 1 LIMIT 1)::varchar AS taxdate2ustext,
           (SELECT to_char(q.taxdate, 'MM/DD/YYYY') FROM taxpayment q WHERE q.taxreturnid = t.taxreturnid AND q.paymentbasistypeid = 1 AND q.taxtypeid IS NOT DISTINCT FROM t.taxtypeid AND q.usstateid IS NOT DISTINCT FROM t.usstateid AND q.tsjtypeid IS NOT DISTINCT FROM t.tsjtypeid ORDER BY q.taxdate, q.taxpaymentid OFFSET 2 LIMIT 1)::varchar AS taxdate3ustext,
           (SELECT to_char(q.taxdate, 'MM/DD/YYYY') FROM taxpayment q WHERE q.taxreturnid = t.taxreturnid AND q.paymentbasistypeid = 1 AND q.taxtypeid IS NOT DISTINCT FROM t.taxtypeid AND q.usstateid IS NOT DISTINCT FROM t.usstateid AND q.tsjtypeid IS NOT DISTINCT FROM t.tsjtypeid ORDER BY q.taxdate, q.taxpaymentid OFFSET 3 LIMIT 1)::varchar AS taxdate4ustext,
           t.taxreturnid::int AS taxreturnid,
           (SELECT to_char(taxentity_usd(q.taxamt, q.currencyid, q.taxreturnid), 'FM999999999990.00') FROM taxpayment q WHERE q.taxreturnid = t.taxreturnid AND q.paymentbasistypeid = 1 AND q.taxtypeid IS NOT DISTINCT FROM t.taxtypeid AND q.usstateid IS NOT DISTINCT FROM t.usstateid AND q.tsjtypeid IS NOT DISTINCT FROM t.tsjtypeid ORDER BY q.taxdate, q.taxpaymentid OFFSET 0 LIMIT 1)::varchar AS usdtaxamt1,
           (SELECT to_char(taxentity_usd(q.taxamt, q.currencyid, q.taxreturnid), 'FM999999999990.00') FROM taxpayment q WHERE q.taxreturnid = t.taxreturnid AND q.paymentbasistypeid = 1 AND q.taxtypeid IS NOT DISTINCT FROM t.taxtypeid AND q.usstateid IS NOT DISTINCT FROM t.usstateid AND q.tsjtypeid IS NOT DISTINCT FROM t.tsjtypeid ORDER BY q.taxdate, q.taxpaymentid OFFSET 1 LIMIT 1)::varchar AS usdtaxamt2,
           (SELECT to_char(taxentity_usd(q.taxamt, q.currencyid, q.taxreturnid), 'FM999999999990.00') FROM taxpayment q WHERE q.taxreturnid = t.taxreturnid AND q.paymentbasistypeid = 1 AND q.taxtypeid IS NOT DISTINCT FROM t.taxtypeid AND q.usstateid IS NOT DISTINCT FROM t.usstateid AND q.tsjtypeid IS NOT DISTINCT FROM t.tsjtypeid ORDER BY q.taxdate, q.taxpaymentid OFFSET 2 LIMIT 1)::varchar AS usdtaxamt3,
           (SELECT to_char(taxentity_usd(q.taxamt, q.currencyid, q.taxreturnid), 'FM999999999990.00') FROM taxpayment q WHERE q.taxreturnid = t.taxreturnid AND q.paymentbasistypeid = 1 AND q.taxtypeid IS NOT DISTINCT FROM t.taxtypeid AND q.usstateid IS NOT DISTINCT FROM t.usstateid AND q.tsjtypeid IS NOT DISTINCT FROM t.tsjtypeid ORDER BY q.taxdate, q.taxpaymentid OFFSET 3 LIMIT 1)::varchar AS usdtaxamt4,
           j1.usstatecode::varchar AS usstatecode
    FROM taxpayment t
    LEFT JOIN usstate j1 ON j1.usstateid = t.usstateid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxpaymentid
$$;

-- usp_GetTaxPayment_USExtensionCodeGen (get-list)
CREATE FUNCTION usp_gettaxpayment_usextensioncodegen(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (isirs boolean, isspouse boolean, isusstate boolean, taxreturnid int, usstatecode varchar, taxdateustext varchar, usdtaxamt numeric)
LANGUAGE sql STABLE AS $$
    SELECT t.usstateid IS NULL AND t.countryid IS NULL AS isirs,
           COALESCE(t.tsjtypeid = 2, false) AS isspouse,
           t.usstateid IS NOT NULL AS isusstate,
           t.taxreturnid::int AS taxreturnid,
           j1.usstatecode::varchar AS usstatecode,
           to_char(t.taxdate, 'MM/DD/YYYY')::varchar AS taxdateustext,
           taxentity_usd(t.taxamt, t.currencyid, t.taxreturnid)::numeric AS usdtaxamt
    FROM taxpayment t
    LEFT JOIN usstate j1 ON j1.usstateid = t.usstateid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxpaymentid
$$;

-- usp_GetTaxPayment_USStateList (get-list)
CREATE FUNCTION usp_gettaxpayment_usstatelist(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (currencycode varchar, taxamt numeric, taxdate date, taxpaymentid int, taxreturnid int, tsjtypename varchar, usstatename varchar, paymentbasistypename varchar, taxpaymenttypename varchar)
LANGUAGE sql STABLE AS $$
    SELECT j1.currencycode::varchar AS currencycode,
           t.taxamt::numeric AS taxamt,
           t.taxdate::date AS taxdate,
           t.taxpaymentid::int AS taxpaymentid,
           t.taxreturnid::int AS taxreturnid,
           j2.tsjtypename::varchar AS tsjtypename,
           j3.usstatename::varchar AS usstatename,
           j4.paymentbasistypename::varchar AS paymentbasistypename,
           j5.taxpaymenttypename::varchar AS taxpaymenttypename
    FROM taxpayment t
    LEFT JOIN currency j1 ON j1.currencyid = t.currencyid
    LEFT JOIN tsjtype j2 ON j2.tsjtypeid = t.tsjtypeid
    LEFT JOIN usstate j3 ON j3.usstateid = t.usstateid
    LEFT JOIN paymentbasistype j4 ON j4.paymentbasistypeid = t.paymentbasistypeid
    LEFT JOIN taxpaymenttype j5 ON j5.taxpaymenttypeid = t.taxpaymenttypeid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
      AND t.usstateid IS NOT NULL
    ORDER BY t.taxpaymentid
$$;

-- usp_GetTaxPayment_USStatePriorYearBalanceCodeGen (get-list)
CREATE FUNCTION usp_gettaxpayment_usstateprioryearbalancecodegen(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (cchtsjtypename varchar, taxreturnid int, usdtaxamt numeric, usstatecode varchar)
LANGUAGE sql STABLE AS $$
    SELECT (SELECT left(x.tsjtypename, 1) FROM tsjtype x WHERE x.tsjtypeid = t.tsjtypeid)::varchar AS cchtsjtypename,
           t.taxreturnid::int AS taxreturnid,
           taxentity_usd(t.taxamt, t.currencyid, t.taxreturnid)::numeric AS usdtaxamt,
           j1.usstatecode::varchar AS usstatecode
    FROM taxpayment t
    LEFT JOIN usstate j1 ON j1.usstateid = t.usstateid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxpaymentid
$$;

-- usp_GetTaxPayment_USStateRefundCodeGen (get-list)
CREATE FUNCTION usp_gettaxpayment_usstaterefundcodegen(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (cchtsjtypename varchar, pageno varchar, taxreturnid int, usdtaxamt numeric, usstatecode varchar)
LANGUAGE sql STABLE AS $$
    SELECT (SELECT left(x.tsjtypename, 1) FROM tsjtype x WHERE x.tsjtypeid = t.tsjtypeid)::varchar AS cchtsjtypename,
           (row_number() OVER (PARTITION BY t.taxreturnid ORDER BY t.taxpaymentid))::varchar AS pageno,
           t.taxreturnid::int AS taxreturnid,
           taxentity_usd(t.taxamt, t.currencyid, t.taxreturnid)::numeric AS usdtaxamt,
           j1.usstatecode::varchar AS usstatecode
    FROM taxpayment t
    LEFT JOIN usstate j1 ON j1.usstateid = t.usstateid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxpaymentid
$$;

-- usp_GetTaxPayment_USStateSimpleList (get-list)
CREATE FUNCTION usp_gettaxpayment_usstatesimplelist(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, taxpaymentfullname varchar, taxpaymentid int, taxreturnid int)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           NULLIF(concat_ws(' - ', (SELECT x.taxpaymenttypename FROM taxpaymenttype x WHERE x.taxpaymenttypeid = t.taxpaymenttypeid), to_char(t.taxdate, 'MM/DD/YYYY'), to_char(t.taxamt, 'FM999,999,999,990.00')), '')::varchar AS taxpaymentfullname,
           t.taxpaymentid::int AS taxpaymentid,
           t.taxreturnid::int AS taxreturnid
    FROM taxpayment t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
      AND t.usstateid IS NOT NULL
    ORDER BY t.taxpaymentid
$$;

-- usp_GetTaxPeriod (get-entity)
CREATE FUNCTION usp_gettaxperiod(
    p_taxperiodid int DEFAULT NULL)
RETURNS TABLE (taxperiodid int, taxperiodname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.taxperiodid::int AS taxperiodid,
           t.taxperiodname::varchar AS taxperiodname
    FROM taxperiod t
    WHERE (p_taxperiodid IS NULL OR t.taxperiodid = p_taxperiodid)
    ORDER BY t.taxperiodid
$$;

-- usp_GetTaxPFIC (get-entity)
CREATE FUNCTION usp_gettaxpfic(
    p_taxpficid int DEFAULT NULL)
RETURNS TABLE (accountref varchar, acquireddate date, additionalnoofunits numeric, additionalvalue numeric, additionalynanswerid int, additiondate date, addressid int, countryid int, currencyid int, distributionamt numeric, distributiondate date, endofyearvalue numeric, firstyearacquiredynanswerid int, firstyearfilingynanswerid int, firstyeartradedynanswerid int, form8621filedynanswerid int, marktomarketynanswerid int, pficdesc varchar, pficname varchar, qefforeignpartnershipynanswerid int, qefynanswerid int, saleincapitalgainynanswerid int, soldynanswerid int, startofyearnoofunits numeric, startofyearvalue numeric, taxpficid int, taxreturnid int, tsjtypeid int, unreversediinclusionynanswerid int, fulladdress varchar, taxreturnstatusid_isfinal boolean, taxreturnstatusid_isnotopen boolean, taxpficfullname varchar, hasaddressid boolean, hasnoaddressid boolean, clientid int, enddate date, startdate date, pastdistributionyear1amt numeric, pastdistributionyear2amt numeric, pastdistributionyear3amt numeric, inclspouse_isno boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.accountref::varchar AS accountref,
           t.acquireddate::date AS acquireddate,
           t.additionalnoofunits::numeric AS additionalnoofunits,
           t.additionalvalue::numeric AS additionalvalue,
           t.additionalynanswerid::int AS additionalynanswerid,
           t.additiondate::date AS additiondate,
           t.addressid::int AS addressid,
           t.countryid::int AS countryid,
           t.currencyid::int AS currencyid,
           t.distributionamt::numeric AS distributionamt,
           t.distributiondate::date AS distributiondate,
           t.endofyearvalue::numeric AS endofyearvalue,
           t.firstyearacquiredynanswerid::int AS firstyearacquiredynanswerid,
           t.firstyearfilingynanswerid::int AS firstyearfilingynanswerid,
           t.firstyeartradedynanswerid::int AS firstyeartradedynanswerid,
           t.form8621filedynanswerid::int AS form8621filedynanswerid,
           t.marktomarketynanswerid::int AS marktomarketynanswerid,
           t.pficdesc::varchar AS pficdesc,
           t.pficname::varchar AS pficname,
           t.qefforeignpartnershipynanswerid::int AS qefforeignpartnershipynanswerid,
           t.qefynanswerid::int AS qefynanswerid,
           t.saleincapitalgainynanswerid::int AS saleincapitalgainynanswerid,
           t.soldynanswerid::int AS soldynanswerid,
           t.startofyearnoofunits::numeric AS startofyearnoofunits,
           t.startofyearvalue::numeric AS startofyearvalue,
           t.taxpficid::int AS taxpficid,
           t.taxreturnid::int AS taxreturnid,
           t.tsjtypeid::int AS tsjtypeid,
           t.unreversediinclusionynanswerid::int AS unreversediinclusionynanswerid,
           taxentity_address(t.addressid, true)::varchar AS fulladdress,
           COALESCE(j1.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           COALESCE(COALESCE(j1.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           t.pficname::varchar AS taxpficfullname,
           t.addressid IS NOT NULL AS hasaddressid,
           t.addressid IS NULL AS hasnoaddressid,
           t.clientid::int AS clientid,
           t.enddate::date AS enddate,
           t.startdate::date AS startdate,
           t.pastdistributionyear1amt::numeric AS pastdistributionyear1amt,
           t.pastdistributionyear2amt::numeric AS pastdistributionyear2amt,
           t.pastdistributionyear3amt::numeric AS pastdistributionyear3amt,
           COALESCE((SELECT r.inclspouseynanswerid = 2 FROM taxreturn r WHERE r.taxreturnid = t.taxreturnid), false) AS inclspouse_isno
    FROM taxpfic t
    LEFT JOIN taxreturn j1 ON j1.taxreturnid = t.taxreturnid
    WHERE (p_taxpficid IS NULL OR t.taxpficid = p_taxpficid)
    ORDER BY t.taxpficid
$$;

-- usp_GetTaxPFIC_List (get-list)
CREATE FUNCTION usp_gettaxpfic_list(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (accountref varchar, pficname varchar, taxpficid int, taxreturnid int, countryname varchar, tsjtypename varchar, currencycode varchar, questionstatusname varchar, trafficlightid int)
LANGUAGE sql STABLE AS $$
    SELECT t.accountref::varchar AS accountref,
           t.pficname::varchar AS pficname,
           t.taxpficid::int AS taxpficid,
           t.taxreturnid::int AS taxreturnid,
           j1.countryname::varchar AS countryname,
           j2.tsjtypename::varchar AS tsjtypename,
           j3.currencycode::varchar AS currencycode,
           taxentity_questionstatusname(t.pficname IS NOT NULL AND t.endofyearvalue IS NOT NULL)::varchar AS questionstatusname,
           taxentity_trafficlightid(t.pficname IS NOT NULL AND t.endofyearvalue IS NOT NULL)::int AS trafficlightid
    FROM taxpfic t
    LEFT JOIN country j1 ON j1.countryid = t.countryid
    LEFT JOIN tsjtype j2 ON j2.tsjtypeid = t.tsjtypeid
    LEFT JOIN currency j3 ON j3.currencyid = t.currencyid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxpficid
$$;

-- usp_GetTaxPFIC_SimpleList (get-list)
CREATE FUNCTION usp_gettaxpfic_simplelist(
    p_taxpficid int DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL,
    p_saleincapitalgain_isno boolean DEFAULT NULL)
RETURNS TABLE (clientid int, taxpficid int, taxreturnid int, taxreturnstatusid_isfinal boolean, taxpficfullname varchar, marktomarket_isnotno boolean, marktomarket_isno boolean, saleincapitalgain_isno boolean, taxreturnstatusid_isnotopen boolean, trafficlightid int)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.taxpficid::int AS taxpficid,
           t.taxreturnid::int AS taxreturnid,
           COALESCE(j1.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           t.pficname::varchar AS taxpficfullname,
           COALESCE(t.marktomarketynanswerid IS DISTINCT FROM 2, false) AS marktomarket_isnotno,
           COALESCE(t.marktomarketynanswerid = 2, false) AS marktomarket_isno,
           COALESCE(t.saleincapitalgainynanswerid = 2, false) AS saleincapitalgain_isno,
           COALESCE(COALESCE(j1.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           taxentity_trafficlightid(t.pficname IS NOT NULL AND t.endofyearvalue IS NOT NULL)::int AS trafficlightid
    FROM taxpfic t
    LEFT JOIN taxreturn j1 ON j1.taxreturnid = t.taxreturnid
    WHERE (p_taxpficid IS NULL OR t.taxpficid = p_taxpficid)
      AND (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxpficid
$$;

-- usp_GetTaxPFICSale (get-entity)
CREATE FUNCTION usp_gettaxpficsale(
    p_taxpficsaleid int DEFAULT NULL)
RETURNS TABLE (clientid int, purchasevalue numeric, saledate date, salenoofunits numeric, salevalue numeric, soldinfullynanswerid int, taxpficid int, taxpficsaleid int, taxreturnid int, taxreturnstatusid_isfinal boolean, taxreturnstatusid_isnotopen boolean, taxpficsalefullname varchar, marktomarket_isnotno boolean, marktomarket_isno boolean, taxpficfullname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.purchasevalue::numeric AS purchasevalue,
           t.saledate::date AS saledate,
           t.salenoofunits::numeric AS salenoofunits,
           t.salevalue::numeric AS salevalue,
           t.soldinfullynanswerid::int AS soldinfullynanswerid,
           t.taxpficid::int AS taxpficid,
           t.taxpficsaleid::int AS taxpficsaleid,
           t.taxreturnid::int AS taxreturnid,
           COALESCE(j1.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           COALESCE(COALESCE(j1.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           NULLIF(concat_ws(' - ', (SELECT p.pficname FROM taxpfic p WHERE p.taxpficid = t.taxpficid), to_char(t.saledate, 'MM/DD/YYYY')), '')::varchar AS taxpficsalefullname,
           (SELECT p.marktomarketynanswerid FROM taxpfic p WHERE p.taxpficid = t.taxpficid) IS DISTINCT FROM 2 AS marktomarket_isnotno,
           COALESCE((SELECT p.marktomarketynanswerid FROM taxpfic p WHERE p.taxpficid = t.taxpficid) = 2, false) AS marktomarket_isno,
           NULLIF(concat_ws(' - ', (SELECT p.pficname FROM taxpfic p WHERE p.taxpficid = t.taxpficid), to_char(t.saledate, 'MM/DD/YYYY')), '')::varchar AS taxpficfullname
    FROM taxpficsale t
    LEFT JOIN taxreturn j1 ON j1.taxreturnid = t.taxreturnid
    WHERE (p_taxpficsaleid IS NULL OR t.taxpficsaleid = p_taxpficsaleid)
    ORDER BY t.taxpficsaleid
$$;

-- usp_GetTaxPFICSale_List (get-list)
CREATE FUNCTION usp_gettaxpficsale_list(
    p_taxpficid int DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (purchasevalue numeric, saledate date, salenoofunits numeric, salevalue numeric, taxpficid int, taxpficsaleid int, taxreturnid int, soldinfull_ynanswername varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.purchasevalue::numeric AS purchasevalue,
           t.saledate::date AS saledate,
           t.salenoofunits::numeric AS salenoofunits,
           t.salevalue::numeric AS salevalue,
           t.taxpficid::int AS taxpficid,
           t.taxpficsaleid::int AS taxpficsaleid,
           t.taxreturnid::int AS taxreturnid,
           (SELECT y.ynanswername FROM ynanswer y WHERE y.ynanswerid = t.soldinfullynanswerid)::varchar AS soldinfull_ynanswername
    FROM taxpficsale t
    WHERE (p_taxpficid IS NULL OR t.taxpficid = p_taxpficid)
      AND (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxpficsaleid
$$;

-- usp_GetTaxPFICSale_SimpleList (get-list)
CREATE FUNCTION usp_gettaxpficsale_simplelist(
    p_taxpficid int DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, taxpficid int, taxpficsaleid int, taxreturnid int, taxpficsalefullname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.taxpficid::int AS taxpficid,
           t.taxpficsaleid::int AS taxpficsaleid,
           t.taxreturnid::int AS taxreturnid,
           NULLIF(concat_ws(' - ', (SELECT p.pficname FROM taxpfic p WHERE p.taxpficid = t.taxpficid), to_char(t.saledate, 'MM/DD/YYYY')), '')::varchar AS taxpficsalefullname
    FROM taxpficsale t
    WHERE (p_taxpficid IS NULL OR t.taxpficid = p_taxpficid)
      AND (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxpficsaleid
$$;

-- usp_GetTaxProperty (get-entity)
CREATE FUNCTION usp_gettaxproperty(
    p_taxpropertyid int DEFAULT NULL)
RETURNS TABLE (converttorentdate date, currentvalue numeric, landvalue numeric, otherincomeamt numeric, ownershippercent numeric, propertyaddressid int, purchaseprice numeric, rentamt numeric, rentdays int, residentdays int, sharedownershipynanswerid int, taxpropertyid int, taxreturnid int, propertyshortaddress varchar, currencyid int, otherrelationshiptext varchar, taxrelationshipid int, propertyfulladdress varchar, clientid int, everrentedynanswerid int, countryid_isuk boolean, propertyimprovementynanswerid int, tsjtypeid int, propertyexpensedocynanswerid int, versionno int, hasbeenrented boolean, inclspouse_isno boolean, taxreturnstatusid_isfinal boolean, taxreturnstatusid_isnotopen boolean, propertyexpenseynanswerid int, isversion1 boolean, hasnopropertyaddressid boolean, haspropertyaddressid boolean, usdcurrentvalue numeric, usdlandvalue numeric, usdotherincomeamt numeric, usdpurchaseprice numeric, usdrentamt numeric, prioryearotherincomeamtusd numeric, prioryearrentamtusd numeric, hasproformadata boolean, hasbeenrentedandnoproformadata boolean, exchangerate numeric, purchasedate date, compositeconverttorentexchangeratedatetext varchar, compositepurchaseexchangeratedatetext varchar, exchangeratetext varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.converttorentdate::date AS converttorentdate,
           t.currentvalue::numeric AS currentvalue,
           t.landvalue::numeric AS landvalue,
           t.otherincomeamt::numeric AS otherincomeamt,
           t.ownershippercent::numeric AS ownershippercent,
           t.propertyaddressid::int AS propertyaddressid,
           t.purchaseprice::numeric AS purchaseprice,
           t.rentamt::numeric AS rentamt,
           t.rentdays::int AS rentdays,
           t.residentdays::int AS residentdays,
           t.sharedownershipynanswerid::int AS sharedownershipynanswerid,
           t.taxpropertyid::int AS taxpropertyid,
           t.taxreturnid::int AS taxreturnid,
           taxentity_address(t.propertyaddressid, false)::varchar AS propertyshortaddress,
           t.currencyid::int AS currencyid,
           t.otherrelationshiptext::varchar AS otherrelationshiptext,
           t.taxrelationshipid::int AS taxrelationshipid,
           taxentity_address(t.propertyaddressid, true)::varchar AS propertyfulladdress,
           t.clientid::int AS clientid,
           t.everrentedynanswerid::int AS everrentedynanswerid,
           COALESCE((SELECT c.isuk FROM address a JOIN country c ON c.countryid = a.countryid WHERE a.addressid = t.propertyaddressid), false) AS countryid_isuk,
           t.propertyimprovementynanswerid::int AS propertyimprovementynanswerid,
           t.tsjtypeid::int AS tsjtypeid,
           t.propertyexpensedocynanswerid::int AS propertyexpensedocynanswerid,
           (SELECT s.versionno FROM usp_gettaxreturn_simple(t.taxreturnid) s)::int AS versionno,
           COALESCE(t.everrentedynanswerid = 1, false) AS hasbeenrented,
           COALESCE((SELECT r.inclspouseynanswerid = 2 FROM taxreturn r WHERE r.taxreturnid = t.taxreturnid), false) AS inclspouse_isno,
           COALESCE(j1.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           COALESCE(COALESCE(j1.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           t.propertyexpenseynanswerid::int AS propertyexpenseynanswerid,
           COALESCE(t.isversion1, false) AS isversion1,
           t.propertyaddressid IS NULL AS hasnopropertyaddressid,
           t.propertyaddressid IS NOT NULL AS haspropertyaddressid,
           taxentity_usd(t.currentvalue, t.currencyid, t.taxreturnid, t.converttorentdate)::numeric AS usdcurrentvalue,
           taxentity_usd(t.landvalue, t.currencyid, t.taxreturnid, t.converttorentdate)::numeric AS usdlandvalue,
           taxentity_usd(t.otherincomeamt, t.currencyid, t.taxreturnid)::numeric AS usdotherincomeamt,
           taxentity_usd(t.purchaseprice, t.currencyid, t.taxreturnid, t.purchasedate)::numeric AS usdpurchaseprice,
           taxentity_usd(t.rentamt, t.currencyid, t.taxreturnid)::numeric AS usdrentamt,
           (SELECT sum(taxentity_usd(p.otherincomeamt, p.currencyid, p.taxreturnid)) FROM taxproperty p JOIN taxreturn pr ON pr.taxreturnid = p.taxreturnid JOIN taxreturn cr ON cr.taxreturnid = t.taxreturnid WHERE pr.clientid = cr.clientid AND pr.taxyear = cr.taxyear - 1 AND p.tsjtypeid IS NOT DISTINCT FROM t.tsjtypeid AND p.entityid IS NOT DISTINCT FROM t.entityid)::numeric AS prioryearotherincomeamtusd,
           (SELECT sum(taxentity_usd(p.rentamt, p.currencyid, p.taxreturnid)) FROM taxproperty p JOIN taxreturn pr ON pr.taxreturnid = p.taxreturnid JOIN taxreturn cr ON cr.taxreturnid = t.taxreturnid WHERE pr.clientid = cr.clientid AND pr.taxyear = cr.taxyear - 1 AND p.tsjtypeid IS NOT DISTINCT FROM t.tsjtypeid AND p.entityid IS NOT DISTINCT FROM t.entityid)::numeric AS prioryearrentamtusd,
           EXISTS (SELECT 1 FROM taxproperty p JOIN taxreturn pr ON pr.taxreturnid = p.taxreturnid JOIN taxreturn cr ON cr.taxreturnid = t.taxreturnid WHERE pr.clientid = cr.clientid AND pr.taxyear = cr.taxyear - 1) AS hasproformadata,
           COALESCE(t.everrentedynanswerid = 1, false) AND NOT EXISTS (SELECT 1 FROM taxproperty p JOIN taxreturn pr ON pr.taxreturnid = p.taxreturnid JOIN taxreturn cr ON cr.taxreturnid = t.taxreturnid WHERE pr.clientid = cr.clientid AND pr.taxyear = cr.taxyear - 1) AS hasbeenrentedandnoproformadata,
           taxentity_rate(t.currencyid, t.taxreturnid)::numeric AS exchangerate,
           t.purchasedate::date AS purchasedate,
           taxentity_ratetext(t.currencyid, t.taxreturnid, t.converttorentdate)::varchar AS compositeconverttorentexchangeratedatetext,
           taxentity_ratetext(t.currencyid, t.taxreturnid, t.purchasedate)::varchar AS compositepurchaseexchangeratedatetext,
           taxentity_ratetext(t.currencyid, t.taxreturnid)::varchar AS exchangeratetext
    FROM taxproperty t
    LEFT JOIN taxreturn j1 ON j1.taxreturnid = t.taxreturnid
    WHERE (p_taxpropertyid IS NULL OR t.taxpropertyid = p_taxpropertyid)
    ORDER BY t.taxpropertyid
$$;

-- usp_GetTaxProperty_CodeGen (get-list)
CREATE FUNCTION usp_gettaxproperty_codegen(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (advertisingusdexpenseamt numeric, automobileandtravelusdexpenseamt numeric, cchexchangerate numeric, cleaningandmaintenanceusdexpenseamt numeric, converttorentdateustext varchar, county varchar, haslandvalue boolean, hasotherincome boolean, hastaxpropertyexpenseother boolean, insuranceusdexpenseamt numeric, legalandprofessionalfeesusdexpenseamt numeric, managementfeesusdexpenseamt numeric, postcode varchar, suppliesusdexpenseamt numeric, taxesandlicensesusdexpenseamt numeric, taxpropertyid int, taxreturnid int, town varchar, usdbuildingvalue numeric, usdlandvalue numeric, usdotherincomeamt numeric, usdrentamt numeric, utilitiesusdexpenseamt numeric, entityid int, cchtaxcountrycode varchar, isus boolean, streetaddress varchar, usstatecode varchar, liferate numeric, rentdays int, ownershippercent numeric, currencycode varchar, entityid_8858 varchar, isnonus boolean, functionalcurrencyincomeamt numeric, functionalcurrencynetincomeamt numeric, totalfunctionalcurrencyexpenseamt numeric, usdpurchaseprice numeric, cchcurrencytext varchar, nonusmortgageinterestusdexpenseamt numeric, otherinterestusdexpenseamt numeric, usmortgageinterestusdexpenseamt numeric, isactive boolean, isnotactive boolean, hasproformadata boolean, haspropertyimprovementornoproformadata boolean, cchtsjtypename varchar, commissionsusdexpenseamt numeric, repairsusdexpenseamt numeric, exchangerate numeric)
LANGUAGE sql STABLE AS $$
    SELECT (SELECT sum(taxentity_usd(e.expenseamt, e.currencyid, e.taxreturnid)) FROM taxpropertyexpense e JOIN expensetype x ON x.expensetypeid = e.expensetypeid WHERE e.taxpropertyid = t.taxpropertyid AND lower(regexp_replace(x.expensetypename, '[^A-Za-z]', '', 'g')) = 'advertising')::numeric AS advertisingusdexpenseamt,
           (SELECT sum(taxentity_usd(e.expenseamt, e.currencyid, e.taxreturnid)) FROM taxpropertyexpense e JOIN expensetype x ON x.expensetypeid = e.expensetypeid WHERE e.taxpropertyid = t.taxpropertyid AND lower(regexp_replace(x.expensetypename, '[^A-Za-z]', '', 'g')) = 'automobileandtravel')::numeric AS automobileandtravelusdexpenseamt,
           taxentity_rate(t.currencyid, t.taxreturnid)::numeric AS cchexchangerate,
           (SELECT sum(taxentity_usd(e.expenseamt, e.currencyid, e.taxreturnid)) FROM taxpropertyexpense e JOIN expensetype x ON x.expensetypeid = e.expensetypeid WHERE e.taxpropertyid = t.taxpropertyid AND lower(regexp_replace(x.expensetypename, '[^A-Za-z]', '', 'g')) = 'cleaningandmaintenance')::numeric AS cleaningandmaintenanceusdexpenseamt,
           to_char(t.converttorentdate, 'MM/DD/YYYY')::varchar AS converttorentdateustext,
           (SELECT a.county FROM address a WHERE a.addressid = t.propertyaddressid)::varchar AS county,
           COALESCE(t.landvalue <> 0, false) AS haslandvalue,
           COALESCE(t.otherincomeamt <> 0, false) AS hasotherincome,
           EXISTS (SELECT 1 FROM taxpropertyexpense e JOIN expensetype x ON x.expensetypeid = e.expensetypeid WHERE e.taxpropertyid = t.taxpropertyid AND x.isother) AS hastaxpropertyexpenseother,
           (SELECT sum(taxentity_usd(e.expenseamt, e.currencyid, e.taxreturnid)) FROM taxpropertyexpense e JOIN expensetype x ON x.expensetypeid = e.expensetypeid WHERE e.taxpropertyid = t.taxpropertyid AND lower(regexp_replace(x.expensetypename, '[^A-Za-z]', '', 'g')) = 'insurance')::numeric AS insuranceusdexpenseamt,
           (SELECT sum(taxentity_usd(e.expenseamt, e.currencyid, e.taxreturnid)) FROM taxpropertyexpense e JOIN expensetype x ON x.expensetypeid = e.expensetypeid WHERE e.taxpropertyid = t.taxpropertyid AND lower(regexp_replace(x.expensetypename, '[^A-Za-z]', '', 'g')) = 'legalandprofessionalfees')::numeric AS legalandprofessionalfeesusdexpenseamt,
           (SELECT sum(taxentity_usd(e.expenseamt, e.currencyid, e.taxreturnid)) FROM taxpropertyexpense e JOIN expensetype x ON x.expensetypeid = e.expensetypeid WHERE e.taxpropertyid = t.taxpropertyid AND lower(regexp_replace(x.expensetypename, '[^A-Za-z]', '', 'g')) = 'managementfees')::numeric AS managementfeesusdexpenseamt,
           (SELECT a.postcode FROM address a WHERE a.addressid = t.propertyaddressid)::varchar AS postcode,
           (SELECT sum(taxentity_usd(e.expenseamt, e.currencyid, e.taxreturnid)) FROM taxpropertyexpense e JOIN expensetype x ON x.expensetypeid = e.expensetypeid WHERE e.taxpropertyid = t.taxpropertyid AND lower(regexp_replace(x.expensetypename, '[^A-Za-z]', '', 'g')) = 'supplies')::numeric AS suppliesusdexpenseamt,
           (SELECT sum(taxentity_usd(e.expenseamt, e.currencyid, e.taxreturnid)) FROM taxpropertyexpense e JOIN expensetype x ON x.expensetypeid = e.expensetypeid WHERE e.taxpropertyid = t.taxpropertyid AND lower(regexp_replace(x.expensetypename, '[^A-Za-z]', '', 'g')) = 'taxesandlicenses')::numeric AS taxesandlicensesusdexpenseamt,
           t.taxpropertyid::int AS taxpropertyid,
           t.taxreturnid::int AS taxreturnid,
           (SELECT a.town FROM address a WHERE a.addressid = t.propertyaddressid)::varchar AS town,
           taxentity_usd(t.purchaseprice, t.currencyid, t.taxreturnid, t.purchasedate) - COALESCE(taxentity_usd(t.landvalue, t.currencyid, t.taxreturnid, t.purchasedate), 0)::numeric AS usdbuildingvalue,
           taxentity_usd(t.landvalue, t.currencyid, t.taxreturnid, t.converttorentdate)::numeric AS usdlandvalue,
           taxentity_usd(t.otherincomeamt, t.currencyid, t.taxreturnid)::numeric AS usdotherincomeamt,
           taxentity_usd(t.rentamt, t.currencyid, t.taxreturnid)::numeric AS usdrentamt,
           (SELECT sum(taxentity_usd(e.expenseamt, e.currencyid, e.taxreturnid)) FROM taxpropertyexpense e JOIN expensetype x ON x.expensetypeid = e.expensetypeid WHERE e.taxpropertyid = t.taxpropertyid AND lower(regexp_replace(x.expensetypename, '[^A-Za-z]', '', 'g')) = 'utilities')::numeric AS utilitiesusdexpenseamt,
           t.entityid::int AS entityid,
           (SELECT c.cchtaxcountrycode FROM address a JOIN country c ON c.countryid = a.countryid WHERE a.addressid = t.propertyaddressid)::varchar AS cchtaxcountrycode,
           COALESCE((SELECT c.isus FROM address a JOIN country c ON c.countryid = a.countryid WHERE a.addressid = t.propertyaddressid), false) AS isus,
           (SELECT concat_ws(' ', a.apartmentno, a.streetaddress) FROM address a WHERE a.addressid = t.propertyaddressid)::varchar AS streetaddress,
           (SELECT s.usstatecode FROM address a JOIN usstate s ON s.usstateid = a.usstateid WHERE a.addressid = t.propertyaddressid)::varchar AS usstatecode,
           CASE WHEN (SELECT c.isus FROM address a JOIN country c ON c.countryid = a.countryid WHERE a.addressid = t.propertyaddressid) THEN 27.5 ELSE 30 END::numeric AS liferate,
           t.rentdays::int AS rentdays,
           t.ownershippercent::numeric AS ownershippercent,
           j1.currencycode::varchar AS currencycode,
           t.entityid::varchar AS entityid_8858,
           NOT COALESCE((SELECT c.isus FROM address a JOIN country c ON c.countryid = a.countryid WHERE a.addressid = t.propertyaddressid), false) AS isnonus,
           COALESCE(t.rentamt, 0) + COALESCE(t.otherincomeamt, 0)::numeric AS functionalcurrencyincomeamt,
           COALESCE(t.rentamt, 0) + COALESCE(t.otherincomeamt, 0) - COALESCE((SELECT sum(e.expenseamt) FROM taxpropertyexpense e WHERE e.taxpropertyid = t.taxpropertyid), 0)::numeric AS functionalcurrencynetincomeamt,
           (SELECT sum(e.expenseamt) FROM taxpropertyexpense e WHERE e.taxpropertyid = t.taxpropertyid)::numeric AS totalfunctionalcurrencyexpenseamt,
           taxentity_usd(t.purchaseprice, t.currencyid, t.taxreturnid, t.purchasedate)::numeric AS usdpurchaseprice,
           j1.cchcurrencytext::varchar AS cchcurrencytext,
           (SELECT sum(taxentity_usd(e.expenseamt, e.currencyid, e.taxreturnid)) FROM taxpropertyexpense e JOIN expensetype x ON x.expensetypeid = e.expensetypeid WHERE e.taxpropertyid = t.taxpropertyid AND lower(regexp_replace(x.expensetypename, '[^A-Za-z]', '', 'g')) = 'nonusmortgageinterest')::numeric AS nonusmortgageinterestusdexpenseamt,
           (SELECT sum(taxentity_usd(e.expenseamt, e.currencyid, e.taxreturnid)) FROM taxpropertyexpense e JOIN expensetype x ON x.expensetypeid = e.expensetypeid WHERE e.taxpropertyid = t.taxpropertyid AND lower(regexp_replace(x.expensetypename, '[^A-Za-z]', '', 'g')) = 'otherinterest')::numeric AS otherinterestusdexpenseamt,
           (SELECT sum(taxentity_usd(e.expenseamt, e.currencyid, e.taxreturnid)) FROM taxpropertyexpense e JOIN expensetype x ON x.expensetypeid = e.expensetypeid WHERE e.taxpropertyid = t.taxpropertyid AND lower(regexp_replace(x.expensetypename, '[^A-Za-z]', '', 'g')) = 'usmortgageinterest')::numeric AS usmortgageinterestusdexpenseamt,
           COALESCE(j2.isactive, false) AS isactive,
           NOT COALESCE(j2.isactive, false) AS isnotactive,
           EXISTS (SELECT 1 FROM taxproperty p JOIN taxreturn pr ON pr.taxreturnid = p.taxreturnid JOIN taxreturn cr ON cr.taxreturnid = t.taxreturnid WHERE pr.clientid = cr.clientid AND pr.taxyear = cr.taxyear - 1) AS hasproformadata,
           (COALESCE(t.propertyimprovementynanswerid = 1, false) OR NOT EXISTS (SELECT 1 FROM taxproperty p JOIN taxreturn pr ON pr.taxreturnid = p.taxreturnid JOIN taxreturn cr ON cr.taxreturnid = t.taxreturnid WHERE pr.clientid = cr.clientid AND pr.taxyear = cr.taxyear - 1)) AS haspropertyimprovementornoproformadata,
           (SELECT left(x.tsjtypename, 1) FROM tsjtype x WHERE x.tsjtypeid = t.tsjtypeid)::varchar AS cchtsjtypename,
           (SELECT sum(taxentity_usd(e.expenseamt, e.currencyid, e.taxreturnid)) FROM taxpropertyexpense e JOIN expensetype x ON x.expensetypeid = e.expensetypeid WHERE e.taxpropertyid = t.taxpropertyid AND lower(regexp_replace(x.expensetypename, '[^A-Za-z]', '', 'g')) = 'commissions')::numeric AS commissionsusdexpenseamt,
           (SELECT sum(taxentity_usd(e.expenseamt, e.currencyid, e.taxreturnid)) FROM taxpropertyexpense e JOIN expensetype x ON x.expensetypeid = e.expensetypeid WHERE e.taxpropertyid = t.taxpropertyid AND lower(regexp_replace(x.expensetypename, '[^A-Za-z]', '', 'g')) = 'repairs')::numeric AS repairsusdexpenseamt,
           taxentity_rate(t.currencyid, t.taxreturnid)::numeric AS exchangerate
    FROM taxproperty t
    LEFT JOIN currency j1 ON j1.currencyid = t.currencyid
    LEFT JOIN client j2 ON j2.clientid = t.clientid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxpropertyid
$$;

-- usp_GetTaxProperty_GridList (get-list)
CREATE FUNCTION usp_gettaxproperty_gridlist(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, currencycode varchar, currentvalue numeric, landvalue numeric, otherincomeamt numeric, propertyexpensedocynanswerid_ynanswername varchar, propertyexpenseynanswerid_ynanswername varchar, propertyshortaddress varchar, purchaseprice numeric, rentamt numeric, taxpropertyid int, taxreturnid int, tsjtypename varchar, usdcurrentvalue numeric, usdlandvalue numeric, usdotherincomeamt numeric, usdpurchaseprice numeric, usdrentamt numeric, questionstatusname varchar, trafficlightid int, compositeconverttorentexchangeratedatetext varchar, compositepurchaseexchangeratedatetext varchar, exchangeratetext varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           j1.currencycode::varchar AS currencycode,
           t.currentvalue::numeric AS currentvalue,
           t.landvalue::numeric AS landvalue,
           t.otherincomeamt::numeric AS otherincomeamt,
           (SELECT y.ynanswername FROM ynanswer y WHERE y.ynanswerid = t.propertyexpensedocynanswerid)::varchar AS propertyexpensedocynanswerid_ynanswername,
           (SELECT y.ynanswername FROM ynanswer y WHERE y.ynanswerid = t.propertyexpenseynanswerid)::varchar AS propertyexpenseynanswerid_ynanswername,
           taxentity_address(t.propertyaddressid, false)::varchar AS propertyshortaddress,
           t.purchaseprice::numeric AS purchaseprice,
           t.rentamt::numeric AS rentamt,
           t.taxpropertyid::int AS taxpropertyid,
           t.taxreturnid::int AS taxreturnid,
           j2.tsjtypename::varchar AS tsjtypename,
           taxentity_usd(t.currentvalue, t.currencyid, t.taxreturnid, t.converttorentdate)::numeric AS usdcurrentvalue,
           taxentity_usd(t.landvalue, t.currencyid, t.taxreturnid, t.converttorentdate)::numeric AS usdlandvalue,
           taxentity_usd(t.otherincomeamt, t.currencyid, t.taxreturnid)::numeric AS usdotherincomeamt,
           taxentity_usd(t.purchaseprice, t.currencyid, t.taxreturnid, t.purchasedate)::numeric AS usdpurchaseprice,
           taxentity_usd(t.rentamt, t.currencyid, t.taxreturnid)::numeric AS usdrentamt,
           taxentity_questionstatusname(t.propertyaddressid IS NOT NULL AND t.purchaseprice IS NOT NULL)::varchar AS questionstatusname,
           taxentity_trafficlightid(t.propertyaddressid IS NOT NULL AND t.purchaseprice IS NOT NULL)::int AS trafficlightid,
           taxentity_ratetext(t.currencyid, t.taxreturnid, t.converttorentdate)::varchar AS compositeconverttorentexchangeratedatetext,
           taxentity_ratetext(t.currencyid, t.taxreturnid, t.purchasedate)::varchar AS compositepurchaseexchangeratedatetext,
           taxentity_ratetext(t.currencyid, t.taxreturnid)::varchar AS exchangeratetext
    FROM taxproperty t
    LEFT JOIN currency j1 ON j1.currencyid = t.currencyid
    LEFT JOIN tsjtype j2 ON j2.tsjtypeid = t.tsjtypeid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxpropertyid
$$;

-- usp_GetTaxProperty_SimpleList (get-list)
CREATE FUNCTION usp_gettaxproperty_simplelist(
    p_taxpropertyid int DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL,
    p_haspropertyexpense boolean DEFAULT NULL,
    p_haspropertyimprovement boolean DEFAULT NULL)
RETURNS TABLE (propertyshortaddress varchar, taxpropertyid int, taxreturnid int, clientid int, haspropertyexpense boolean, haspropertyimprovement boolean, trafficlightid int, taxpropertyfullname varchar, currencyid int)
LANGUAGE sql STABLE AS $$
    SELECT taxentity_address(t.propertyaddressid, false)::varchar AS propertyshortaddress,
           t.taxpropertyid::int AS taxpropertyid,
           t.taxreturnid::int AS taxreturnid,
           t.clientid::int AS clientid,
           COALESCE(t.propertyexpenseynanswerid = 1, false) AS haspropertyexpense,
           COALESCE(t.propertyimprovementynanswerid = 1, false) AS haspropertyimprovement,
           taxentity_trafficlightid(t.propertyaddressid IS NOT NULL AND t.purchaseprice IS NOT NULL)::int AS trafficlightid,
           taxentity_address(t.propertyaddressid, false)::varchar AS taxpropertyfullname,
           t.currencyid::int AS currencyid
    FROM taxproperty t
    WHERE (p_taxpropertyid IS NULL OR t.taxpropertyid = p_taxpropertyid)
      AND (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxpropertyid
$$;

-- usp_GetTaxPropertyExpense (get-entity)
CREATE FUNCTION usp_gettaxpropertyexpense(
    p_taxpropertyexpenseid int DEFAULT NULL)
RETURNS TABLE (expenseamt numeric, expensetypeid int, taxpropertyexpenseid int, taxpropertyid int, taxreturnid int, clientid int, propertyexpensefullname varchar, currencyid int, otherexpensetext varchar, taxreturnstatusid_isfinal boolean, taxreturnstatusid_isnotopen boolean, expensetypename varchar, propertyshortaddress varchar, isother boolean, exchangerate numeric, usdexpenseamt numeric, prioryearexpenseamtusd numeric, hasproformadata boolean, exchangeratetext varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.expenseamt::numeric AS expenseamt,
           t.expensetypeid::int AS expensetypeid,
           t.taxpropertyexpenseid::int AS taxpropertyexpenseid,
           t.taxpropertyid::int AS taxpropertyid,
           t.taxreturnid::int AS taxreturnid,
           t.clientid::int AS clientid,
           COALESCE(CASE WHEN t.isother THEN t.otherexpensetext END, (SELECT x.expensetypename FROM expensetype x WHERE x.expensetypeid = t.expensetypeid), t.otherexpensetext)::varchar AS propertyexpensefullname,
           t.currencyid::int AS currencyid,
           t.otherexpensetext::varchar AS otherexpensetext,
           COALESCE(j1.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           COALESCE(COALESCE(j1.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           j2.expensetypename::varchar AS expensetypename,
           (SELECT taxentity_address(p.propertyaddressid, false) FROM taxproperty p WHERE p.taxpropertyid = t.taxpropertyid)::varchar AS propertyshortaddress,
           COALESCE(t.isother, false) AS isother,
           taxentity_rate(t.currencyid, t.taxreturnid)::numeric AS exchangerate,
           taxentity_usd(t.expenseamt, t.currencyid, t.taxreturnid)::numeric AS usdexpenseamt,
           (SELECT sum(taxentity_usd(p.expenseamt, p.currencyid, p.taxreturnid)) FROM taxpropertyexpense p JOIN taxreturn pr ON pr.taxreturnid = p.taxreturnid JOIN taxreturn cr ON cr.taxreturnid = t.taxreturnid WHERE pr.clientid = cr.clientid AND pr.taxyear = cr.taxyear - 1 AND p.expensetypeid IS NOT DISTINCT FROM t.expensetypeid AND p.otherexpensetext IS NOT DISTINCT FROM t.otherexpensetext)::numeric AS prioryearexpenseamtusd,
           EXISTS (SELECT 1 FROM taxpropertyexpense p JOIN taxreturn pr ON pr.taxreturnid = p.taxreturnid JOIN taxreturn cr ON cr.taxreturnid = t.taxreturnid WHERE pr.clientid = cr.clientid AND pr.taxyear = cr.taxyear - 1) AS hasproformadata,
           taxentity_ratetext(t.currencyid, t.taxreturnid)::varchar AS exchangeratetext
    FROM taxpropertyexpense t
    LEFT JOIN taxreturn j1 ON j1.taxreturnid = t.taxreturnid
    LEFT JOIN expensetype j2 ON j2.expensetypeid = t.expensetypeid
    WHERE (p_taxpropertyexpenseid IS NULL OR t.taxpropertyexpenseid = p_taxpropertyexpenseid)
    ORDER BY t.taxpropertyexpenseid
$$;

-- usp_GetTaxPropertyExpense_CodeGen (get-list)
CREATE FUNCTION usp_gettaxpropertyexpense_codegen(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int, usdexpenseamt numeric, taxpropertyid int, otherexpensetext varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.taxreturnid::int AS taxreturnid,
           taxentity_usd(t.expenseamt, t.currencyid, t.taxreturnid)::numeric AS usdexpenseamt,
           t.taxpropertyid::int AS taxpropertyid,
           t.otherexpensetext::varchar AS otherexpensetext
    FROM taxpropertyexpense t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxpropertyexpenseid
$$;

-- usp_GetTaxPropertyExpense_FullList (get-list)
CREATE FUNCTION usp_gettaxpropertyexpense_fulllist(
    p_taxpropertyid int DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (expensetypeid int, taxpropertyexpenseid int, taxpropertyid int, taxreturnid int, expensetypename varchar, clientid int, prioryearexpenseamtusd numeric, expenseamttext varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.expensetypeid::int AS expensetypeid,
           t.taxpropertyexpenseid::int AS taxpropertyexpenseid,
           t.taxpropertyid::int AS taxpropertyid,
           t.taxreturnid::int AS taxreturnid,
           j1.expensetypename::varchar AS expensetypename,
           t.clientid::int AS clientid,
           (SELECT sum(taxentity_usd(p.expenseamt, p.currencyid, p.taxreturnid)) FROM taxpropertyexpense p JOIN taxreturn pr ON pr.taxreturnid = p.taxreturnid JOIN taxreturn cr ON cr.taxreturnid = t.taxreturnid WHERE pr.clientid = cr.clientid AND pr.taxyear = cr.taxyear - 1 AND p.expensetypeid IS NOT DISTINCT FROM t.expensetypeid AND p.otherexpensetext IS NOT DISTINCT FROM t.otherexpensetext)::numeric AS prioryearexpenseamtusd,
           NULLIF(concat_ws(' ', (SELECT c.currencycode FROM currency c WHERE c.currencyid = t.currencyid), to_char(t.expenseamt, 'FM999,999,999,990.00')), '')::varchar AS expenseamttext
    FROM taxpropertyexpense t
    LEFT JOIN expensetype j1 ON j1.expensetypeid = t.expensetypeid
    WHERE (p_taxpropertyid IS NULL OR t.taxpropertyid = p_taxpropertyid)
      AND (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxpropertyexpenseid
$$;

-- usp_GetTaxPropertyExpense_List (get-list)
CREATE FUNCTION usp_gettaxpropertyexpense_list(
    p_taxpropertyid int DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, expenseamt numeric, taxpropertyexpenseid int, taxpropertyid int, taxreturnid int, usdexpenseamt numeric, compositeexpensetext varchar, currencycode varchar, propertyshortaddress varchar, prioryearexpenseamtusd numeric, exchangeratetext varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.expenseamt::numeric AS expenseamt,
           t.taxpropertyexpenseid::int AS taxpropertyexpenseid,
           t.taxpropertyid::int AS taxpropertyid,
           t.taxreturnid::int AS taxreturnid,
           taxentity_usd(t.expenseamt, t.currencyid, t.taxreturnid)::numeric AS usdexpenseamt,
           COALESCE(CASE WHEN t.isother THEN t.otherexpensetext END, (SELECT x.expensetypename FROM expensetype x WHERE x.expensetypeid = t.expensetypeid), t.otherexpensetext)::varchar AS compositeexpensetext,
           j1.currencycode::varchar AS currencycode,
           (SELECT taxentity_address(p.propertyaddressid, false) FROM taxproperty p WHERE p.taxpropertyid = t.taxpropertyid)::varchar AS propertyshortaddress,
           (SELECT sum(taxentity_usd(p.expenseamt, p.currencyid, p.taxreturnid)) FROM taxpropertyexpense p JOIN taxreturn pr ON pr.taxreturnid = p.taxreturnid JOIN taxreturn cr ON cr.taxreturnid = t.taxreturnid WHERE pr.clientid = cr.clientid AND pr.taxyear = cr.taxyear - 1 AND p.expensetypeid IS NOT DISTINCT FROM t.expensetypeid AND p.otherexpensetext IS NOT DISTINCT FROM t.otherexpensetext)::numeric AS prioryearexpenseamtusd,
           taxentity_ratetext(t.currencyid, t.taxreturnid)::varchar AS exchangeratetext
    FROM taxpropertyexpense t
    LEFT JOIN currency j1 ON j1.currencyid = t.currencyid
    WHERE (p_taxpropertyid IS NULL OR t.taxpropertyid = p_taxpropertyid)
      AND (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxpropertyexpenseid
$$;

-- usp_GetTaxPropertyImprovement (get-entity)
CREATE FUNCTION usp_gettaxpropertyimprovement(
    p_taxpropertyimprovementid int DEFAULT NULL)
RETURNS TABLE (currencyid int, improvementamt numeric, improvementdate date, improvementtypeid int, isactive boolean, otherimprovementtext varchar, taxpropertyid int, taxpropertyimprovementid int, usdimprovementamt numeric, clientid int, hasproformadata boolean, propertyimprovementfullname varchar, taxreturnid int, propertyshortaddress varchar, compositeimprovementexchangeratedatetext varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.currencyid::int AS currencyid,
           t.improvementamt::numeric AS improvementamt,
           t.improvementdate::date AS improvementdate,
           t.improvementtypeid::int AS improvementtypeid,
           COALESCE(t.isactive, false) AS isactive,
           t.otherimprovementtext::varchar AS otherimprovementtext,
           t.taxpropertyid::int AS taxpropertyid,
           t.taxpropertyimprovementid::int AS taxpropertyimprovementid,
           taxentity_usd(t.improvementamt, t.currencyid, t.taxreturnid, t.improvementdate)::numeric AS usdimprovementamt,
           t.clientid::int AS clientid,
           EXISTS (SELECT 1 FROM taxpropertyimprovement p JOIN taxreturn pr ON pr.taxreturnid = p.taxreturnid JOIN taxreturn cr ON cr.taxreturnid = t.taxreturnid WHERE pr.clientid = cr.clientid AND pr.taxyear = cr.taxyear - 1) AS hasproformadata,
           NULLIF(concat_ws(' - ', (SELECT CASE WHEN x.isother THEN COALESCE(t.otherimprovementtext, x.improvementtypename) ELSE x.improvementtypename END FROM improvementtype x WHERE x.improvementtypeid = t.improvementtypeid), to_char(t.improvementdate, 'MM/DD/YYYY')), '')::varchar AS propertyimprovementfullname,
           t.taxreturnid::int AS taxreturnid,
           (SELECT taxentity_address(p.propertyaddressid, false) FROM taxproperty p WHERE p.taxpropertyid = t.taxpropertyid)::varchar AS propertyshortaddress,
           taxentity_ratetext(t.currencyid, t.taxreturnid, t.improvementdate)::varchar AS compositeimprovementexchangeratedatetext
    FROM taxpropertyimprovement t
    WHERE (p_taxpropertyimprovementid IS NULL OR t.taxpropertyimprovementid = p_taxpropertyimprovementid)
    ORDER BY t.taxpropertyimprovementid
$$;

-- usp_GetTaxPropertyImprovement_CodeGen (get-list)
CREATE FUNCTION usp_gettaxpropertyimprovement_codegen(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (improvementdateustext varchar, taxpropertyid int, taxreturnid int, usdimprovementamt numeric, compositecchimprovementtypename varchar, isapplianceorfurnitures boolean)
LANGUAGE sql STABLE AS $$
    SELECT to_char(t.improvementdate, 'MM/DD/YYYY')::varchar AS improvementdateustext,
           t.taxpropertyid::int AS taxpropertyid,
           t.taxreturnid::int AS taxreturnid,
           taxentity_usd(t.improvementamt, t.currencyid, t.taxreturnid, t.improvementdate)::numeric AS usdimprovementamt,
           (SELECT CASE WHEN x.isother THEN COALESCE(t.otherimprovementtext, x.improvementtypename) ELSE x.improvementtypename END FROM improvementtype x WHERE x.improvementtypeid = t.improvementtypeid)::varchar AS compositecchimprovementtypename,
           COALESCE((SELECT x.improvementtypename ~* 'appliance|furniture' FROM improvementtype x WHERE x.improvementtypeid = t.improvementtypeid), false) AS isapplianceorfurnitures
    FROM taxpropertyimprovement t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxpropertyimprovementid
$$;

-- usp_GetTaxPropertyImprovement_List (get-list)
CREATE FUNCTION usp_gettaxpropertyimprovement_list(
    p_taxpropertyid int DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, compositeimprovementtypename varchar, currencycode varchar, improvementamt numeric, propertyshortaddress varchar, taxpropertyid int, taxpropertyimprovementid int, taxreturnid int, usdimprovementamt numeric, questionstatusname varchar, trafficlightid int, compositeimprovementexchangeratedatetext varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           (SELECT CASE WHEN x.isother THEN COALESCE(t.otherimprovementtext, x.improvementtypename) ELSE x.improvementtypename END FROM improvementtype x WHERE x.improvementtypeid = t.improvementtypeid)::varchar AS compositeimprovementtypename,
           j1.currencycode::varchar AS currencycode,
           t.improvementamt::numeric AS improvementamt,
           (SELECT taxentity_address(p.propertyaddressid, false) FROM taxproperty p WHERE p.taxpropertyid = t.taxpropertyid)::varchar AS propertyshortaddress,
           t.taxpropertyid::int AS taxpropertyid,
           t.taxpropertyimprovementid::int AS taxpropertyimprovementid,
           t.taxreturnid::int AS taxreturnid,
           taxentity_usd(t.improvementamt, t.currencyid, t.taxreturnid, t.improvementdate)::numeric AS usdimprovementamt,
           taxentity_questionstatusname(t.improvementtypeid IS NOT NULL AND t.improvementamt IS NOT NULL)::varchar AS questionstatusname,
           taxentity_trafficlightid(t.improvementtypeid IS NOT NULL AND t.improvementamt IS NOT NULL)::int AS trafficlightid,
           taxentity_ratetext(t.currencyid, t.taxreturnid, t.improvementdate)::varchar AS compositeimprovementexchangeratedatetext
    FROM taxpropertyimprovement t
    LEFT JOIN currency j1 ON j1.currencyid = t.currencyid
    WHERE (p_taxpropertyid IS NULL OR t.taxpropertyid = p_taxpropertyid)
      AND (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxpropertyimprovementid
$$;

-- usp_GetTaxPropertyImprovement_SimpleList (get-list)
CREATE FUNCTION usp_gettaxpropertyimprovement_simplelist(
    p_taxpropertyid int DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, propertyimprovementfullname varchar, taxpropertyid int, taxpropertyimprovementid int, trafficlightid int, taxreturnid int)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           NULLIF(concat_ws(' - ', (SELECT CASE WHEN x.isother THEN COALESCE(t.otherimprovementtext, x.improvementtypename) ELSE x.improvementtypename END FROM improvementtype x WHERE x.improvementtypeid = t.improvementtypeid), to_char(t.improvementdate, 'MM/DD/YYYY')), '')::varchar AS propertyimprovementfullname,
           t.taxpropertyid::int AS taxpropertyid,
           t.taxpropertyimprovementid::int AS taxpropertyimprovementid,
           taxentity_trafficlightid(t.improvementtypeid IS NOT NULL AND t.improvementamt IS NOT NULL)::int AS trafficlightid,
           t.taxreturnid::int AS taxreturnid
    FROM taxpropertyimprovement t
    WHERE (p_taxpropertyid IS NULL OR t.taxpropertyid = p_taxpropertyid)
      AND (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxpropertyimprovementid
$$;

-- usp_GetTaxSelfEmployment (get-entity)
CREATE FUNCTION usp_gettaxselfemployment(
    p_taxselfemploymentid int DEFAULT NULL)
RETURNS TABLE (addressid int, businessname varchar, businesssqft int, clientid int, currencyid int, fulladdress varchar, homesqft int, income numeric, localtax numeric, localtaxynanswerid int, notes varchar, startdate date, taxreturnid int, taxselfemploymentid int, tsjtypeid int, usedhomeynanswerid int, exchangerate numeric, currencycode varchar, versionno int, localtax_isyes boolean, usedhome_isyes boolean, isversion2orgreater boolean, inclspouse_isno boolean, expenseynanswerid int, hasaddressid boolean, hasnoaddressid boolean, taxselfemploymentfullname varchar, usdincome numeric, usdlocaltax numeric, businessactivityid int, prioryearincomeusd numeric, otherbusinessactivityname varchar, businessactivityareaid int, isversion3orless boolean, isversion4orgreater boolean, hasnoproformadata boolean, hasproformadata boolean, businessactivitycode varchar, exchangeratetext varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.addressid::int AS addressid,
           t.businessname::varchar AS businessname,
           t.businesssqft::int AS businesssqft,
           t.clientid::int AS clientid,
           t.currencyid::int AS currencyid,
           taxentity_address(t.addressid, true)::varchar AS fulladdress,
           t.homesqft::int AS homesqft,
           t.income::numeric AS income,
           t.localtax::numeric AS localtax,
           t.localtaxynanswerid::int AS localtaxynanswerid,
           t.notes::varchar AS notes,
           t.startdate::date AS startdate,
           t.taxreturnid::int AS taxreturnid,
           t.taxselfemploymentid::int AS taxselfemploymentid,
           t.tsjtypeid::int AS tsjtypeid,
           t.usedhomeynanswerid::int AS usedhomeynanswerid,
           taxentity_rate(t.currencyid, t.taxreturnid)::numeric AS exchangerate,
           j1.currencycode::varchar AS currencycode,
           (SELECT s.versionno FROM usp_gettaxreturn_simple(t.taxreturnid) s)::int AS versionno,
           COALESCE(t.localtaxynanswerid = 1, false) AS localtax_isyes,
           COALESCE(t.usedhomeynanswerid = 1, false) AS usedhome_isyes,
           COALESCE(t.isversion2orgreater, false) AS isversion2orgreater,
           COALESCE((SELECT r.inclspouseynanswerid = 2 FROM taxreturn r WHERE r.taxreturnid = t.taxreturnid), false) AS inclspouse_isno,
           t.expenseynanswerid::int AS expenseynanswerid,
           t.addressid IS NOT NULL AS hasaddressid,
           t.addressid IS NULL AS hasnoaddressid,
           t.businessname::varchar AS taxselfemploymentfullname,
           taxentity_usd(t.income, t.currencyid, t.taxreturnid)::numeric AS usdincome,
           taxentity_usd(t.localtax, t.currencyid, t.taxreturnid)::numeric AS usdlocaltax,
           t.businessactivityid::int AS businessactivityid,
           (SELECT sum(taxentity_usd(p.income, p.currencyid, p.taxreturnid)) FROM taxselfemployment p JOIN taxreturn pr ON pr.taxreturnid = p.taxreturnid JOIN taxreturn cr ON cr.taxreturnid = t.taxreturnid WHERE pr.clientid = cr.clientid AND pr.taxyear = cr.taxyear - 1 AND p.businessname IS NOT DISTINCT FROM t.businessname AND p.tsjtypeid IS NOT DISTINCT FROM t.tsjtypeid)::numeric AS prioryearincomeusd,
           t.otherbusinessactivityname::varchar AS otherbusinessactivityname,
           t.businessactivityareaid::int AS businessactivityareaid,
           COALESCE(t.isversion3orless, false) AS isversion3orless,
           COALESCE(t.isversion4orgreater, false) AS isversion4orgreater,
           NOT EXISTS (SELECT 1 FROM taxselfemployment p JOIN taxreturn pr ON pr.taxreturnid = p.taxreturnid JOIN taxreturn cr ON cr.taxreturnid = t.taxreturnid WHERE pr.clientid = cr.clientid AND pr.taxyear = cr.taxyear - 1) AS hasnoproformadata,
           EXISTS (SELECT 1 FROM taxselfemployment p JOIN taxreturn pr ON pr.taxreturnid = p.taxreturnid JOIN taxreturn cr ON cr.taxreturnid = t.taxreturnid WHERE pr.clientid = cr.clientid AND pr.taxyear = cr.taxyear - 1) AS hasproformadata,
           (SELECT substring(x.businessactivityfullname FROM '[0-9]{6}') FROM businessactivity x WHERE x.businessactivityid = t.businessactivityid)::varchar AS businessactivitycode,
           taxentity_ratetext(t.currencyid, t.taxreturnid)::varchar AS exchangeratetext
    FROM taxselfemployment t
    LEFT JOIN currency j1 ON j1.currencyid = t.currencyid
    WHERE (p_taxselfemploymentid IS NULL OR t.taxselfemploymentid = p_taxselfemploymentid)
    ORDER BY t.taxselfemploymentid
$$;

-- usp_GetTaxSelfEmployment_CodeGen (get-list)
CREATE FUNCTION usp_gettaxselfemployment_codegen(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (advertising_usdamt numeric, businessname varchar, carandtruck_usdamt numeric, cchcurrencytext varchar, cchexchangerate numeric, cchtaxcountrycode varchar, commissionsandfees_usdamt numeric, contractlabor_usdamt numeric, county varchar, currencycode varchar, depletion_usdamt numeric, employeebenefitprograms_usdamt numeric, entityid int, hasotherexpense boolean, income numeric, insurance_usdamt numeric, isaddressus boolean, isnotselfemploymentus boolean, legalandprofessionalfees_usdamt numeric, mealsandentertainment_usdamt numeric, pensionandprofitsharing_usdamt numeric, postcode varchar, rentother_usdamt numeric, rentvehicle_usdamt numeric, repairandmaintenance_usdamt numeric, streetaddress varchar, supplies_usdamt numeric, taxesandlicenses_usdamt numeric, taxreturnid int, taxselfemploymentid int, totalfunctionalcurrencyexpenseamt numeric, town varchar, travel_usdamt numeric, usdincome numeric, usstatecode varchar, utilities_usdamt numeric, wagespaid_usdamt numeric, isus boolean, totalfunctionalcurrencynetincomeamt numeric, nonusmortgageinterest_usdamt numeric, otherinterest_usdamt numeric, cchtsjtypename varchar, isactive boolean, isnotactive boolean, businesssqft int, homesqft int, isstartedthisyeartext boolean, hastaxselfemploymentvehicle_matchanddelete boolean, hastaxselfemploymentvehicle_matchandupdate boolean, businesstext_8858 varchar, compositeentityid int, office_usdamt numeric, businessactivitycode varchar, localtax numeric, businesstext_schc varchar, hasproformadata boolean, usedhome_isyes boolean, exchangerate numeric, startdateustext varchar, compositetotalusdnetincomeamt numeric)
LANGUAGE sql STABLE AS $$
    SELECT (SELECT sum(taxentity_usd(e.expenseamt, e.currencyid, e.taxreturnid)) FROM taxselfemploymentexpense e JOIN expensetype x ON x.expensetypeid = e.expensetypeid WHERE e.taxselfemploymentid = t.taxselfemploymentid AND lower(regexp_replace(x.expensetypename, '[^A-Za-z]', '', 'g')) = 'advertising')::numeric AS advertising_usdamt,
           t.businessname::varchar AS businessname,
           (SELECT sum(taxentity_usd(e.expenseamt, e.currencyid, e.taxreturnid)) FROM taxselfemploymentexpense e JOIN expensetype x ON x.expensetypeid = e.expensetypeid WHERE e.taxselfemploymentid = t.taxselfemploymentid AND lower(regexp_replace(x.expensetypename, '[^A-Za-z]', '', 'g')) = 'carandtruck')::numeric AS carandtruck_usdamt,
           j1.cchcurrencytext::varchar AS cchcurrencytext,
           taxentity_rate(t.currencyid, t.taxreturnid)::numeric AS cchexchangerate,
           (SELECT c.cchtaxcountrycode FROM address a JOIN country c ON c.countryid = a.countryid WHERE a.addressid = t.addressid)::varchar AS cchtaxcountrycode,
           (SELECT sum(taxentity_usd(e.expenseamt, e.currencyid, e.taxreturnid)) FROM taxselfemploymentexpense e JOIN expensetype x ON x.expensetypeid = e.expensetypeid WHERE e.taxselfemploymentid = t.taxselfemploymentid AND lower(regexp_replace(x.expensetypename, '[^A-Za-z]', '', 'g')) = 'commissionsandfees')::numeric AS commissionsandfees_usdamt,
           (SELECT sum(taxentity_usd(e.expenseamt, e.currencyid, e.taxreturnid)) FROM taxselfemploymentexpense e JOIN expensetype x ON x.expensetypeid = e.expensetypeid WHERE e.taxselfemploymentid = t.taxselfemploymentid AND lower(regexp_replace(x.expensetypename, '[^A-Za-z]', '', 'g')) = 'contractlabor')::numeric AS contractlabor_usdamt,
           j2.county::varchar AS county,
           j1.currencycode::varchar AS currencycode,
           (SELECT sum(taxentity_usd(e.expenseamt, e.currencyid, e.taxreturnid)) FROM taxselfemploymentexpense e JOIN expensetype x ON x.expensetypeid = e.expensetypeid WHERE e.taxselfemploymentid = t.taxselfemploymentid AND lower(regexp_replace(x.expensetypename, '[^A-Za-z]', '', 'g')) = 'depletion')::numeric AS depletion_usdamt,
           (SELECT sum(taxentity_usd(e.expenseamt, e.currencyid, e.taxreturnid)) FROM taxselfemploymentexpense e JOIN expensetype x ON x.expensetypeid = e.expensetypeid WHERE e.taxselfemploymentid = t.taxselfemploymentid AND lower(regexp_replace(x.expensetypename, '[^A-Za-z]', '', 'g')) = 'employeebenefitprograms')::numeric AS employeebenefitprograms_usdamt,
           t.entityid::int AS entityid,
           EXISTS (SELECT 1 FROM taxselfemploymentexpense e JOIN expensetype x ON x.expensetypeid = e.expensetypeid WHERE e.taxselfemploymentid = t.taxselfemploymentid AND x.isother) AS hasotherexpense,
           t.income::numeric AS income,
           (SELECT sum(taxentity_usd(e.expenseamt, e.currencyid, e.taxreturnid)) FROM taxselfemploymentexpense e JOIN expensetype x ON x.expensetypeid = e.expensetypeid WHERE e.taxselfemploymentid = t.taxselfemploymentid AND lower(regexp_replace(x.expensetypename, '[^A-Za-z]', '', 'g')) = 'insurance')::numeric AS insurance_usdamt,
           COALESCE((SELECT c.isus FROM address a JOIN country c ON c.countryid = a.countryid WHERE a.addressid = t.addressid), false) AS isaddressus,
           t.currencyid IS NOT NULL AS isnotselfemploymentus,
           (SELECT sum(taxentity_usd(e.expenseamt, e.currencyid, e.taxreturnid)) FROM taxselfemploymentexpense e JOIN expensetype x ON x.expensetypeid = e.expensetypeid WHERE e.taxselfemploymentid = t.taxselfemploymentid AND lower(regexp_replace(x.expensetypename, '[^A-Za-z]', '', 'g')) = 'legalandprofessionalfees')::numeric AS legalandprofessionalfees_usdamt,
           (SELECT sum(taxentity_usd(e.expenseamt, e.currencyid, e.taxreturnid)) FROM taxselfemploymentexpense e JOIN expensetype x ON x.expensetypeid = e.expensetypeid WHERE e.taxselfemploymentid = t.taxselfemploymentid AND lower(regexp_replace(x.expensetypename, '[^A-Za-z]', '', 'g')) = 'mealsandentertainment')::numeric AS mealsandentertainment_usdamt,
           (SELECT sum(taxentity_usd(e.expenseamt, e.currencyid, e.taxreturnid)) FROM taxselfemploymentexpense e JOIN expensetype x ON x.expensetypeid = e.expensetypeid WHERE e.taxselfemploymentid = t.taxselfemploymentid AND lower(regexp_replace(x.expensetypename, '[^A-Za-z]', '', 'g')) = 'pensionandprofitsharing')::numeric AS pensionandprofitsharing_usdamt,
           j2.postcode::varchar AS postcode,
           (SELECT sum(taxentity_usd(e.expenseamt, e.currencyid, e.taxreturnid)) FROM taxselfemploymentexpense e JOIN expensetype x ON x.expensetypeid = e.expensetypeid WHERE e.taxselfemploymentid = t.taxselfemploymentid AND lower(regexp_replace(x.expensetypename, '[^A-Za-z]', '', 'g')) = 'rentother')::numeric AS rentother_usdamt,
           (SELECT sum(taxentity_usd(e.expenseamt, e.currencyid, e.taxreturnid)) FROM taxselfemploymentexpense e JOIN expensetype x ON x.expensetypeid = e.expensetypeid WHERE e.taxselfemploymentid = t.taxselfemploymentid AND lower(regexp_replace(x.expensetypename, '[^A-Za-z]', '', 'g')) = 'rentvehicle')::numeric AS rentvehicle_usdamt,
           (SELECT sum(taxentity_usd(e.expenseamt, e.currencyid, e.taxreturnid)) FROM taxselfemploymentexpense e JOIN expensetype x ON x.expensetypeid = e.expensetypeid WHERE e.taxselfemploymentid = t.taxselfemploymentid AND lower(regexp_replace(x.expensetypename, '[^A-Za-z]', '', 'g')) = 'repairandmaintenance')::numeric AS repairandmaintenance_usdamt,
           j2.streetaddress::varchar AS streetaddress,
           (SELECT sum(taxentity_usd(e.expenseamt, e.currencyid, e.taxreturnid)) FROM taxselfemploymentexpense e JOIN expensetype x ON x.expensetypeid = e.expensetypeid WHERE e.taxselfemploymentid = t.taxselfemploymentid AND lower(regexp_replace(x.expensetypename, '[^A-Za-z]', '', 'g')) = 'supplies')::numeric AS supplies_usdamt,
           (SELECT sum(taxentity_usd(e.expenseamt, e.currencyid, e.taxreturnid)) FROM taxselfemploymentexpense e JOIN expensetype x ON x.expensetypeid = e.expensetypeid WHERE e.taxselfemploymentid = t.taxselfemploymentid AND lower(regexp_replace(x.expensetypename, '[^A-Za-z]', '', 'g')) = 'taxesandlicenses')::numeric AS taxesandlicenses_usdamt,
           t.taxreturnid::int AS taxreturnid,
           t.taxselfemploymentid::int AS taxselfemploymentid,
           (SELECT sum(e.expenseamt) FROM taxselfemploymentexpense e WHERE e.taxselfemploymentid = t.taxselfemploymentid)::numeric AS totalfunctionalcurrencyexpenseamt,
           j2.town::varchar AS town,
           (SELECT sum(taxentity_usd(e.expenseamt, e.currencyid, e.taxreturnid)) FROM taxselfemploymentexpense e JOIN expensetype x ON x.expensetypeid = e.expensetypeid WHERE e.taxselfemploymentid = t.taxselfemploymentid AND lower(regexp_replace(x.expensetypename, '[^A-Za-z]', '', 'g')) = 'travel')::numeric AS travel_usdamt,
           taxentity_usd(t.income, t.currencyid, t.taxreturnid)::numeric AS usdincome,
           (SELECT s.usstatecode FROM address a JOIN usstate s ON s.usstateid = a.usstateid WHERE a.addressid = t.addressid)::varchar AS usstatecode,
           (SELECT sum(taxentity_usd(e.expenseamt, e.currencyid, e.taxreturnid)) FROM taxselfemploymentexpense e JOIN expensetype x ON x.expensetypeid = e.expensetypeid WHERE e.taxselfemploymentid = t.taxselfemploymentid AND lower(regexp_replace(x.expensetypename, '[^A-Za-z]', '', 'g')) = 'utilities')::numeric AS utilities_usdamt,
           (SELECT sum(taxentity_usd(e.expenseamt, e.currencyid, e.taxreturnid)) FROM taxselfemploymentexpense e JOIN expensetype x ON x.expensetypeid = e.expensetypeid WHERE e.taxselfemploymentid = t.taxselfemploymentid AND lower(regexp_replace(x.expensetypename, '[^A-Za-z]', '', 'g')) = 'wagespaid')::numeric AS wagespaid_usdamt,
           COALESCE(j2.isus, false) AS isus,
           COALESCE(t.income, 0) - COALESCE((SELECT sum(e.expenseamt) FROM taxselfemploymentexpense e WHERE e.taxselfemploymentid = t.taxselfemploymentid), 0)::numeric AS totalfunctionalcurrencynetincomeamt,
           (SELECT sum(taxentity_usd(e.expenseamt, e.currencyid, e.taxreturnid)) FROM taxselfemploymentexpense e JOIN expensetype x ON x.expensetypeid = e.expensetypeid WHERE e.taxselfemploymentid = t.taxselfemploymentid AND lower(regexp_replace(x.expensetypename, '[^A-Za-z]', '', 'g')) = 'nonusmortgageinterest')::numeric AS nonusmortgageinterest_usdamt,
           (SELECT sum(taxentity_usd(e.expenseamt, e.currencyid, e.taxreturnid)) FROM taxselfemploymentexpense e JOIN expensetype x ON x.expensetypeid = e.expensetypeid WHERE e.taxselfemploymentid = t.taxselfemploymentid AND lower(regexp_replace(x.expensetypename, '[^A-Za-z]', '', 'g')) = 'otherinterest')::numeric AS otherinterest_usdamt,
           (SELECT left(x.tsjtypename, 1) FROM tsjtype x WHERE x.tsjtypeid = t.tsjtypeid)::varchar AS cchtsjtypename,
           COALESCE(j3.isactive, false) AS isactive,
           NOT COALESCE(j3.isactive, false) AS isnotactive,
           t.businesssqft::int AS businesssqft,
           t.homesqft::int AS homesqft,
           COALESCE(extract(year FROM t.startdate) = (SELECT r.taxyear FROM taxreturn r WHERE r.taxreturnid = t.taxreturnid), false) AS isstartedthisyeartext,
           NOT EXISTS (SELECT 1 FROM taxselfemploymentvehicle v WHERE v.taxselfemploymentid = t.taxselfemploymentid) AS hastaxselfemploymentvehicle_matchanddelete,
           EXISTS (SELECT 1 FROM taxselfemploymentvehicle v WHERE v.taxselfemploymentid = t.taxselfemploymentid) AS hastaxselfemploymentvehicle_matchandupdate,
           NULLIF(concat_ws(' - ', t.businessname, COALESCE((SELECT x.businessactivityname FROM businessactivity x WHERE x.businessactivityid = t.businessactivityid), t.otherbusinessactivityname)), '')::varchar AS businesstext_8858,
           t.compositeentityid::int AS compositeentityid,
           (SELECT sum(taxentity_usd(e.expenseamt, e.currencyid, e.taxreturnid)) FROM taxselfemploymentexpense e JOIN expensetype x ON x.expensetypeid = e.expensetypeid WHERE e.taxselfemploymentid = t.taxselfemploymentid AND lower(regexp_replace(x.expensetypename, '[^A-Za-z]', '', 'g')) = 'office')::numeric AS office_usdamt,
           (SELECT substring(x.businessactivityfullname FROM '[0-9]{6}') FROM businessactivity x WHERE x.businessactivityid = t.businessactivityid)::varchar AS businessactivitycode,
           t.localtax::numeric AS localtax,
           COALESCE((SELECT x.businessactivityname FROM businessactivity x WHERE x.businessactivityid = t.businessactivityid), t.otherbusinessactivityname)::varchar AS businesstext_schc,
           EXISTS (SELECT 1 FROM taxselfemployment p JOIN taxreturn pr ON pr.taxreturnid = p.taxreturnid JOIN taxreturn cr ON cr.taxreturnid = t.taxreturnid WHERE pr.clientid = cr.clientid AND pr.taxyear = cr.taxyear - 1) AS hasproformadata,
           COALESCE(t.usedhomeynanswerid = 1, false) AS usedhome_isyes,
           taxentity_rate(t.currencyid, t.taxreturnid)::numeric AS exchangerate,
           to_char(t.startdate, 'MM/DD/YYYY')::varchar AS startdateustext,
           taxentity_usd(t.income, t.currencyid, t.taxreturnid) - COALESCE((SELECT sum(taxentity_usd(e.expenseamt, e.currencyid, e.taxreturnid)) FROM taxselfemploymentexpense e WHERE e.taxselfemploymentid = t.taxselfemploymentid), 0)::numeric AS compositetotalusdnetincomeamt
    FROM taxselfemployment t
    LEFT JOIN currency j1 ON j1.currencyid = t.currencyid
    LEFT JOIN address j2 ON j2.addressid = t.addressid
    LEFT JOIN client j3 ON j3.clientid = t.clientid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxselfemploymentid
$$;

-- usp_GetTaxSelfEmployment_NonUSList (get-list)
CREATE FUNCTION usp_gettaxselfemployment_nonuslist(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (businesssqft int, countryname varchar, homesqft int, income numeric, localtax numeric, startdate date, taxreturnid int, taxselfemploymentid int, tsjtypename varchar, shortaddress varchar, currencycode varchar, expense_ynanswername varchar, compositebusinessactivityname varchar, compositebusinessname varchar, trafficlightid int, questionstatusname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.businesssqft::int AS businesssqft,
           (SELECT c.countryname FROM address a JOIN country c ON c.countryid = a.countryid WHERE a.addressid = t.addressid)::varchar AS countryname,
           t.homesqft::int AS homesqft,
           t.income::numeric AS income,
           t.localtax::numeric AS localtax,
           t.startdate::date AS startdate,
           t.taxreturnid::int AS taxreturnid,
           t.taxselfemploymentid::int AS taxselfemploymentid,
           j1.tsjtypename::varchar AS tsjtypename,
           taxentity_address(t.addressid, false)::varchar AS shortaddress,
           j2.currencycode::varchar AS currencycode,
           (SELECT y.ynanswername FROM ynanswer y WHERE y.ynanswerid = t.expenseynanswerid)::varchar AS expense_ynanswername,
           COALESCE((SELECT x.businessactivityname FROM businessactivity x WHERE x.businessactivityid = t.businessactivityid), t.otherbusinessactivityname)::varchar AS compositebusinessactivityname,
           t.businessname::varchar AS compositebusinessname,
           taxentity_trafficlightid(t.businessname IS NOT NULL AND t.income IS NOT NULL)::int AS trafficlightid,
           taxentity_questionstatusname(t.businessname IS NOT NULL AND t.income IS NOT NULL)::varchar AS questionstatusname
    FROM taxselfemployment t
    LEFT JOIN tsjtype j1 ON j1.tsjtypeid = t.tsjtypeid
    LEFT JOIN currency j2 ON j2.currencyid = t.currencyid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
      AND t.currencyid IS NOT NULL
    ORDER BY t.taxselfemploymentid
$$;

-- usp_GetTaxSelfEmployment_NonUSSimpleList (get-list)
CREATE FUNCTION usp_gettaxselfemployment_nonussimplelist(
    p_taxreturnid int DEFAULT NULL,
    p_taxselfemploymentid int DEFAULT NULL,
    p_expense_isyes boolean DEFAULT NULL,
    p_hasexpense_iscarandtruck boolean DEFAULT NULL)
RETURNS TABLE (clientid int, taxreturnid int, taxselfemploymentfullname varchar, taxselfemploymentid int, expense_isyes boolean, hasexpense_iscarandtruck boolean, currencyid int, businessfullname varchar, trafficlightid int)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.taxreturnid::int AS taxreturnid,
           t.businessname::varchar AS taxselfemploymentfullname,
           t.taxselfemploymentid::int AS taxselfemploymentid,
           COALESCE(t.expenseynanswerid = 1, false) AS expense_isyes,
           EXISTS (SELECT 1 FROM taxselfemploymentexpense e JOIN expensetype x ON x.expensetypeid = e.expensetypeid WHERE e.taxselfemploymentid = t.taxselfemploymentid AND lower(regexp_replace(x.expensetypename, '[^A-Za-z]', '', 'g')) = 'carandtruck') AS hasexpense_iscarandtruck,
           t.currencyid::int AS currencyid,
           NULLIF(concat_ws(' - ', t.businessname, COALESCE((SELECT x.businessactivityname FROM businessactivity x WHERE x.businessactivityid = t.businessactivityid), t.otherbusinessactivityname)), '')::varchar AS businessfullname,
           taxentity_trafficlightid(t.businessname IS NOT NULL AND t.income IS NOT NULL)::int AS trafficlightid
    FROM taxselfemployment t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
      AND (p_taxselfemploymentid IS NULL OR t.taxselfemploymentid = p_taxselfemploymentid)
      AND t.currencyid IS NOT NULL
    ORDER BY t.taxselfemploymentid
$$;

-- usp_GetTaxSelfEmployment_USList (get-list)
CREATE FUNCTION usp_gettaxselfemployment_uslist(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (businesssqft int, homesqft int, income numeric, localtax numeric, startdate date, taxreturnid int, taxselfemploymentid int, tsjtypename varchar, shortaddress varchar, currencycode varchar, expense_ynanswername varchar, usstatecode varchar, compositebusinessactivityname varchar, compositebusinessname varchar, trafficlightid int, questionstatusname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.businesssqft::int AS businesssqft,
           t.homesqft::int AS homesqft,
           t.income::numeric AS income,
           t.localtax::numeric AS localtax,
           t.startdate::date AS startdate,
           t.taxreturnid::int AS taxreturnid,
           t.taxselfemploymentid::int AS taxselfemploymentid,
           j1.tsjtypename::varchar AS tsjtypename,
           taxentity_address(t.addressid, false)::varchar AS shortaddress,
           j2.currencycode::varchar AS currencycode,
           (SELECT y.ynanswername FROM ynanswer y WHERE y.ynanswerid = t.expenseynanswerid)::varchar AS expense_ynanswername,
           (SELECT s.usstatecode FROM address a JOIN usstate s ON s.usstateid = a.usstateid WHERE a.addressid = t.addressid)::varchar AS usstatecode,
           COALESCE((SELECT x.businessactivityname FROM businessactivity x WHERE x.businessactivityid = t.businessactivityid), t.otherbusinessactivityname)::varchar AS compositebusinessactivityname,
           t.businessname::varchar AS compositebusinessname,
           taxentity_trafficlightid(t.businessname IS NOT NULL AND t.income IS NOT NULL)::int AS trafficlightid,
           taxentity_questionstatusname(t.businessname IS NOT NULL AND t.income IS NOT NULL)::varchar AS questionstatusname
    FROM taxselfemployment t
    LEFT JOIN tsjtype j1 ON j1.tsjtypeid = t.tsjtypeid
    LEFT JOIN currency j2 ON j2.currencyid = t.currencyid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
      AND t.currencyid IS NULL
    ORDER BY t.taxselfemploymentid
$$;

-- usp_GetTaxSelfEmployment_USSimpleList (get-list)
CREATE FUNCTION usp_gettaxselfemployment_ussimplelist(
    p_taxreturnid int DEFAULT NULL,
    p_taxselfemploymentid int DEFAULT NULL,
    p_expense_isyes boolean DEFAULT NULL,
    p_hasexpense_iscarandtruck boolean DEFAULT NULL)
RETURNS TABLE (clientid int, taxreturnid int, taxselfemploymentfullname varchar, taxselfemploymentid int, expense_isyes boolean, hasexpense_iscarandtruck boolean, currencyid int, businessfullname varchar, trafficlightid int)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.taxreturnid::int AS taxreturnid,
           t.businessname::varchar AS taxselfemploymentfullname,
           t.taxselfemploymentid::int AS taxselfemploymentid,
           COALESCE(t.expenseynanswerid = 1, false) AS expense_isyes,
           EXISTS (SELECT 1 FROM taxselfemploymentexpense e JOIN expensetype x ON x.expensetypeid = e.expensetypeid WHERE e.taxselfemploymentid = t.taxselfemploymentid AND lower(regexp_replace(x.expensetypename, '[^A-Za-z]', '', 'g')) = 'carandtruck') AS hasexpense_iscarandtruck,
           t.currencyid::int AS currencyid,
           NULLIF(concat_ws(' - ', t.businessname, COALESCE((SELECT x.businessactivityname FROM businessactivity x WHERE x.businessactivityid = t.businessactivityid), t.otherbusinessactivityname)), '')::varchar AS businessfullname,
           taxentity_trafficlightid(t.businessname IS NOT NULL AND t.income IS NOT NULL)::int AS trafficlightid
    FROM taxselfemployment t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
      AND (p_taxselfemploymentid IS NULL OR t.taxselfemploymentid = p_taxselfemploymentid)
      AND t.currencyid IS NULL
    ORDER BY t.taxselfemploymentid
$$;

-- usp_GetTaxSelfEmploymentExpense (get-entity)
CREATE FUNCTION usp_gettaxselfemploymentexpense(
    p_taxselfemploymentexpenseid int DEFAULT NULL)
RETURNS TABLE (clientid int, currencycode varchar, currencyid int, expenseamt numeric, expensetypeid int, otherexpensetext varchar, taxreturnid int, taxselfemploymentexpensefullname varchar, taxselfemploymentexpenseid int, taxreturnstatusid_isfinal boolean, taxreturnstatusid_isnotopen boolean, taxselfemploymentid int, expensetypename varchar, businessname varchar, isother boolean, exchangerate numeric, usdexpenseamt numeric, hasproformadata boolean, prioryearexpenseamtusd numeric, exchangeratetext varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           j1.currencycode::varchar AS currencycode,
           t.currencyid::int AS currencyid,
           t.expenseamt::numeric AS expenseamt,
           t.expensetypeid::int AS expensetypeid,
           t.otherexpensetext::varchar AS otherexpensetext,
           t.taxreturnid::int AS taxreturnid,
           COALESCE(CASE WHEN t.isother THEN t.otherexpensetext END, (SELECT x.expensetypename FROM expensetype x WHERE x.expensetypeid = t.expensetypeid), t.otherexpensetext)::varchar AS taxselfemploymentexpensefullname,
           t.taxselfemploymentexpenseid::int AS taxselfemploymentexpenseid,
           COALESCE(j2.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           COALESCE(COALESCE(j2.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           t.taxselfemploymentid::int AS taxselfemploymentid,
           j3.expensetypename::varchar AS expensetypename,
           j4.businessname::varchar AS businessname,
           COALESCE(t.isother, false) AS isother,
           taxentity_rate(t.currencyid, t.taxreturnid)::numeric AS exchangerate,
           taxentity_usd(t.expenseamt, t.currencyid, t.taxreturnid)::numeric AS usdexpenseamt,
           EXISTS (SELECT 1 FROM taxselfemploymentexpense p JOIN taxreturn pr ON pr.taxreturnid = p.taxreturnid JOIN taxreturn cr ON cr.taxreturnid = t.taxreturnid WHERE pr.clientid = cr.clientid AND pr.taxyear = cr.taxyear - 1) AS hasproformadata,
           (SELECT sum(taxentity_usd(p.expenseamt, p.currencyid, p.taxreturnid)) FROM taxselfemploymentexpense p JOIN taxreturn pr ON pr.taxreturnid = p.taxreturnid JOIN taxreturn cr ON cr.taxreturnid = t.taxreturnid WHERE pr.clientid = cr.clientid AND pr.taxyear = cr.taxyear - 1 AND p.expensetypeid IS NOT DISTINCT FROM t.expensetypeid AND p.otherexpensetext IS NOT DISTINCT FROM t.otherexpensetext)::numeric AS prioryearexpenseamtusd,
           taxentity_ratetext(t.currencyid, t.taxreturnid)::varchar AS exchangeratetext
    FROM taxselfemploymentexpense t
    LEFT JOIN currency j1 ON j1.currencyid = t.currencyid
    LEFT JOIN taxreturn j2 ON j2.taxreturnid = t.taxreturnid
    LEFT JOIN expensetype j3 ON j3.expensetypeid = t.expensetypeid
    LEFT JOIN taxselfemployment j4 ON j4.taxselfemploymentid = t.taxselfemploymentid
    WHERE (p_taxselfemploymentexpenseid IS NULL OR t.taxselfemploymentexpenseid = p_taxselfemploymentexpenseid)
    ORDER BY t.taxselfemploymentexpenseid
$$;

-- usp_GetTaxSelfEmploymentExpense_NonUSList (get-list)
CREATE FUNCTION usp_gettaxselfemploymentexpense_nonuslist(
    p_taxreturnid int DEFAULT NULL,
    p_taxselfemploymentid int DEFAULT NULL)
RETURNS TABLE (clientid int, expenseamt numeric, taxreturnid int, taxselfemploymentexpenseid int, usdexpenseamt numeric, compositeexpensetext varchar, currencycode varchar, businessname varchar, taxselfemploymentid int, prioryearexpenseamtusd numeric, exchangeratetext varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.expenseamt::numeric AS expenseamt,
           t.taxreturnid::int AS taxreturnid,
           t.taxselfemploymentexpenseid::int AS taxselfemploymentexpenseid,
           taxentity_usd(t.expenseamt, t.currencyid, t.taxreturnid)::numeric AS usdexpenseamt,
           COALESCE(CASE WHEN t.isother THEN t.otherexpensetext END, (SELECT x.expensetypename FROM expensetype x WHERE x.expensetypeid = t.expensetypeid), t.otherexpensetext)::varchar AS compositeexpensetext,
           j1.currencycode::varchar AS currencycode,
           j2.businessname::varchar AS businessname,
           t.taxselfemploymentid::int AS taxselfemploymentid,
           (SELECT sum(taxentity_usd(p.expenseamt, p.currencyid, p.taxreturnid)) FROM taxselfemploymentexpense p JOIN taxreturn pr ON pr.taxreturnid = p.taxreturnid JOIN taxreturn cr ON cr.taxreturnid = t.taxreturnid WHERE pr.clientid = cr.clientid AND pr.taxyear = cr.taxyear - 1 AND p.expensetypeid IS NOT DISTINCT FROM t.expensetypeid AND p.otherexpensetext IS NOT DISTINCT FROM t.otherexpensetext)::numeric AS prioryearexpenseamtusd,
           taxentity_ratetext(t.currencyid, t.taxreturnid)::varchar AS exchangeratetext
    FROM taxselfemploymentexpense t
    LEFT JOIN currency j1 ON j1.currencyid = t.currencyid
    LEFT JOIN taxselfemployment j2 ON j2.taxselfemploymentid = t.taxselfemploymentid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
      AND (p_taxselfemploymentid IS NULL OR t.taxselfemploymentid = p_taxselfemploymentid)
      AND t.currencyid IS NOT NULL
    ORDER BY t.taxselfemploymentexpenseid
$$;

-- usp_GetTaxSelfEmploymentExpense_NonUSSimpleList (get-list)
CREATE FUNCTION usp_gettaxselfemploymentexpense_nonussimplelist(
    p_taxreturnid int DEFAULT NULL,
    p_taxselfemploymentid int DEFAULT NULL)
RETURNS TABLE (clientid int, taxreturnid int, taxselfemploymentexpenseid int, expensetypeid int, taxselfemploymentid int, expensetypename varchar, prioryearexpenseamtusd numeric, expenseamttext varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.taxreturnid::int AS taxreturnid,
           t.taxselfemploymentexpenseid::int AS taxselfemploymentexpenseid,
           t.expensetypeid::int AS expensetypeid,
           t.taxselfemploymentid::int AS taxselfemploymentid,
           j1.expensetypename::varchar AS expensetypename,
           (SELECT sum(taxentity_usd(p.expenseamt, p.currencyid, p.taxreturnid)) FROM taxselfemploymentexpense p JOIN taxreturn pr ON pr.taxreturnid = p.taxreturnid JOIN taxreturn cr ON cr.taxreturnid = t.taxreturnid WHERE pr.clientid = cr.clientid AND pr.taxyear = cr.taxyear - 1 AND p.expensetypeid IS NOT DISTINCT FROM t.expensetypeid AND p.otherexpensetext IS NOT DISTINCT FROM t.otherexpensetext)::numeric AS prioryearexpenseamtusd,
           NULLIF(concat_ws(' ', (SELECT c.currencycode FROM currency c WHERE c.currencyid = t.currencyid), to_char(t.expenseamt, 'FM999,999,999,990.00')), '')::varchar AS expenseamttext
    FROM taxselfemploymentexpense t
    LEFT JOIN expensetype j1 ON j1.expensetypeid = t.expensetypeid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
      AND (p_taxselfemploymentid IS NULL OR t.taxselfemploymentid = p_taxselfemploymentid)
      AND t.currencyid IS NOT NULL
    ORDER BY t.taxselfemploymentexpenseid
$$;

-- usp_GetTaxSelfEmploymentExpense_OtherCodeGen (get-list)
CREATE FUNCTION usp_gettaxselfemploymentexpense_othercodegen(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (otherexpensetext varchar, taxreturnid int, usdexpenseamt numeric, taxselfemploymentid int)
LANGUAGE sql STABLE AS $$
    SELECT t.otherexpensetext::varchar AS otherexpensetext,
           t.taxreturnid::int AS taxreturnid,
           taxentity_usd(t.expenseamt, t.currencyid, t.taxreturnid)::numeric AS usdexpenseamt,
           t.taxselfemploymentid::int AS taxselfemploymentid
    FROM taxselfemploymentexpense t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxselfemploymentexpenseid
$$;

-- usp_GetTaxSelfEmploymentExpense_USList (get-list)
CREATE FUNCTION usp_gettaxselfemploymentexpense_uslist(
    p_taxreturnid int DEFAULT NULL,
    p_taxselfemploymentid int DEFAULT NULL)
RETURNS TABLE (expenseamt numeric, taxreturnid int, taxselfemploymentexpenseid int, compositeexpensetext varchar, businessname varchar, currencycode varchar, taxselfemploymentid int, prioryearexpenseamtusd numeric)
LANGUAGE sql STABLE AS $$
    SELECT t.expenseamt::numeric AS expenseamt,
           t.taxreturnid::int AS taxreturnid,
           t.taxselfemploymentexpenseid::int AS taxselfemploymentexpenseid,
           COALESCE(CASE WHEN t.isother THEN t.otherexpensetext END, (SELECT x.expensetypename FROM expensetype x WHERE x.expensetypeid = t.expensetypeid), t.otherexpensetext)::varchar AS compositeexpensetext,
           j1.businessname::varchar AS businessname,
           j2.currencycode::varchar AS currencycode,
           t.taxselfemploymentid::int AS taxselfemploymentid,
           (SELECT sum(taxentity_usd(p.expenseamt, p.currencyid, p.taxreturnid)) FROM taxselfemploymentexpense p JOIN taxreturn pr ON pr.taxreturnid = p.taxreturnid JOIN taxreturn cr ON cr.taxreturnid = t.taxreturnid WHERE pr.clientid = cr.clientid AND pr.taxyear = cr.taxyear - 1 AND p.expensetypeid IS NOT DISTINCT FROM t.expensetypeid AND p.otherexpensetext IS NOT DISTINCT FROM t.otherexpensetext)::numeric AS prioryearexpenseamtusd
    FROM taxselfemploymentexpense t
    LEFT JOIN taxselfemployment j1 ON j1.taxselfemploymentid = t.taxselfemploymentid
    LEFT JOIN currency j2 ON j2.currencyid = t.currencyid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
      AND (p_taxselfemploymentid IS NULL OR t.taxselfemploymentid = p_taxselfemploymentid)
      AND t.currencyid IS NULL
    ORDER BY t.taxselfemploymentexpenseid
$$;

-- usp_GetTaxSelfEmploymentExpense_USSimpleList (get-list)
CREATE FUNCTION usp_gettaxselfemploymentexpense_ussimplelist(
    p_taxreturnid int DEFAULT NULL,
    p_taxselfemploymentid int DEFAULT NULL)
RETURNS TABLE (clientid int, taxreturnid int, taxselfemploymentexpenseid int, expensetypeid int, taxselfemploymentid int, expensetypename varchar, prioryearexpenseamtusd numeric, expenseamttext varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.taxreturnid::int AS taxreturnid,
           t.taxselfemploymentexpenseid::int AS taxselfemploymentexpenseid,
           t.expensetypeid::int AS expensetypeid,
           t.taxselfemploymentid::int AS taxselfemploymentid,
           j1.expensetypename::varchar AS expensetypename,
           (SELECT sum(taxentity_usd(p.expenseamt, p.currencyid, p.taxreturnid)) FROM taxselfemploymentexpense p JOIN taxreturn pr ON pr.taxreturnid = p.taxreturnid JOIN taxreturn cr ON cr.taxreturnid = t.taxreturnid WHERE pr.clientid = cr.clientid AND pr.taxyear = cr.taxyear - 1 AND p.expensetypeid IS NOT DISTINCT FROM t.expensetypeid AND p.otherexpensetext IS NOT DISTINCT FROM t.otherexpensetext)::numeric AS prioryearexpenseamtusd,
           NULLIF(concat_ws(' ', (SELECT c.currencycode FROM currency c WHERE c.currencyid = t.currencyid), to_char(t.expenseamt, 'FM999,999,999,990.00')), '')::varchar AS expenseamttext
    FROM taxselfemploymentexpense t
    LEFT JOIN expensetype j1 ON j1.expensetypeid = t.expensetypeid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
      AND (p_taxselfemploymentid IS NULL OR t.taxselfemploymentid = p_taxselfemploymentid)
      AND t.currencyid IS NULL
    ORDER BY t.taxselfemploymentexpenseid
$$;

-- usp_GetTaxSelfEmploymentVehicle (get-entity)
CREATE FUNCTION usp_gettaxselfemploymentvehicle(
    p_taxselfemploymentvehicleid int DEFAULT NULL)
RETURNS TABLE (businessmileagecount int, carservicedate date, clientid int, commutingmileagecount int, personalmileagecount int, taxreturnid int, taxselfemploymentid int, taxselfemploymentvehicleid int, vehiclename varchar, selfemploymentvehiclefullname varchar, hasproformadata boolean, hasnoproformadata boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.businessmileagecount::int AS businessmileagecount,
           t.carservicedate::date AS carservicedate,
           t.clientid::int AS clientid,
           t.commutingmileagecount::int AS commutingmileagecount,
           t.personalmileagecount::int AS personalmileagecount,
           t.taxreturnid::int AS taxreturnid,
           t.taxselfemploymentid::int AS taxselfemploymentid,
           t.taxselfemploymentvehicleid::int AS taxselfemploymentvehicleid,
           t.vehiclename::varchar AS vehiclename,
           t.vehiclename::varchar AS selfemploymentvehiclefullname,
           EXISTS (SELECT 1 FROM taxselfemploymentvehicle p JOIN taxreturn pr ON pr.taxreturnid = p.taxreturnid JOIN taxreturn cr ON cr.taxreturnid = t.taxreturnid WHERE pr.clientid = cr.clientid AND pr.taxyear = cr.taxyear - 1) AS hasproformadata,
           NOT EXISTS (SELECT 1 FROM taxselfemploymentvehicle p JOIN taxreturn pr ON pr.taxreturnid = p.taxreturnid JOIN taxreturn cr ON cr.taxreturnid = t.taxreturnid WHERE pr.clientid = cr.clientid AND pr.taxyear = cr.taxyear - 1) AS hasnoproformadata
    FROM taxselfemploymentvehicle t
    WHERE (p_taxselfemploymentvehicleid IS NULL OR t.taxselfemploymentvehicleid = p_taxselfemploymentvehicleid)
    ORDER BY t.taxselfemploymentvehicleid
$$;

-- usp_GetTaxSelfEmploymentVehicle_CodeGen (get-list)
CREATE FUNCTION usp_gettaxselfemploymentvehicle_codegen(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (businessmileagecount int, commutingmileagecount int, isactive boolean, isnotactive boolean, taxreturnid int, taxselfemploymentid int, vehiclename varchar, carservicedateustext varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.businessmileagecount::int AS businessmileagecount,
           t.commutingmileagecount::int AS commutingmileagecount,
           COALESCE(j1.isactive, false) AS isactive,
           NOT COALESCE(j1.isactive, false) AS isnotactive,
           t.taxreturnid::int AS taxreturnid,
           t.taxselfemploymentid::int AS taxselfemploymentid,
           t.vehiclename::varchar AS vehiclename,
           to_char(t.carservicedate, 'MM/DD/YYYY')::varchar AS carservicedateustext
    FROM taxselfemploymentvehicle t
    LEFT JOIN client j1 ON j1.clientid = t.clientid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxselfemploymentvehicleid
$$;

-- usp_GetTaxSelfEmploymentVehicle_NonUSList (get-list)
CREATE FUNCTION usp_gettaxselfemploymentvehicle_nonuslist(
    p_taxreturnid int DEFAULT NULL,
    p_taxselfemploymentid int DEFAULT NULL)
RETURNS TABLE (businessmileagecount int, businessname varchar, carservicedate date, commutingmileagecount int, personalmileagecount int, taxreturnid int, taxselfemploymentvehicleid int, vehiclename varchar, taxselfemploymentid int, trafficlightid int, questionstatusname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.businessmileagecount::int AS businessmileagecount,
           j1.businessname::varchar AS businessname,
           t.carservicedate::date AS carservicedate,
           t.commutingmileagecount::int AS commutingmileagecount,
           t.personalmileagecount::int AS personalmileagecount,
           t.taxreturnid::int AS taxreturnid,
           t.taxselfemploymentvehicleid::int AS taxselfemploymentvehicleid,
           t.vehiclename::varchar AS vehiclename,
           t.taxselfemploymentid::int AS taxselfemploymentid,
           taxentity_trafficlightid(t.vehiclename IS NOT NULL AND t.businessmileagecount IS NOT NULL)::int AS trafficlightid,
           taxentity_questionstatusname(t.vehiclename IS NOT NULL AND t.businessmileagecount IS NOT NULL)::varchar AS questionstatusname
    FROM taxselfemploymentvehicle t
    LEFT JOIN taxselfemployment j1 ON j1.taxselfemploymentid = t.taxselfemploymentid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
      AND (p_taxselfemploymentid IS NULL OR t.taxselfemploymentid = p_taxselfemploymentid)
      AND EXISTS (SELECT 1 FROM taxselfemployment s WHERE s.taxselfemploymentid = t.taxselfemploymentid AND s.currencyid IS NOT NULL)
    ORDER BY t.taxselfemploymentvehicleid
$$;

-- usp_GetTaxSelfEmploymentVehicle_NonUSSimpleList (get-list)
CREATE FUNCTION usp_gettaxselfemploymentvehicle_nonussimplelist(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, selfemploymentvehiclefullname varchar, taxreturnid int, taxselfemploymentvehicleid int, trafficlightid int)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.vehiclename::varchar AS selfemploymentvehiclefullname,
           t.taxreturnid::int AS taxreturnid,
           t.taxselfemploymentvehicleid::int AS taxselfemploymentvehicleid,
           taxentity_trafficlightid(t.vehiclename IS NOT NULL AND t.businessmileagecount IS NOT NULL)::int AS trafficlightid
    FROM taxselfemploymentvehicle t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
      AND EXISTS (SELECT 1 FROM taxselfemployment s WHERE s.taxselfemploymentid = t.taxselfemploymentid AND s.currencyid IS NOT NULL)
    ORDER BY t.taxselfemploymentvehicleid
$$;

-- usp_GetTaxSelfEmploymentVehicle_USList (get-list)
CREATE FUNCTION usp_gettaxselfemploymentvehicle_uslist(
    p_taxreturnid int DEFAULT NULL,
    p_taxselfemploymentid int DEFAULT NULL)
RETURNS TABLE (businessmileagecount int, businessname varchar, carservicedate date, commutingmileagecount int, personalmileagecount int, taxreturnid int, taxselfemploymentid int, taxselfemploymentvehicleid int, vehiclename varchar, questionstatusname varchar, trafficlightid int)
LANGUAGE sql STABLE AS $$
    SELECT t.businessmileagecount::int AS businessmileagecount,
           j1.businessname::varchar AS businessname,
           t.carservicedate::date AS carservicedate,
           t.commutingmileagecount::int AS commutingmileagecount,
           t.personalmileagecount::int AS personalmileagecount,
           t.taxreturnid::int AS taxreturnid,
           t.taxselfemploymentid::int AS taxselfemploymentid,
           t.taxselfemploymentvehicleid::int AS taxselfemploymentvehicleid,
           t.vehiclename::varchar AS vehiclename,
           taxentity_questionstatusname(t.vehiclename IS NOT NULL AND t.businessmileagecount IS NOT NULL)::varchar AS questionstatusname,
           taxentity_trafficlightid(t.vehiclename IS NOT NULL AND t.businessmileagecount IS NOT NULL)::int AS trafficlightid
    FROM taxselfemploymentvehicle t
    LEFT JOIN taxselfemployment j1 ON j1.taxselfemploymentid = t.taxselfemploymentid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
      AND (p_taxselfemploymentid IS NULL OR t.taxselfemploymentid = p_taxselfemploymentid)
      AND EXISTS (SELECT 1 FROM taxselfemployment s WHERE s.taxselfemploymentid = t.taxselfemploymentid AND s.currencyid IS NULL)
    ORDER BY t.taxselfemploymentvehicleid
$$;

-- usp_GetTaxSelfEmploymentVehicle_USSimpleList (get-list)
CREATE FUNCTION usp_gettaxselfemploymentvehicle_ussimplelist(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, selfemploymentvehiclefullname varchar, taxreturnid int, taxselfemploymentvehicleid int, trafficlightid int)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.vehiclename::varchar AS selfemploymentvehiclefullname,
           t.taxreturnid::int AS taxreturnid,
           t.taxselfemploymentvehicleid::int AS taxselfemploymentvehicleid,
           taxentity_trafficlightid(t.vehiclename IS NOT NULL AND t.businessmileagecount IS NOT NULL)::int AS trafficlightid
    FROM taxselfemploymentvehicle t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
      AND EXISTS (SELECT 1 FROM taxselfemployment s WHERE s.taxselfemploymentid = t.taxselfemploymentid AND s.currencyid IS NULL)
    ORDER BY t.taxselfemploymentvehicleid
$$;

-- usp_GetTaxStateFiling (get-entity)
CREATE FUNCTION usp_gettaxstatefiling(
    p_taxstatefilingid int DEFAULT NULL)
RETURNS TABLE (clientid int, taxreturnid int, taxstatefilingid int, usstateid int, tsjtypeid int, inclspouse_isno boolean, taxreturnstatusid_isfinal boolean, taxreturnstatusid_isnotopen boolean, taxstatefilingfullname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.taxreturnid::int AS taxreturnid,
           t.taxstatefilingid::int AS taxstatefilingid,
           t.usstateid::int AS usstateid,
           t.tsjtypeid::int AS tsjtypeid,
           COALESCE((SELECT r.inclspouseynanswerid = 2 FROM taxreturn r WHERE r.taxreturnid = t.taxreturnid), false) AS inclspouse_isno,
           COALESCE(j1.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           COALESCE(COALESCE(j1.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           NULLIF(concat_ws(' - ', (SELECT x.usstatename FROM usstate x WHERE x.usstateid = t.usstateid), (SELECT x.tsjtypename FROM tsjtype x WHERE x.tsjtypeid = t.tsjtypeid)), '')::varchar AS taxstatefilingfullname
    FROM taxstatefiling t
    LEFT JOIN taxreturn j1 ON j1.taxreturnid = t.taxreturnid
    WHERE (p_taxstatefilingid IS NULL OR t.taxstatefilingid = p_taxstatefilingid)
    ORDER BY t.taxstatefilingid
$$;

-- usp_GetTaxStateFiling_List (get-list)
CREATE FUNCTION usp_gettaxstatefiling_list(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (taxreturnid int, taxstatefilingid int, tsjtypename varchar, usstatecode varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.taxreturnid::int AS taxreturnid,
           t.taxstatefilingid::int AS taxstatefilingid,
           j1.tsjtypename::varchar AS tsjtypename,
           j2.usstatecode::varchar AS usstatecode
    FROM taxstatefiling t
    LEFT JOIN tsjtype j1 ON j1.tsjtypeid = t.tsjtypeid
    LEFT JOIN usstate j2 ON j2.usstateid = t.usstateid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxstatefilingid
$$;

-- usp_GetTaxStateFiling_SimpleList (get-list)
CREATE FUNCTION usp_gettaxstatefiling_simplelist(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, taxreturnid int, taxstatefilingfullname varchar, taxstatefilingid int, tsjtypename varchar, usstatename varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.taxreturnid::int AS taxreturnid,
           NULLIF(concat_ws(' - ', (SELECT x.usstatename FROM usstate x WHERE x.usstateid = t.usstateid), (SELECT x.tsjtypename FROM tsjtype x WHERE x.tsjtypeid = t.tsjtypeid)), '')::varchar AS taxstatefilingfullname,
           t.taxstatefilingid::int AS taxstatefilingid,
           j1.tsjtypename::varchar AS tsjtypename,
           j2.usstatename::varchar AS usstatename
    FROM taxstatefiling t
    LEFT JOIN tsjtype j1 ON j1.tsjtypeid = t.tsjtypeid
    LEFT JOIN usstate j2 ON j2.usstateid = t.usstateid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxstatefilingid
$$;

-- usp_GetTaxThreshold (get-entity)
CREATE FUNCTION usp_gettaxthreshold(
    p_taxthresholdid int DEFAULT NULL)
RETURNS TABLE (calendaryear int, feieearningsthreshold numeric, taxthresholdid int, givengiftthreshold numeric, maxchildtaxcreditdependentage int, maxdependentcount int, maxheadofhouseholddependentage int, maxheadofhouseholddependentfteage int, maxpropertycount int, receivedgiftthreshold numeric, foreignassetthreshold numeric, fteearningsthreshold numeric, headofhouseholddeduction numeric, marriedfilingjointlydeduction numeric, receivedcorporategiftthreshold numeric, singleormarriedfilingseparatelydeduction numeric, specifiedforeignfinancialassetthreshold numeric, specifiedforeignfinancialassetthresholdendofyear numeric, specifiedforeignfinancialassetthresholdendyearmfj numeric, specifiedforeignfinancialassetthresholdmfj numeric)
LANGUAGE sql STABLE AS $$
    SELECT t.calendaryear::int AS calendaryear,
           t.feieearningsthreshold::numeric AS feieearningsthreshold,
           t.taxthresholdid::int AS taxthresholdid,
           t.givengiftthreshold::numeric AS givengiftthreshold,
           t.maxchildtaxcreditdependentage::int AS maxchildtaxcreditdependentage,
           t.maxdependentcount::int AS maxdependentcount,
           t.maxheadofhouseholddependentage::int AS maxheadofhouseholddependentage,
           t.maxheadofhouseholddependentfteage::int AS maxheadofhouseholddependentfteage,
           t.maxpropertycount::int AS maxpropertycount,
           t.receivedgiftthreshold::numeric AS receivedgiftthreshold,
           t.foreignassetthreshold::numeric AS foreignassetthreshold,
           t.fteearningsthreshold::numeric AS fteearningsthreshold,
           t.headofhouseholddeduction::numeric AS headofhouseholddeduction,
           t.marriedfilingjointlydeduction::numeric AS marriedfilingjointlydeduction,
           t.receivedcorporategiftthreshold::numeric AS receivedcorporategiftthreshold,
           t.singleormarriedfilingseparatelydeduction::numeric AS singleormarriedfilingseparatelydeduction,
           t.specifiedforeignfinancialassetthreshold::numeric AS specifiedforeignfinancialassetthreshold,
           t.specifiedforeignfinancialassetthresholdendofyear::numeric AS specifiedforeignfinancialassetthresholdendofyear,
           t.specifiedforeignfinancialassetthresholdendyearmfj::numeric AS specifiedforeignfinancialassetthresholdendyearmfj,
           t.specifiedforeignfinancialassetthresholdmfj::numeric AS specifiedforeignfinancialassetthresholdmfj
    FROM taxthreshold t
    WHERE (p_taxthresholdid IS NULL OR t.taxthresholdid = p_taxthresholdid)
    ORDER BY t.taxthresholdid
$$;

-- usp_GetTaxThreshold_CaptionHelper (get-special)
CREATE FUNCTION usp_gettaxthreshold_captionhelper(
    p_calendaryear int DEFAULT NULL)
RETURNS TABLE (feieearningsthreshold numeric, foreignassetthreshold numeric, fteearningsthreshold numeric, givengiftthreshold numeric, headofhouseholddeduction numeric, marriedfilingjointlydeduction numeric, maxchildtaxcreditdependentage int, maxdependentcount int, maxheadofhouseholddependentage int, maxheadofhouseholddependentfteage int, maxpropertycount int, receivedcorporategiftthreshold numeric, receivedgiftthreshold numeric, singleormarriedfilingseparatelydeduction numeric, specifiedforeignfinancialassetthreshold numeric, specifiedforeignfinancialassetthresholdendofyear numeric, taxyear int, calendaryear int, specifiedforeignfinancialassetthresholdendyearmfj numeric, specifiedforeignfinancialassetthresholdmfj numeric)
LANGUAGE sql STABLE AS $$
    SELECT t.feieearningsthreshold::numeric AS feieearningsthreshold,
           t.foreignassetthreshold::numeric AS foreignassetthreshold,
           t.fteearningsthreshold::numeric AS fteearningsthreshold,
           t.givengiftthreshold::numeric AS givengiftthreshold,
           t.headofhouseholddeduction::numeric AS headofhouseholddeduction,
           t.marriedfilingjointlydeduction::numeric AS marriedfilingjointlydeduction,
           t.maxchildtaxcreditdependentage::int AS maxchildtaxcreditdependentage,
           t.maxdependentcount::int AS maxdependentcount,
           t.maxheadofhouseholddependentage::int AS maxheadofhouseholddependentage,
           t.maxheadofhouseholddependentfteage::int AS maxheadofhouseholddependentfteage,
           t.maxpropertycount::int AS maxpropertycount,
           t.receivedcorporategiftthreshold::numeric AS receivedcorporategiftthreshold,
           t.receivedgiftthreshold::numeric AS receivedgiftthreshold,
           t.singleormarriedfilingseparatelydeduction::numeric AS singleormarriedfilingseparatelydeduction,
           t.specifiedforeignfinancialassetthreshold::numeric AS specifiedforeignfinancialassetthreshold,
           t.specifiedforeignfinancialassetthresholdendofyear::numeric AS specifiedforeignfinancialassetthresholdendofyear,
           t.taxyear::int AS taxyear,
           t.calendaryear::int AS calendaryear,
           t.specifiedforeignfinancialassetthresholdendyearmfj::numeric AS specifiedforeignfinancialassetthresholdendyearmfj,
           t.specifiedforeignfinancialassetthresholdmfj::numeric AS specifiedforeignfinancialassetthresholdmfj
    FROM taxthreshold t
    WHERE (p_calendaryear IS NULL OR t.calendaryear = p_calendaryear)
    ORDER BY t.taxthresholdid
$$;

-- usp_GetTaxTrip (get-entity)
CREATE FUNCTION usp_gettaxtrip(
    p_taxtripid int DEFAULT NULL)
RETURNS TABLE (arrivaldate date, departuredate date, taxreturnid int, taxtripid int, workingdays int, clientid int, taxtripfullname varchar, tsjtypeid int, inclspouse_isno boolean, versionno int, taxreturnstatusid_isfinal boolean, taxreturnstatusid_isnotopen boolean, usdays int, hasproformadata boolean)
LANGUAGE sql STABLE AS $$
    SELECT t.arrivaldate::date AS arrivaldate,
           t.departuredate::date AS departuredate,
           t.taxreturnid::int AS taxreturnid,
           t.taxtripid::int AS taxtripid,
           t.workingdays::int AS workingdays,
           t.clientid::int AS clientid,
           NULLIF(concat_ws(' - ', to_char(t.arrivaldate, 'MM/DD/YYYY'), to_char(t.departuredate, 'MM/DD/YYYY')), '')::varchar AS taxtripfullname,
           t.tsjtypeid::int AS tsjtypeid,
           COALESCE((SELECT r.inclspouseynanswerid = 2 FROM taxreturn r WHERE r.taxreturnid = t.taxreturnid), false) AS inclspouse_isno,
           (SELECT s.versionno FROM usp_gettaxreturn_simple(t.taxreturnid) s)::int AS versionno,
           COALESCE(j1.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           COALESCE(COALESCE(j1.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           GREATEST(LEAST(t.departuredate, make_date((SELECT r.taxyear FROM taxreturn r WHERE r.taxreturnid = t.taxreturnid), 12, 31)) - GREATEST(t.arrivaldate, make_date((SELECT r.taxyear FROM taxreturn r WHERE r.taxreturnid = t.taxreturnid), 1, 1)) + 1, 0)::int AS usdays,
           EXISTS (SELECT 1 FROM taxtrip p JOIN taxreturn pr ON pr.taxreturnid = p.taxreturnid JOIN taxreturn cr ON cr.taxreturnid = t.taxreturnid WHERE pr.clientid = cr.clientid AND pr.taxyear = cr.taxyear - 1) AS hasproformadata
    FROM taxtrip t
    LEFT JOIN taxreturn j1 ON j1.taxreturnid = t.taxreturnid
    WHERE (p_taxtripid IS NULL OR t.taxtripid = p_taxtripid)
    ORDER BY t.taxtripid
$$;

-- usp_GetTaxTrip_CodeGen (get-list)
CREATE FUNCTION usp_gettaxtrip_codegen(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (arrivaldateustext varchar, departuredateustext varchar, taxreturnid int, workingdays int, cchtaxcountrycode varchar, isspouse boolean, istaxpayer boolean)
LANGUAGE sql STABLE AS $$
    SELECT to_char(t.arrivaldate, 'MM/DD/YYYY')::varchar AS arrivaldateustext,
           to_char(t.departuredate, 'MM/DD/YYYY')::varchar AS departuredateustext,
           t.taxreturnid::int AS taxreturnid,
           t.workingdays::int AS workingdays,
           (SELECT c.cchtaxcountrycode FROM country c WHERE c.isus LIMIT 1)::varchar AS cchtaxcountrycode,
           COALESCE(t.tsjtypeid = 2, false) AS isspouse,
           COALESCE(t.tsjtypeid = 1, false) AS istaxpayer
    FROM taxtrip t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxtripid
$$;

-- usp_GetTaxTrip_List (get-list)
CREATE FUNCTION usp_gettaxtrip_list(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (arrivaldate date, clientid int, departuredate date, taxreturnid int, taxtripid int, usdays int, workingdays int, taxtripfullname varchar, tsjtypename varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.arrivaldate::date AS arrivaldate,
           t.clientid::int AS clientid,
           t.departuredate::date AS departuredate,
           t.taxreturnid::int AS taxreturnid,
           t.taxtripid::int AS taxtripid,
           GREATEST(LEAST(t.departuredate, make_date((SELECT r.taxyear FROM taxreturn r WHERE r.taxreturnid = t.taxreturnid), 12, 31)) - GREATEST(t.arrivaldate, make_date((SELECT r.taxyear FROM taxreturn r WHERE r.taxreturnid = t.taxreturnid), 1, 1)) + 1, 0)::int AS usdays,
           t.workingdays::int AS workingdays,
           NULLIF(concat_ws(' - ', to_char(t.arrivaldate, 'MM/DD/YYYY'), to_char(t.departuredate, 'MM/DD/YYYY')), '')::varchar AS taxtripfullname,
           j1.tsjtypename::varchar AS tsjtypename
    FROM taxtrip t
    LEFT JOIN tsjtype j1 ON j1.tsjtypeid = t.tsjtypeid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxtripid
$$;

-- usp_GetTaxUnemploymentBenefit (get-entity)
CREATE FUNCTION usp_gettaxunemploymentbenefit(
    p_taxunemploymentbenefitid int DEFAULT NULL)
RETURNS TABLE (taxunemploymentbenefitid int, taxreturnid int, clientid int, benefittypeid int, otherbenefittypename varchar, unemploymentbenefitfullname varchar, tsjtypeid int, inclspouse_isno boolean, taxreturnstatusid_isnotopen boolean, taxreturnstatusid_isfinal boolean, countryid int, benefitamt numeric, currencyid int)
LANGUAGE sql STABLE AS $$
    SELECT t.taxunemploymentbenefitid::int AS taxunemploymentbenefitid,
           t.taxreturnid::int AS taxreturnid,
           t.clientid::int AS clientid,
           t.benefittypeid::int AS benefittypeid,
           t.otherbenefittypename::varchar AS otherbenefittypename,
           NULLIF(concat_ws(' - ', (SELECT CASE WHEN x.isother THEN COALESCE(t.otherbenefittypename, x.benefittypename) ELSE x.benefittypename END FROM benefittype x WHERE x.benefittypeid = t.benefittypeid), to_char(t.benefitamt, 'FM999,999,999,990.00')), '')::varchar AS unemploymentbenefitfullname,
           t.tsjtypeid::int AS tsjtypeid,
           COALESCE((SELECT r.inclspouseynanswerid = 2 FROM taxreturn r WHERE r.taxreturnid = t.taxreturnid), false) AS inclspouse_isno,
           COALESCE(COALESCE(j1.taxreturnstatusid, 1) <> 1, false) AS taxreturnstatusid_isnotopen,
           COALESCE(j1.taxreturnstatusid IN (2, 3), false) AS taxreturnstatusid_isfinal,
           t.countryid::int AS countryid,
           t.benefitamt::numeric AS benefitamt,
           t.currencyid::int AS currencyid
    FROM taxunemploymentbenefit t
    LEFT JOIN taxreturn j1 ON j1.taxreturnid = t.taxreturnid
    WHERE (p_taxunemploymentbenefitid IS NULL OR t.taxunemploymentbenefitid = p_taxunemploymentbenefitid)
    ORDER BY t.taxunemploymentbenefitid
$$;

-- usp_GetTaxUnemploymentBenefit_List (get-list)
CREATE FUNCTION usp_gettaxunemploymentbenefit_list(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (taxunemploymentbenefitid int, taxreturnid int, countryname varchar, tsjtypename varchar, compositebenefittypename varchar, benefitamt numeric, currencycode varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.taxunemploymentbenefitid::int AS taxunemploymentbenefitid,
           t.taxreturnid::int AS taxreturnid,
           j1.countryname::varchar AS countryname,
           j2.tsjtypename::varchar AS tsjtypename,
           (SELECT CASE WHEN x.isother THEN COALESCE(t.otherbenefittypename, x.benefittypename) ELSE x.benefittypename END FROM benefittype x WHERE x.benefittypeid = t.benefittypeid)::varchar AS compositebenefittypename,
           t.benefitamt::numeric AS benefitamt,
           j3.currencycode::varchar AS currencycode
    FROM taxunemploymentbenefit t
    LEFT JOIN country j1 ON j1.countryid = t.countryid
    LEFT JOIN tsjtype j2 ON j2.tsjtypeid = t.tsjtypeid
    LEFT JOIN currency j3 ON j3.currencyid = t.currencyid
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxunemploymentbenefitid
$$;

-- usp_GetTaxUnemploymentBenefit_SimpleList (get-list)
CREATE FUNCTION usp_gettaxunemploymentbenefit_simplelist(
    p_taxreturnid int DEFAULT NULL)
RETURNS TABLE (clientid int, taxreturnid int, taxunemploymentbenefitid int, unemploymentbenefitfullname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.clientid::int AS clientid,
           t.taxreturnid::int AS taxreturnid,
           t.taxunemploymentbenefitid::int AS taxunemploymentbenefitid,
           NULLIF(concat_ws(' - ', (SELECT CASE WHEN x.isother THEN COALESCE(t.otherbenefittypename, x.benefittypename) ELSE x.benefittypename END FROM benefittype x WHERE x.benefittypeid = t.benefittypeid), to_char(t.benefitamt, 'FM999,999,999,990.00')), '')::varchar AS unemploymentbenefitfullname
    FROM taxunemploymentbenefit t
    WHERE (p_taxreturnid IS NULL OR t.taxreturnid = p_taxreturnid)
    ORDER BY t.taxunemploymentbenefitid
$$;

-- usp_SaveTaxAdvanceChildTaxCredit (save)
CREATE FUNCTION usp_savetaxadvancechildtaxcredit(
    p_taxadvancechildtaxcreditid int DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL,
    p_creditamt numeric DEFAULT NULL,
    p_creditdate date DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxadvancechildtaxcreditid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxadvancechildtaxcreditid IS NULL THEN
        INSERT INTO taxadvancechildtaxcredit (taxreturnid, creditamt, creditdate, addedbyuid)
        VALUES (p_taxreturnid, p_creditamt, p_creditdate, p_webuid)
        RETURNING taxadvancechildtaxcredit.taxadvancechildtaxcreditid INTO p_taxadvancechildtaxcreditid;
    ELSE
        UPDATE taxadvancechildtaxcredit SET taxreturnid = p_taxreturnid,
            creditamt = p_creditamt,
            creditdate = p_creditdate,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxadvancechildtaxcredit.taxadvancechildtaxcreditid = p_taxadvancechildtaxcreditid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Advance Child Tax Credit';
        END IF;
    END IF;
    -- The row's client is its tax return's (the editor sends no client)
    UPDATE taxadvancechildtaxcredit SET clientid = r.clientid FROM taxreturn r WHERE taxadvancechildtaxcredit.taxadvancechildtaxcreditid = p_taxadvancechildtaxcreditid AND r.taxreturnid = taxadvancechildtaxcredit.taxreturnid;
    RETURN QUERY SELECT p_taxadvancechildtaxcreditid;
END $$;

-- usp_SaveTaxAlimony_Paid (save-variant)
CREATE FUNCTION usp_savetaxalimony_paid(
    p_taxalimonyid int DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL,
    p_tsjtypeid int DEFAULT NULL,
    p_currencyid int DEFAULT NULL,
    p_alimonyamt numeric DEFAULT NULL,
    p_agreementdate date DEFAULT NULL,
    p_socialsecurityno varchar DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxalimonyid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxalimonyid IS NULL THEN
        INSERT INTO taxalimony (taxreturnid, tsjtypeid, currencyid, alimonyamt, agreementdate, socialsecurityno, addedbyuid, ispaid)
        VALUES (p_taxreturnid, p_tsjtypeid, p_currencyid, p_alimonyamt, p_agreementdate, p_socialsecurityno, p_webuid, true)
        RETURNING taxalimony.taxalimonyid INTO p_taxalimonyid;
    ELSE
        UPDATE taxalimony SET taxreturnid = p_taxreturnid,
            tsjtypeid = p_tsjtypeid,
            currencyid = p_currencyid,
            alimonyamt = p_alimonyamt,
            agreementdate = p_agreementdate,
            socialsecurityno = p_socialsecurityno,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxalimony.taxalimonyid = p_taxalimonyid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Alimony';
        END IF;
    END IF;
    -- The row's client is its tax return's (the editor sends no client)
    UPDATE taxalimony SET clientid = r.clientid FROM taxreturn r WHERE taxalimony.taxalimonyid = p_taxalimonyid AND r.taxreturnid = taxalimony.taxreturnid;
    RETURN QUERY SELECT p_taxalimonyid;
END $$;

-- usp_SaveTaxAlimony_Received (save-variant)
CREATE FUNCTION usp_savetaxalimony_received(
    p_taxalimonyid int DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL,
    p_tsjtypeid int DEFAULT NULL,
    p_currencyid int DEFAULT NULL,
    p_alimonyamt numeric DEFAULT NULL,
    p_agreementdate date DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxalimonyid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxalimonyid IS NULL THEN
        INSERT INTO taxalimony (taxreturnid, tsjtypeid, currencyid, alimonyamt, agreementdate, addedbyuid)
        VALUES (p_taxreturnid, p_tsjtypeid, p_currencyid, p_alimonyamt, p_agreementdate, p_webuid)
        RETURNING taxalimony.taxalimonyid INTO p_taxalimonyid;
    ELSE
        UPDATE taxalimony SET taxreturnid = p_taxreturnid,
            tsjtypeid = p_tsjtypeid,
            currencyid = p_currencyid,
            alimonyamt = p_alimonyamt,
            agreementdate = p_agreementdate,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxalimony.taxalimonyid = p_taxalimonyid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Alimony';
        END IF;
    END IF;
    -- The row's client is its tax return's (the editor sends no client)
    UPDATE taxalimony SET clientid = r.clientid FROM taxreturn r WHERE taxalimony.taxalimonyid = p_taxalimonyid AND r.taxreturnid = taxalimony.taxreturnid;
    RETURN QUERY SELECT p_taxalimonyid;
END $$;

-- usp_SaveTaxAuthority (save)
CREATE FUNCTION usp_savetaxauthority(
    p_isactive boolean DEFAULT NULL,
    p_taxauthorityid int DEFAULT NULL,
    p_taxauthorityname varchar DEFAULT NULL)
RETURNS TABLE (taxauthorityid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF COALESCE(trim(p_taxauthorityname), '') = '' THEN
        RAISE EXCEPTION '* The Tax Authority name is required';
    END IF;
    IF EXISTS (SELECT FROM taxauthority x WHERE lower(x.taxauthorityname) = lower(trim(p_taxauthorityname))
               AND x.taxauthorityid IS DISTINCT FROM p_taxauthorityid) THEN
        RAISE EXCEPTION '* A Tax Authority named ''%'' already exists', trim(p_taxauthorityname);
    END IF;
    IF p_taxauthorityid IS NULL THEN
        INSERT INTO taxauthority (isactive, taxauthorityname, addedbyuid)
        VALUES (COALESCE(p_isactive, false), p_taxauthorityname, NULL)
        RETURNING taxauthority.taxauthorityid INTO p_taxauthorityid;
    ELSE
        UPDATE taxauthority SET isactive = COALESCE(p_isactive, false),
            taxauthorityname = p_taxauthorityname,
            updatedbyuid = NULL,
            updateddatetime = localtimestamp
        WHERE taxauthority.taxauthorityid = p_taxauthorityid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Authority';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxauthorityid;
END $$;

-- usp_SaveTaxCapitalGain (save)
CREATE FUNCTION usp_savetaxcapitalgain(
    p_taxcapitalgainid int DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL,
    p_tsjtypeid int DEFAULT NULL,
    p_countryid int DEFAULT NULL,
    p_sharename varchar DEFAULT NULL,
    p_shareqty numeric DEFAULT NULL,
    p_purchasedate date DEFAULT NULL,
    p_saledate date DEFAULT NULL,
    p_currencyid int DEFAULT NULL,
    p_purchaseprice numeric DEFAULT NULL,
    p_saleprice numeric DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxcapitalgainid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxcapitalgainid IS NULL THEN
        INSERT INTO taxcapitalgain (taxreturnid, tsjtypeid, countryid, sharename, shareqty, purchasedate, saledate, currencyid, purchaseprice, saleprice, addedbyuid)
        VALUES (p_taxreturnid, p_tsjtypeid, p_countryid, p_sharename, p_shareqty, p_purchasedate, p_saledate, p_currencyid, p_purchaseprice, p_saleprice, p_webuid)
        RETURNING taxcapitalgain.taxcapitalgainid INTO p_taxcapitalgainid;
    ELSE
        UPDATE taxcapitalgain SET taxreturnid = p_taxreturnid,
            tsjtypeid = p_tsjtypeid,
            countryid = p_countryid,
            sharename = p_sharename,
            shareqty = p_shareqty,
            purchasedate = p_purchasedate,
            saledate = p_saledate,
            currencyid = p_currencyid,
            purchaseprice = p_purchaseprice,
            saleprice = p_saleprice,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxcapitalgain.taxcapitalgainid = p_taxcapitalgainid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Capital Gain';
        END IF;
    END IF;
    -- The row's client is its tax return's (the editor sends no client)
    UPDATE taxcapitalgain SET clientid = r.clientid FROM taxreturn r WHERE taxcapitalgain.taxcapitalgainid = p_taxcapitalgainid AND r.taxreturnid = taxcapitalgain.taxreturnid;
    RETURN QUERY SELECT p_taxcapitalgainid;
END $$;

-- usp_SaveTaxCapitalGainProperty (save)
CREATE FUNCTION usp_savetaxcapitalgainproperty(
    p_taxcapitalgainpropertyid int DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL,
    p_tsjtypeid int DEFAULT NULL,
    p_propertyaddressid int DEFAULT NULL,
    p_purchasedate date DEFAULT NULL,
    p_saledate date DEFAULT NULL,
    p_saleexpenseamt numeric DEFAULT NULL,
    p_saleexpensetext varchar DEFAULT NULL,
    p_everrentedynanswerid int DEFAULT NULL,
    p_noofrentaldays int DEFAULT NULL,
    p_primaryresidenceynanswerid int DEFAULT NULL,
    p_othersaleynanswerid int DEFAULT NULL,
    p_homeexclusionynanswerid int DEFAULT NULL,
    p_currencyid int DEFAULT NULL,
    p_purchaseprice numeric DEFAULT NULL,
    p_saleprice numeric DEFAULT NULL,
    p_propertyimprovementynanswerid int DEFAULT NULL,
    p_settlementynanswerid int DEFAULT NULL,
    p_settlementdate date DEFAULT NULL,
    p_settlementcurrencyid int DEFAULT NULL,
    p_settlementamt numeric DEFAULT NULL,
    p_webuid int DEFAULT NULL,
    p_mortgageoriginationdate date DEFAULT NULL,
    p_mortgagelastnegotiateddate date DEFAULT NULL)
RETURNS TABLE (taxcapitalgainpropertyid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxcapitalgainpropertyid IS NULL THEN
        INSERT INTO taxcapitalgainproperty (taxreturnid, tsjtypeid, propertyaddressid, purchasedate, saledate, saleexpenseamt, saleexpensetext, everrentedynanswerid, noofrentaldays, primaryresidenceynanswerid, othersaleynanswerid, homeexclusionynanswerid, currencyid, purchaseprice, saleprice, propertyimprovementynanswerid, settlementynanswerid, settlementdate, settlementcurrencyid, settlementamt, mortgageoriginationdate, mortgagelastnegotiateddate, addedbyuid)
        VALUES (p_taxreturnid, p_tsjtypeid, p_propertyaddressid, p_purchasedate, p_saledate, p_saleexpenseamt, p_saleexpensetext, p_everrentedynanswerid, p_noofrentaldays, p_primaryresidenceynanswerid, p_othersaleynanswerid, p_homeexclusionynanswerid, p_currencyid, p_purchaseprice, p_saleprice, p_propertyimprovementynanswerid, p_settlementynanswerid, p_settlementdate, p_settlementcurrencyid, p_settlementamt, p_mortgageoriginationdate, p_mortgagelastnegotiateddate, p_webuid)
        RETURNING taxcapitalgainproperty.taxcapitalgainpropertyid INTO p_taxcapitalgainpropertyid;
    ELSE
        UPDATE taxcapitalgainproperty SET taxreturnid = p_taxreturnid,
            tsjtypeid = p_tsjtypeid,
            propertyaddressid = p_propertyaddressid,
            purchasedate = p_purchasedate,
            saledate = p_saledate,
            saleexpenseamt = p_saleexpenseamt,
            saleexpensetext = p_saleexpensetext,
            everrentedynanswerid = p_everrentedynanswerid,
            noofrentaldays = p_noofrentaldays,
            primaryresidenceynanswerid = p_primaryresidenceynanswerid,
            othersaleynanswerid = p_othersaleynanswerid,
            homeexclusionynanswerid = p_homeexclusionynanswerid,
            currencyid = p_currencyid,
            purchaseprice = p_purchaseprice,
            saleprice = p_saleprice,
            propertyimprovementynanswerid = p_propertyimprovementynanswerid,
            settlementynanswerid = p_settlementynanswerid,
            settlementdate = p_settlementdate,
            settlementcurrencyid = p_settlementcurrencyid,
            settlementamt = p_settlementamt,
            mortgageoriginationdate = p_mortgageoriginationdate,
            mortgagelastnegotiateddate = p_mortgagelastnegotiateddate,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxcapitalgainproperty.taxcapitalgainpropertyid = p_taxcapitalgainpropertyid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Capital Gain Property';
        END IF;
    END IF;
    -- The row's client is its tax return's (the editor sends no client)
    UPDATE taxcapitalgainproperty SET clientid = r.clientid FROM taxreturn r WHERE taxcapitalgainproperty.taxcapitalgainpropertyid = p_taxcapitalgainpropertyid AND r.taxreturnid = taxcapitalgainproperty.taxreturnid;
    RETURN QUERY SELECT p_taxcapitalgainpropertyid;
END $$;

-- usp_SaveTaxCapitalGainPropertyImprovement (save)
CREATE FUNCTION usp_savetaxcapitalgainpropertyimprovement(
    p_taxcapitalgainpropertyimprovementid int DEFAULT NULL,
    p_taxcapitalgainpropertyid int DEFAULT NULL,
    p_improvementtypeid int DEFAULT NULL,
    p_otherimprovementtext varchar DEFAULT NULL,
    p_currencyid int DEFAULT NULL,
    p_improvementamt numeric DEFAULT NULL,
    p_improvementdate date DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxcapitalgainpropertyimprovementid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxcapitalgainpropertyimprovementid IS NULL THEN
        INSERT INTO taxcapitalgainpropertyimprovement (taxcapitalgainpropertyid, improvementtypeid, otherimprovementtext, currencyid, improvementamt, improvementdate, addedbyuid)
        VALUES (p_taxcapitalgainpropertyid, p_improvementtypeid, p_otherimprovementtext, p_currencyid, p_improvementamt, p_improvementdate, p_webuid)
        RETURNING taxcapitalgainpropertyimprovement.taxcapitalgainpropertyimprovementid INTO p_taxcapitalgainpropertyimprovementid;
    ELSE
        UPDATE taxcapitalgainpropertyimprovement SET taxcapitalgainpropertyid = p_taxcapitalgainpropertyid,
            improvementtypeid = p_improvementtypeid,
            otherimprovementtext = p_otherimprovementtext,
            currencyid = p_currencyid,
            improvementamt = p_improvementamt,
            improvementdate = p_improvementdate,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxcapitalgainpropertyimprovement.taxcapitalgainpropertyimprovementid = p_taxcapitalgainpropertyimprovementid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Capital Gain Property Improvement';
        END IF;
    END IF;
    -- The row's tax return and client are its capitalgainproperty's (the editor sends neither)
    UPDATE taxcapitalgainpropertyimprovement SET taxreturnid = p.taxreturnid, clientid = p.clientid FROM taxcapitalgainproperty p WHERE taxcapitalgainpropertyimprovement.taxcapitalgainpropertyimprovementid = p_taxcapitalgainpropertyimprovementid AND p.taxcapitalgainpropertyid = taxcapitalgainpropertyimprovement.taxcapitalgainpropertyid;
    RETURN QUERY SELECT p_taxcapitalgainpropertyimprovementid;
END $$;

-- usp_SaveTaxCapitalGainPropertyRentalPeriod (save)
CREATE FUNCTION usp_savetaxcapitalgainpropertyrentalperiod(
    p_taxcapitalgainpropertyrentalperiodid int DEFAULT NULL,
    p_taxcapitalgainpropertyid int DEFAULT NULL,
    p_startdate date DEFAULT NULL,
    p_enddate date DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxcapitalgainpropertyrentalperiodid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxcapitalgainpropertyrentalperiodid IS NULL THEN
        INSERT INTO taxcapitalgainpropertyrentalperiod (taxcapitalgainpropertyid, startdate, enddate, addedbyuid)
        VALUES (p_taxcapitalgainpropertyid, p_startdate, p_enddate, p_webuid)
        RETURNING taxcapitalgainpropertyrentalperiod.taxcapitalgainpropertyrentalperiodid INTO p_taxcapitalgainpropertyrentalperiodid;
    ELSE
        UPDATE taxcapitalgainpropertyrentalperiod SET taxcapitalgainpropertyid = p_taxcapitalgainpropertyid,
            startdate = p_startdate,
            enddate = p_enddate,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxcapitalgainpropertyrentalperiod.taxcapitalgainpropertyrentalperiodid = p_taxcapitalgainpropertyrentalperiodid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Capital Gain Property Rental Period';
        END IF;
    END IF;
    -- The row's tax return and client are its capitalgainproperty's (the editor sends neither)
    UPDATE taxcapitalgainpropertyrentalperiod SET taxreturnid = p.taxreturnid, clientid = p.clientid FROM taxcapitalgainproperty p WHERE taxcapitalgainpropertyrentalperiod.taxcapitalgainpropertyrentalperiodid = p_taxcapitalgainpropertyrentalperiodid AND p.taxcapitalgainpropertyid = taxcapitalgainpropertyrentalperiod.taxcapitalgainpropertyid;
    RETURN QUERY SELECT p_taxcapitalgainpropertyrentalperiodid;
END $$;

-- usp_SaveTaxCharityContribution (save)
CREATE FUNCTION usp_savetaxcharitycontribution(
    p_taxcharitycontributionid int DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL,
    p_charityname varchar DEFAULT NULL,
    p_costamt numeric DEFAULT NULL,
    p_donationdate date DEFAULT NULL,
    p_notes varchar DEFAULT NULL,
    p_propertyacquireddate date DEFAULT NULL,
    p_charityaddressid int DEFAULT NULL,
    p_fairmarketvalue numeric DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxcharitycontributionid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxcharitycontributionid IS NULL THEN
        INSERT INTO taxcharitycontribution (taxreturnid, charityname, costamt, donationdate, notes, propertyacquireddate, charityaddressid, fairmarketvalue, addedbyuid)
        VALUES (p_taxreturnid, p_charityname, p_costamt, p_donationdate, p_notes, p_propertyacquireddate, p_charityaddressid, p_fairmarketvalue, p_webuid)
        RETURNING taxcharitycontribution.taxcharitycontributionid INTO p_taxcharitycontributionid;
    ELSE
        UPDATE taxcharitycontribution SET taxreturnid = p_taxreturnid,
            charityname = p_charityname,
            costamt = p_costamt,
            donationdate = p_donationdate,
            notes = p_notes,
            propertyacquireddate = p_propertyacquireddate,
            charityaddressid = p_charityaddressid,
            fairmarketvalue = p_fairmarketvalue,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxcharitycontribution.taxcharitycontributionid = p_taxcharitycontributionid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Charity Contribution';
        END IF;
    END IF;
    -- The row's client is its tax return's (the editor sends no client)
    UPDATE taxcharitycontribution SET clientid = r.clientid FROM taxreturn r WHERE taxcharitycontribution.taxcharitycontributionid = p_taxcharitycontributionid AND r.taxreturnid = taxcharitycontribution.taxreturnid;
    RETURN QUERY SELECT p_taxcharitycontributionid;
END $$;

-- usp_SaveTaxCompany (save)
CREATE FUNCTION usp_savetaxcompany(
    p_taxcompanyid int DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL,
    p_companyname varchar DEFAULT NULL,
    p_countryid int DEFAULT NULL,
    p_ownership100percentynanswerid int DEFAULT NULL,
    p_form5471filedtypeid int DEFAULT NULL,
    p_continuetofileynanswerid int DEFAULT NULL,
    p_completebeforeapril15ynanswerid int DEFAULT NULL,
    p_extensionynanswerid int DEFAULT NULL,
    p_treatasfdeynanswerid int DEFAULT NULL,
    p_companyquestionnaireynanswerid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxcompanyid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxcompanyid IS NULL THEN
        INSERT INTO taxcompany (taxreturnid, companyname, countryid, ownership100percentynanswerid, form5471filedtypeid, continuetofileynanswerid, completebeforeapril15ynanswerid, extensionynanswerid, treatasfdeynanswerid, companyquestionnaireynanswerid, addedbyuid)
        VALUES (p_taxreturnid, p_companyname, p_countryid, p_ownership100percentynanswerid, p_form5471filedtypeid, p_continuetofileynanswerid, p_completebeforeapril15ynanswerid, p_extensionynanswerid, p_treatasfdeynanswerid, p_companyquestionnaireynanswerid, p_webuid)
        RETURNING taxcompany.taxcompanyid INTO p_taxcompanyid;
    ELSE
        UPDATE taxcompany SET taxreturnid = p_taxreturnid,
            companyname = p_companyname,
            countryid = p_countryid,
            ownership100percentynanswerid = p_ownership100percentynanswerid,
            form5471filedtypeid = p_form5471filedtypeid,
            continuetofileynanswerid = p_continuetofileynanswerid,
            completebeforeapril15ynanswerid = p_completebeforeapril15ynanswerid,
            extensionynanswerid = p_extensionynanswerid,
            treatasfdeynanswerid = p_treatasfdeynanswerid,
            companyquestionnaireynanswerid = p_companyquestionnaireynanswerid,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxcompany.taxcompanyid = p_taxcompanyid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Company';
        END IF;
    END IF;
    -- The row's client is its tax return's (the editor sends no client)
    UPDATE taxcompany SET clientid = r.clientid FROM taxreturn r WHERE taxcompany.taxcompanyid = p_taxcompanyid AND r.taxreturnid = taxcompany.taxreturnid;
    RETURN QUERY SELECT p_taxcompanyid;
END $$;

-- usp_SaveTaxDependent (save)
CREATE FUNCTION usp_savetaxdependent(
    p_taxdependentid int DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL,
    p_firstname varchar DEFAULT NULL,
    p_middlename varchar DEFAULT NULL,
    p_lastname varchar DEFAULT NULL,
    p_taxrelationshipid int DEFAULT NULL,
    p_otherrelationshiptext varchar DEFAULT NULL,
    p_birthdate date DEFAULT NULL,
    p_uscitizenynanswerid int DEFAULT NULL,
    p_greencardynanswerid int DEFAULT NULL,
    p_compositesocialsecurityno varchar DEFAULT NULL,
    p_contributionynanswerid int DEFAULT NULL,
    p_fteynanswerid int DEFAULT NULL,
    p_householdynanswerid int DEFAULT NULL,
    p_householddays int DEFAULT NULL,
    p_webuid int DEFAULT NULL,
    p_enddate date DEFAULT NULL,
    p_startdate date DEFAULT NULL)
RETURNS TABLE (taxdependentid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxdependentid IS NULL THEN
        INSERT INTO taxdependent (taxreturnid, firstname, middlename, lastname, taxrelationshipid, otherrelationshiptext, birthdate, uscitizenynanswerid, greencardynanswerid, compositesocialsecurityno, contributionynanswerid, fteynanswerid, householdynanswerid, householddays, enddate, startdate, addedbyuid)
        VALUES (p_taxreturnid, p_firstname, p_middlename, p_lastname, p_taxrelationshipid, p_otherrelationshiptext, p_birthdate, p_uscitizenynanswerid, p_greencardynanswerid, p_compositesocialsecurityno, p_contributionynanswerid, p_fteynanswerid, p_householdynanswerid, p_householddays, p_enddate, p_startdate, p_webuid)
        RETURNING taxdependent.taxdependentid INTO p_taxdependentid;
    ELSE
        UPDATE taxdependent SET taxreturnid = p_taxreturnid,
            firstname = p_firstname,
            middlename = p_middlename,
            lastname = p_lastname,
            taxrelationshipid = p_taxrelationshipid,
            otherrelationshiptext = p_otherrelationshiptext,
            birthdate = p_birthdate,
            uscitizenynanswerid = p_uscitizenynanswerid,
            greencardynanswerid = p_greencardynanswerid,
            compositesocialsecurityno = p_compositesocialsecurityno,
            contributionynanswerid = p_contributionynanswerid,
            fteynanswerid = p_fteynanswerid,
            householdynanswerid = p_householdynanswerid,
            householddays = p_householddays,
            enddate = p_enddate,
            startdate = p_startdate,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxdependent.taxdependentid = p_taxdependentid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Dependent';
        END IF;
    END IF;
    -- The row's client is its tax return's (the editor sends no client)
    UPDATE taxdependent SET clientid = r.clientid FROM taxreturn r WHERE taxdependent.taxdependentid = p_taxdependentid AND r.taxreturnid = taxdependent.taxreturnid;
    RETURN QUERY SELECT p_taxdependentid;
END $$;

-- usp_SaveTaxDependentExpense (save)
CREATE FUNCTION usp_savetaxdependentexpense(
    p_taxdependentexpenseid int DEFAULT NULL,
    p_taxdependentproviderid int DEFAULT NULL,
    p_taxdependentid int DEFAULT NULL,
    p_currencyid int DEFAULT NULL,
    p_expenseamt numeric DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxdependentexpenseid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxdependentexpenseid IS NULL THEN
        INSERT INTO taxdependentexpense (taxdependentproviderid, taxdependentid, currencyid, expenseamt, addedbyuid)
        VALUES (p_taxdependentproviderid, p_taxdependentid, p_currencyid, p_expenseamt, p_webuid)
        RETURNING taxdependentexpense.taxdependentexpenseid INTO p_taxdependentexpenseid;
    ELSE
        UPDATE taxdependentexpense SET taxdependentproviderid = p_taxdependentproviderid,
            taxdependentid = p_taxdependentid,
            currencyid = p_currencyid,
            expenseamt = p_expenseamt,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxdependentexpense.taxdependentexpenseid = p_taxdependentexpenseid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Dependent Expense';
        END IF;
    END IF;
    -- The row's tax return and client are its dependent's (the editor sends neither)
    UPDATE taxdependentexpense SET taxreturnid = p.taxreturnid, clientid = p.clientid FROM taxdependent p WHERE taxdependentexpense.taxdependentexpenseid = p_taxdependentexpenseid AND p.taxdependentid = taxdependentexpense.taxdependentid;
    RETURN QUERY SELECT p_taxdependentexpenseid;
END $$;

-- usp_SaveTaxDependentProvider (save)
CREATE FUNCTION usp_savetaxdependentprovider(
    p_taxdependentproviderid int DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL,
    p_tsjtypeid int DEFAULT NULL,
    p_providertypeid int DEFAULT NULL,
    p_providername varchar DEFAULT NULL,
    p_provideraddressid int DEFAULT NULL,
    p_providerref varchar DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxdependentproviderid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxdependentproviderid IS NULL THEN
        INSERT INTO taxdependentprovider (taxreturnid, tsjtypeid, providertypeid, providername, provideraddressid, providerref, addedbyuid)
        VALUES (p_taxreturnid, p_tsjtypeid, p_providertypeid, p_providername, p_provideraddressid, p_providerref, p_webuid)
        RETURNING taxdependentprovider.taxdependentproviderid INTO p_taxdependentproviderid;
    ELSE
        UPDATE taxdependentprovider SET taxreturnid = p_taxreturnid,
            tsjtypeid = p_tsjtypeid,
            providertypeid = p_providertypeid,
            providername = p_providername,
            provideraddressid = p_provideraddressid,
            providerref = p_providerref,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxdependentprovider.taxdependentproviderid = p_taxdependentproviderid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Dependent Provider';
        END IF;
    END IF;
    -- The row's client is its tax return's (the editor sends no client)
    UPDATE taxdependentprovider SET clientid = r.clientid FROM taxreturn r WHERE taxdependentprovider.taxdependentproviderid = p_taxdependentproviderid AND r.taxreturnid = taxdependentprovider.taxreturnid;
    RETURN QUERY SELECT p_taxdependentproviderid;
END $$;

-- usp_SaveTaxDividend_NonUS (save-variant)
CREATE FUNCTION usp_savetaxdividend_nonus(
    p_taxdividendid int DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL,
    p_payername varchar DEFAULT NULL,
    p_tsjtypeid int DEFAULT NULL,
    p_countryid int DEFAULT NULL,
    p_currencyid int DEFAULT NULL,
    p_dividendamt numeric DEFAULT NULL,
    p_taxamt numeric DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxdividendid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxdividendid IS NULL THEN
        INSERT INTO taxdividend (taxreturnid, payername, tsjtypeid, countryid, currencyid, dividendamt, taxamt, addedbyuid)
        VALUES (p_taxreturnid, p_payername, p_tsjtypeid, p_countryid, p_currencyid, p_dividendamt, p_taxamt, p_webuid)
        RETURNING taxdividend.taxdividendid INTO p_taxdividendid;
    ELSE
        UPDATE taxdividend SET taxreturnid = p_taxreturnid,
            payername = p_payername,
            tsjtypeid = p_tsjtypeid,
            countryid = p_countryid,
            currencyid = p_currencyid,
            dividendamt = p_dividendamt,
            taxamt = p_taxamt,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxdividend.taxdividendid = p_taxdividendid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Dividend';
        END IF;
    END IF;
    -- The row's client is its tax return's (the editor sends no client)
    UPDATE taxdividend SET clientid = r.clientid FROM taxreturn r WHERE taxdividend.taxdividendid = p_taxdividendid AND r.taxreturnid = taxdividend.taxreturnid;
    RETURN QUERY SELECT p_taxdividendid;
END $$;

-- usp_SaveTaxDividend_US (save-variant)
CREATE FUNCTION usp_savetaxdividend_us(
    p_taxdividendid int DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL,
    p_payername varchar DEFAULT NULL,
    p_tsjtypeid int DEFAULT NULL,
    p_dividendamt numeric DEFAULT NULL,
    p_taxamt numeric DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxdividendid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxdividendid IS NULL THEN
        INSERT INTO taxdividend (taxreturnid, payername, tsjtypeid, dividendamt, taxamt, addedbyuid)
        VALUES (p_taxreturnid, p_payername, p_tsjtypeid, p_dividendamt, p_taxamt, p_webuid)
        RETURNING taxdividend.taxdividendid INTO p_taxdividendid;
    ELSE
        UPDATE taxdividend SET taxreturnid = p_taxreturnid,
            payername = p_payername,
            tsjtypeid = p_tsjtypeid,
            dividendamt = p_dividendamt,
            taxamt = p_taxamt,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxdividend.taxdividendid = p_taxdividendid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Dividend';
        END IF;
    END IF;
    -- The row's client is its tax return's (the editor sends no client)
    UPDATE taxdividend SET clientid = r.clientid FROM taxreturn r WHERE taxdividend.taxdividendid = p_taxdividendid AND r.taxreturnid = taxdividend.taxreturnid;
    RETURN QUERY SELECT p_taxdividendid;
END $$;

-- usp_SaveTaxEmployer (save)
CREATE FUNCTION usp_savetaxemployer(
    p_taxemployerid int DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL,
    p_employername varchar DEFAULT NULL,
    p_tsjtypeid int DEFAULT NULL,
    p_employeraddressid int DEFAULT NULL,
    p_employmentstartdate date DEFAULT NULL,
    p_employmentenddate date DEFAULT NULL,
    p_webuid int DEFAULT NULL,
    p_defaultcurrencyid int DEFAULT NULL,
    p_employertypeid int DEFAULT NULL,
    p_otheremployertypename varchar DEFAULT NULL)
RETURNS TABLE (taxemployerid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxemployerid IS NULL THEN
        INSERT INTO taxemployer (taxreturnid, employername, tsjtypeid, employeraddressid, employmentstartdate, employmentenddate, defaultcurrencyid, employertypeid, otheremployertypename, addedbyuid)
        VALUES (p_taxreturnid, p_employername, p_tsjtypeid, p_employeraddressid, p_employmentstartdate, p_employmentenddate, p_defaultcurrencyid, p_employertypeid, p_otheremployertypename, p_webuid)
        RETURNING taxemployer.taxemployerid INTO p_taxemployerid;
    ELSE
        UPDATE taxemployer SET taxreturnid = p_taxreturnid,
            employername = p_employername,
            tsjtypeid = p_tsjtypeid,
            employeraddressid = p_employeraddressid,
            employmentstartdate = p_employmentstartdate,
            employmentenddate = p_employmentenddate,
            defaultcurrencyid = p_defaultcurrencyid,
            employertypeid = p_employertypeid,
            otheremployertypename = p_otheremployertypename,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxemployer.taxemployerid = p_taxemployerid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Employer';
        END IF;
    END IF;
    -- The row's client is its tax return's (the editor sends no client)
    UPDATE taxemployer SET clientid = r.clientid FROM taxreturn r WHERE taxemployer.taxemployerid = p_taxemployerid AND r.taxreturnid = taxemployer.taxreturnid;
    RETURN QUERY SELECT p_taxemployerid;
END $$;

-- usp_SaveTaxEmployment (save)
CREATE FUNCTION usp_savetaxemployment(
    p_taxemploymentid int DEFAULT NULL,
    p_taxemployerid int DEFAULT NULL,
    p_taxperiodid int DEFAULT NULL,
    p_incometypeid int DEFAULT NULL,
    p_otherincometypename varchar DEFAULT NULL,
    p_incomeamt numeric DEFAULT NULL,
    p_taxamt numeric DEFAULT NULL,
    p_webuid int DEFAULT NULL,
    p_currencyid int DEFAULT NULL)
RETURNS TABLE (taxemploymentid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxemploymentid IS NULL THEN
        INSERT INTO taxemployment (taxemployerid, taxperiodid, incometypeid, otherincometypename, incomeamt, taxamt, currencyid, addedbyuid)
        VALUES (p_taxemployerid, p_taxperiodid, p_incometypeid, p_otherincometypename, p_incomeamt, p_taxamt, p_currencyid, p_webuid)
        RETURNING taxemployment.taxemploymentid INTO p_taxemploymentid;
    ELSE
        UPDATE taxemployment SET taxemployerid = p_taxemployerid,
            taxperiodid = p_taxperiodid,
            incometypeid = p_incometypeid,
            otherincometypename = p_otherincometypename,
            incomeamt = p_incomeamt,
            taxamt = p_taxamt,
            currencyid = p_currencyid,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxemployment.taxemploymentid = p_taxemploymentid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Employment';
        END IF;
    END IF;
    -- The row's tax return and client are its employer's (the editor sends neither)
    UPDATE taxemployment SET taxreturnid = p.taxreturnid, clientid = p.clientid FROM taxemployer p WHERE taxemployment.taxemploymentid = p_taxemploymentid AND p.taxemployerid = taxemployment.taxemployerid;
    RETURN QUERY SELECT p_taxemploymentid;
END $$;

-- usp_SaveTaxEmploymentStockOption_NonUS (save-variant)
CREATE FUNCTION usp_savetaxemploymentstockoption_nonus(
    p_taxemploymentstockoptionid int DEFAULT NULL,
    p_taxemployerid int DEFAULT NULL,
    p_compensationtypeid int DEFAULT NULL,
    p_othercompensationtypename varchar DEFAULT NULL,
    p_grantdate date DEFAULT NULL,
    p_exercisedate date DEFAULT NULL,
    p_currencyid int DEFAULT NULL,
    p_grantprice numeric DEFAULT NULL,
    p_exerciseprice numeric DEFAULT NULL,
    p_webuid int DEFAULT NULL,
    p_noofshares numeric DEFAULT NULL,
    p_vestdate date DEFAULT NULL)
RETURNS TABLE (taxemploymentstockoptionid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxemploymentstockoptionid IS NULL THEN
        INSERT INTO taxemploymentstockoption (taxemployerid, compensationtypeid, othercompensationtypename, grantdate, exercisedate, currencyid, grantprice, exerciseprice, noofshares, vestdate, addedbyuid)
        VALUES (p_taxemployerid, p_compensationtypeid, p_othercompensationtypename, p_grantdate, p_exercisedate, p_currencyid, p_grantprice, p_exerciseprice, p_noofshares, p_vestdate, p_webuid)
        RETURNING taxemploymentstockoption.taxemploymentstockoptionid INTO p_taxemploymentstockoptionid;
    ELSE
        UPDATE taxemploymentstockoption SET taxemployerid = p_taxemployerid,
            compensationtypeid = p_compensationtypeid,
            othercompensationtypename = p_othercompensationtypename,
            grantdate = p_grantdate,
            exercisedate = p_exercisedate,
            currencyid = p_currencyid,
            grantprice = p_grantprice,
            exerciseprice = p_exerciseprice,
            noofshares = p_noofshares,
            vestdate = p_vestdate,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxemploymentstockoption.taxemploymentstockoptionid = p_taxemploymentstockoptionid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Employment Stock Option';
        END IF;
    END IF;
    -- The row's tax return and client: the US editor sends the tax return, the non-US one the employer
    UPDATE taxemploymentstockoption SET taxreturnid = COALESCE((SELECT e.taxreturnid FROM taxemployer e WHERE e.taxemployerid = taxemploymentstockoption.taxemployerid), taxemploymentstockoption.taxreturnid),
        clientid = (SELECT r.clientid FROM taxreturn r WHERE r.taxreturnid = COALESCE((SELECT e.taxreturnid FROM taxemployer e WHERE e.taxemployerid = taxemploymentstockoption.taxemployerid), taxemploymentstockoption.taxreturnid))
    WHERE taxemploymentstockoption.taxemploymentstockoptionid = p_taxemploymentstockoptionid;
    RETURN QUERY SELECT p_taxemploymentstockoptionid;
END $$;

-- usp_SaveTaxEmploymentStockOption_US (save-variant)
CREATE FUNCTION usp_savetaxemploymentstockoption_us(
    p_taxemploymentstockoptionid int DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL,
    p_employername varchar DEFAULT NULL,
    p_compensationtypeid int DEFAULT NULL,
    p_othercompensationtypename varchar DEFAULT NULL,
    p_grantdate date DEFAULT NULL,
    p_exercisedate date DEFAULT NULL,
    p_grantprice numeric DEFAULT NULL,
    p_exerciseprice numeric DEFAULT NULL,
    p_webuid int DEFAULT NULL,
    p_noofshares numeric DEFAULT NULL,
    p_vestdate date DEFAULT NULL)
RETURNS TABLE (taxemploymentstockoptionid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxemploymentstockoptionid IS NULL THEN
        INSERT INTO taxemploymentstockoption (taxreturnid, employername, compensationtypeid, othercompensationtypename, grantdate, exercisedate, grantprice, exerciseprice, noofshares, vestdate, addedbyuid)
        VALUES (p_taxreturnid, p_employername, p_compensationtypeid, p_othercompensationtypename, p_grantdate, p_exercisedate, p_grantprice, p_exerciseprice, p_noofshares, p_vestdate, p_webuid)
        RETURNING taxemploymentstockoption.taxemploymentstockoptionid INTO p_taxemploymentstockoptionid;
    ELSE
        UPDATE taxemploymentstockoption SET taxreturnid = p_taxreturnid,
            employername = p_employername,
            compensationtypeid = p_compensationtypeid,
            othercompensationtypename = p_othercompensationtypename,
            grantdate = p_grantdate,
            exercisedate = p_exercisedate,
            grantprice = p_grantprice,
            exerciseprice = p_exerciseprice,
            noofshares = p_noofshares,
            vestdate = p_vestdate,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxemploymentstockoption.taxemploymentstockoptionid = p_taxemploymentstockoptionid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Employment Stock Option';
        END IF;
    END IF;
    -- The row's tax return and client: the US editor sends the tax return, the non-US one the employer
    UPDATE taxemploymentstockoption SET taxreturnid = COALESCE((SELECT e.taxreturnid FROM taxemployer e WHERE e.taxemployerid = taxemploymentstockoption.taxemployerid), taxemploymentstockoption.taxreturnid),
        clientid = (SELECT r.clientid FROM taxreturn r WHERE r.taxreturnid = COALESCE((SELECT e.taxreturnid FROM taxemployer e WHERE e.taxemployerid = taxemploymentstockoption.taxemployerid), taxemploymentstockoption.taxreturnid))
    WHERE taxemploymentstockoption.taxemploymentstockoptionid = p_taxemploymentstockoptionid;
    RETURN QUERY SELECT p_taxemploymentstockoptionid;
END $$;

-- usp_SaveTaxExpense (save)
CREATE FUNCTION usp_savetaxexpense(
    p_taxexpenseid int DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL,
    p_expensecategoryid int DEFAULT NULL,
    p_expensetypeid int DEFAULT NULL,
    p_otherexpensetext varchar DEFAULT NULL,
    p_currencyid int DEFAULT NULL,
    p_expenseamt numeric DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxexpenseid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxexpenseid IS NULL THEN
        INSERT INTO taxexpense (taxreturnid, expensecategoryid, expensetypeid, otherexpensetext, currencyid, expenseamt, addedbyuid)
        VALUES (p_taxreturnid, p_expensecategoryid, p_expensetypeid, p_otherexpensetext, p_currencyid, p_expenseamt, p_webuid)
        RETURNING taxexpense.taxexpenseid INTO p_taxexpenseid;
    ELSE
        UPDATE taxexpense SET taxreturnid = p_taxreturnid,
            expensecategoryid = p_expensecategoryid,
            expensetypeid = p_expensetypeid,
            otherexpensetext = p_otherexpensetext,
            currencyid = p_currencyid,
            expenseamt = p_expenseamt,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxexpense.taxexpenseid = p_taxexpenseid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Expense';
        END IF;
    END IF;
    -- The row's client is its tax return's, its other flag its expense type's (the editor sends neither)
    UPDATE taxexpense SET clientid = r.clientid, isother = COALESCE((SELECT x.isother FROM expensetype x WHERE x.expensetypeid = taxexpense.expensetypeid), false) FROM taxreturn r WHERE taxexpense.taxexpenseid = p_taxexpenseid AND r.taxreturnid = taxexpense.taxreturnid;
    RETURN QUERY SELECT p_taxexpenseid;
END $$;

-- usp_SaveTaxFBAR (save)
CREATE FUNCTION usp_savetaxfbar(
    p_taxfbarid int DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL,
    p_tsjtypeid int DEFAULT NULL,
    p_bankname varchar DEFAULT NULL,
    p_countryid int DEFAULT NULL,
    p_accountref varchar DEFAULT NULL,
    p_branchaddressid int DEFAULT NULL,
    p_accountcurrencyid int DEFAULT NULL,
    p_accountownershiptypeid int DEFAULT NULL,
    p_signatureauthorityfirstname varchar DEFAULT NULL,
    p_signatureauthorityname varchar DEFAULT NULL,
    p_signatureauthorityrelationshiptext varchar DEFAULT NULL,
    p_signatureauthorityreftypeid int DEFAULT NULL,
    p_signatureauthorityref varchar DEFAULT NULL,
    p_jointaccountholdertext varchar DEFAULT NULL,
    p_jointaccountholderrelationshiptext varchar DEFAULT NULL,
    p_fbaraccounttypeid int DEFAULT NULL,
    p_otherfbaraccounttypename varchar DEFAULT NULL,
    p_pensiontypeid int DEFAULT NULL,
    p_pensioncontributiontypeid int DEFAULT NULL,
    p_ukcontractbasedgrouppensionynanswerid int DEFAULT NULL,
    p_siptypeid int DEFAULT NULL,
    p_sipcriteriaynanswerid int DEFAULT NULL,
    p_lifeinsurancetypeid int DEFAULT NULL,
    p_taxpreferredsavingsaccounttypeid int DEFAULT NULL,
    p_canadiantfsatypeid int DEFAULT NULL,
    p_canadianrespthresholdynanswerid int DEFAULT NULL,
    p_ukcashisaynanswerid int DEFAULT NULL,
    p_otheraccountmedicalynanswerid int DEFAULT NULL,
    p_otheraccountcriteriaynanswerid int DEFAULT NULL,
    p_accountholdsyearendcashynanswerid int DEFAULT NULL,
    p_accountcashamt numeric DEFAULT NULL,
    p_accountincludessharesynanswerid int DEFAULT NULL,
    p_highestpeakbalance numeric DEFAULT NULL,
    p_yearendbalance numeric DEFAULT NULL,
    p_openedthisyearynanswerid int DEFAULT NULL,
    p_opendate date DEFAULT NULL,
    p_closedthisyearynanswerid int DEFAULT NULL,
    p_closedate date DEFAULT NULL,
    p_earntinterestincomeynanswerid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxfbarid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxfbarid IS NULL THEN
        INSERT INTO taxfbar (taxreturnid, tsjtypeid, bankname, countryid, accountref, branchaddressid, accountcurrencyid, accountownershiptypeid, signatureauthorityfirstname, signatureauthorityname, signatureauthorityrelationshiptext, signatureauthorityreftypeid, signatureauthorityref, jointaccountholdertext, jointaccountholderrelationshiptext, fbaraccounttypeid, otherfbaraccounttypename, pensiontypeid, pensioncontributiontypeid, ukcontractbasedgrouppensionynanswerid, siptypeid, sipcriteriaynanswerid, lifeinsurancetypeid, taxpreferredsavingsaccounttypeid, canadiantfsatypeid, canadianrespthresholdynanswerid, ukcashisaynanswerid, otheraccountmedicalynanswerid, otheraccountcriteriaynanswerid, accountholdsyearendcashynanswerid, accountcashamt, accountincludessharesynanswerid, highestpeakbalance, yearendbalance, openedthisyearynanswerid, opendate, closedthisyearynanswerid, closedate, earntinterestincomeynanswerid, addedbyuid)
        VALUES (p_taxreturnid, p_tsjtypeid, p_bankname, p_countryid, p_accountref, p_branchaddressid, p_accountcurrencyid, p_accountownershiptypeid, p_signatureauthorityfirstname, p_signatureauthorityname, p_signatureauthorityrelationshiptext, p_signatureauthorityreftypeid, p_signatureauthorityref, p_jointaccountholdertext, p_jointaccountholderrelationshiptext, p_fbaraccounttypeid, p_otherfbaraccounttypename, p_pensiontypeid, p_pensioncontributiontypeid, p_ukcontractbasedgrouppensionynanswerid, p_siptypeid, p_sipcriteriaynanswerid, p_lifeinsurancetypeid, p_taxpreferredsavingsaccounttypeid, p_canadiantfsatypeid, p_canadianrespthresholdynanswerid, p_ukcashisaynanswerid, p_otheraccountmedicalynanswerid, p_otheraccountcriteriaynanswerid, p_accountholdsyearendcashynanswerid, p_accountcashamt, p_accountincludessharesynanswerid, p_highestpeakbalance, p_yearendbalance, p_openedthisyearynanswerid, p_opendate, p_closedthisyearynanswerid, p_closedate, p_earntinterestincomeynanswerid, p_webuid)
        RETURNING taxfbar.taxfbarid INTO p_taxfbarid;
    ELSE
        UPDATE taxfbar SET taxreturnid = p_taxreturnid,
            tsjtypeid = p_tsjtypeid,
            bankname = p_bankname,
            countryid = p_countryid,
            accountref = p_accountref,
            branchaddressid = p_branchaddressid,
            accountcurrencyid = p_accountcurrencyid,
            accountownershiptypeid = p_accountownershiptypeid,
            signatureauthorityfirstname = p_signatureauthorityfirstname,
            signatureauthorityname = p_signatureauthorityname,
            signatureauthorityrelationshiptext = p_signatureauthorityrelationshiptext,
            signatureauthorityreftypeid = p_signatureauthorityreftypeid,
            signatureauthorityref = p_signatureauthorityref,
            jointaccountholdertext = p_jointaccountholdertext,
            jointaccountholderrelationshiptext = p_jointaccountholderrelationshiptext,
            fbaraccounttypeid = p_fbaraccounttypeid,
            otherfbaraccounttypename = p_otherfbaraccounttypename,
            pensiontypeid = p_pensiontypeid,
            pensioncontributiontypeid = p_pensioncontributiontypeid,
            ukcontractbasedgrouppensionynanswerid = p_ukcontractbasedgrouppensionynanswerid,
            siptypeid = p_siptypeid,
            sipcriteriaynanswerid = p_sipcriteriaynanswerid,
            lifeinsurancetypeid = p_lifeinsurancetypeid,
            taxpreferredsavingsaccounttypeid = p_taxpreferredsavingsaccounttypeid,
            canadiantfsatypeid = p_canadiantfsatypeid,
            canadianrespthresholdynanswerid = p_canadianrespthresholdynanswerid,
            ukcashisaynanswerid = p_ukcashisaynanswerid,
            otheraccountmedicalynanswerid = p_otheraccountmedicalynanswerid,
            otheraccountcriteriaynanswerid = p_otheraccountcriteriaynanswerid,
            accountholdsyearendcashynanswerid = p_accountholdsyearendcashynanswerid,
            accountcashamt = p_accountcashamt,
            accountincludessharesynanswerid = p_accountincludessharesynanswerid,
            highestpeakbalance = p_highestpeakbalance,
            yearendbalance = p_yearendbalance,
            openedthisyearynanswerid = p_openedthisyearynanswerid,
            opendate = p_opendate,
            closedthisyearynanswerid = p_closedthisyearynanswerid,
            closedate = p_closedate,
            earntinterestincomeynanswerid = p_earntinterestincomeynanswerid,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxfbar.taxfbarid = p_taxfbarid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax FBAR';
        END IF;
    END IF;
    -- The row's client is its tax return's (the editor sends no client)
    UPDATE taxfbar SET clientid = r.clientid FROM taxreturn r WHERE taxfbar.taxfbarid = p_taxfbarid AND r.taxreturnid = taxfbar.taxreturnid;
    RETURN QUERY SELECT p_taxfbarid;
END $$;

-- usp_SaveTaxGift (save)
CREATE FUNCTION usp_savetaxgift(
    p_taxgiftid int DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL,
    p_tsjtypeid int DEFAULT NULL,
    p_currencyid int DEFAULT NULL,
    p_giftamt numeric DEFAULT NULL,
    p_giftdate date DEFAULT NULL,
    p_giftdesc varchar DEFAULT NULL,
    p_gifttofromtext varchar DEFAULT NULL,
    p_giftreasontext varchar DEFAULT NULL,
    p_taxrelationshipid int DEFAULT NULL,
    p_otherrelationshiptext varchar DEFAULT NULL,
    p_giftcorptypeid int DEFAULT NULL)
RETURNS TABLE (taxgiftid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxgiftid IS NULL THEN
        INSERT INTO taxgift (taxreturnid, tsjtypeid, currencyid, giftamt, giftdate, giftdesc, gifttofromtext, giftreasontext, taxrelationshipid, otherrelationshiptext, giftcorptypeid, addedbyuid)
        VALUES (p_taxreturnid, p_tsjtypeid, p_currencyid, p_giftamt, p_giftdate, p_giftdesc, p_gifttofromtext, p_giftreasontext, p_taxrelationshipid, p_otherrelationshiptext, p_giftcorptypeid, NULL)
        RETURNING taxgift.taxgiftid INTO p_taxgiftid;
    ELSE
        UPDATE taxgift SET taxreturnid = p_taxreturnid,
            tsjtypeid = p_tsjtypeid,
            currencyid = p_currencyid,
            giftamt = p_giftamt,
            giftdate = p_giftdate,
            giftdesc = p_giftdesc,
            gifttofromtext = p_gifttofromtext,
            giftreasontext = p_giftreasontext,
            taxrelationshipid = p_taxrelationshipid,
            otherrelationshiptext = p_otherrelationshiptext,
            giftcorptypeid = p_giftcorptypeid,
            updatedbyuid = NULL,
            updateddatetime = localtimestamp
        WHERE taxgift.taxgiftid = p_taxgiftid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Gift';
        END IF;
    END IF;
    -- The row's client is its tax return's (the editor sends no client)
    UPDATE taxgift SET clientid = r.clientid FROM taxreturn r WHERE taxgift.taxgiftid = p_taxgiftid AND r.taxreturnid = taxgift.taxreturnid;
    RETURN QUERY SELECT p_taxgiftid;
END $$;

-- usp_SaveTaxGift_FromCorp (save-variant)
CREATE FUNCTION usp_savetaxgift_fromcorp(
    p_taxgiftid int DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL,
    p_tsjtypeid int DEFAULT NULL,
    p_currencyid int DEFAULT NULL,
    p_giftamt numeric DEFAULT NULL,
    p_giftdate date DEFAULT NULL,
    p_giftdesc varchar DEFAULT NULL,
    p_gifttofromtext varchar DEFAULT NULL,
    p_giftreasontext varchar DEFAULT NULL,
    p_webuid int DEFAULT NULL,
    p_giftcorptypeid int DEFAULT NULL)
RETURNS TABLE (taxgiftid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxgiftid IS NULL THEN
        INSERT INTO taxgift (taxreturnid, tsjtypeid, currencyid, giftamt, giftdate, giftdesc, gifttofromtext, giftreasontext, giftcorptypeid, addedbyuid, isfromcorp)
        VALUES (p_taxreturnid, p_tsjtypeid, p_currencyid, p_giftamt, p_giftdate, p_giftdesc, p_gifttofromtext, p_giftreasontext, p_giftcorptypeid, p_webuid, true)
        RETURNING taxgift.taxgiftid INTO p_taxgiftid;
    ELSE
        UPDATE taxgift SET taxreturnid = p_taxreturnid,
            tsjtypeid = p_tsjtypeid,
            currencyid = p_currencyid,
            giftamt = p_giftamt,
            giftdate = p_giftdate,
            giftdesc = p_giftdesc,
            gifttofromtext = p_gifttofromtext,
            giftreasontext = p_giftreasontext,
            giftcorptypeid = p_giftcorptypeid,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxgift.taxgiftid = p_taxgiftid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Gift';
        END IF;
    END IF;
    -- The row's client is its tax return's (the editor sends no client)
    UPDATE taxgift SET clientid = r.clientid FROM taxreturn r WHERE taxgift.taxgiftid = p_taxgiftid AND r.taxreturnid = taxgift.taxreturnid;
    RETURN QUERY SELECT p_taxgiftid;
END $$;

-- usp_SaveTaxGift_FromPerson (save-variant)
CREATE FUNCTION usp_savetaxgift_fromperson(
    p_taxgiftid int DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL,
    p_tsjtypeid int DEFAULT NULL,
    p_currencyid int DEFAULT NULL,
    p_giftamt numeric DEFAULT NULL,
    p_giftdate date DEFAULT NULL,
    p_giftdesc varchar DEFAULT NULL,
    p_gifttofromtext varchar DEFAULT NULL,
    p_taxrelationshipid int DEFAULT NULL,
    p_otherrelationshiptext varchar DEFAULT NULL,
    p_giftreasontext varchar DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxgiftid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxgiftid IS NULL THEN
        INSERT INTO taxgift (taxreturnid, tsjtypeid, currencyid, giftamt, giftdate, giftdesc, gifttofromtext, taxrelationshipid, otherrelationshiptext, giftreasontext, addedbyuid)
        VALUES (p_taxreturnid, p_tsjtypeid, p_currencyid, p_giftamt, p_giftdate, p_giftdesc, p_gifttofromtext, p_taxrelationshipid, p_otherrelationshiptext, p_giftreasontext, p_webuid)
        RETURNING taxgift.taxgiftid INTO p_taxgiftid;
    ELSE
        UPDATE taxgift SET taxreturnid = p_taxreturnid,
            tsjtypeid = p_tsjtypeid,
            currencyid = p_currencyid,
            giftamt = p_giftamt,
            giftdate = p_giftdate,
            giftdesc = p_giftdesc,
            gifttofromtext = p_gifttofromtext,
            taxrelationshipid = p_taxrelationshipid,
            otherrelationshiptext = p_otherrelationshiptext,
            giftreasontext = p_giftreasontext,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxgift.taxgiftid = p_taxgiftid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Gift';
        END IF;
    END IF;
    -- The row's client is its tax return's (the editor sends no client)
    UPDATE taxgift SET clientid = r.clientid FROM taxreturn r WHERE taxgift.taxgiftid = p_taxgiftid AND r.taxreturnid = taxgift.taxreturnid;
    RETURN QUERY SELECT p_taxgiftid;
END $$;

-- usp_SaveTaxGift_ToPerson (save-variant)
CREATE FUNCTION usp_savetaxgift_toperson(
    p_taxgiftid int DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL,
    p_tsjtypeid int DEFAULT NULL,
    p_currencyid int DEFAULT NULL,
    p_giftamt numeric DEFAULT NULL,
    p_giftdate date DEFAULT NULL,
    p_giftdesc varchar DEFAULT NULL,
    p_gifttofromtext varchar DEFAULT NULL,
    p_taxrelationshipid int DEFAULT NULL,
    p_otherrelationshiptext varchar DEFAULT NULL,
    p_giftreasontext varchar DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxgiftid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxgiftid IS NULL THEN
        INSERT INTO taxgift (taxreturnid, tsjtypeid, currencyid, giftamt, giftdate, giftdesc, gifttofromtext, taxrelationshipid, otherrelationshiptext, giftreasontext, addedbyuid, istoperson)
        VALUES (p_taxreturnid, p_tsjtypeid, p_currencyid, p_giftamt, p_giftdate, p_giftdesc, p_gifttofromtext, p_taxrelationshipid, p_otherrelationshiptext, p_giftreasontext, p_webuid, true)
        RETURNING taxgift.taxgiftid INTO p_taxgiftid;
    ELSE
        UPDATE taxgift SET taxreturnid = p_taxreturnid,
            tsjtypeid = p_tsjtypeid,
            currencyid = p_currencyid,
            giftamt = p_giftamt,
            giftdate = p_giftdate,
            giftdesc = p_giftdesc,
            gifttofromtext = p_gifttofromtext,
            taxrelationshipid = p_taxrelationshipid,
            otherrelationshiptext = p_otherrelationshiptext,
            giftreasontext = p_giftreasontext,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxgift.taxgiftid = p_taxgiftid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Gift';
        END IF;
    END IF;
    -- The row's client is its tax return's (the editor sends no client)
    UPDATE taxgift SET clientid = r.clientid FROM taxreturn r WHERE taxgift.taxgiftid = p_taxgiftid AND r.taxreturnid = taxgift.taxreturnid;
    RETURN QUERY SELECT p_taxgiftid;
END $$;

-- usp_SaveTaxHomeHistory (save)
CREATE FUNCTION usp_savetaxhomehistory(
    p_taxhomehistoryid int DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL,
    p_tsjtypeid int DEFAULT NULL,
    p_countryid int DEFAULT NULL,
    p_startdate date DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxhomehistoryid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxhomehistoryid IS NULL THEN
        INSERT INTO taxhomehistory (taxreturnid, tsjtypeid, countryid, startdate, addedbyuid)
        VALUES (p_taxreturnid, p_tsjtypeid, p_countryid, p_startdate, p_webuid)
        RETURNING taxhomehistory.taxhomehistoryid INTO p_taxhomehistoryid;
    ELSE
        UPDATE taxhomehistory SET taxreturnid = p_taxreturnid,
            tsjtypeid = p_tsjtypeid,
            countryid = p_countryid,
            startdate = p_startdate,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxhomehistory.taxhomehistoryid = p_taxhomehistoryid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Home History';
        END IF;
    END IF;
    -- The row's client is its tax return's (the editor sends no client)
    UPDATE taxhomehistory SET clientid = r.clientid FROM taxreturn r WHERE taxhomehistory.taxhomehistoryid = p_taxhomehistoryid AND r.taxreturnid = taxhomehistory.taxreturnid;
    -- The editor takes no end date: each of the taxpayer's or the spouse's homes ends the day
    -- before their next home starts; the latest has none
    UPDATE taxhomehistory h SET enddate = (SELECT min(n.startdate) - 1 FROM taxhomehistory n
        WHERE n.taxreturnid = h.taxreturnid AND n.tsjtypeid IS NOT DISTINCT FROM h.tsjtypeid AND n.startdate > h.startdate)
    WHERE h.taxreturnid = p_taxreturnid;
    RETURN QUERY SELECT p_taxhomehistoryid;
END $$;

-- usp_SaveTaxHousehold (save)
CREATE FUNCTION usp_savetaxhousehold(
    p_taxhouseholdid int DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL,
    p_tsjtypeid int DEFAULT NULL,
    p_firstname varchar DEFAULT NULL,
    p_lastname varchar DEFAULT NULL,
    p_taxrelationshipid int DEFAULT NULL,
    p_otherrelationshiptext varchar DEFAULT NULL,
    p_householddays int DEFAULT NULL,
    p_webuid int DEFAULT NULL,
    p_enddate date DEFAULT NULL,
    p_startdate date DEFAULT NULL)
RETURNS TABLE (taxhouseholdid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxhouseholdid IS NULL THEN
        INSERT INTO taxhousehold (taxreturnid, tsjtypeid, firstname, lastname, taxrelationshipid, otherrelationshiptext, householddays, enddate, startdate, addedbyuid)
        VALUES (p_taxreturnid, p_tsjtypeid, p_firstname, p_lastname, p_taxrelationshipid, p_otherrelationshiptext, p_householddays, p_enddate, p_startdate, p_webuid)
        RETURNING taxhousehold.taxhouseholdid INTO p_taxhouseholdid;
    ELSE
        UPDATE taxhousehold SET taxreturnid = p_taxreturnid,
            tsjtypeid = p_tsjtypeid,
            firstname = p_firstname,
            lastname = p_lastname,
            taxrelationshipid = p_taxrelationshipid,
            otherrelationshiptext = p_otherrelationshiptext,
            householddays = p_householddays,
            enddate = p_enddate,
            startdate = p_startdate,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxhousehold.taxhouseholdid = p_taxhouseholdid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Household';
        END IF;
    END IF;
    -- The row's client is its tax return's (the editor sends no client)
    UPDATE taxhousehold SET clientid = r.clientid FROM taxreturn r WHERE taxhousehold.taxhouseholdid = p_taxhouseholdid AND r.taxreturnid = taxhousehold.taxreturnid;
    RETURN QUERY SELECT p_taxhouseholdid;
END $$;

-- usp_SaveTaxInterest (save)
CREATE FUNCTION usp_savetaxinterest(
    p_taxinterestid int DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL,
    p_bankname varchar DEFAULT NULL,
    p_bankaccountno varchar DEFAULT NULL,
    p_countryid int DEFAULT NULL,
    p_tsjtypeid int DEFAULT NULL,
    p_form1099ynanswerid int DEFAULT NULL,
    p_currencyid int DEFAULT NULL,
    p_interestamt numeric DEFAULT NULL,
    p_taxamt numeric DEFAULT NULL)
RETURNS TABLE (taxinterestid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxinterestid IS NULL THEN
        INSERT INTO taxinterest (taxreturnid, bankname, bankaccountno, countryid, tsjtypeid, form1099ynanswerid, currencyid, interestamt, taxamt, addedbyuid)
        VALUES (p_taxreturnid, p_bankname, p_bankaccountno, p_countryid, p_tsjtypeid, p_form1099ynanswerid, p_currencyid, p_interestamt, p_taxamt, NULL)
        RETURNING taxinterest.taxinterestid INTO p_taxinterestid;
    ELSE
        UPDATE taxinterest SET taxreturnid = p_taxreturnid,
            bankname = p_bankname,
            bankaccountno = p_bankaccountno,
            countryid = p_countryid,
            tsjtypeid = p_tsjtypeid,
            form1099ynanswerid = p_form1099ynanswerid,
            currencyid = p_currencyid,
            interestamt = p_interestamt,
            taxamt = p_taxamt,
            updatedbyuid = NULL,
            updateddatetime = localtimestamp
        WHERE taxinterest.taxinterestid = p_taxinterestid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Interest';
        END IF;
    END IF;
    -- The row's client is its tax return's (the editor sends no client)
    UPDATE taxinterest SET clientid = r.clientid FROM taxreturn r WHERE taxinterest.taxinterestid = p_taxinterestid AND r.taxreturnid = taxinterest.taxreturnid;
    RETURN QUERY SELECT p_taxinterestid;
END $$;

-- usp_SaveTaxInterest_NonUS (save-variant)
CREATE FUNCTION usp_savetaxinterest_nonus(
    p_taxinterestid int DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL,
    p_bankname varchar DEFAULT NULL,
    p_bankaccountno varchar DEFAULT NULL,
    p_countryid int DEFAULT NULL,
    p_tsjtypeid int DEFAULT NULL,
    p_currencyid int DEFAULT NULL,
    p_interestamt numeric DEFAULT NULL,
    p_taxamt numeric DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxinterestid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxinterestid IS NULL THEN
        INSERT INTO taxinterest (taxreturnid, bankname, bankaccountno, countryid, tsjtypeid, currencyid, interestamt, taxamt, addedbyuid)
        VALUES (p_taxreturnid, p_bankname, p_bankaccountno, p_countryid, p_tsjtypeid, p_currencyid, p_interestamt, p_taxamt, p_webuid)
        RETURNING taxinterest.taxinterestid INTO p_taxinterestid;
    ELSE
        UPDATE taxinterest SET taxreturnid = p_taxreturnid,
            bankname = p_bankname,
            bankaccountno = p_bankaccountno,
            countryid = p_countryid,
            tsjtypeid = p_tsjtypeid,
            currencyid = p_currencyid,
            interestamt = p_interestamt,
            taxamt = p_taxamt,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxinterest.taxinterestid = p_taxinterestid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Interest';
        END IF;
    END IF;
    -- The row's client is its tax return's (the editor sends no client)
    UPDATE taxinterest SET clientid = r.clientid FROM taxreturn r WHERE taxinterest.taxinterestid = p_taxinterestid AND r.taxreturnid = taxinterest.taxreturnid;
    RETURN QUERY SELECT p_taxinterestid;
END $$;

-- usp_SaveTaxInterest_US (save-variant)
CREATE FUNCTION usp_savetaxinterest_us(
    p_taxinterestid int DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL,
    p_bankname varchar DEFAULT NULL,
    p_bankaccountno varchar DEFAULT NULL,
    p_tsjtypeid int DEFAULT NULL,
    p_form1099ynanswerid int DEFAULT NULL,
    p_interestamt numeric DEFAULT NULL,
    p_taxamt numeric DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxinterestid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxinterestid IS NULL THEN
        INSERT INTO taxinterest (taxreturnid, bankname, bankaccountno, tsjtypeid, form1099ynanswerid, interestamt, taxamt, addedbyuid)
        VALUES (p_taxreturnid, p_bankname, p_bankaccountno, p_tsjtypeid, p_form1099ynanswerid, p_interestamt, p_taxamt, p_webuid)
        RETURNING taxinterest.taxinterestid INTO p_taxinterestid;
    ELSE
        UPDATE taxinterest SET taxreturnid = p_taxreturnid,
            bankname = p_bankname,
            bankaccountno = p_bankaccountno,
            tsjtypeid = p_tsjtypeid,
            form1099ynanswerid = p_form1099ynanswerid,
            interestamt = p_interestamt,
            taxamt = p_taxamt,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxinterest.taxinterestid = p_taxinterestid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Interest';
        END IF;
    END IF;
    -- The row's client is its tax return's (the editor sends no client)
    UPDATE taxinterest SET clientid = r.clientid FROM taxreturn r WHERE taxinterest.taxinterestid = p_taxinterestid AND r.taxreturnid = taxinterest.taxreturnid;
    RETURN QUERY SELECT p_taxinterestid;
END $$;

-- usp_SaveTaxIRAContribution (save)
CREATE FUNCTION usp_savetaxiracontribution(
    p_taxiracontributionid int DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL,
    p_tsjtypeid int DEFAULT NULL,
    p_iratypeid int DEFAULT NULL,
    p_contributionamt numeric DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxiracontributionid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxiracontributionid IS NULL THEN
        INSERT INTO taxiracontribution (taxreturnid, tsjtypeid, iratypeid, contributionamt, addedbyuid)
        VALUES (p_taxreturnid, p_tsjtypeid, p_iratypeid, p_contributionamt, p_webuid)
        RETURNING taxiracontribution.taxiracontributionid INTO p_taxiracontributionid;
    ELSE
        UPDATE taxiracontribution SET taxreturnid = p_taxreturnid,
            tsjtypeid = p_tsjtypeid,
            iratypeid = p_iratypeid,
            contributionamt = p_contributionamt,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxiracontribution.taxiracontributionid = p_taxiracontributionid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax IRAContribution';
        END IF;
    END IF;
    -- The row's client is its tax return's (the editor sends no client)
    UPDATE taxiracontribution SET clientid = r.clientid FROM taxreturn r WHERE taxiracontribution.taxiracontributionid = p_taxiracontributionid AND r.taxreturnid = taxiracontribution.taxreturnid;
    RETURN QUERY SELECT p_taxiracontributionid;
END $$;

-- usp_SaveTaxPayment (save)
CREATE FUNCTION usp_savetaxpayment(
    p_taxpaymentid int DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL,
    p_tsjtypeid int DEFAULT NULL,
    p_paymentbasistypeid int DEFAULT NULL,
    p_taxpaymenttypeid int DEFAULT NULL,
    p_countryid int DEFAULT NULL,
    p_taxtypeid int DEFAULT NULL,
    p_usstateid int DEFAULT NULL,
    p_currencyid int DEFAULT NULL,
    p_taxdate date DEFAULT NULL,
    p_taxamt numeric DEFAULT NULL)
RETURNS TABLE (taxpaymentid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxpaymentid IS NULL THEN
        INSERT INTO taxpayment (taxreturnid, tsjtypeid, paymentbasistypeid, taxpaymenttypeid, countryid, taxtypeid, usstateid, currencyid, taxdate, taxamt, addedbyuid)
        VALUES (p_taxreturnid, p_tsjtypeid, p_paymentbasistypeid, p_taxpaymenttypeid, p_countryid, p_taxtypeid, p_usstateid, p_currencyid, p_taxdate, p_taxamt, NULL)
        RETURNING taxpayment.taxpaymentid INTO p_taxpaymentid;
    ELSE
        UPDATE taxpayment SET taxreturnid = p_taxreturnid,
            tsjtypeid = p_tsjtypeid,
            paymentbasistypeid = p_paymentbasistypeid,
            taxpaymenttypeid = p_taxpaymenttypeid,
            countryid = p_countryid,
            taxtypeid = p_taxtypeid,
            usstateid = p_usstateid,
            currencyid = p_currencyid,
            taxdate = p_taxdate,
            taxamt = p_taxamt,
            updatedbyuid = NULL,
            updateddatetime = localtimestamp
        WHERE taxpayment.taxpaymentid = p_taxpaymentid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Payment';
        END IF;
    END IF;
    -- The row's client is its tax return's (the editor sends no client)
    UPDATE taxpayment SET clientid = r.clientid FROM taxreturn r WHERE taxpayment.taxpaymentid = p_taxpaymentid AND r.taxreturnid = taxpayment.taxreturnid;
    RETURN QUERY SELECT p_taxpaymentid;
END $$;

-- usp_SaveTaxPayment_IRS (save-variant)
CREATE FUNCTION usp_savetaxpayment_irs(
    p_taxpaymentid int DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL,
    p_tsjtypeid int DEFAULT NULL,
    p_paymentbasistypeid int DEFAULT NULL,
    p_taxdate date DEFAULT NULL,
    p_taxamt numeric DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxpaymentid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxpaymentid IS NULL THEN
        INSERT INTO taxpayment (taxreturnid, tsjtypeid, paymentbasistypeid, taxdate, taxamt, addedbyuid)
        VALUES (p_taxreturnid, p_tsjtypeid, p_paymentbasistypeid, p_taxdate, p_taxamt, p_webuid)
        RETURNING taxpayment.taxpaymentid INTO p_taxpaymentid;
    ELSE
        UPDATE taxpayment SET taxreturnid = p_taxreturnid,
            tsjtypeid = p_tsjtypeid,
            paymentbasistypeid = p_paymentbasistypeid,
            taxdate = p_taxdate,
            taxamt = p_taxamt,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxpayment.taxpaymentid = p_taxpaymentid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Payment';
        END IF;
    END IF;
    -- The row's client is its tax return's (the editor sends no client)
    UPDATE taxpayment SET clientid = r.clientid FROM taxreturn r WHERE taxpayment.taxpaymentid = p_taxpaymentid AND r.taxreturnid = taxpayment.taxreturnid;
    RETURN QUERY SELECT p_taxpaymentid;
END $$;

-- usp_SaveTaxPayment_NonUS (save-variant)
CREATE FUNCTION usp_savetaxpayment_nonus(
    p_taxpaymentid int DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL,
    p_tsjtypeid int DEFAULT NULL,
    p_taxpaymenttypeid int DEFAULT NULL,
    p_countryid int DEFAULT NULL,
    p_taxtypeid int DEFAULT NULL,
    p_taxdate date DEFAULT NULL,
    p_currencyid int DEFAULT NULL,
    p_taxamt numeric DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxpaymentid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxpaymentid IS NULL THEN
        INSERT INTO taxpayment (taxreturnid, tsjtypeid, taxpaymenttypeid, countryid, taxtypeid, taxdate, currencyid, taxamt, addedbyuid)
        VALUES (p_taxreturnid, p_tsjtypeid, p_taxpaymenttypeid, p_countryid, p_taxtypeid, p_taxdate, p_currencyid, p_taxamt, p_webuid)
        RETURNING taxpayment.taxpaymentid INTO p_taxpaymentid;
    ELSE
        UPDATE taxpayment SET taxreturnid = p_taxreturnid,
            tsjtypeid = p_tsjtypeid,
            taxpaymenttypeid = p_taxpaymenttypeid,
            countryid = p_countryid,
            taxtypeid = p_taxtypeid,
            taxdate = p_taxdate,
            currencyid = p_currencyid,
            taxamt = p_taxamt,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxpayment.taxpaymentid = p_taxpaymentid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Payment';
        END IF;
    END IF;
    -- The row's client is its tax return's (the editor sends no client)
    UPDATE taxpayment SET clientid = r.clientid FROM taxreturn r WHERE taxpayment.taxpaymentid = p_taxpaymentid AND r.taxreturnid = taxpayment.taxreturnid;
    RETURN QUERY SELECT p_taxpaymentid;
END $$;

-- usp_SaveTaxPayment_USState (save-variant)
CREATE FUNCTION usp_savetaxpayment_usstate(
    p_taxpaymentid int DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL,
    p_tsjtypeid int DEFAULT NULL,
    p_paymentbasistypeid int DEFAULT NULL,
    p_taxpaymenttypeid int DEFAULT NULL,
    p_usstateid int DEFAULT NULL,
    p_taxdate date DEFAULT NULL,
    p_taxamt numeric DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxpaymentid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxpaymentid IS NULL THEN
        INSERT INTO taxpayment (taxreturnid, tsjtypeid, paymentbasistypeid, taxpaymenttypeid, usstateid, taxdate, taxamt, addedbyuid)
        VALUES (p_taxreturnid, p_tsjtypeid, p_paymentbasistypeid, p_taxpaymenttypeid, p_usstateid, p_taxdate, p_taxamt, p_webuid)
        RETURNING taxpayment.taxpaymentid INTO p_taxpaymentid;
    ELSE
        UPDATE taxpayment SET taxreturnid = p_taxreturnid,
            tsjtypeid = p_tsjtypeid,
            paymentbasistypeid = p_paymentbasistypeid,
            taxpaymenttypeid = p_taxpaymenttypeid,
            usstateid = p_usstateid,
            taxdate = p_taxdate,
            taxamt = p_taxamt,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxpayment.taxpaymentid = p_taxpaymentid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Payment';
        END IF;
    END IF;
    -- The row's client is its tax return's (the editor sends no client)
    UPDATE taxpayment SET clientid = r.clientid FROM taxreturn r WHERE taxpayment.taxpaymentid = p_taxpaymentid AND r.taxreturnid = taxpayment.taxreturnid;
    RETURN QUERY SELECT p_taxpaymentid;
END $$;

-- usp_SaveTaxPFIC (save)
CREATE FUNCTION usp_savetaxpfic(
    p_taxpficid int DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL,
    p_pficname varchar DEFAULT NULL,
    p_tsjtypeid int DEFAULT NULL,
    p_form8621filedynanswerid int DEFAULT NULL,
    p_accountref varchar DEFAULT NULL,
    p_addressid int DEFAULT NULL,
    p_countryid int DEFAULT NULL,
    p_currencyid int DEFAULT NULL,
    p_startdate date DEFAULT NULL,
    p_enddate date DEFAULT NULL,
    p_pficdesc varchar DEFAULT NULL,
    p_firstyearacquiredynanswerid int DEFAULT NULL,
    p_firstyeartradedynanswerid int DEFAULT NULL,
    p_firstyearfilingynanswerid int DEFAULT NULL,
    p_qefynanswerid int DEFAULT NULL,
    p_qefforeignpartnershipynanswerid int DEFAULT NULL,
    p_marktomarketynanswerid int DEFAULT NULL,
    p_startofyearnoofunits numeric DEFAULT NULL,
    p_acquireddate date DEFAULT NULL,
    p_startofyearvalue numeric DEFAULT NULL,
    p_soldynanswerid int DEFAULT NULL,
    p_saleincapitalgainynanswerid int DEFAULT NULL,
    p_additionalynanswerid int DEFAULT NULL,
    p_additionalnoofunits numeric DEFAULT NULL,
    p_additiondate date DEFAULT NULL,
    p_additionalvalue numeric DEFAULT NULL,
    p_endofyearvalue numeric DEFAULT NULL,
    p_unreversediinclusionynanswerid int DEFAULT NULL,
    p_distributionamt numeric DEFAULT NULL,
    p_distributiondate date DEFAULT NULL,
    p_pastdistributionyear1amt numeric DEFAULT NULL,
    p_pastdistributionyear2amt numeric DEFAULT NULL,
    p_pastdistributionyear3amt numeric DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxpficid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxpficid IS NULL THEN
        INSERT INTO taxpfic (taxreturnid, pficname, tsjtypeid, form8621filedynanswerid, accountref, addressid, countryid, currencyid, startdate, enddate, pficdesc, firstyearacquiredynanswerid, firstyeartradedynanswerid, firstyearfilingynanswerid, qefynanswerid, qefforeignpartnershipynanswerid, marktomarketynanswerid, startofyearnoofunits, acquireddate, startofyearvalue, soldynanswerid, saleincapitalgainynanswerid, additionalynanswerid, additionalnoofunits, additiondate, additionalvalue, endofyearvalue, unreversediinclusionynanswerid, distributionamt, distributiondate, pastdistributionyear1amt, pastdistributionyear2amt, pastdistributionyear3amt, addedbyuid)
        VALUES (p_taxreturnid, p_pficname, p_tsjtypeid, p_form8621filedynanswerid, p_accountref, p_addressid, p_countryid, p_currencyid, p_startdate, p_enddate, p_pficdesc, p_firstyearacquiredynanswerid, p_firstyeartradedynanswerid, p_firstyearfilingynanswerid, p_qefynanswerid, p_qefforeignpartnershipynanswerid, p_marktomarketynanswerid, p_startofyearnoofunits, p_acquireddate, p_startofyearvalue, p_soldynanswerid, p_saleincapitalgainynanswerid, p_additionalynanswerid, p_additionalnoofunits, p_additiondate, p_additionalvalue, p_endofyearvalue, p_unreversediinclusionynanswerid, p_distributionamt, p_distributiondate, p_pastdistributionyear1amt, p_pastdistributionyear2amt, p_pastdistributionyear3amt, p_webuid)
        RETURNING taxpfic.taxpficid INTO p_taxpficid;
    ELSE
        UPDATE taxpfic SET taxreturnid = p_taxreturnid,
            pficname = p_pficname,
            tsjtypeid = p_tsjtypeid,
            form8621filedynanswerid = p_form8621filedynanswerid,
            accountref = p_accountref,
            addressid = p_addressid,
            countryid = p_countryid,
            currencyid = p_currencyid,
            startdate = p_startdate,
            enddate = p_enddate,
            pficdesc = p_pficdesc,
            firstyearacquiredynanswerid = p_firstyearacquiredynanswerid,
            firstyeartradedynanswerid = p_firstyeartradedynanswerid,
            firstyearfilingynanswerid = p_firstyearfilingynanswerid,
            qefynanswerid = p_qefynanswerid,
            qefforeignpartnershipynanswerid = p_qefforeignpartnershipynanswerid,
            marktomarketynanswerid = p_marktomarketynanswerid,
            startofyearnoofunits = p_startofyearnoofunits,
            acquireddate = p_acquireddate,
            startofyearvalue = p_startofyearvalue,
            soldynanswerid = p_soldynanswerid,
            saleincapitalgainynanswerid = p_saleincapitalgainynanswerid,
            additionalynanswerid = p_additionalynanswerid,
            additionalnoofunits = p_additionalnoofunits,
            additiondate = p_additiondate,
            additionalvalue = p_additionalvalue,
            endofyearvalue = p_endofyearvalue,
            unreversediinclusionynanswerid = p_unreversediinclusionynanswerid,
            distributionamt = p_distributionamt,
            distributiondate = p_distributiondate,
            pastdistributionyear1amt = p_pastdistributionyear1amt,
            pastdistributionyear2amt = p_pastdistributionyear2amt,
            pastdistributionyear3amt = p_pastdistributionyear3amt,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxpfic.taxpficid = p_taxpficid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax PFIC';
        END IF;
    END IF;
    -- The row's client is its tax return's (the editor sends no client)
    UPDATE taxpfic SET clientid = r.clientid FROM taxreturn r WHERE taxpfic.taxpficid = p_taxpficid AND r.taxreturnid = taxpfic.taxreturnid;
    RETURN QUERY SELECT p_taxpficid;
END $$;

-- usp_SaveTaxPFICSale (save)
CREATE FUNCTION usp_savetaxpficsale(
    p_taxpficsaleid int DEFAULT NULL,
    p_taxpficid int DEFAULT NULL,
    p_purchasevalue numeric DEFAULT NULL,
    p_saledate date DEFAULT NULL,
    p_salenoofunits numeric DEFAULT NULL,
    p_salevalue numeric DEFAULT NULL,
    p_soldinfullynanswerid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxpficsaleid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxpficsaleid IS NULL THEN
        INSERT INTO taxpficsale (taxpficid, purchasevalue, saledate, salenoofunits, salevalue, soldinfullynanswerid, addedbyuid)
        VALUES (p_taxpficid, p_purchasevalue, p_saledate, p_salenoofunits, p_salevalue, p_soldinfullynanswerid, p_webuid)
        RETURNING taxpficsale.taxpficsaleid INTO p_taxpficsaleid;
    ELSE
        UPDATE taxpficsale SET taxpficid = p_taxpficid,
            purchasevalue = p_purchasevalue,
            saledate = p_saledate,
            salenoofunits = p_salenoofunits,
            salevalue = p_salevalue,
            soldinfullynanswerid = p_soldinfullynanswerid,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxpficsale.taxpficsaleid = p_taxpficsaleid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax PFICSale';
        END IF;
    END IF;
    -- The row's tax return and client are its pfic's (the editor sends neither)
    UPDATE taxpficsale SET taxreturnid = p.taxreturnid, clientid = p.clientid FROM taxpfic p WHERE taxpficsale.taxpficsaleid = p_taxpficsaleid AND p.taxpficid = taxpficsale.taxpficid;
    RETURN QUERY SELECT p_taxpficsaleid;
END $$;

-- usp_SaveTaxProperty (save)
CREATE FUNCTION usp_savetaxproperty(
    p_taxpropertyid int DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL,
    p_tsjtypeid int DEFAULT NULL,
    p_propertyaddressid int DEFAULT NULL,
    p_rentdays int DEFAULT NULL,
    p_residentdays int DEFAULT NULL,
    p_converttorentdate date DEFAULT NULL,
    p_currencyid int DEFAULT NULL,
    p_purchasedate date DEFAULT NULL,
    p_purchaseprice numeric DEFAULT NULL,
    p_currentvalue numeric DEFAULT NULL,
    p_landvalue numeric DEFAULT NULL,
    p_rentamt numeric DEFAULT NULL,
    p_otherincomeamt numeric DEFAULT NULL,
    p_sharedownershipynanswerid int DEFAULT NULL,
    p_taxrelationshipid int DEFAULT NULL,
    p_otherrelationshiptext varchar DEFAULT NULL,
    p_ownershippercent numeric DEFAULT NULL,
    p_everrentedynanswerid int DEFAULT NULL,
    p_propertyimprovementynanswerid int DEFAULT NULL,
    p_propertyexpensedocynanswerid int DEFAULT NULL,
    p_propertyexpenseynanswerid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxpropertyid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxpropertyid IS NULL THEN
        INSERT INTO taxproperty (taxreturnid, tsjtypeid, propertyaddressid, rentdays, residentdays, converttorentdate, currencyid, purchasedate, purchaseprice, currentvalue, landvalue, rentamt, otherincomeamt, sharedownershipynanswerid, taxrelationshipid, otherrelationshiptext, ownershippercent, everrentedynanswerid, propertyimprovementynanswerid, propertyexpensedocynanswerid, propertyexpenseynanswerid, addedbyuid)
        VALUES (p_taxreturnid, p_tsjtypeid, p_propertyaddressid, p_rentdays, p_residentdays, p_converttorentdate, p_currencyid, p_purchasedate, p_purchaseprice, p_currentvalue, p_landvalue, p_rentamt, p_otherincomeamt, p_sharedownershipynanswerid, p_taxrelationshipid, p_otherrelationshiptext, p_ownershippercent, p_everrentedynanswerid, p_propertyimprovementynanswerid, p_propertyexpensedocynanswerid, p_propertyexpenseynanswerid, p_webuid)
        RETURNING taxproperty.taxpropertyid INTO p_taxpropertyid;
    ELSE
        UPDATE taxproperty SET taxreturnid = p_taxreturnid,
            tsjtypeid = p_tsjtypeid,
            propertyaddressid = p_propertyaddressid,
            rentdays = p_rentdays,
            residentdays = p_residentdays,
            converttorentdate = p_converttorentdate,
            currencyid = p_currencyid,
            purchasedate = p_purchasedate,
            purchaseprice = p_purchaseprice,
            currentvalue = p_currentvalue,
            landvalue = p_landvalue,
            rentamt = p_rentamt,
            otherincomeamt = p_otherincomeamt,
            sharedownershipynanswerid = p_sharedownershipynanswerid,
            taxrelationshipid = p_taxrelationshipid,
            otherrelationshiptext = p_otherrelationshiptext,
            ownershippercent = p_ownershippercent,
            everrentedynanswerid = p_everrentedynanswerid,
            propertyimprovementynanswerid = p_propertyimprovementynanswerid,
            propertyexpensedocynanswerid = p_propertyexpensedocynanswerid,
            propertyexpenseynanswerid = p_propertyexpenseynanswerid,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxproperty.taxpropertyid = p_taxpropertyid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Property';
        END IF;
    END IF;
    -- The row's client is its tax return's (the editor sends no client)
    UPDATE taxproperty SET clientid = r.clientid FROM taxreturn r WHERE taxproperty.taxpropertyid = p_taxpropertyid AND r.taxreturnid = taxproperty.taxreturnid;
    RETURN QUERY SELECT p_taxpropertyid;
END $$;

-- usp_SaveTaxPropertyExpense (save)
CREATE FUNCTION usp_savetaxpropertyexpense(
    p_taxpropertyexpenseid int DEFAULT NULL,
    p_taxpropertyid int DEFAULT NULL,
    p_expensetypeid int DEFAULT NULL,
    p_otherexpensetext varchar DEFAULT NULL,
    p_currencyid int DEFAULT NULL,
    p_expenseamt numeric DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxpropertyexpenseid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxpropertyexpenseid IS NULL THEN
        INSERT INTO taxpropertyexpense (taxpropertyid, expensetypeid, otherexpensetext, currencyid, expenseamt, addedbyuid)
        VALUES (p_taxpropertyid, p_expensetypeid, p_otherexpensetext, p_currencyid, p_expenseamt, p_webuid)
        RETURNING taxpropertyexpense.taxpropertyexpenseid INTO p_taxpropertyexpenseid;
    ELSE
        UPDATE taxpropertyexpense SET taxpropertyid = p_taxpropertyid,
            expensetypeid = p_expensetypeid,
            otherexpensetext = p_otherexpensetext,
            currencyid = p_currencyid,
            expenseamt = p_expenseamt,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxpropertyexpense.taxpropertyexpenseid = p_taxpropertyexpenseid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Property Expense';
        END IF;
    END IF;
    -- The row's tax return and client are its property's, its other flag its expense type's (the editor sends none)
    UPDATE taxpropertyexpense SET taxreturnid = p.taxreturnid, clientid = p.clientid, isother = COALESCE((SELECT x.isother FROM expensetype x WHERE x.expensetypeid = taxpropertyexpense.expensetypeid), false) FROM taxproperty p WHERE taxpropertyexpense.taxpropertyexpenseid = p_taxpropertyexpenseid AND p.taxpropertyid = taxpropertyexpense.taxpropertyid;
    RETURN QUERY SELECT p_taxpropertyexpenseid;
END $$;

-- usp_SaveTaxPropertyImprovement (save)
CREATE FUNCTION usp_savetaxpropertyimprovement(
    p_taxpropertyimprovementid int DEFAULT NULL,
    p_taxpropertyid int DEFAULT NULL,
    p_improvementtypeid int DEFAULT NULL,
    p_otherimprovementtext varchar DEFAULT NULL,
    p_currencyid int DEFAULT NULL,
    p_improvementdate date DEFAULT NULL,
    p_improvementamt numeric DEFAULT NULL,
    p_isactive boolean DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxpropertyimprovementid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxpropertyimprovementid IS NULL THEN
        INSERT INTO taxpropertyimprovement (taxpropertyid, improvementtypeid, otherimprovementtext, currencyid, improvementdate, improvementamt, isactive, addedbyuid)
        VALUES (p_taxpropertyid, p_improvementtypeid, p_otherimprovementtext, p_currencyid, p_improvementdate, p_improvementamt, COALESCE(p_isactive, false), p_webuid)
        RETURNING taxpropertyimprovement.taxpropertyimprovementid INTO p_taxpropertyimprovementid;
    ELSE
        UPDATE taxpropertyimprovement SET taxpropertyid = p_taxpropertyid,
            improvementtypeid = p_improvementtypeid,
            otherimprovementtext = p_otherimprovementtext,
            currencyid = p_currencyid,
            improvementdate = p_improvementdate,
            improvementamt = p_improvementamt,
            isactive = COALESCE(p_isactive, false),
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxpropertyimprovement.taxpropertyimprovementid = p_taxpropertyimprovementid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Property Improvement';
        END IF;
    END IF;
    -- The row's tax return and client are its property's (the editor sends neither)
    UPDATE taxpropertyimprovement SET taxreturnid = p.taxreturnid, clientid = p.clientid FROM taxproperty p WHERE taxpropertyimprovement.taxpropertyimprovementid = p_taxpropertyimprovementid AND p.taxpropertyid = taxpropertyimprovement.taxpropertyid;
    RETURN QUERY SELECT p_taxpropertyimprovementid;
END $$;

-- usp_SaveTaxSelfEmployment_NonUS (save-variant)
CREATE FUNCTION usp_savetaxselfemployment_nonus(
    p_taxselfemploymentid int DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL,
    p_tsjtypeid int DEFAULT NULL,
    p_businessname varchar DEFAULT NULL,
    p_businessactivityareaid int DEFAULT NULL,
    p_businessactivityid int DEFAULT NULL,
    p_otherbusinessactivityname varchar DEFAULT NULL,
    p_addressid int DEFAULT NULL,
    p_currencyid int DEFAULT NULL,
    p_income numeric DEFAULT NULL,
    p_expenseynanswerid int DEFAULT NULL,
    p_localtaxynanswerid int DEFAULT NULL,
    p_localtax numeric DEFAULT NULL,
    p_startdate date DEFAULT NULL,
    p_usedhomeynanswerid int DEFAULT NULL,
    p_businesssqft int DEFAULT NULL,
    p_homesqft int DEFAULT NULL,
    p_notes varchar DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxselfemploymentid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxselfemploymentid IS NULL THEN
        INSERT INTO taxselfemployment (taxreturnid, tsjtypeid, businessname, businessactivityareaid, businessactivityid, otherbusinessactivityname, addressid, currencyid, income, expenseynanswerid, localtaxynanswerid, localtax, startdate, usedhomeynanswerid, businesssqft, homesqft, notes, addedbyuid)
        VALUES (p_taxreturnid, p_tsjtypeid, p_businessname, p_businessactivityareaid, p_businessactivityid, p_otherbusinessactivityname, p_addressid, p_currencyid, p_income, p_expenseynanswerid, p_localtaxynanswerid, p_localtax, p_startdate, p_usedhomeynanswerid, p_businesssqft, p_homesqft, p_notes, p_webuid)
        RETURNING taxselfemployment.taxselfemploymentid INTO p_taxselfemploymentid;
    ELSE
        UPDATE taxselfemployment SET taxreturnid = p_taxreturnid,
            tsjtypeid = p_tsjtypeid,
            businessname = p_businessname,
            businessactivityareaid = p_businessactivityareaid,
            businessactivityid = p_businessactivityid,
            otherbusinessactivityname = p_otherbusinessactivityname,
            addressid = p_addressid,
            currencyid = p_currencyid,
            income = p_income,
            expenseynanswerid = p_expenseynanswerid,
            localtaxynanswerid = p_localtaxynanswerid,
            localtax = p_localtax,
            startdate = p_startdate,
            usedhomeynanswerid = p_usedhomeynanswerid,
            businesssqft = p_businesssqft,
            homesqft = p_homesqft,
            notes = p_notes,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxselfemployment.taxselfemploymentid = p_taxselfemploymentid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Self Employment';
        END IF;
    END IF;
    -- The row's client is its tax return's (the editor sends no client)
    UPDATE taxselfemployment SET clientid = r.clientid FROM taxreturn r WHERE taxselfemployment.taxselfemploymentid = p_taxselfemploymentid AND r.taxreturnid = taxselfemployment.taxreturnid;
    RETURN QUERY SELECT p_taxselfemploymentid;
END $$;

-- usp_SaveTaxSelfEmployment_US (save-variant)
CREATE FUNCTION usp_savetaxselfemployment_us(
    p_taxselfemploymentid int DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL,
    p_tsjtypeid int DEFAULT NULL,
    p_businessname varchar DEFAULT NULL,
    p_businessactivityareaid int DEFAULT NULL,
    p_businessactivityid int DEFAULT NULL,
    p_otherbusinessactivityname varchar DEFAULT NULL,
    p_addressid int DEFAULT NULL,
    p_income numeric DEFAULT NULL,
    p_expenseynanswerid int DEFAULT NULL,
    p_startdate date DEFAULT NULL,
    p_usedhomeynanswerid int DEFAULT NULL,
    p_businesssqft int DEFAULT NULL,
    p_homesqft int DEFAULT NULL,
    p_notes varchar DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxselfemploymentid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxselfemploymentid IS NULL THEN
        INSERT INTO taxselfemployment (taxreturnid, tsjtypeid, businessname, businessactivityareaid, businessactivityid, otherbusinessactivityname, addressid, income, expenseynanswerid, startdate, usedhomeynanswerid, businesssqft, homesqft, notes, addedbyuid)
        VALUES (p_taxreturnid, p_tsjtypeid, p_businessname, p_businessactivityareaid, p_businessactivityid, p_otherbusinessactivityname, p_addressid, p_income, p_expenseynanswerid, p_startdate, p_usedhomeynanswerid, p_businesssqft, p_homesqft, p_notes, p_webuid)
        RETURNING taxselfemployment.taxselfemploymentid INTO p_taxselfemploymentid;
    ELSE
        UPDATE taxselfemployment SET taxreturnid = p_taxreturnid,
            tsjtypeid = p_tsjtypeid,
            businessname = p_businessname,
            businessactivityareaid = p_businessactivityareaid,
            businessactivityid = p_businessactivityid,
            otherbusinessactivityname = p_otherbusinessactivityname,
            addressid = p_addressid,
            income = p_income,
            expenseynanswerid = p_expenseynanswerid,
            startdate = p_startdate,
            usedhomeynanswerid = p_usedhomeynanswerid,
            businesssqft = p_businesssqft,
            homesqft = p_homesqft,
            notes = p_notes,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxselfemployment.taxselfemploymentid = p_taxselfemploymentid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Self Employment';
        END IF;
    END IF;
    -- The row's client is its tax return's (the editor sends no client)
    UPDATE taxselfemployment SET clientid = r.clientid FROM taxreturn r WHERE taxselfemployment.taxselfemploymentid = p_taxselfemploymentid AND r.taxreturnid = taxselfemployment.taxreturnid;
    RETURN QUERY SELECT p_taxselfemploymentid;
END $$;

-- usp_SaveTaxSelfEmploymentExpense_NonUS (save-variant)
CREATE FUNCTION usp_savetaxselfemploymentexpense_nonus(
    p_taxselfemploymentexpenseid int DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL,
    p_taxselfemploymentid int DEFAULT NULL,
    p_expensetypeid int DEFAULT NULL,
    p_otherexpensetext varchar DEFAULT NULL,
    p_currencyid int DEFAULT NULL,
    p_expenseamt numeric DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxselfemploymentexpenseid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxselfemploymentexpenseid IS NULL THEN
        INSERT INTO taxselfemploymentexpense (taxreturnid, taxselfemploymentid, expensetypeid, otherexpensetext, currencyid, expenseamt, addedbyuid)
        VALUES (p_taxreturnid, p_taxselfemploymentid, p_expensetypeid, p_otherexpensetext, p_currencyid, p_expenseamt, p_webuid)
        RETURNING taxselfemploymentexpense.taxselfemploymentexpenseid INTO p_taxselfemploymentexpenseid;
    ELSE
        UPDATE taxselfemploymentexpense SET taxreturnid = p_taxreturnid,
            taxselfemploymentid = p_taxselfemploymentid,
            expensetypeid = p_expensetypeid,
            otherexpensetext = p_otherexpensetext,
            currencyid = p_currencyid,
            expenseamt = p_expenseamt,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxselfemploymentexpense.taxselfemploymentexpenseid = p_taxselfemploymentexpenseid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Self Employment Expense';
        END IF;
    END IF;
    -- The row's client is its tax return's, its other flag its expense type's (the editor sends neither)
    UPDATE taxselfemploymentexpense SET clientid = r.clientid, isother = COALESCE((SELECT x.isother FROM expensetype x WHERE x.expensetypeid = taxselfemploymentexpense.expensetypeid), false) FROM taxreturn r WHERE taxselfemploymentexpense.taxselfemploymentexpenseid = p_taxselfemploymentexpenseid AND r.taxreturnid = taxselfemploymentexpense.taxreturnid;
    RETURN QUERY SELECT p_taxselfemploymentexpenseid;
END $$;

-- usp_SaveTaxSelfEmploymentExpense_US (save-variant)
CREATE FUNCTION usp_savetaxselfemploymentexpense_us(
    p_taxselfemploymentexpenseid int DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL,
    p_taxselfemploymentid int DEFAULT NULL,
    p_expensetypeid int DEFAULT NULL,
    p_otherexpensetext varchar DEFAULT NULL,
    p_expenseamt numeric DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxselfemploymentexpenseid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxselfemploymentexpenseid IS NULL THEN
        INSERT INTO taxselfemploymentexpense (taxreturnid, taxselfemploymentid, expensetypeid, otherexpensetext, expenseamt, addedbyuid)
        VALUES (p_taxreturnid, p_taxselfemploymentid, p_expensetypeid, p_otherexpensetext, p_expenseamt, p_webuid)
        RETURNING taxselfemploymentexpense.taxselfemploymentexpenseid INTO p_taxselfemploymentexpenseid;
    ELSE
        UPDATE taxselfemploymentexpense SET taxreturnid = p_taxreturnid,
            taxselfemploymentid = p_taxselfemploymentid,
            expensetypeid = p_expensetypeid,
            otherexpensetext = p_otherexpensetext,
            expenseamt = p_expenseamt,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxselfemploymentexpense.taxselfemploymentexpenseid = p_taxselfemploymentexpenseid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Self Employment Expense';
        END IF;
    END IF;
    -- The row's client is its tax return's, its other flag its expense type's (the editor sends neither)
    UPDATE taxselfemploymentexpense SET clientid = r.clientid, isother = COALESCE((SELECT x.isother FROM expensetype x WHERE x.expensetypeid = taxselfemploymentexpense.expensetypeid), false) FROM taxreturn r WHERE taxselfemploymentexpense.taxselfemploymentexpenseid = p_taxselfemploymentexpenseid AND r.taxreturnid = taxselfemploymentexpense.taxreturnid;
    RETURN QUERY SELECT p_taxselfemploymentexpenseid;
END $$;

-- usp_SaveTaxSelfEmploymentVehicle (save)
CREATE FUNCTION usp_savetaxselfemploymentvehicle(
    p_taxselfemploymentvehicleid int DEFAULT NULL,
    p_taxselfemploymentid int DEFAULT NULL,
    p_vehiclename varchar DEFAULT NULL,
    p_carservicedate date DEFAULT NULL,
    p_businessmileagecount int DEFAULT NULL,
    p_commutingmileagecount int DEFAULT NULL,
    p_personalmileagecount int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxselfemploymentvehicleid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxselfemploymentvehicleid IS NULL THEN
        INSERT INTO taxselfemploymentvehicle (taxselfemploymentid, vehiclename, carservicedate, businessmileagecount, commutingmileagecount, personalmileagecount, addedbyuid)
        VALUES (p_taxselfemploymentid, p_vehiclename, p_carservicedate, p_businessmileagecount, p_commutingmileagecount, p_personalmileagecount, p_webuid)
        RETURNING taxselfemploymentvehicle.taxselfemploymentvehicleid INTO p_taxselfemploymentvehicleid;
    ELSE
        UPDATE taxselfemploymentvehicle SET taxselfemploymentid = p_taxselfemploymentid,
            vehiclename = p_vehiclename,
            carservicedate = p_carservicedate,
            businessmileagecount = p_businessmileagecount,
            commutingmileagecount = p_commutingmileagecount,
            personalmileagecount = p_personalmileagecount,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxselfemploymentvehicle.taxselfemploymentvehicleid = p_taxselfemploymentvehicleid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Self Employment Vehicle';
        END IF;
    END IF;
    -- The row's tax return and client are its selfemployment's (the editor sends neither)
    UPDATE taxselfemploymentvehicle SET taxreturnid = p.taxreturnid, clientid = p.clientid FROM taxselfemployment p WHERE taxselfemploymentvehicle.taxselfemploymentvehicleid = p_taxselfemploymentvehicleid AND p.taxselfemploymentid = taxselfemploymentvehicle.taxselfemploymentid;
    RETURN QUERY SELECT p_taxselfemploymentvehicleid;
END $$;

-- usp_SaveTaxStateFiling (save)
CREATE FUNCTION usp_savetaxstatefiling(
    p_taxstatefilingid int DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL,
    p_tsjtypeid int DEFAULT NULL,
    p_usstateid int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxstatefilingid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxstatefilingid IS NULL THEN
        INSERT INTO taxstatefiling (taxreturnid, tsjtypeid, usstateid, addedbyuid)
        VALUES (p_taxreturnid, p_tsjtypeid, p_usstateid, p_webuid)
        RETURNING taxstatefiling.taxstatefilingid INTO p_taxstatefilingid;
    ELSE
        UPDATE taxstatefiling SET taxreturnid = p_taxreturnid,
            tsjtypeid = p_tsjtypeid,
            usstateid = p_usstateid,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxstatefiling.taxstatefilingid = p_taxstatefilingid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax State Filing';
        END IF;
    END IF;
    -- The row's client is its tax return's (the editor sends no client)
    UPDATE taxstatefiling SET clientid = r.clientid FROM taxreturn r WHERE taxstatefiling.taxstatefilingid = p_taxstatefilingid AND r.taxreturnid = taxstatefiling.taxreturnid;
    RETURN QUERY SELECT p_taxstatefilingid;
END $$;

-- usp_SaveTaxThreshold (save)
CREATE FUNCTION usp_savetaxthreshold(
    p_calendaryear int DEFAULT NULL,
    p_feieearningsthreshold numeric DEFAULT NULL,
    p_taxthresholdid int DEFAULT NULL,
    p_givengiftthreshold numeric DEFAULT NULL,
    p_maxchildtaxcreditdependentage int DEFAULT NULL,
    p_maxdependentcount int DEFAULT NULL,
    p_maxheadofhouseholddependentage int DEFAULT NULL,
    p_maxheadofhouseholddependentfteage int DEFAULT NULL,
    p_maxpropertycount int DEFAULT NULL,
    p_receivedgiftthreshold numeric DEFAULT NULL,
    p_foreignassetthreshold numeric DEFAULT NULL,
    p_fteearningsthreshold numeric DEFAULT NULL,
    p_headofhouseholddeduction numeric DEFAULT NULL,
    p_marriedfilingjointlydeduction numeric DEFAULT NULL,
    p_receivedcorporategiftthreshold numeric DEFAULT NULL,
    p_singleormarriedfilingseparatelydeduction numeric DEFAULT NULL,
    p_specifiedforeignfinancialassetthreshold numeric DEFAULT NULL,
    p_specifiedforeignfinancialassetthresholdendofyear numeric DEFAULT NULL,
    p_specifiedforeignfinancialassetthresholdendyearmfj numeric DEFAULT NULL,
    p_specifiedforeignfinancialassetthresholdmfj numeric DEFAULT NULL)
RETURNS TABLE (taxthresholdid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxthresholdid IS NULL THEN
        INSERT INTO taxthreshold (calendaryear, feieearningsthreshold, givengiftthreshold, maxchildtaxcreditdependentage, maxdependentcount, maxheadofhouseholddependentage, maxheadofhouseholddependentfteage, maxpropertycount, receivedgiftthreshold, foreignassetthreshold, fteearningsthreshold, headofhouseholddeduction, marriedfilingjointlydeduction, receivedcorporategiftthreshold, singleormarriedfilingseparatelydeduction, specifiedforeignfinancialassetthreshold, specifiedforeignfinancialassetthresholdendofyear, specifiedforeignfinancialassetthresholdendyearmfj, specifiedforeignfinancialassetthresholdmfj, addedbyuid)
        VALUES (p_calendaryear, p_feieearningsthreshold, p_givengiftthreshold, p_maxchildtaxcreditdependentage, p_maxdependentcount, p_maxheadofhouseholddependentage, p_maxheadofhouseholddependentfteage, p_maxpropertycount, p_receivedgiftthreshold, p_foreignassetthreshold, p_fteearningsthreshold, p_headofhouseholddeduction, p_marriedfilingjointlydeduction, p_receivedcorporategiftthreshold, p_singleormarriedfilingseparatelydeduction, p_specifiedforeignfinancialassetthreshold, p_specifiedforeignfinancialassetthresholdendofyear, p_specifiedforeignfinancialassetthresholdendyearmfj, p_specifiedforeignfinancialassetthresholdmfj, NULL)
        RETURNING taxthreshold.taxthresholdid INTO p_taxthresholdid;
    ELSE
        UPDATE taxthreshold SET calendaryear = p_calendaryear,
            feieearningsthreshold = p_feieearningsthreshold,
            givengiftthreshold = p_givengiftthreshold,
            maxchildtaxcreditdependentage = p_maxchildtaxcreditdependentage,
            maxdependentcount = p_maxdependentcount,
            maxheadofhouseholddependentage = p_maxheadofhouseholddependentage,
            maxheadofhouseholddependentfteage = p_maxheadofhouseholddependentfteage,
            maxpropertycount = p_maxpropertycount,
            receivedgiftthreshold = p_receivedgiftthreshold,
            foreignassetthreshold = p_foreignassetthreshold,
            fteearningsthreshold = p_fteearningsthreshold,
            headofhouseholddeduction = p_headofhouseholddeduction,
            marriedfilingjointlydeduction = p_marriedfilingjointlydeduction,
            receivedcorporategiftthreshold = p_receivedcorporategiftthreshold,
            singleormarriedfilingseparatelydeduction = p_singleormarriedfilingseparatelydeduction,
            specifiedforeignfinancialassetthreshold = p_specifiedforeignfinancialassetthreshold,
            specifiedforeignfinancialassetthresholdendofyear = p_specifiedforeignfinancialassetthresholdendofyear,
            specifiedforeignfinancialassetthresholdendyearmfj = p_specifiedforeignfinancialassetthresholdendyearmfj,
            specifiedforeignfinancialassetthresholdmfj = p_specifiedforeignfinancialassetthresholdmfj,
            updatedbyuid = NULL,
            updateddatetime = localtimestamp
        WHERE taxthreshold.taxthresholdid = p_taxthresholdid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Threshold';
        END IF;
    END IF;
    RETURN QUERY SELECT p_taxthresholdid;
END $$;

-- usp_SaveTaxTrip (save)
CREATE FUNCTION usp_savetaxtrip(
    p_taxtripid int DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL,
    p_tsjtypeid int DEFAULT NULL,
    p_arrivaldate date DEFAULT NULL,
    p_departuredate date DEFAULT NULL,
    p_workingdays int DEFAULT NULL,
    p_webuid int DEFAULT NULL)
RETURNS TABLE (taxtripid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxtripid IS NULL THEN
        INSERT INTO taxtrip (taxreturnid, tsjtypeid, arrivaldate, departuredate, workingdays, addedbyuid)
        VALUES (p_taxreturnid, p_tsjtypeid, p_arrivaldate, p_departuredate, p_workingdays, p_webuid)
        RETURNING taxtrip.taxtripid INTO p_taxtripid;
    ELSE
        UPDATE taxtrip SET taxreturnid = p_taxreturnid,
            tsjtypeid = p_tsjtypeid,
            arrivaldate = p_arrivaldate,
            departuredate = p_departuredate,
            workingdays = p_workingdays,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxtrip.taxtripid = p_taxtripid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Trip';
        END IF;
    END IF;
    -- The row's client is its tax return's (the editor sends no client)
    UPDATE taxtrip SET clientid = r.clientid FROM taxreturn r WHERE taxtrip.taxtripid = p_taxtripid AND r.taxreturnid = taxtrip.taxreturnid;
    RETURN QUERY SELECT p_taxtripid;
END $$;

-- usp_SaveTaxUnemploymentBenefit (save)
CREATE FUNCTION usp_savetaxunemploymentbenefit(
    p_taxunemploymentbenefitid int DEFAULT NULL,
    p_taxreturnid int DEFAULT NULL,
    p_tsjtypeid int DEFAULT NULL,
    p_countryid int DEFAULT NULL,
    p_currencyid int DEFAULT NULL,
    p_benefitamt numeric DEFAULT NULL,
    p_webuid int DEFAULT NULL,
    p_benefittypeid int DEFAULT NULL,
    p_otherbenefittypename varchar DEFAULT NULL)
RETURNS TABLE (taxunemploymentbenefitid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_taxunemploymentbenefitid IS NULL THEN
        INSERT INTO taxunemploymentbenefit (taxreturnid, tsjtypeid, countryid, currencyid, benefitamt, benefittypeid, otherbenefittypename, addedbyuid)
        VALUES (p_taxreturnid, p_tsjtypeid, p_countryid, p_currencyid, p_benefitamt, p_benefittypeid, p_otherbenefittypename, p_webuid)
        RETURNING taxunemploymentbenefit.taxunemploymentbenefitid INTO p_taxunemploymentbenefitid;
    ELSE
        UPDATE taxunemploymentbenefit SET taxreturnid = p_taxreturnid,
            tsjtypeid = p_tsjtypeid,
            countryid = p_countryid,
            currencyid = p_currencyid,
            benefitamt = p_benefitamt,
            benefittypeid = p_benefittypeid,
            otherbenefittypename = p_otherbenefittypename,
            updatedbyuid = p_webuid,
            updateddatetime = localtimestamp
        WHERE taxunemploymentbenefit.taxunemploymentbenefitid = p_taxunemploymentbenefitid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The % record could not be found. It may have been deleted by another user.', 'Tax Unemployment Benefit';
        END IF;
    END IF;
    -- The row's client is its tax return's (the editor sends no client)
    UPDATE taxunemploymentbenefit SET clientid = r.clientid FROM taxreturn r WHERE taxunemploymentbenefit.taxunemploymentbenefitid = p_taxunemploymentbenefitid AND r.taxreturnid = taxunemploymentbenefit.taxreturnid;
    RETURN QUERY SELECT p_taxunemploymentbenefitid;
END $$;
