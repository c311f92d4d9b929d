Namespace Utilities
    ''' <summary>Employees as lines of the CSV exports, in the columns of their headers.</summary>
    Public Class ExportImport
        Private Shared ReadOnly BasicColumns As String() = {"EmployeeCode", "EmployeeName", "EmployeeCodeInDevice", "CompanySName", "DepartmentSName", "Location", "Designation",
            "Grade", "Team", "CategorySName", "EmployementType", "Gender", "DOJ", "DOC", "EmployeeRFIDNumber", "ShiftRoaster", "EmployeesStatus", "DOR", "DeviceExpiryRule",
            "DeviceExpiryStartDate", "DeviceExpiryEndDate"}
        Private Shared ReadOnly OtherColumns As String() = {"EmployeeCode", "FatherName", "MotherName", "ContactNo", "eMail", "DOB", "PlaceOfBirth", "Nomenee1", "Nomenee2",
            "ResidentialAddress", "PermanentAddress", "BloodGroup", "Remarks", "LoginName"}

        ''' <summary>The row's basic details, dates in DateFormat.</summary>
        Public Shared Function FormatEmployeeRecord(Employees As DataTable, RowIndex As Integer, DateFormat As String) As String
            Return CsvLine(Employees.Rows(RowIndex), BasicColumns, DateFormat)
        End Function

        ''' <summary>The row's other details, dates in DateFormat.</summary>
        Public Shared Function FormatEmployeeRecordOther(Employees As DataTable, RowIndex As Integer, DateFormat As String) As String
            Return CsvLine(Employees.Rows(RowIndex), OtherColumns, DateFormat)
        End Function

        ''' <summary>The fields separated by commas; a field with a comma, quote or line break is quoted.</summary>
        Private Shared Function CsvLine(row As DataRow, columns As String(), DateFormat As String) As String
            Return String.Join(",", columns.Select(Function(column)
                                                       Dim value As Object = row(column)
                                                       Dim text As String = If(IsDBNull(value), "", If(TypeOf value Is Date, CDate(value).ToString(DateFormat), Convert.ToString(value)))
                                                       Return If(text.IndexOfAny({","c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0, """" & text.Replace("""", """""") & """", text)
                                                   End Function))
        End Function
    End Class
End Namespace
