/*
 * Runs the device list page's bulk device commands. The OK handler reads the command name from a
 * hidden field and acts either on the grid's selected rows or, when the all box is ticked instead,
 * on every row. Most commands hand off to helpers that return text through a by-reference string,
 * and that text becomes the message shown. The user upload, delete, block and unblock commands
 * instead gather comma-terminated device details from dtTempDevices and redirect to another page
 * with them in the query string. A second handler queues a fingerprint enrolment command for
 * exactly one selected non-Mobile device, and a row-binding handler sets the underline style of
 * the third grid cell.
 */
using eTimeTrackLiteLibrary.Data.Master;
using eTimeTrackLiteLibrary.Manage;
using Microsoft.VisualBasic;
using System;
using System.Collections;
using System.Data;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

public partial class Manage_DeviceList : System.Web.UI.Page
{
    /// <summary>
    /// Every branch follows one pattern. The message starts as "Checkbox not selected", and that
    /// text survives only when neither box is ticked. chkSelected is tested before chkAll, so it
    /// wins when both are ticked. The helper then gets "0" to act on selected rows or "1" to act on
    /// all rows.
    /// </summary>
    protected void btnOk_Click(object sender, EventArgs e)
    {

        // Despite its name, this holds result text. Each helper fills it through its error
        // reference, and it later becomes the shown message rather than a list of ids.
        string strDeviceIds;
        strDeviceIds = "";

        // Commands are matched by exact, case-sensitive text. A value that matches no branch shows
        // nothing and only clears the grid selection at the end.
        if (hidSelectedCommand.Value == "Clear Logs From Device")
        {
            eTimeTrackLiteLibrary.Data.Common.ErrorObj objErrorObj = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
            objErrorObj.Message = "Checkbox not selected";
            // The helper sets this to "1" once it counts a usable device. It is checked only on
            // the selected-rows path.
            string strChkCount = "0";

            if (chkSelected.Checked == true)
            {
                objErrorObj.Message = "";
                ClearLogsNew(ref objErrorObj, ref strDeviceIds, "0", ref strChkCount);
                // Whatever text the helper put into objErrorObj.Message is replaced here by the
                // text it returned through the error reference.
                objErrorObj.Message = strDeviceIds;

                // The count is still "0" when nothing usable was selected. For example, no rows,
                // or only Mobile rows in the collectors below, produce this prompt instead of the
                // helper's text.
                if (strChkCount == "0")
                {
                    strDeviceIds = "Please select atleast one device.";
                    objErrorObj.Message = strDeviceIds;
                }
            }
            else if (chkAll.Checked == true)
            {
                // On the all-rows path the count is not checked, so the helper's returned text is
                // shown as it is.
                objErrorObj.Message = "";
                ClearLogsNew(ref objErrorObj, ref strDeviceIds, "1", ref strChkCount);
                objErrorObj.Message = strDeviceIds;
            }
            // Both boxes are cleared after the command, so the next postback starts with neither
            // ticked.
            chkSelected.Checked = false;
            chkAll.Checked = false;
            ShowMessage(objErrorObj);
        }
        else if (hidSelectedCommand.Value == "Reset Transaction Stamp")
        {
            eTimeTrackLiteLibrary.Data.Common.ErrorObj objErrorObj = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
            objErrorObj.Message = "Checkbox not selected";
            string strChkCount = "0";

            if (chkSelected.Checked == true)
            {
                objErrorObj.Message = "";
                // Same pattern as the clear-logs branch, with the reset helper filling the result
                // text.
                ResetTranSactionStampNew(ref objErrorObj, ref strDeviceIds, "0", ref strChkCount);
                objErrorObj.Message = strDeviceIds;

                if (strChkCount == "0")
                {
                    strDeviceIds = "Please select atleast one device.";
                    objErrorObj.Message = strDeviceIds;
                }
            }
            else if (chkAll.Checked == true)
            {
                objErrorObj.Message = "";
                ResetTranSactionStampNew(ref objErrorObj, ref strDeviceIds, "1", ref strChkCount);
                objErrorObj.Message = strDeviceIds;
            }
            chkSelected.Checked = false;
            chkAll.Checked = false;
            ShowMessage(objErrorObj);
        }
        else if (hidSelectedCommand.Value == "Reset OpStamp")
        {
            eTimeTrackLiteLibrary.Data.Common.ErrorObj objErrorObj = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
            objErrorObj.Message = "Checkbox not selected";
            string strChkCount = "0";

            if (chkSelected.Checked == true)
            {
                objErrorObj.Message = "";
                // Same selected-rows or all-rows pattern, with the op stamp helper.
                ResetOpStampNew(ref objErrorObj, ref strDeviceIds, "0",ref strChkCount);
                objErrorObj.Message = strDeviceIds;

                if (strChkCount == "0")
                {
                    strDeviceIds = "Please select atleast one device.";
                    objErrorObj.Message = strDeviceIds;
                }
            }
            else if (chkAll.Checked == true)
            {
                objErrorObj.Message = "";
                ResetOpStampNew(ref objErrorObj, ref strDeviceIds, "1",ref strChkCount);
                objErrorObj.Message = strDeviceIds;
            }
            chkSelected.Checked = false;
            chkAll.Checked = false;
            ShowMessage(objErrorObj);
        }
        else if (hidSelectedCommand.Value == "Restart Device")
        {
            eTimeTrackLiteLibrary.Data.Common.ErrorObj objErrorObj = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
            objErrorObj.Message = "Checkbox not selected";
            string strChkCount = "0";

            if (chkSelected.Checked == true)
            {
                objErrorObj.Message = "";
                // Same pattern, with the restart helper.
                RestartDeviceNew(ref objErrorObj, ref strDeviceIds, "0",ref strChkCount);
                objErrorObj.Message = strDeviceIds;

                if (strChkCount == "0")
                {
                    strDeviceIds = "Please select atleast one device.";
                    objErrorObj.Message = strDeviceIds;
                }
            }
            else if (chkAll.Checked == true)
            {
                objErrorObj.Message = "";
                RestartDeviceNew(ref objErrorObj, ref strDeviceIds, "1",ref strChkCount);
                objErrorObj.Message = strDeviceIds;
            }
            chkSelected.Checked = false;
            chkAll.Checked = false;
            ShowMessage(objErrorObj);
        }
        else if (hidSelectedCommand.Value == "Upload Users To Device")
        {
            // The collector fills these five lists in step. Each entry ends with a comma, so list
            // N in each string belongs to the same device.
            string strCheckedDeviceIds = "";
            string strCheckedSerialNumbers = "";
            string strCheckedDeviceNames = "";
            string strCheckedDeviceFaceTypes = "";
            string strCheckedMasterIds = "";

            eTimeTrackLiteLibrary.Data.Common.ErrorObj objErrorObj = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
            objErrorObj.Message = "Checkbox not selected";
            string strChkCount = "0";

            if (chkSelected.Checked == true)
            {
                objErrorObj.Message = "";
                // strDeviceIds goes in as the error reference, but UploadUsersToDeviceNew never
                // writes it. It stays "", so the message becomes empty and the redirect below
                // happens.
                UploadUsersToDeviceNew(ref objErrorObj, ref strDeviceIds, "0", ref strChkCount, ref strCheckedDeviceIds, ref strCheckedSerialNumbers, ref strCheckedDeviceNames, ref strCheckedDeviceFaceTypes, ref strCheckedMasterIds);
                objErrorObj.Message = strDeviceIds;

                if (strChkCount == "0")
                {
                    strDeviceIds = "Please select atleast one device.";
                    objErrorObj.Message = strDeviceIds;
                }
            }
            else if (chkAll.Checked == true)
            {
                objErrorObj.Message = "";
                UploadUsersToDeviceNew(ref objErrorObj, ref strDeviceIds, "1", ref strChkCount, ref strCheckedDeviceIds, ref strCheckedSerialNumbers, ref strCheckedDeviceNames, ref strCheckedDeviceFaceTypes, ref strCheckedMasterIds);
                objErrorObj.Message = strDeviceIds;
            }
            chkSelected.Checked = false;
            chkAll.Checked = false;
            // An empty message means either the selected-rows path found at least one non-Mobile
            // device, or the all-rows path was used.
            if (objErrorObj.Message != "")
            {
                ShowMessage(objErrorObj);
            }
            else
            {
                string strQueryString;
                // With two devices with ids 3 and 7, serials A1 and B2, and masters 1 and 1, this
                // gives
                // "UploadUsersToDevice.aspx?DeviceId=3,7,&SerialNumber=A1,B2,&...&MasterId=1,1,".
                strQueryString = "UploadUsersToDevice.aspx?DeviceId=" + strCheckedDeviceIds + "&SerialNumber=" + strCheckedSerialNumbers + "&DeviceName=" + strCheckedDeviceNames + "&DeviceFaceType=" + strCheckedDeviceFaceTypes + "&MasterId=" + strCheckedMasterIds;
                // The one-argument Response.Redirect ends the response, so the selection reset at
                // the end of the handler is not reached on this path.
                Response.Redirect(strQueryString);
            }
        }
        else if (hidSelectedCommand.Value == "Delete Users From Device")
        {
            string strCheckedDeviceIds = "";
            string strCheckedSerialNumbers = "";
            string strCheckedDeviceNames = "";
            string strCheckedMasterIds = "";
            string strDeviceFaceType = "";

            eTimeTrackLiteLibrary.Data.Common.ErrorObj objErrorObj = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
            objErrorObj.Message = "Checkbox not selected";
            string strChkCount = "0";

            if (chkSelected.Checked == true)
            {
                objErrorObj.Message = "";
                // Master ids come before face types here, matching DeleteUsersFromDeviceNew's
                // parameter order rather than the upload collector's.
                DeleteUsersFromDeviceNew(ref objErrorObj, ref strDeviceIds, "0", ref strChkCount, ref strCheckedDeviceIds, ref strCheckedSerialNumbers, ref strCheckedDeviceNames, ref strCheckedMasterIds, ref strDeviceFaceType);
                objErrorObj.Message = strDeviceIds;

                if (strChkCount == "0")
                {
                    strDeviceIds = "Please select atleast one device.";
                    objErrorObj.Message = strDeviceIds;
                }
            }
            else if (chkAll.Checked == true)
            {
                objErrorObj.Message = "";
                DeleteUsersFromDeviceNew(ref objErrorObj, ref strDeviceIds, "1", ref strChkCount, ref strCheckedDeviceIds, ref strCheckedSerialNumbers, ref strCheckedDeviceNames,ref strCheckedMasterIds, ref strDeviceFaceType);
                objErrorObj.Message = strDeviceIds;
            }
            chkSelected.Checked = false;
            chkAll.Checked = false;

            if (objErrorObj.Message != "")
            {
                ShowMessage(objErrorObj);
            }
            else
            {
                string strQueryString;
                // DeviceFaceType carries the full comma-terminated list even though its variable
                // name is singular.
                strQueryString = "DeleteUsersFromDevice.aspx?DeviceId=" + strCheckedDeviceIds + "&SerialNumber=" + strCheckedSerialNumbers + "&DeviceName=" + strCheckedDeviceNames + "&MasterId=" + strCheckedMasterIds + "&DeviceFaceType=" + strDeviceFaceType;
                Response.Redirect(strQueryString);
            }
        }
        else if (hidSelectedCommand.Value == "Block Users From Device")
        {
            string strCheckedDeviceIds = "";
            string strCheckedSerialNumbers = "";
            string strCheckedDeviceNames = "";
            string strCheckedDeviceFaceTypes = "";
            string strCheckedMasterIds = "";

            eTimeTrackLiteLibrary.Data.Common.ErrorObj objErrorObj = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
            objErrorObj.Message = "Checkbox not selected";
            string strChkCount = "0";

            if (chkSelected.Checked == true)
            {
                objErrorObj.Message = "";
                // Blocking reuses the upload collector. Face types are gathered but are not put
                // into the query string below.
                UploadUsersToDeviceNew(ref objErrorObj, ref strDeviceIds, "0", ref strChkCount, ref strCheckedDeviceIds, ref strCheckedSerialNumbers, ref strCheckedDeviceNames, ref strCheckedDeviceFaceTypes, ref strCheckedMasterIds);
                objErrorObj.Message = strDeviceIds;

                if (strChkCount == "0")
                {
                    strDeviceIds = "Please select atleast one device.";
                    objErrorObj.Message = strDeviceIds;
                }
            }
            else if (chkAll.Checked == true)
            {
                objErrorObj.Message = "";
                UploadUsersToDeviceNew(ref objErrorObj, ref strDeviceIds, "1", ref strChkCount, ref strCheckedDeviceIds, ref strCheckedSerialNumbers, ref strCheckedDeviceNames, ref strCheckedDeviceFaceTypes, ref strCheckedMasterIds);
                objErrorObj.Message = strDeviceIds;
            }
            chkSelected.Checked = false;
            chkAll.Checked = false;
            if (objErrorObj.Message != "")
            {
                ShowMessage(objErrorObj);
            }
            else
            {
                string strCommandType = "Block";
                string strQueryString;
                // CommandType is how the shared block and unblock page tells the two actions
                // apart. Here it receives "Block".
                strQueryString = "BlockUnBlockUsersFromDevice.aspx?DeviceId=" + strCheckedDeviceIds + "&SerialNumber=" + strCheckedSerialNumbers + "&DeviceName=" + strCheckedDeviceNames + "&CommandType=" + strCommandType + "&MasterId=" + strCheckedMasterIds;
                Response.Redirect(strQueryString);
            }
        }
        else if (hidSelectedCommand.Value == "UnBlock Users From Device")
        {
            string strCheckedDeviceIds = "";
            string strCheckedSerialNumbers = "";
            string strCheckedDeviceNames = "";
            string strCheckedDeviceFaceTypes = "";
            string strCheckedMasterIds = "";

            eTimeTrackLiteLibrary.Data.Common.ErrorObj objErrorObj = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
            objErrorObj.Message = "Checkbox not selected";
            string strChkCount = "0";

            if (chkSelected.Checked == true)
            {
                objErrorObj.Message = "";
                // The same collection as the block branch. Only the command type differs.
                UploadUsersToDeviceNew(ref objErrorObj, ref strDeviceIds, "0", ref strChkCount, ref strCheckedDeviceIds, ref strCheckedSerialNumbers, ref strCheckedDeviceNames, ref strCheckedDeviceFaceTypes, ref strCheckedMasterIds);
                objErrorObj.Message = strDeviceIds;

                if (strChkCount == "0")
                {
                    strDeviceIds = "Please select atleast one device.";
                    objErrorObj.Message = strDeviceIds;
                }
            }
            else if (chkAll.Checked == true)
            {
                objErrorObj.Message = "";
                UploadUsersToDeviceNew(ref objErrorObj, ref strDeviceIds, "1", ref strChkCount, ref strCheckedDeviceIds, ref strCheckedSerialNumbers, ref strCheckedDeviceNames, ref strCheckedDeviceFaceTypes, ref strCheckedMasterIds);
                objErrorObj.Message = strDeviceIds;
            }
            chkSelected.Checked = false;
            chkAll.Checked = false;
            if (objErrorObj.Message != "")
            {
                ShowMessage(objErrorObj);
            }
            else
            {
                string strCommandType = "UnBlock";
                string strQueryString;
                // The same target page as blocking, with CommandType set to "UnBlock".
                strQueryString = "BlockUnBlockUsersFromDevice.aspx?DeviceId=" + strCheckedDeviceIds + "&SerialNumber=" + strCheckedSerialNumbers + "&DeviceName=" + strCheckedDeviceNames + "&CommandType=" + strCommandType + "&MasterId=" + strCheckedMasterIds;
                Response.Redirect(strQueryString);
            }
        }
        else if (hidSelectedCommand.Value == "Unlock Door")
        {
            eTimeTrackLiteLibrary.Data.Common.ErrorObj objErrorObj = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
            objErrorObj.Message = "Checkbox not selected";
            string strChkCount = "0";

            if (chkSelected.Checked == true)
            {
                objErrorObj.Message = "";
                // Same selected-rows or all-rows pattern, with the door unlock helper.
                UnlockDeviceDoorNew(ref objErrorObj, ref strDeviceIds, "0", ref strChkCount);
                objErrorObj.Message = strDeviceIds;

                if (strChkCount == "0")
                {
                    strDeviceIds = "Please select atleast one device.";
                    objErrorObj.Message = strDeviceIds;
                }
            }
            else if (chkAll.Checked == true)
            {
                objErrorObj.Message = "";
                UnlockDeviceDoorNew(ref objErrorObj, ref strDeviceIds, "1", ref strChkCount);
                objErrorObj.Message = strDeviceIds;
            }
            chkSelected.Checked = false;
            chkAll.Checked = false;
            ShowMessage(objErrorObj);
        }
        else if (hidSelectedCommand.Value == "Reset AttPhoto Stamp")
        {
            eTimeTrackLiteLibrary.Data.Common.ErrorObj objErrorObj = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
            objErrorObj.Message = "Checkbox not selected";
            string strChkCount = "0";

            if (chkSelected.Checked == true)
            {
                objErrorObj.Message = "";
                // Same pattern, with the photo stamp reset helper.
                ResetAttPhotoStampNew(ref objErrorObj, ref strDeviceIds, "0", ref strChkCount);
                objErrorObj.Message = strDeviceIds;

                if (strChkCount == "0")
                {
                    strDeviceIds = "Please select atleast one device.";
                    objErrorObj.Message = strDeviceIds;
                }
            }
            else if (chkAll.Checked == true)
            {
                objErrorObj.Message = "";
                ResetAttPhotoStampNew(ref objErrorObj, ref strDeviceIds, "1", ref strChkCount);
                objErrorObj.Message = strDeviceIds;
            }

            chkSelected.Checked = false;
            chkAll.Checked = false;
            ShowMessage(objErrorObj);
        }
        else if (hidSelectedCommand.Value == "Get All Users")
        {
            eTimeTrackLiteLibrary.Data.Common.ErrorObj objErrorObj = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
            objErrorObj.Message = "Checkbox not selected";
            string strChkCount = "0";

            if (chkSelected.Checked == true)
            {
                objErrorObj.Message = "";
                // Same pattern, with the get-all-users helper.
                GetAllUsersNew(ref objErrorObj, ref strDeviceIds, "0", ref strChkCount);
                objErrorObj.Message = strDeviceIds;

                if (strChkCount == "0")
                {
                    strDeviceIds = "Please select atleast one device.";
                    objErrorObj.Message = strDeviceIds;
                }
            }
            else if (chkAll.Checked == true)
            {
                objErrorObj.Message = "";
                GetAllUsersNew(ref objErrorObj, ref strDeviceIds, "1", ref strChkCount);
                objErrorObj.Message = strDeviceIds;
            }
            chkSelected.Checked = false;
            chkAll.Checked = false;
            ShowMessage(objErrorObj);
        }

        else if (hidSelectedCommand.Value == "Delete All Users")
        {
            eTimeTrackLiteLibrary.Data.Common.ErrorObj objErrorObj = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
            objErrorObj.Message = "Checkbox not selected";
            string strChkCount = "0";

            if (chkSelected.Checked == true)
            {
                objErrorObj.Message = "";
                // Same pattern, with the delete-all-users helper.
                DeleteAllUsersNew(ref objErrorObj, ref strDeviceIds, "0", ref strChkCount);
                objErrorObj.Message = strDeviceIds;

                if (strChkCount == "0")
                {
                    strDeviceIds = "Please select atleast one device.";
                    objErrorObj.Message = strDeviceIds;
                }
            }
            else if (chkAll.Checked == true)
            {
                objErrorObj.Message = "";
                DeleteAllUsersNew(ref objErrorObj, ref strDeviceIds, "1", ref strChkCount);
                objErrorObj.Message = strDeviceIds;
            }
            chkSelected.Checked = false;
            chkAll.Checked = false;
            ShowMessage(objErrorObj);
        }
        else if (hidSelectedCommand.Value == "Delete All Logs")
        {
            eTimeTrackLiteLibrary.Data.Common.ErrorObj objErrorObj = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
            objErrorObj.Message = "Checkbox not selected";
            string strChkCount = "0";

            if (chkSelected.Checked == true)
            {
                objErrorObj.Message = "";
                // Same pattern, with the delete-all-logs helper.
                DeleteAllLogsNew(ref objErrorObj, ref strDeviceIds, "0", ref strChkCount);
                objErrorObj.Message = strDeviceIds;

                if (strChkCount == "0")
                {
                    strDeviceIds = "Please select atleast one device.";
                    objErrorObj.Message = strDeviceIds;
                }
            }
            else if (chkAll.Checked == true)
            {
                objErrorObj.Message = "";
                DeleteAllLogsNew(ref objErrorObj, ref strDeviceIds, "1", ref strChkCount);
                objErrorObj.Message = strDeviceIds;
            }
            chkSelected.Checked = false;
            chkAll.Checked = false;
            ShowMessage(objErrorObj);
        }

        // This clears the grid selection so the next command starts from none. It runs only for
        // commands that show a message or match no branch, because redirects end the request
        // first.
        grid_Devices.SelectedRecords = null;
    }


