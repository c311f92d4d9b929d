/*
 * Queues configuration commands for attendance devices listed on a device grid, and for some
 * commands also updates the value stored for each device. The "New" methods take a strSelectAll
 * flag. "0" walks the grid's selected record hashtables, and any other value walks every grid row
 * by index through dtTempDevices. Both paths skip devices whose short name is "Mobile". Each
 * device gets a DeviceCommand with a "C:UniqueId:" prefix, sent through
 * DeviceManagement.AddDeviceCommand with the current time as the from value. Failed serial numbers
 * are gathered into strError. The older methods without the suffix work only on selected records
 * and report through objErrorObj alone. All of them share grid_Devices, dtTempDevices and the text
 * of txt_ChangeIpAddress.
 */
using System;
using System.Collections;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using eTimeTrackLiteLibrary.Data.Common;
using eTimeTrackLiteLibrary.Manage;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using Obout.ComboBox;
using Obout.Grid;
using ClosedXML.Excel;
using System.Linq.Expressions;

public partial class Manage_DeviceList : System.Web.UI.Page, System.Web.SessionState.IRequiresSessionState
{
    /// <summary>
    /// Queues the unique-id check command to each chosen non-Mobile device. Where queuing succeeds,
    /// it writes a transaction stamp of "0" for that serial number. Serials whose add or update
    /// left a message are appended to strError. checkedCount becomes "1" once a selected non-Mobile
    /// record is seen. The all-rows branch never sets it.
    /// </summary>
    public void ResetTranSactionStampNew(ref ErrorObj objErrorObj, ref string strError, string strSelectAll, ref string checkedCount)
    {
        // CompareString with false is a case-sensitive binary comparison that treats null as the
        // empty string. A null strSelectAll is therefore unequal to "0" and takes the all-rows
        // branch.
        if (Operators.CompareString(strSelectAll, "0", false) == 0)
        {
            // When SelectedRecords is null nothing is queued, and strError keeps whatever the
            // caller passed in.
            if (grid_Devices.SelectedRecords != null)
            {
                // Each selected record is a Hashtable keyed by column name, and here it is read
                // for DeviceSName and SerialNumber.
                foreach (Hashtable r in grid_Devices.SelectedRecords)
                {
                    string strDeviceSName = "";
                    strDeviceSName = Conversions.ToString(r["DeviceSName"]);
                    // The skip needs an exact, case-sensitive "Mobile". A null short name converts
                    // to null, compares unequal and so is processed.
                    if (Operators.CompareString(strDeviceSName, "Mobile", false) != 0)
                    {
                        checkedCount = "1";
                        eTimeTrackLiteLibrary.Data.Master.DeviceCommand objDeviceCommand = new eTimeTrackLiteLibrary.Data.Master.DeviceCommand();
                        // FromDateTime is the current local time to the minute in 24-hour form.
                        // ToDateTime is the fixed value "1900-01-01".
                        string FromDateTime = DateAndTime.Now.ToString("yyyy-MM-dd HH:mm");
                        string ToDateTime = "1900-01-01";
                        string strSerialNumber = Conversions.ToString(r["SerialNumber"]);
                        objDeviceCommand.Title = "Reset Transaction Stamp";
                        // The command text is the prefix followed by CHECK and a newline. Only the
                        // Title and Type strings tell this reset apart from the AttPhoto reset,
                        // which sends the same text.
                        objDeviceCommand.DeviceCommand = "C:UniqueId:CHECK\n";
                        objDeviceCommand.Type = "Reset Transaction Stamp";
                        // iTemp is passed by ref to AddDeviceCommand, and its value afterwards is
                        // not read here.
                        int iTemp = 0;
                        eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(strSerialNumber, objDeviceCommand, FromDateTime, ToDateTime, ref objErrorObj, ref iTemp, "");
                        // A null or empty Message means the command was accepted. Only then is the
                        // stored stamp changed, so a device whose command failed keeps its old
                        // stamp.
                        if (Operators.CompareString(objErrorObj.Message, "", false) == 0)
                        {
                            string strTransactionStamp = "0";
                            // objErrorObj is replaced before the update so that the check below
                            // reflects the update's outcome rather than the add's.
                            objErrorObj = new ErrorObj();
                            eTimeTrackLiteLibrary.Manage.DeviceManagement.UpdateDeviceTransactionStampBySerialNumber(strSerialNumber, ref strTransactionStamp, ref objErrorObj);
                        }
                        // This one test covers both steps: a failed add skips the update and lands
                        // here, and so does a failed update. Example: failures on serials A and B
                        // leave strError as "A,B,".
                        if (Operators.CompareString(objErrorObj.Message, "", false) != 0)
                        {
                            strError = strError + strSerialNumber + ",";
                        }
                    }
                }
            }
        }
        else
        {
            // checked makes the subtraction and i++ throw on overflow instead of wrapping. With
            // zero grid rows, loopTo is -1 and the body never runs.
            checked
            {
                // The bound comes from the grid, but rows are read from dtTempDevices by the same
                // index. The table must therefore hold at least as many rows as the grid, with row
                // i being the device meant for pass i.
                int loopTo = grid_Devices.Rows.Count - 1;
                for (var i = 0; i <= loopTo; i++)
                {
                    string strDeviceSName = "";
                    strDeviceSName = dtTempDevices.Rows[i]["DeviceSName"].ToString();
                    if (Operators.CompareString(strDeviceSName, "Mobile", false) != 0)
                    {
                        eTimeTrackLiteLibrary.Data.Master.DeviceCommand objDeviceCommand = new eTimeTrackLiteLibrary.Data.Master.DeviceCommand();
                        string FromDateTime = DateAndTime.Now.ToString("yyyy-MM-dd HH:mm");
                        string ToDateTime = "1900-01-01";
                        string strSerialNumber = dtTempDevices.Rows[i]["SerialNumber"].ToString();
                        objDeviceCommand.Title = "Reset Transaction Stamp";
                        objDeviceCommand.DeviceCommand = "C:UniqueId:CHECK\n";
                        objDeviceCommand.Type = "Reset Transaction Stamp";
                        int iTemp = 0;
                        eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(strSerialNumber, objDeviceCommand, FromDateTime, ToDateTime, ref objErrorObj, ref iTemp, "");
                        if (Operators.CompareString(objErrorObj.Message, "", false) == 0)
                        {
                            string strTransactionStamp = "0";
                            objErrorObj = new ErrorObj();
                            eTimeTrackLiteLibrary.Manage.DeviceManagement.UpdateDeviceTransactionStampBySerialNumber(strSerialNumber, ref strTransactionStamp, ref objErrorObj);
                        }
                        if (Operators.CompareString(objErrorObj.Message, "", false) != 0)
                        {
                            strError = strError + strSerialNumber + ",";
                        }
                    }
                }
            }
        }
        // Example: "A,B," is trimmed to "A,B" and then gets the fixed suffix, so the caller sees
        // the failing serials first. Any text strError held on entry stays at the front.
        if (Operators.CompareString(strError, "", false) != 0)
        {
            strError = strError.TrimEnd(',');
            strError = strError + " Error occured to add command for these serialnumber ";
        }
    }
    /// <summary>
    /// Mirrors ResetTranSactionStampNew step for step, including the Mobile skip, the two branches
    /// and the error list. The differences are the Title/Type label and the follow-up
    /// UpdateDeviceAttPhotoStampBySerialNumber call, which sets each device's AttPhoto stamp to "0"
    /// once its command is queued.
    /// </summary>
    public void ResetAttPhotoStampNew(ref ErrorObj objErrorObj, ref string strError, string strSelectAll, ref string checkedCount)
    {
        if (Operators.CompareString(strSelectAll, "0", false) == 0)
        {
            if (grid_Devices.SelectedRecords != null)
            {
                foreach (Hashtable r in grid_Devices.SelectedRecords)
                {
                    string strDeviceSName = "";
                    strDeviceSName = Conversions.ToString(r["DeviceSName"]);
                    if (Operators.CompareString(strDeviceSName, "Mobile", false) != 0)
                    {
                        checkedCount = "1";
                        eTimeTrackLiteLibrary.Data.Master.DeviceCommand objDeviceCommand = new eTimeTrackLiteLibrary.Data.Master.DeviceCommand();
                        string FromDateTime = DateAndTime.Now.ToString("yyyy-MM-dd HH:mm");
                        string ToDateTime = "1900-01-01";
                        string strSerialNumber = Conversions.ToString(r["SerialNumber"]);
                        // Same command text as the transaction reset; only the title and type
                        // differ.
                        objDeviceCommand.Title = "Reset AttPhoto Stamp";
                        objDeviceCommand.DeviceCommand = "C:UniqueId:CHECK\n";
                        objDeviceCommand.Type = "Reset AttPhoto Stamp";
                        int iTemp = 0;
                        eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(strSerialNumber, objDeviceCommand, FromDateTime, ToDateTime, ref objErrorObj, ref iTemp, "");
                        if (Operators.CompareString(objErrorObj.Message, "", false) == 0)
                        {
                            // Despite the local name, this "0" is the value handed to the AttPhoto
                            // stamp update.
                            string strTransactionStamp = "0";
                            objErrorObj = new ErrorObj();
                            // Runs only when the add left no message, so a device whose command
                            // was rejected keeps its AttPhoto stamp.
                            eTimeTrackLiteLibrary.Manage.DeviceManagement.UpdateDeviceAttPhotoStampBySerialNumber(strSerialNumber, ref strTransactionStamp, ref objErrorObj);
                        }
                        if (Operators.CompareString(objErrorObj.Message, "", false) != 0)
                        {
                            strError = strError + strSerialNumber + ",";
                        }
                    }
                }
            }
        }
        else
        {
            checked
            {
                // Same precondition as the transaction reset: dtTempDevices must have a row at
                // every index the grid count reaches.
                int loopTo = grid_Devices.Rows.Count - 1;
                for (var i = 0; i <= loopTo; i++)
                {
                    string strDeviceSName = "";
                    strDeviceSName = dtTempDevices.Rows[i]["DeviceSName"].ToString();
                    if (Operators.CompareString(strDeviceSName, "Mobile", false) != 0)
                    {
                        eTimeTrackLiteLibrary.Data.Master.DeviceCommand objDeviceCommand = new eTimeTrackLiteLibrary.Data.Master.DeviceCommand();
                        string FromDateTime = DateAndTime.Now.ToString("yyyy-MM-dd HH:mm");
                        string ToDateTime = "1900-01-01";
                        string strSerialNumber = dtTempDevices.Rows[i]["SerialNumber"].ToString();
                        objDeviceCommand.Title = "Reset AttPhoto Stamp";
                        objDeviceCommand.DeviceCommand = "C:UniqueId:CHECK\n";
                        objDeviceCommand.Type = "Reset AttPhoto Stamp";
                        int iTemp = 0;
                        eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(strSerialNumber, objDeviceCommand, FromDateTime, ToDateTime, ref objErrorObj, ref iTemp, "");
                        if (Operators.CompareString(objErrorObj.Message, "", false) == 0)
                        {
                            string strTransactionStamp = "0";
                            objErrorObj = new ErrorObj();
                            eTimeTrackLiteLibrary.Manage.DeviceManagement.UpdateDeviceAttPhotoStampBySerialNumber(strSerialNumber, ref strTransactionStamp, ref objErrorObj);
                        }
                        if (Operators.CompareString(objErrorObj.Message, "", false) != 0)
                        {
                            strError = strError + strSerialNumber + ",";
                        }
                    }
                }
            }
        }
        if (Operators.CompareString(strError, "", false) != 0)
        {
            // Same formatting as the other methods: drop the trailing comma, then append the fixed
            // suffix.
            strError = strError.TrimEnd(',');
            strError = strError + " Error occured to add command for these serialnumber ";
        }
    }


