Namespace DAL.Constants

  ''' <summary>
  ''' Members of a VB module are reachable through the namespace without the module name, so
  ''' Enums.Country and Country name the same type. Every enum here has Integer as its underlying
  ''' type. Most have no member equal to 0, so an unset variable of these types holds 0, which
  ''' matches no named member and fails Enum.IsDefined. Converting an Integer to one of these types
  ''' does not check the value: an id with no member converts without error and shows up as a bare
  ''' number from ToString.
  ''' </summary>
  Partial Public Module Enums

    ''' <summary>
    ''' Values skip 2, so the defined members are 1 and 3 to 6. A stored 2 converts to this type
    ''' without error and prints as "2". DBProcData has usp_GetAccountOwnershipType (19040) with a
    ''' matching name, but that procedure id has nothing to do with these values.
    ''' </summary>
    Public Enum AccountOwnershipType
      SoleAccount = 1
      JointAccountWithSpouse = 3
      JointAccountWithOthers = 4
      ''' <summary>
      ''' IsCustodialAccount and IsSignatureAuthority are the only members with an Is prefix. The
      ''' sibling enum SignatureAuthorityRefType has its own values 1 to 3, and none of them equals
      ''' IsSignatureAuthority (6), so one type cannot stand in for the other.
      ''' </summary>
      IsCustodialAccount = 5
      IsSignatureAuthority = 6
    End Enum

    ''' <summary>
    ''' Only 1 and 2 are defined. A test written as equal to Checking, with every other case treated
    ''' as Savings, also sends 0 and any undefined id down the Savings branch.
    ''' </summary>
    Public Enum BankAccountType
      Checking = 1
      Savings = 2
    End Enum

    ''' <summary>
    ''' Other is 6 and is the highest value here, unlike FBARAccountType, ImprovementType,
    ''' IncomeType and PaymentBasisType, where members follow Other. Other is a different number in
    ''' almost every enum of this module, for example 5 in CompensationType and 16 in
    ''' TaxRelationship.
    ''' </summary>
    Public Enum BenefitType
      SocialSecurityBenefit = 1
      PensionRetirementBenefit = 2
      Illness = 3
      Disability = 4
      UnemploymentInsurance = 5
      Other = 6
    End Enum

    ''' <summary>
    ''' These numbers are separate from CCHExportStatus and CCHImportStatus. ReadyToSendToCCH is 2
    ''' here and 9 in CCHExportStatus. InProgress is 8 here, 3 in CCHExportStatus and 4 in
    ''' CCHImportStatus. A value of one of these types must not be cast to another.
    ''' </summary>
    Public Enum CCHClientExportStatus
      ''' <summary>
      ''' Sent is the lowest value, below ReadyToSendToCCH (2) and Unsent (3). These are ids, not
      ''' steps, so a less-than or greater-than test on them says nothing about how far a record has
      ''' got.
      ''' </summary>
      Sent = 1
      ReadyToSendToCCH = 2
      Unsent = 3
      Failed = 4
      Pending = 5
      ''' <summary>
      ''' NotVerified (6) and DuplicateSSN (7) sit between Pending (5) and InProgress (8). A range
      ''' from Failed to InProgress, 4 to 8, therefore takes in Pending, NotVerified and
      ''' DuplicateSSN as well.
      ''' </summary>
      NotVerified = 6
      DuplicateSSN = 7
      InProgress = 8
    End Enum

    ''' <summary>
    ''' Numbers jump from 3 to 9. A test such as status &gt;= ReadyToSendToCCH therefore also takes
    ''' in ExportFailed, ExportWithWarning and ExportSuccess (10 to 12).
    ''' </summary>
    Public Enum CCHExportStatus
      ''' <summary>
      ''' Open is 1 and AvailableToSendToCCH is 2. A test such as status less than ReadyToSendToCCH
      ''' takes in 0 as well as Open, AvailableToSendToCCH and InProgress, because 0 is also below
      ''' 9.
      ''' </summary>
      Open = 1
      AvailableToSendToCCH = 2
      InProgress = 3
      ReadyToSendToCCH = 9
      ''' <summary>
      ''' ExportFailed, ExportWithWarning and ExportSuccess are 10, 11 and 12 with no gap. A test
      ''' for status at least ExportFailed picks exactly these three named results, and also any
      ''' undefined id above 12.
      ''' </summary>
      ExportFailed = 10
      ExportWithWarning = 11
      ExportSuccess = 12
    End Enum

    ''' <summary>
    ''' ImportSuccess is 1 and ImportFailed is 2, the reverse of the export enum, where the success
    ''' value 12 is above the failure value 10. InProgress (4) sits between ExistingTDOSubmission
    ''' (3) and ImportInvalid (5), so no single range holds only the finished outcomes.
    ''' </summary>
    Public Enum CCHImportStatus
      ImportSuccess = 1
      ImportFailed = 2
      ExistingTDOSubmission = 3
      InProgress = 4
      ImportInvalid = 5
    End Enum

    ''' <summary>
    ''' Three members, 1 to 3, with no gap. TaxPreferredSavingsAccountType also has a TFSA member,
    ''' equal to 1, but it is a separate type, and its 1 is not Deposit.
    ''' </summary>
    Public Enum CanadianTFSAType
      Deposit = 1
      AnnuityContract = 2
      TrustArrangement = 3
    End Enum

    ''' <summary>
    ''' The one-letter names are the text that ToString returns and Enum.Parse accepts, so renaming
    ''' a member changes that text.
    ''' </summary>
    Public Enum ChangeLogType
      'Manually Entered
      A = 1 'Added
      ''' <summary>
      ''' The alias members below are set from A, M and D by name rather than by number. Changing
      ''' one of these three values therefore moves every alias that points at it, which keeps Add,
      ''' Edit and their kin on the same numbers.
      ''' </summary>
      M = 2 'Modified
      ''' <summary>
      ''' D is 3. When several members share a value, ToString and Enum.GetName return one of those
      ''' names, and which one is not fixed, so 3 may print as D or as Delete. Code that needs the
      ''' one-letter text cannot count on ToString for these shared values.
      ''' </summary>
      D = 3 'Deleted
      ' The same actions under the names some silos use
      Add = A
      ''' <summary>
      ''' Added and Insert share 1 with A and Add. Enum.Parse of "Insert" or "Added" gives 1, but
      ''' turning 1 back into text yields only one of the four names, so text does not survive a
      ''' round trip through the number.
      ''' </summary>
      Added = A
      Insert = A
      ''' <summary>
      ''' Edit, Edited and Update all equal M (2). ProcType.UPDATE and ProcType.SAVE are also 2, so
      ''' those two enums agree here, and they agree on 1 as well, where ProcType.INSERT and
      ''' ProcType.GET both match ChangeLogType.A.
      ''' </summary>
      Edit = M
      Edited = M
      Update = M
      ''' <summary>
      ''' Delete is the only alias of D, while A and M have three each. Deleted appears only in the
      ''' trailing comment on D and is not a member, so Enum.Parse("Deleted") throws. P follows at 4
      ''' with no alias at all. Cast to ProcType, D (3) becomes PROCESS, because ProcType.DELETE is
      ''' 4.
      ''' </summary>
      Delete = D

      'Process Refresh
      P = 4
    End Enum

    ''' <summary>
    ''' Three ids, 1 to 3. DBUserStatus is a separate type whose 1 is VerifyEmailPending and whose 2
    ''' is NotVerified, so casting a ClientStatus to it, or the reverse, gives an unrelated state.
    ''' </summary>
    Public Enum ClientStatus
      VerifiedUser = 1
      UnverifiedUser = 2
      NonUser = 3
    End Enum

    ''' <summary>
    ''' Other is 5 and is the last member. IncomeType has its own StockOption member, 16, so a
    ''' CompensationType of 1 cast to IncomeType becomes BaseSalary, not a stock value.
    ''' </summary>
    Public Enum CompensationType
      StockOptionsPlans = 1
      RestrictedStockUnits = 2
      EmployeeStockPurchasePlan = 3
      EquityAward = 4
      Other = 5
    End Enum

    ''' <summary>
    ''' Members are text codes, mostly of three letters with some of two. Values are ids in no
    ''' alphabetical order, so sorting by value does not sort by code. Three names also appear in
    ''' Currency with other numbers: CLP is 226 here and 64 there, MKD is 72 against 104, and BTN is
    ''' 214 against 52. Converting between the two types through Integer lands on an unrelated
    ''' member.
    ''' </summary>
    Public Enum Country
      ''' <summary>
      ''' Values run from 1 to 286 with no member at 4, 10, 48, 83, 87, 122, 125, 137, 166, 178,
      ''' 194, 211, 233, 245 and 273. Each of those numbers converts to Country without error and
      ''' prints as digits. UK is two letters long, like KV, NN, OD, RN, TB, UC and the block from
      ''' AX to UM.
      ''' </summary>
      UK = 1
      USA = 2
      ABA = 3
      GRC = 5
      GRD = 6
      GRE = 7
      GRL = 8
      GTM = 9
      GUM = 11
      GUY = 12
      HKG = 13
      HMD = 14
      ARE = 15
      HND = 16
      HOW = 17
      HRV = 18
      HTI = 19
      HUN = 20
      IDN = 21
      IMN = 22
      IND = 23
      IOT = 24
      IRL = 25
      ARG = 26
      IRN = 27
      IRQ = 28
      ISL = 29
      ISR = 30
      ITA = 31
      JAM = 32
      JAR = 33
      JEY = 34
      JOH = 35
      JOR = 36
      ARM = 37
      JPN = 38
      KAZ = 39
      KEN = 40
      KGZ = 41
      KHM = 42
      KIN = 43
      KIR = 44
      KNA = 45
      KOR = 46
      ''' <summary>
      ''' KV (47) is one of the two-letter members inside the three-letter run. The next value, 48,
      ''' has no member, so KWT is 49.
      ''' </summary>
      KV = 47
      KWT = 49
      LAO = 50
      LBN = 51
      LBR = 52
      LBY = 53
      LCA = 54
      LIE = 55
      LKA = 56
      LSO = 57
      LTU = 58
      ASM = 59
      LUX = 60
      LVA = 61
      MAC = 62
      MAR = 63
      MCO = 64
      MDA = 65
      MDG = 66
      MDV = 67
      MEX = 68
      MHL = 69
      ATA = 70
      MID = 71
      MKD = 72
      MLI = 73
      MLT = 74
      MMR = 75
      MNE = 76
      MNG = 77
      MNP = 78
      MOZ = 79
      MRT = 80
      ATF = 81
      MSR = 82
      MUS = 84
      MWI = 85
      MYS = 86
      NAM = 88
      NAV = 89
      NCL = 90
      NER = 91
      ATG = 92
      NFK = 93
      NGA = 94
      NIC = 95
      NIU = 96
      NLD = 97
      NN = 98
      NOR = 99
      NPL = 100
      NRU = 101
      NZL = 102
      AUS = 103
      ''' <summary>
      ''' OD is 104, the same number as Currency.MKD. Converting Country.OD through Integer
      ''' therefore lands on a currency, in the same way as the three shared names in the summary.
      ''' </summary>
      OD = 104
      OMN = 105
      PAK = 106
      PAL = 107
      PAN = 108
      PAR = 109
      PCN = 110
      PER = 111
      PHL = 112
      PLW = 113
      ABW = 114
      AUT = 115
      PNG = 116
      POL = 117
      PRI = 118
      PRK = 119
      PRT = 120
      PRY = 121
      PYF = 123
      QAT = 124
      AZE = 126
      RN = 127
      ROU = 128
      RUS = 129
      RWA = 130
      SAU = 131
      SDN = 132
      SEN = 133
      SGP = 134
      SGS = 135
      SHN = 136
      SJM = 138
      SLB = 139
      SLE = 140
      SLV = 141
      SMR = 142
      SOM = 143
      SPM = 144
      SPR = 145
      SRB = 146
      STP = 147
      BAK = 148
      SUR = 149
      SVA = 150
      SVK = 151
      SVN = 152
      SWE = 153
      SWZ = 154
      SYC = 155
      SYR = 156
      TB = 157
      TCA = 158
      BDI = 159
      TCD = 160
      TGO = 161
      THA = 162
      TJK = 163
      TKL = 164
      TKM = 165
      TON = 167
      TTO = 168
      TUN = 169
      BEL = 170
      TUR = 171
      TUV = 172
      TWN = 173
      TZA = 174
      UC = 175
      UGA = 176
      UKR = 177
      URY = 179
      BEN = 180
      UZB = 181
      VAT = 182
      VCT = 183
      VEN = 184
      VGB = 185
      VIR = 186
      VNM = 187
      VUT = 188
      WAK = 189
      WLF = 190
      BFA = 191
      WSM = 192
      YEM = 193
      ZAF = 195
      ZMB = 196
      ZWE = 197
      ''' <summary>
      ''' OTH is 198, in the middle of the value range and not at its end. A test such as value less
      ''' than OTH leaves out every member from BGD (199) to UM (286), so OTH cannot serve as an
      ''' upper bound.
      ''' </summary>
      OTH = 198
      BGD = 199
      BGR = 200
      ACI = 201
      BHR = 202
      BHS = 203
      BIH = 204
      BLR = 205
      BLZ = 206
      BMU = 207
      BOL = 208
      BRA = 209
      BRB = 210
      AFG = 212
      BRN = 213
      BTN = 214
      BUR = 215
      BVT = 216
      BWA = 217
      CAF = 218
      CAN = 219
      CCK = 220
      CHE = 221
      CHL = 222
      AGO = 223
      CHN = 224
      CIV = 225
      CLP = 226
      CMR = 227
      COD = 228
      COG = 229
      COK = 230
      COL = 231
      COM = 232
      AIA = 234
      CPV = 235
      CRI = 236
      CSI = 237
      CUB = 238
      CXR = 239
      CYM = 240
      CYP = 241
      CZE = 242
      DBA = 243
      DEU = 244
      DJI = 246
      DMA = 247
      DNK = 248
      DOM = 249
      DZA = 250
      ECU = 251
      EGY = 252
      ERI = 253
      ESH = 254
      ESP = 255
      ALB = 256
      EST = 257
      ETH = 258
      ETM = 259
      FIN = 260
      FJI = 261
      FLK = 262
      FRA = 263
      FRO = 264
      FSM = 265
      GAB = 266
      ''' <summary>
      ''' The brackets escape the VB keyword And and are not part of the name. ToString gives "AND"
      ''' and Enum.Parse expects "AND". The same holds for the other bracketed members below.
      ''' </summary>
      [AND] = 267
      GEO = 268
      GGY = 269
      GHA = 270
      GIB = 271
      GIN = 272
      ''' <summary>
      ''' GMB is 274 after GIN at 272, so 273 has no member. The three-letter block ends with GNQ
      ''' (276).
      ''' </summary>
      GMB = 274
      GNB = 275
      GNQ = 276
      ''' <summary>
      ''' The last ten members, AX to UM, are two-letter codes with consecutive values 277 to 286.
      ''' They follow GNQ (276), so a test for value above 276 selects exactly these ten named
      ''' members, plus any higher undefined id.
      ''' </summary>
      AX = 277
      BQ = 278
      GF = 279
      GP = 280
      MQ = 281
      YT = 282
      PS = 283
      RE = 284
      SJ = 285
      UM = 286
    End Enum

    ''' <summary>
    ''' Values are ids, with USD as 1 and GBP as 2, so they cannot stand in for standard numeric
    ''' currency codes. CLP, MKD and BTN share names with Country members but not numbers.
    ''' </summary>
    Public Enum Currency
      ''' <summary>
      ''' Values run from 1 to 158 with no gaps and one member for each number. Enum.IsDefined is
      ''' therefore true for every Integer in that range and false outside it, 0 included.
      ''' </summary>
      USD = 1
      GBP = 2
      EUR = 3
      AUD = 4
      EGP = 5
      DKK = 6
      CNY = 7
      KYD = 8
      CAD = 9
      BRL = 10
      BHD = 11
      ARS = 12
      DZD = 13
      AFN = 14
      ''' <summary>
      ''' The brackets escape the keyword Try; the member's name is TRY.
      ''' </summary>
      [TRY] = 15
      TND = 16
      THB = 17
      TWD = 18
      CHF = 19
      SEK = 20
      KRW = 21
      ZAR = 22
      SGD = 23
      SAR = 24
      RUB = 25
      QAR = 26
      NOK = 27
      NZD = 28
      MAD = 29
      MXN = 30
      LBP = 31
      JPY = 32
      ILS = 33
      IQD = 34
      INR = 35
      ISK = 36
      HUF = 37
      HKD = 38
      AED = 39
      ''' <summary>
      ''' VEF (40) and VES (154) are both members with different values, so a record holding one
      ''' never equals the other in a comparison.
      ''' </summary>
      VEF = 40
      ''' <summary>
      ''' ALL needs no brackets, because it is not a VB keyword, unlike TRY. ToString gives "ALL".
      ''' </summary>
      ALL = 41
      AOA = 42
      AMD = 43
      AWG = 44
      AZN = 45
      BSD = 46
      BDT = 47
      BBD = 48
      BYN = 49
      BZD = 50
      BMD = 51
      ''' <summary>
      ''' BTN is 52 here and 214 in Country. Neither number names the same code in the other enum:
      ''' Country 52 is LBR.
      ''' </summary>
      BTN = 52
      BOB = 53
      BAM = 54
      BWP = 55
      BND = 56
      BGN = 57
      BIF = 58
      KHR = 59
      CVE = 60
      XOF = 61
      XAF = 62
      XPF = 63
      ''' <summary>
      ''' CLP is 64 here. Country.MCO is also 64, so a Currency.CLP cast to Country becomes MCO.
      ''' </summary>
      CLP = 64
      COP = 65
      KMF = 66
      CRC = 67
      HRK = 68
      CUP = 69
      CZK = 70
      CDF = 71
      DJF = 72
      DOP = 73
      XCD = 74
      SVC = 75
      ERN = 76
      ETB = 77
      FKP = 78
      FJD = 79
      GMD = 80
      GEL = 81
      GHS = 82
      GIP = 83
      GTQ = 84
      GNF = 85
      GYD = 86
      HTG = 87
      HNL = 88
      IDR = 89
      XDR = 90
      IRR = 91
      JMD = 92
      JOD = 93
      KZT = 94
      KES = 95
      KPW = 96
      KWD = 97
      KGS = 98
      LAK = 99
      LSL = 100
      LRD = 101
      LYD = 102
      MOP = 103
      MKD = 104
      MGA = 105
      MWK = 106
      MYR = 107
      MVR = 108
      MRU = 109
      ''' <summary>
      ''' MRU (109) is the only code for that currency here, so a value from another source must be
      ''' mapped onto it by name, because the numbers are ids.
      ''' </summary>
      MUR = 110
      MDL = 111
      MNT = 112
      MZN = 113
      MMK = 114
      NAD = 115
      NPR = 116
      ANG = 117
      NIO = 118
      NGN = 119
      OMR = 120
      PKR = 121
      PAB = 122
      PGK = 123
      PYG = 124
      PEN = 125
      PHP = 126
      PLN = 127
      RON = 128
      RWF = 129
      WST = 130
      STN = 131
      RSD = 132
      SCR = 133
      SLL = 134
      SBD = 135
      SOS = 136
      SSP = 137
      LKR = 138
      SHP = 139
      SDG = 140
      SRD = 141
      SZL = 142
      SYP = 143
      TJS = 144
      TZS = 145
      TOP = 146
      TTD = 147
      TMT = 148
      UGX = 149
      UAH = 150
      UYU = 151
      UZS = 152
      VUV = 153
      VES = 154
      VND = 155
      YER = 156
      ZMW = 157
      ZWL = 158
    End Enum

    ''' <summary>
    ''' One member, TELRAREL, at 6. Every other number, 0 included, is undefined. The same TELRAREL
    ''' text begins every DBDatabase name.
    ''' </summary>
    Public Enum DBAppInstance
      TELRAREL = 6
    End Enum

    ''' <summary>
    ''' These keys are a separate id space from DBProcData. TaxReturn_Health is 9208 while
    ''' usp_GetTaxReturn_Health is 16827, so a key cannot be derived from a procedure id or the
    ''' reverse. Members are listed in ascending value, and the blank lines only group them.
    ''' </summary>
    Public Enum DBChangeLogKey

      ''' <summary>
      ''' The first block runs 9043 to 9082 with gaps: 9045, 9048 to 9050, 9052, 9053 and 9057 to
      ''' 9079 have no member. A key cannot be found by counting from TaxCapitalGain.
      ''' </summary>
      TaxCapitalGain = 9043
      TaxCapitalGainProperty = 9044
      TaxDependent = 9046
      TaxDependentExpense = 9047
      TaxHousehold = 9051
      TaxProperty = 9054
      TaxPropertyExpense = 9055
      TaxTrip = 9056
      TaxExpense = 9080
      TaxGift = 9081
      TaxPayment = 9082

      ''' <summary>
      ''' TaxEmployment (9123) and TaxEmployer (9310) are separate keys far apart, even though their
      ''' names differ by only a few letters.
      ''' </summary>
      TaxEmployment = 9123

      Address = 9126

      ''' <summary>
      ''' TaxReturn_Complete and TaxReturn_Confirm are adjacent, 9134 and 9135. The procedures with
      ''' matching names in DBProcData, usp_ProcessTaxReturn_Complete (16734) and
      ''' usp_ProcessTaxReturn_Confirm (16735), are also adjacent, but in the other number range.
      ''' </summary>
      TaxReturn_Complete = 9134
      TaxReturn_Confirm = 9135

      ''' <summary>
      ''' TaxReturnFile has no underscore, unlike the TaxReturn_ keys around it, so
      ''' Enum.Parse("TaxReturn_File") fails. FileType.TaxReturnFile (1) shares this name but not
      ''' its number.
      ''' </summary>
      TaxReturnFile = 9147
      TaxReturn_Cancel = 9180
      TaxReturn_Health = 9208
      ''' <summary>
      ''' The TaxReturn_ keys from 9208 to 9266 hold most section keys in one run. It has gaps, such
      ''' as 9209, 9212, 9216 and 9218 to 9221, so the next section is not always the current key
      ''' plus 1.
      ''' </summary>
      TaxReturn_MaritalStatus = 9210
      TaxReturn_Nationality = 9211
      TaxReturn_BankAccount = 9213
      TaxReturn_Dependent = 9214
      TaxReturn_NonUSEmployment = 9215
      TaxReturn_USRetirement = 9217
      TaxReturn_NonUSDividend = 9222
      TaxReturn_NonUSInterest = 9223
      TaxReturn_USDividend = 9225
      TaxReturn_USInterest = 9226
      TaxReturn_CapitalGainProperty = 9227
      TaxReturn_NonUSCapitalGainNonProperty = 9228
      TaxReturn_USCapitalGainNonProperty = 9229
      TaxReturn_USPartnership = 9230
      TaxReturn_USStudentLoan = 9232
      TaxReturn_BFR = 9233
      TaxReturn_Household = 9234
      TaxReturn_IRAAccount = 9235
      TaxReturn_USTravel = 9236
      TaxReturn_DependentExpense = 9237
      TaxReturn_NonUSCompany = 9238
      TaxReturn_NonUSPartnership = 9239
      TaxReturn_NonUSTrust = 9240
      TaxReturn_ISA = 9241
      TaxReturn_LifeInsurance = 9242
      TaxReturn_CorrespondenceAddress = 9245
      TaxReturn_NonUSEmployerPension = 9247
      TaxReturn_NonUSFund = 9248
      TaxReturn_NonUSPrivatePension = 9249
      TaxReturn_OtherInfo = 9250
      TaxReturn_ResidentialAddress = 9251
      TaxReturn_SIPP = 9252
      TaxReturn_NonUSSelfEmployment = 9255
      TaxReturn_DateLeftUS = 9257
      TaxReturn_FEIE = 9258
      TaxReturn_USProperty = 9259
      TaxReturn_USSelfEmployment = 9260
      TaxReturn_Gift = 9262
      TaxReturn_LastTaxFileYear = 9263
      TaxReturn_NonUSTaxPaid = 9264
      TaxReturn_Expenses = 9265
      TaxReturn_USTaxPaid = 9266
      ''' <summary>
      ''' TaxReturn_PropertyExpense (9288) and TaxReturn_PropertyIncome (9289) lie well above the
      ''' run that ends at 9266.
      ''' </summary>
      TaxReturn_PropertyExpense = 9288
      TaxReturn_PropertyIncome = 9289

      TaxEmployer = 9310

      ''' <summary>
      ''' _NonUS comes before _US here, 9323 then 9324. TaxDividend_NonUS and TaxDividend_US later
      ''' keep that order, while TaxInterest_NonUS (10859) and TaxInterest_US (10861) have a gap
      ''' between them, so no fixed step links the two sides.
      ''' </summary>
      TaxSelfEmploymentExpense_NonUS = 9323
      TaxSelfEmploymentExpense_US = 9324

      TaxReturn_Client = 9327

      ''' <summary>
      ''' TaxReturn_FATCAAsset and TaxReturn_FBARAsset are 9402 and 9403. TaxFBAR (10984) is a
      ''' separate key with a different name and number.
      ''' </summary>
      TaxReturn_FATCAAsset = 9402
      TaxReturn_FBARAsset = 9403

      TaxReturn_VirtualCurrency = 9439

      TaxReturn_IRSStimulusPayment = 9776

      ''' <summary>
      ''' ClientPrice (10633) is the only key between 9776 and 10774, and with Address (9126) one of
      ''' the two keys whose name begins with neither Tax nor TaxReturn_.
      ''' </summary>
      ClientPrice = 10633

      ''' <summary>
      ''' The block from 10774 to 10922 holds the newer base keys and their TaxReturn_ sections
      ''' mixed together. For example TaxReturn_AdvanceChildTaxCredit (10791) sits among TaxCompany
      ''' (10782) and TaxIRAContribution (10788).
      ''' </summary>
      TaxAdvanceChildTaxCredit = 10774
      TaxAlimony = 10776
      TaxCharityContribution = 10779
      TaxCompany = 10782
      TaxIRAContribution = 10788
      TaxReturn_AdvanceChildTaxCredit = 10791
      TaxReturn_EducationExpense = 10792
      TaxReturn_HSAContribution = 10793
      TaxReturn_HSADistribution = 10794
      TaxReturn_NonUSUnemploymentBenefit = 10795
      TaxReturn_PFIC = 10796
      TaxReturn_StateFiling = 10797
      TaxReturn_USGovtPayment = 10798
      TaxReturn_USUnemploymentBenefit = 10799
      TaxSelfEmployment = 10800
      TaxSelfEmploymentExpense = 10804
      TaxSelfEmploymentVehicle = 10805
      TaxStateFiling = 10808
      TaxUnemploymentBenefit = 10811
      ''' <summary>
      ''' Each _NonUS key is the lower of its pair: TaxDividend_NonUS 10850 against _US 10851,
      ''' TaxInterest_NonUS 10859 against 10861, and TaxEmploymentStockOption_NonUS 10865 against
      ''' 10866.
      ''' </summary>
      TaxDividend_NonUS = 10850
      TaxDividend_US = 10851
      TaxInterest_NonUS = 10859
      TaxInterest_US = 10861
      TaxEmploymentStockOption_NonUS = 10865
      TaxEmploymentStockOption_US = 10866
      TaxReturn_USEmploymentIncome = 10868
      ''' <summary>
      ''' The base keys TaxDividend (10877), TaxEmploymentStockOption (10878) and TaxInterest
      ''' (10879) are higher than their _NonUS and _US variants, so a base key is not the lowest of
      ''' its group.
      ''' </summary>
      TaxDividend = 10877
      TaxEmploymentStockOption = 10878
      TaxInterest = 10879
      ''' <summary>
      ''' TaxAlimony_Paid and TaxAlimony_Received are 10895 and 10896. The base key TaxAlimony is
      ''' 10776, and the matching section keys TaxReturn_AlimonyPaid and TaxReturn_AlimonyReceived
      ''' are 10902 and 10903.
      ''' </summary>
      TaxAlimony_Paid = 10895
      TaxAlimony_Received = 10896
      TaxSelfEmployment_NonUS = 10901
      TaxReturn_AlimonyPaid = 10902
      TaxReturn_AlimonyReceived = 10903
      TaxSelfEmployment_US = 10907
      TaxReturn_FEIEExpense = 10910
      ''' <summary>
      ''' TaxPayment_IRS, TaxPayment_NonUS and TaxPayment_USState are 10917, 10918 and 10919.
      ''' TaxAuthorityType holds the same three kinds in another order, IRS 1, USState 2 and NonUS
      ''' 3, so no fixed offset maps one onto the other.
      ''' </summary>
      TaxPayment_IRS = 10917
      TaxPayment_NonUS = 10918
      TaxPayment_USState = 10919
      TaxGift_FromCorp = 10920
      TaxGift_FromPerson = 10921
      TaxGift_ToPerson = 10922

      TaxFBAR = 10984
      TaxPFIC = 10992
      TaxPFICSale = 10995
      ''' <summary>
      ''' TaxReturn_Main and TaxReturn_Filing are 11000 and 11001, while TaxReturn_Start is 11166,
      ''' higher than the three consent keys 11159 to 11161 that come before it here.
      ''' </summary>
      TaxReturn_Main = 11000
      TaxReturn_Filing = 11001
      TaxReturn_IRSConsent1 = 11159
      TaxReturn_IRSConsent2 = 11160
      TaxReturn_TermsConsent = 11161
      TaxReturn_Start = 11166

      TaxPropertyImprovement = 11633
      TaxCapitalGainPropertyImprovement = 11640

      TaxCapitalGainPropertyRentalPeriod = 11645

      TaxDependentProvider = 11741
      TaxReturn_StateFilingIdentity = 11761

      TaxHomeHistory = 12919
      TaxReturn_IPPIN = 12923
      ''' <summary>
      ''' TaxReturn_QualifiedHealthPlan (13883) is the highest key. FileSubType.QualifiedHealthPlan
      ''' is 38 and is a separate id.
      ''' </summary>
      TaxReturn_QualifiedHealthPlan = 13883

    End Enum

    ''' <summary>
    ''' Each name is TELRAREL, then a server part, then a database part. Values 166 to 180 skip 168
    ''' to 170 and 175 to 177. No DBScheduleJob name ends with EXPATDEV, EXPATRESTORE,
    ''' EXPATTESTRESTORE or a LIVEBACKUP part.
    ''' </summary>
    Public Enum DBDatabase
      TELRAREL_SERVER4SQL2019_EXPATDEV = 166
      TELRAREL_SERVER4SQL2019_EXPATTEST = 167
      TELRAREL_SERVER4SQL2019_EXPATQA = 171
      TELRAREL_zalvonix_TELRAREL = 172
      TELRAREL_zalvonix_EXPATRESTORE = 173
      TELRAREL_SERVER4LIVEBACKUP1529_EXPATLIVEBACKUP = 174
      TELRAREL_zalvonixtest_EXPATTEST = 178
      TELRAREL_zalvonixtest_EXPATTESTRESTORE = 179
      TELRAREL_SERVER4LIVEBACKUP1529_EXPATTESTLIVEBACKUP = 180
    End Enum

    ''' <summary>
    ''' Seven ids from 124 to 157. 126 and 129 have no member, and DataAdmin (146) and Reporting
    ''' (157) lie well above the rest.
    ''' </summary>
    Public Enum DBMenuSection
      TelrarelUsers = 124
      Tools = 125
      Help = 127
      Main = 128
      WebMainMenu = 130
      DataAdmin = 146
      Reporting = 157
    End Enum

    ''' <summary>
    ''' Ids from 18 to 58 with no member at 20, 22 to 26, 28, 29, 32, 34, 35, 38 and 44. Several
    ''' names also appear in DBScheduleJobDef with other numbers: FileChecker is 43 here and 88
    ''' there, and SQLTimeoutAlert is 57 here and 703 there.
    ''' </summary>
    Public Enum DBOperationSubType
      BACPACBackup = 18
      BACPACRestore = 19
      SynchroniseAllData = 21
      Custom = 27
      BackupDatabase = 30
      DataDeploySchedule = 31
      ManageBackups = 33
      ExecuteGenericProcedure = 36
      BCPCopy = 37
      FileImport = 39
      AccessImport = 40
      ExcelImport = 41
      ErrorLogSummary = 42
      FileChecker = 43
      SecurityRefresh = 45
      BackupToBlob = 46
      BlobToBackup = 47
      BAKRestore = 48
      ManageBlobBackups = 49
      SchemaDeployPreview = 50
      DataDeployPreview = 51
      FileRef_DeleteOrphans = 52
      WebsiteActionNotification = 53
      ''' <summary>
      ''' ExecProc is 54. The DBScheduleJobDef names that begin with ExecProc, such as
      ''' ExecProcOvernight (614), are separate ids and do not equal this value.
      ''' </summary>
      ExecProc = 54
      AzureLevelRestore = 55
      AzureLevelElevate = 56
      SQLTimeoutAlert = 57
      CopyAzureDatabase = 58
    End Enum

    ''' <summary>
    ''' Custom is 2 here but 27 in DBOperationSubType.
    ''' </summary>
    Public Enum DBOperationType
      StoredProc = 1
      Custom = 2
      Deployment = 3
      ''' <summary>
      ''' Value 4 has no member, so Application follows Deployment (3) with a gap.
      ''' </summary>
      Application = 5
    End Enum

    ''' <summary>
    ''' FullAccess is 1, ReadOnly 2 and AccessDenied 3. A test such as value at most ReadOnly lets
    ''' both full and read access through and shuts out AccessDenied and ids above 3, but it also
    ''' lets 0 through.
    ''' </summary>
    Public Enum DBPermissionType
      FullAccess = 1
      ''' <summary>
      ''' The brackets escape the keyword ReadOnly.
      ''' </summary>
      [ReadOnly] = 2
      AccessDenied = 3
    End Enum

    ''' <summary>
    ''' Each member is named after a stored procedure, and its value is that procedure's id. Members
    ''' are listed in ascending value. A name is usp_, then an optional area such as System or
    ''' Permissions, then Get, Save, Process or Delete. Those four verbs match the member names of
    ''' ProcType.
    ''' </summary>
    Public Enum DBProcData
      ''' <summary>
      ''' Values skip numbers: 16470 and 16480, for example, have no member. Casting an arbitrary
      ''' procedure id to this type can give an undefined value. The opening run up to 16491 is
      ''' usp_System_Get, and after it the areas interleave by value.
      ''' </summary>
      usp_System_GetConfig = 16469
      usp_System_GetCurrentVersion = 16471
      usp_System_GetDayOfWeek = 16472
      usp_System_GetDBSchedule = 16473
      usp_System_GetDBScheduleJob = 16474
      usp_System_GetDBScheduleJob_TaskList = 16475
      usp_System_GetDBScheduleJobTable = 16476
      usp_System_GetDBScheduler = 16477
      usp_System_GetDBScheduler_List = 16478
      usp_System_GetErrorLog = 16479
      usp_System_GetErrorType = 16481
      usp_System_GetEventLog = 16482
      usp_System_GetEventLog_List = 16483
      usp_System_GetEventStatus = 16484
      usp_System_GetHourOfDay = 16485
      usp_System_GetRemoteServer = 16486
      usp_System_GetRemoteServerType = 16487
      usp_System_GetServerEdition = 16488
      usp_System_GetSysDate = 16489
      usp_System_GetSysDateTime = 16490
      usp_System_GetTrafficLight = 16491
      usp_Permissions_GetDBMenuSection = 16492
      usp_Permissions_GetDBSecurityGroup = 16493
      usp_Permissions_GetDBUser = 16494
      usp_Permissions_GetDBUserPermission = 16496
      usp_Permissions_GetDBUserRole = 16497
      usp_Permissions_GetDBUserRoleSecurity = 16498
      usp_Permissions_GetPermissions = 16499
      usp_Permissions_GetPermissionType = 16500
      usp_Permissions_SaveDBUser = 16503
      usp_Permissions_SaveDBUserRole = 16504
      usp_Permissions_SaveDBUserRoleSecurity = 16505
      usp_System_SaveConfig = 16507
      usp_System_SaveCurrentVersion = 16508
      usp_System_SaveErrorLog = 16509
      usp_System_SaveEventLog = 16510
      usp_System_SaveEventLog_Notes = 16511
      usp_System_SaveRemoteServer = 16512
      ''' <summary>
      ''' Admin is a third area. It is used by the three Process procedures here and by
      ''' usp_Admin_ProcessDropAllFunctions (17298).
      ''' </summary>
      usp_Admin_ProcessDatabaseBackup = 16514
      usp_Admin_ProcessRefreshIndexes = 16515
      usp_Admin_ProcessRefreshViews = 16516
      usp_Permissions_ProcessConfig_ClearSecurityRefresh = 16519
      usp_Permissions_ProcessRevokeAndGrant = 16527
      usp_Permissions_ProcessSQLRoleMember_AddAll = 16529
      usp_Permissions_ProcessSQLRoleMember_DropAll = 16530
      usp_System_ProcessConfig_ReSetIsDeploymentInProgress = 16533
      usp_System_ProcessConfig_SetIsDeploymentInProgress = 16534
      usp_System_ProcessDBSchedule_Cancel = 16535
      usp_System_ProcessDBSchedule_Immediate = 16536
      usp_System_ProcessDBScheduleJob_Reset = 16537
      usp_System_ProcessErrorLog_Retry = 16538
      usp_System_ProcessEventLog_AutoComplete = 16539
      usp_System_ProcessEventLog_Complete = 16540
      usp_Permissions_DeleteDBUser = 16541
      usp_Permissions_DeleteDBUserRole = 16542
      usp_System_DeleteRemoteServer = 16543
      ''' <summary>
      ''' From here many names have no area part, so the verb follows usp_ directly. A name split at
      ''' underscores has its verb in the second part here, and in the third part for System,
      ''' Permissions and Admin names.
      ''' </summary>
      usp_GetBankAccountType = 16545
      usp_GetISAType = 16546
      usp_GetLifeInsuranceType = 16547
      usp_GetMaritalStatus = 16548
      usp_GetNationalityType = 16549
      usp_GetPensionType = 16550
      usp_GetSex = 16551
      usp_GetSpouseDeduction = 16552
      usp_GetTaxFileBy = 16554
      usp_GetTaxReturn = 16556
      usp_GetTaxReturn_List = 16557
      usp_GetYNAnswer = 16558
      usp_GetLastTaxFileYearType = 16570
      usp_GetTaxCapitalGain = 16590
      usp_GetTaxCapitalGainProperty = 16591
      usp_GetTaxDependent = 16593
      usp_GetTaxDependentExpense = 16594
      usp_GetTaxHousehold = 16598
      usp_GetTaxProperty = 16601
      usp_GetTaxPropertyExpense = 16602
      usp_GetTaxTrip = 16603
      usp_SaveTaxCapitalGainProperty = 16604
      usp_DeleteTaxCapitalGainProperty = 16605
      usp_DeleteTaxReturn = 16607
      usp_SaveTaxCapitalGain = 16610
      usp_SaveTaxDependent = 16612
      usp_SaveTaxDependentExpense = 16613
      usp_SaveTaxHousehold = 16617
      usp_SaveTaxPropertyExpense = 16620
      usp_SaveTaxTrip = 16621
      usp_DeleteTaxCapitalGain = 16624
      usp_DeleteTaxDependent = 16626
      usp_DeleteTaxDependentExpense = 16627
      usp_DeleteTaxHousehold = 16631
      usp_DeleteTaxProperty = 16634
      usp_DeleteTaxPropertyExpense = 16635
      usp_DeleteTaxTrip = 16636
      usp_GetCurrency = 16637
      usp_SaveTaxProperty = 16638
      usp_GetExpenseType = 16642
      usp_DeleteTaxExpense = 16660
      usp_DeleteTaxGift = 16661
      usp_DeleteTaxPayment = 16662
      usp_GetTaxExpense = 16665
      usp_GetTaxGift = 16666
      usp_GetTaxPayment = 16667
      usp_SaveTaxExpense = 16668
      usp_GetCountry = 16683
      usp_GetProviderType = 16684
      usp_GetTaxPeriod = 16688
      usp_GetTaxRelationship = 16689
      usp_GetTaxDependent_SimpleList = 16690
      usp_GetTaxProperty_SimpleList = 16691
      usp_GetUSState = 16699
      usp_Permissions_SaveDBUser_Options = 16700
      usp_GetCalendarYear = 16712
      usp_GetMonthOfYear = 16713
      usp_DeleteTaxEmployment = 16715
      usp_GetTaxEmployment = 16718
      usp_SaveTaxEmployment = 16721
      usp_GetAddress = 16724
      ''' <summary>
      ''' Delete appears only in the suffix here. The verb right after usp_ is Process, so by the
      ''' naming rule this name matches PROCESS, not DELETE.
      ''' </summary>
      usp_ProcessAddress_DeleteOrphans = 16726
      usp_SaveAddress = 16727
      usp_GetTaxReturn_QuestionSet = 16731
      usp_GetTaxReturnStatus = 16733
      usp_ProcessTaxReturn_Complete = 16734
      usp_ProcessTaxReturn_Confirm = 16735
      usp_ProcessTaxReturn_CalcTotals = 16736
      usp_GetExchangeRate = 16739
      usp_GetFilingStatus = 16740
      usp_GetForeignTaxStatus = 16741
      usp_GetResidenceStatus = 16742
      usp_DeleteTaxReturnFile = 16746
      usp_GetTaxReturnFile = 16747
      usp_SaveTaxReturnFile = 16749
      usp_GetTaxReturn_Simple = 16750
      usp_GetFileSubType = 16751
      usp_DeleteExchangeRate = 16757
      usp_SaveExchangeRate = 16760
      usp_DeleteTaxThreshold = 16761
      usp_GetTaxThreshold = 16762
      usp_SaveTaxThreshold = 16763
      usp_ProcessTaxReturn_UpdateName = 16766
      usp_GetChangeLog = 16768
      usp_GetChangeLog_List = 16769
      usp_GetChangeLogType = 16770
      usp_GetDBUser_SimpleList = 16771
      usp_GetDBChangeLogKey = 16772
      usp_SaveChangeLog = 16773
      usp_GetTaxCapitalGain_List = 16774
      usp_GetTaxPropertyExpense_List = 16776
      usp_GetTaxTrip_List = 16779
      usp_GetTaxEmployment_List = 16780
      usp_GetTaxSelfEmploymentExpense_USList = 16784
      usp_GetTaxSelfEmploymentExpense_NonUSList = 16785
      usp_GetTaxReturn_Search = 16788
      usp_ProcessTaxReturn_Cancel = 16794
      usp_GetTaxExpense_FEIEList = 16796
      usp_GetTaxExpense_NonUSList = 16797
      usp_GetTaxExpense_USList = 16798
      usp_GetExpenseCategory = 16799
      usp_Permissions_GetPermissions_Web = 16803
      usp_GetReviewStatus = 16808
      usp_GetTaxReturn_Health = 16827
      usp_GetTaxReturn_MaritalStatus = 16829
      usp_GetTaxReturn_Nationality = 16830
      usp_SaveTaxReturn_Health = 16833
      usp_SaveTaxReturn_MaritalStatus = 16835
      usp_SaveTaxReturn_Nationality = 16836
      usp_SaveTaxReturn_Dependent = 16838
      usp_GetTaxReturn_Dependent = 16839
      usp_SaveTaxReturn_BankAccount = 16840
      usp_GetTaxReturn_BankAccount = 16841
      usp_GetTaxReturn_NonUSEmployment = 16842
      usp_GetTaxReturn_USRetirement = 16844
      usp_GetTemplate = 16845
      usp_GetTemplateFragment = 16846
      usp_GetTemplateSection = 16847
      usp_SaveTaxReturn_NonUSEmployment = 16848
      usp_SaveTaxReturn_USRetirement = 16850
      usp_GetTaxReturn_NonUSDividend = 16852
      usp_GetTaxReturn_NonUSInterest = 16853
      usp_GetTaxReturn_USDividend = 16855
      usp_GetTaxReturn_USInterest = 16856
      usp_SaveTaxReturn_NonUSDividend = 16857
      usp_SaveTaxReturn_NonUSInterest = 16858
      usp_SaveTaxReturn_USDividend = 16860
      usp_SaveTaxReturn_USInterest = 16861
      usp_GetTaxReturn_CapitalGainProperty = 16862
      usp_GetTaxReturn_NonUSCapitalGainNonProperty = 16863
      usp_GetTaxReturn_USCapitalGainNonProperty = 16864
      usp_GetTaxReturn_USPartnership = 16865
      usp_SaveTaxReturn_CapitalGainProperty = 16866
      usp_SaveTaxReturn_NonUSCapitalGainNonProperty = 16867
      usp_SaveTaxReturn_USCapitalGainNonProperty = 16868
      usp_SaveTaxReturn_USPartnership = 16869
      usp_GetTaxReturn_USStudentLoan = 16871
      usp_SaveTaxReturn_USStudentLoan = 16872
      usp_GetTaxReturn_BFR = 16873
      usp_GetTaxReturn_Household = 16874
      usp_GetTaxReturn_IRAAccount = 16875
      usp_GetTaxReturn_USTravel = 16876
      usp_SaveTaxReturn_BFR = 16877
      usp_SaveTaxReturn_Household = 16878
      usp_SaveTaxReturn_IRAAccount = 16879
      usp_SaveTaxReturn_USTravel = 16880
      usp_GetTaxReturn_DependentExpense = 16881
      usp_GetTaxReturn_NonUSCompany = 16882
      usp_GetTaxReturn_NonUSPartnership = 16883
      usp_GetTaxReturn_NonUSTrust = 16884
      usp_SaveTaxReturn_DependentExpense = 16885
      usp_SaveTaxReturn_NonUSCompany = 16886
      usp_SaveTaxReturn_NonUSPartnership = 16887
      usp_SaveTaxReturn_NonUSTrust = 16888
      usp_GetTaxReturn_ISA = 16889
      usp_GetTaxReturn_LifeInsurance = 16890
      usp_SaveTaxReturn_ISA = 16891
      usp_SaveTaxReturn_LifeInsurance = 16892
      usp_GetTaxReturn_CorrespondenceAddress = 16895
      usp_GetTaxReturn_NonUSEmployerPension = 16897
      usp_GetTaxReturn_NonUSFund = 16898
      usp_GetTaxReturn_NonUSPrivatePension = 16899
      usp_GetTaxReturn_OtherInfo = 16900
      usp_GetTaxReturn_ResidentialAddress = 16901
      usp_GetTaxReturn_SIPP = 16902
      usp_SaveTaxReturn_CorrespondenceAddress = 16905
      usp_SaveTaxReturn_NonUSEmployerPension = 16907
      usp_SaveTaxReturn_NonUSFund = 16908
      usp_SaveTaxReturn_NonUSPrivatePension = 16909
      usp_SaveTaxReturn_OtherInfo = 16910
      usp_SaveTaxReturn_ResidentialAddress = 16911
      usp_SaveTaxReturn_SIPP = 16912
      usp_GetTaxDependent_CodeGen = 16913
      usp_GetTopData_TaxReturn = 16914
      usp_GetTaxReturn_NonUSSelfEmployment = 16915
      usp_GetTaxInterest_CodeGen = 16916
      usp_GetTaxReturn_DateLeftUS = 16917
      usp_GetTaxReturn_FEIE = 16918
      usp_GetTaxReturn_USProperty = 16919
      usp_GetTaxReturn_USSelfEmployment = 16920
      usp_SaveTaxReturn_DateLeftUS = 16921
      usp_SaveTaxReturn_FEIE = 16922
      usp_SaveTaxReturn_NonUSSelfEmployment = 16923
      usp_SaveTaxReturn_USSelfEmployment = 16924
      usp_GetTaxDividend_CodeGen = 16925
      usp_GetTaxReturn_Gift = 16926
      usp_GetTaxReturn_LastTaxFileYear = 16927
      usp_GetTaxReturn_NonUSTaxPaid = 16928
      usp_SaveTaxReturn_Gift = 16929
      usp_SaveTaxReturn_LastTaxFileYear = 16930
      usp_SaveTaxReturn_USProperty = 16931
      usp_GetTaxReturn_Expenses = 16932
      usp_GetTaxReturn_USTaxPaid = 16933
      usp_SaveTaxReturn_Expenses = 16934
      usp_SaveTaxReturn_NonUSTaxPaid = 16935
      usp_SaveTaxReturn_USTaxPaid = 16936
      usp_GetTaxCapitalGain_CodeGen = 16941
      usp_GetTaxPropertyExpense_CodeGen = 16942
      usp_GetTaxTrip_CodeGen = 16943
      ''' <summary>
      ''' ReadyToSendToCCH here is part of a procedure name whose value is a procedure id. The
      ''' status members with that name, CCHClientExportStatus (2) and CCHExportStatus (9), are
      ''' unrelated numbers.
      ''' </summary>
      usp_ProcessTaxReturn_ReadyToSendToCCH = 16960
      usp_GetTaxReturn_PropertyExpense = 16963
      usp_GetTaxReturn_PropertyIncome = 16964
      usp_SaveTaxReturn_PropertyIncome = 16966
      usp_GetTaxType = 16973
      usp_GetVisaType = 16974
      usp_DeleteTaxEmployer = 16987
      usp_GetTaxEmployer = 16988
      usp_SaveTaxEmployer = 16989
      usp_GetTaxEmployment_SimpleList = 16995
      usp_GetTaxCapitalGainProperty_SimpleList = 16996
      usp_GetTaxCapitalGain_SimpleList = 16998
      usp_GetTaxDependentExpense_SimpleList = 16999
      usp_GetTaxReturn_USSelfEmploymentExpense = 17000
      usp_GetTaxReturn_NonUSSelfEmploymentExpense = 17001
      usp_SaveTaxSelfEmploymentExpense_US = 17002
      usp_SaveTaxSelfEmploymentExpense_NonUS = 17003
      usp_GetTaxSelfEmploymentExpense_USSimpleList = 17006
      usp_GetTaxSelfEmploymentExpense_NonUSSimpleList = 17007
      usp_GetTaxReturn_Client = 17008
      usp_SaveTaxReturn_Client = 17011
      usp_GetTaxReturn_QuestionScreen = 17012
      usp_GetTaxCapitalGainProperty_List = 17013
      usp_GetTaxDependentExpense_List = 17014
      usp_GetTaxEmployer_SimpleList = 17015
      usp_GetTaxEmployer_CodeGen = 17023
      usp_GetTaxEmployment_CodeGen = 17024
      usp_GetTaxProperty_CodeGen = 17025
      usp_GetTaxHousehold_CodeGen = 17032
      usp_GetTaxReturn_FATCAAsset = 17092
      usp_GetTaxReturn_FBARAsset = 17093
      usp_SaveTaxReturn_FATCAAsset = 17094
      usp_SaveTaxReturn_FBARAsset = 17095
      usp_Permissions_GetDBUser_ByUserName = 17100
      usp_Permissions_GetDBUser_List = 17101
      usp_GetChangeLog_ReportList = 17130
      usp_GetTaxReturn_VirtualCurrency = 17133
      usp_SaveTaxReturn_VirtualCurrency = 17134
      usp_ProcessConfig_CCHLoginFailure = 17147
      usp_DeleteTaxReturnType = 17148
      usp_GetTaxReturnType = 17150
      usp_SaveTaxReturnType = 17152
      usp_SaveTaxReturnTypeCaption = 17153
      usp_DeleteTaxReturnTypeCaption = 17154
      usp_GetTaxReturnTypeCaption_All = 17155
      usp_GetTaxReturnTypeCaption_List = 17156
      usp_GetDBScreen = 17157
      usp_GetTaxReturnTypeIncomeType = 17162
      usp_GetTaxReturnTypeTaxPeriod = 17163
      usp_SaveTaxReturnTypeIncomeType = 17164
      usp_SaveTaxReturnTypeTaxPeriod = 17165
      usp_SaveTaxReturnTypeCountry = 17166
      usp_GetIncomeType = 17167
      usp_GetTaxThreshold_CaptionHelper = 17170
      usp_ProcessConfig_WebCaptionUpdate = 17174
      usp_GetTaxSelfEmploymentExpense_OtherCodeGen = 17178
      usp_GetExpenseType_ByTaxProperty = 17180
      usp_Admin_ProcessDropAllFunctions = 17298
      usp_Permissions_GetDBUserRoleSecurity_List = 17432
      usp_GetTaxReturn_WebList = 17544
      usp_GetTaxReturn_ValidQuestionSet = 17549
      usp_GetTaxReturn_CopyFromList = 17551
      usp_GetTaxReturn_SubTitleList = 17552
      usp_ProcessTaxReturn_Copy = 17553
      usp_SaveTaxReturn_IRSStimulusPayment = 17556
      usp_GetTaxReturn_IRSStimulusPayment = 17557
      usp_GetTaxReturn_IsConfirmNotification = 17756
      usp_ProcessConfig_IsTaxReturnConfirmNotification = 17757
      usp_SaveTaxReturn_IsConfirmNotification = 17758
      usp_DeleteAffiliation = 17780
      usp_DeleteDBUserTeamRole = 17782
      usp_DeleteLocation = 17783
      usp_DeleteProject = 17784
      usp_DeleteProjectType = 17785
      usp_DeleteProjectTypeEfficiency = 17786
      usp_DeleteTaxAuthority = 17787
      usp_DeleteWorkflowAction = 17788
      usp_DeleteWorkflowStatus = 17789
      usp_GetAffiliation = 17790
      usp_GetDBUserTeamRole = 17792
      usp_GetFilingMethod = 17793
      usp_GetLocation = 17794
      usp_GetOffice = 17795
      usp_GetProject = 17796
      usp_GetProjectComplexity = 17797
      usp_GetProjectType = 17798
      usp_GetProjectTypeEfficiency = 17799
      usp_GetServiceLine = 17800
      usp_GetTaxAuthority = 17801
      usp_GetTeamRole = 17802
      usp_GetWorkflowAction = 17803
      usp_GetWorkflowStatus = 17804
      usp_GetWorkflowType = 17805
      usp_GetWorkPattern = 17806
      usp_SaveAffiliation = 17807
      usp_SaveDBUserTeamRole = 17809
      usp_SaveLocation = 17810
      usp_SaveProject = 17811
      usp_SaveProjectType = 17812
      usp_SaveProjectTypeEfficiency = 17813
      usp_SaveTaxAuthority = 17814
      usp_SaveWorkflowAction = 17815
      usp_SaveWorkflowStatus = 17816
      usp_GetProject_List = 17818
      usp_GetProjectAction = 17819
      usp_SaveProjectAction = 17820
      usp_GetProject_SimpleList = 17821
      usp_ProcessWorkflowStatus_SortOrder = 17826
      usp_DeleteJobTitle = 17828
      usp_GetJobTitle = 17829
      usp_GetUserGroup = 17830
      usp_SaveJobTitle = 17831
      usp_GetProjectType_SimpleList = 17832
      usp_GetWorkflowAction_SimpleList = 17833
      usp_GetWorkflowStatus_SimpleList = 17834
      usp_GetDBUser_Search = 17838
      usp_DeleteTeamHoliday = 17853
      usp_DeleteTeamLeave = 17854
      usp_DeleteTeamLeaveBlackout = 17855
      usp_DeleteTimesheet = 17856
      usp_GetServiceLineRole = 17857
      usp_GetTeamHoliday = 17858
      usp_GetTeamLeave = 17859
      usp_GetTeamLeaveBlackout = 17860
      usp_GetTeamLeaveType = 17861
      usp_GetTimesheet = 17862
      usp_GetTimesheetType = 17863
      usp_SaveServiceLine = 17864
      usp_SaveServiceLineRole = 17865
      usp_SaveTeamHoliday = 17866
      usp_SaveTeamLeave = 17867
      usp_SaveTeamLeaveBlackout = 17868
      usp_SaveTimesheet = 17869
      usp_GetCostCentre = 17873
      usp_Permissions_GetRowSecurity = 17882
      usp_GetOffice_List = 17884
      usp_GetDBUser_TeamRole = 17885
      usp_GetTeamLeave_List = 17886
      usp_GetTimesheet_List = 17888
      usp_DeleteClientExtensionType = 17921
      usp_DeleteExtensionType = 17922
      usp_DeleteProjectTypeExtensionType = 17923
      usp_GetClientExtensionType = 17924
      usp_GetExtensionStatus = 17925
      usp_GetExtensionType = 17926
      usp_GetProjectTypeExtensionType = 17927
      usp_SaveClientExtensionType = 17928
      usp_SaveExtensionType = 17929
      usp_SaveProjectTypeExtensionType = 17930
      usp_GetClientExtensionType_ByProjectID = 17931
      usp_GetExtensionType_ExtensionDate = 18005
      usp_Permissions_GetDBUserRoleSecurity_IsFullAccess = 18006
      usp_ProcessTeamLeave_Approve = 18007
      usp_GetProject_RelatedList = 18039
      usp_GetClientExtensionType_List = 18055
      usp_GetTeamHoliday_List = 18056
      usp_GetProjectStatus = 18057
      usp_SaveProject_AssignedToUID = 18060
      usp_GetLegacyProject_List = 18062
      usp_GetLegacyProject = 18064
      usp_GetClient = 18068
      usp_GetClient_List = 18070
      usp_GetClient_Search = 18071
      usp_ProcessClient_ReadyToSendToCCH = 18076
      usp_ProcessClient_UpdateName = 18078
      usp_SaveClient = 18079
      usp_SaveClient_WebSignUp = 18080
      usp_DeleteClient = 18081
      usp_GetDBUser_Internal = 18084
      usp_GetTeamLeaveAllowance = 18094
      usp_ProcessTeamLeaveAllowance_Refresh = 18095
      usp_SaveTeamLeaveAllowance = 18097
      usp_GetProject_AtRiskList = 18120
      usp_ProcessProject_Copy = 18121
      usp_ProcessCCHClientMigration = 18163
      usp_ProcessCCHProjectMigration = 18164
      usp_GetLegacyProjectStatus = 18167
      usp_ProcessLegacyProject_CanNotBeConverted = 18346
      usp_Permissions_GetDBUser_ForcedLogOut = 18348
      usp_Permissions_ProcessDBUser_CheckPassword = 18352
      usp_Permissions_ProcessDBUser_ForcedLogOutDateTime = 18353
      usp_Permissions_ProcessDBUser_PasswordResetEmailSent = 18356
      usp_Permissions_ProcessDBUser_SqlLoginAgentPassword = 18359
      usp_Permissions_ProcessDBUserRoleSecurity_Refresh = 18362
      usp_Permissions_SaveDBUserPassword = 18363
      usp_GetProject_HasWorkFlowTypeChangedCount = 18380
      usp_ProcessProject_CalcTotals = 18385
      usp_GetProject_FileholderList = 18386
      usp_GetProject_ChildList = 18387
      usp_DeleteProjectAction = 18398
      usp_GetTimesheetSubType = 18412
      usp_GetProject_CurrentSimpleList = 18422
      usp_GetProjectAction_List = 18457
      usp_GetProject_DIHKPIPerformanceList = 18459
      usp_GetProject_DIHKPIPerformanceSummaryList = 18460
      usp_GetProject_DIRKPIPerformanceList = 18462
      usp_GetProject_DIRKPIPerformanceSummaryList = 18463
      usp_GetProject_DIRKPIPerformanceByTeamMemberList = 18464
      usp_GetProject_PipelinePerformanceSummaryList = 18465
      usp_GetProject_PipelinePerformanceList = 18466
      usp_GetProject_PipelinePerformanceByTeamRoleList = 18467
      usp_GetProject_PipelinePerformanceByTeamRoleSummaryList = 18468
      usp_GetProject_DIHKPIPerformanceByProjectComplexitySummaryList = 18471
      usp_GetProject_DIRKPIPerformanceByTeamMemberSummaryList = 18472
      usp_ProcessWorkflowAction_Refresh = 18476
      usp_DeleteJobTitleGroup = 18481
      usp_GetJobTitleGroup = 18482
      usp_SaveJobTitleGroup = 18483
      usp_GetKPIReportStatus = 18486
      usp_GetKPIStatus = 18487
      ''' <summary>
      ''' This member's name contains DBProcData, the name of this enum, but its value 18493 is just
      ''' another procedure id in the ascending list.
      ''' </summary>
      usp_System_GetDBProcData = 18493
      usp_GetParentUserGroup = 18565
      usp_DeleteProjectPrice = 18566
      usp_GetProjectPrice = 18567
      usp_SaveProjectPrice = 18568
      usp_SaveProjectEfficiency = 18571
      usp_GetProjectEfficiency_List = 18572
      usp_DeleteClientPrice = 18573
      usp_GetClientPrice = 18574
      usp_SaveClientPrice = 18575
      usp_GetProjectEfficiency_ByClientList = 18584
      usp_System_DeleteDBWebCacheExpiry = 18610
      usp_System_GetDBWebCacheExpiry = 18611
      usp_System_SaveDBWebCacheExpiry = 18612
      usp_GetProjectEfficiency_ByProjectList = 18625
      usp_GetProjectEfficiency_ByTeamMemberList = 18632
      usp_ProcessProjectEfficiency_Refresh = 18644
      usp_ProcessTimesheetKPI_Refresh = 18645
      usp_GetTimeZone = 18646
      ''' <summary>
      ''' Insert here is in the suffix, and the verb is Process. ProcType has an INSERT member equal
      ''' to GET (1), and no name here uses Insert as its verb.
      ''' </summary>
      usp_ProcessClientPrice_Insert = 18647
      usp_GetTimesheetKPI_List = 18648
      usp_GetTimesheetKPI_SummaryList = 18649
      usp_GetClientPrice_List = 18653
      usp_ProcessProjectPrice_Insert = 18654
      usp_GetEngagementLetter = 18681
      usp_ProcessEngagementLetter_NotRequired = 18683
      usp_ProcessEngagementLetter_ReadyToSend = 18684
      usp_ProcessEngagementLetter_Sent = 18685
      usp_GetEngagementLetterStatus = 18690
      usp_SaveOffice = 18717
      usp_DeleteTaxAdvanceChildTaxCredit = 18767
      usp_DeleteTaxCharityContribution = 18768
      usp_DeleteTaxCompany = 18769
      usp_DeleteTaxIRAContribution = 18771
      usp_DeleteTaxSelfEmployment = 18772
      usp_DeleteTaxSelfEmploymentVehicle = 18773
      usp_DeleteTaxStateFiling = 18774
      usp_DeleteTaxUnemploymentBenefit = 18775
      usp_GetTaxAdvanceChildTaxCredit = 18776
      usp_GetTaxAdvanceChildTaxCredit_SimpleList = 18777
      usp_GetTaxAlimony = 18778
      usp_GetTaxCharityContribution = 18781
      usp_GetTaxCharityContribution_List = 18782
      usp_GetTaxCharityContribution_SimpleList = 18783
      usp_GetTaxCompany = 18784
      usp_GetTaxCompany_List = 18785
      usp_GetTaxCompany_SimpleList = 18786
      usp_GetTaxIRAContribution = 18790
      usp_GetTaxIRAContribution_List = 18791
      usp_GetTaxIRAContribution_SimpleList = 18792
      usp_GetTaxReturn_AdvanceChildTaxCredit = 18793
      usp_GetTaxReturn_EducationExpense = 18794
      usp_GetTaxReturn_HSAContribution = 18795
      usp_GetTaxReturn_HSADistribution = 18796
      usp_GetTaxReturn_NonUSUnemploymentBenefit = 18797
      usp_GetTaxReturn_PFIC = 18798
      usp_GetTaxReturn_StateFiling = 18799
      usp_GetTaxReturn_USGovtPayment = 18800
      usp_GetTaxReturn_USUnemploymentBenefit = 18801
      usp_GetTaxSelfEmployment = 18802
      usp_GetTaxSelfEmploymentVehicle = 18806
      usp_GetTaxStateFiling = 18809
      usp_GetTaxStateFiling_List = 18810
      usp_GetTaxStateFiling_SimpleList = 18811
      usp_GetTaxUnemploymentBenefit = 18812
      usp_GetTaxUnemploymentBenefit_List = 18813
      usp_GetTaxUnemploymentBenefit_SimpleList = 18814
      usp_SaveTaxAdvanceChildTaxCredit = 18815
      usp_SaveTaxCharityContribution = 18816
      usp_SaveTaxCompany = 18817
      usp_SaveTaxIRAContribution = 18819
      usp_SaveTaxReturn_AdvanceChildTaxCredit = 18820
      usp_SaveTaxReturn_EducationExpense = 18821
      usp_SaveTaxReturn_HSAContribution = 18822
      usp_SaveTaxReturn_HSADistribution = 18823
      usp_SaveTaxReturn_NonUSUnemploymentBenefit = 18824
      usp_SaveTaxReturn_PFIC = 18825
      usp_SaveTaxReturn_StateFiling = 18826
      usp_SaveTaxReturn_USGovtPayment = 18827
      usp_SaveTaxReturn_USUnemploymentBenefit = 18828
      usp_SaveTaxSelfEmploymentVehicle = 18832
      usp_SaveTaxStateFiling = 18833
      usp_SaveTaxUnemploymentBenefit = 18834
      usp_GetTSJType = 18835
      usp_GetTaxPaymentType = 18836
      usp_GetPaymentBasisType = 18837
      usp_GetCanadianTFSAType = 18838
      usp_GetCompanyFamilyPercent = 18839
      usp_GetCompensationType = 18840
      usp_GetForm5471FiledType = 18842
      usp_GetHSACoverageType = 18843
      usp_GetIRAType = 18844
      usp_GetPensionContributionType = 18845
      usp_GetResidenceType = 18846
      usp_GetTaxPreferredSavingsAccountType = 18848
      usp_GetCountry_PhoneCode = 18861
      usp_GetTaxReturn_WinScreenList = 18863
      usp_GetTaxPropertyExpense_FullList = 18864
      usp_GetQuestionSet = 18865
      usp_DeleteQuestionScreen = 18866
      usp_DeleteQuestionSet = 18867
      usp_DeleteWinScreen = 18868
      usp_GetQuestionScreen = 18869
      usp_GetWinScreen = 18870
      usp_SaveQuestionScreen = 18871
      usp_SaveQuestionSet = 18872
      usp_SaveWinScreen = 18873
      usp_GetTaxDividend_NonUSSimpleList = 18874
      usp_GetTaxDividend_USSimpleList = 18875
      usp_GetTaxDividend_NonUSList = 18876
      usp_GetTaxDividend_USList = 18877
      usp_SaveTaxDividend_NonUS = 18878
      usp_SaveTaxDividend_US = 18879
      usp_ProcessQuestionScreen_SortOrder = 18880
      usp_ProcessWinScreen_SortOrder = 18881
      usp_GetTaxPayment_NonUSList = 18883
      usp_GetTaxInterest_NonUSList = 18887
      usp_GetTaxInterest_USList = 18888
      usp_SaveTaxInterest_NonUS = 18889
      usp_SaveTaxInterest_US = 18890
      usp_GetTaxEmployer_List = 18891
      usp_GetTaxReturn_NonUSEmploymentStockOption = 18896
      usp_SaveTaxEmploymentStockOption_US = 18897
      usp_SaveTaxEmploymentStockOption_NonUS = 18898
      usp_GetTaxReturn_USEmploymentIncome = 18901
      usp_GetTaxReturn_NonUSEmploymentIncome = 18902
      usp_GetTaxReturn_USEmploymentStockOption = 18903
      usp_SaveTaxReturn_USEmploymentIncome = 18905
      usp_GetForm1099AnswerType = 18911
      usp_GetTaxEmploymentStockOption_NonUSList = 18912
      usp_GetTaxEmploymentStockOption_NonUSSimpleList = 18913
      usp_GetTaxEmploymentStockOption_USList = 18914
      usp_GetTaxEmploymentStockOption_USSimpleList = 18915
      usp_GetTaxInterest = 18919
      usp_GetTaxEmploymentStockOption = 18920
      usp_DeleteTaxEmploymentStockOption = 18921
      usp_GetTaxDividend = 18922
      usp_GetTaxSelfEmploymentExpense = 18923
      usp_DeleteTaxSelfEmploymentExpense = 18924
      usp_DeleteTaxInterest = 18925
      usp_DeleteTaxDividend = 18926
      usp_GetTaxInterest_NonUSSimpleList = 18927
      usp_GetTaxInterest_USSimpleList = 18928
      usp_GetTaxHousehold_List = 18929
      usp_GetTaxHousehold_SimpleList = 18930
      usp_GetTaxDependent_List = 18931
      usp_GetTaxSelfEmployment_USList = 18932
      usp_GetTaxSelfEmployment_NonUSList = 18933
      usp_GetTaxSelfEmployment_USSimpleList = 18934
      usp_GetTaxSelfEmployment_NonUSSimpleList = 18935
      usp_GetTaxSelfEmploymentVehicle_USList = 18936
      usp_GetTaxSelfEmploymentVehicle_NonUSList = 18937
      usp_GetTaxSelfEmploymentVehicle_USSimpleList = 18938
      usp_GetTaxSelfEmploymentVehicle_NonUSSimpleList = 18939
      usp_GetTaxReturn_USSelfEmploymentVehicle = 18940
      usp_GetTaxReturn_NonUSSelfEmploymentVehicle = 18941
      usp_DeleteTaxAlimony = 18942
      usp_SaveTaxAlimony_Received = 18943
      usp_SaveTaxAlimony_Paid = 18944
      usp_SaveTaxSelfEmployment_NonUS = 18945
      usp_GetTaxAlimony_ReceivedList = 18946
      usp_GetTaxAlimony_PaidList = 18947
      usp_GetTaxAlimony_PaidSimpleList = 18948
      usp_GetTaxAlimony_ReceivedSimpleList = 18949
      usp_SaveTaxReturn_AlimonyReceived = 18950
      usp_SaveTaxReturn_AlimonyPaid = 18951
      usp_GetTaxReturn_AlimonyPaid = 18952
      usp_GetTaxReturn_AlimonyReceived = 18953
      usp_SaveTaxSelfEmployment_US = 18957
      usp_GetTaxReturn_USCharityContribution = 18958
      usp_GetTaxReturn_FEIEExpense = 18960
      usp_SaveTaxReturn_FEIEExpense = 18961
      usp_GetTaxPayment_IRSList = 18963
      usp_GetTaxPayment_USStateList = 18964
      usp_GetTaxGift_FromCorpList = 18965
      usp_GetTaxGift_FromPersonList = 18966
      usp_GetTaxGift_ToPersonList = 18967
      usp_SaveTaxPayment_IRS = 18968
      usp_SaveTaxPayment_USState = 18969
      usp_SaveTaxPayment_NonUS = 18970
      usp_SaveTaxGift_FromCorp = 18971
      usp_SaveTaxGift_FromPerson = 18972
      usp_SaveTaxGift_ToPerson = 18973
      usp_GetTaxSelfEmployment_CodeGen = 18977
      usp_GetTaxAlimony_CodeGen = 18979
      usp_GetTaxAdvanceChildTaxCredit_List = 18980
      usp_GetScheduleK1AvailabilityType = 18981
      usp_GetTaxProperty_GridList = 18982
      usp_GetTaxReturn_QuestionScreenCount = 18983
      usp_System_GetLocalDateTime = 19006
      usp_GetTaxExpense_USExpenseSimpleList = 19013
      usp_GetTaxExpense_NonUSExpenseSimpleList = 19014
      usp_GetTaxExpense_FEIEExpenseSimpleList = 19015
      usp_GetTaxGift_FromPersonSimpleList = 19016
      usp_GetTaxGift_ToPersonSimpleList = 19017
      usp_GetTaxGift_FromCorpSimpleList = 19018
      usp_GetTaxPayment_IRSSimpleList = 19019
      usp_GetTaxPayment_USStateSimpleList = 19020
      usp_GetTaxPayment_NonUSSimpleList = 19021
      usp_GetReportSection = 19022
      usp_GetTaxReturn_DataSubmissionReport = 19024
      usp_GetTaxReturn_DataSubmissionReportRequired = 19025
      usp_ProcessConfig_IsDataSubmissionReportRequired = 19026
      usp_GetClient_TaxReturnReminderList = 19031
      usp_SaveClient_TaxReturnReminderSentDateTime = 19033
      usp_GetTaxReturn_FrontloadChecklistReport = 19034
      usp_GetTaxFBAR = 19035
      usp_SaveTaxFBAR = 19036
      usp_DeleteTaxFBAR = 19037
      usp_GetTaxFBAR_List = 19038
      usp_GetSIPType = 19039
      usp_GetAccountOwnershipType = 19040
      usp_GetFBARAccountType = 19041
      usp_GetTaxFBAR_SimpleList = 19042
      usp_GetTaxReturn_FBAR = 19043
      usp_DeleteTaxPFIC = 19045
      usp_GetTaxPFIC = 19046
      usp_SaveTaxPFIC = 19047
      usp_DeleteTaxPFICSale = 19048
      usp_GetTaxPFIC_List = 19049
      usp_GetTaxPFIC_SimpleList = 19050
      usp_GetTaxPFICSale = 19051
      usp_GetTaxPFICSale_List = 19052
      usp_GetTaxPFICSale_SimpleList = 19053
      usp_SaveTaxPFICSale = 19054
      usp_GetTaxReturn_PFICSale = 19056
      usp_SaveTaxReturn_Main = 19057
      usp_SaveTaxReturn_Filing = 19058
      usp_GetFTCPaymentType = 19060
      usp_GetReviewStatus_FFEligibility = 19066
      usp_ProcessTaxPFIC_CalcTotals = 19067
      usp_ProcessTaxFBAR_CalcTotals = 19068
      usp_DeleteFileRef = 19069
      usp_GetFileRef_OrphanList = 19071
      usp_SaveFileRef = 19072
      usp_GetFileRef = 19073
      usp_GetProjectQuality = 19078
      usp_SaveProjectQuality = 19079
      usp_GetQualityDesc = 19081
      usp_SaveQualityDesc = 19082
      usp_DeleteQualityDesc = 19083
      usp_GetQualityRating = 19084
      usp_ProcessProjectQuality_Refresh = 19087
      usp_GetProjectQuality_List = 19097
      usp_GetProjectQuality_Count = 19112
      usp_GetProjectQuality_ToDoList = 19113
      usp_DeleteProjectComplexityValue = 19124
      usp_GetProjectComplexityValue = 19125
      usp_SaveProjectComplexityValue = 19126
      usp_GetProjectComplexityType = 19127
      usp_GetTaxReturnComplexity = 19129
      usp_SaveTaxReturnComplexity = 19130
      usp_ProcessTaxReturnComplexity_Refresh = 19131
      usp_GetProjectQuality_ReportList = 19133
      usp_GetProjectQuality_ByTeamMemberRoleList = 19134
      usp_GetProjectQuality_ByTeamMemberList = 19136
      usp_GetDBUser_WebEmailVerify = 19234
      usp_GetProjectQuality_ByAssessorList = 19236
      usp_GetOffice_SimpleList = 19240
      usp_GetTaxReturn_IRSConsent1 = 19252
      usp_GetTaxReturn_IRSConsent2 = 19253
      usp_GetTaxReturn_TermsConsent = 19254
      usp_SaveTaxReturn_IRSConsent1 = 19255
      usp_SaveTaxReturn_IRSConsent2 = 19256
      usp_SaveTaxReturn_TermsConsent = 19257
      usp_GetEngagementLetter_List = 19258
      usp_SaveEngagementLetter = 19259
      usp_GetTaxReturn_Start = 19267
      usp_SaveTaxReturn_Start = 19268
      usp_SaveTaxPayment = 19271
      usp_GetEngagementLetter_SimpleList = 19272
      usp_GetTaxCreditStatus = 19273
      usp_Permissions_GetLoginSession = 19317
      usp_GetHelpText_All = 19319
      usp_SaveHelpText = 19320
      usp_DeleteHelpText = 19321
      usp_GetHelpText = 19322
      usp_ProcessConfig_HelpTextUpdate = 19332
      usp_GetTaxReturn_IsConsentEmailRequired = 19477
      usp_SaveTaxReturn_ConsentEmailSentDateTime = 19478
      usp_ProcessConfig_IsTaxReturnConsentEmailRequired = 19479
      usp_GetProjectEfficiency = 19513
      usp_System_GetConfig_Deployment = 19722
      usp_GetDBScreenControl = 19766
      usp_ProcessConfig_IsWebsiteActionNotification = 19776
      usp_GetFragment = 19812
      usp_GetDBFragmentField = 19822
      usp_SaveDBFragmentField = 19823
      usp_GetBenefitType = 19855
      usp_GetBusinessActivity = 19856
      usp_GetEmployerType = 19857
      usp_GetGiftCorpType = 19858
      usp_GetImprovementType = 19859
      usp_GetLivedWith = 19860
      usp_SaveCCHTaxReturnImport = 19861
      usp_GetTSJType_Usage = 19862
      usp_ProcessTaxReturn_Commit = 19863
      usp_SaveCCHTaxReturnImportLog = 19864
      usp_GetCCHTaxReturnWorksheetSection = 19868
      usp_DeleteCCHTaxReturnField = 19869
      usp_DeleteCCHTaxReturnWorksheetSection = 19870
      usp_GetCCHTaxReturnField = 19871
      usp_SaveCCHTaxReturnField = 19872
      usp_SaveCCHTaxReturnWorksheetSection = 19873
      usp_GetCCHTaxReturnImportLog = 19874
      usp_DeleteTaxPropertyImprovement = 19875
      usp_GetTaxPropertyImprovement_List = 19878
      usp_GetTaxReturn_PropertyImprovement = 19879
      usp_GetTaxPropertyImprovement = 19880
      usp_SaveTaxPropertyImprovement = 19881
      usp_GetTaxReturn_CapitalGainPropertyImprovement = 19883
      usp_DeleteTaxCapitalGainPropertyImprovement = 19884
      usp_GetTaxCapitalGainPropertyImprovement = 19885
      usp_SaveTaxCapitalGainPropertyImprovement = 19886
      usp_GetCCHTaxReturnImportLog_HasTaxReturn = 19890
      usp_GetTaxCapitalGainPropertyImprovement_List = 19891
      usp_DeleteTaxCapitalGainPropertyRentalPeriod = 19893
      usp_GetTaxCapitalGainPropertyRentalPeriod = 19894
      usp_GetTaxCapitalGainPropertyRentalPeriod_List = 19895
      usp_GetTaxReturn_CapitalGainPropertyRentalPeriod = 19896
      usp_SaveTaxCapitalGainPropertyRentalPeriod = 19897
      usp_GetTaxYear_CCHTaxReturnImport = 19899
      usp_GetCCHImportStatus = 19902
      usp_GetEventLog_CCHTaxReturnImport = 19905
      usp_GetTaxReturn_ReadyToSendToCCH = 19906
      usp_SaveCCHTaxReturnExportLog = 19907
      usp_SaveCCHClientExportLog = 19912
      usp_GetCCHTaxReturnExportLog_EmailNotificationList = 19914
      usp_GetClient_ReadyToSendToCCH = 19917
      usp_GetCCHClientExportLog_EmailNotificationList = 19918
      usp_GetTaxReturn_ProformaPendingList = 19919
      usp_GetCCHClientExportStatus = 19935
      usp_GetCCHClientExportLog = 19936
      usp_GetCCHTaxReturnExportLog = 19937
      usp_GetCCHExportStatus = 19938
      usp_GetEventLog_CCHClientExport = 19939
      usp_GetEventLog_CCHTaxReturnExport = 19940
      usp_GetTaxYear_AddTaxReturnList = 19941
      usp_ProcessConfig_MaskData = 19945
      usp_GetTaxCapitalGainPropertyImprovement_SimpleList = 19946
      usp_GetTaxPropertyImprovement_SimpleList = 19948
      usp_GetBusinessActivityArea = 19955
      usp_ProcessCCHClientExportLog_NotificationEmailSent = 19956
      usp_ProcessCCHTaxReturnExportLog_NotificationEmailSent = 19957
      usp_GetClient_TeamMemberList = 19958
      usp_ProcessClient_TeamMember = 19959
      usp_GetTaxCapitalGainPropertyRentalPeriod_SimpleList = 19960
      usp_GetClient_CCHExport = 19969
      usp_ProcessCCHClientExportLog_Failure = 19970
      usp_ProcessCCHClientExportLog_Sent = 19971
      usp_ProcessCCHTaxReturnExportLog_Failure = 19972
      usp_ProcessCCHTaxReturnExportLog_Sent = 19973
      usp_ProcessCCHTaxReturnImportLog_Failure = 19974
      usp_GetDBUser_TeamMemberList = 19978
      usp_ProcessDBUser_TeamMember = 19979
      usp_GetIdentityType = 19980
      usp_GetSignatureAuthorityRefType = 19983
      usp_GetTaxIRAContribution_CodeGen = 19984
      usp_GetClientStatus = 19985
      usp_ProcessEngagementLetter_Accepted = 19986
      usp_ProcessEngagementLetter_Declined = 19987
      usp_GetTaxCapitalGainProperty_CodeGen = 19988
      usp_GetTaxGift_CodeGen = 19989
      usp_GetTaxFBAR_CodeGen = 19991
      usp_GetTaxSelfEmploymentVehicle_CodeGen = 19992
      usp_GetTaxPropertyImprovement_CodeGen = 19993
      ''' <summary>
      ''' Several CodeGen names put a qualifier before CodeGen inside the suffix, such as
      ''' USEstimateCodeGen. Matching on a suffix equal to CodeGen finds only the plain ones, like
      ''' usp_GetTaxGift_CodeGen (19989).
      ''' </summary>
      usp_GetTaxPayment_USEstimateCodeGen = 19994
      usp_GetTaxPayment_USExtensionCodeGen = 19995
      usp_GetTaxPayment_USStatePriorYearBalanceCodeGen = 19996
      usp_GetTaxPayment_USStateRefundCodeGen = 19997
      usp_GetTaxCharityContribution_CodeGen = 19998
      usp_SaveTaxDependentProvider = 19999
      usp_GetTaxDependentProvider = 20000
      usp_DeleteTaxDependentProvider = 20001
      usp_GetTaxDependentProvider_List = 20002
      usp_GetTaxDependentProvider_SimpleList = 20003
      usp_GetTaxDependentExpense_CodeGen = 20004
      usp_GetTaxDependentProvider_CodeGen = 20005
      usp_GetTaxDependentProvider_TSJTypeCodeGen = 20006
      usp_GetTaxGift_TSJTypeCodeGen = 20009
      usp_GetTaxReturn_StateFilingIdentity = 20030
      usp_SaveTaxReturn_StateFilingIdentity = 20031
      usp_ProcessCCHTaxReturnImportLog_Suppressed = 20038
      usp_GetCCHTaxReturnImportLog_IsSuppressed = 20039
      usp_System_ProcessEventLog_Overnight = 20069
      usp_System_ProcessErrorLog_Overnight = 20070
      usp_System_ProcessLoginSession_Overnight = 20071
      usp_System_GetEventLog_DeploymentList = 20106
      usp_SaveTaxInterest = 20125
      usp_SaveTaxGift = 20126
      usp_GetEngagementLetter_IsTermsEmailRequired = 20128
      usp_ProcessEngagementLetter_TermsSent = 20129
      usp_ProcessConfig_IsEngagementLetterTermsEmailRequired = 20130
      usp_SaveConfig_EngagementLetter = 20131
      usp_GetClientPrice_PrevYear = 20133
      usp_System_ProcessOvernight = 20218
      usp_ProcessProjectQuality_NotRequired = 20250
      usp_ProcessAddress_Copy = 20278
      usp_GetProjectEfficiency_TeamMemberPerformanceList = 20780
      usp_ProcessTaxReturn_ResetCCHExport = 20812
      usp_System_GetConfig_WebStatus = 20865
      usp_System_ProcessDBScheduleJob_ClearBlockedUntilDateTime = 20886
      usp_Permissions_GetSQLUser_Invalid = 21011
      usp_Permissions_GetSQLUser_Missing = 21012
      usp_Permissions_GetDBUser_IsAllPasswordResetEmailPending = 21247
      usp_Permissions_GetDBUser_IsVerifyEmailPending = 21249
      usp_Permissions_GetDBUser_SQLServerList = 21250
      usp_Permissions_ProcessDBUser_DeleteIsNotVerified = 21251
      usp_Permissions_ProcessDBUser_PasswordResetRequest = 21252
      usp_Permissions_ProcessDBUser_PasswordResetRequestAll = 21253
      usp_Permissions_ProcessDBUser_ValidateCode = 21257
      usp_Permissions_ProcessDBUser_Verified = 21258
      usp_Permissions_ProcessDBUser_VerifyEmailSent = 21259
      usp_Permissions_ProcessDBUser_VerifyRequest = 21260
      usp_Permissions_ProcessLogin = 21261
      usp_ProcessConfig_IsSecurityRefresh = 21262
      usp_System_ProcessDBUser_ClearPasswordReset = 21263
      usp_System_GetWebsiteAction = 21326
      usp_Permissions_ProcessDBUserPassword_IsCurrent = 21364
      usp_DeleteExchangeRateDate = 21377
      usp_GetExchangeRateDate = 21378
      usp_SaveExchangeRateDate = 21379
      usp_GetExchangeRateDate_InvalidImport = 21381
      usp_GetExchangeRateDate_ValidImport = 21382
      usp_ProcessExchangeRateDateImport_Delete = 21383
      usp_ProcessExchangeRateDateImport_DeleteInvalid = 21384
      usp_ProcessExchangeRateDateImport_Validate = 21385
      usp_GetExchangeRateDate_Import = 21387
      usp_ProcessExchangeRateDate_Commit = 21388
      usp_DeleteCurrencySeries = 21404
      usp_DeleteExchangeRateSource = 21405
      usp_GetCurrencySeries = 21406
      usp_GetExchangeRateSource = 21407
      usp_SaveCurrencySeries = 21408
      usp_SaveExchangeRateSource = 21409
      usp_GetQuestionInfoStatus = 21410
      usp_DeleteTaxHomeHistory = 21415
      usp_GetTaxHomeHistory = 21416
      usp_SaveTaxHomeHistory = 21417
      usp_GetTaxHomeHistory_List = 21418
      usp_GetTaxHomeHistory_SimpleList = 21419
      usp_GetTaxReturn_IPPIN = 21420
      usp_GetTaxReturn_HomeHistory = 21421
      usp_SaveTaxReturn_IPPIN = 21423
      usp_GetExchangeRate_InvalidImport = 21431
      usp_GetExchangeRate_ValidImport = 21432
      usp_ProcessExchangeRate_Commit = 21433
      usp_ProcessExchangeRateImport_Delete = 21434
      usp_ProcessExchangeRateImport_DeleteInvalid = 21435
      usp_ProcessExchangeRateImport_Validate = 21436
      usp_GetExchangeRate_Import = 21437
      usp_GetTaxHomeHistory_CodeGen = 21446
      usp_DeleteTemplateFile = 21449
      usp_GetTemplateFile = 21450
      usp_SaveTemplateFile = 21451
      usp_System_GetConfig_SMSAlertRecipientList = 21487
      usp_System_GetErrorLog_SQLTimeoutAlertText = 21488
      usp_System_GetErrorLog_SQLTimeoutList = 21489
      usp_System_GetConfig_UpdateScript = 21558
      usp_System_GetRemoteServer_UpdateScript = 21559
      usp_GetClient_ProjectEfficienyList = 21576
      usp_System_GetDBScheduleJob_IsBlackOutTime = 21595
      usp_Permissions_GetDBUserRole_InvalidSQLRole = 21637
      usp_Permissions_GetDBUserRole_MissingSQLRole = 21638
      usp_Permissions_GetDBUser_IsTwoFactorAuthenticatorEmailPending = 21752
      usp_Permissions_GetTwoFactorDevice = 21753
      usp_Permissions_ProcessDBUser_TwoFactorAccessCode = 21754
      usp_Permissions_ProcessDBUser_TwoFactorAccessCodeRequest = 21755
      usp_Permissions_ProcessDBUser_TwoFactorAuthenticatorEmailSent = 21756
      usp_Permissions_ProcessDBUser_TwoFactorAuthenticatorRequest = 21757
      usp_System_ProcessTwoFactorDevice_Overnight = 21758
      usp_Permissions_GetTwoFactorType = 21767
      usp_System_ProcessConfig_AzureLevelElevatedDateTime = 21967
      usp_System_GetEventLog_InProgressList = 22009
      usp_Permissions_ProcessDBUser_AdminPasswordResetRequest = 22069
      usp_Permissions_GetDBUser_Options = 22430
      usp_Permissions_GetDBUser_DALSecurity = 22471
      usp_System_GetConfig_MainStatus = 22472
      usp_GetFileRef_FileStorageList = 22550
      usp_GetTaxReturn_QualifiedHealthPlan = 22578
      usp_SaveTaxReturn_QualifiedHealthPlan = 22579
      usp_Permissions_GetSQLAccess = 22636
      ''' <summary>
      ''' This is the highest id, 22637. Keeping the ascending order means a new member goes after
      ''' this line only when its id is above 22637.
      ''' </summary>
      usp_Permissions_ProcessDBUser_BlockSQLAccess = 22637
    End Enum

    ''' <summary>
    ''' One member exists per job and database. Each name is a DBScheduleJobDef name followed by a
    ''' database part. Job ids are independent of definition ids: FileChecker is 88 in
    ''' DBScheduleJobDef, while FileCheckerEXPATTEST is 1136 and FileCheckerEXPATQA is 1137.
    ''' </summary>
    Public Enum DBScheduleJob
      ''' <summary>
      ''' Each name joins a definition name to one of four database parts: EXPATTEST, EXPATQA,
      ''' zalvonixTELRAREL or zalvonixtestEXPATTEST. FileChecker has all four, 1136, 1137, 1145 and
      ''' 1178, while SQLTimeoutAlert has only zalvonixTELRAREL.
      ''' </summary>
      FileCheckerEXPATTEST = 1136
      FileCheckerEXPATQA = 1137
      SecurityRefreshEXPATTEST = 1140
      SecurityRefreshEXPATQA = 1141
      ExecProcRefreshIndexeszalvonixTELRAREL = 1143
      SecurityRefreshzalvonixTELRAREL = 1144
      FileCheckerzalvonixTELRAREL = 1145
      CustomWebCaptionUpdateEXPATTEST = 1156
      CustomWebCaptionUpdateEXPATQA = 1157
      CustomWebCaptionUpdatezalvonixTELRAREL = 1158
      ''' <summary>
      ''' zalvonixtestEXPATTEST ends with EXPATTEST, so a test with EndsWith("EXPATTEST") matches
      ''' both the EXPATTEST jobs and the zalvonixtestEXPATTEST jobs. The longer part has to be
      ''' checked first.
      ''' </summary>
      ExecProcRefreshIndexeszalvonixtestEXPATTEST = 1172
      SecurityRefreshzalvonixtestEXPATTEST = 1173
      CustomWebCaptionUpdatezalvonixtestEXPATTEST = 1176
      FileCheckerzalvonixtestEXPATTEST = 1178
      CustomTaxReturnNotificationEXPATTEST = 1203
      CustomTaxReturnNotificationEXPATQA = 1204
      CustomTaxReturnNotificationzalvonixTELRAREL = 1205
      CustomTaxReturnNotificationzalvonixtestEXPATTEST = 1206
      ''' <summary>
      ''' Members are in ascending value, so one definition's jobs are scattered.
      ''' CustomDataSubmissionReportGenerator has 1267, 1270, 1271 and 1416.
      ''' </summary>
      CustomDataSubmissionReportGeneratorEXPATTEST = 1267
      CustomClientTaxReturnReminderEXPATTEST = 1268
      CustomClientTaxReturnReminderzalvonixTELRAREL = 1269
      CustomDataSubmissionReportGeneratorzalvonixTELRAREL = 1270
      CustomDataSubmissionReportGeneratorEXPATQA = 1271
      DeleteOrphanFileRefszalvonixTELRAREL = 1274
      DeleteOrphanFileRefszalvonixtestEXPATTEST = 1275
      DeleteOrphanFileRefsEXPATTEST = 1276
      DeleteOrphanFileRefsEXPATQA = 1277
      CustomHelpTextUpdateEXPATTEST = 1306
      CustomHelpTextUpdateEXPATQA = 1307
      CustomHelpTextUpdatezalvonixTELRAREL = 1308
      CustomHelpTextUpdatezalvonixtestEXPATTEST = 1309
      CustomTaxReturnConsentEmailerEXPATTEST = 1316
      CustomTaxReturnConsentEmailerEXPATQA = 1317
      CustomTaxReturnConsentEmailerzalvonixTELRAREL = 1318
      CustomTaxReturnConsentEmailerzalvonixtestEXPATTEST = 1319
      WebsiteActionNotificationEXPATTEST = 1369
      WebsiteActionNotificationzalvonixTELRAREL = 1370
      WebsiteActionNotificationzalvonixtestEXPATTEST = 1371
      CustomCCHTaxReturnImportEXPATTEST = 1387
      CustomCCHTaxReturnImportEXPATQA = 1388
      CustomCCHTaxReturnImportzalvonixTELRAREL = 1389
      CustomCCHTaxReturnImportzalvonixtestEXPATTEST = 1390
      CustomCCHTaxReturnExportzalvonixTELRAREL = 1391
      CustomCCHTaxReturnExportzalvonixtestEXPATTEST = 1392
      CustomCCHTaxReturnExportEXPATQA = 1393
      CustomCCHTaxReturnExportEXPATTEST = 1394
      ''' <summary>
      ''' CustomCCHClientExport is a prefix of CustomCCHClientExportNotification. A match by
      ''' StartsWith alone assigns the notification jobs from 1403 to 1406 to the export definition
      ''' as well, and the same holds for CustomCCHTaxReturnExport and its notification jobs.
      ''' </summary>
      CustomCCHClientExportzalvonixTELRAREL = 1395
      CustomCCHClientExportzalvonixtestEXPATTEST = 1396
      ''' <summary>
      ''' The four CustomCCHClientExport jobs are 1395, 1396, 1398 and 1401. 1397, 1399, 1400 and
      ''' 1402 have no member.
      ''' </summary>
      CustomCCHClientExportEXPATTEST = 1398
      CustomCCHClientExportEXPATQA = 1401
      CustomCCHClientExportNotificationEXPATQA = 1403
      CustomCCHClientExportNotificationEXPATTEST = 1404
      CustomCCHClientExportNotificationzalvonixTELRAREL = 1405
      CustomCCHClientExportNotificationzalvonixtestEXPATTEST = 1406
      CustomCCHTaxReturnExportNotificationzalvonixTELRAREL = 1407
      CustomCCHTaxReturnExportNotificationzalvonixtestEXPATTEST = 1408
      CustomCCHTaxReturnExportNotificationEXPATQA = 1409
      CustomCCHTaxReturnExportNotificationEXPATTEST = 1410
      CustomDataSubmissionReportGeneratorzalvonixtestEXPATTEST = 1416
      CustomEngagementLetterTermsEmailerEXPATTEST = 1528
      CustomEngagementLetterTermsEmailerEXPATQA = 1529
      CustomEngagementLetterTermsEmailerzalvonixTELRAREL = 1530
      CustomEngagementLetterTermsEmailerzalvonixtestEXPATTEST = 1531
      ExecProcErrorLogOvernightzalvonixTELRAREL = 1632
      ExecProcErrorLogOvernightzalvonixtestEXPATTEST = 1633
      ExecProcEventLogOvernightzalvonixTELRAREL = 1634
      ExecProcEventLogOvernightzalvonixtestEXPATTEST = 1635
      ExecProcLoginSessionOvernightzalvonixTELRAREL = 1636
      ExecProcLoginSessionOvernightzalvonixtestEXPATTEST = 1637
      ExecProcAddressDeleteOrphanszalvonixTELRAREL = 1640
      ExecProcAddressDeleteOrphanszalvonixtestEXPATTEST = 1641
      ExecProcTeamLeaveAllowanceRefreshzalvonixTELRAREL = 1642
      ExecProcTeamLeaveAllowanceRefreshzalvonixtestEXPATTEST = 1643
      ExecProcProjectCalcTotalszalvonixTELRAREL = 1644
      ExecProcProjectCalcTotalszalvonixtestEXPATTEST = 1645
      ExecProcWorkflowActionRefreshzalvonixTELRAREL = 1646
      ExecProcWorkflowActionRefreshzalvonixtestEXPATTEST = 1647
      ExecProcProjectEfficiencyRefreshzalvonixTELRAREL = 1648
      ExecProcProjectEfficiencyRefreshzalvonixtestEXPATTEST = 1649
      ExecProcTimesheetKPIRefreshzalvonixTELRAREL = 1650
      ExecProcTimesheetKPIRefreshzalvonixtestEXPATTEST = 1651
      CustomClientTaxReturnReminderEXPATQA = 1702
      CustomClientTaxReturnReminderzalvonixtestEXPATTEST = 1703
      WebsiteActionNotificationEXPATQA = 1709
      ''' <summary>
      ''' ExecProcRefreshIndexes jobs are 1143 for zalvonixTELRAREL, 1172 for zalvonixtestEXPATTEST,
      ''' and 1728 and 1729 for EXPATTEST and EXPATQA.
      ''' </summary>
      ExecProcRefreshIndexesEXPATTEST = 1728
      ExecProcRefreshIndexesEXPATQA = 1729
      ExecProcErrorLogOvernightEXPATTEST = 1839
      ExecProcErrorLogOvernightEXPATQA = 1840
      ExecProcEventLogOvernightEXPATTEST = 1841
      ExecProcEventLogOvernightEXPATQA = 1842
      ExecProcLoginSessionOvernightEXPATTEST = 1843
      ExecProcLoginSessionOvernightEXPATQA = 1844
      ExecProcAddressDeleteOrphansEXPATTEST = 1845
      ExecProcAddressDeleteOrphansEXPATQA = 1846
      ExecProcTeamLeaveAllowanceRefreshEXPATTEST = 1847
      ExecProcTeamLeaveAllowanceRefreshEXPATQA = 1848
      ExecProcProjectCalcTotalsEXPATTEST = 1849
      ExecProcProjectCalcTotalsEXPATQA = 1850
      ExecProcWorkflowActionRefreshEXPATTEST = 1851
      ExecProcWorkflowActionRefreshEXPATQA = 1852
      ExecProcProjectEfficiencyRefreshEXPATTEST = 1853
      ExecProcProjectEfficiencyRefreshEXPATQA = 1854
      ExecProcTimesheetKPIRefreshEXPATTEST = 1855
      ExecProcTimesheetKPIRefreshEXPATQA = 1856
      ExecProcOvernightzalvonixTELRAREL = 1934
      ExecProcOvernightEXPATTEST = 1935
      ExecProcOvernightEXPATQA = 1936
      ExecProcOvernightzalvonixtestEXPATTEST = 1937
      ExecProcDBUserDeleteIsNotVerifiedzalvonixTELRAREL = 2262
      ExecProcDBUserDeleteIsNotVerifiedEXPATTEST = 2263
      ExecProcDBUserDeleteIsNotVerifiedEXPATQA = 2264
      ExecProcDBUserDeleteIsNotVerifiedzalvonixtestEXPATTEST = 2265
      ''' <summary>
      ''' SQLTimeoutAlertzalvonixTELRAREL is the highest job id and the only job for its definition.
      ''' </summary>
      SQLTimeoutAlertzalvonixTELRAREL = 2306
    End Enum

    ''' <summary>
    ''' Definition ids. Each member's name is the start of the names of its per-database jobs in
    ''' DBScheduleJob, so renaming one here breaks the match by name.
    ''' </summary>
    Public Enum DBScheduleJobDef
      ''' <summary>
      ''' There are 29 definition ids, ascending from 88 to 703 with wide gaps, and each has at
      ''' least one job in DBScheduleJob.
      ''' </summary>
      FileChecker = 88
      CustomWebCaptionUpdate = 150
      CustomTaxReturnNotification = 157
      CustomDataSubmissionReportGenerator = 186
      CustomClientTaxReturnReminder = 188
      CustomHelpTextUpdate = 206
      CustomTaxReturnConsentEmailer = 211
      CustomCCHTaxReturnImport = 255
      CustomCCHTaxReturnExport = 256
      ''' <summary>
      ''' CustomCCHClientExport (257) comes before CustomCCHClientExportNotification (262) in value
      ''' order. A StartsWith search over these members in that order stops at 257 for notification
      ''' jobs, and only a search that prefers the longest matching name reaches 262.
      ''' </summary>
      CustomCCHClientExport = 257
      CustomCCHClientExportNotification = 262
      CustomCCHTaxReturnExportNotification = 263
      ExecProcLoginSessionOvernight = 278
      ExecProcEventLogOvernight = 280
      ExecProcErrorLogOvernight = 281
      ''' <summary>
      ''' The ExecProc names here do not start with each other: ExecProcOvernight differs from
      ''' ExecProcEventLogOvernight at its ninth letter, so these prefixes are unambiguous.
      ''' </summary>
      ExecProcRefreshIndexes = 282
      ExecProcAddressDeleteOrphans = 286
      CustomEngagementLetterTermsEmailer = 538
      ExecProcTeamLeaveAllowanceRefresh = 573
      ExecProcProjectCalcTotals = 574
      ExecProcWorkflowActionRefresh = 575
      ExecProcProjectEfficiencyRefresh = 576
      ExecProcTimesheetKPIRefresh = 577
      DeleteOrphanFileRefs = 595
      SecurityRefresh = 596
      WebsiteActionNotification = 597
      ExecProcOvernight = 614
      ExecProcDBUserDeleteIsNotVerified = 688
      SQLTimeoutAlert = 703
    End Enum

    ''' <summary>
    ''' Five ids. AdminReadOnly (903) is far from Admin (534), and it is unrelated to
    ''' DBPermissionType.ReadOnly (2).
    ''' </summary>
    Public Enum DBSecurityGroup
      Admin = 534
      System = 535
      UniversalFullAccess = 536
      ProjectDelete = 623
      AdminReadOnly = 903
    End Enum

    ''' <summary>
    ''' These ids are separate from DBSecurityGroup: Admin is 1 here and 534 there, and System is 3
    ''' against 535.
    ''' </summary>
    Public Enum DBUserRole
      Admin = 1
      System = 3
      ''' <summary>
      ''' Value 2 has no member, so Client (4) follows System (3), and 1 is Admin.
      ''' </summary>
      Client = 4
    End Enum

    ''' <summary>
    ''' ClientInternal is 2 here, while DBUserRole.Client is 4, so a role and its role type are not
    ''' the same number.
    ''' </summary>
    Public Enum DBUserRoleType
      Internal = 1
      ClientInternal = 2
    End Enum

    ''' <summary>
    ''' Values are ids, not a ranking. Valid is 7, with pending states below it and locked states
    ''' above it. A test such as status &gt;= Valid also takes in Locked, Unauthorised and Inactive.
    ''' </summary>
    Public Enum DBUserStatus
      VerifyEmailPending = 1
      NotVerified = 2
      ''' <summary>
      ''' Three members carry PasswordResetEmailPending: 3, 5 and 9. A test for a pending reset
      ''' email by value must list all three. EndsWith("PasswordResetEmailPending") on the name
      ''' picks the same three.
      ''' </summary>
      PasswordResetEmailPending = 3
      TwoFactorEmailPending = 4
      ValidNoPasswordAndPasswordResetEmailPending = 5
      ValidNoPassword = 6
      Valid = 7
      ''' <summary>
      ''' Locked, LockedPasswordResetEmailPending and LockedUntilPasswordReset are 8, 9 and 10 and
      ''' adjacent, so a range from 8 to 10 selects exactly the three names that begin with Locked.
      ''' </summary>
      Locked = 8
      LockedPasswordResetEmailPending = 9
      LockedUntilPasswordReset = 10
      Unauthorised = 11
      Inactive = 12
      ''' <summary>
      ''' The names ending in EmailPending are 1, 3, 4, 5, 9 and 13, so no single range holds every
      ''' email-pending state.
      ''' </summary>
      SingleSignOnConfirmationEmailPending = 13
    End Enum

    ''' <summary>
    ''' Two members. Any other value, 0 included, is neither SQLServer nor WebOnly.
    ''' </summary>
    Public Enum DBUserType
      SQLServer = 1
      WebOnly = 2
    End Enum

    ''' <summary>
    ''' Self is 3, between USCompany and ForeignAffiliate, and Other is 5 and last.
    ''' </summary>
    Public Enum EmployerType
      ForeignEntity = 1
      USCompany = 2
      Self = 3
      ForeignAffiliate = 4
      Other = 5
    End Enum

    ''' <summary>
    ''' Ids run from 1 to 43 with only 3 and 6 unused. Every other number in that range has exactly
    ''' one member.
    ''' </summary>
    Public Enum ErrorType
      SQLException = 1
      SQLPerformance = 2
      AppCriticalError = 4
      WebMethodException = 5
      Login = 7
      JobError = 8
      SQLValidation = 9
      LoginValidation = 10
      WindowsMethodException = 11
      SQLRetrySuccess = 12
      ''' <summary>
      ''' DALError and DALValidation are adjacent, 13 and 14. Other pairs are not: SQLException is 1
      ''' and SQLValidation 9, and Login is 7 and LoginValidation 10.
      ''' </summary>
      DALError = 13
      DALValidation = 14
      SQLTimeout = 15
      CustomMethodDataError = 16
      CustomMethodException = 17
      CustomMethodCacheItemError = 18
      ScreenCriticalError = 19
      ScreenCacheItemError = 20
      ScreenDataError = 21
      ScreenProcResultError = 22
      CustomMethodProcResultError = 23
      MissingWebUID = 24
      MalwareIdentified = 25
      SecurityIssue = 26
      WebDALInitialised = 27
      Trace = 28 ' a successful call, logged with its timing
      ScreenRuntimeError = 29
      FileManagementError = 30
      WebApplicationException = 31
      WebServiceDataError = 32
      WebServiceCacheItemError = 33
      WebServiceProcResultError = 34
      WebServiceApplicationException = 35
      WebServiceAPIError = 36
      ''' <summary>
      ''' SecurityWebService codes 37 to 41 repeat the WebService codes 32 to 36 in the same order.
      ''' Each Security value is its plain WebService value plus 5, so WebServiceAPIError (36)
      ''' becomes SecurityWebServiceAPIError (41).
      ''' </summary>
      SecurityWebServiceDataError = 37
      SecurityWebServiceCacheItemError = 38
      SecurityWebServiceProcResultError = 39
      SecurityWebServiceApplicationException = 40
      SecurityWebServiceAPIError = 41
      MobileError = 42
      WindowsAppWarning = 43
    End Enum

    ''' <summary>
    ''' AllPending and AllNotCompleted are negative, so they never equal a single status. Completed
    ''' (2), CompletedWithWarnings (7) and CompletedWithErrors (8) are not adjacent. A range from 2
    ''' to 8 also takes in Cancelled, Missing and Queued.
    ''' </summary>
    Public Enum EventStatus
      AllPending = -2
      AllNotCompleted = -1
      ''' <summary>
      ''' Statuses that are neither finished nor failed, InProgress (1), Queued (6), Blocked (9) and
      ''' BlackoutTime (10), are not adjacent, so no single range selects them.
      ''' </summary>
      InProgress = 1
      Completed = 2
      ''' <summary>
      ''' AbortedWithCriticalError (3) sits between Completed (2) and Cancelled (4), which is one
      ''' reason a range from Completed upward mixes success with failure.
      ''' </summary>
      AbortedWithCriticalError = 3
      Cancelled = 4
      Missing = 5
      Queued = 6
      CompletedWithWarnings = 7
      CompletedWithErrors = 8
      Blocked = 9
      BlackoutTime = 10
    End Enum

    ''' <summary>
    ''' Four ids, 1 to 4, with no member at 0.
    ''' </summary>
    Public Enum EventType
      Schedule = 1
      Immediate = 2
      Local = 3
      Flagged = 4
    End Enum

    ''' <summary>
    ''' The three names match the US, NonUS and FEIE parts of the usp_GetTaxExpense list procedures
    ''' in DBProcData.
    ''' </summary>
    Public Enum ExpenseCategory
      USExpense = 1
      NonUSExpense = 2
      ''' <summary>
      ''' FEIEExpense is 3. DBChangeLogKey.TaxReturn_FEIEExpense (10910) shares part of the name but
      ''' is a separate id.
      ''' </summary>
      FEIEExpense = 3
    End Enum

    ''' <summary>
    ''' Two members, Required (1) and Filed (2). A value of 0 is neither.
    ''' </summary>
    Public Enum ExtensionStatus
      Required = 1
      Filed = 2
    End Enum

    ''' <summary>
    ''' Other is 9 and PersonalPension is 10, so Other is neither the last member nor the highest
    ''' value.
    ''' </summary>
    Public Enum FBARAccountType
      Bank = 1
      Brokerage = 2
      MutualFund = 3
      Pension = 4
      SIP = 5
      LifeInsurance = 6
      ''' <summary>
      ''' Value 8 has no member, so the next defined value after TPSA (7) is Other (9).
      ''' </summary>
      TPSA = 7
      Other = 9
      PersonalPension = 10
    End Enum

    ''' <summary>
    ''' Two members, Paid (1) and Accrued (2).
    ''' </summary>
    Public Enum FTCPaymentType
      Paid = 1
      Accrued = 2
    End Enum

    ''' <summary>
    ''' Ids run from 1 to 38 with 4, 9 and 27 unused. Each of those converts without error and
    ''' prints as digits.
    ''' </summary>
    Public Enum FileSubType
      IRAAccount = 1
      LastTaxFileYear = 2
      USPartnership = 3
      ''' <summary>
      ''' Health is 5 here, while DBChangeLogKey.TaxReturn_Health is 9208. Matching names across
      ''' these enums do not mean matching numbers.
      ''' </summary>
      Health = 5
      USStudentLoan = 6
      USEmployment = 7
      USRetirement = 8
      USSelfEmployment = 10
      USDividend = 11
      USInterest = 12
      USCapitalGainNonProperty = 13
      CapitalGainProperty = 14
      USMortgageInterest = 15
      DataSubmission = 16
      USPropertyMortgageInterest = 17
      IRSNotice1444 = 18
      NonUSTaxPaidDocument = 19
      FinCen114 = 20
      AdvanceChildTaxCredit = 21
      NonUSEmployment = 22
      USEmploymentStockOption = 23
      USUnemploymentBenefit = 24
      USGovtPayment = 25
      PropertyIncome = 26
      USStudentLoanExpense = 28
      HSADistribution = 29
      VirtualCurrency = 30
      OtherInfo = 31
      FFAStatement = 32
      PFICStatement = 33
      QEFStatement = 34
      ''' <summary>
      ''' HelpTextImage is 35 here, while FileType.HelpText is 2, so one cannot be derived from the
      ''' other.
      ''' </summary>
      HelpTextImage = 35
      NonUSEmploymentStockOption = 36
      TemplateFile = 37
      QualifiedHealthPlan = 38
    End Enum

    ''' <summary>
    ''' TemplateFile is 3 here and 37 in FileSubType. TaxReturnFile is 1 here and 9147 in
    ''' DBChangeLogKey.
    ''' </summary>
    Public Enum FileType
      TaxReturnFile = 1
      HelpText = 2
      TemplateFile = 3
    End Enum

    ''' <summary>
    ''' Single is 1 here but 2 in MaritalStatus, and Widowed is 5 here against 3 there. The two
    ''' types must not be converted through their numbers. The three MarriedFilingSeparately members
    ''' are 3, 7 and 8, which are not adjacent, so one range test cannot select just those three.
    ''' </summary>
    Public Enum FilingStatus
      ''' <summary>
      ''' The brackets escape the keyword Single.
      ''' </summary>
      [Single] = 1
      MarriedFilingJointly = 2
      MarriedFilingSeparatelyItemized = 3
      HeadOfHousehold = 4
      Widowed = 5
      ''' <summary>
      ''' ToBeReviewed is 6 here, 4 in ForeignTaxStatus and 3 in both ResidenceStatus and
      ''' TaxCreditStatus. A shared name does not carry a shared value.
      ''' </summary>
      ToBeReviewed = 6
      MarriedFilingSeparatelyNotItemized = 7
      MarriedFilingSeparatelySpouseNotFiling = 8
    End Enum

    ''' <summary>
    ''' FTCandFEIE (3) equals FEIE Or FTC numerically, but the type has no Flags attribute.
    ''' ToBeReviewed Or FEIE is 5, which names no member.
    ''' </summary>
    Public Enum ForeignTaxStatus
      ''' <summary>
      ''' A test for value equal to FEIE misses FTCandFEIE (3). Any code that must cover every
      ''' status with FEIE has to accept both 1 and 3, and the same holds for FTC with 2 and 3.
      ''' </summary>
      FEIE = 1
      FTC = 2
      FTCandFEIE = 3
      ToBeReviewed = 4
    End Enum

    ''' <summary>
    ''' No is 3 here, as in HSACoverageType and LivedWith, but 2 in YNAnswer and TaxCreditStatus.
    ''' Answers only compare correctly within one type.
    ''' </summary>
    Public Enum Form1099AnswerType
      YesForAll = 1
      ''' <summary>
      ''' YesForAll and YesForSome are 1 and 2. A test of value at most 2 takes both yes answers and
      ''' leaves out No, but it also takes in 0.
      ''' </summary>
      YesForSome = 2
      No = 3
    End Enum

    ''' <summary>
    ''' Yes is 1, and the two No members are 2 and 3. Any defined value above 1 is a no, unlike
    ''' YNAnswer, where 3 is Unsure.
    ''' </summary>
    Public Enum Form5471FiledType
      Yes = 1
      NoOpenedThisTaxYear = 2
      NoDidNotKnow = 3
    End Enum

    ''' <summary>
    ''' Corporation is 1 and Partnership is 2. GiftType.FromCorp is 3, and it is a different type.
    ''' </summary>
    Public Enum GiftCorpType
      Corporation = 1
      Partnership = 2
    End Enum

    ''' <summary>
    ''' These are the same three kinds as the TaxGift_FromPerson, TaxGift_ToPerson and
    ''' TaxGift_FromCorp keys in DBChangeLogKey. Those keys have their own numbers (10921, 10922 and
    ''' 10920), and FromCorp comes first there but last here.
    ''' </summary>
    Public Enum GiftType
      FromPerson = 1
      ToPerson = 2
      FromCorp = 3
    End Enum

    ''' <summary>
    ''' The two yes members are 1 and 2 and No is 3, the same layout as Form1099AnswerType and
    ''' LivedWith. The numbers line up, but each value still belongs to its own type.
    ''' </summary>
    Public Enum HSACoverageType
      YesSelf = 1
      YesFamily = 2
      No = 3
    End Enum

    ''' <summary>
    ''' Traditional is 1 and Roth is 2. A value of 0 is neither.
    ''' </summary>
    Public Enum IRAType
      Traditional = 1
      Roth = 2
    End Enum

    ''' <summary>
    ''' CashISAAndShareISA is 4. It is not CashISA Or ShareISA, because 1 Or 2 is 3, and 3 is
    ''' NotSure. The type has no Flags attribute, so members are not meant to be combined bit by
    ''' bit.
    ''' </summary>
    Public Enum ISAType
      CashISA = 1
      ShareISA = 2
      ''' <summary>
      ''' NotSure is 3 here, as in SpouseDeduction, but the two types are separate.
      ''' </summary>
      NotSure = 3
      CashISAAndShareISA = 4
    End Enum

    ''' <summary>
    ''' NoIdentification is 3. An unset field holds 0, which is not NoIdentification, so only 3
    ''' records that answer.
    ''' </summary>
    Public Enum IdentityType
      DriversLicense = 1
      StateID = 2
      NoIdentification = 3
    End Enum

    ''' <summary>
    ''' Other is 8 and Furnitures is 9, so Other is not the highest value.
    ''' </summary>
    Public Enum ImprovementType
      Roof = 1
      Kitchen = 2
      Bathroom = 3
      Flooring = 4
      Landscaping = 5
      Appliance = 6
      HVAC = 7
      Other = 8
      Furnitures = 9
    End Enum

    ''' <summary>
    ''' Other is 14, with GrossIncome (15) and StockOption (16) after it.
    ''' </summary>
    Public Enum IncomeType
      BaseSalary = 1
      Bonus = 2
      MaternityPaternityPay = 3
      TravelAllownance = 4
      UnsocialHoursAllowance = 5
      OvertimePay = 6
      HolidayBonus = 7
      HolidayPay = 8
      HomeLeaveFlight = 9
      HousingAllowance = 10
      EmployerHousingValue = 11
      EndOfServiceBenefit = 12
      Misc = 13
      Other = 14
      ''' <summary>
      ''' GrossIncome and StockOption follow Other, so a range from BaseSalary to Misc, 1 to 13,
      ''' leaves out Other, GrossIncome and StockOption.
      ''' </summary>
      GrossIncome = 15
      StockOption = 16
    End Enum

    ''' <summary>
    ''' MetKPI (3) sits between the two Exceeded members (1 and 2) and WithinKPIByLargeMargin (4). A
    ''' test of value at most MetKPI takes the three members whose names say the KPI was met or
    ''' exceeded.
    ''' </summary>
    Public Enum KPIReportStatus
      ExceededKPIByLargeMargin = 1
      ExceededKPIBySmallMargin = 2
      MetKPI = 3
      WithinKPIByLargeMargin = 4
    End Enum

    ''' <summary>
    ''' FileSubType.LastTaxFileYear is 2, the same number as Never here, and
    ''' DBChangeLogKey.TaxReturn_LastTaxFileYear is 9263. None of these can be cast into the others.
    ''' </summary>
    Public Enum LastTaxFileYearType
      LastYear = 1
      Never = 2
      Other = 3
    End Enum

    ''' <summary>
    ''' Two members. FBARAccountType.LifeInsurance (6) is a separate type with its own number.
    ''' </summary>
    Public Enum LifeInsuranceType
      Term = 1
      WholeLife = 2
    End Enum

    ''' <summary>
    ''' AllYear and PartYear are 1 and 2, so a test of value less than No takes both and also 0.
    ''' </summary>
    Public Enum LivedWith
      AllYear = 1
      PartYear = 2
      No = 3
    End Enum

    Public Enum MaritalStatus
      ''' <summary>
      ''' Married is 1 here, while FilingStatus 1 is Single. Converting MaritalStatus.Married
      ''' through Integer to FilingStatus therefore gives Single, and Other (4) would give
      ''' HeadOfHousehold.
      ''' </summary>
      Married = 1
      ''' <summary>
      ''' The brackets escape the keyword Single; this member is 2, not 1 as in FilingStatus.
      ''' </summary>
      [Single] = 2
      Widowed = 3
      Other = 4
    End Enum

    ''' <summary>
    ''' American and AmericanWithDualNationality are 1 and 2, so a test of value at most 2 takes
    ''' both American members. Other is 3.
    ''' </summary>
    Public Enum NationalityType
      American = 1
      AmericanWithDualNationality = 2
      Other = 3
    End Enum

    ''' <summary>
    ''' Other is 3, with PriorYearBalance (4) after it.
    ''' </summary>
    Public Enum PaymentBasisType
      EstimatedTaxes = 1
      ExtensionPayment = 2
      Other = 3
      PriorYearBalance = 4
    End Enum

    ''' <summary>
    ''' Equal is 1 and the two comparisons are 2 and 3, so a test for a value above 1 covers both
    ''' unequal cases.
    ''' </summary>
    Public Enum PensionContributionType
      Equal = 1
      MoreThanEmployer = 2
      LessThanEmployer = 3
    End Enum

    ''' <summary>
    ''' Two members, DefinedBenefit (1) and DefinedContribution (2).
    ''' </summary>
    Public Enum PensionType
      DefinedBenefit = 1
      DefinedContribution = 2
    End Enum

    ''' <summary>
    ''' The four names match the verbs that follow usp_ and any area part in the DBProcData names.
    ''' </summary>
    Public Enum ProcType
      ''' <summary>
      ''' The brackets escape the keyword Get; the member's name is GET.
      ''' </summary>
      [GET] = 1
      SAVE = 2
      PROCESS = 3
      ''' <summary>
      ''' DELETE is 4 and has no alias. ChangeLogType.D is 3, which here is PROCESS, so a change log
      ''' action cast to ProcType does not land on DELETE.
      ''' </summary>
      DELETE = 4
      ' The change log actions some silos pass as a ProcType
      INSERT = 1
      UPDATE = 2
    End Enum

    ''' <summary>
    ''' Ids run from 1 to 25 with no gaps. Three names carry an Is prefix,
    ''' IsNonUSInterestAndDividend (5), IsForeignCorporation (20) and IsTransitionTax (21), and the
    ''' rest do not.
    ''' </summary>
    Public Enum ProjectComplexityType
      EmploymentIncome = 1
      EmploymentStockOption = 2
      ItemizedDeduction = 3
      USInterestAndDividend = 4
      IsNonUSInterestAndDividend = 5
      SelfEmployment = 6
      USCapitalGain = 7
      NonUSCapitalGain = 8
      USCapitalGainProperty = 9
      NonUSCapitalGainProperty = 10
      NonUSMortgageSettlement = 11
      TaxProperty = 12
      USPartnership = 13
      USRetirement = 14
      USGovtPayment = 15
      StateFiling = 16
      FBAR = 17
      FATCAAsset = 18
      ForeignTrust = 19
      IsForeignCorporation = 20
      IsTransitionTax = 21
      PFIC = 22
      Form8858 = 23
      SupportingDocumentLength = 24
      Miscellaneous = 25
    End Enum

    Public Enum ProjectQualityStatus
      InProgress = 1
      ToDo = 2
      Complete = 3
      NotAssessable = 4
      NotRequired = 5
    End Enum

    ''' <summary>
    ''' Three members, 1 to 3. NonUSProvider is 3 and is the only member not named for the US.
    ''' </summary>
    Public Enum ProviderType
      USCorporation = 1
      USIndividual = 2
      NonUSProvider = 3
    End Enum

    ''' <summary>
    ''' FileUploadReq (4) is above Complete (3), so a test of value at least Complete also takes in
    ''' FileUploadReq.
    ''' </summary>
    Public Enum QuestionStatus
      NotStarted = 1
      InProgress = 2
      Complete = 3
      FileUploadReq = 4
    End Enum

    ''' <summary>
    ''' CCHAxcess is 4 here and 5 in RemoteServerType. Members of one type are not valid values of
    ''' the other.
    ''' </summary>
    Public Enum RemoteServer
      MainEmail = 1
      CCHAxcess = 4
      ''' <summary>
      ''' Values 2, 3 and 5 have no member. The email servers are MainEmail 1, EngagementLetterEmail
      ''' 6, ETOEmail 8 and EUSTEmail 9. ETO and EUST are also WorkflowType members, 2 and 1.
      ''' </summary>
      EngagementLetterEmail = 6
      BlobStorage = 7
      ETOEmail = 8
      EUSTEmail = 9
    End Enum

    ''' <summary>
    ''' Ids run from 1 to 9 with 6 and 8 unused. Blob is 2 here, while RemoteServer.BlobStorage is
    ''' 7, which in this type is WebSite.
    ''' </summary>
    Public Enum RemoteServerType
      FTP = 1
      Blob = 2
      Email = 3
      SecurityWebService = 4
      CCHAxcess = 5
      WebSite = 7
      SFTP = 9
    End Enum

    ''' <summary>
    ''' BFR is 1 here. DBChangeLogKey.TaxReturn_BFR is 9233, a separate id that shares the name.
    ''' </summary>
    Public Enum ResidenceStatus
      BFR = 1
      PPT = 2
      ToBeReviewed = 3
      NA = 4
    End Enum

    ''' <summary>
    ''' Req (3) is above Fail (2), so a test of value greater than Pass takes in both Fail and Req.
    ''' </summary>
    Public Enum ReviewStatus
      Pass = 1
      Fail = 2
      Req = 3
    End Enum

    ''' <summary>
    ''' FBARAccountType.SIP is also 5, but the types are separate, and here 5 is Other.
    ''' </summary>
    Public Enum SIPType
      RRSP = 1
      RDSP = 2
      LIRA = 3
      RRIF = 4
      Other = 5
    End Enum

    ''' <summary>
    ''' Received, NotAvailable and WillNotReceive are 1 to 3. The blank lines inside the block carry
    ''' no meaning.
    ''' </summary>
    Public Enum ScheduleK1AvailabilityType

      Received = 1
      NotAvailable = 2
      WillNotReceive = 3

    End Enum

    ''' <summary>
    ''' Two members. A value of 0 is neither.
    ''' </summary>
    Public Enum Sex
      Male = 1
      Female = 2
    End Enum

    ''' <summary>
    ''' Three members, 1 to 3. AccountOwnershipType.IsSignatureAuthority is 6, in a different type,
    ''' and is not one of these values.
    ''' </summary>
    Public Enum SignatureAuthorityRefType
      SSNorITIN = 1
      EIN = 2
      Foreign = 3
    End Enum

    ''' <summary>
    ''' NotSure (3) follows Standard (1) and Itemized (2), so the two definite answers are the
    ''' values below 3.
    ''' </summary>
    Public Enum SpouseDeduction
      Standard = 1
      Itemized = 2
      NotSure = 3
    End Enum

    ''' <summary>
    ''' Spouse is 2 here and 14 in TaxRelationship.
    ''' </summary>
    Public Enum TSJType
      Taxpayer = 1
      Spouse = 2
      ''' <summary>
      ''' Joint is 3, after Taxpayer and Spouse, so a test of value less than Joint takes the two
      ''' single-person members and also 0.
      ''' </summary>
      Joint = 3
    End Enum

    ''' <summary>
    ''' IRS is 1, USState 2 and NonUS 3. DBChangeLogKey orders the same three TaxPayment keys as
    ''' IRS, NonUS and USState, 10917 to 10919, so the positions do not match here.
    ''' </summary>
    Public Enum TaxAuthorityType
      IRS = 1
      USState = 2
      NonUS = 3
    End Enum

    ''' <summary>
    ''' Yes and No are 1 and 2, as in YNAnswer, but 3 is ToBeReviewed here and Unsure there.
    ''' </summary>
    Public Enum TaxCreditStatus
      Yes = 1
      No = 2
      ToBeReviewed = 3
    End Enum

    ''' <summary>
    ''' ZalvoNix (1) and ZalneTia (5) are not adjacent. Another, Myself and Other lie between them.
    ''' </summary>
    Public Enum TaxFileBy
      ZalvoNix = 1
      Another = 2
      Myself = 3
      Other = 4
      ZalneTia = 5
    End Enum

    ''' <summary>
    ''' Two members, Payment (1) and Refund (2).
    ''' </summary>
    Public Enum TaxPaymentType
      Payment = 1
      Refund = 2
    End Enum

    ''' <summary>
    ''' Values are not month numbers. Jan to Mar are 1 to 3, but 4, 5 and 6 are the ranges AprToDec,
    ''' JanToDec and JanToMar. From April on, each single month is its month number plus 3: May (5)
    ''' is 8 and Dec (12) is 15. Casting a month number therefore gives the wrong member from month
    ''' 4 on: 4 becomes AprToDec and 12 becomes Sep.
    ''' </summary>
    Public Enum TaxPeriod
      Jan = 1
      Feb = 2
      Mar = 3
      AprToDec = 4
      JanToDec = 5
      JanToMar = 6
      ''' <summary>
      ''' For single months from April on, the month number is the value minus 3: Apr (7) is month 4
      ''' and Sep (12) is month 9. Values 1 to 3 map straight to January to March.
      ''' </summary>
      Apr = 7
      May = 8
      Jun = 9
      Jul = 10
      Aug = 11
      Sep = 12
      Oct = 13
      Nov = 14
      Dec = 15
      ''' <summary>
      ''' The two ranges tied to employment dates are 16 and 17, after Dec. The range members are
      ''' therefore 4 to 6 and 16 to 17, not one block.
      ''' </summary>
      JanToEmploymentEndDate = 16
      EmploymentStartDateToDec = 17
    End Enum

    ''' <summary>
    ''' ISA is 3 here, while ISAType is a separate enum whose 3 is NotSure.
    ''' </summary>
    Public Enum TaxPreferredSavingsAccountType
      TFSA = 1
      RESP = 2
      ISA = 3
      Other = 4
    End Enum

    ''' <summary>
    ''' Values start at 2. Neither 1 nor 15 has a member, and Other is 16.
    ''' </summary>
    Public Enum TaxRelationship
      Fosterchild = 2
      Grandchild = 3
      Grandparent = 4
      Parent = 5
      Brother = 6
      Sister = 7
      Aunt = 8
      Uncle = 9
      Nephew = 10
      Niece = 11
      Son = 12
      Daughter = 13
      Spouse = 14
      Other = 16
    End Enum

    ''' <summary>
    ''' IsAllNotComplete is -1, below every single status, so it equals none of them. Cancelled is
    ''' 2, between Open and Complete, so status &lt;= Complete also takes in Cancelled. Rejected (4)
    ''' and the review states 5 to 9 all lie above Complete.
    ''' </summary>
    Public Enum TaxReturnStatus
      IsAllNotComplete = -1
      Open = 1
      Cancelled = 2
      Complete = 3
      Rejected = 4
      FFEligibilityReview = 5
      FrontLoadReviewRequired = 6
      FrontLoadReviewPassed = 7
      InFrontLoadReview = 8
      ProformaPending = 9
    End Enum

    ''' <summary>
    ''' MasterV2 is 4, so the version in a member's name is not its value.
    ''' </summary>
    Public Enum TaxReturnType
      MasterV1 = 1
      MasterV2 = 4
    End Enum

    ''' <summary>
    ''' Value 3 has no member, so OtherLeave (4) follows SickLeave (2) with a gap, and PublicHoliday
    ''' is 5.
    ''' </summary>
    Public Enum TeamLeaveType
      AnnualLeave = 1
      SickLeave = 2
      OtherLeave = 4
      PublicHoliday = 5
    End Enum

    ''' <summary>
    ''' Ids run from 1 to 10 with no gaps. TeamRole.Admin (7) is a different value from
    ''' DBUserRole.Admin (1) and DBSecurityGroup.Admin (534).
    ''' </summary>
    Public Enum TeamRole
      TaxContactCoordinator = 1
      Frontloader = 2
      Preparer = 3
      Reviewer = 4
      Signer = 5
      WorkflowManager = 6
      Admin = 7
      SeniorAdmin = 8
      Salesperson = 9
      TaxSupportTeam = 10
    End Enum

    ''' <summary>
    ''' One member, EXPATXMLExport, at 22. Every other value is undefined.
    ''' </summary>
    Public Enum TemplateType
      EXPATXMLExport = 22
    End Enum

    ''' <summary>
    ''' Four members, 1 to 4. Unassigned is 2, between Operations and Marketing.
    ''' </summary>
    Public Enum TimesheetSubType
      Operations = 1
      Unassigned = 2
      Marketing = 3
      LearningAndDevelopment = 4
    End Enum

    ''' <summary>
    ''' Missing is 3 here and 5 in EventStatus.
    ''' </summary>
    Public Enum TimesheetType
      Project = 1
      InternalTask = 2
      Missing = 3
    End Enum

    ''' <summary>
    ''' Ids run from 1 to 31 with no gaps. After Red (3), the values go on with Blue and Yellow, so
    ''' a test of value at least Red does not select only red.
    ''' </summary>
    Public Enum TrafficLight
      Green = 1
      Amber = 2
      Red = 3
      Blue = 4
      Yellow = 5
      White = 6
      Grey = 7
      DarkGrey = 8
      Purple = 9
      Brown = 10
      Black = 11
      GreyedOut = 12
      Cyan = 13
      LightPurple = 14
      DarkBlue = 15
      Teal = 16
      DarkGreen = 17
      Magenta = 18
      Salmon = 19
      Pink = 20
      Orange = 21
      RoyalBlue = 22
      DarkBrown = 23
      LightGreen = 24
      DarkPurple = 25
      PaleBlue = 26
      Turquoise = 27
      LightCyan = 28
      LightTurquoise = 29
      LightBrown = 30
      LightBlue = 31
    End Enum

    ''' <summary>
    ''' Email is 1 here and 3 in RemoteServerType, so the two are not interchangeable.
    ''' </summary>
    Public Enum TwoFactorType
      Email = 1
      AuthenticatorApp = 2
    End Enum

    ''' <summary>
    ''' Values are not in alphabetical order of the codes. DC is 9, between DE and FL, and HI is 51,
    ''' after WY. Ordering by value is therefore not ordering by code. IN, ME, OR and AS are
    ''' bracketed because they are VB keywords.
    ''' </summary>
    Public Enum USState
      AL = 1
      AK = 2
      AZ = 3
      AR = 4
      CA = 5
      CO = 6
      CT = 7
      DE = 8
      DC = 9
      FL = 10
      GA = 11
      ID = 12
      IL = 13
      [IN] = 14
      IA = 15
      KS = 16
      KY = 17
      LA = 18
      [ME] = 19
      MD = 20
      MA = 21
      MI = 22
      MN = 23
      MS = 24
      MO = 25
      MT = 26
      NE = 27
      NV = 28
      NH = 29
      NJ = 30
      NM = 31
      NY = 32
      NC = 33
      ND = 34
      OH = 35
      OK = 36
      [OR] = 37
      PA = 38
      RI = 39
      SC = 40
      SD = 41
      TN = 42
      TX = 43
      UT = 44
      VT = 45
      VA = 46
      WA = 47
      WV = 48
      WI = 49
      WY = 50
      HI = 51
      ''' <summary>
      ''' Values 1 to 51 are the fifty states and DC, and AA to VI are 52 to 61. A test of value at
      ''' most 51 takes the states with DC and leaves out the ten codes that follow.
      ''' </summary>
      AA = 52
      AE = 53
      AP = 54
      [AS] = 55
      FM = 56
      GU = 57
      MH = 58
      MP = 59
      PR = 60
      VI = 61
    End Enum

    ''' <summary>
    ''' AllNotComplete and AllWorkable are negative, so they match no single status. The other
    ''' members are ids, and their size carries no order.
    ''' </summary>
    Public Enum WorkflowStatus
      AllNotComplete = -2
      AllWorkable = -1
      ''' <summary>
      ''' Values 39 and 41 to 57 have no member. DeliveredForEFiling (37) and
      ''' DeliveredForPaperFiling (58) are far apart.
      ''' </summary>
      DeliveredForEFiling = 37
      EFileConsentFormRecieved = 38
      EFiled = 40
      DeliveredForPaperFiling = 58
    End Enum

    ''' <summary>
    ''' Ids run 1 to 3 and then 7 to 11, with nothing at 4 to 6. EUST and ETO also name email
    ''' members of RemoteServer.
    ''' </summary>
    Public Enum WorkflowType
      EUST = 1
      ETO = 2
      FF = 3
      Advisory = 7
      Notice = 8
      SS4 = 9
      TaxBriefing = 10
      Training = 11
    End Enum

    ''' <summary>
    ''' Two members, MonFri (1) and SunThu (2). A value of 0 is neither.
    ''' </summary>
    Public Enum WorkPattern
      MonFri = 1
      SunThu = 2
    End Enum

    ''' <summary>
    ''' Unsure is 3, after No, so a test of value at most No takes both definite answers and also 0.
    ''' </summary>
    Public Enum YNAnswer
      Yes = 1
      No = 2
      Unsure = 3
    End Enum

  End Module

End Namespace