    /// <summary>
    /// Appends each usable device's id, serial, name, face type and master id to the by-reference
    /// lists, each followed by a comma. Values are appended to whatever the lists already hold.
    /// objErrorObj and strError are accepted but not touched.
    /// </summary>
    public void UploadUsersToDeviceNew(ref eTimeTrackLiteLibrary.Data.Common.ErrorObj objErrorObj, ref string strError, string strSelectAll, ref string checkedCount, ref string strDeviceIds, ref string strSerialNumbrs, ref string strDevices, ref string strDeviceFaceTypes, ref string strMasterIds)
    {
        // "0" walks the grid's selected records. Any other value walks every grid row.
        if (strSelectAll == "0")
        {
            // With no selection, nothing is appended and checkedCount keeps the caller's value.
            if (grid_Devices.SelectedRecords != null)
            {
                foreach (Hashtable i in grid_Devices.SelectedRecords)
                {
                    string strDeviceSName = "";
                    strDeviceSName = Convert.ToString(i["DeviceSName"]);

                    // Mobile rows are skipped and do not set the count flag.
                    if (strDeviceSName != "Mobile")
                    {
                        // This is a flag, not a tally. Any number of usable devices still leaves
                        // it "1".
                        checkedCount = "1";
                        string strSerialNumber;
                        strSerialNumber = Convert.ToString(i["SerialNumber"]);
                        DataRow dtRow;
                        // Rows.Find searches by the table's primary key, so dtTempDevices must be
                        // keyed on serial number. An unknown serial returns null, and the indexing
                        // below then throws.
                        dtRow = dtTempDevices.Rows.Find(strSerialNumber);

                        // A DBNull column contributes an empty entry, so the comma still keeps
                        // positions aligned across the lists. For ids 3 then 7, the list grows ""
                        // → "3," → "3,7,".
                        strDeviceIds = Convert.ToString(strDeviceIds + dtRow["DeviceId"]) + ",";
                        strSerialNumbrs = strSerialNumbrs + strSerialNumber + ",";
                        strDevices = Convert.ToString(strDevices + dtRow["DeviceSName"]) + ",";
                        strDeviceFaceTypes = Convert.ToString(strDeviceFaceTypes + dtRow["FaceDeviceType"]) + ",";
                        strMasterIds = Convert.ToString(strMasterIds + dtRow["MasterId"]) + ",";
                    }

                }
            }
        }
        else
        {
            // The grid's row count bounds the loop, but the rows are read from dtTempDevices by
            // position. The two must hold the same rows in the same order, or this reads the wrong
            // devices or runs past the table's end.
            for (int i = 0; i <= grid_Devices.Rows.Count - 1; i++)
            {
                string strDeviceSName = "";
                // ToString on DBNull gives "", so a row with no name is not treated as Mobile and
                // is kept.
                strDeviceSName = dtTempDevices.Rows[i]["DeviceSName"].ToString();

                if (strDeviceSName != "Mobile")
                {
                    string strSerialNumber;
                    strSerialNumber = dtTempDevices.Rows[i]["SerialNumber"].ToString();
                    DataRow dtRow;
                    // This looks up by key the row just read by position, so the values come from
                    // the same row as long as serial numbers are unique keys.
                    dtRow = dtTempDevices.Rows.Find(strSerialNumber);
                    strDeviceIds = Convert.ToString(strDeviceIds + dtRow["DeviceId"]) + ",";
                    strSerialNumbrs = strSerialNumbrs + strSerialNumber + ",";
                    strDevices = Convert.ToString(strDevices + dtRow["DeviceSName"]) + ",";
                    strDeviceFaceTypes = Convert.ToString(strDeviceFaceTypes + dtRow["FaceDeviceType"]) + ",";
                    strMasterIds = Convert.ToString(strMasterIds + dtRow["MasterId"]) + ",";
                }
            }
        }
    }

