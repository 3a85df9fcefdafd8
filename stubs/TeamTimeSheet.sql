-- Stand-in for the database that the manager program and the add-in that publishes items create
-- and fill (TeamTimeSheet.mdb): the tables TeamTimeSheetOLAP reads, with a few sample rows.
CREATE TABLE tGeneralSettings (ID INTEGER PRIMARY KEY, SettingName TEXT NOT NULL, SettingValue TEXT NOT NULL);
CREATE TABLE tMembers (ID INTEGER PRIMARY KEY, Name TEXT NOT NULL, AdminAccess BOOLEAN);
CREATE TABLE tReportedTasks (ID INTEGER PRIMARY KEY, ReportedBy TEXT, ProjectValue TEXT, ActivityValue TEXT,
  Subject TEXT, Body TEXT, Importance TEXT, BillingInformation TEXT, Categories TEXT, Companies TEXT, Complete BOOLEAN,
  ContactNames TEXT, DelegationState TEXT, Delegator TEXT, IsRecurring BOOLEAN, Mileage TEXT, NoAging BOOLEAN,
  Owner TEXT, Ownership TEXT, Role TEXT, SchedulePlusPriority TEXT, Sensitivity TEXT, Status TEXT, TeamTask BOOLEAN,
  Approved BOOLEAN, ApprovedBy TEXT, TotalCost DOUBLE, TotalWork INTEGER, ActualWork INTEGER,
  ReportedDate DATETIME, StartDate DATETIME, DueDate DATETIME, DateCompleted DATETIME, CreationTime DATETIME,
  LastModificationTime DATETIME, Field1Value TEXT, Field2Value TEXT, Field3Value TEXT, Field4Value TEXT,
  Field5Value TEXT, Field6Value TEXT, Field7Value TEXT, Field8Value TEXT, Field9Value DOUBLE, Field10Value DOUBLE);
CREATE TABLE tReportedAppointments (ID INTEGER PRIMARY KEY, ReportedBy TEXT, ProjectValue TEXT, ActivityValue TEXT,
  Subject TEXT, Body TEXT, Importance TEXT, BillingInformation TEXT, Categories TEXT, Companies TEXT, Location TEXT,
  IsRecurring BOOLEAN, Mileage TEXT, NoAging BOOLEAN, MeetingStatus TEXT, OptionalAttendees TEXT, Organizer TEXT,
  RecurrenceState TEXT, Sensitivity TEXT, Resources TEXT, ResponseRequested BOOLEAN, RequiredAttendees TEXT,
  ResponseStatus TEXT, Approved BOOLEAN, ApprovedBy TEXT, TotalCost DOUBLE, Duration INTEGER,
  ReportedDate DATETIME, StartDate DATETIME, EndDate DATETIME, CreationTime DATETIME, LastModificationTime DATETIME,
  Field1Value TEXT, Field2Value TEXT, Field3Value TEXT, Field4Value TEXT, Field5Value TEXT, Field6Value TEXT,
  Field7Value TEXT, Field8Value TEXT, Field9Value DOUBLE, Field10Value DOUBLE);

INSERT INTO tGeneralSettings (SettingName, SettingValue) VALUES
  ('tpoTotalWorkHoursMonth', '160'), ('tpoAllowMemberViewAllOLAP', '1'), ('tpoWorkFieldToUseForTaskItem', '1'),
  ('tpoActiveCustomField1', '1'), ('tpoTitleCustomField1', 'Client Ref');
INSERT INTO tMembers (Name, AdminAccess) VALUES ('Alice Admin', 1), ('Bob Member', 0), ('Carol Member', 0);

INSERT INTO tReportedTasks (ReportedBy, ProjectValue, ActivityValue, Subject, Importance, Status, Approved, ApprovedBy,
  TotalCost, TotalWork, ActualWork, ReportedDate, StartDate, DueDate, DateCompleted, CreationTime, LastModificationTime, Field1Value) VALUES
  ('Alice Admin', 'Website', 'Design', 'Home page', 'High', 'Completed', 1, 'Alice Admin', 120.5, 300, 240,
   '2026-01-12 17:00:00', '2026-01-05 09:00:00', '2026-01-09 17:00:00', '2026-01-10 12:00:00', '2026-01-05 08:00:00', '2026-01-12 17:00:00', 'C-100'),
  ('Alice Admin', 'Billing', 'Testing', 'Invoice run', 'Normal', 'Completed', 1, 'Alice Admin', 80, 120, 150,
   '2026-02-03 16:00:00', '2026-02-02 09:00:00', '2026-02-03 17:00:00', '2026-02-03 15:00:00', '2026-02-02 08:00:00', '2026-02-03 16:00:00', 'C-200'),
  ('Bob Member', 'Website', 'Coding', 'Contact form', 'Normal', 'Completed', 1, 'Alice Admin', 200, 480, 540,
   '2026-01-20 18:00:00', '2026-01-14 09:00:00', '2026-01-16 17:00:00', '2026-01-19 11:00:00', '2026-01-14 08:30:00', '2026-01-20 18:00:00', 'C-100'),
  ('Bob Member', 'Billing', 'Coding', 'Tax rules', 'Low', 'In Progress', 0, NULL, 50, 90, 60,
   '2026-02-10 10:00:00', '2026-02-09 09:00:00', '2026-02-13 17:00:00', NULL, '2026-02-09 08:00:00', '2026-02-10 10:00:00', 'C-200'),
  ('Carol Member', 'Website', 'Testing', 'Browser checks', 'Normal', 'Completed', 1, 'Alice Admin', 75.25, 180, 200,
   '2026-03-02 12:00:00', '2026-02-26 09:00:00', '2026-02-27 17:00:00', '2026-03-01 10:00:00', '2026-02-26 08:00:00', '2026-03-02 12:00:00', 'C-100');

INSERT INTO tReportedAppointments (ReportedBy, ProjectValue, ActivityValue, Subject, Location, Importance, Approved, ApprovedBy,
  TotalCost, Duration, ReportedDate, StartDate, EndDate, CreationTime, LastModificationTime, Field1Value) VALUES
  ('Alice Admin', 'Website', 'Meeting', 'Kick-off', 'Room 1', 'High', 1, 'Alice Admin', 60, 90,
   '2026-01-05 12:00:00', '2026-01-05 10:00:00', '2026-01-05 11:30:00', '2026-01-02 09:00:00', '2026-01-05 12:00:00', 'C-100'),
  ('Bob Member', 'Website', 'Meeting', 'Review', 'Room 2', 'Normal', 1, 'Alice Admin', 40, 60,
   '2026-01-21 16:00:00', '2026-01-21 14:00:00', '2026-01-21 15:00:00', '2026-01-19 09:00:00', '2026-01-21 16:00:00', 'C-100'),
  ('Bob Member', 'Billing', 'Workshop', 'Tax rules workshop', 'Room 1', 'Normal', 0, NULL, 100, 180,
   '2026-02-11 13:00:00', '2026-02-11 09:00:00', '2026-02-11 12:00:00', '2026-02-05 09:00:00', '2026-02-11 13:00:00', 'C-200');
