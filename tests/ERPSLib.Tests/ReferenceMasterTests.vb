Imports ERPSLib

''' <summary>
''' The reference masters through their BL calls: saved new, listed and listed for a combo, read
''' back, edited, deleted (made inactive), and refused a second delete.
''' </summary>
Public Class ReferenceMasterTests
    Implements IClassFixture(Of Database)

    ''' <summary>
    ''' xUnit makes a new instance per test, so Use runs before every test while the Database
    ''' fixture itself stays shared by the class.
    ''' </summary>
    Public Sub New(db As Database)
        db.Use()
    End Sub

    ''' <summary>
    ''' Rows are matched with Object.Equals on boxed values, so the types must agree. For example,
    ''' Integer 5 does not equal a Long 5 read from the column, and a type mismatch yields no rows
    ''' rather than an error.
    ''' </summary>
    Friend Shared Function Rows(dt As DataTable, strColumn As String, objValue As Object) As DataRow()
        Return dt.Rows.Cast(Of DataRow)().Where(Function(dr) dr(strColumn).Equals(objValue)).ToArray()
    End Function

    ''' <summary>
    ''' One master's whole life through its BL calls; clsNew is late bound, as every master has ID,
    ''' Name, StatusID and LogBy. combo is Nothing for a master without a combo list.
    ''' </summary>
    Private Shared Sub Lifecycle(clsNew As Object, save As Action(Of Boolean, Object), list As Func(Of DataTable),
                                 combo As Func(Of DataTable), detail As Func(Of Integer, Object), delete As Action(Of Integer))
        ' These property sets are late bound, so a master lacking one of these members fails here
        ' at run time.
        clsNew.Name = "SATU"
        clsNew.StatusID = VO.Status.Values.Active
        clsNew.LogBy = "TESTER"
        ' True saves a new row, and the test relies on the save writing the new ID back into
        ' clsNew.
        save(True, clsNew)
        Dim intID As Integer = clsNew.ID
        ' Single also proves the ID is listed exactly once.
        Assert.Equal("SATU", CStr(Rows(list(), "ID", intID).Single()("Name")))
        If combo IsNot Nothing Then Assert.Single(Rows(combo(), "ID", intID))

        ' The edit goes through the object that detail returns, not clsNew, so the update works on
        ' what GetDetail reads back; LogBy is set on it before saving.
        Dim clsData As Object = detail(intID)
        Assert.Equal("SATU", CStr(clsData.Name))
        clsData.Name = "DUA"
        clsData.LogBy = "TESTER"
        save(False, clsData)
        Assert.Equal("DUA", CStr(detail(intID).Name))

        ' Delete keeps the row and marks it InActive, so detail still finds it. The combo list
        ' leaves it out, and a second delete throws a message containing tidak aktif.
        delete(intID)
        Assert.Equal(CInt(VO.Status.Values.InActive), CInt(detail(intID).StatusID))
        If combo IsNot Nothing Then Assert.Empty(Rows(combo(), "ID", intID))
        Assert.Contains("tidak aktif", Assert.ThrowsAny(Of Exception)(Sub() delete(intID)).Message)
    End Sub

    <Fact>
    Public Sub Gender_Lifecycle()
        ' Wrapping SaveData in Assert.True requires it to report success. PaymentTerm,
        ' PaymentReferences and PaymentType only call SaveData, so their result is not checked.
        Lifecycle(New VO.Gender, Sub(n, c) Assert.True(BL.Gender.SaveData(n, c)), AddressOf BL.Gender.ListData, AddressOf BL.Gender.ListDataForCombo, Function(i) BL.Gender.GetDetail(i), AddressOf BL.Gender.DeleteData)
    End Sub

    <Fact>
    Public Sub BloodType_Lifecycle()
        Lifecycle(New VO.BloodType, Sub(n, c) Assert.True(BL.BloodType.SaveData(n, c)), AddressOf BL.BloodType.ListData, AddressOf BL.BloodType.ListDataForCombo, Function(i) BL.BloodType.GetDetail(i), AddressOf BL.BloodType.DeleteData)
    End Sub

    <Fact>
    Public Sub MaritalStatus_Lifecycle()
        Lifecycle(New VO.MaritalStatus, Sub(n, c) Assert.True(BL.MaritalStatus.SaveData(n, c)), AddressOf BL.MaritalStatus.ListData, AddressOf BL.MaritalStatus.ListDataForCombo, Function(i) BL.MaritalStatus.GetDetail(i), AddressOf BL.MaritalStatus.DeleteData)
    End Sub

    <Fact>
    Public Sub Nationality_Lifecycle()
        Lifecycle(New VO.Nationality, Sub(n, c) Assert.True(BL.Nationality.SaveData(n, c)), AddressOf BL.Nationality.ListData, AddressOf BL.Nationality.ListDataForCombo, Function(i) BL.Nationality.GetDetail(i), AddressOf BL.Nationality.DeleteData)
    End Sub

    <Fact>
    Public Sub Religion_Lifecycle()
        Lifecycle(New VO.Religion, Sub(n, c) Assert.True(BL.Religion.SaveData(n, c)), AddressOf BL.Religion.ListData, AddressOf BL.Religion.ListDataForCombo, Function(i) BL.Religion.GetDetail(i), AddressOf BL.Religion.DeleteData)
    End Sub

    <Fact>
    Public Sub SalaryType_Lifecycle()
        Lifecycle(New VO.SalaryType, Sub(n, c) Assert.True(BL.SalaryType.SaveData(n, c)), AddressOf BL.SalaryType.ListData, AddressOf BL.SalaryType.ListDataForCombo, Function(i) BL.SalaryType.GetDetail(i), AddressOf BL.SalaryType.DeleteData)
    End Sub

    <Fact>
    Public Sub PaymentTerm_Lifecycle()
        Lifecycle(New VO.PaymentTerm, Sub(n, c) BL.PaymentTerm.SaveData(n, c), AddressOf BL.PaymentTerm.ListData, AddressOf BL.PaymentTerm.ListDataForCombo, Function(i) BL.PaymentTerm.GetDetail(i), AddressOf BL.PaymentTerm.DeleteData)
    End Sub

    <Fact>
    Public Sub PaymentReferences_Lifecycle()
        Lifecycle(New VO.PaymentReferences, Sub(n, c) BL.PaymentReferences.SaveData(n, c), AddressOf BL.PaymentReferences.ListData, AddressOf BL.PaymentReferences.ListDataForCombo, Function(i) BL.PaymentReferences.GetDetail(i), AddressOf BL.PaymentReferences.DeleteData)
    End Sub

    <Fact>
    Public Sub PaymentType_Lifecycle()
        Lifecycle(New VO.PaymentType, Sub(n, c) BL.PaymentType.SaveData(n, c), AddressOf BL.PaymentType.ListData, AddressOf BL.PaymentType.ListDataForCombo, Function(i) BL.PaymentType.GetDetail(i), AddressOf BL.PaymentType.DeleteData)
    End Sub

    <Fact>
    Public Sub EmployeeClass_Lifecycle_AndANameTakenByAnotherClassIsRefused()
        ' Lifecycle leaves this class renamed DUA and inactive, so the refused save shows that the
        ' duplicate-name check also counts an inactive row.
        Lifecycle(New VO.EmployeeClass, Sub(n, c) Assert.True(BL.EmployeeClass.SaveData(n, c)), AddressOf BL.EmployeeClass.ListData, AddressOf BL.EmployeeClass.ListDataForCombo, Function(i) BL.EmployeeClass.GetDetail(i), AddressOf BL.EmployeeClass.DeleteData)
        Dim clsOther As New VO.EmployeeClass With {.Name = "DUA", .StatusID = VO.Status.Values.Active, .LogBy = "TESTER"}
        Assert.Contains("Nama sudah ada", Assert.ThrowsAny(Of Exception)(Sub() BL.EmployeeClass.SaveData(True, clsOther)).Message)
    End Sub

    <Fact>
    Public Sub WorkHoursByDay_Lifecycle()
        ' The master-specific fields are set before Lifecycle fills in the common ones. Nothing is
        ' passed as combo, so both combo checks are skipped.
        Lifecycle(New VO.WorkHoursByDay With {.WorkDay = 1, .WorkHours = 8, .SalaryTypeID = 1, .Remarks = ""}, Sub(n, c) Assert.True(BL.WorkHoursByDay.SaveData(n, c)), AddressOf BL.WorkHoursByDay.ListData, Nothing, Function(i) BL.WorkHoursByDay.GetDetail(i), AddressOf BL.WorkHoursByDay.DeleteData)
    End Sub

    <Fact>
    Public Sub ChartOfAccountType_IsSavedEditedAndMadeInactive()
        ' This master runs its own steps because the test takes the new ID from SaveData's return
        ' value; no second delete is tried.
        Dim clsData As New VO.ChartOfAccountType With {.Name = "AKTIVA", .StatusID = VO.Status.Values.Active, .LogBy = "TESTER"}
        Dim intID As Integer = BL.ChartOfAccountType.SaveData(True, clsData)
        Assert.Equal("AKTIVA", CStr(Rows(BL.ChartOfAccountType.ListData(), "ID", intID).Single()("Name")))
        Assert.Single(Rows(BL.ChartOfAccountType.ListDataForCombo(), "ID", intID))
        clsData = BL.ChartOfAccountType.GetDetail(intID)
        clsData.Name = "PASIVA"
        BL.ChartOfAccountType.SaveData(False, clsData)
        Assert.Equal("PASIVA", BL.ChartOfAccountType.GetDetail(intID).Name)
        BL.ChartOfAccountType.DeleteData(intID)
        Assert.Equal(CInt(VO.Status.Values.InActive), BL.ChartOfAccountType.GetDetail(intID).StatusID)
        Assert.Empty(Rows(BL.ChartOfAccountType.ListDataForCombo(), "ID", intID))
    End Sub

    <Fact>
    Public Sub EmployeeSalaryTypeClass_Lifecycle_AndASecondRowForTheSamePairIsRefused()
        ' A salary type and an employee class are created first, so the pair row refers to rows
        ' made by this test.
        Dim clsType As New VO.SalaryType With {.Name = "BULANAN", .StatusID = VO.Status.Values.Active, .LogBy = "TESTER"}
        BL.SalaryType.SaveData(True, clsType)
        Dim intSalaryTypeID As Integer = clsType.ID
        Dim clsClass As New VO.EmployeeClass With {.Name = "GOLONGAN III", .StatusID = VO.Status.Values.Active, .LogBy = "TESTER"}
        BL.EmployeeClass.SaveData(True, clsClass)
        Dim clsData As New VO.EmployeeSalaryTypeClass With {.SalaryTypeID = intSalaryTypeID, .EmployeeClassID = clsClass.ID, .Salary = 3460000, .SalaryPerHour = 20000, .StatusID = VO.Status.Values.Active, .LogBy = "TESTER"}
        Assert.True(BL.EmployeeSalaryTypeClass.SaveData(True, clsData))
        Dim intID As Integer = clsData.ID
        Assert.Single(Rows(BL.EmployeeSalaryTypeClass.ListData(), "ID", intID))
        ' The two-argument GetDetail looks the row up by its pair and must find the same ID.
        Assert.Equal(intID, BL.EmployeeSalaryTypeClass.GetDetail(intSalaryTypeID, clsClass.ID).ID)

        ' The one-argument GetDetail reads by ID, and the salary round-trips as 3,460,000 before
        ' the edit.
        clsData = BL.EmployeeSalaryTypeClass.GetDetail(intID)
        Assert.Equal(3460000D, clsData.Salary)
        clsData.Salary = 3806000
        BL.EmployeeSalaryTypeClass.SaveData(False, clsData)
        Assert.Equal(3806000D, BL.EmployeeSalaryTypeClass.GetDetail(intID).Salary)

        ' A second row for the same pair is refused even with no salary set, so the check rests on
        ' the pair alone.
        Dim clsTwin As New VO.EmployeeSalaryTypeClass With {.SalaryTypeID = intSalaryTypeID, .EmployeeClassID = clsClass.ID, .StatusID = VO.Status.Values.Active, .LogBy = "TESTER"}
        Assert.Contains("sudah ada", Assert.ThrowsAny(Of Exception)(Sub() BL.EmployeeSalaryTypeClass.SaveData(True, clsTwin)).Message)

        ' Delete marks the row InActive, and a second delete is refused just as in Lifecycle.
        BL.EmployeeSalaryTypeClass.DeleteData(intID)
        Assert.Equal(CInt(VO.Status.Values.InActive), BL.EmployeeSalaryTypeClass.GetDetail(intID).StatusID)
        Assert.Contains("tidak aktif", Assert.ThrowsAny(Of Exception)(Sub() BL.EmployeeSalaryTypeClass.DeleteData(intID)).Message)
    End Sub
End Class
