''' <summary>
''' Two databases in two folders: the head office (VO.DefaultServer.VPS) and the location
''' (VO.DefaultServer.Server), each with the reference rows that the HR lists join.
''' </summary>
Public Class HeadOfficeAndLocation
    Implements IDisposable

    ''' <summary>
    ''' Two separate databases, each in its own folder.
    ''' </summary>
    Public ReadOnly HeadOffice As New Database()
    Public ReadOnly Location As New Database()

    Public Sub New()
        ' Both databases get the same reference rows, so the HR list joins resolve on either
        ' server.
        For Each db In {HeadOffice, Location}
            db.Execute("INSERT INTO mstCompany (ID, Name, CompanyInitial) VALUES (2, 'PT SAWIT JAYA', 'SJ')
INSERT INTO mstProgram (ID, Name) VALUES (1, 'SAWIT')
INSERT INTO mstGender (ID, Name, StatusID) VALUES (1, 'PRIA', 1)
INSERT INTO mstBloodType (ID, Name, StatusID) VALUES (1, 'O', 1)
INSERT INTO mstReligion (ID, Name, StatusID) VALUES (1, 'ISLAM', 1)
INSERT INTO mstMaritalStatus (ID, Name, StatusID) VALUES (1, 'KAWIN', 1)
INSERT INTO mstNationality (ID, Name, StatusID) VALUES (1, 'INDONESIA', 1)
INSERT INTO mstSalaryType (ID, Name, StatusID) VALUES (1, 'HARIAN', 1)
INSERT INTO mstEmployeeClass (ID, Name, StatusID) VALUES (1, 'GOLONGAN I', 1)
INSERT INTO mstCheckType (ID, Initial, Name, StatusID) VALUES (1, 'I', 'MASUK', 1)
INSERT INTO mstCheckType (ID, Initial, Name, StatusID) VALUES (2, 'O', 'KELUAR', 1)")
        Next
        ' The location's VPS is set to the head-office folder, and the location becomes the active
        ' database.
        Location.VPS = HeadOffice.Folder
        Location.Use()
    End Sub

    ''' <summary>A new employee with every reference set to the rows above.</summary>
    Public Shared Function NewEmployee(strName As String) As ERPSLib.VO.Employee
        ' TimeIn 8:00 and TimeOut 17:00 give 8 work hours with a 60-minute break. Every reference
        ' ID is 1, and ClassID 1 is "GOLONGAN I".
        Return New ERPSLib.VO.Employee With {.UserID = "", .IdentityCardNumber = "3201", .FullName = strName, .PlaceOfBirth = "MEDAN",
            .BirthDate = #1/2/1990#, .GenderID = 1, .BloodTypeID = 1, .Address = "JL. MERDEKA", .ReligionID = 1, .MaritalStatusID = 1,
            .NationalityID = 1, .SalaryTypeID = 1, .JoinDate = #1/1/2020#, .Remarks = "", .PhoneNumber = "0812", .TimeIn = #8:00:00 AM#,
            .TimeOut = #5:00:00 PM#, .StatusID = 1, .Position = "MANDOR", .Department = "KEBUN", .ClassID = 1, .LogBy = "TESTER"}
    End Function

    ''' <summary>
    ''' Disposes both databases.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        HeadOffice.Dispose()
        Location.Dispose()
    End Sub
End Class
