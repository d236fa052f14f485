-- The TDO submission's sections in their plainest working form: one TDO version (TaxReturnType)
-- that a new tax return starts under (the Config's default, no country having its own), its question sets (the groups the Sections grid of
-- a tax return's details filters by) and one win screen for each TaxReturn_* section editor that
-- the grid's ">>" button opens (the screen name tells the grid which editor a row opens).

-- The enum's two masters (80_seed_lookups.sql); Master V2 is the Config's default (90_seed_users.sql).
-- Its version number is 4, the latest the section editors know short of the one that protects the
-- US departure dates: terms consent takes input from version 3, the spouse's lived-with dates from 4.
UPDATE taxreturntype SET versionno = CASE taxreturntypeid WHEN 4 THEN 4 ELSE 1 END, isnotmaster = false;

INSERT INTO question (questionid, questiontext, sortorder) VALUES
    (1, 'Start and Personal Details', 1),
    (2, 'Family and Residence', 2),
    (3, 'Employment and Self Employment', 3),
    (4, 'Investments and Property', 4),
    (5, 'Pensions, Savings and Health', 5),
    (6, 'Foreign Accounts and Assets', 6),
    (7, 'Taxes, Expenses and Payments', 7),
    (8, 'Other Information and Consent', 8);
SELECT setval(pg_get_serial_sequence('question', 'questionid'), 8);

INSERT INTO winscreen (winscreenid, caption, questionid, screenname, sortorder) VALUES
    (1, 'Start', 1, 'TaxReturn_Start', 1),
    (2, 'Client', 1, 'TaxReturn_Client', 2),
    (3, 'Marital Status', 1, 'TaxReturn_MaritalStatus', 3),
    (4, 'Nationality', 1, 'TaxReturn_Nationality', 4),
    (5, 'Residential Address', 1, 'TaxReturn_ResidentialAddress', 5),
    (6, 'Correspondence Address', 1, 'TaxReturn_CorrespondenceAddress', 6),
    (7, 'Bank Account', 1, 'TaxReturn_BankAccount', 7),
    (8, 'IPPIN', 1, 'TaxReturn_IPPIN', 8),
    (9, 'State Filing Identity', 1, 'TaxReturn_StateFilingIdentity', 9),
    (10, 'Dependent', 2, 'TaxReturn_Dependent', 10),
    (11, 'Household', 2, 'TaxReturn_Household', 11),
    (12, 'Dependent Expense', 2, 'TaxReturn_DependentExpense', 12),
    (13, 'Education Expense', 2, 'TaxReturn_EducationExpense', 13),
    (14, 'Advance Child Tax Credit', 2, 'TaxReturn_AdvanceChildTaxCredit', 14),
    (15, 'Date Left US', 2, 'TaxReturn_DateLeftUS', 15),
    (16, 'US Travel', 2, 'TaxReturn_USTravel', 16),
    (17, 'Home History', 2, 'TaxReturn_HomeHistory', 17),
    (18, 'FEIE', 2, 'TaxReturn_FEIE', 18),
    (19, 'FEIE Expense', 2, 'TaxReturn_FEIEExpense', 19),
    (20, 'BFR', 2, 'TaxReturn_BFR', 20),
    (21, 'Last Tax File Year', 2, 'TaxReturn_LastTaxFileYear', 21),
    (22, 'US Employment Income', 3, 'TaxReturn_USEmploymentIncome', 22),
    (23, 'Non-US Employment Income', 3, 'TaxReturn_NonUSEmploymentIncome', 23),
    (24, 'Non-US Employment', 3, 'TaxReturn_NonUSEmployment', 24),
    (25, 'Non-US Employment Stock Option', 3, 'TaxReturn_NonUSEmploymentStockOption', 25),
    (26, 'US Self Employment', 3, 'TaxReturn_USSelfEmployment', 26),
    (27, 'US Self Employment Expense', 3, 'TaxReturn_USSelfEmploymentExpense', 27),
    (28, 'US Self Employment Vehicle', 3, 'TaxReturn_USSelfEmploymentVehicle', 28),
    (29, 'Non-US Self Employment', 3, 'TaxReturn_NonUSSelfEmployment', 29),
    (30, 'Non-US Self Employment Expense', 3, 'TaxReturn_NonUSSelfEmploymentExpense', 30),
    (31, 'Non-US Self Employment Vehicle', 3, 'TaxReturn_NonUSSelfEmploymentVehicle', 31),
    (32, 'US Unemployment Benefit', 3, 'TaxReturn_USUnemploymentBenefit', 32),
    (33, 'Non-US Unemployment Benefit', 3, 'TaxReturn_NonUSUnemploymentBenefit', 33),
    (34, 'US Government Payment', 3, 'TaxReturn_USGovtPayment', 34),
    (35, 'IRS Stimulus Payment', 3, 'TaxReturn_IRSStimulusPayment', 35),
    (36, 'US Interest', 4, 'TaxReturn_USInterest', 36),
    (37, 'Non-US Interest', 4, 'TaxReturn_NonUSInterest', 37),
    (38, 'US Dividend', 4, 'TaxReturn_USDividend', 38),
    (39, 'Non-US Dividend', 4, 'TaxReturn_NonUSDividend', 39),
    (40, 'US Capital Gain Non Property', 4, 'TaxReturn_USCapitalGainNonProperty', 40),
    (41, 'Non-US Capital Gain Non Property', 4, 'TaxReturn_NonUSCapitalGainNonProperty', 41),
    (42, 'Capital Gain Property', 4, 'TaxReturn_CapitalGainProperty', 42),
    (43, 'Capital Gain Property Improvement', 4, 'TaxReturn_CapitalGainPropertyImprovement', 43),
    (44, 'Capital Gain Property Rental Period', 4, 'TaxReturn_CapitalGainPropertyRentalPeriod', 44),
    (45, 'Property Income', 4, 'TaxReturn_PropertyIncome', 45),
    (46, 'Property Expense', 4, 'TaxReturn_PropertyExpense', 46),
    (47, 'Property Improvement', 4, 'TaxReturn_PropertyImprovement', 47),
    (48, 'US Property', 4, 'TaxReturn_USProperty', 48),
    (49, 'Non-US Partnership', 4, 'TaxReturn_NonUSPartnership', 49),
    (50, 'Non-US Company', 4, 'TaxReturn_NonUSCompany', 50),
    (51, 'Non-US Trust', 4, 'TaxReturn_NonUSTrust', 51),
    (52, 'Non-US Fund', 4, 'TaxReturn_NonUSFund', 52),
    (53, 'PFIC', 4, 'TaxReturn_PFIC', 53),
    (54, 'PFIC Sale', 4, 'TaxReturn_PFICSale', 54),
    (55, 'Virtual Currency', 4, 'TaxReturn_VirtualCurrency', 55),
    (56, 'Gift', 4, 'TaxReturn_Gift', 56),
    (57, 'ISA', 5, 'TaxReturn_ISA', 57),
    (58, 'SIPP', 5, 'TaxReturn_SIPP', 58),
    (59, 'Life Insurance', 5, 'TaxReturn_LifeInsurance', 59),
    (60, 'Non-US Private Pension', 5, 'TaxReturn_NonUSPrivatePension', 60),
    (61, 'Non-US Employer Pension', 5, 'TaxReturn_NonUSEmployerPension', 61),
    (62, 'US Retirement', 5, 'TaxReturn_USRetirement', 62),
    (63, 'IRA Account', 5, 'TaxReturn_IRAAccount', 63),
    (64, 'HSA Contribution', 5, 'TaxReturn_HSAContribution', 64),
    (65, 'HSA Distribution', 5, 'TaxReturn_HSADistribution', 65),
    (66, 'Health', 5, 'TaxReturn_Health', 66),
    (67, 'Qualified Health Plan', 5, 'TaxReturn_QualifiedHealthPlan', 67),
    (68, 'FBAR', 6, 'TaxReturn_FBAR', 68),
    (69, 'FBAR Asset', 6, 'TaxReturn_FBARAsset', 69),
    (70, 'FATCA Asset', 6, 'TaxReturn_FATCAAsset', 70),
    (71, 'US Tax Paid', 7, 'TaxReturn_USTaxPaid', 71),
    (72, 'Non-US Tax Paid', 7, 'TaxReturn_NonUSTaxPaid', 72),
    (73, 'Expenses', 7, 'TaxReturn_Expenses', 73),
    (74, 'US Charity Contribution', 7, 'TaxReturn_USCharityContribution', 74),
    (75, 'US Student Loan', 7, 'TaxReturn_USStudentLoan', 75),
    (76, 'Alimony Paid', 7, 'TaxReturn_AlimonyPaid', 76),
    (77, 'Alimony Received', 7, 'TaxReturn_AlimonyReceived', 77),
    (78, 'State Filing', 8, 'TaxReturn_StateFiling', 78),
    (79, 'Other Info', 8, 'TaxReturn_OtherInfo', 79),
    (80, 'Terms Consent', 8, 'TaxReturn_TermsConsent', 80),
    (81, 'IRS Consent 1', 8, 'TaxReturn_IRSConsent1', 81),
    (82, 'IRS Consent 2', 8, 'TaxReturn_IRSConsent2', 82),
    (83, 'US Partnership', 4, 'TaxReturn_USPartnership', 49);
SELECT setval(pg_get_serial_sequence('winscreen', 'winscreenid'), 83);

-- The types of living quarters the Residential Address section asks for (those of the IRS foreign
-- earned income form), which nothing else seeds.
INSERT INTO residencetype (residencetypeid, residencetypename) VALUES
    (1, 'Purchased house'),
    (2, 'Rented house or apartment'),
    (3, 'Rented room'),
    (4, 'Quarters furnished by employer');
SELECT setval(pg_get_serial_sequence('residencetype', 'residencetypeid'), 4);

-- The income types and tax periods a TDO version offers in the Non-US Employment Income editor
-- (TaxEmployment): every one, for each version, as no screen sets them.
INSERT INTO taxreturntypeincometype (incometypeid, isactive, taxreturntypeid)
    SELECT i.incometypeid, true, tt.taxreturntypeid FROM incometype i CROSS JOIN taxreturntype tt ORDER BY tt.taxreturntypeid, i.incometypeid;
INSERT INTO taxreturntypetaxperiod (taxperiodid, isactive, taxreturntypeid)
    SELECT p.taxperiodid, true, tt.taxreturntypeid FROM taxperiod p CROSS JOIN taxreturntype tt ORDER BY tt.taxreturntypeid, p.taxperiodid;

-- Help Text, Web Captions and CCH Export / Import Info in their plainest working form (their lists
-- have no Add): the section editors' screens (one for each win screen), a few of their controls with their
-- captions under the seeded TDO version, a help text on one of them, and one CCH worksheet whose
-- export fields are those controls, with one import section.
INSERT INTO dbscreen (screenid, screenname, screenfullcaption)
    SELECT w.winscreenid, w.screenname, q.questiontext || ' - ' || w.caption FROM winscreen w JOIN question q ON q.questionid = w.questionid ORDER BY w.winscreenid;
SELECT setval(pg_get_serial_sequence('dbscreen', 'screenid'), (SELECT max(screenid) FROM dbscreen));
INSERT INTO dbscreencontrol (screencontrolid, screenid, controlname, controlfullname) VALUES
    (1, 7, 'USBankYNANswerIDComboBox', 'Bank Account - Bank Account Details?'),
    (2, 7, 'USBankAccountNoTextBox', 'Bank Account - US Bank Account No'),
    (3, 36, 'USInterestYNAnswerIDComboBox', 'US Interest - US Bank Interest?'),
    (4, 36, 'USInterestForm1099AnswerTypeIDComboBox', 'US Interest - Form 1099-INT for Any Account?'),
    (5, 37, 'NonUSInterestYNAnswerIDComboBox', 'Non-US Interest - Non-US Bank Interest?');
SELECT setval(pg_get_serial_sequence('dbscreencontrol', 'screencontrolid'), 5);
INSERT INTO taxreturntypecaption (taxreturntypecaptionid, caption, captionid, taxreturntypeid, screencontrolid) VALUES
    (1, 'Bank Account Details?', 1, 4, 1),
    (2, 'US Bank Account No', 2, 4, 2),
    (3, 'US Bank Interest?', 3, 4, 3),
    (4, 'Form 1099-INT for Any Account?', 4, 4, 4),
    (5, 'Non-US Bank Interest?', 5, 4, 5);
SELECT setval(pg_get_serial_sequence('taxreturntypecaption', 'taxreturntypecaptionid'), 5);
INSERT INTO helptext (helptextid, captionid, helptext, isactive) VALUES
    (1, 3, 'Answer Yes if a US bank or broker paid you interest during the tax year.', true);
SELECT setval(pg_get_serial_sequence('helptext', 'helptextid'), 1);
INSERT INTO fragment (fragmentid, worksheetname, formattedfragmenttext) VALUES
    (1, 'Interest Income', '<InterestIncome><USInterest/><NonUSInterest/></InterestIncome>');
SELECT setval(pg_get_serial_sequence('fragment', 'fragmentid'), 1);
INSERT INTO dbfragmentfield (fragmentfieldid, fragmentid, screencontrolid, sortorder, businesslogictext, iscomplete) VALUES
    (1, 1, 3, 1, 'Yes exports the US interest rows.', false),
    (2, 1, 5, 2, 'Yes exports the Non-US interest rows.', false);
SELECT setval(pg_get_serial_sequence('dbfragmentfield', 'fragmentfieldid'), 2);
INSERT INTO cchtaxreturnworksheetsection (taxreturnworksheetsectionid, fragmentid, worksheetsectionname, sortorder) VALUES
    (1, 1, 'Interest Income', 1);
SELECT setval(pg_get_serial_sequence('cchtaxreturnworksheetsection', 'taxreturnworksheetsectionid'), 1);
