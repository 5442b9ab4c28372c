-- The survey database (AnnualSurveyPRIRIFEN2021.mdb, a SQLite file): every table the program uses, the lst_YesNo rows
-- and the first user, Administrator, whose password admin is stored encoded for usercode 1 as modEncryption does.
CREATE TABLE GlobalSec (            -- column ORDER matters: Fields(3)=SystemAdmin, (4)=SystemUser, (5)=CaptureID
  UserCode      INTEGER PRIMARY KEY,
  UserName      TEXT COLLATE NOCASE NOT NULL,
  UserPassword  TEXT NOT NULL,
  SystemAdmin   BOOLEAN NOT NULL DEFAULT 0,
  SystemUser    BOOLEAN NOT NULL DEFAULT 0,
  CaptureID     INTEGER NOT NULL DEFAULT 1
);
CREATE TABLE DataLogTable (SYear TEXT, UserName TEXT, UserCode INTEGER, DataTable TEXT, NatEmis DOUBLE, EntryDate DATETIME);
CREATE TABLE lst_YesNo (YesNoCD INTEGER PRIMARY KEY, Answer TEXT);
CREATE TABLE tbl_General_Information (
  NatEMIS DOUBLE PRIMARY KEY, ProvinceCD INTEGER, Centres_Name TEXT COLLATE NOCASE, HostCentre_EmisNo DOUBLE,
  AccommodationType INTEGER, CentreType INTEGER, BuildingOwnership INTEGER,
  Region TEXT, District TEXT, Circuit TEXT, ClosestTown TEXT, Distance DOUBLE,
  Physical_Street TEXT, Physical_Building TEXT, Physical_Streetnumber TEXT, Physical_Town TEXT, Physical_Code TEXT,
  Postal_Office TEXT, Postal_Bag TEXT, Postal_Box TEXT, Postal_Town TEXT, Postal_Code TEXT,
  Telephone_Number TEXT, TeleFax_Number TEXT, Telephone_HomeNumber TEXT, CellPhone TEXT,
  Municipality TEXT, Email TEXT, YearUpdated TEXT, CentreManager TEXT,
  InternetAccess INTEGER, AdminComputer INTEGER, PedagogicalComputer INTEGER, ComputerCount INTEGER,
  Longitude DOUBLE, Latitude DOUBLE,
  Electricity INTEGER, ImprovedToilets INTEGER, ToiletsMale INTEGER, ToiletsFemale INTEGER,
  UsableMale INTEGER, UsableFemale INTEGER, DrinkingWater INTEGER, Handwashing INTEGER,
  AdaptedInfrastructure INTEGER, LifeSkills INTEGER
);
CREATE TABLE tbl_StaffCount (NatEMIS DOUBLE, StaffCategoryCD INTEGER, GenderCD INTEGER, RemunerationCD INTEGER,
  DurationCD INTEGER, AppointmentNatureCD INTEGER, DataYear INTEGER, Quantity INTEGER, CaptureCD INTEGER);
CREATE TABLE tbl_Educator_Information (            -- updatable recordset (AddNew/Update): keep rowid
  NatEmis DOUBLE, DataYear INTEGER, IDNumber TEXT COLLATE NOCASE, ProvinceCD INTEGER, CaptureCD INTEGER,
  Category INTEGER, Title TEXT, Surname TEXT, Initials TEXT, Citizenship INTEGER, CitizenshipCountry TEXT,
  PersalNo DOUBLE, EmployeeNumber DOUBLE, DateOfBirth TEXT, SACE TEXT, RaceCD INTEGER, Cellphone TEXT,
  Telephone_Home TEXT, HomeLanguageCD INTEGER, GenderCD INTEGER, DisabilityCD INTEGER, DisabilityOther TEXT,
  ActualCategoryCD INTEGER, NatureOfAppointmentCD INTEGER, AppointmentDurationCD INTEGER, RemunerationCD INTEGER,
  ICTUsage INTEGER, ActiveStatus BOOLEAN DEFAULT 0,
  QualificationCategory INTEGER DEFAULT 0, MathematicsQualified INTEGER DEFAULT 0, NaturalScienceQualified INTEGER DEFAULT 0
);
CREATE TABLE tbl_Educator_Training (NatEmis DOUBLE, IDNumber TEXT COLLATE NOCASE, CaptureCD INTEGER, DataYear INTEGER,
  CourseName TEXT, CourseHours DOUBLE, CourseProvider TEXT, Own INTEGER, Department INTEGER);