    /// <summary>
    /// Has the same collection logic as UploadUsersToDeviceNew. Only the order of the last two
    /// reference parameters differs, and callers must pass master ids before face types.
    /// </summary>
    public void DeleteUsersFromDeviceNew(ref eTimeTrackLiteLibrary.Data.Common.ErrorObj objErrorObj, ref string strError, string strSelectAll, ref string checkedCount, ref string strDeviceIds, ref string strSerialNumbrs, ref string strDevices, ref string strMasterIds, ref string strDeviceFaceTypes)
    {
        if (strSelectAll == "0")
        {
            if (grid_Devices.SelectedRecords != null)
            {
                foreach (Hashtable i in grid_Devices.SelectedRecords)
                {
                    string strDeviceSName = "";
                    strDeviceSName = Convert.ToString(i["DeviceSName"]);

                    if (strDeviceSName != "Mobile")
                    {
                        // This sets the flag the caller tests; the all-rows branch below leaves it
                        // unset.
                        checkedCount = "1";
                        string strSerialNumber;
                        strSerialNumber = Convert.ToString(i["SerialNumber"]);
                        DataRow dtRow;
                        // Needs the same serial-number primary key on dtTempDevices as the upload
                        // collector.
                        dtRow = dtTempDevices.Rows.Find(strSerialNumber);

                        strDeviceIds = Convert.ToString(strDeviceIds + dtRow["DeviceId"]) + ",";
                        strSerialNumbrs = strSerialNumbrs + strSerialNumber + ",";
                        strDevices = Convert.ToString(strDevices + dtRow["DeviceSName"]) + ",";
                        strDeviceFaceTypes = Convert.ToString(strDeviceFaceTypes + dtRow["FaceDeviceType"]) + ",";
                        strMasterIds = Convert.ToString(strMasterIds + dtRow["MasterId"]) + ",";
                    }
                }
            }
        }
        else
        {
            // Same positional pairing of grid rows with table rows as the upload collector.
            for (int i = 0; i <= grid_Devices.Rows.Count - 1; i++)
            {
                string strDeviceSName = "";
                strDeviceSName = dtTempDevices.Rows[i]["DeviceSName"].ToString();

                if (strDeviceSName != "Mobile")
                {
                    string strSerialNumber;
                    strSerialNumber = dtTempDevices.Rows[i]["SerialNumber"].ToString();
                    DataRow dtRow;
                    dtRow = dtTempDevices.Rows.Find(strSerialNumber);
                    strDeviceIds = Convert.ToString(strDeviceIds + dtRow["DeviceId"]) + ",";
                    strSerialNumbrs = strSerialNumbrs + strSerialNumber + ",";
                    strDevices = Convert.ToString(strDevices + dtRow["DeviceSName"]) + ",";
                    strDeviceFaceTypes = Convert.ToString(strDeviceFaceTypes + dtRow["FaceDeviceType"]) + ",";
                    strMasterIds = Convert.ToString(strMasterIds + dtRow["MasterId"]) + ",";
                }

            }
        }
    }