    /// <summary>
    /// Queues a SET OPTION CardKey command for each selected grid record, using the trimmed textbox
    /// text as the key. There is no Mobile filter and no per-device list: objErrorObj holds
    /// whatever the last AddDeviceCommand call left in it.
    /// </summary>
    public void ChangeCardKey(ref ErrorObj objErrorObj)
    {
        foreach (Hashtable r in grid_Devices.SelectedRecords)
        {

            // The emptiness check sits inside the loop. With no selected records nothing happens
            // and no message is set. With records, it returns on the first pass, before any
            // command is queued.
            if (Operators.CompareString(Strings.Trim(txt_ChangeIpAddress.Text), "", false) == 0)
            {
                objErrorObj.Message = "Please Enter The Card Key. ";
                return;

            }

            // The key is trimmed before use, so surrounding spaces typed into the box never reach
            // the device.
            string iTempCardKey = Strings.Trim(txt_ChangeIpAddress.Text);
            eTimeTrackLiteLibrary.Data.Master.DeviceCommand objDeviceCommand = new eTimeTrackLiteLibrary.Data.Master.DeviceCommand();
            string FromDateTime = DateAndTime.Now.ToString("yyyy-MM-dd HH:mm");
            string ToDateTime = "1900-01-01";
            string strSerialNumber = Conversions.ToString(r["SerialNumber"]);
            objDeviceCommand.Title = "Change CardKey";
            // Example: a key of "1234" gives "C:UniqueId:SET OPTION CardKey=1234" followed by a
            // newline.
            objDeviceCommand.DeviceCommand = "C:UniqueId:" + "SET OPTION CardKey=" + iTempCardKey + "\n"; ;
            objDeviceCommand.Type = "Change CardKey";
            int iTemp = 0;
            eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(strSerialNumber, objDeviceCommand, FromDateTime, ToDateTime, ref objErrorObj, ref iTemp, "");
        }
    }

