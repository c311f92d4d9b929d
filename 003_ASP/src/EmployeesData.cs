/*
 * Wraps a single employee code in a get/set property. The constructor's helper sets the code to
 * null, so it reads null until a caller assigns one.
 */
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;

public class EmployeesData
{ 
    private string _EmployeeCode;    
    public EmployeesData()
	{
        Constructor();
	}

    private void Constructor()
    {
        _EmployeeCode = null;
    }

    public string EmployeeCode
    {
        get { return _EmployeeCode; }
        set { this._EmployeeCode = value; }
    }

}
