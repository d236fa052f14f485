-- The flags of the lookups seeded from Enums.vb, read from each value's name: the Gets filter on
-- them (a combo asks for the answers that are not Unsure, the standard countries, the currencies
-- other than USD, the states that file) and the screens show or hide fields by them.

UPDATE ynanswer SET isyes = (ynanswerid = 1), isno = (ynanswerid = 2),
    isnotunsure = (ynanswerid IN (1, 2)), isnotyes = (ynanswerid IN (2, 3));

UPDATE country SET isus = (countryid = 2), isnotus = (countryid <> 2), isuk = (countryid = 1),
    iscanada = (countryname = 'CAN'), isukorcanada = (countryid = 1 OR countryname = 'CAN'),
    isiso3166country = true, isstandardcountry = true;

UPDATE currency SET isnotusd = (currencycode <> 'USD'), isclientprice = (currencycode IN ('USD', 'GBP', 'EUR'));

-- every state but those with no state income tax return
UPDATE usstate SET hasstatefiling = (usstatecode NOT IN ('AK', 'FL', 'NV', 'NH', 'SD', 'TN', 'TX', 'WA', 'WY'));

-- every file type but the help text images and template files
UPDATE filesubtype SET istaxreturnfile = (filesubtypeid NOT IN (35, 37));

UPDATE reviewstatus SET ispass = (reviewstatusid = 1);
UPDATE taxrelationship SET isother = (taxrelationshipid = 16), isnotspouse = (taxrelationshipid <> 14);
-- Frontloader, Preparer, Reviewer and Signer are measured; the first three are rated for quality
UPDATE teamrole SET hasrolekpi = (teamroleid IN (2, 3, 4, 5)), hasqualityrating = (teamroleid IN (2, 3, 4));
UPDATE timesheettype SET isproject = (timesheettypeid = 1), isinternal = (timesheettypeid = 2);
UPDATE teamleavetype SET ispublicholiday = (teamleavetypeid = 5);

UPDATE accountownershiptype SET isjointaccountwithothers = (accountownershiptypeid = 4),
    issignatureauthority = (accountownershiptypeid = 6);
UPDATE benefittype SET isother = (benefittypeid = 6);
UPDATE canadiantfsatype SET isannuitycontract = (canadiantfsatypeid = 2);
UPDATE compensationtype SET isother = (compensationtypeid = 5), isrestrictedstockunits = (compensationtypeid = 2),
    isnotrestrictedstockunits = (compensationtypeid <> 2);
UPDATE employertype SET isother = (employertypeid = 5);
UPDATE extensionstatus SET isfiled = (extensionstatusid = 2);
UPDATE fbaraccounttype SET isbank = (fbaraccounttypeid = 1), hasshares = (fbaraccounttypeid IN (2, 3)),
    isemployerpension = (fbaraccounttypeid = 4), issip = (fbaraccounttypeid = 5), hassipcriteria = (fbaraccounttypeid = 5),
    islifeinsurance = (fbaraccounttypeid = 6), istpsa = (fbaraccounttypeid = 7), isother = (fbaraccounttypeid = 9);
UPDATE filingstatus SET ismarriedfilingjointly = (filingstatusid = 2);
UPDATE form1099answertype SET isyesforall = (form1099answertypeid = 1);
UPDATE form5471filedtype SET isyes = (form5471filedtypeid = 1), isno = (form5471filedtypeid IN (2, 3));
UPDATE identitytype SET isnoidentification = (identitytypeid = 3);
UPDATE improvementtype SET isother = (improvementtypeid = 8);
UPDATE incometype SET isother = (incometypeid = 14);
UPDATE isatype SET iscash = (isatypeid IN (1, 4));
UPDATE lasttaxfileyeartype SET isneverorother = (lasttaxfileyeartypeid IN (2, 3));
UPDATE lifeinsurancetype SET iswholelife = (lifeinsurancetypeid = 2);
UPDATE livedwith SET ispartyear = (livedwithid = 2);
UPDATE maritalstatus SET ismarried = (maritalstatusid = 1), isother = (maritalstatusid = 4);
UPDATE nationalitytype SET isamerican = (nationalitytypeid = 1), isother = (nationalitytypeid = 3);
UPDATE pensioncontributiontype SET ismorethanemployer = (pensioncontributiontypeid = 2),
    isnotmorethanemployer = (pensioncontributiontypeid <> 2);
UPDATE pensiontype SET isdefinedcontribution = (pensiontypeid = 2);
UPDATE providertype SET isnotus = (providertypeid = 3);
UPDATE siptype SET isother = (siptypeid = 5);
UPDATE taxpaymenttype SET ispayment = (taxpaymenttypeid = 1);
UPDATE taxpreferredsavingsaccounttype SET istfsa = (taxpreferredsavingsaccounttypeid = 1),
    isresp = (taxpreferredsavingsaccounttypeid = 2), isisa = (taxpreferredsavingsaccounttypeid = 3),
    isother = (taxpreferredsavingsaccounttypeid = 4);
-- a new project starts Not Started; the team roles' steps are in house and workable; E-Filed and
-- Paper Filed complete it
UPDATE workflowstatus SET isactive = true, isinitial = (workflowstatusid = 1),
    isinhouse = (workflowstatusid BETWEEN 2 AND 5), isworkable = (workflowstatusid NOT IN (40, 59)),
    iscomplete = (workflowstatusid IN (40, 59));