    /// <summary>
    /// Sends the card key command to the chosen device set using the same two branches and Mobile
    /// skip as the stamp resets. Only the add's result decides whether a serial is listed in
    /// strError, because no stored value is written afterwards.
    /// </summary>
    public void ChangeCardKeyNew(ref ErrorObj objErrorObj, ref string strError, string strSelectAll, ref string checkedCount)
    {
        if (Operators.CompareString(strSelectAll, "0", false) == 0)
        {
            if (grid_Devices.SelectedRecords != null)
            {
                foreach (Hashtable r in grid_Devices.SelectedRecords)
                {
                    string strDeviceSName = "";
                    strDeviceSName = Conversions.ToString(r["DeviceSName"]);
                    if (Operators.CompareString(strDeviceSName, "Mobile", false) != 0)
                    {
                        checkedCount = "1";
                        // The key is read and trimmed on every pass, so every device in the batch
                        // gets the textbox value of this request.
                        string iTempCardKey = Strings.Trim(txt_ChangeIpAddress.Text);
                        eTimeTrackLiteLibrary.Data.Master.DeviceCommand objDeviceCommand = new eTimeTrackLiteLibrary.Data.Master.DeviceCommand();
                        string FromDateTime = DateAndTime.Now.ToString("yyyy-MM-dd HH:mm");
                        string ToDateTime = "1900-01-01";
                        string strSerialNumber = Conversions.ToString(r["SerialNumber"]);
                        objDeviceCommand.Title = "Change CardKey";
                        objDeviceCommand.DeviceCommand = "C:UniqueId:" + "SET OPTION CardKey=" + iTempCardKey + "\n"; ;
                        objDeviceCommand.Type = "Change CardKey";
                        int iTemp = 0;
                        eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(strSerialNumber, objDeviceCommand, FromDateTime, ToDateTime, ref objErrorObj, ref iTemp, "");
                        // No follow-up database write exists here, so objErrorObj is not reset
                        // between the add and this test.
                        if (Operators.CompareString(objErrorObj.Message, "", false) != 0)
                        {
                            strError = strError + strSerialNumber + ",";
                        }

                    }
                }
            }
        }
        else
        {
            checked
            {
                // Bound taken from the grid while rows come from dtTempDevices, as in the other
                // all-rows branches.
                int loopTo = grid_Devices.Rows.Count - 1;
                for (var i = 0; i <= loopTo; i++)
                {
                    string strDeviceSName = "";
                    strDeviceSName = dtTempDevices.Rows[i]["DeviceSName"].ToString();
                    if (Operators.CompareString(strDeviceSName, "Mobile", false) != 0)
                    {
                        string iTempCardKey = Strings.Trim(txt_ChangeIpAddress.Text);
                        eTimeTrackLiteLibrary.Data.Master.DeviceCommand objDeviceCommand = new eTimeTrackLiteLibrary.Data.Master.DeviceCommand();
                        string FromDateTime = DateAndTime.Now.ToString("yyyy-MM-dd HH:mm");
                        string ToDateTime = "1900-01-01";
                        string strSerialNumber = dtTempDevices.Rows[i]["SerialNumber"].ToString();
                        objDeviceCommand.Title = "Change CardKey";
                        objDeviceCommand.DeviceCommand = "C:UniqueId:" + "SET OPTION CardKey=" + iTempCardKey + "\n"; ;
                        objDeviceCommand.Type = "Change CardKey";
                        int iTemp = 0;
                        eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(strSerialNumber, objDeviceCommand, FromDateTime, ToDateTime, ref objErrorObj, ref iTemp, "");
                        if (Operators.CompareString(objErrorObj.Message, "", false) != 0)
                        {
                            strError = strError + strSerialNumber + ",";
                        }

                    }
                }
            }
        }
        // Turns the collected serials into one message. An empty strError means every device was
        // queued, or none was processed.
        if (Operators.CompareString(strError, "", false) != 0)
        {
            strError = strError.TrimEnd(',');
            strError = strError + " Error occured to add command for these serialnumber ";
        }
    }



