/*
 * Holds one employee's record as fifteen string fields, each exposed through a get/set property
 * that stores and returns the value unchanged, with no validation, trimming or conversion. The
 * public constructor calls a private helper that sets every field to null, so a new instance
 * reports null for each property until a caller assigns it. Dates, status and type values are all
 * kept as text, so the code that fills or reads the object must do any parsing or formatting.
 */
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Diagnostics.Eventing.Reader;

public class EmployeeDetails
{
    private string _EmployeeCode;
    private string _EmployeeName;
    private string _CompanySName;
    private string _DepartmentSName;
    private string _SubDepartment;
    private string _Location;
    private string _Designation;
    private string _Division;
    private string _Grade;
    private string _EmployementType;
    private string _Gender;
    /// <summary>
    /// Join, confirmation and resignation dates are plain strings with no format enforced, so the
    /// object hands back exactly the text it was given.
    /// </summary>
    private string _DateOfJoin;
    private string _DateOfConfirm;
    private string _EmployeeStatus;
    private string _DateOfResign;

    public EmployeeDetails()
    {
        Constructor();
    }

    /// <summary>
    /// Sets all fifteen fields to null. C# already starts string fields at null, so a new object
    /// ends up in the same state either way; only the constructor calls this private helper.
    /// </summary>
    private void Constructor()
    {
        _EmployeeCode = null;
        _EmployeeName = null;
        _CompanySName = null;
        _DepartmentSName = null;
        _SubDepartment = null; 
        _Location = null;
        _Designation = null;
        _Division = null;
        _Grade = null;
        _EmployementType = null;
        _Gender = null;
        _DateOfJoin = null;
        _DateOfConfirm = null;
        _EmployeeStatus = null;
        _DateOfResign = null;
    }

    public string EmployeeCode
    {
        get { return _EmployeeCode; }
        set { this._EmployeeCode = value; }
    }

    public string EmployeeName
    {
        get { return _EmployeeName; }
        set { this._EmployeeName = value; }
    }

    public string CompanySName
    {
        get { return _CompanySName; }
        set { this._CompanySName = value; }
    }

    public string DepartmentSName
    {
        get { return _DepartmentSName; }
        set { this._DepartmentSName = value; }
    }

    public string SubDepartment
    {
        get { return _SubDepartment; }
        set { this._SubDepartment = value; }
    }

    public string Location
    {
        get { return _Location; }
        set { this._Location = value; }
    }

    public string Designation
    {
        get { return _Designation; }
        set { this._Designation = value; }
    }

    public string Division
    {
        get { return _Division; }
        set { this._Division = value; }
    }

    public string Grade
    {
        get { return _Grade; }
        set { this._Grade = value; }
    }

    public string EmployementType
    {
        get { return _EmployementType; }
        set { this._EmployementType = value; }
    }

    public string Gender
    {
        get { return _Gender; }
        set { this._Gender = value; }
    }
    
    public string DateOfJoin
    {
        get { return _DateOfJoin; }
        set { this._DateOfJoin = value; }
    }

    public string DateOfConfirm
    {
        get { return _DateOfConfirm; }
        set { this._DateOfConfirm = value; }
    }

    /// <summary>
    /// Status is free text, and nothing here ties it to whether DateOfResign is set or empty.
    /// </summary>
    public string EmployeeStatus
    {
        get { return _EmployeeStatus; }
        set { this._EmployeeStatus = value; }
    }

    public string DateOfResign
    {
        get { return _DateOfResign; }
        set { this._DateOfResign = value; }
    }

}
