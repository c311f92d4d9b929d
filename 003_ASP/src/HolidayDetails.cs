/*
 * Holds one holiday as four strings (name, date, company short name and remarks) behind
 * pass-through get/set properties. The constructor's helper sets each one to null, so any property
 * not yet assigned reads null.
 */
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;

public class HolidayDetails
{ 
    private string _HolidayName;
    /// <summary>
    /// The holiday date is stored as text with no format check, so callers must parse it before
    /// comparing or sorting.
    /// </summary>
    private string _HolidayDate;
    private string _CompanySName;
    private string _Remarks;
    
    public HolidayDetails()
	{
        Constructor();
	}

    private void Constructor()
    {
        _HolidayName = null;
        _HolidayDate = null;
        _CompanySName = null;
        _Remarks = null;
    }

    public string HolidayName
    {
        get { return _HolidayName; }
        set { this._HolidayName = value; }
    }

    public string HolidayDate
    {
        get { return _HolidayDate; }
        set { this._HolidayDate = value; }
    }

    public string CompanySName
    {
        get { return _CompanySName; }
        set { this._CompanySName = value; }
    }

    public string Remarks
    {
        get { return _Remarks; }
        set { this._Remarks = value; }
    }

}
