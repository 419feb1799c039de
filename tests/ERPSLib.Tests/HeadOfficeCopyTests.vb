Imports System.Reflection
Imports ERPSLib

''' <summary>
''' The head-office copy of the masters: CollectDataForPostToHO at one database, DeleteDataAll
''' (the server and database overload where a class has it) and SaveDataAll at another database in
''' the same folder.
''' </summary>
Public Class HeadOfficeCopyTests
    Implements IClassFixture(Of Database)

    Private ReadOnly db As Database
    ''' <summary>
    ''' Each name selects an ERPSLib.BL class, an ERPSLib.VO class and a table named "mst" plus that
    ''' name.
    ''' </summary>
    Private Shared ReadOnly arrMasters() As String = {"Program", "Status", "UOM", "Gender", "BloodType", "MaritalStatus", "Nationality", "Religion",
                                                      "SalaryType", "PaymentTerm", "PaymentReferences", "PaymentType", "ChartOfAccountType", "CheckType", "Item"}

    Public Sub New(db As Database)
        Me.db = db
        db.Use()
    End Sub

    ''' <summary>
    ''' Finds ERPSLib.BL.&lt;class&gt; and invokes the one static method with that name and argument
    ''' count. Single throws if no overload, or more than one, has that count.
    ''' </summary>
    Private Shared Function CallBL(strClass As String, strMethod As String, ParamArray arrArgs() As Object) As Object
        Dim t As Type = GetType(BL.UOM).Assembly.GetType("ERPSLib.BL." & strClass)
        Return t.GetMethods().Single(Function(m) m.Name = strMethod AndAlso m.GetParameters().Length = arrArgs.Length).Invoke(Nothing, arrArgs)
    End Function

    ''' <summary>The master's VO with every column of the row that it has a property for.</summary>
    Friend Shared Function ToVO(strClass As String, dr As DataRow) As Object
        ' Creates the VO by name and copies every non-null column that has a same-named property,
        ' converting it with Convert.ChangeType. Columns with no such property are skipped.
        Dim clsData As Object = Activator.CreateInstance(GetType(VO.UOM).Assembly.GetType("ERPSLib.VO." & strClass))
        For Each dc As DataColumn In dr.Table.Columns
            Dim p As PropertyInfo = clsData.GetType().GetProperty(dc.ColumnName)
            If p IsNot Nothing AndAlso Not IsDBNull(dr(dc)) Then p.SetValue(clsData, Convert.ChangeType(dr(dc), p.PropertyType))
        Next
        Return clsData
    End Function

    <Fact>
    Public Sub Masters_AreCopiedIntoAnotherDatabase_ReplacingWhatWasThere()
        BL.BloodType.SaveData(True, New VO.BloodType With {.Name = "AB", .StatusID = VO.Status.Values.Active, .LogBy = "TESTER"})
        BL.MaritalStatus.SaveData(True, New VO.MaritalStatus With {.Name = "KAWIN", .StatusID = VO.Status.Values.Active, .LogBy = "TESTER"})
        BL.UOM.SaveData(True, New VO.UOM With {.Code = "KG", .Name = "KILOGRAM", .StatusID = VO.Status.Values.Active, .LogBy = "TESTER"})
        ' The Program row is saved and then deleted, so the copy has to carry the deleted flag.
        BL.Program.DeleteData(BL.Program.SaveData(True, New VO.Program With {.Name = "KARET", .LogBy = "TESTER"}))
        BL.Item.SaveData(True, New VO.Item With {.Code = "", .Name = "TBS", .UomID = 1, .StatusID = VO.Status.Values.Active, .Remarks = "", .LogBy = "TESTER"})
        ' The check type is inserted directly.
        db.Execute("INSERT INTO mstCheckType (ID, Initial, Name, StatusID) VALUES (1, 'I', 'MASUK', 1)")
        BL.Server.ServerDefault()
        Using sqlCon As SqlConnection = ERPSLib.DL.SQL.OpenConnection()
            ' The group is saved by TESTER and then edited by EDITOR, so CreatedBy and LogBy
            ' differ in the copy.
            Dim clsGroup As New VO.ChartOfAccountGroup With {.ID = 1, .Name = "KAS", .AliasName = "KAS", .COAType = 1, .StatusID = VO.Status.Values.Active, .LogBy = "TESTER"}
            DL.ChartOfAccountGroup.SaveData(sqlCon, Nothing, True, clsGroup)
            clsGroup.LogBy = "EDITOR"
            DL.ChartOfAccountGroup.SaveData(sqlCon, Nothing, False, clsGroup)
        End Using

        ' Target database in the same folder, named "HO". The two rows saved next have to be gone
        ' after the copy, according to the final asserts.
        Dim dbHO As New Database(True, db.Folder, "HO")
        BL.BloodType.SaveData(True, New VO.BloodType With {.Name = "LAMA", .StatusID = VO.Status.Values.Active, .LogBy = "TESTER"})
        BL.WorkHoursByDay.SaveData(True, New VO.WorkHoursByDay With {.Name = "SENIN", .WorkDay = 1, .WorkHours = 8, .StatusID = VO.Status.Values.Active, .Remarks = "", .LogBy = "TESTER"})

        ' Switches back so that the source masters are collected from db.
        db.Use()
        Dim dicData As New Dictionary(Of String, DataTable)
        BL.Server.ServerDefault()
        Using sqlCon As SqlConnection = ERPSLib.DL.SQL.OpenConnection()
            For Each strClass In arrMasters
                dicData(strClass) = CallBL(strClass, "CollectDataForPostToHO", sqlCon, Nothing)
            Next
            dicData("ChartOfAccountGroup") = DL.ChartOfAccountGroup.CollectDataForPostToHO(sqlCon, Nothing)
        End Using

        ' These classes have the server-and-database overload, so they are cleared here and
        ' skipped by the loop's DeleteDataAll.
        BL.MaritalStatus.DeleteDataAll(db.Folder, dbHO.Name, "", "")
        BL.BloodType.DeleteDataAll(db.Folder, dbHO.Name, "", "")
        BL.WorkHoursByDay.DeleteDataAll(db.Folder, dbHO.Name, "", "")
        ' Every delete and save runs in one transaction committed at the end.
        Using sqlCon As SqlConnection = ERPSLib.DL.SQL.OpenConnection()
            Dim sqlTrans As SqlTransaction = sqlCon.BeginTransaction()
            For Each strClass In arrMasters
                ' Each master is cleared before its collected rows are saved, so the copy replaces
                ' what was there.
                If strClass <> "BloodType" AndAlso strClass <> "MaritalStatus" Then CallBL(strClass, "DeleteDataAll", sqlCon, sqlTrans)
                For Each dr As DataRow In dicData(strClass).Rows
                    CallBL(strClass, "SaveDataAll", sqlCon, sqlTrans, ToVO(strClass, dr))
                Next
            Next
            DL.ChartOfAccountGroup.DeleteDataAll(sqlCon, sqlTrans)
            For Each dr As DataRow In dicData("ChartOfAccountGroup").Rows
                DL.ChartOfAccountGroup.SaveDataAll(sqlCon, sqlTrans, ToVO("ChartOfAccountGroup", dr))
            Next
            sqlTrans.Commit()
        End Using

        For Each strClass In arrMasters
            ' Row counts match per master, and WorkHoursByDay, which was not copied, ends up
            ' empty.
            Assert.Equal(db.Scalar("SELECT COUNT(ID) FROM mst" & strClass), dbHO.Scalar("SELECT COUNT(ID) FROM mst" & strClass))
        Next
        Assert.Equal(0D, dbHO.Scalar("SELECT COUNT(ID) FROM mstWorkHoursByDay"))
        Assert.Equal({"TESTER", "EDITOR"}, {CStr(dbHO.Scalar("SELECT CreatedBy FROM mstChartOfAccountGroup")), CStr(dbHO.Scalar("SELECT LogBy FROM mstChartOfAccountGroup"))})
        dbHO.Use()
        ' Only "AB" survives; "LAMA" was removed by DeleteDataAll.
        Assert.Equal({"AB"}, BL.BloodType.ListData().Rows.Cast(Of DataRow)().Select(Function(dr) CStr(dr("Name"))))
        ' The deleted Program keeps its IsDeleted flag in the copy.
        Assert.True(BL.Program.GetDetail(1).IsDeleted)
        Assert.Equal("KILOGRAM", BL.UOM.GetDetail(1).Name)
        Assert.Equal("MASUK", CStr(BL.CheckType.ListDataForCombo().Rows.Cast(Of DataRow)().Single()("Name")))
    End Sub
End Class