CREATE TABLE tbl_Educator_QualificationTypes (NatEMIS DOUBLE, DataYear INTEGER, IDNumber TEXT COLLATE NOCASE, QualificationCD INTEGER);
CREATE TABLE tbl_Satellite_Information (
  SatelliteNumber INTEGER PRIMARY KEY AUTOINCREMENT,
  MainCentreNumber DOUBLE, ProvinceCD INTEGER, Satellite_Name TEXT COLLATE NOCASE,
  AccommodationCD INTEGER, BuildingOwnershipCD INTEGER, District TEXT, NearestTown TEXT, NearestTownDist DOUBLE,
  Physical_Building TEXT, Physical_Streetnumber TEXT, Physical_Street TEXT, Physical_Town TEXT, Physical_Code TEXT,
  Postal_Box TEXT, Postal_Bag TEXT, Postal_Office TEXT, Postal_Town TEXT, Postal_Code TEXT,
  Telephone_Number TEXT, ManagerTelephone_Number TEXT, ManagerCellphone_Number TEXT,
  Email TEXT, Municipality TEXT, YearUpdated TEXT, SatelliteManager TEXT,
  MainCentreManager TEXT, MainCentreTelephone TEXT, MainCentreMngrTelephone TEXT, MainCentreMngrCellphone TEXT, MainCentreEmail TEXT,
  AdminComputer INTEGER, InternetAccess INTEGER, PedagogicalInternet INTEGER, PedagogicalComputer INTEGER, ComputerCount INTEGER,
  Longitude DOUBLE, Latitude DOUBLE
);
CREATE TABLE tbl_Satellite_Time     (SatelliteNumber INTEGER, CaptureCD INTEGER, ProvinceCD INTEGER, TimeOperationalCD INTEGER, Answer INTEGER, DataYear INTEGER);
CREATE TABLE tbl_Satellite_Duration (SatelliteNumber INTEGER, CaptureCD INTEGER, ProvinceCD INTEGER, DaysOperational DOUBLE, HoursOperational DOUBLE, DataYear INTEGER);
CREATE TABLE tbl_Satellite_Fee      (SatelliteNumber INTEGER, CaptureCD INTEGER, ProvinceCD INTEGER, LevelCD INTEGER, Fee DOUBLE, DataYear INTEGER);
CREATE TABLE tbl_Time_Operational     (NatEMIS DOUBLE, CaptureCD INTEGER, ProvinceCD INTEGER, TimeOperationalCD INTEGER, Answer INTEGER, DataYear INTEGER);
CREATE TABLE tbl_Duration_Operational (NatEMIS DOUBLE, CaptureCD INTEGER, ProvinceCD INTEGER, DaysOperational DOUBLE, HoursOperational DOUBLE, DataYear INTEGER);
CREATE TABLE tbl_Annual_Fee           (NatEMIS DOUBLE, CaptureCD INTEGER, ProvinceCD INTEGER, LevelCD INTEGER, Fee DOUBLE, DataYear INTEGER);
CREATE TABLE tbl_CentreManagement     (NatEmis DOUBLE, CaptureCD INTEGER, DataYear INTEGER);   -- other columns unknown
CREATE TABLE tbl_Learner_Enrolled             (NatEMIS DOUBLE, CaptureCD INTEGER, ProvinceCD INTEGER, LevelCD INTEGER, GenderCD INTEGER, Quantity INTEGER, DataYear INTEGER);
CREATE TABLE tbl_Levels_Offered               (NatEMIS DOUBLE, CaptureCD INTEGER, ProvinceCD INTEGER, LevelCD INTEGER, Answer INTEGER, DataYear INTEGER);
CREATE TABLE tbl_Learner_Enrolled_Citizenship (NatEMIS DOUBLE, ProvinceCD INTEGER, CaptureCD INTEGER, GenderCD INTEGER, LevelCD INTEGER, Quantity INTEGER, DataYear INTEGER, CitezenshipCD INTEGER);
CREATE TABLE tbl_Learner_Race          (NatEMIS DOUBLE, CaptureCD INTEGER, ProvinceCD INTEGER, RaceCD INTEGER, GenderCD INTEGER, LevelCD INTEGER, LSEN_YN BOOLEAN DEFAULT 0, Quantity INTEGER, DataYear INTEGER);
CREATE TABLE tbl_Learner_AgeEnrolment  (NatEMIS DOUBLE, CaptureCD INTEGER, ProvinceCD INTEGER, Age INTEGER, LevelCD INTEGER, GenderCD INTEGER, LSEN_YN BOOLEAN DEFAULT 0, Quantity INTEGER, DataYear INTEGER);
CREATE TABLE tbl_Learner_AgePromotion  (NatEMIS DOUBLE, CaptureCD INTEGER, ProvinceCD INTEGER, Age INTEGER, LevelCD INTEGER, GenderCD INTEGER, Quantity INTEGER, DataYear INTEGER);
CREATE TABLE tbl_Learner_Language      (NatEMIS DOUBLE, CaptureCD INTEGER, ProvinceCD INTEGER, LanguageCD INTEGER, LanguageTypeCD INTEGER, LevelCD INTEGER, LSEN_YN BOOLEAN DEFAULT 0, Quantity INTEGER, DataYear INTEGER);
CREATE TABLE tbl_OccupationalQualifications (NatEMIS DOUBLE, ProvinceCD INTEGER, CaptureCD INTEGER, QualificationId INTEGER, QualificationName TEXT, NQF_Level INTEGER, NQF_Field INTEGER, DataYear INTEGER, Quantity INTEGER);
CREATE TABLE tbl_LearningProgramme (NatEMIS DOUBLE, ProvinceCD INTEGER, CaptureCD INTEGER, ProgramName TEXT, CourseName TEXT, DataYear INTEGER,
  NQF_Level INTEGER DEFAULT 0, NQF_Field INTEGER DEFAULT 0, Credit INTEGER DEFAULT 0, Cedit_bearing INTEGER DEFAULT 0, Quantity INTEGER);