    /// <summary>
    /// Queues SET OPTION IPAddress for each selected record. When a command is queued, it also
    /// records the new address against the DeviceId held in that record.
    /// </summary>
    public void ChangeIpAddress(ref ErrorObj objErrorObj)
    {
        foreach (Hashtable r in grid_Devices.SelectedRecords)
        {

            // Like ChangeCardKey, this returns on the first selected record when the box is blank,
            // leaving the message for the caller.
            if (Operators.CompareString(Strings.Trim(txt_ChangeIpAddress.Text), "", false) == 0)
            {
                objErrorObj.Message = "Please Enter New IpAddress. ";
                return;

            }

            // Emptiness is tested on the trimmed text, but the untrimmed text goes into both the
            // command and the database.
            string iTempIpAddress = txt_ChangeIpAddress.Text;
            eTimeTrackLiteLibrary.Data.Master.DeviceCommand objDeviceCommand = new eTimeTrackLiteLibrary.Data.Master.DeviceCommand();
            string FromDateTime = DateAndTime.Now.ToString("yyyy-MM-dd HH:mm");
            string ToDateTime = "1900-01-01";
            string strSerialNumber = Conversions.ToString(r["SerialNumber"]);
            // DeviceId is read straight from the record's hashtable. Conversions.ToInteger throws
            // if the value is not convertible, which ends the loop for all later records.
            int iDeviceId = Conversions.ToInteger(r["DeviceId"]);
            objDeviceCommand.Title = "Change IpAddress";
            objDeviceCommand.DeviceCommand = "C:UniqueId:" + "SET OPTION IPAddress=" + iTempIpAddress + "\n"; ;
            objDeviceCommand.Type = "Change IpAddress";
            int iTemp = 0;
            eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(strSerialNumber, objDeviceCommand, FromDateTime, ToDateTime, ref objErrorObj, ref iTemp, "");

            // The stored address changes only after the command is queued. The fresh ErrorObj
            // means objErrorObj finishes holding the update's result, not the add's.
            if (Operators.CompareString(objErrorObj.Message, "", false) == 0)
            {
                objErrorObj = new ErrorObj();
                eTimeTrackLiteLibrary.Manage.DeviceManagement.UpdateDeviceIpAddressById(iTempIpAddress, iDeviceId, ref objErrorObj);
            }
        }
    }

