// Manage_DeviceList's page load and grid: Page_Load, PopulateDataGrid, dtTempDevices,
// GenerateAuditLog, ShowMessage and the Get All Users, Delete All Users and Delete All Logs
// commands; and the handler of the Change button (IP address, card key, web server), whose New
// methods are in Manage_DeviceList.DeviceSettings.aspx.cs.
using System;
using System.Collections;
using System.Data;
using eTimeTrackLiteLibrary.Data.Admin;
using eTimeTrackLiteLibrary.Data.Common;
using eTimeTrackLiteLibrary.Data.Master;
using eTimeTrackLiteLibrary.Manage;

public partial class Manage_DeviceList
{
    protected void Page_Load(object sender, EventArgs e)
    {
        // The session token must equal the AuthToken cookie; a missing value on either side or any
        // mismatch sends the user to LogOut.aspx before any other check runs.
        if (Session["AuthToken"] == null || Request.Cookies["AuthToken"] == null || !Session["AuthToken"].ToString().Equals(Request.Cookies["AuthToken"].Value))
            Response.Redirect("~/LogOut.aspx");
        User user = Session["LoginUser"] as User;
        if (user == null)
        {
            // With no logged-in user, the script sends the parent frame, not this frame, back to
            // Default.aspx, and Response.End stops the rest of the page.
            Response.Write("<script type='text/javascript'>window.parent.location.href='../Default.aspx'</script>");
            Response.End();
        }
        // Only users holding the DeviceManagement permission may stay on the page.
        if (!user.PermissionNameList.Contains("DeviceManagement")) Response.Redirect("~/UserPermissions.aspx");
        // The grid is filled on the first request only; postbacks rely on the grid's own state and
        // on dtTempDevices held in ViewState.
        if (!IsPostBack) PopulateDataGrid();
    }

    /// <summary>Lists the devices; dtTempDevices keeps the same rows, keyed by serial number.</summary>
    public void PopulateDataGrid()
    {
        DataView view = new DataView();
        ErrorObj objError = new ErrorObj();
        DeviceManagement.GetDeviceDetails(ref view, ref objError, "DeviceSName", "");
        // On a lookup error the message is shown and the grid and dtTempDevices are left as they
        // were.
        if (objError.Message != "") { ShowMessage(objError); return; }
        grid_Devices.DataSource = view;
        grid_Devices.DataBind();
        DataTable devices = view.ToTable("Devices");
        // Keying on SerialNumber lets the helpers find a device row by serial number with
        // Rows.Find.
        devices.PrimaryKey = new[] { devices.Columns["SerialNumber"] };
        // The table goes into ViewState through the setter below, so this format applies when it
        // is serialized there.
        devices.RemotingFormat = SerializationFormat.Binary;
        dtTempDevices = devices;
    }

    private DataTable dtTempDevices
    {
        // Before a table is stored, callers get a new empty table with no columns and no primary
        // key.
        get { return (DataTable)ViewState["dtTempDevices"] ?? new DataTable(); }
        set { ViewState["dtTempDevices"] = value; }
    }

    public void GenerateAuditLog(ref AuditLogs objAuditLogs)
    {
        objAuditLogs.IPAddress = eTimeTrackLiteLibrary.Utilities.CommonFunctions.GetIpAddress();
        // The timestamp is local time in 24-hour form with seconds.
        objAuditLogs.LogDateTime = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss");
        objAuditLogs.URLDetail = Request.Url.ToString();
    }

    /// <summary>Shows the error, or that the commands were queued when there is none.</summary>
    public void ShowMessage(ErrorObj objError)
    {
        // An empty message counts as success.
        string message = objError.Message == "" ? "Command added successfully." : objError.Message;
        // Encoding keeps quotes and line breaks in the message from breaking the alert's string
        // literal.
        Page.ClientScript.RegisterStartupScript(GetType(), "regJSval", "alert('" + System.Web.HttpUtility.JavaScriptStringEncode(message) + "');", true);
    }

    public void GetAllUsersNew(ref ErrorObj objErrorObj, ref string strError, string strSelectAll, ref string checkedCount)
    {
        QueueCommands("Get All Users", new[] { "DATA QUERY USERINFO" }, ref objErrorObj, ref strError, strSelectAll, ref checkedCount);
    }

    public void DeleteAllUsersNew(ref ErrorObj objErrorObj, ref string strError, string strSelectAll, ref string checkedCount)
    {
        QueueCommands("Delete All Users", new[] { "CLEAR DATA" }, ref objErrorObj, ref strError, strSelectAll, ref checkedCount);
    }