    /// <summary>
    /// Styles the third cell of each bound row. Text exactly equal to "Mobile" is underlined, and
    /// any other non-empty text gets no decoration.
    /// </summary>
    protected void grid_Devices_RowDataBound(object sender, Obout.Grid.GridRowEventArgs e)
    {
        // Rows whose third cell is empty are left unstyled.
        if (!String.IsNullOrEmpty(e.Row.Cells[2].Text))
        {
            // Any exception while styling is swallowed, so a bad row only loses its styling and
            // binding carries on.
            try
            {
                if (e.Row.Cells[2].Text == "Mobile")
                {
                    e.Row.Cells[2].Style.Add("text-decoration", "underline");
                }
                else
                {
                    e.Row.Cells[2].Style.Add("text-decoration", "none");
                }
            }
            catch (Exception ex)
            {
            }

        }

    }


    /// <summary>
    /// Handles only "Enroll User FP". Other command values do nothing here.
    /// </summary>
    protected void btnEnrollOk_Click(object sender, EventArgs e)
    {
        string strDeviceIds;
        strDeviceIds = "";

        if (hidSelectedCommand.Value == "Enroll User FP")
        {
            int intChkCount;
            intChkCount = 0;
            string strDeviceSName;
            strDeviceSName = "";
            string strDeviceSNo;
            strDeviceSNo = "";
            string strDeviceId;
            strDeviceId = "";

            if (grid_Devices.SelectedRecords != null)
            {
                // The loop counts the selected rows and keeps the last row's values. After the
                // checks below pass, exactly one row was selected, so these are that device's
                // values.
                foreach (Hashtable i in grid_Devices.SelectedRecords)
                {
                    intChkCount = intChkCount + 1;
                    strDeviceSName = Convert.ToString(i["DeviceSName"]);
                    strDeviceSNo = Convert.ToString(i["SerialNumber"]);
                    strDeviceId = Convert.ToString(i["DeviceId"]);
                }
            }
            eTimeTrackLiteLibrary.Data.Common.ErrorObj objErrorObj = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
            objErrorObj.Message = "";

            // The checks run in order: none selected, more than one, then Mobile. Each rejection
            // clears both input boxes and shows its message.
            if (intChkCount == 0)
            {
                objErrorObj.Message = "Please select one device.";
                txtDeviceCode.Text = "";
                txtFingerId.Text = "";
                ShowMessage(objErrorObj);
            }
            else if (intChkCount > 1)
            {
                objErrorObj.Message = "Please select one device at a time.";
                txtDeviceCode.Text = "";
                txtFingerId.Text = "";
                ShowMessage(objErrorObj);
            }
            else if (strDeviceSName == "Mobile")
            {
                objErrorObj.Message = "Do not select device named Mobile";
                txtDeviceCode.Text = "";
                txtFingerId.Text = "";
                ShowMessage(objErrorObj);
            }

            else
            {
                int intOverWriteData;
                intOverWriteData = 0;
                // A ticked overwrite box sends OVERWRITE=1; otherwise 0 is sent.
                if (chkOverwrite.Checked == true)
                {
                    intOverWriteData = 1;
                }
                eTimeTrackLiteLibrary.Data.Common.ErrorObj objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
                DeviceCommand objDeviceCommand = new DeviceCommand();
                // DateAndTime.Now is the server's local time.
                DateTime strIsuueDateTime = DateAndTime.Now;
                string strIssueTime;
                // The issuing time has minute precision in year-month-day 24-hour form.
                strIssueTime = strIsuueDateTime.ToString("yyyy-MM-dd HH:mm");
                string strValidDateTime;
                // This fixed validity date is passed to AddDeviceCommand alongside the issuing time.
                strValidDateTime = "1900-01-01";

                // Tabs, carriage returns and newlines are removed because tabs separate the
                // command's fields and a newline ends it. A typed value could otherwise add fields
                // or cut the command short.
                string strPin = (txtDeviceCode.Text ?? "").Replace("\t", "").Replace("\r", "").Replace("\n", "");
                string strFingerId = (txtFingerId.Text ?? "").Replace("\t", "").Replace("\r", "").Replace("\n", "");

                // The title uses the raw device code text, not the stripped PIN.
                objDeviceCommand.Title = "Enroll User " + txtDeviceCode.Text;
                // With PIN 101, finger 6 and overwrite ticked, this yields "C:UniqueId:ENROLL_FP
                // PIN=101\tFID=6\tRETRY=2\tOVERWRITE=1\n".
                objDeviceCommand.DeviceCommand = "C:UniqueId:ENROLL_FP PIN=" + strPin + "\tFID=" + strFingerId + "\tRETRY=2\tOVERWRITE=" + intOverWriteData.ToString() + "\n";
                objDeviceCommand.Type = "Enroll User";

                // AddDeviceCommand fills this by reference. It is not read afterwards.
                int intCommandCount = 0;

                // The command is queued against the selected device's serial number, not its id.
                eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(strDeviceSNo, objDeviceCommand, strIssueTime, strValidDateTime, ref objError, ref intCommandCount, "");

                // An empty error message means the command was accepted. Otherwise the library's
                // message is copied into the one shown.
                if (objError.Message != "")
                {
                    strDeviceIds = strDeviceIds + strDeviceSNo + "";
                    objErrorObj.Message = objError.Message;
                }
                // ShowMessage is called on success too, with an empty message.
                ShowMessage(objErrorObj);
                // Both boxes are cleared after queuing, so a repeat click cannot resend the same
                // PIN and finger.
                txtDeviceCode.Text = "";
                txtFingerId.Text = "";
            }
        }
    }
  }
