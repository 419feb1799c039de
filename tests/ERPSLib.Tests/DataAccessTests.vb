Imports ERPSLib

''' <summary>
''' The DL classes that the desktop program calls directly, each through its DL calls on one
''' connection.
''' </summary>
Public Class DataAccessTests
    Implements IClassFixture(Of Database)

    ''' <summary>
    ''' Points the shared server settings at this class's database before each test.
    ''' </summary>
    Public Sub New(db As Database)
        db.Use()
    End Sub

    ''' <summary>
    ''' Resets the server to this class's database before opening, since other calls may have
    ''' switched it. It returns an open connection that the caller disposes.
    ''' </summary>
    Private Shared Function Connect() As SqlConnection
        BL.Server.ServerDefault()
        Return ERPSLib.DL.SQL.OpenConnection()
    End Function

    ''' <summary>
    ''' Returns the rows whose ID column equals objValue.
    ''' </summary>
    Private Shared Function Rows(dt As DataTable, objID As Object) As DataRow()
        Return ReferenceMasterTests.Rows(dt, "ID", objID)
    End Function

    <Fact>
    Public Sub Access_IsSavedEditedAndSoftDeleted_AndIsDeletedReadsTheSharedTransaction()
        Using sqlCon As SqlConnection = Connect()
            ' GetMaxID gives the next free ID: after intID is saved, it returns intID + 1.
            Dim intID As Integer = DL.Access.GetMaxID(sqlCon, Nothing)
            DL.Access.SaveData(sqlCon, Nothing, True, New VO.Access With {.ID = intID, .Name = "LIHAT", .LogBy = "TESTER"})
            Assert.True(DL.Access.DataExists(sqlCon, Nothing, intID))
            Assert.False(CBool(Rows(DL.Access.ListData(sqlCon, Nothing), intID).Single()("Pick")))
            DL.Access.SaveData(sqlCon, Nothing, False, New VO.Access With {.ID = intID, .Name = "UBAH", .LogBy = "TESTER"})
            Assert.Equal("UBAH", DL.Access.GetDetail(sqlCon, Nothing, intID).Name)
            Assert.Equal(intID + 1, DL.Access.GetMaxID(sqlCon, Nothing))

            ' The delete runs inside a transaction, while IsDeleted is given Nothing. It sees that
            ' uncommitted delete only through the Shared bolUseTrans and sqlTrans. The Finally
            ' clears them again so later DL calls do not pick up this transaction.
            Dim sqlTrans As SqlTransaction = sqlCon.BeginTransaction()
            DL.Access.DeleteData(sqlCon, sqlTrans, intID)
            ERPSLib.DL.SQL.bolUseTrans = True
            ERPSLib.DL.SQL.sqlTrans = sqlTrans
            Try
                Assert.True(DL.Access.IsDeleted(sqlCon, Nothing, intID))
            Finally
                ERPSLib.DL.SQL.bolUseTrans = False
                ERPSLib.DL.SQL.sqlTrans = Nothing
            End Try
            ' Rolling back undoes the soft delete, so the same check now reads false.
            sqlTrans.Rollback()
            Assert.False(DL.Access.IsDeleted(sqlCon, Nothing, intID))
        End Using
    End Sub

    <Fact>
    Public Sub Modules_AreSavedAndSoftDeleted_AndTheListsLeaveDeletedOnesOut()
        Using sqlCon As SqlConnection = Connect()
            ' Module 39 is saved with a fixed ID, and the second module takes the next ID from
            ' GetMaxID, which the edit below expects to be 40.
            DL.Modules.SaveData(sqlCon, Nothing, True, New VO.Modules With {.ID = 39, .Name = "ABSENSI", .LogBy = "TESTER"})
            DL.Modules.SaveData(sqlCon, Nothing, True, New VO.Modules With {.ID = DL.Modules.GetMaxID(sqlCon, Nothing), .Name = "GAJI", .LogBy = "TESTER"})
            ' Only 39 is offered for post data, while the combo lists both modules.
            Assert.Equal({39}, DL.Modules.ListDataForPostData(sqlCon, Nothing).Rows.Cast(Of DataRow)().Select(Function(dr) CInt(dr("ID"))))
            Assert.Equal(2, DL.Modules.ListDataForCombo(sqlCon, Nothing).Rows.Count)
            DL.Modules.SaveData(sqlCon, Nothing, False, New VO.Modules With {.ID = 40, .Name = "PENGGAJIAN", .LogBy = "TESTER"})
            Assert.Equal("PENGGAJIAN", DL.Modules.GetDetail(sqlCon, Nothing, 40).Name)

            ' Delete is soft: the row still exists and ListData still shows both. The post-data
            ' list and the combo drop it.
            DL.Modules.DeleteData(sqlCon, Nothing, 39)
            Assert.True(DL.Modules.IsDeleted(sqlCon, Nothing, 39))
            Assert.True(DL.Modules.DataExists(sqlCon, Nothing, 39))
            Assert.Empty(DL.Modules.ListDataForPostData(sqlCon, Nothing).Rows)
            Assert.Single(DL.Modules.ListDataForCombo(sqlCon, Nothing).Rows)
            Assert.Equal(2, DL.Modules.ListData(sqlCon, Nothing).Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub ChartOfAccountGroup_IsListedWithItsTypeAndMadeInactive()
        ' The account type is saved through BL on its own connection before the group refers to it
        ' by ID.
        Dim intTypeID As Integer = BL.ChartOfAccountType.SaveData(True, New VO.ChartOfAccountType With {.Name = "AKTIVA", .StatusID = VO.Status.Values.Active, .LogBy = "TESTER"})
        Using sqlCon As SqlConnection = Connect()
            Dim clsData As New VO.ChartOfAccountGroup With {.ID = DL.ChartOfAccountGroup.GetMaxID(sqlCon, Nothing), .Name = "KAS", .AliasName = "KAS DAN BANK",
                                                            .COAType = intTypeID, .StatusID = VO.Status.Values.Active, .LogBy = "TESTER"}
            DL.ChartOfAccountGroup.SaveData(sqlCon, Nothing, True, clsData)
            ' ListData joins in the type, giving its name in the Tipe column.
            Assert.Equal("AKTIVA", CStr(Rows(DL.ChartOfAccountGroup.ListData(sqlCon, Nothing), clsData.ID).Single()("Tipe")))
            clsData.AliasName = "KAS"
            DL.ChartOfAccountGroup.SaveData(sqlCon, Nothing, False, clsData)
            Assert.Equal("KAS", DL.ChartOfAccountGroup.GetDetail(sqlCon, Nothing, clsData.ID).AliasName)

            ' Delete sets status 2 and drops the group from the combo list.
            DL.ChartOfAccountGroup.DeleteData(sqlCon, Nothing, clsData.ID)
            Assert.Equal(2, DL.ChartOfAccountGroup.GetStatusID(sqlCon, Nothing, clsData.ID))
            Assert.Empty(Rows(DL.ChartOfAccountGroup.ListDataForCombo(sqlCon, Nothing), clsData.ID))
        End Using
    End Sub

    <Fact>
    Public Sub PaymentTypeCategory_CodeAndNameAreCheckedAgainstOtherRowsOnly()
        Using sqlCon As SqlConnection = Connect()
            Dim clsData As New VO.PaymentTypeCategory With {.ID = DL.PaymentTypeCategory.GetMaxID(sqlCon, Nothing), .Code = "TN", .Name = "TUNAI",
                                                            .StatusID = VO.Status.Values.Active, .LogBy = "TESTER"}
            DL.PaymentTypeCategory.SaveData(sqlCon, Nothing, True, clsData)
            ' The code lookup ignores case and skips the row whose ID is passed. Against the row's
            ' own ID it finds nothing; against ID + 1 it finds TN.
            Assert.False(DL.PaymentTypeCategory.DataExistsCode(sqlCon, Nothing, "tn", clsData.ID))
            Assert.True(DL.PaymentTypeCategory.DataExistsCode(sqlCon, Nothing, "tn", clsData.ID + 1))
            ' With 0 as the ID to skip, the name is found.
            Assert.True(DL.PaymentTypeCategory.DataExistsName(sqlCon, Nothing, "TUNAI", 0))
            Assert.Single(Rows(DL.PaymentTypeCategory.ListData(sqlCon, Nothing), clsData.ID))

            ' Delete sets status 2, which GetStatusID and GetDetail both read back, and the combo
            ' drops the row.
            DL.PaymentTypeCategory.DeleteData(sqlCon, Nothing, clsData.ID)
            Assert.Equal(2, DL.PaymentTypeCategory.GetStatusID(sqlCon, Nothing, clsData.ID))
            Assert.Equal(2, DL.PaymentTypeCategory.GetDetail(sqlCon, Nothing, clsData.ID).StatusID)
            Assert.Empty(Rows(DL.PaymentTypeCategory.ListDataForCombo(sqlCon, Nothing), clsData.ID))
        End Using
    End Sub
End Class