    public void DeleteAllLogsNew(ref ErrorObj objErrorObj, ref string strError, string strSelectAll, ref string checkedCount)
    {
        QueueCommands("Delete All Logs", new[] { "CLEAR LOG", "CLEAR PHOTO" }, ref objErrorObj, ref strError, strSelectAll, ref checkedCount);
    }

    /// <summary>
    /// Queues the commands for the checked devices ("0") or every listed one, Mobile left out, as
    /// the New methods of the other pieces do; strError collects the serial numbers that failed.
    /// </summary>
    private void QueueCommands(string title, string[] commands, ref ErrorObj objErrorObj, ref string strError, string strSelectAll, ref string checkedCount)
    {
        var devices = new ArrayList();
        // In selected mode the entries are the grid's Hashtable records; in all mode they are
        // dtTempDevices rows read by grid row index, so the table must hold at least as many rows
        // as the grid.
        if (strSelectAll == "0") { if (grid_Devices.SelectedRecords != null) devices.AddRange(grid_Devices.SelectedRecords); }
        else for (int i = 0; i < grid_Devices.Rows.Count; i++) devices.Add(dtTempDevices.Rows[i]);
        foreach (object device in devices)
        {
            // Entries can be a DataRow or a Hashtable, so both fields are read whichever way fits.
            string name = Convert.ToString(device is DataRow row ? row["DeviceSName"] : ((Hashtable)device)["DeviceSName"]);
            string serialnumber = Convert.ToString(device is DataRow r ? r["SerialNumber"] : ((Hashtable)device)["SerialNumber"]);
            if (name == "Mobile") continue;
            // Only selected mode sets the count; the caller turns a count left at "0" into the
            // select-a-device prompt.
            if (strSelectAll == "0") checkedCount = "1";
            foreach (string command in commands)
            {
                int commandId = 0;
                // Each command is queued once per device; Delete All Logs queues two, CLEAR LOG
                // and then CLEAR PHOTO.
                DeviceManagement.AddDeviceCommand(serialnumber, new DeviceCommand { Title = title, Type = title, DeviceCommand = "C:UniqueId:" + command + "\n" },
                    DateTime.Now.ToString("yyyy-MM-dd HH:mm"), "1900-01-01", ref objErrorObj, ref commandId, "");
            }
            // The error is checked after all of the device's commands, so each failing device adds
            // one serial number.
            if (objErrorObj.Message != "") strError = strError + serialnumber + ",";
        }
        // Failures on A1 and B2 give "A1,B2 Error occured to add command for these serialnumber ".
        if (strError != "") strError = strError.TrimEnd(',') + " Error occured to add command for these serialnumber ";
    }

    /// <summary>Change IpAddress, Change CardKey or Change WebServerIP, to the value in txt_ChangeIpAddress.</summary>
    protected void btnChangeOk_Click(object sender, EventArgs e)
    {
        string command = hidSelectedCommand.Value, strError = "", strChkCount = "0";
        // Any other command text yields null, and the handler returns without clearing the inputs
        // or showing anything.
        string missing = command == "Change IpAddress" ? "Please Enter New IpAddress. " : command == "Change CardKey" ? "Please Enter The Card Key. " :
            command == "Change WebServerIP" ? "Please Enter New WebServerIP. " : null;
        if (missing == null) return;
        ErrorObj objErrorObj = new ErrorObj { Message = "Checkbox not selected" };
        if (txt_ChangeIpAddress.Text.Trim() == "") objErrorObj.Message = missing;
        else if (chkSelected.Checked || chkAll.Checked)
        {
            // When both boxes are ticked, selected mode wins.
            string selectAll = chkSelected.Checked ? "0" : "1";
            objErrorObj.Message = "";
            if (command == "Change IpAddress") ChangeIpAddressNew(ref objErrorObj, ref strError, selectAll, ref strChkCount);
            else if (command == "Change CardKey") ChangeCardKeyNew(ref objErrorObj, ref strError, selectAll, ref strChkCount);
            else ChangeWebServerIPNew(ref objErrorObj, ref strError, selectAll, ref strChkCount);
            // Selected mode with no kept device shows the prompt; otherwise the collected
            // serial-number errors are shown, and an empty value shows the success text.
            objErrorObj.Message = selectAll == "0" && strChkCount == "0" ? "Please select atleast one device." : strError;
        }
        // The mode boxes and the value box are cleared on every path that reaches this point,
        // whether it failed or succeeded.
        chkSelected.Checked = false;
        chkAll.Checked = false;
        txt_ChangeIpAddress.Text = "";
        ShowMessage(objErrorObj);
        grid_Devices.SelectedRecords = null;
    }
}