    /// <summary>
    /// Queues the IP address command to each chosen non-Mobile device and, after each successful
    /// add, calls UpdateDeviceIpAddressById. Here the device id is looked up in dtTempDevices by
    /// serial number instead of being read from the grid record. Failures of either step put the
    /// serial in strError.
    /// </summary>
    public void ChangeIpAddressNew(ref ErrorObj objErrorObj, ref string strError, string strSelectAll, ref string checkedCount)
    {
        if (Operators.CompareString(strSelectAll, "0", false) == 0)
        {
            if (grid_Devices.SelectedRecords != null)
            {
                foreach (Hashtable r in grid_Devices.SelectedRecords)
                {
                    string strDeviceSName = "";
                    strDeviceSName = Conversions.ToString(r["DeviceSName"]);
                    if (Operators.CompareString(strDeviceSName, "Mobile", false) != 0)
                    {
                        checkedCount = "1";
                        // The address is taken untrimmed from the textbox, and this method has no
                        // emptiness check.
                        string iTempIpAddress = txt_ChangeIpAddress.Text;
                        eTimeTrackLiteLibrary.Data.Master.DeviceCommand objDeviceCommand = new eTimeTrackLiteLibrary.Data.Master.DeviceCommand();
                        string FromDateTime = DateAndTime.Now.ToString("yyyy-MM-dd HH:mm");
                        string ToDateTime = "1900-01-01";
                        string strSerialNumber = Conversions.ToString(r["SerialNumber"]);

                        // Rows.Find searches by the table's primary key, so dtTempDevices must
                        // have a single-column key holding serial numbers. If no row matches,
                        // funDr is null and reading DeviceId throws.
                        DataRow funDr = dtTempDevices.Rows.Find(strSerialNumber);
                        int iDeviceId = Conversions.ToInteger(funDr["DeviceId"]);

                        objDeviceCommand.Title = "Change IpAddress";
                        objDeviceCommand.DeviceCommand = "C:UniqueId:" + "SET OPTION IPAddress=" + iTempIpAddress + "\n"; ;
                        objDeviceCommand.Type = "Change IpAddress";
                        int iTemp = 0;
                        eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(strSerialNumber, objDeviceCommand, FromDateTime, ToDateTime, ref objErrorObj, ref iTemp, "");
                        // The update runs only after a successful add. Its fresh ErrorObj makes
                        // the next test depend on the update alone.
                        if (Operators.CompareString(objErrorObj.Message, "", false) == 0)
                        {
                            objErrorObj = new ErrorObj();
                            eTimeTrackLiteLibrary.Manage.DeviceManagement.UpdateDeviceIpAddressById(iTempIpAddress, iDeviceId, ref objErrorObj);
                        }
                        // A serial is listed once, whether the add or the update failed.
                        if (Operators.CompareString(objErrorObj.Message, "", false) != 0)
                        {
                            strError = strError + strSerialNumber + ",";
                        }
                    }
                }
            }
        }
        else
        {
            checked
            {
                int loopTo = grid_Devices.Rows.Count - 1;
                for (var i = 0; i <= loopTo; i++)
                {
                    string strDeviceSName = "";
                    strDeviceSName = dtTempDevices.Rows[i]["DeviceSName"].ToString();
                    if (Operators.CompareString(strDeviceSName, "Mobile", false) != 0)
                    {
                        string iTempIpAddress = txt_ChangeIpAddress.Text;
                        eTimeTrackLiteLibrary.Data.Master.DeviceCommand objDeviceCommand = new eTimeTrackLiteLibrary.Data.Master.DeviceCommand();
                        string FromDateTime = DateAndTime.Now.ToString("yyyy-MM-dd HH:mm");
                        string ToDateTime = "1900-01-01";
                        string strSerialNumber = dtTempDevices.Rows[i]["SerialNumber"].ToString();
                        // Same key lookup as in the selected branch. Because the key is unique,
                        // the row found has the same serial as row i.
                        DataRow funDr = dtTempDevices.Rows.Find(strSerialNumber);
                        int iDeviceId = Conversions.ToInteger(funDr["DeviceId"]);
                        objDeviceCommand.Title = "Change IpAddress";
                        objDeviceCommand.DeviceCommand = "C:UniqueId:" + "SET OPTION IPAddress=" + iTempIpAddress + "\n"; ;
                        objDeviceCommand.Type = "Change IpAddress";
                        int iTemp = 0;
                        eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(strSerialNumber, objDeviceCommand, FromDateTime, ToDateTime, ref objErrorObj, ref iTemp, "");

                        // Same add-then-update order as the selected branch, so a rejected command
                        // leaves the stored address unchanged.
                        if (Operators.CompareString(objErrorObj.Message, "", false) == 0)
                        {
                            objErrorObj = new ErrorObj();
                            eTimeTrackLiteLibrary.Manage.DeviceManagement.UpdateDeviceIpAddressById(iTempIpAddress, iDeviceId, ref objErrorObj);
                        }
                        if (Operators.CompareString(objErrorObj.Message, "", false) != 0)
                        {
                            strError = strError + strSerialNumber + ",";
                        }
                    }

                }
            }
        }
        // Same error formatting as the other batch methods.
        if (Operators.CompareString(strError, "", false) != 0)
        {
            strError = strError.TrimEnd(',');
            strError = strError + " Error occured to add command for these serialnumber ";
        }
    }


