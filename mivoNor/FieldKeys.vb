''' <summary>
''' Assigns a fixed integer key to each survey, tree, work and history field, grouped by hundreds:
''' 1xx site and survey details, 2xx survey task, 3xx tree details, risk, arboriculture and
''' location, 4xx tree work and 5xx history, with Attribute at 899 and Photos at 999. Every member
''' has an explicit value, so a member's number comes from its assignment, not from its place in the
''' list.
''' </summary>
Public Enum FieldKeys
  ''' <summary>
  ''' Zero is the default for any FieldKeys variable never assigned, so such a variable reads as
  ''' Unknown.
  ''' </summary>
  Unknown = 0

  'SURVEY DETAILS
  SurveyType = 100
  SiteName = 101
  Address1 = 102
  Address2 = 103
  Address3 = 104
  Address4 = 105
  PostCode = 106
  SiteRiskRating = 107
  ResponsibleTeam = 108
  Organisation = 109
  SoilType = 110
  IsConservationArea = 111
  SiteLocation = 112
  SiteLocationNotes = 113
  GridReference = 114

  ''' <summary>
  ''' Numbers 115 to 120 are unassigned, so converting one of them to FieldKeys gives a value
  ''' matching no named member.
  ''' </summary>
  TPOs = 121
  ConservationAreas = 122

  'SURVEY TASK
  SurveyDate = 201
  SurveyDateTo = 202
  SurveyedByUser = 203
  InstructionDate = 204
  Weather = 205
  LeafType = 206
  JobNo = 207

  'TREE DETAILS
  TreeNo = 301
  TreeNo2 = 302
  TreeCount = 303
  TPO = 304
  TPODate = 305
  TPOApplications = 306
  TagNo = 307
  TreeReference = 308
  TreeGUID = 309

  'TREE RISK
  TreeRiskRating = 310
  ''' <summary>
  ''' Risk keys, like the arboriculture keys below, carry on in the 3xx range after TreeGUID.
  ''' </summary>
  Target = 311
  TreeRiskZone = 312

  'TREE ARBORICULTURE
  Species = 313
  UltimateHeight = 314
  ProbableAge = 315
  WaterDemand = 316
  NumberOfBroadleaves = 317
  NumberOfConifers = 318
  RadialCrownSpread = 319
  Monolith = 320
  NoCrown = 321
  CanopyIncursionPercentage = 322
  CanopyIncursions = 323
  CrownBreakHeight = 324
  CrownBreakDirection = 325
  CrownClearance = 326
  Age = 327
  AgeCategory = 328
  Ownership = 329
  LiveCrownRatio = 330
  DistanceToBuilding = 331
  DistanceToTarget = 332
  Physiology = 333
  PhysiologyStem = 334
  PhysiologyBasal = 335
  Category = 336
  SubCategory = 337
  JustifiableRemoval = 338
  Structural = 339
  Potential = 340
  Conservation = 341
  Historical = 342
  Commemorative = 343
  CulturalValue = 344
  Offsite = 345
  KeyArboriculturalFeatures = 346
  GroundCover = 347
  CrownMissing = 348
  CrownDieback = 349
  CrownLightExposure = 350
  SafeRemainingLifeExpectancy = 351
  IsRestrictedRooting = 352
  RPAIncursionPercentage = 353
  RPAIncursions = 354
  BatRoostPotential = 355
  ''' <summary>
  ''' SoilCondition is 376 though listed before Quality at 356, because listing order has no effect.
  ''' VB accepts duplicate enum values, so a new member must use an unused number or it compares
  ''' equal to an existing one.
  ''' </summary>
  SoilCondition = 376
  Quality = 356
  LandscapeValue = 357
  RiskComments = 358
  FailurePotential = 359
  RiskSize = 360
  RiskTarget = 361
  ISARiskScore = 362
  ReInspectionDate = 363
  ReInspectionComments = 364
  Trunks = 365
  RPA = 366
  GroupRPADistance = 367
  IsOverIvy = 368
  IsEstimated = 369
  NoOfStems = 370
  DBHHeight = 371
  Compass = 372
  Heights = 373
  HeightsToLive = 374
  Comment = 375
  TreeData = 377
  SurveyData = 378
  PestAndDisease = 379
  'TREE LOCATION
  Location = 390
  Locations = 391
  LocationsFromTo = 393
  GPSOffset = 394

  'TREE WORK
  WorkPriority = 403
  WorkRequiredByDate = 404
  RecommendedStart = 405
  AgreedStartDate = 406
  ActualStartDate = 407
  WorkCompletedDate = 408
  Contractor = 409
  Work = 410
  EstimatedTimeHours = 411
  EstimatedCosts = 412
  ActualTimeHours = 413
  IsFixedTimeCharge = 414
  FixedTimeCharge = 415
  ExpensesNotes = 416
  EstimatedExpenseCosts = 417
  ActualExpenseCosts = 418
  ExpenseCharge = 419
  WorksComments = 420
  CompletionComments = 421
  WorkPurpose = 422
  WorkRepeatOption = 423

  'TREE HISTORY
  LastSurveyDate = 501
  TreeStatus = 502
  TreePlanted = 505
  CAVATValue = 503
  TreeVolume = 504
  TreeSize = 506
  History = 507
  Attribute = 899
  Photos = 999
End Enum
