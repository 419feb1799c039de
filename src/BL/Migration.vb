Imports System.Data.SqlClient
Namespace BL
''' <summary>
''' Brings an SQL Server database schema forward through a fixed list of numbered migration steps,
''' all run on one connection inside one transaction opened by Migrate. Migrate calls the fifteen
''' private step methods in ascending ID order. Each step fills a VO.Migration with an ID, a name,
''' T-SQL script text and the value of UI.usUserApp.UserID. It then runs the script and saves that
''' record only when DL.Migration.IsIDExists returns False for the ID. The order matters: step 5
''' inserts into a table that step 4 creates, and step 15 writes to a table that step 12 creates. If
''' any step throws, the whole run is rolled back and the exception is rethrown, so the next run
''' retries from the first step whose ID is not found.
''' </summary>
Public Class Migration
    ''' <summary>
    ''' Entry point for a migration run. Every step is guarded by its own ID check, so calling
    ''' Migrate on a database where IsIDExists reports all fifteen IDs runs no script text and
    ''' commits an empty transaction. Calling it again after a successful run is therefore expected,
    ''' not an error.
    ''' </summary>
    Public Shared Sub Migrate()
        ' Runs before OpenConnection, so whatever it sets up is already in place when the
        ' connection is created. Moving it inside or after the Using would change that order.
        Server.ServerDefault()
        ' The Using block disposes the connection whenever the method leaves. That covers a normal
        ' commit, the rethrow from the Catch, and an exception from BeginTransaction, which sits
        ' outside the Try.
        Using sqlCon As SqlConnection = DL.SQL.OpenConnection

            ' Declared outside the Try so that the Catch block can reach the same transaction and
            ' roll it back.
            Dim sqlTrans As SqlTransaction
            ' Started before the Try, so if BeginTransaction itself fails there is nothing to roll
            ' back and the exception leaves straight through the Using. SQL Server keeps CREATE
            ' TABLE and ALTER TABLE inside a transaction, so a rollback also undoes schema changes
            ' made by earlier steps of the same run.
            sqlTrans = sqlCon.BeginTransaction
            ' Every step gets the same connection and transaction by reference, and none of them
            ' assigns a new object to either parameter, so all of them share the transaction
            ' started above. A new step belongs at the end of this list, with the next unused ID,
            ' before the Commit.
            Try
                ' First step. The IsSync columns it adds do not depend on any other step in this
                ' list.
                AddColumnSyncForTableDefault_ID1(sqlCon, sqlTrans)
                AddColumnIsPostedHOAndIsEditHOOnTableTransaction_ID2(sqlCon, sqlTrans)
                AddColumnIsPostedGLInTableAPAR_ID3(sqlCon, sqlTrans)
                ' Must stay ahead of the ID5 call, because that step's INSERT statements target
                ' mstGenerateType, which this step creates.
                CreateTablesysGenerateGL_ID4(sqlCon, sqlTrans)
                ' Depends on the previous call. Swapping the two would make the INSERT text run
                ' against a table that does not yet exist on a fresh database.
                InsertValueMasterGenerateType_ID5(sqlCon, sqlTrans)
                AddColumnCoAOfPPHInTablesysJournalPost_ID6(sqlCon, sqlTrans)
                AddColumnGroupIDInTabletraJournalDet_ID7(sqlCon, sqlTrans)
                AddFeatureDoneInSalesContract_ID8(sqlCon, sqlTrans)
                AddFeatureIsCustomPeriod_ID9(sqlCon, sqlTrans)
                ' Creates a table that already carries the IsPostedHO and IsEditHO flags, so it
                ' needs nothing from step 2 even though it runs later.
                CreateTableEmployeeAttendance_ID10(sqlCon, sqlTrans)
                AlterFeatureSalesDP_ID11(sqlCon, sqlTrans)
                ' Creates sysAppVersion. It must come before the ID15 call, whose script inserts
                ' into and updates that table.
                CreateTableAppVersion_ID12(sqlCon, sqlTrans)
                AlterFeatureSalesDP_ID13(sqlCon, sqlTrans)
                ' ID14 and ID15 share the same Name text. Only their numbers tell them apart,
                ' which is all the guards use.
                DevelopmentOnProgress_ID14(sqlCon, sqlTrans)
                DevelopmentOnProgress_ID15(sqlCon, sqlTrans)

                ' Reached only when every step above returned without an exception. Only then does
                ' the work done through this transaction, scripts and saved records alike, become
                ' permanent.
                sqlTrans.Commit()
            Catch ex As Exception
                ' Undoes everything done through this transaction in this run, including steps
                ' that had already finished. A failed run therefore leaves no partial mix of
                ' applied and unapplied steps from itself.
                sqlTrans.Rollback()
                ' Passes the failure to the caller after the rollback, so a failed migration
                ' always surfaces outside Migrate.
                Throw ex
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Adds an IsSync bit column to each of 25 master tables, one ALTER TABLE per table. Each
    ''' column is NOT NULL with a default of 0, so SQL Server fills every existing row with 0 as the
    ''' column is added. For example, a mstGender table with 3 rows ends up with IsSync = 0 on all
    ''' 3.
    ''' </summary>
    Private Shared Sub AddColumnSyncForTableDefault_ID1(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction)
        ' A fresh record for this step only. It carries ID, Name, Scripts and LogBy from here to
        ' the guard and on to SaveData.
        Dim dataMigration As New VO.Migration()
        ' The guard checks only this number, so it must never be reused or changed for a different
        ' script. If the ID changed, a database that already ran this text would run it again. The
        ' second ALTER would then fail because the column and the DF_ constraint name already
        ' exist.
        dataMigration.ID = 1
        ' Only handed on with the record. Nothing in this class reads Name back or branches on it.
        dataMigration.Name = "Add Column IsSync for Table Default"
        ' The statements are separated only by vbCrLf, with no semicolons or GO lines; T-SQL
        ' accepts consecutive statements written this way within one batch. Each default
        ' constraint is named DF_<table>_IsSync, and constraint names must be unique in the
        ' database. That is another reason this text can succeed only once per database.
        dataMigration.Scripts = "ALTER TABLE mstAccess ADD IsSync BIT NOT NULL CONSTRAINT DF_mstAccess_IsSync DEFAULT ((0)) " & vbCrLf &
                            "ALTER TABLE mstBloodType ADD IsSync BIT NOT NULL CONSTRAINT DF_mstBloodType_IsSync DEFAULT ((0)) " & vbCrLf &
                            "ALTER TABLE mstChartOfAccount ADD IsSync BIT NOT NULL CONSTRAINT DF_mstChartOfAccount_IsSync DEFAULT ((0)) " & vbCrLf &
                            "ALTER TABLE mstCheckType ADD IsSync BIT NOT NULL CONSTRAINT DF_mstCheckType_IsSync DEFAULT ((0)) " & vbCrLf &
                            "ALTER TABLE mstCompany ADD IsSync BIT NOT NULL CONSTRAINT DF_mstCompany_IsSync DEFAULT ((0)) " & vbCrLf &
                            "ALTER TABLE mstCompanyBankAccount ADD IsSync BIT NOT NULL CONSTRAINT DF_mstCompanyBankAccount_IsSync DEFAULT ((0)) " & vbCrLf &
                            "ALTER TABLE mstGender ADD IsSync BIT NOT NULL CONSTRAINT DF_mstGender_IsSync DEFAULT ((0)) " & vbCrLf &
                            "ALTER TABLE mstMaritalStatus ADD IsSync BIT NOT NULL CONSTRAINT DF_mstMaritalStatus_IsSync DEFAULT ((0)) " & vbCrLf &
                            "ALTER TABLE mstModules ADD IsSync BIT NOT NULL CONSTRAINT DF_mstModules_IsSync DEFAULT ((0)) " & vbCrLf &
                            "ALTER TABLE mstModulesAccess ADD IsSync BIT NOT NULL CONSTRAINT DF_mstModulesAccess_IsSync DEFAULT ((0)) " & vbCrLf &
                            "ALTER TABLE mstNationality ADD IsSync BIT NOT NULL CONSTRAINT DF_mstNationality_IsSync DEFAULT ((0)) " & vbCrLf &
                            "ALTER TABLE mstPaymentMode ADD IsSync BIT NOT NULL CONSTRAINT DF_mstPaymentMode_IsSync DEFAULT ((0)) " & vbCrLf &
                            "ALTER TABLE mstPaymentReferences ADD IsSync BIT NOT NULL CONSTRAINT DF_mstPaymentReferences_IsSync DEFAULT ((0)) " & vbCrLf &
                            "ALTER TABLE mstPaymentTerm ADD IsSync BIT NOT NULL CONSTRAINT DF_mstPaymentTerm_IsSync DEFAULT ((0)) " & vbCrLf &
                            "ALTER TABLE mstPaymentType ADD IsSync BIT NOT NULL CONSTRAINT DF_mstPaymentType_IsSync DEFAULT ((0)) " & vbCrLf &
                            "ALTER TABLE mstPaymentTypeCategory ADD IsSync BIT NOT NULL CONSTRAINT DF_mstPaymentTypeCategory_IsSync DEFAULT ((0)) " & vbCrLf &
                            "ALTER TABLE mstProgram ADD IsSync BIT NOT NULL CONSTRAINT DF_mstProgram_IsSync DEFAULT ((0)) " & vbCrLf &
                            "ALTER TABLE mstProgramModules ADD IsSync BIT NOT NULL CONSTRAINT DF_mstProgramModules_IsSync DEFAULT ((0)) " & vbCrLf &
                            "ALTER TABLE mstReligion ADD IsSync BIT NOT NULL CONSTRAINT DF_mstReligion_IsSync DEFAULT ((0)) " & vbCrLf &
                            "ALTER TABLE mstSalaryType ADD IsSync BIT NOT NULL CONSTRAINT DF_mstSalaryType_IsSync DEFAULT ((0)) " & vbCrLf &
                            "ALTER TABLE mstStatus ADD IsSync BIT NOT NULL CONSTRAINT DF_mstStatus_IsSync DEFAULT ((0)) " & vbCrLf &
                            "ALTER TABLE mstStatusModules ADD IsSync BIT NOT NULL CONSTRAINT DF_mstStatusModules_IsSync DEFAULT ((0)) " & vbCrLf &
                            "ALTER TABLE mstUser ADD IsSync BIT NOT NULL CONSTRAINT DF_mstUser_IsSync DEFAULT ((0)) " & vbCrLf &
                            "ALTER TABLE mstUserAccess ADD IsSync BIT NOT NULL CONSTRAINT DF_mstUserAccess_IsSync DEFAULT ((0)) " & vbCrLf &
                            "ALTER TABLE mstUserCompany ADD IsSync BIT NOT NULL CONSTRAINT DF_mstUserCompany_IsSync DEFAULT ((0))" & vbCrLf
        ' Read at the moment the step builds its record, so it holds whatever UI.usUserApp.UserID
        ' is when Migrate runs. That value must be available before Migrate is called.
        dataMigration.LogBy = UI.usUserApp.UserID

        'cheking ID jika sudah ada, jika sudah ada maka tidak perlu generate lagi
        If Not DL.Migration.IsIDExists(sqlCon, sqlTrans, dataMigration.ID) Then
            ' Runs only on the not-found branch and always before SaveData. If running the script
            ' throws, SaveData is never reached for this ID and the exception goes to the Catch in
            ' Migrate.
            DL.Migration.ExecuteScripts(sqlCon, sqlTrans, dataMigration.Scripts)
            ' Comes after the script, so a record is only saved once the script call has returned.
            ' Both calls are handed the same connection and transaction that Migrate later commits
            ' or rolls back.
            DL.Migration.SaveData(sqlCon, sqlTrans, dataMigration)
        End If
    End Sub

    ''' <summary>
    ''' Adds IsPostedHO and IsEditHO bit columns, both defaulting to 0, to 10 transaction tables: 20
    ''' ALTER statements in all. Right after the step, every row already stored in those tables
    ''' reads IsPostedHO = 0 and IsEditHO = 0.
    ''' </summary>
    Private Shared Sub AddColumnIsPostedHOAndIsEditHOOnTableTransaction_ID2(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction)
        Dim dataMigration As New VO.Migration()
        ' Second in the sequence. Editing the script text of this step has no effect on databases
        ' where ID 2 is already found, because the guard looks at the number and not at the text.
        dataMigration.ID = 2
        dataMigration.Name = "Add Column IsPostedHO And IsEditHO On Table Transaction"
        ' The lone vbCrLf entries only insert blank lines between table groups and carry no
        ' statement. The final statement has no trailing space, which is harmless because vbCrLf
        ' follows it.
        dataMigration.Scripts = "ALTER TABLE traAccountPayable ADD IsPostedHO BIT NOT NULL CONSTRAINT DF_traAccountPayable_IsPostedHO DEFAULT ((0)) " & vbCrLf &
                            "ALTER TABLE traAccountPayable ADD IsEditHO BIT NOT NULL CONSTRAINT DF_traAccountPayable_IsEditHO DEFAULT ((0)) " & vbCrLf &
                            vbCrLf &
                            "ALTER TABLE traAccountReceivable ADD IsPostedHO BIT NOT NULL CONSTRAINT DF_traAccountReceivable_IsPostedHO DEFAULT ((0)) " & vbCrLf &
                            "ALTER TABLE traAccountReceivable ADD IsEditHO BIT NOT NULL CONSTRAINT DF_traAccountReceivable_IsEditHO DEFAULT ((0)) " & vbCrLf &
                            vbCrLf &
                            "ALTER TABLE traBukuBesar ADD IsPostedHO BIT NOT NULL CONSTRAINT DF_traBukuBesar_IsPostedHO DEFAULT ((0)) " & vbCrLf &
                            "ALTER TABLE traBukuBesar ADD IsEditHO BIT NOT NULL CONSTRAINT DF_traBukuBesar_IsEditHO DEFAULT ((0)) " & vbCrLf &
                            vbCrLf &
                            "ALTER TABLE traCheckInOutMachine ADD IsPostedHO BIT NOT NULL CONSTRAINT DF_traCheckInOutMachine_IsPostedHO DEFAULT ((0)) " & vbCrLf &
                            "ALTER TABLE traCheckInOutMachine ADD IsEditHO BIT NOT NULL CONSTRAINT DF_traCheckInOutMachine_IsEditHO DEFAULT ((0)) " & vbCrLf &
                            vbCrLf &
                            "ALTER TABLE traCompanyCalender ADD IsPostedHO BIT NOT NULL CONSTRAINT DF_traCompanyCalender_IsPostedHO DEFAULT ((0)) " & vbCrLf &
                            "ALTER TABLE traCompanyCalender ADD IsEditHO BIT NOT NULL CONSTRAINT DF_traCompanyCalender_IsEditHO DEFAULT ((0)) " & vbCrLf &
                            vbCrLf &
                            "ALTER TABLE traCost ADD IsPostedHO BIT NOT NULL CONSTRAINT DF_traCost_IsPostedHO DEFAULT ((0)) " & vbCrLf &
                            "ALTER TABLE traCost ADD IsEditHO BIT NOT NULL CONSTRAINT DF_traCost_IsEditHO DEFAULT ((0)) " & vbCrLf &
                            vbCrLf &
                            "ALTER TABLE traEmployeeSalary ADD IsPostedHO BIT NOT NULL CONSTRAINT DF_traEmployeeSalary_IsPostedHO DEFAULT ((0)) " & vbCrLf &
                            "ALTER TABLE traEmployeeSalary ADD IsEditHO BIT NOT NULL CONSTRAINT DF_traEmployeeSalary_IsEditHO DEFAULT ((0)) " & vbCrLf &
                            vbCrLf &
                            "ALTER TABLE traEmployeeSchedule ADD IsPostedHO BIT NOT NULL CONSTRAINT DF_traEmployeeSchedule_IsPostedHO DEFAULT ((0)) " & vbCrLf &
                            "ALTER TABLE traEmployeeSchedule ADD IsEditHO BIT NOT NULL CONSTRAINT DF_traEmployeeSchedule_IsEditHO DEFAULT ((0)) " & vbCrLf &
                            vbCrLf &
                            "ALTER TABLE traJournal ADD IsPostedHO BIT NOT NULL CONSTRAINT DF_traJournal_IsPostedHO DEFAULT ((0)) " & vbCrLf &
                            "ALTER TABLE traJournal ADD IsEditHO BIT NOT NULL CONSTRAINT DF_traJournal_IsEditHO DEFAULT ((0)) " & vbCrLf &
                            vbCrLf &
                            "ALTER TABLE traWorkerAttendances ADD IsPostedHO BIT NOT NULL CONSTRAINT DF_traWorkerAttendances_IsPostedHO DEFAULT ((0)) " & vbCrLf &
                            "ALTER TABLE traWorkerAttendances ADD IsEditHO BIT NOT NULL CONSTRAINT DF_traWorkerAttendances_IsEditHO DEFAULT ((0))" & vbCrLf
        ' Set after Scripts and before the guard, so SaveData receives a record with all four
        ' fields filled.
        dataMigration.LogBy = UI.usUserApp.UserID

        'cheking ID jika sudah ada, jika sudah ada maka tidak perlu generate lagi
        If Not DL.Migration.IsIDExists(sqlCon, sqlTrans, dataMigration.ID) Then
            ' Skipped entirely once ID 2 is found, which keeps these ALTER statements from running
            ' against columns that already exist.
            DL.Migration.ExecuteScripts(sqlCon, sqlTrans, dataMigration.Scripts)
            DL.Migration.SaveData(sqlCon, sqlTrans, dataMigration)
        End If
    End Sub

    ''' <summary>
    ''' Adds posting fields to traAccountPayable, traAccountReceivable, traCost and traJournal, and
    ''' PPN and PPH amounts to the two Det tables: 22 ALTER statements. The AP and AR headers get
    ''' six columns each, their Det tables two each, and traCost and traJournal three each (6 + 2 +
    ''' 6 + 2 + 3 + 3 = 22).
    ''' </summary>
    Private Shared Sub AddColumnIsPostedGLInTableAPAR_ID3(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction)
        Dim dataMigration As New VO.Migration()
        ' Third ID. It runs after step 2 but touches different columns of the same AP, AR, traCost
        ' and traJournal tables, so the two steps do not depend on each other.
        dataMigration.ID = 3
        dataMigration.Name = "Add Column IsPostedGL In Table AP AR"
        ' PostedDate defaults to GETDATE(), so every row that exists when this step runs gets the
        ' run time as its PostedDate, alongside PostedBy = '' and IsPostedGL = 0. The amount
        ' columns are DECIMAL(18,2), so a value such as 1234.567 is stored rounded to 1234.57.
        dataMigration.Scripts = "ALTER TABLE traAccountPayable ADD IsPostedGL BIT NOT NULL CONSTRAINT DF_traAccountPayable_IsPostedGL DEFAULT ((0)) " & vbCrLf &
                            "ALTER TABLE traAccountPayable ADD PostedBy VARCHAR(20) NOT NULL CONSTRAINT DF_traAccountPayable_PostedBy DEFAULT ('') " & vbCrLf &
                            "ALTER TABLE traAccountPayable ADD PostedDate DATETIME NOT NULL CONSTRAINT DF_traAccountPayable_PostedDate DEFAULT (GETDATE()) " & vbCrLf &
                            "ALTER TABLE traAccountPayable ADD TotalPPN DECIMAL(18,2) NOT NULL CONSTRAINT DF_traAccountPayable_TotalPPN DEFAULT ((0)) " & vbCrLf &
                            "ALTER TABLE traAccountPayable ADD TotalPPH DECIMAL(18,2) NOT NULL CONSTRAINT DF_traAccountPayable_TotalPPH DEFAULT ((0)) " & vbCrLf &
                            "ALTER TABLE traAccountPayable ADD RoundingManual DECIMAL(18,2) NOT NULL CONSTRAINT DF_traAccountPayable_RoundingManual DEFAULT ((0)) " & vbCrLf &
                            "ALTER TABLE traAccountPayableDet ADD PPN DECIMAL(18,2) NOT NULL CONSTRAINT DF_traAccountPayableDet_PPN DEFAULT ((0)) " & vbCrLf &
                            "ALTER TABLE traAccountPayableDet ADD PPH DECIMAL(18,2) NOT NULL CONSTRAINT DF_traAccountPayableDet_PPH DEFAULT ((0)) " & vbCrLf &
                            vbCrLf &
                            "ALTER TABLE traAccountReceivable ADD IsPostedGL BIT NOT NULL CONSTRAINT DF_traAccountReceivable_IsPostedGL DEFAULT ((0)) " & vbCrLf &
                            "ALTER TABLE traAccountReceivable ADD PostedBy VARCHAR(20) NOT NULL CONSTRAINT DF_traAccountReceivable_PostedBy DEFAULT ('') " & vbCrLf &
                            "ALTER TABLE traAccountReceivable ADD PostedDate DATETIME NOT NULL CONSTRAINT DF_traAccountReceivable_PostedDate DEFAULT (GETDATE()) " & vbCrLf &
                            "ALTER TABLE traAccountReceivable ADD TotalPPN DECIMAL(18,2) NOT NULL CONSTRAINT DF_traAccountReceivable_TotalPPN DEFAULT ((0)) " & vbCrLf &
                            "ALTER TABLE traAccountReceivable ADD TotalPPH DECIMAL(18,2) NOT NULL CONSTRAINT DF_traAccountReceivable_TotalPPH DEFAULT ((0)) " & vbCrLf &
                            "ALTER TABLE traAccountReceivable ADD RoundingManual DECIMAL(18,2) NOT NULL CONSTRAINT DF_traAccountReceivable_RoundingManual DEFAULT ((0)) " & vbCrLf &
                            "ALTER TABLE traAccountReceivableDet ADD PPN DECIMAL(18,2) NOT NULL CONSTRAINT DF_traAccountReceivableDet_PPN DEFAULT ((0)) " & vbCrLf &
                            "ALTER TABLE traAccountReceivableDet ADD PPH DECIMAL(18,2) NOT NULL CONSTRAINT DF_traAccountReceivableDet_PPH DEFAULT ((0)) " & vbCrLf &
                            vbCrLf &
                            "ALTER TABLE traCost ADD IsPostedGL BIT NOT NULL CONSTRAINT DF_traCost_IsPostedGL DEFAULT ((0)) " & vbCrLf &
                            "ALTER TABLE traCost ADD PostedBy VARCHAR(20) NOT NULL CONSTRAINT DF_traCost_PostedBy DEFAULT ('') " & vbCrLf &
                            "ALTER TABLE traCost ADD PostedDate DATETIME NOT NULL CONSTRAINT DF_traCost_PostedDate DEFAULT (GETDATE()) " & vbCrLf &
                            vbCrLf &
                            "ALTER TABLE traJournal ADD IsPostedGL BIT NOT NULL CONSTRAINT DF_traJournal_IsPostedGL DEFAULT ((0)) " & vbCrLf &
                            "ALTER TABLE traJournal ADD PostedBy VARCHAR(20) NOT NULL CONSTRAINT DF_traJournal_PostedBy DEFAULT ('') " & vbCrLf &
                            "ALTER TABLE traJournal ADD PostedDate DATETIME NOT NULL CONSTRAINT DF_traJournal_PostedDate DEFAULT (GETDATE()) " & vbCrLf &
                            vbCrLf

        ' Same source as every other step. The user recorded here is the one current when this run
        ' happens, not the one who first ran earlier steps.
        dataMigration.LogBy = UI.usUserApp.UserID

        'cheking ID jika sudah ada, jika sudah ada maka tidak perlu generate lagi
        If Not DL.Migration.IsIDExists(sqlCon, sqlTrans, dataMigration.ID) Then
            ' Runs the whole 22-statement text as one call. A failure on any statement stops the
            ' step before SaveData.
            DL.Migration.ExecuteScripts(sqlCon, sqlTrans, dataMigration.Scripts)
            ' Saved only after all 22 statements have been run without an exception.
            DL.Migration.SaveData(sqlCon, sqlTrans, dataMigration)
        End If
    End Sub

    ''' <summary>
    ''' Creates two tables in one script: sysGenerateGL, keyed by a varchar(100) ID, and
    ''' mstGenerateType, keyed by an int ID. The next step inserts into mstGenerateType, so this
    ''' step has to be applied first.
    ''' </summary>
    Private Shared Sub CreateTablesysGenerateGL_ID4(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction)
        Dim dataMigration As New VO.Migration()
        dataMigration.ID = 4
        dataMigration.Name = "Create Table sysGenerateGL"
        ' The tabs and spaces only lay out the script text and have no effect on the T-SQL. Every
        ' column is NOT NULL with a default, so an INSERT that names only some columns still
        ' succeeds, as step 5 relies on. Omitted varchar columns take '' or 'SYSTEM', ints take 0
        ' and dates take GETDATE(). CREATE TABLE here has no existence check, so a repeat run
        ' would fail with an object-exists error; the ID guard is what stops that.
        dataMigration.Scripts = "CREATE TABLE dbo.sysGenerateGL ( " & vbCrLf &
            vbTab & "[ProgramID] [int] NOT NULL CONSTRAINT [DF_sysGenerateGL_ProgramID]  DEFAULT ((0))," & vbCrLf &
            vbTab & "[CompanyID] [int] NOT NULL CONSTRAINT [DF_sysGenerateGL_CompanyID]  DEFAULT ((0))," & vbCrLf &
            vbTab & "[ID] [varchar](100) NOT NULL CONSTRAINT [DF_sysGenerateGL_ID]  DEFAULT ('')," & vbCrLf &
            vbTab & "[TypeID] [int] NOT NULL CONSTRAINT [DF_sysGenerateGL_TypeID]  DEFAULT ((0))," & vbCrLf &
            vbTab & "[DateFrom] [datetime] NOT NULL CONSTRAINT [DF_sysGenerateGL_DateFrom]  DEFAULT (GETDATE())," & vbCrLf &
            vbTab & "[DateTo] [datetime] NOT NULL CONSTRAINT [DF_sysGenerateGL_DateTo]  DEFAULT (GETDATE())," & vbCrLf &
            vbTab & "[CreatedBy] [varchar](20) NOT NULL CONSTRAINT [DF_sysGenerateGL_CreatedBy]  DEFAULT ('SYSTEM')," & vbCrLf &
            vbTab & "[CreatedDate] [datetime] NOT NULL CONSTRAINT [DF_sysGenerateGL_CreatedDate]  DEFAULT (GETDATE())," & vbCrLf &
            "   CONSTRAINT [PK_sysGenerateGL] PRIMARY KEY CLUSTERED " & vbCrLf &
            "   (" & vbCrLf &
            "   " & vbTab & "[ID] ASC" & vbCrLf &
            "   ) " & vbCrLf &
            ") " & vbCrLf &
            vbCrLf &
            "CREATE TABLE dbo.mstGenerateType (  " & vbCrLf &
            vbTab & "[ID] [int] NOT NULL CONSTRAINT [DF_mstGenerateType_ID]  DEFAULT (0),  " & vbCrLf &
            vbTab & "[Name] [varchar](500) NOT NULL CONSTRAINT [DF_mstGenerateType_Name]  DEFAULT (''),  " & vbCrLf &
            vbTab & "[StatusID] [int] NOT NULL CONSTRAINT [DF_mstGenerateType_StatusID]  DEFAULT (0),  " & vbCrLf &
            vbTab & "[Remarks] [varchar](250) NOT NULL CONSTRAINT [DF_mstGenerateType_Remarks]  DEFAULT (''),  " & vbCrLf &
            vbTab & "[CreatedBy] [varchar](20) NOT NULL CONSTRAINT [DF_mstGenerateType_CreatedBy]  DEFAULT ('SYSTEM'),   " & vbCrLf &
            vbTab & "[CreatedDate] [datetime] NOT NULL CONSTRAINT [DF_mstGenerateType_CreatedDate]  DEFAULT (GETDATE()),  " & vbCrLf &
            vbTab & "[LogBy] [varchar](20) NOT NULL CONSTRAINT [DF_mstGenerateType_LogBy]  DEFAULT ('SYSTEM'),   " & vbCrLf &
            vbTab & "[LogDate] [datetime] NOT NULL CONSTRAINT [DF_mstGenerateType_LogDate]  DEFAULT (GETDATE()),  " & vbCrLf &
            vbTab & "[LogInc] [int] NOT NULL CONSTRAINT [DF_mstGenerateType_LogInc]  DEFAULT (0),  " & vbCrLf &
            vbTab & "CONSTRAINT PK_mstGenerateType_ID PRIMARY KEY CLUSTERED ([ID])  " & vbCrLf &
            ")" & vbCrLf
        ' Assigned after the script text is complete, as in every step. The record is fully formed
        ' before IsIDExists is asked.
        dataMigration.LogBy = UI.usUserApp.UserID

        'cheking ID jika sudah ada, jika sudah ada maka tidak perlu generate lagi
        If Not DL.Migration.IsIDExists(sqlCon, sqlTrans, dataMigration.ID) Then
            ' Both CREATE TABLE statements are in one text. If the second fails, the rollback in
            ' Migrate also removes the first.
            DL.Migration.ExecuteScripts(sqlCon, sqlTrans, dataMigration.Scripts)
            ' Records ID 4 once both tables exist. From then on, the guard is what keeps the
            ' CREATE TABLE text from running again.
            DL.Migration.SaveData(sqlCon, sqlTrans, dataMigration)
        End If
    End Sub

    ''' <summary>
    ''' Seeds mstGenerateType with six rows, IDs 1 through 6, all with StatusID 1.
    ''' </summary>
    Private Shared Sub InsertValueMasterGenerateType_ID5(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction)
        Dim dataMigration As New VO.Migration()
        dataMigration.ID = 5
        dataMigration.Name = "Insert Value Master Generate Type"
        ' Only ID, Name and StatusID are given; the remaining columns come from the defaults set
        ' in step 4. Each row therefore gets Remarks '', CreatedBy and LogBy 'SYSTEM', LogInc 0,
        ' and the run time for CreatedDate and LogDate. ID is the primary key, so running these
        ' INSERTs a second time would fail on the first duplicate, ID 1.
        dataMigration.Scripts = "INSERT INTO mstGenerateType (ID, Name, StatusID) VALUES (1, 'PEMBELIAN', 1)" & vbCrLf &
                                "INSERT INTO mstGenerateType (ID, Name, StatusID) VALUES (2, 'PENJUALAN', 1)" & vbCrLf &
                                "INSERT INTO mstGenerateType (ID, Name, StatusID) VALUES (3, 'PEMBAYARAN HUTANG', 1)" & vbCrLf &
                                "INSERT INTO mstGenerateType (ID, Name, StatusID) VALUES (4, 'PELUNASAN PIUTANG', 1)" & vbCrLf &
                                "INSERT INTO mstGenerateType (ID, Name, StatusID) VALUES (5, 'BIAYA', 1)" & vbCrLf &
                                "INSERT INTO mstGenerateType (ID, Name, StatusID) VALUES (6, 'JURNAL UMUM', 1)" & vbCrLf
        ' Set the same way as in the schema steps, even though this step changes data rather than
        ' structure.
        dataMigration.LogBy = UI.usUserApp.UserID

        'cheking ID jika sudah ada, jika sudah ada maka tidak perlu generate lagi
        If Not DL.Migration.IsIDExists(sqlCon, sqlTrans, dataMigration.ID) Then
            ' Relies on mstGenerateType already existing, either from step 4 earlier in this same
            ' run or from a previous run.
            DL.Migration.ExecuteScripts(sqlCon, sqlTrans, dataMigration.Scripts)
            ' Once ID 5 is saved, the six seed rows are never inserted again by this class, even
            ' if the rows are later deleted.
            DL.Migration.SaveData(sqlCon, sqlTrans, dataMigration)
        End If
    End Sub

    ''' <summary>
    ''' Adds two int columns, CoAofSalesTaxPPH and CoAofPurchaseTaxPPH, to sysJournalPost. Existing
    ''' rows get 0 in both.
    ''' </summary>
    Private Shared Sub AddColumnCoAOfPPHInTablesysJournalPost_ID6(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction)
        Dim dataMigration As New VO.Migration()
        dataMigration.ID = 6
        dataMigration.Name = "Add Column CoAOfPPH in Table sysJournalPost"
        ' The trailing vbCrLf & vbCrLf only appends empty lines after the two statements.
        dataMigration.Scripts = "ALTER TABLE sysJournalPost ADD CoAofSalesTaxPPH INT NOT NULL CONSTRAINT DF_sysJournalPost_CoAofSalesTaxPPH DEFAULT ((0)) " & vbCrLf &
                            "ALTER TABLE sysJournalPost ADD CoAofPurchaseTaxPPH INT NOT NULL CONSTRAINT DF_sysJournalPost_CoAofPurchaseTaxPPH DEFAULT ((0)) " & vbCrLf &
                            vbCrLf
        ' Taken at run time, like the other steps. Steps applied in the same Migrate call all
        ' share this value.
        dataMigration.LogBy = UI.usUserApp.UserID

        'cheking ID jika sudah ada, jika sudah ada maka tidak perlu generate lagi
        If Not DL.Migration.IsIDExists(sqlCon, sqlTrans, dataMigration.ID) Then
            ' Both ALTERs run together. If the second fails, the first is undone by the rollback
            ' in Migrate.
            DL.Migration.ExecuteScripts(sqlCon, sqlTrans, dataMigration.Scripts)
            DL.Migration.SaveData(sqlCon, sqlTrans, dataMigration)
        End If
    End Sub

    ''' <summary>
    ''' Adds GroupID, a varchar(100) defaulting to '', to traJournalDet. Every existing detail row
    ''' starts with an empty GroupID.
    ''' </summary>
    Private Shared Sub AddColumnGroupIDInTabletraJournalDet_ID7(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction)
        Dim dataMigration As New VO.Migration()
        dataMigration.ID = 7
        dataMigration.Name = "Add Column GroupID in Table traJournalDet"
        ' Single statement followed by blank lines. The extra vbCrLf adds no second statement.
        dataMigration.Scripts = "ALTER TABLE traJournalDet ADD GroupID VARCHAR(100) NOT NULL CONSTRAINT DF_traJournalDet_GroupID DEFAULT ('') " & vbCrLf &
                            vbCrLf
        dataMigration.LogBy = UI.usUserApp.UserID

        'cheking ID jika sudah ada, jika sudah ada maka tidak perlu generate lagi
        If Not DL.Migration.IsIDExists(sqlCon, sqlTrans, dataMigration.ID) Then
            ' Guarded like every other step. A database that already has ID 7 never sees this
            ' ALTER again.
            DL.Migration.ExecuteScripts(sqlCon, sqlTrans, dataMigration.Scripts)
            DL.Migration.SaveData(sqlCon, sqlTrans, dataMigration)
        End If
    End Sub

    ''' <summary>
    ''' Adds DoneBy and DoneDate to traSalesContract. Because DoneDate is NOT NULL with a GETDATE()
    ''' default, existing contracts get DoneBy = '' and DoneDate set to the moment the step runs.
    ''' </summary>
    Private Shared Sub AddFeatureDoneInSalesContract_ID8(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction)
        Dim dataMigration As New VO.Migration()
        dataMigration.ID = 8
        dataMigration.Name = "Add Feature Done in Sales Contract"
        ' DoneBy is varchar(20), the same width as the PostedBy columns of step 3 and the
        ' CreatedBy and LogBy columns of the tables created in this class.
        dataMigration.Scripts = "ALTER TABLE traSalesContract ADD DoneBy VARCHAR(20) NOT NULL CONSTRAINT DF_traSalesContract_DoneBy DEFAULT ('') " & vbCrLf &
                        "ALTER TABLE traSalesContract ADD DoneDate DATETIME NOT NULL CONSTRAINT DF_traSalesContract_DoneDate DEFAULT (GETDATE()) " & vbCrLf &
                        vbCrLf
        dataMigration.LogBy = UI.usUserApp.UserID

        'cheking ID jika sudah ada, jika sudah ada maka tidak perlu generate lagi
        If Not DL.Migration.IsIDExists(sqlCon, sqlTrans, dataMigration.ID) Then
            ' Runs against traSalesContract. Step 11 later adds more columns to the same table,
            ' and that works only after this step, or an earlier run, has left the table in place.
            DL.Migration.ExecuteScripts(sqlCon, sqlTrans, dataMigration.Scripts)
            DL.Migration.SaveData(sqlCon, sqlTrans, dataMigration)
        End If
    End Sub

    ''' <summary>
    ''' One column: IsCustomPeriodTo on mstBusinessPartnerPrice, defaulting to 0 for every existing
    ''' price row.
    ''' </summary>
    Private Shared Sub AddFeatureIsCustomPeriod_ID9(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction)
        Dim dataMigration As New VO.Migration()
        dataMigration.ID = 9
        ' The Name text ends in IsCustomPeriodTo while the method name does not. Only the ID
        ' reaches the guard, so the two need not match.
        dataMigration.Name = "Add Feature IsCustomPeriodTo in Business Partner Price"
        dataMigration.Scripts = "ALTER TABLE mstBusinessPartnerPrice ADD IsCustomPeriodTo BIT NOT NULL CONSTRAINT DF_mstBusinessPartnerPrice_IsCustomPeriodTo DEFAULT ((0)) " & vbCrLf
        dataMigration.LogBy = UI.usUserApp.UserID

        'cheking ID jika sudah ada, jika sudah ada maka tidak perlu generate lagi
        If Not DL.Migration.IsIDExists(sqlCon, sqlTrans, dataMigration.ID) Then
            ' A single ALTER. When ID 9 is already found, nothing is sent for this step.
            DL.Migration.ExecuteScripts(sqlCon, sqlTrans, dataMigration.Scripts)
            DL.Migration.SaveData(sqlCon, sqlTrans, dataMigration)
        End If
    End Sub

    ''' <summary>
    ''' Creates traEmployeeAttendance and, in the same script, adds Tolerances to
    ''' traEmployeeSchedule. The new table is created with IsPostedHO and IsEditHO from the start,
    ''' the same two flags that step 2 added by ALTER to the older transaction tables, so it needs
    ''' no separate step for them.
    ''' </summary>
    Private Shared Sub CreateTableEmployeeAttendance_ID10(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction)
        Dim dataMigration As New VO.Migration()
        dataMigration.ID = 10
        dataMigration.Name = "Create Table Employee Attendance"
        ' The CREATE TABLE and the ALTER share one text. If running it throws, the rollback in
        ' Migrate removes the new table along with anything else from this run. WorkHours and
        ' Tolerances are DECIMAL(18,2), so 7.755 hours is kept as 7.76.
        dataMigration.Scripts = "CREATE TABLE [dbo].[traEmployeeAttendance](" & vbCrLf &
            vbTab & "[ID] [varchar](100) NOT NULL CONSTRAINT [DF_traEmployeeAttendance_ID]  DEFAULT ('')," & vbCrLf &
            vbTab & "[CompanyID] [int] NOT NULL CONSTRAINT [DF_traEmployeeAttendance_CompanyID]  DEFAULT ((0))," & vbCrLf &
            vbTab & "[ProgramID] [int] NOT NULL CONSTRAINT [DF_traEmployeeAttendance_ProgramID]  DEFAULT ((0))," & vbCrLf &
            vbTab & "[TransactionDate] [datetime] NOT NULL CONSTRAINT [DF_traEmployeeAttendance_TransactionDate]  DEFAULT (getdate())," & vbCrLf &
            vbTab & "[AttendanceType] [varchar](500) NOT NULL CONSTRAINT [DF_traEmployeeAttendance_AttendanceType]  DEFAULT ('')," & vbCrLf &
            vbTab & "[EmployeeID] [varchar](100) NOT NULL CONSTRAINT [DF_traEmployeeAttendance_EmployeeID]  DEFAULT ('')," & vbCrLf &
            vbTab & "[TimeIn] [datetime] NOT NULL CONSTRAINT [DF_traEmployeeAttendance_TimeIn]  DEFAULT (getdate())," & vbCrLf &
            vbTab & "[TimeOut] [datetime] NOT NULL CONSTRAINT [DF_traEmployeeAttendance_TimeOut]  DEFAULT (getdate())," & vbCrLf &
            vbTab & "[WorkHours] [decimal](18, 2) NOT NULL CONSTRAINT [DF_traEmployeeAttendance_WorkHours]  DEFAULT ((0))," & vbCrLf &
            vbTab & "[IsDeleted] [bit] NOT NULL CONSTRAINT [DF_traEmployeeAttendance_IsDeleted]  DEFAULT ((0))," & vbCrLf &
            vbTab & "[Remarks] [varchar](500) NOT NULL CONSTRAINT [DF_traEmployeeAttendance_Remarks]  DEFAULT ('')," & vbCrLf &
            vbTab & "[StatusID] [int] NOT NULL CONSTRAINT [DF_traEmployeeAttendance_StatusID]  DEFAULT ((0))," & vbCrLf &
            vbTab & "[CreatedBy] [varchar](20) NOT NULL CONSTRAINT [DF_traEmployeeAttendance_CreatedBy]  DEFAULT ('SYSTEM')," & vbCrLf &
            vbTab & "[CreatedDate] [datetime] NOT NULL CONSTRAINT [DF_traEmployeeAttendance_CreatedDate]  DEFAULT (getdate())," & vbCrLf &
            vbTab & "[LogInc] [int] NOT NULL CONSTRAINT [DF_traEmployeeAttendance_LogInc]  DEFAULT ((0))," & vbCrLf &
            vbTab & "[LogBy] [varchar](20) NOT NULL CONSTRAINT [DF_traEmployeeAttendance_LogBy]  DEFAULT ('SYSTEM')," & vbCrLf &
            vbTab & "[LogDate] [datetime] NOT NULL CONSTRAINT [DF_traEmployeeAttendance_LogDate]  DEFAULT (getdate())," & vbCrLf &
            vbTab & "[IsPostedHO] [bit] NOT NULL CONSTRAINT [DF_traEmployeeAttendance_IsPostedHO]  DEFAULT ((0))," & vbCrLf &
            vbTab & "[IsEditHO] [bit] NOT NULL CONSTRAINT [DF_traEmployeeAttendance_IsEditHO]  DEFAULT ((0))," & vbCrLf &
            vbTab & "CONSTRAINT [PK_traEmployeeAttendance] PRIMARY KEY CLUSTERED " & vbCrLf &
            vbTab & "(" & vbCrLf &
            vbTab & vbTab & "[ID] ASC" & vbCrLf &
            vbTab & ")" & vbCrLf &
            ")" & vbCrLf &
            "ALTER TABLE traEmployeeSchedule ADD Tolerances DECIMAL(18,2) NOT NULL CONSTRAINT DF_traEmployeeSchedule_Tolerances DEFAULT ((0)) " & vbCrLf
        ' Set before the guard, so the value is read even when the step is skipped; only the
        ' record it fills is then unused.
        dataMigration.LogBy = UI.usUserApp.UserID

        'cheking ID jika sudah ada, jika sudah ada maka tidak perlu generate lagi
        If Not DL.Migration.IsIDExists(sqlCon, sqlTrans, dataMigration.ID) Then
            ' Depends on traEmployeeSchedule existing. Step 2 had already altered that table, so
            ' the table is present before this script runs.
            DL.Migration.ExecuteScripts(sqlCon, sqlTrans, dataMigration.Scripts)
            DL.Migration.SaveData(sqlCon, sqlTrans, dataMigration)
        End If
    End Sub

    ''' <summary>
    ''' The largest step: it creates five tables (traARAPDP, traARAPDPDet, traARAPInvoice,
    ''' traARAPInvoiceItem, traARAPInvoiceStatus). It also adds 36 columns: seven each to
    ''' traSalesContractDet and traSalesContract, and eleven each to traAccountReceivable and
    ''' traAccountPayable (7 + 7 + 11 + 11 = 36).
    ''' </summary>
    Private Shared Sub AlterFeatureSalesDP_ID11(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction)
        Dim dataMigration As New VO.Migration()
        dataMigration.ID = 11
        dataMigration.Name = "Alter Feature Sales DP"
        ' Precision differs by table. The traSalesContract and traSalesContractDet amounts, the AR
        ' and AP invoice totals and traARAPInvoiceItem use DECIMAL(18,4), so 10.12345 becomes
        ' 10.1235. The percentage columns and the traARAPInvoice amounts use DECIMAL(18,2), where
        ' the same value becomes 10.12. None of the new tables declares a foreign key, so the
        ' order of the five CREATE TABLE statements does not matter. The ALTERs that follow touch
        ' only existing tables.
        dataMigration.Scripts = "CREATE TABLE [dbo].[traARAPDP]( " & vbCrLf &
                vbTab & "[ID] [varchar](100) NOT NULL CONSTRAINT [DF_traARAPDP_ID]  DEFAULT (''), " & vbCrLf &
                vbTab & "[ParentID] [varchar](100) NOT NULL CONSTRAINT [DF_traARAPDP_ParentID]  DEFAULT (''), " & vbCrLf &
                vbTab & "[DPID] [varchar](100) NOT NULL CONSTRAINT [DF_traARAPDP_DPID]  DEFAULT (''), " & vbCrLf &
                vbTab & "[DPAmount] [decimal](18, 2) NOT NULL CONSTRAINT [DF_traARAPDP_DPAmount]  DEFAULT ((0)), " & vbCrLf &
                vbTab & "CONSTRAINT [PK_traARAPDP] PRIMARY KEY CLUSTERED  " & vbCrLf &
                vbTab & "( " & vbCrLf &
                "       [ID] ASC " & vbCrLf &
                vbTab & ") " & vbCrLf &
                ") " & vbCrLf &
                vbCrLf &
                "CREATE TABLE [dbo].[traARAPDPDet]( " & vbCrLf &
                vbTab & "[ID] [varchar](100) NOT NULL CONSTRAINT [DF_traARAPDPDet_ID]  DEFAULT (''), " & vbCrLf &
                vbTab & "[ParentDetID] [varchar](100) NOT NULL CONSTRAINT [DF_traARAPDPDet_ParentDetID]  DEFAULT (''), " & vbCrLf &
                vbTab & "[DPID] [varchar](100) NOT NULL CONSTRAINT [DF_traARAPDPDet_DPID]  DEFAULT(''), " & vbCrLf &
                vbTab & "[DPAmount] [decimal](18, 2) NOT NULL CONSTRAINT [DF_traARAPDPDet_DPAmount]  DEFAULT ((0)), " & vbCrLf &
                vbTab & "CONSTRAINT [PK_traARAPDPDet] PRIMARY KEY CLUSTERED  " & vbCrLf &
                vbTab & "( " & vbCrLf &
                "       [ID] ASC " & vbCrLf &
                vbTab & ") " & vbCrLf &
                ") " & vbCrLf &
                vbCrLf &
                "CREATE TABLE [dbo].[traARAPInvoice]( " & vbCrLf &
                vbTab & "[ID] [varchar](100) NOT NULL CONSTRAINT [DF_traARAPInvoice_ID]  DEFAULT (''), " & vbCrLf &
                vbTab & "[ParentID] [varchar](100) NOT NULL CONSTRAINT [DF_traARAPInvoice_ParentID]  DEFAULT (''), " & vbCrLf &
                vbTab & "[InvoiceNumber] [varchar](100) NOT NULL CONSTRAINT [DF_traARAPInvoice_InvoiceNumber]  DEFAULT (''), " & vbCrLf &
                vbTab & "[InvoiceDate] [datetime] NOT NULL CONSTRAINT [DF_traARAPInvoice_InvoiceDate]  DEFAULT (getdate()), " & vbCrLf &
                vbTab & "[CoAID] [int] NOT NULL CONSTRAINT [DF_traARAPInvoice_CoAID]  DEFAULT ((0)), " & vbCrLf &
                vbTab & "[PPN] [decimal](18, 2) NOT NULL CONSTRAINT [DF_traARAPInvoice_PPN]  DEFAULT ((0)), " & vbCrLf &
                vbTab & "[PPH] [decimal](18, 2) NOT NULL CONSTRAINT [DF_traARAPInvoice_PPH]  DEFAULT ((0)), " & vbCrLf &
                vbTab & "[TotalAmount] [decimal](18, 2) NOT NULL CONSTRAINT [DF_traARAPInvoice_TotalAmount]  DEFAULT ((0)), " & vbCrLf &
                vbTab & "[TotalDPP] [decimal](18, 2) NOT NULL CONSTRAINT [DF_traARAPInvoice_TotalDPP]  DEFAULT ((0)), " & vbCrLf &
                vbTab & "[TotalPPN] [decimal](18, 2) NOT NULL CONSTRAINT [DF_traARAPInvoice_TotalPPN]  DEFAULT ((0)), " & vbCrLf &
                vbTab & "[TotalPPH] [decimal](18, 2) NOT NULL CONSTRAINT [DF_traARAPInvoice_TotalPPH]  DEFAULT ((0)), " & vbCrLf &
                vbTab & "[StatusID] [int] NOT NULL CONSTRAINT [DF_traARAPInvoice_StatusID]  DEFAULT ((0)), " & vbCrLf &
                vbTab & "[IsDeleted] [bit] NOT NULL CONSTRAINT [DF_traARAPInvoice_IsDeleted]  DEFAULT ((0)), " & vbCrLf &
                vbTab & "[ReferencesNumber] [varchar](100) NOT NULL CONSTRAINT [DF_traARAPInvoice_ReferencesNumber]  DEFAULT (''), " & vbCrLf &
                vbTab & "[TaxInvoiceNumber] [varchar](100) NOT NULL CONSTRAINT [DF_traARAPInvoice_TaxInvoiceNumber]  DEFAULT (''), " & vbCrLf &
                vbTab & "[InvoiceNumberExternal] [varchar](100) NOT NULL CONSTRAINT [DF_traARAPInvoice_InvoiceNumberExternal]  DEFAULT (''), " & vbCrLf &
                vbTab & "[SubmitBy] [varchar](20) NOT NULL CONSTRAINT [DF_traARAPInvoice_SubmitBy]  DEFAULT (''), " & vbCrLf &
                vbTab & "[SubmitDate] [datetime] NOT NULL CONSTRAINT [DF_traARAPInvoice_SubmitDate]  DEFAULT (getdate()), " & vbCrLf &
                vbTab & "[ApproveL1] [varchar](20) NOT NULL CONSTRAINT [DF_traARAPInvoice_ApproveL1]  DEFAULT (''), " & vbCrLf &
                vbTab & "[ApproveL1Date] [datetime] NOT NULL CONSTRAINT [DF_traARAPInvoice_ApproveL1Date]  DEFAULT (getdate()), " & vbCrLf &
                vbTab & "[ApprovedBy] [varchar](20) NOT NULL CONSTRAINT [DF_traARAPInvoice_ApprovedBy]  DEFAULT (''), " & vbCrLf &
                vbTab & "[ApprovedDate] [datetime] NOT NULL CONSTRAINT [DF_traARAPInvoice_ApprovedDate]  DEFAULT (getdate()), " & vbCrLf &
                vbTab & "[JournalID] [varchar](100) NOT NULL CONSTRAINT [DF_traARAPInvoice_JournalID]  DEFAULT (''), " & vbCrLf &
                vbTab & "[Remarks] [varchar](250) NOT NULL CONSTRAINT [DF_traARAPInvoice_Remarks]  DEFAULT (''), " & vbCrLf &
                vbTab & "[CreatedBy] [varchar](20) NOT NULL CONSTRAINT [DF_traARAPInvoice_CreatedBy]  DEFAULT (''), " & vbCrLf &
                vbTab & "[CreatedDate] [datetime] NOT NULL CONSTRAINT [DF_traARAPInvoice_CreatedDate]  DEFAULT (getdate()), " & vbCrLf &
                vbTab & "[LogBy] [varchar](20) NOT NULL CONSTRAINT [DF_traARAPInvoice_LogBy]  DEFAULT (''), " & vbCrLf &
                vbTab & "[LogDate] [datetime] NOT NULL CONSTRAINT [DF_traARAPInvoice_LogDate]  DEFAULT (getdate()), " & vbCrLf &
                vbTab & "[LogInc] [int] NOT NULL CONSTRAINT [DF_traARAPInvoice_LogInc]  DEFAULT ((0)), " & vbCrLf &
                vbTab & "[PaymentDate] [datetime] NOT NULL CONSTRAINT [DF_traARAPInvoice_PaymentDate]  DEFAULT (getdate()), " & vbCrLf &
                vbTab & "[VoucherNumber] [varchar](100) NOT NULL CONSTRAINT [DF_traARAPInvoice_VoucherNumber]  DEFAULT (''), " & vbCrLf &
                vbTab & "[VoucherDate] [datetime] NOT NULL CONSTRAINT [DF_traARAPInvoice_VoucherDate]  DEFAULT (getdate()), " & vbCrLf &
                vbTab & "CONSTRAINT [PK_traARAPInvoice] PRIMARY KEY CLUSTERED  " & vbCrLf &
                vbTab & "( " & vbCrLf &
                "       [ID] ASC " & vbCrLf &
                vbTab & ")  " & vbCrLf &
                ")  " & vbCrLf &
                vbCrLf &
                "CREATE TABLE [dbo].[traARAPInvoiceItem]( " & vbCrLf &
                vbTab & "[ID] [varchar](100) NOT NULL CONSTRAINT [DF_traARAPInvoiceItem_ID]  DEFAULT (''), " & vbCrLf &
                vbTab & "[ParentID] [varchar](100) NOT NULL CONSTRAINT [DF_traARAPInvoiceItem_ParentID]  DEFAULT (''), " & vbCrLf &
                vbTab & "[ReferencesID] [varchar](100) NOT NULL CONSTRAINT [DF_traARAPInvoiceItem_ReferencesID]  DEFAULT (''), " & vbCrLf &
                vbTab & "[ReferencesDetailID] [varchar](100) NOT NULL CONSTRAINT [DF_traARAPInvoiceItem_ReferencesDetailID]  DEFAULT (''), " & vbCrLf &
                vbTab & "[ItemID] [int] NOT NULL CONSTRAINT [DF_traARAPInvoiceItem_ItemID]  DEFAULT ((0)), " & vbCrLf &
                vbTab & "[Amount] [decimal](18, 4) NOT NULL CONSTRAINT [DF_traARAPInvoiceItem_Amount]  DEFAULT ((0)), " & vbCrLf &
                vbTab & "[PPN] [decimal](18, 4) NOT NULL CONSTRAINT [DF_traARAPInvoiceItem_PPN]  DEFAULT ((0)), " & vbCrLf &
                vbTab & "[PPH] [decimal](18, 4) NOT NULL CONSTRAINT [DF_traARAPInvoiceItem_PPH]  DEFAULT ((0)), " & vbCrLf &
                vbTab & "[Rounding] [decimal](18, 4) NOT NULL CONSTRAINT [DF_traARAPInvoiceItem_Rounding]  DEFAULT ((0)), " & vbCrLf &
                vbTab & "[Quantity] [decimal](18, 4) NOT NULL CONSTRAINT [DF_traARAPInvoiceItem_Quantity]  DEFAULT ((0)), " & vbCrLf &
                vbTab & "[Weight] [decimal](18, 4) NOT NULL CONSTRAINT [DF_traARAPInvoiceItem_Weight]  DEFAULT ((0)), " & vbCrLf &
                vbTab & "[TotalWeight] [decimal](18, 4) NOT NULL CONSTRAINT [DF_traARAPInvoiceItem_TotalWeight]  DEFAULT ((0)), " & vbCrLf &
                vbTab & "[LevelItem] [int] NOT NULL CONSTRAINT [DF_traARAPInvoiceItem_LevelItem]  DEFAULT ((0)), " & vbCrLf &
                vbTab & "[ReferencesParentID] [varchar](100) NOT NULL CONSTRAINT [DF_traARAPInvoiceItem_ReferencesParentID]  DEFAULT (''), " & vbCrLf &
                vbTab & "CONSTRAINT [PK_traARAPInvoiceItem] PRIMARY KEY CLUSTERED  " & vbCrLf &
                vbTab & "( " & vbCrLf &
                "       [ID] ASC " & vbCrLf &
                vbTab & ") " & vbCrLf &
                ") " & vbCrLf &
                vbCrLf &
                "CREATE TABLE [dbo].[traARAPInvoiceStatus]( " & vbCrLf &
                vbTab & "[ID] [varchar](100) NOT NULL CONSTRAINT [DF_traARAPInvoiceStatus_ID]  DEFAULT (''), " & vbCrLf &
                vbTab & "[ParentID] [varchar](100) NOT NULL CONSTRAINT [DF_traARAPInvoiceStatus_ParentID]  DEFAULT (''), " & vbCrLf &
                vbTab & "[Status] [varchar](100) NOT NULL CONSTRAINT [DF_traARAPInvoiceStatus_Status]  DEFAULT (''), " & vbCrLf &
                vbTab & "[StatusBy] [varchar](20) NOT NULL CONSTRAINT [DF_traARAPInvoiceStatus_StatusBy]  DEFAULT (''), " & vbCrLf &
                vbTab & "[StatusDate] [datetime] NOT NULL CONSTRAINT [DF_traARAPInvoiceStatus_StatusDate]  DEFAULT (getdate()), " & vbCrLf &
                vbTab & "[Remarks] [varchar](250) NOT NULL CONSTRAINT [DF_traARAPInvoiceStatus_Remarks]  DEFAULT (''), " & vbCrLf &
                vbTab & "CONSTRAINT [PK_traARAPInvoiceStatus] PRIMARY KEY CLUSTERED  " & vbCrLf &
                vbTab & "( " & vbCrLf &
                "       [ID] ASC " & vbCrLf &
                vbTab & ") " & vbCrLf &
                ") " & vbCrLf &
                vbCrLf &
                "ALTER TABLE traSalesContractDet ADD DPAmount DECIMAL(18,4) NOT NULL CONSTRAINT DF_traSalesContractDet_DPAmount DEFAULT ((0)) " & vbCrLf &
                "ALTER TABLE traSalesContractDet ADD DPAmountPPN DECIMAL(18,4) NOT NULL CONSTRAINT DF_traSalesContractDet_DPAmountPPN DEFAULT ((0)) " & vbCrLf &
                "ALTER TABLE traSalesContractDet ADD DPAmountPPH DECIMAL(18,4) NOT NULL CONSTRAINT DF_traSalesContractDet_DPAmountPPH DEFAULT ((0)) " & vbCrLf &
                "ALTER TABLE traSalesContractDet ADD ReceiveAmount DECIMAL(18,4) NOT NULL CONSTRAINT DF_traSalesContractDet_ReceiveAmount DEFAULT ((0)) " & vbCrLf &
                "ALTER TABLE traSalesContractDet ADD ReceiveAmountPPN DECIMAL(18,4) NOT NULL CONSTRAINT DF_traSalesContractDet_ReceiveAmountPPN DEFAULT ((0)) " & vbCrLf &
                "ALTER TABLE traSalesContractDet ADD ReceiveAmountPPH DECIMAL(18,4) NOT NULL CONSTRAINT DF_traSalesContractDet_ReceiveAmountPPH DEFAULT ((0)) " & vbCrLf &
                "ALTER TABLE traSalesContractDet ADD AllocateDPAmount DECIMAL(18,4) NOT NULL CONSTRAINT DF_traSalesContractDet_AllocateDPAmount DEFAULT ((0)) " & vbCrLf &
                "ALTER TABLE traSalesContract ADD DPAmount DECIMAL(18,4) NOT NULL CONSTRAINT DF_traSalesContract_DPAmount DEFAULT ((0)) " & vbCrLf &
                "ALTER TABLE traSalesContract ADD DPAmountPPN DECIMAL(18,4) NOT NULL CONSTRAINT DF_traSalesContract_DPAmountPPN DEFAULT ((0)) " & vbCrLf &
                "ALTER TABLE traSalesContract ADD DPAmountPPH DECIMAL(18,4) NOT NULL CONSTRAINT DF_traSalesContract_DPAmountPPH DEFAULT ((0)) " & vbCrLf &
                "ALTER TABLE traSalesContract ADD ReceiveAmount DECIMAL(18,4) NOT NULL CONSTRAINT DF_traSalesContract_ReceiveAmount DEFAULT ((0)) " & vbCrLf &
                "ALTER TABLE traSalesContract ADD ReceiveAmountPPN DECIMAL(18,4) NOT NULL CONSTRAINT DF_traSalesContract_ReceiveAmountPPN DEFAULT ((0)) " & vbCrLf &
                "ALTER TABLE traSalesContract ADD ReceiveAmountPPH DECIMAL(18,4) NOT NULL CONSTRAINT DF_traSalesContract_ReceiveAmountPPH DEFAULT ((0)) " & vbCrLf &
                "ALTER TABLE traSalesContract ADD AllocateDPAmount DECIMAL(18,4) NOT NULL CONSTRAINT DF_traSalesContract_AllocateDPAmount DEFAULT ((0)) " & vbCrLf &
                "ALTER TABLE traAccountReceivable ADD PPNPercentage DECIMAL(18,2) NOT NULL CONSTRAINT DF_traAccountReceivable_PPNPercentage DEFAULT ((0)) " & vbCrLf &
                "ALTER TABLE traAccountReceivable ADD PPHPercentage DECIMAL(18,2) NOT NULL CONSTRAINT DF_traAccountReceivable_PPHPercentage DEFAULT ((0)) " & vbCrLf &
                "ALTER TABLE traAccountReceivable ADD TotalInvoiceAmount DECIMAL(18,4) NOT NULL CONSTRAINT DF_traAccountReceivable_TotalInvoiceAmount DEFAULT ((0)) " & vbCrLf &
                "ALTER TABLE traAccountReceivable ADD TotalDPPInvoiceAmount DECIMAL(18,4) NOT NULL CONSTRAINT DF_traAccountReceivable_TotalDPPInvoiceAmount DEFAULT ((0)) " & vbCrLf &
                "ALTER TABLE traAccountReceivable ADD TotalPPNInvoiceAmount DECIMAL(18,4) NOT NULL CONSTRAINT DF_traAccountReceivable_TotalPPNInvoiceAmount DEFAULT ((0)) " & vbCrLf &
                "ALTER TABLE traAccountReceivable ADD TotalPPHInvoiceAmount DECIMAL(18,4) NOT NULL CONSTRAINT DF_traAccountReceivable_TotalPPHInvoiceAmount DEFAULT ((0)) " & vbCrLf &
                "ALTER TABLE traAccountReceivable ADD IsDP BIT NOT NULL CONSTRAINT DF_traAccountReceivable_IsDP DEFAULT ((0)) " & vbCrLf &
                "ALTER TABLE traAccountReceivable ADD DPAmount DECIMAL(18,4) NOT NULL CONSTRAINT DF_traAccountReceivable_DPAmount DEFAULT ((0)) " & vbCrLf &
                "ALTER TABLE traAccountReceivable ADD ReceiveAmount DECIMAL(18,4) NOT NULL CONSTRAINT DF_traAccountReceivable_ReceiveAmount DEFAULT ((0)) " & vbCrLf &
                "ALTER TABLE traAccountReceivable ADD TotalAmountUsed DECIMAL(18,4) NOT NULL CONSTRAINT DF_traAccountReceivable_TotalAmountUsed DEFAULT ((0)) " & vbCrLf &
                "ALTER TABLE traAccountReceivable ADD InvoiceNumberBP VARCHAR(100) NOT NULL CONSTRAINT DF_traAccountReceivable_InvoiceNumberBP DEFAULT ('') " & vbCrLf &
                "ALTER TABLE traAccountPayable ADD PPNPercentage DECIMAL(18,2) NOT NULL CONSTRAINT DF_traAccountPayable_PPNPercentage DEFAULT ((0)) " & vbCrLf &
                "ALTER TABLE traAccountPayable ADD PPHPercentage DECIMAL(18,2) NOT NULL CONSTRAINT DF_traAccountPayable_PPHPercentage DEFAULT ((0)) " & vbCrLf &
                "ALTER TABLE traAccountPayable ADD TotalInvoiceAmount DECIMAL(18,4) NOT NULL CONSTRAINT DF_traAccountPayable_TotalInvoiceAmount DEFAULT ((0)) " & vbCrLf &
                "ALTER TABLE traAccountPayable ADD TotalDPPInvoiceAmount DECIMAL(18,4) NOT NULL CONSTRAINT DF_traAccountPayable_TotalDPPInvoiceAmount DEFAULT ((0)) " & vbCrLf &
                "ALTER TABLE traAccountPayable ADD TotalPPNInvoiceAmount DECIMAL(18,4) NOT NULL CONSTRAINT DF_traAccountPayable_TotalPPNInvoiceAmount DEFAULT ((0)) " & vbCrLf &
                "ALTER TABLE traAccountPayable ADD TotalPPHInvoiceAmount DECIMAL(18,4) NOT NULL CONSTRAINT DF_traAccountPayable_TotalPPHInvoiceAmount DEFAULT ((0)) " & vbCrLf &
                "ALTER TABLE traAccountPayable ADD IsDP BIT NOT NULL CONSTRAINT DF_traAccountPayable_IsDP DEFAULT ((0)) " & vbCrLf &
                "ALTER TABLE traAccountPayable ADD DPAmount DECIMAL(18,4) NOT NULL CONSTRAINT DF_traAccountPayable_DPAmount DEFAULT ((0)) " & vbCrLf &
                "ALTER TABLE traAccountPayable ADD ReceiveAmount DECIMAL(18,4) NOT NULL CONSTRAINT DF_traAccountPayable_ReceiveAmount DEFAULT ((0)) " & vbCrLf &
                "ALTER TABLE traAccountPayable ADD TotalAmountUsed DECIMAL(18,4) NOT NULL CONSTRAINT DF_traAccountPayable_TotalAmountUsed DEFAULT ((0)) " & vbCrLf &
                "ALTER TABLE traAccountPayable ADD InvoiceNumberBP VARCHAR(100) NOT NULL CONSTRAINT DF_traAccountPayable_InvoiceNumberBP DEFAULT ('') " & vbCrLf
        ' Read once for the whole 36-column step; the record saved for ID 11 carries a single
        ' LogBy value.
        dataMigration.LogBy = UI.usUserApp.UserID

        'cheking ID jika sudah ada, jika sudah ada maka tidak perlu generate lagi
        If Not DL.Migration.IsIDExists(sqlCon, sqlTrans, dataMigration.ID) Then
            ' One call carries five CREATE TABLE and 36 ALTER statements. A failure anywhere in it
            ' leaves ID 11 without a saved record, so the whole step is retried on the next run.
            DL.Migration.ExecuteScripts(sqlCon, sqlTrans, dataMigration.Scripts)
            ' Reached only after the long script call has returned without throwing.
            DL.Migration.SaveData(sqlCon, sqlTrans, dataMigration)
        End If
    End Sub

    ''' <summary>
    ''' Creates sysAppVersion with an int ID primary key defaulting to 0, a Version varchar and a
    ''' LogDate. No row is inserted here; the first row comes from step 15.
    ''' </summary>
    Private Shared Sub CreateTableAppVersion_ID12(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction)
        Dim dataMigration As New VO.Migration()
        dataMigration.ID = 12
        dataMigration.Name = "Create Table App Version"
        ' ID defaults to 0 and is the primary key, so an INSERT that omits ID can succeed only
        ' while no row with ID 0 exists. Step 15 relies on this by inserting only into an empty
        ' table.
        dataMigration.Scripts = "CREATE TABLE [dbo].[sysAppVersion](" & vbCrLf &
            vbTab & "[ID] [int] NOT NULL CONSTRAINT [DF_sysAppVersion_ID]  DEFAULT ((0)), " & vbCrLf &
            vbTab & "[Version] [varchar](100) NOT NULL CONSTRAINT [DF_sysAppVersion_Version]  DEFAULT (''), " & vbCrLf &
            vbTab & "[LogDate] [datetime] NOT NULL CONSTRAINT [DF_sysAppVersion_LogDate]  DEFAULT (GETDATE()), " & vbCrLf &
            "   CONSTRAINT [PK_sysAppVersion] PRIMARY KEY CLUSTERED " & vbCrLf &
            "   (" & vbCrLf &
            "   " & vbTab & "[ID] ASC" & vbCrLf &
            "   ) " & vbCrLf &
            ") " & vbCrLf &
            vbCrLf
        ' Same LogBy source. This step is saved before step 15, which reads the table it creates.
        dataMigration.LogBy = UI.usUserApp.UserID

        'cheking ID jika sudah ada, jika sudah ada maka tidak perlu generate lagi
        If Not DL.Migration.IsIDExists(sqlCon, sqlTrans, dataMigration.ID) Then
            ' Must have run, in this run or an earlier one, before step 15's script is executed.
            DL.Migration.ExecuteScripts(sqlCon, sqlTrans, dataMigration.Scripts)
            DL.Migration.SaveData(sqlCon, sqlTrans, dataMigration)
        End If
    End Sub

    ''' <summary>
    ''' Adds DPAmount to the AR and AP Det tables, nine amount columns to traDelivery and five to
    ''' traReceive: 16 ALTER statements (2 + 9 + 5), all DECIMAL(18,2) defaulting to 0.
    ''' </summary>
    Private Shared Sub AlterFeatureSalesDP_ID13(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction)
        Dim dataMigration As New VO.Migration()
        dataMigration.ID = 13
        ' The Name text ends with a trailing space and is passed on exactly as written.
        dataMigration.Name = "Alter Feature Sales DP 2 "
        ' traReceive gets the same five columns as the first five traDelivery ones. It does not
        ' get the four Transporter columns that only traDelivery receives here.
        dataMigration.Scripts = "ALTER TABLE traAccountReceivableDet ADD DPAmount DECIMAL(18,2) NOT NULL CONSTRAINT DF_traAccountReceivableDet_DPAmount DEFAULT ((0)) " & vbCrLf &
                        "ALTER TABLE traAccountPayableDet ADD DPAmount DECIMAL(18,2) NOT NULL CONSTRAINT DF_traAccountPayableDet_DPAmount DEFAULT ((0)) " & vbCrLf &
                        "ALTER TABLE traDelivery ADD AllocateDPAmount DECIMAL(18,2) NOT NULL CONSTRAINT DF_traDelivery_AllocateDPAmount DEFAULT ((0)) " & vbCrLf &
                        "ALTER TABLE traDelivery ADD TotalDownPaymentPPN DECIMAL(18,2) NOT NULL CONSTRAINT DF_traDelivery_TotalDownPaymentPPN DEFAULT ((0)) " & vbCrLf &
                        "ALTER TABLE traDelivery ADD TotalDownPaymentPPH DECIMAL(18,2) NOT NULL CONSTRAINT DF_traDelivery_TotalDownPaymentPPH DEFAULT ((0)) " & vbCrLf &
                        "ALTER TABLE traDelivery ADD TotalPaymentPPN DECIMAL(18,2) NOT NULL CONSTRAINT DF_traDelivery_TotalPaymentPPN DEFAULT ((0)) " & vbCrLf &
                        "ALTER TABLE traDelivery ADD TotalPaymentPPH DECIMAL(18,2) NOT NULL CONSTRAINT DF_traDelivery_TotalPaymentPPH DEFAULT ((0)) " & vbCrLf &
                        "ALTER TABLE traDelivery ADD TotalDownPaymentTransporterPPN DECIMAL(18,2) NOT NULL CONSTRAINT DF_traDelivery_TotalDownPaymentTransporterPPN DEFAULT ((0)) " & vbCrLf &
                        "ALTER TABLE traDelivery ADD TotalDownPaymentTransporterPPH DECIMAL(18,2) NOT NULL CONSTRAINT DF_traDelivery_TotalDownPaymentTransporterPPH DEFAULT ((0)) " & vbCrLf &
                        "ALTER TABLE traDelivery ADD TotalPaymentTransporterPPN DECIMAL(18,2) NOT NULL CONSTRAINT DF_traDelivery_TotalPaymentTransporterPPN DEFAULT ((0)) " & vbCrLf &
                        "ALTER TABLE traDelivery ADD TotalPaymentTransporterPPH DECIMAL(18,2) NOT NULL CONSTRAINT DF_traDelivery_TotalPaymentTransporterPPH DEFAULT ((0)) " & vbCrLf &
                        "ALTER TABLE traReceive ADD AllocateDPAmount DECIMAL(18,2) NOT NULL CONSTRAINT DF_traReceive_AllocateDPAmount DEFAULT ((0)) " & vbCrLf &
                        "ALTER TABLE traReceive ADD TotalDownPaymentPPN DECIMAL(18,2) NOT NULL CONSTRAINT DF_traReceive_TotalDownPaymentPPN DEFAULT ((0)) " & vbCrLf &
                        "ALTER TABLE traReceive ADD TotalDownPaymentPPH DECIMAL(18,2) NOT NULL CONSTRAINT DF_traReceive_TotalDownPaymentPPH DEFAULT ((0)) " & vbCrLf &
                        "ALTER TABLE traReceive ADD TotalPaymentPPN DECIMAL(18,2) NOT NULL CONSTRAINT DF_traReceive_TotalPaymentPPN DEFAULT ((0)) " & vbCrLf &
                        "ALTER TABLE traReceive ADD TotalPaymentPPH DECIMAL(18,2) NOT NULL CONSTRAINT DF_traReceive_TotalPaymentPPH DEFAULT ((0)) " & vbCrLf
        ' Assigned just before the guard, like every step.
        dataMigration.LogBy = UI.usUserApp.UserID

        'cheking ID jika sudah ada, jika sudah ada maka tidak perlu generate lagi
        If Not DL.Migration.IsIDExists(sqlCon, sqlTrans, dataMigration.ID) Then
            ' Adds columns to traReceive that step 15 later extends with matching Fee columns.
            DL.Migration.ExecuteScripts(sqlCon, sqlTrans, dataMigration.Scripts)
            DL.Migration.SaveData(sqlCon, sqlTrans, dataMigration)
        End If
    End Sub

    ''' <summary>
    ''' Adds a single TotalPriceDeduction column to traDelivery, defaulting to 0 for existing
    ''' deliveries.
    ''' </summary>
    Private Shared Sub DevelopmentOnProgress_ID14(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction)
        Dim dataMigration As New VO.Migration()
        dataMigration.ID = 14
        ' Shares this Name with step 15. Only the ID tells the two records apart.
        dataMigration.Name = "Development On Progress"
        dataMigration.Scripts = "ALTER TABLE traDelivery ADD TotalPriceDeduction DECIMAL(18,2) NOT NULL CONSTRAINT DF_traDelivery_TotalPriceDeduction DEFAULT ((0)) " & vbCrLf
        dataMigration.LogBy = UI.usUserApp.UserID

        'cheking ID jika sudah ada, jika sudah ada maka tidak perlu generate lagi
        If Not DL.Migration.IsIDExists(sqlCon, sqlTrans, dataMigration.ID) Then
            ' The one-statement script either adds the column or throws, and a throw stops the
            ' step before SaveData.
            DL.Migration.ExecuteScripts(sqlCon, sqlTrans, dataMigration.Scripts)
            DL.Migration.SaveData(sqlCon, sqlTrans, dataMigration)
        End If
    End Sub

    ''' <summary>
    ''' Adds six Fee columns, one on traAccountPayableDet and five on traReceive, then writes the
    ''' application version into sysAppVersion.
    ''' </summary>
    Private Shared Sub DevelopmentOnProgress_ID15(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction)
        Dim dataMigration As New VO.Migration()
        dataMigration.ID = 15
        dataMigration.Name = "Development On Progress"
        ' The version lines work in two moves. On an empty sysAppVersion, the INSERT adds one row
        ' that takes ID 0 and LogDate from the defaults; if any row already exists, NOT EXISTS
        ' makes it insert nothing. The UPDATE then has no WHERE clause and sets Version on every
        ' row. So an empty table ends with one row holding the new version, and a table with two
        ' rows ends with both rows holding it. LogDate is not touched by the UPDATE.
        dataMigration.Scripts = "ALTER TABLE traAccountPayableDet ADD DPAmountFee DECIMAL(18,2) NOT NULL CONSTRAINT DF_traAccountPayableDet_DPAmountFee DEFAULT ((0)) " & vbCrLf &
            "ALTER TABLE traReceive ADD AllocateDPAmountFee DECIMAL(18,2) NOT NULL CONSTRAINT DF_traReceive_AllocateDPAmountFee DEFAULT ((0)) " & vbCrLf &
            "ALTER TABLE traReceive ADD TotalDownPaymentPPNFee DECIMAL(18,2) NOT NULL CONSTRAINT DF_traReceive_TotalDownPaymentPPNFee DEFAULT ((0)) " & vbCrLf &
            "ALTER TABLE traReceive ADD TotalDownPaymentPPHFee DECIMAL(18,2) NOT NULL CONSTRAINT DF_traReceive_TotalDownPaymentPPHFee DEFAULT ((0)) " & vbCrLf &
            "ALTER TABLE traReceive ADD TotalPaymentPPNFee DECIMAL(18,2) NOT NULL CONSTRAINT DF_traReceive_TotalPaymentPPNFee DEFAULT ((0)) " & vbCrLf &
            "ALTER TABLE traReceive ADD TotalPaymentPPHFee DECIMAL(18,2) NOT NULL CONSTRAINT DF_traReceive_TotalPaymentPPHFee DEFAULT ((0)) " & vbCrLf &
            "INSERT INTO sysAppVersion (Version) SELECT '1.0.0.24' WHERE NOT EXISTS (SELECT 1 FROM sysAppVersion) " & vbCrLf &
            "UPDATE sysAppVersion SET Version='1.0.0.24'  " & vbCrLf
        ' Last step in the list. Its record is saved, and the version row written, only if all
        ' earlier steps in this run also succeeded.
        dataMigration.LogBy = UI.usUserApp.UserID

        'cheking ID jika sudah ada, jika sudah ada maka tidak perlu generate lagi
        If Not DL.Migration.IsIDExists(sqlCon, sqlTrans, dataMigration.ID) Then
            ' Needs sysAppVersion from step 12. On a fresh database, both run in the same
            ' transaction, and step 12 comes first.
            DL.Migration.ExecuteScripts(sqlCon, sqlTrans, dataMigration.Scripts)
            ' Once ID 15 is found, later runs no longer execute this version update. Moving to a
            ' new version value therefore needs a new step with a new ID.
            DL.Migration.SaveData(sqlCon, sqlTrans, dataMigration)
        End If
    End Sub
End Class
End Namespace
