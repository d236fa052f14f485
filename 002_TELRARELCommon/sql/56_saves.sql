-- Saves that silos call beyond the procedure catalogue, written like the generated ones: insert
-- when no key is given, else update; the key goes back as the InputOutput column.

-- usp_SaveCountry: a country of the Country editor. A new country is a standard, non-US one.
CREATE FUNCTION usp_savecountry(
    p_countryid int DEFAULT NULL,
    p_countryname varchar DEFAULT NULL,
    p_cchclientcountrycode varchar DEFAULT NULL,
    p_cchtaxcountrycode varchar DEFAULT NULL,
    p_isbfrapproved boolean DEFAULT NULL,
    p_isselfemploymenttaxexempt boolean DEFAULT NULL,
    p_hastaxcompanysocialsecurityagreement boolean DEFAULT NULL,
    p_taxreturntypeid int DEFAULT NULL)
RETURNS TABLE (countryid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF COALESCE(trim(p_countryname), '') = '' THEN
        RAISE EXCEPTION '* The Country Name is required';
    END IF;
    IF EXISTS (SELECT FROM country c WHERE lower(c.countryname) = lower(trim(p_countryname))
               AND c.countryid IS DISTINCT FROM p_countryid) THEN
        RAISE EXCEPTION '* The Country Name ''%'' already exists', trim(p_countryname);
    END IF;
    IF p_countryid IS NULL THEN
        INSERT INTO country (countryname, cchclientcountrycode, cchtaxcountrycode, isbfrapproved,
            isselfemploymenttaxexempt, hastaxcompanysocialsecurityagreement, taxreturntypeid,
            isnotus, isiso3166country, isstandardcountry)
        VALUES (trim(p_countryname), p_cchclientcountrycode, p_cchtaxcountrycode, COALESCE(p_isbfrapproved, false),
            COALESCE(p_isselfemploymenttaxexempt, false), COALESCE(p_hastaxcompanysocialsecurityagreement, false),
            p_taxreturntypeid, true, true, true)
        RETURNING country.countryid INTO p_countryid;
    ELSE
        UPDATE country c SET countryname = trim(p_countryname), cchclientcountrycode = p_cchclientcountrycode,
            cchtaxcountrycode = p_cchtaxcountrycode, isbfrapproved = COALESCE(p_isbfrapproved, false),
            isselfemploymenttaxexempt = COALESCE(p_isselfemploymenttaxexempt, false),
            hastaxcompanysocialsecurityagreement = COALESCE(p_hastaxcompanysocialsecurityagreement, false),
            taxreturntypeid = p_taxreturntypeid
        WHERE c.countryid = p_countryid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The Country record could not be found. It may have been deleted by another user.';
        END IF;
    END IF;
    RETURN QUERY SELECT p_countryid;
END $$;
