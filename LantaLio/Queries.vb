''' <summary>
''' Holds the Access SQL text that reads and writes the database schema version, and the statements
''' that move the schema up one version at a time. Each step is named VersNtoM with a numbered
''' suffix. Within a step, later statements depend on columns that earlier ones create. Most steps
''' only add columns or tables. The 4-to-5 step also fills new columns from old ones. The 14-to-15
''' step adds replacement Payrolls columns, reads the old values, then drops the old columns.
''' </summary>
Module Queries
    ''' <summary>
    ''' MAX returns a single row even if Version holds several rows, and with no rows it returns one
    ''' row whose Vers is Null.
    ''' </summary>
    Public Const getVersion As String = "SELECT MAX(Number) AS Vers FROM Version;"
    ''' <summary>
    ''' There is no WHERE clause, so every row of Version gets the new number, and the ? is a
    ''' positional parameter the caller must supply.
    ''' </summary>
    Public Const setVersion As String = "UPDATE Version SET [Number]=?;"

    Public Const Vers1to2S1 As String = "ALTER TABLE Employees ADD COLUMN leaveDateSubID LONG;"
    Public Const Vers1to2S2 As String = "ALTER TABLE Employees ADD COLUMN startDateSubID LONG;"
    Public Const Vers2to3S1 As String = "ALTER TABLE Payrolls ADD COLUMN Ceased BIT;"
    Public Const Vers2to3S2 As String = "ALTER TABLE Payrolls ADD COLUMN DateCeased DATETIME;"
    Public Const Vers2to3S3 As String = "ALTER TABLE Submissions ADD COLUMN MinDate DATETIME;"
    Public Const Vers2to3S4 As String = "ALTER TABLE Submissions ADD COLUMN MaxDate DATETIME;"
    Public Const Vers3to4S1 As String = "ALTER TABLE Employees ADD COLUMN PFTDTaxYearEndDate DATETIME;"
    Public Const Vers3to4S2 As String = "ALTER TABLE Employees ADD COLUMN PFTDGross CURRENCY;"
    Public Const Vers3to4S3 As String = "ALTER TABLE Employees ADD COLUMN PFTDTax CURRENCY;"
    ''' <summary>
    ''' S1 to S5 create the columns that S6 to S10 write, so they have to run before those updates.
    ''' </summary>
    Public Const Vers4to5S1 As String = "ALTER TABLE Employees ADD COLUMN RegTxblAmt CURRENCY;"
    Public Const Vers4to5S2 As String = "ALTER TABLE Employees ADD COLUMN RegNonTxblAmt CURRENCY;"
    Public Const Vers4to5S3 As String = "ALTER TABLE Employees ADD COLUMN RegPaytTyp TEXT(50);"
    Public Const Vers4to5S4 As String = "ALTER TABLE Payments ADD COLUMN PaytTyp TEXT(50);"
    Public Const Vers4to5S5 As String = "ALTER TABLE Payments ADD COLUMN PensionDeathBen BIT;"
    ''' <summary>
    ''' This tests for 1 and for True separately, since in Jet True is -1, so a row holding either
    ''' value gets FLEXIDD.
    ''' </summary>
    Public Const Vers4to5S6 As String = "UPDATE employees SET employees.RegPaytTyp = ""FLEXIDD"" WHERE (((employees.FlexiblyAccPensRight)=1)) OR (((employees.FlexiblyAccPensRight)=True));"
    Public Const Vers4to5S7 As String = "UPDATE payments SET payments.PaytTyp = ""FLEXIDD"" WHERE (((payments.FlexiblyAccPensRight)=1)) OR (((payments.FlexiblyAccPensRight)=True));"
    ''' <summary>
    ''' Only rows with UCFPLSNonTax above zero are copied, and rows where it is zero or Null keep
    ''' their existing NonTaxOrNICPmt.
    ''' </summary>
    Public Const Vers4to5S8 As String = "UPDATE payments SET payments.NonTaxOrNICPmt = [UCFPLSNonTax] WHERE (((payments.UCFPLSNonTax)>0));"
    ''' <summary>
    ''' This matches 0, False and Null, a set that does not overlap S6's 1 and True, so neither
    ''' update overwrites the other, and a row holding any other number gets neither value.
    ''' </summary>
    Public Const Vers4to5S9 As String = "UPDATE employees SET employees.RegPaytTyp = ""CAPPEDDD"" WHERE (((Employees.FlexiblyAccPensRight)=0 Or (Employees.FlexiblyAccPensRight)=False Or (Employees.FlexiblyAccPensRight) Is Null));"
    ''' <summary>
    ''' With no WHERE clause, every employee's RegTxblAmt is set from regPayAmount, and a Null
    ''' amount gives a Null result.
    ''' </summary>
    Public Const Vers4to5S10 As String = "UPDATE employees SET RegTxblAmt = regPayAmount"
    Public Const Vers5to6S1 As String = "ALTER TABLE Submissions ADD COLUMN SubToServer BIT"
    Public Const Vers6to7S1 As String = "ALTER TABLE Payments ADD COLUMN ExtRef TEXT(50);"
    Public Const Vers8to9S1 As String = "ALTER TABLE Submissions ADD COLUMN TestServer BIT"
    Public Const Vers8to9S2 As String = "ALTER TABLE Submissions ADD COLUMN TestInLive BIT"
    Public Const Vers9to10S1 As String = "ALTER TABLE Payrolls ADD COLUMN EAApplicable TEXT(1);"
    Public Const Vers9to10S2 As String = "ALTER TABLE Payrolls ADD COLUMN EAClaimed TEXT(1);"
    ''' <summary>
    ''' COUNTER PRIMARY KEY gives each of these new tables an autonumber key, while the other ID
    ''' columns are plain LONGs with no declared foreign-key constraints.
    ''' </summary>
    Public Const Vers10to11S1 As String = "CREATE TABLE NESTContributionSchedules([ContSchedID] COUNTER PRIMARY KEY, [NESTEmployerID] LONG, [NESTGroupID] LONG, [NESTPaymentSourceID] LONG, [EPED] DATE, [Status] TEXT(50), [TotalAmount] CURRENCY, [ContRef] TEXT(100))"
    Public Const Vers10to11S2 As String = "CREATE TABLE NESTEmployers([NESTEmployerID] COUNTER PRIMARY KEY, [NESTEmployerReferenceNumber] TEXT(12), [OrganizationName] TEXT(50), [EmployerStatus] TEXT(50), [NESTUserID] TEXT(255), [NESTPassword] TEXT(255), [PAYEOffNo] TEXT(50), [PAYEOffRef] TEXT(50))"
    Public Const Vers10to11S3 As String = "CREATE TABLE NESTRecord([nrID] COUNTER PRIMARY KEY, [subID] LONG, [Surname] TEXT(50), [NINO] TEXT(50), [PenEarn] CURRENCY, [EmpCont] CURRENCY, [MbrCont] CURRENCY, [UniqueID] TEXT(50))"
    Public Const Vers10to11S4 As String = "CREATE TABLE NESTSubmission([nsID] COUNTER PRIMARY KEY, [employerID] LONG, [subType] TEXT(50), [subDate] DATE, [IsSubmitted] BIT)"
    Public Const Vers11to12S1 As String = "ALTER TABLE NESTContributionSchedules ADD COLUMN EPSD DATETIME;"
    Public Const Vers11to12S2 As String = "ALTER TABLE NESTContributionSchedules ADD COLUMN DueDate DATETIME;"
    Public Const Vers11to12S3 As String = "ALTER TABLE NESTContributionSchedules ADD COLUMN PaymentSource TEXT(50);"
    Public Const Vers11to12S4 As String = "ALTER TABLE NESTContributionSchedules ADD COLUMN Frequency TEXT(50);"
    Public Const Vers12to13S1 As String = "ALTER TABLE Submissions ADD COLUMN doNotRequestResp BIT"
    Public Const Vers13To14S1 As String = "ALTER TABLE Version ADD COLUMN SubmissionArchiveDate DATETIME;"
    ''' <summary>
    ''' subID is a LONG key rather than COUNTER, so rows put here must carry their subID explicitly,
    ''' and the table includes MinDate, MaxDate and the BIT flags added to Submissions in earlier
    ''' steps.
    ''' </summary>
    Public Const Vers13to14S2 As String = "CREATE TABLE ArcSubmissions([subID] LONG PRIMARY KEY, [SubmissionType] TEXT(50), [SenderID] TEXT(50), [TimeStamp] DATETIME, [xmlFile] MEMO, [IRmark] TEXT(255), [Status] TEXT(50), [ClassString] TEXT(50), [documentRef] TEXT(50), [CorrelationID] TEXT(255), [RecFile] MEMO, [ErrorFile] MEMO, [MinDate] DATETIME, [MaxDate] DATETIME, [SubToServer] BIT, [TestServer] BIT, [TestInLive] BIT, [doNotRequestResp] BIT)"
    ''' <summary>
    ''' Each new Payrolls column is TEXT(200) and pairs by name with a column that S20 to S38 later
    ''' drop, for example EncTaxRef with TaxRef.
    ''' </summary>
    Public Const Vers14To15S1 As String = "ALTER TABLE Payrolls ADD COLUMN EncTaxRef TEXT(200);"
    Public Const Vers14To15S2 As String = "ALTER TABLE Payrolls ADD COLUMN EncSelfAssUnTaxRef TEXT(200);"
    Public Const Vers14To15S3 As String = "ALTER TABLE Payrolls ADD COLUMN EncCorpTaxRef TEXT(200);"
    Public Const Vers14To15S4 As String = "ALTER TABLE Payrolls ADD COLUMN EncContactTtl TEXT(200);"
    Public Const Vers14To15S5 As String = "ALTER TABLE Payrolls ADD COLUMN EncContactFore1 TEXT(200);"
    Public Const Vers14To15S6 As String = "ALTER TABLE Payrolls ADD COLUMN EncContactFore2 TEXT(200);"
    Public Const Vers14To15S7 As String = "ALTER TABLE Payrolls ADD COLUMN EncContactSur TEXT(200);"
    Public Const Vers14To15S8 As String = "ALTER TABLE Payrolls ADD COLUMN EnccontactTelNo TEXT(200);"
    Public Const Vers14To15S9 As String = "ALTER TABLE Payrolls ADD COLUMN EncempName TEXT(200);"
    Public Const Vers14To15S10 As String = "ALTER TABLE Payrolls ADD COLUMN EncempAddress1 TEXT(200);"
    Public Const Vers14To15S11 As String = "ALTER TABLE Payrolls ADD COLUMN EncempAddress2 TEXT(200);"
    Public Const Vers14To15S12 As String = "ALTER TABLE Payrolls ADD COLUMN EncempAddress3 TEXT(200);"

    Public Const Vers14To15S13 As String = "ALTER TABLE Payrolls ADD COLUMN EncempAddress4 TEXT(200);"
    Public Const Vers14To15S14 As String = "ALTER TABLE Payrolls ADD COLUMN EncempPostcode TEXT(200);"

    Public Const Vers14To15S15 As String = "ALTER TABLE Payrolls ADD COLUMN EncAdd1 TEXT(200);"
    Public Const Vers14To15S16 As String = "ALTER TABLE Payrolls ADD COLUMN EncAdd2 TEXT(200);"
    Public Const Vers14To15S17 As String = "ALTER TABLE Payrolls ADD COLUMN EncAdd3 TEXT(200);"
    Public Const Vers14To15S18 As String = "ALTER TABLE Payrolls ADD COLUMN EncAdd4 TEXT(200);"
    Public Const Vers14To15S19 As String = "ALTER TABLE Payrolls ADD COLUMN EncPostcode TEXT(200);"

    ''' <summary>
    ''' This must run after S1 to S19 and before S20 onward, because it reads exactly the columns
    ''' those later statements drop, with payrollID identifying each row's values.
    ''' </summary>
    Public Const Vers14to15_GetPrFldsToEnc As String = "SELECT payrollID, TaxRef, SelfAssUnTaxRef, CorpTaxRef, ContactTtl, ContactFore1, ContactFore2, ContactSur, contactTelNo, empName, empAddress1, empAddress2, empAddress3, empAddress4, empPostcode, Add1, Add2, Add3, Add4, Postcode FROM Payrolls"
    ''' <summary>
    ''' This returns one row whose NoPR is the number of Payrolls rows, which is zero when the table
    ''' is empty.
    ''' </summary>
    Public Const Vers14to15_GEtNoPRS As String = "SELECT COUNT(*) As NoPR FROM Payrolls"

    ''' <summary>
    ''' Dropping a column discards its data, so these statements must run only once the matching Enc
    ''' columns hold what was read by Vers14to15_GetPrFldsToEnc.
    ''' </summary>
    Public Const Vers14to15S20 As String = "ALTER TABLE Payrolls DROP COLUMN TaxRef;"
    Public Const Vers14to15S21 As String = "ALTER TABLE Payrolls DROP COLUMN SelfAssUnTaxRef;"
    Public Const Vers14to15S22 As String = "ALTER TABLE Payrolls DROP COLUMN CorpTaxRef;"
    Public Const Vers14to15S23 As String = "ALTER TABLE Payrolls DROP COLUMN ContactTtl;"
    Public Const Vers14to15S24 As String = "ALTER TABLE Payrolls DROP COLUMN ContactFore1;"
    Public Const Vers14to15S25 As String = "ALTER TABLE Payrolls DROP COLUMN ContactFore2;"
    Public Const Vers14to15S26 As String = "ALTER TABLE Payrolls DROP COLUMN ContactSur;"
    Public Const Vers14to15S27 As String = "ALTER TABLE Payrolls DROP COLUMN contactTelNo;"
    Public Const Vers14to15S28 As String = "ALTER TABLE Payrolls DROP COLUMN empName;"
    Public Const Vers14to15S29 As String = "ALTER TABLE Payrolls DROP COLUMN empAddress1;"
    Public Const Vers14to15S30 As String = "ALTER TABLE Payrolls DROP COLUMN empAddress2;"
    Public Const Vers14to15S31 As String = "ALTER TABLE Payrolls DROP COLUMN empAddress3;"

    Public Const Vers14to15S32 As String = "ALTER TABLE Payrolls DROP COLUMN empAddress4;"
    Public Const Vers14to15S33 As String = "ALTER TABLE Payrolls DROP COLUMN empPostcode;"

    Public Const Vers14to15S34 As String = "ALTER TABLE Payrolls DROP COLUMN Add1;"
    Public Const Vers14to15S35 As String = "ALTER TABLE Payrolls DROP COLUMN Add2;"
    Public Const Vers14to15S36 As String = "ALTER TABLE Payrolls DROP COLUMN Add3;"
    Public Const Vers14to15S37 As String = "ALTER TABLE Payrolls DROP COLUMN Add4;"
    Public Const Vers14to15S38 As String = "ALTER TABLE Payrolls DROP COLUMN Postcode;"
    ''' <summary>
    ''' ECON is not read by Vers14to15_GetPrFldsToEnc and has no Enc counterpart, so its values are
    ''' not carried into any new column.
    ''' </summary>
    Public Const Vers14to15S39 As String = "ALTER TABLE Payrolls DROP COLUMN ECON;"

    ''' <summary>
    ''' This changes the column type in place to MEMO, which lifts the 255-character limit of TEXT,
    ''' and EncSenderPassword must already exist in Payrolls.
    ''' </summary>
    Public Const Vers15to16S1 As String = "ALTER TABLE Payrolls ALTER COLUMN EncSenderPassword MEMO;"

    ''' <summary>
    ''' This equals the target version of the last step, Vers15to16, so it has to change whenever a
    ''' step is added.
    ''' </summary>
    Public Const MaxVersion As Integer = 16 'Max version number in current exe
End Module
