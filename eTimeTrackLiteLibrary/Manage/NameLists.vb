Namespace Manage
    ''' <summary>The name lists the pages bind (Id as value, Name as text), ordered by name.</summary>
    Friend Module NameLists
        ''' <summary>
        ''' Appends one RecordList per returned row, taking the first column as Id and the second as
        ''' Name. The list is never cleared, so calling twice on the same list repeats every entry.
        ''' </summary>
        Friend Sub Fill(ByRef List As ArrayList, ByRef objError As ErrorObj, sql As String, ParamArray parameters As Object())
            Try
                For Each row As DataRow In DatabaseConnection.GetTable(sql, parameters).Rows
                    ' A NULL in either of the first two columns fails the cast and ends the loop
                    ' in the Catch.
                    List.Add(New RecordList With {.Id = CInt(row(0)), .Name = CStr(row(1)), .Valuename = "0"})
                Next
            Catch ex As Exception
                ' Rows added before the failure stay in the list, and this message replaces any
                ' earlier one.
                objError.Message = ex.Message
            End Try
        End Sub
    End Module

    Partial Public Class DepartmentManagement
        Public Shared Sub GetDepartmentNamesList(ByRef DepartmentList As ArrayList, ByRef objError As ErrorObj)
            Fill(DepartmentList, objError, "SELECT DepartmentId, DepartmentFName FROM Departments ORDER BY DepartmentFName")
        End Sub
    End Class

    Partial Public Class CompanyManagement
        ''' <summary>The user's companies (CompanyIdList "1,2"); invisible ones only with AccessInvisible.</summary>
        Public Shared Sub GetCompanyNamesList(ByRef CompanyList As ArrayList, AccessInvisible As Boolean, CompanyIdList As String, ByRef objError As ErrorObj)
            ' Spaces are removed because FIND_IN_SET matches only exact items: "1, 2" becomes
            ' "1,2", so both companies match. An empty or Nothing list matches no company. When
            ' @Invisible is true, the IsInvisible test is skipped.
            Fill(CompanyList, objError, "SELECT CompanyId, CompanyFName FROM Companies WHERE FIND_IN_SET(CompanyId, @Companies) AND (@Invisible OR IsInvisible=0) ORDER BY CompanyFName",
                "@Companies", If(CompanyIdList, "").Replace(" ", ""), "@Invisible", AccessInvisible)
        End Sub
    End Class

    Partial Public Class CategoryManagement
        ''' <summary>Adds the categories after what the list already holds.</summary>
        Public Shared Sub GetCategoryNamesList(ByRef CategoryList As ArrayList, ByRef objError As ErrorObj)
            Fill(CategoryList, objError, "SELECT CategoryId, CategoryFName FROM Categories ORDER BY CategoryFName")
        End Sub
    End Class

    Partial Public Class ShiftManagement
        Public Shared Sub GetShiftNamesListByShiftType(ShiftType As String, ByRef ShiftList As ArrayList, ByRef objError As ErrorObj)
            ' ShiftType must equal the stored value exactly, and a type with no shifts adds
            ' nothing.
            Fill(ShiftList, objError, "SELECT ShiftId, ShiftFName FROM Shifts WHERE ShiftType=@Type ORDER BY ShiftFName", "@Type", ShiftType)
        End Sub
    End Class

    Partial Public Class LeaveTypeManagement
        ''' <summary>Every leave type: LeaveTypeId, LeaveTypeFName, LeaveTypeSName, MarkedAs, Gender, YearlyLimit.</summary>
        Public Shared Sub GetLeaveTypeDetails(ByRef LeaveTypes As DataView, ByRef objError As ErrorObj)
            Try
                ' On failure LeaveTypes keeps the view it was passed, which may be Nothing.
                LeaveTypes = DatabaseConnection.GetTable("SELECT LeaveTypeId, LeaveTypeFName, LeaveTypeSName, MarkedAs, Gender, YearlyLimit FROM LeaveTypes ORDER BY LeaveTypeId").DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
            End Try
        End Sub

        ''' <summary>The leave types by short name, in id order, each with Valuename "0".</summary>
        Public Shared Sub GetLeaveTypeNamesList(ByRef LeaveTypeList As ArrayList, ByRef objError As ErrorObj)
            ' Unlike the other lists, this one is in id order rather than name order, because it
            ' sorts by LeaveTypeId.
            Fill(LeaveTypeList, objError, "SELECT LeaveTypeId, LeaveTypeSName FROM LeaveTypes ORDER BY LeaveTypeId")
        End Sub
    End Class
End Namespace