    /// <summary>
    /// Queues SET OPTION WebServerIP for each selected record. The add's result is the only error
    /// reporting, and no stored address is changed.
    /// </summary>
    public void ChangeWebServerIP(ref ErrorObj objErrorObj)
    {
        foreach (Hashtable r in grid_Devices.SelectedRecords)
        {

            // Blank input returns on the first selected record, before anything is queued.
            if (Operators.CompareString(Strings.Trim(txt_ChangeIpAddress.Text), "", false) == 0)
            {
                objErrorObj.Message = "Please Enter New WebServerIP. ";
                return;

            }

            string iTempIpAddress = txt_ChangeIpAddress.Text;
            eTimeTrackLiteLibrary.Data.Master.DeviceCommand objDeviceCommand = new eTimeTrackLiteLibrary.Data.Master.DeviceCommand();
            string FromDateTime = DateAndTime.Now.ToString("yyyy-MM-dd HH:mm");
            string ToDateTime = "1900-01-01";
            string strSerialNumber = Conversions.ToString(r["SerialNumber"]);
            int iDeviceId = Conversions.ToInteger(r["DeviceId"]);
            objDeviceCommand.Title = "Change WebServerIP";
            // The option name here is WebServerIP. The New variant sends ICLOCKSVRURL instead, so
            // the two methods write different device options for the same input.
            objDeviceCommand.DeviceCommand = "C:UniqueId:" + "SET OPTION WebServerIP=" + iTempIpAddress + "\n"; ;
            objDeviceCommand.Type = "Change WebServerIP";
            int iTemp = 0;
            eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(strSerialNumber, objDeviceCommand, FromDateTime, ToDateTime, ref objErrorObj, ref iTemp, "");
        }
    }

