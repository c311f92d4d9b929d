/*
 * Holds one employee leave entry as seven strings behind pass-through get/set properties, and a
 * private helper called from the constructor sets each one to null. Nothing links the fields to
 * each other: the object does not check that the from date comes before the to date, or that the
 * duration matches that range.
 */
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;

public class LeaveEntryDetails
{ 
    private string _EmployeeCode;
    private string _LeaveFromDate;
    private string _LeaveToDate;
    private string _LeaveDuration;
    private string _LeaveTypeSName;
    /// <summary>
    /// Approval is kept as a string, not a bool, so the object stores whatever text the caller
    /// sets.
    /// </summary>
    private string _IsApproved;
    private string _Remarks;
    
    public LeaveEntryDetails()
	{
        Constructor();
	}

    private void Constructor()
    {
        _EmployeeCode = null;
        _LeaveFromDate = null;
        _LeaveToDate = null;
        _LeaveDuration = null;
        _LeaveTypeSName = null;
        _IsApproved = null;
        _Remarks = null;
    }

    public string EmployeeCode
    {
        get { return _EmployeeCode; }
        set { this._EmployeeCode = value; }
    }

    public string LeaveFromDate
    {
        get { return _LeaveFromDate; }
        set { this._LeaveFromDate = value; }
    }

    public string LeaveToDate
    {
        get { return _LeaveToDate; }
        set { this._LeaveToDate = value; }
    }

    public string LeaveDuration
    {
        get { return _LeaveDuration; }
        set { this._LeaveDuration = value; }
    }

    public string LeaveTypeSName
    {
        get { return _LeaveTypeSName; }
        set { this._LeaveTypeSName = value; }
    }

    public string IsApproved
    {
        get { return _IsApproved; }
        set { this._IsApproved = value; }
    }

    public string Remarks
    {
        get { return _Remarks; }
        set { this._Remarks = value; }
    }
}
