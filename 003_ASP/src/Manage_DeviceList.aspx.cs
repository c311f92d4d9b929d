/*
 * Code-behind for a device management page that deletes devices and queues commands for attendance
 * devices shown in the Obout grid grid_Devices. Each command method builds a DeviceCommand with a
 * title, a command text and a type, stamps it with the current minute, and hands it to
 * DeviceManagement.AddDeviceCommand for one serial number at a time. The "New" variants take their
 * serial numbers either from the grid's selected records or from every row of the page's
 * dtTempDevices table. They skip devices whose DeviceSName is "Mobile", collect failed serial
 * numbers into one message string, and report through checkedCount whether any selected device
 * qualified. The reset variants follow a successful queueing call with a stamp update for the same
 * serial number, and deletion writes an audit log entry on both success and failure.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Data;
using System.Data.SqlClient;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using eTimeTrackLiteLibrary.Manage;
using eTimeTrackLiteLibrary.Data.Admin;
using eTimeTrackLiteLibrary.ReplaceBiometric;
using eTimeTrackLiteLibrary;

public partial class Manage_DeviceList : System.Web.UI.Page
{
    /// <summary>
    /// Grid delete handler: the device id comes from the hidden field Hdn_DeviceId, not from
    /// e.Record, so the page must have filled that field (and Hdn_DeviceName) for the row being
    /// deleted before this runs.
    /// </summary>
    public void DeleteRecord(object sender, Obout.Grid.GridRecordEventArgs e)
    {
        eTimeTrackLiteLibrary.Data.Master.AuditLogs objAuditLogs = new eTimeTrackLiteLibrary.Data.Master.AuditLogs();
        objAuditLogs.AuditLogType = "AdminAuditLogs";
        // Conversions.ToInteger throws on an empty or non-numeric hidden field value, so a missing
        // id stops the handler before any delete or audit entry happens.
        int Id = Conversions.ToInteger(Hdn_DeviceId.Value);
        eTimeTrackLiteLibrary.Data.Common.ErrorObj objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
        eTimeTrackLiteLibrary.Manage.DeviceManagement.DeleteDeviceById(Id, ref objError);
        // VB CompareString treats a null string as equal to "", so a Message left null counts as
        // success here, the same as an empty one; the comparison is case-sensitive because
        // TextCompare is false.
        if (Operators.CompareString(objError.Message, "", false) != 0)
        {
            // Session["LoginUser"] must hold a User; the cast and the Login read assume a
            // logged-in session.
            objAuditLogs.UserName = ((User)Session["LoginUser"]).Login;
            objAuditLogs.OperationType = "Delete Device " + Hdn_DeviceName.Value;
            objAuditLogs.Description = "Failure.";

            // GenerateAuditLog receives the log by ref and is called before AddAuditLogDetails, so
            // whatever it fills in or replaces is what gets saved.
            GenerateAuditLog(ref objAuditLogs);

            AuditLogManagement.AddAuditLogDetails(objAuditLogs);
            // Writing into e.Record["Error"] is how the outcome text travels back to the grid
            // record after the delete; on failure it is the library's own message.
            e.Record["Error"] = objError.Message;
        }
        else
        {
            objAuditLogs.UserName = ((User)Session["LoginUser"]).Login;
            objAuditLogs.OperationType = "Delete Device " + Hdn_DeviceName.Value;
            objAuditLogs.Description = "Success.";

            GenerateAuditLog(ref objAuditLogs);

            AuditLogManagement.AddAuditLogDetails(objAuditLogs);
            e.Record["Error"] = "Device deleted successfully.";
        }
    }   
    /// <summary>
    /// Event handler that reloads the grid by calling PopulateDataGrid, so the grid reflects the
    /// current device list after a change.
    /// </summary>
    public void RebindGrid(object sender, EventArgs e)
    {
        PopulateDataGrid();                       
    }
    /// <summary>
    /// Queues a "Clear Admin Privilege" command for the first selected grid record only; with no
    /// selected record, indexing SelectedRecords[0] fails before anything is queued.
    /// </summary>
    public void ClearAdminPrivilege(ref eTimeTrackLiteLibrary.Data.Common.ErrorObj objErrorObj)
    {      
        eTimeTrackLiteLibrary.Data.Master.DeviceCommand objDeviceCommand = new eTimeTrackLiteLibrary.Data.Master.DeviceCommand();
        DateTime addeddate = DateAndTime.Now;
        // The added time keeps minutes and drops seconds, so two commands queued within the same
        // minute carry the same added time.
        string cmdadded = addeddate.ToString("yyyy-MM-dd HH:mm");
        string cmdexecuted = "1900-01-01";
        string serialnumber = Conversions.ToString(((System.Collections.Hashtable)grid_Devices.SelectedRecords[0])["SerialNumber"]);
        objDeviceCommand.Title = "Clear Admin Privilege";
        objDeviceCommand.DeviceCommand = "";
        objDeviceCommand.Type = "Clear Admin Privilege";
        int commandId = 0;
        // commandId starts at 0 and is passed by ref so AddDeviceCommand can return the new
        // command's id; this method does not read it afterwards, and the outcome is left in
        // objErrorObj for the caller.
        eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(serialnumber, objDeviceCommand, cmdadded, cmdexecuted, ref objErrorObj, ref commandId, "");
    }
    /// <summary>
    /// Queues one "Clear Logs" command per selected record, with no Mobile filter and no per-device
    /// error list; after the loop objErrorObj holds whatever the last AddDeviceCommand call left in
    /// it.
    /// </summary>
    public void ClearLogs(ref eTimeTrackLiteLibrary.Data.Common.ErrorObj objErrorObj, ref string strError)
    {
        foreach (System.Collections.Hashtable SelectedRecord in grid_Devices.SelectedRecords)
        {
            eTimeTrackLiteLibrary.Data.Master.DeviceCommand objDeviceCommand = new eTimeTrackLiteLibrary.Data.Master.DeviceCommand();
            DateTime addeddate = DateAndTime.Now;
            string cmdadded = addeddate.ToString("yyyy-MM-dd HH:mm");
            string cmdexecuted = "1900-01-01";
            string serialnumber = Conversions.ToString(SelectedRecord["SerialNumber"]);
            objDeviceCommand.Title = "Clear Logs";
            objDeviceCommand.DeviceCommand = "C:UniqueId:CLEAR LOG\n";
            objDeviceCommand.Type = "Clear Logs";
            int commandId = 0;
            eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(serialnumber, objDeviceCommand, cmdadded, cmdexecuted, ref objErrorObj, ref commandId, "");
        }
    }
    /// <summary>
    /// strSelectAll selects the source of devices: "0" means the grid's checked records, any other
    /// value means every row; failing serial numbers accumulate in strError, which the caller
    /// should pass in empty so the final trim and suffix apply only to this call's failures.
    /// </summary>
    public void ClearLogsNew(ref eTimeTrackLiteLibrary.Data.Common.ErrorObj objErrorObj, ref string strError, string strSelectAll, ref string checkedCount)
    {
        // The comparison is exact and case-sensitive, so only the single string "0" takes the
        // selected-records path.
        if (Operators.CompareString(strSelectAll, "0", false) == 0)
        {
            // A null SelectedRecords (nothing checked) skips the loop, leaving checkedCount
            // unchanged so the caller can tell nothing qualified.
            if (grid_Devices.SelectedRecords != null)
            {
                foreach (System.Collections.Hashtable SelectedRecord in grid_Devices.SelectedRecords)
                {
                    string strDeviceSName = "";
                    strDeviceSName = Conversions.ToString(SelectedRecord["DeviceSName"]);
                    // Devices whose short name is exactly "Mobile" get no command and do not set
                    // checkedCount; a differently cased name such as "mobile" is not skipped.
                    if (Operators.CompareString(strDeviceSName, "Mobile", false) != 0)
                    {
                        // checkedCount becomes "1" as soon as one non-Mobile device is checked; it
                        // is never reset here, so the caller decides its starting value.
                        checkedCount = "1";
                        eTimeTrackLiteLibrary.Data.Master.DeviceCommand objDeviceCommand = new eTimeTrackLiteLibrary.Data.Master.DeviceCommand();
                        DateTime addeddate = DateAndTime.Now;
                        string cmdadded = addeddate.ToString("yyyy-MM-dd HH:mm");
                        string cmdexecuted = "1900-01-01";
                        string serialnumber = Conversions.ToString(SelectedRecord["SerialNumber"]);
                        objDeviceCommand.Title = "Clear Logs";
                        objDeviceCommand.DeviceCommand = "C:UniqueId:CLEAR LOG\n";
                        objDeviceCommand.Type = "Clear Logs";
                        int commandId = 0;
                        eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(serialnumber, objDeviceCommand, cmdadded, cmdexecuted, ref objErrorObj, ref commandId, "");
                        // On failure the serial number is appended with a trailing comma, e.g. two
                        // failures give "SN1,SN2," before the final trim.
                        if (Operators.CompareString(objErrorObj.Message, "", false) != 0)
                        {
                            strError = strError + serialnumber + ",";
                        }
                    }
                }
            }
        }
        else
        {
            // The loop bound comes from grid_Devices.Rows but the values come from dtTempDevices
            // at the same index, so dtTempDevices must have at least as many rows as the grid, in
            // matching order, for every grid row to map to its device.
            for (var i = 0; i <= grid_Devices.Rows.Count - 1; i++)
            {
                string strDeviceSName = "";
                strDeviceSName = dtTempDevices.Rows[i]["DeviceSName"].ToString();
                // In the select-all path checkedCount is not touched, so only the selected-records
                // path reports whether something qualified.
                if (Operators.CompareString(strDeviceSName, "Mobile", false) != 0)
                {
                    eTimeTrackLiteLibrary.Data.Master.DeviceCommand objDeviceCommand = new eTimeTrackLiteLibrary.Data.Master.DeviceCommand();
                    DateTime addeddate = DateAndTime.Now;
                    string cmdadded = addeddate.ToString("yyyy-MM-dd HH:mm");
                    string cmdexecuted = "1900-01-01";
                    string serialnumber = dtTempDevices.Rows[i]["SerialNumber"].ToString();
                    objDeviceCommand.Title = "Clear Logs";
                    objDeviceCommand.DeviceCommand = "C:UniqueId:CLEAR LOG\n";
                    objDeviceCommand.Type = "Clear Logs";
                    int commandId = 0;
                    eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(serialnumber, objDeviceCommand, cmdadded, cmdexecuted, ref objErrorObj, ref commandId, "");
                    if (Operators.CompareString(objErrorObj.Message, "", false) != 0)
                    {
                        strError = strError + serialnumber + ",";
                    }
                }
            }
        }
        // For strError "SN1,SN2," the trim gives "SN1,SN2" and the suffix is appended, giving
        // "SN1,SN2 Error occured to add command for these serialnumber."; an empty strError is
        // returned unchanged.
        if (Operators.CompareString(strError, "", false) != 0)
        {
            strError = strError.TrimEnd(',');
            strError = strError + " Error occured to add command for these serialnumber.";
        }
    }
    /// <summary>
    /// Queues a "REBOOT" command for each selected record without filtering or collecting failures;
    /// only the last call's result remains in objErrorObj.
    /// </summary>
    public void RestartDevice(ref eTimeTrackLiteLibrary.Data.Common.ErrorObj objErrorObj)
    {
        foreach (System.Collections.Hashtable SelectedRecord in grid_Devices.SelectedRecords)
        {
            eTimeTrackLiteLibrary.Data.Master.DeviceCommand objDeviceCommand = new eTimeTrackLiteLibrary.Data.Master.DeviceCommand();
            DateTime addeddate = DateAndTime.Now;
            string cmdadded = addeddate.ToString("yyyy-MM-dd HH:mm");
            string cmdexecuted = "1900-01-01";
            string serialnumber = Conversions.ToString(SelectedRecord["SerialNumber"]);
            objDeviceCommand.Title = "REBOOT";
            objDeviceCommand.DeviceCommand = "C:UniqueId:REBOOT\n";
            objDeviceCommand.Type = "REBOOT";
            int commandId = 0;
            eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(serialnumber, objDeviceCommand, cmdadded, cmdexecuted, ref objErrorObj, ref commandId, "");
        }
    }
    /// <summary>
    /// Same selection, Mobile filtering, checkedCount and error-collection rules as ClearLogsNew,
    /// but queues the "REBOOT" command; the final message ends with a trailing space instead of a
    /// period.
    /// </summary>
    public void RestartDeviceNew(ref eTimeTrackLiteLibrary.Data.Common.ErrorObj objErrorObj, ref string strError, string strSelectAll, ref string checkedCount)
    {
        if (Operators.CompareString(strSelectAll, "0", false) == 0)
        {
            if (grid_Devices.SelectedRecords != null)
            {
                foreach (System.Collections.Hashtable SelectedRecord in grid_Devices.SelectedRecords)
                {
                    string strDeviceSName = "";
                    strDeviceSName = Conversions.ToString(SelectedRecord["DeviceSName"]);

                    if (Operators.CompareString(strDeviceSName, "Mobile", false) != 0)
                    {
                        checkedCount = "1";
                        eTimeTrackLiteLibrary.Data.Master.DeviceCommand objDeviceCommand = new eTimeTrackLiteLibrary.Data.Master.DeviceCommand();
                        DateTime addeddate = DateAndTime.Now;
                        string cmdadded = addeddate.ToString("yyyy-MM-dd HH:mm");
                        string cmdexecuted = "1900-01-01";
                        string serialnumber = Conversions.ToString(SelectedRecord["SerialNumber"]);
                        objDeviceCommand.Title = "REBOOT";
                        objDeviceCommand.DeviceCommand = "C:UniqueId:REBOOT\n";
                        objDeviceCommand.Type = "REBOOT";
                        int commandId = 0;
                        eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(serialnumber, objDeviceCommand, cmdadded, cmdexecuted, ref objErrorObj, ref commandId, "");
                        if (Operators.CompareString(objErrorObj.Message, "", false) != 0)
                        {
                            strError = strError + serialnumber + ",";
                        }
                    }
                }
            }
        }
        else
        {
            // Select-all path relies on the same index alignment between grid_Devices.Rows and
            // dtTempDevices rows as the other "New" methods.
            for (var i = 0; i <= grid_Devices.Rows.Count - 1; i++)
            {
                string strDeviceSName = "";
                strDeviceSName = dtTempDevices.Rows[i]["DeviceSName"].ToString();
                if (Operators.CompareString(strDeviceSName, "Mobile", false) != 0)
                {
                    eTimeTrackLiteLibrary.Data.Master.DeviceCommand objDeviceCommand = new eTimeTrackLiteLibrary.Data.Master.DeviceCommand();
                    DateTime addeddate = DateAndTime.Now;
                    string cmdadded = addeddate.ToString("yyyy-MM-dd HH:mm");
                    string cmdexecuted = "1900-01-01";
                    string serialnumber = dtTempDevices.Rows[i]["SerialNumber"].ToString();
                    objDeviceCommand.Title = "REBOOT";
                    objDeviceCommand.DeviceCommand = "C:UniqueId:REBOOT\n";
                    objDeviceCommand.Type = "REBOOT";
                    int commandId = 0;
                    eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(serialnumber, objDeviceCommand, cmdadded, cmdexecuted, ref objErrorObj, ref commandId, "");
                    if (Operators.CompareString(objErrorObj.Message, "", false) != 0)
                    {
                        strError = strError + serialnumber + ",";
                    }
                }
            }
        }
        if (Operators.CompareString(strError, "", false) != 0)
        {
            strError = strError.TrimEnd(',');
            strError = strError + " Error occured to add command for these serialnumber ";
        }
    }
    /// <summary>
    /// Same flow as RestartDeviceNew with title and type "Unlock Door" and the AC_UNLOCK command
    /// text, queued for each qualifying device.
    /// </summary>
    public void UnlockDeviceDoorNew(ref eTimeTrackLiteLibrary.Data.Common.ErrorObj objErrorObj, ref string strError, string strSelectAll, ref string checkedCount)
    {
        if (Operators.CompareString(strSelectAll, "0", false) == 0)
        {
            if (grid_Devices.SelectedRecords != null)
            {
                foreach (System.Collections.Hashtable SelectedRecord in grid_Devices.SelectedRecords)
                {
                    string strDeviceSName = "";
                    strDeviceSName = Conversions.ToString(SelectedRecord["DeviceSName"]);

                    if (Operators.CompareString(strDeviceSName, "Mobile", false) != 0)
                    {
                        checkedCount = "1";
                        eTimeTrackLiteLibrary.Data.Master.DeviceCommand objDeviceCommand = new eTimeTrackLiteLibrary.Data.Master.DeviceCommand();
                        DateTime addeddate = DateAndTime.Now;
                        string cmdadded = addeddate.ToString("yyyy-MM-dd HH:mm");
                        string cmdexecuted = "1900-01-01";
                        string serialnumber = Conversions.ToString(SelectedRecord["SerialNumber"]);
                        objDeviceCommand.Title = "Unlock Door";
                        objDeviceCommand.DeviceCommand = "C:UniqueId:AC_UNLOCK\n";
                        objDeviceCommand.Type = "Unlock Door";
                        int commandId = 0;
                        eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(serialnumber, objDeviceCommand, cmdadded, cmdexecuted, ref objErrorObj, ref commandId, "");
                        if (Operators.CompareString(objErrorObj.Message, "", false) != 0)
                        {
                            strError = strError + serialnumber + ",";
                        }
                    }
                }
            }
        }
        else
        {
            // Every non-Mobile row of dtTempDevices within the grid's row count gets the command
            // when strSelectAll is not "0".
            for (var i = 0; i <= grid_Devices.Rows.Count - 1; i++)
            {
                string strDeviceSName = "";
                strDeviceSName = dtTempDevices.Rows[i]["DeviceSName"].ToString();

                if (Operators.CompareString(strDeviceSName, "Mobile", false) != 0)
                {
                    eTimeTrackLiteLibrary.Data.Master.DeviceCommand objDeviceCommand = new eTimeTrackLiteLibrary.Data.Master.DeviceCommand();
                    DateTime addeddate = DateAndTime.Now;
                    string cmdadded = addeddate.ToString("yyyy-MM-dd HH:mm");
                    string cmdexecuted = "1900-01-01";
                    string serialnumber = dtTempDevices.Rows[i]["SerialNumber"].ToString();
                    objDeviceCommand.Title = "Unlock Door";
                    objDeviceCommand.DeviceCommand = "C:UniqueId:AC_UNLOCK\n";
                    objDeviceCommand.Type = "Unlock Door";
                    int commandId = 0;
                    eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(serialnumber, objDeviceCommand, cmdadded, cmdexecuted, ref objErrorObj, ref commandId, "");
                    if (Operators.CompareString(objErrorObj.Message, "", false) != 0)
                    {
                        strError = strError + serialnumber + ",";
                    }
                }
            }
        }
        // Joins failed serial numbers into one message; the caller sees an empty strError when
        // every unlock command was queued.
        if (Operators.CompareString(strError, "", false) != 0)
        {
            strError = strError.TrimEnd(',');
            strError = strError + " Error occured to add command for these serialnumber ";
        }
    }

    /// <summary>
    /// Two-step reset for each selected record: queue the CHECK command, and only if that reported
    /// no message, reset the stored OpStamp for the same serial number.
    /// </summary>
    public void ResetOpStamp(ref eTimeTrackLiteLibrary.Data.Common.ErrorObj objErrorObj)
    {
        foreach (System.Collections.Hashtable SelectedRecord in grid_Devices.SelectedRecords)
        {
            eTimeTrackLiteLibrary.Data.Master.DeviceCommand objDeviceCommand = new eTimeTrackLiteLibrary.Data.Master.DeviceCommand();
            DateTime addeddate = DateAndTime.Now;
            string cmdadded = addeddate.ToString("yyyy-MM-dd HH:mm");
            string cmdexecuted = "1900-01-01";
            string serialnumber = Conversions.ToString(SelectedRecord["SerialNumber"]);
            objDeviceCommand.Title = "Reset OpStamp";
            objDeviceCommand.DeviceCommand = "C:UniqueId:CHECK\n";
            objDeviceCommand.Type = "Reset OpStamp";
            int commandId = 0;
            eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(serialnumber, objDeviceCommand, cmdadded, cmdexecuted, ref objErrorObj, ref commandId, "");
            if (Operators.CompareString(objErrorObj.Message, "", false) == 0)
            {
                // strenddatetime starts as "0" and goes by ref, so the update method may write
                // back into it; the value is not read afterwards.
                string strenddatetime = "0";
                // A fresh ErrorObj replaces the one from AddDeviceCommand so the update's outcome
                // is reported on its own and is not mixed with the queueing call's state.
                objErrorObj = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
                eTimeTrackLiteLibrary.Manage.DeviceManagement.UpdateDeviceOpStampBySerialNumber(serialnumber, ref strenddatetime, ref objErrorObj);
            }
        }
    }
    /// <summary>
    /// Combines the ResetOpStamp two-step with the selection, Mobile filter, checkedCount and
    /// error-list rules of the other "New" methods; a serial number lands in strError if either the
    /// queueing or the stamp update left a message.
    /// </summary>
    public void ResetOpStampNew(ref eTimeTrackLiteLibrary.Data.Common.ErrorObj objErrorObj, ref string strError, string strSelectAll, ref string checkedCount)
    {
        if (Operators.CompareString(strSelectAll, "0", false) == 0)
        {
            if (grid_Devices.SelectedRecords != null)
            {
                foreach (System.Collections.Hashtable SelectedRecord in grid_Devices.SelectedRecords)
                {
                    string strDeviceSName = "";
                    strDeviceSName = Conversions.ToString(SelectedRecord["DeviceSName"]);
                    if (Operators.CompareString(strDeviceSName, "Mobile", false) != 0)
                    {
                        checkedCount = "1";
                        eTimeTrackLiteLibrary.Data.Master.DeviceCommand objDeviceCommand = new eTimeTrackLiteLibrary.Data.Master.DeviceCommand();
                        DateTime addeddate = DateAndTime.Now;
                        string cmdadded = addeddate.ToString("yyyy-MM-dd HH:mm");
                        string cmdexecuted = "1900-01-01";
                        string serialnumber = Conversions.ToString(SelectedRecord["SerialNumber"]);

                        // Rows.Find searches dtTempDevices by its primary key, so the table needs
                        // a key on the serial number column and every checked serial must be
                        // present; a null result would fail on the next line.
                        DataRow foundRow = dtTempDevices.Rows.Find(serialnumber);
                        string deviceId = foundRow["DeviceId"] + ",";
                        string masterId = foundRow["MasterId"] + ",";

                        objDeviceCommand.Title = "Reset OpStamp";
                        objDeviceCommand.DeviceCommand = "C:UniqueId:CHECK\n";
                        objDeviceCommand.Type = "Reset OpStamp";
                        int commandId = 0;
                        eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(serialnumber, objDeviceCommand, cmdadded, cmdexecuted, ref objErrorObj, ref commandId, "");
                        // The stamp update runs only when queueing succeeded; otherwise
                        // objErrorObj still carries the queueing failure into the check below.
                        if (Operators.CompareString(objErrorObj.Message, "", false) == 0)
                        {
                            string strenddatetime = "0";
                            objErrorObj = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
                            eTimeTrackLiteLibrary.Manage.DeviceManagement.UpdateDeviceOpStampBySerialNumber(serialnumber, ref strenddatetime, ref objErrorObj);
                        }
                        // This single check covers both steps: after a successful queueing call it
                        // tests the fresh ErrorObj from the update, otherwise it tests the
                        // queueing result.
                        if (Operators.CompareString(objErrorObj.Message, "", false) != 0)
                        {
                            strError = strError + serialnumber + ",";
                        }
                    }
                }
            }
        }
        else
        {
            // Select-all path reads each serial from dtTempDevices by index, then looks the same
            // serial up again by key, so duplicate or unkeyed serial values break the lookup.
            for (var i = 0; i <= grid_Devices.Rows.Count - 1; i++)
            {
                {
                    string strDeviceSName = "";
                    strDeviceSName = dtTempDevices.Rows[i]["DeviceSName"].ToString();
                    if (Operators.CompareString(strDeviceSName, "Mobile", false) != 0)
                    {
                        eTimeTrackLiteLibrary.Data.Master.DeviceCommand objDeviceCommand = new eTimeTrackLiteLibrary.Data.Master.DeviceCommand();
                        DateTime addeddate = DateAndTime.Now;
                        string cmdadded = addeddate.ToString("yyyy-MM-dd HH:mm");
                        string cmdexecuted = "1900-01-01";
                        string serialnumber = dtTempDevices.Rows[i]["SerialNumber"].ToString();

                        DataRow foundRow = dtTempDevices.Rows.Find(serialnumber);
                        string deviceId = foundRow["DeviceId"] + ",";
                        string masterId = foundRow["MasterId"] + ",";

                        objDeviceCommand.Title = "Reset OpStamp";
                        objDeviceCommand.DeviceCommand = "C:UniqueId:CHECK\n";
                        objDeviceCommand.Type = "Reset OpStamp";
                        int commandId = 0;
                        eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(serialnumber, objDeviceCommand, cmdadded, cmdexecuted, ref objErrorObj, ref commandId, "");
                        if (Operators.CompareString(objErrorObj.Message, "", false) == 0)
                        {
                            string strenddatetime = "0";
                            objErrorObj = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
                            eTimeTrackLiteLibrary.Manage.DeviceManagement.UpdateDeviceOpStampBySerialNumber(serialnumber, ref strenddatetime, ref objErrorObj);
                        }
                        // Failures from either step are recorded the same way, so the message does
                        // not say which step failed for a given serial number.
                        if (Operators.CompareString(objErrorObj.Message, "", false) != 0)
                        {
                            strError = strError + serialnumber + ",";
                        }
                    }
                }
            }
        }
        // Trims the trailing comma and appends the shared error suffix; for "SN7," the result is
        // "SN7 Error occured to add command for these serialnumber ".
        if (Operators.CompareString(strError, "", false) != 0)
        {
            strError = strError.TrimEnd(',');
            strError = strError + " Error occured to add command for these serialnumber ";
        }
    }
    /// <summary>
    /// Queues the same CHECK command text as ResetOpStamp under the title and type "Reset
    /// Transaction Stamp", then on success resets the transaction stamp instead of the OpStamp for
    /// each selected serial number.
    /// </summary>
    public void ResetTranSactionStamp(ref eTimeTrackLiteLibrary.Data.Common.ErrorObj objErrorObj)
    {
        foreach (System.Collections.Hashtable SelectedRecord in grid_Devices.SelectedRecords)
        {
            eTimeTrackLiteLibrary.Data.Master.DeviceCommand objDeviceCommand = new eTimeTrackLiteLibrary.Data.Master.DeviceCommand();
            DateTime addeddate = DateAndTime.Now;
            string cmdadded = addeddate.ToString("yyyy-MM-dd HH:mm");
            string cmdexecuted = "1900-01-01";
            string serialnumber = Conversions.ToString(SelectedRecord["SerialNumber"]);
            objDeviceCommand.Title = "Reset Transaction Stamp";
            objDeviceCommand.DeviceCommand = "C:UniqueId:CHECK\n";
            objDeviceCommand.Type = "Reset Transaction Stamp";
            int commandId = 0;
            eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(serialnumber, objDeviceCommand, cmdadded, cmdexecuted, ref objErrorObj, ref commandId, "");
            if (Operators.CompareString(objErrorObj.Message, "", false) == 0)
            {
                // As in ResetOpStamp, "0" is passed by ref to the update and a new ErrorObj
                // isolates its result; after the loop objErrorObj reflects only the last record
                // processed.
                string strenddatetime = "0";
                objErrorObj = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
                eTimeTrackLiteLibrary.Manage.DeviceManagement.UpdateDeviceTransactionStampBySerialNumber(serialnumber, ref strenddatetime, ref objErrorObj);
            }
        }
    }
}