    /// <summary>
    /// Sends ICLOCKSVRURL with the textbox value to each chosen non-Mobile device, using the same
    /// two branches as the other batch methods. Only the add's message decides whether a serial is
    /// listed, and nothing is written to the database afterwards.
    /// </summary>
    public void ChangeWebServerIPNew(ref ErrorObj objErrorObj, ref string strError, string strSelectAll, ref string checkedCount)
    {
        if (Operators.CompareString(strSelectAll, "0", false) == 0)
        {
            if (grid_Devices.SelectedRecords != null)
            {
                foreach (Hashtable r in grid_Devices.SelectedRecords)
                {
                    string strDeviceSName = "";
                    strDeviceSName = Conversions.ToString(r["DeviceSName"]);
                    if (Operators.CompareString(strDeviceSName, "Mobile", false) != 0)
                    {
                        checkedCount = "1";
                        // The value is used untrimmed, exactly as typed.
                        string iTempIpAddress = txt_ChangeIpAddress.Text;
                        eTimeTrackLiteLibrary.Data.Master.DeviceCommand objDeviceCommand = new eTimeTrackLiteLibrary.Data.Master.DeviceCommand();
                        string FromDateTime = DateAndTime.Now.ToString("yyyy-MM-dd HH:mm");
                        string ToDateTime = "1900-01-01";
                        string strSerialNumber = Conversions.ToString(r["SerialNumber"]);

                        // The Find runs before the command is built. A serial missing from
                        // dtTempDevices makes the indexer throw here, and the remaining devices in
                        // the batch are not reached.
                        DataRow funDr = dtTempDevices.Rows.Find(strSerialNumber);
                        int iDeviceId = Conversions.ToInteger(funDr["DeviceId"]);

                        objDeviceCommand.Title = "Change WebServerIP";
                        objDeviceCommand.DeviceCommand = "C:UniqueId:" + "SET OPTION ICLOCKSVRURL=" + iTempIpAddress + "\n"; ;
                        objDeviceCommand.Type = "Change WebServerIP";
                        int iTemp = 0;
                        eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(strSerialNumber, objDeviceCommand, FromDateTime, ToDateTime, ref objErrorObj, ref iTemp, "");
                        if (Operators.CompareString(objErrorObj.Message, "", false) != 0)
                        {
                            strError = strError + strSerialNumber + ",";
                        }

                    }
                }
            }
        }
        else
        {
            checked
            {
                // Same row-count bound over dtTempDevices as the other all-rows branches.
                int loopTo = grid_Devices.Rows.Count - 1;
                for (var i = 0; i <= loopTo; i++)
                {
                    string strDeviceSName = "";
                    strDeviceSName = dtTempDevices.Rows[i]["DeviceSName"].ToString();
                    if (Operators.CompareString(strDeviceSName, "Mobile", false) != 0)
                    {
                        string iTempIpAddress = txt_ChangeIpAddress.Text;
                        eTimeTrackLiteLibrary.Data.Master.DeviceCommand objDeviceCommand = new eTimeTrackLiteLibrary.Data.Master.DeviceCommand();
                        string FromDateTime = DateAndTime.Now.ToString("yyyy-MM-dd HH:mm");
                        string ToDateTime = "1900-01-01";
                        string strSerialNumber = dtTempDevices.Rows[i]["SerialNumber"].ToString();
                        // Same primary-key lookup as the selected branch, and it carries the same
                        // failure when the serial is absent.
                        DataRow funDr = dtTempDevices.Rows.Find(strSerialNumber);
                        int iDeviceId = Conversions.ToInteger(funDr["DeviceId"]);
                        objDeviceCommand.Title = "Change WebServerIP";
                        objDeviceCommand.DeviceCommand = "C:UniqueId:" + "SET OPTION ICLOCKSVRURL=" + iTempIpAddress + "\n"; ;
                        objDeviceCommand.Type = "Change WebServerIP";
                        int iTemp = 0;
                        eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(strSerialNumber, objDeviceCommand, FromDateTime, ToDateTime, ref objErrorObj, ref iTemp, "");
                        if (Operators.CompareString(objErrorObj.Message, "", false) != 0)
                        {
                            strError = strError + strSerialNumber + ",";
                        }

                    }

                }
            }
        }
        // Same formatting: trailing comma removed and the fixed suffix appended when any serial
        // failed.
        if (Operators.CompareString(strError, "", false) != 0)
        {
            strError = strError.TrimEnd(',');
            strError = strError + " Error occured to add command for these serialnumber ";
        }

    }



}