CREATE TABLE tbl_Learner_FirstTime_Enrolment (NatEMIS DOUBLE, CaptureCD INTEGER, ProvinceCD INTEGER, LevelCD INTEGER, GenderCD INTEGER, Quantity INTEGER, DataYear INTEGER);
CREATE TABLE tbl_Learner_EmploymentStatus   (NatEMIS DOUBLE, CaptureCD INTEGER, ProvinceCD INTEGER, EmploymentStatusCD INTEGER, GenderCD INTEGER, LevelCD INTEGER, Quantity INTEGER, DataYear INTEGER);
CREATE TABLE tbl_Learner_Disability         (NatEMIS DOUBLE, CaptureCD INTEGER, ProvinceCD INTEGER, DisabilityCD INTEGER, LevelCD INTEGER, GenderCD INTEGER, Quantity INTEGER, DataYear INTEGER);
CREATE TABLE tbl_Learner_LearningLanguage   (NatEMIS DOUBLE, CaptureCD INTEGER, ProvinceCD INTEGER, LearningLanguageCD INTEGER, LevelCD INTEGER, GenderCD INTEGER, Quantity INTEGER, DataYear INTEGER);
CREATE TABLE tbl_Learner_LearningProgramme  (NatEMIS DOUBLE, CaptureCD INTEGER, ProvinceCD INTEGER, LearningProgrammeCD INTEGER, LevelCD INTEGER, GenderCD INTEGER, Quantity INTEGER, DataYear INTEGER);
CREATE TABLE tbl_Learner_FETProgrammes      (NatEMIS DOUBLE, CaptureCD INTEGER, ProvinceCD INTEGER, ProgrammeCD INTEGER, LevelCD INTEGER, GenderCD INTEGER, Quantity INTEGER, DataYear INTEGER);
CREATE TABLE tbl_Learner_NSCProgrammes      (NatEMIS DOUBLE, CaptureCD INTEGER, ProvinceCD INTEGER, ProgrammeCD INTEGER, LevelCD INTEGER, GenderCD INTEGER, Quantity INTEGER, DataYear INTEGER);
CREATE TABLE tbl_Learner_Placement_Test     (NatEMIS DOUBLE, ProvinceCD INTEGER, CaptureCD INTEGER, LearningAreaCD INTEGER, LevelCD INTEGER, Quantity INTEGER, DataYear INTEGER);
CREATE TABLE tbl_Learner_OrdinarySchools    (NatEMIS DOUBLE, CaptureCD INTEGER, ProvinceCD INTEGER, GradeCD INTEGER, GenderCD INTEGER, Quantity INTEGER, DataYear INTEGER);
CREATE TABLE tbl_Learner_Success            (NatEMIS DOUBLE, CaptureCD INTEGER, ProvinceCD INTEGER, LearningAreaCD INTEGER, LevelCD INTEGER, GenderCD INTEGER, SuccessCD INTEGER, Quantity INTEGER, DataYear INTEGER);
CREATE TABLE tbl_AnnexureA (NatEmis DOUBLE, ProvinceCD INTEGER, CaptureCD INTEGER, CountryCD INTEGER, DataYear INTEGER, Quantity INTEGER);
INSERT INTO GlobalSec(UserCode,UserName,UserPassword,SystemAdmin,SystemUser,CaptureID) VALUES (1,'Administrator','GOQvf',1,1,1);
INSERT INTO lst_YesNo(YesNoCD,Answer) VALUES (1,'Yes'),(2,'No');
