using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Text;
using System.Web;
using System.Web.Services;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using eTimeTrackLiteLibrary;
using eTimeTrackLiteLibrary.Data.Admin;
using eTimeTrackLiteLibrary.Data.Common;
using eTimeTrackLiteLibrary.Data.Master;
using eTimeTrackLiteLibrary.Manage;
using eTimeTrackLiteLibrary.Utilities;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Text.RegularExpressions;
using Newtonsoft.Json;



/// <summary>
/// Summary description for WebAPIService
/// </summary>
[WebService(Namespace = "http://tempuri.org/")]
[WebServiceBinding(ConformsTo = WsiProfiles.BasicProfile1_1)]
public class WebAPIService : System.Web.Services.WebService
{

    /// <summary>
    /// Queues an add-user command for one employee on the device with the given serial number,
    /// without reading any employee record: the code, name and card come straight from the caller.
    /// CommandId returns the id queued on that device, or 0 when nothing was queued. The result
    /// text is the check's error, "Unathorised User", "Device Not Exists", "success" or "failure",
    /// decided in that order.
    /// </summary>
    [WebMethod]
    public string AddEmployee(string APIKey, string EmployeeCode, string EmployeeName, string CardNumber, string SerialNumber, string UserName, string UserPassword, ref int CommandId)
    {
        CommandId = 0;
        // The password is transformed before the check, so CheckAuthorisedUser receives this
        // encrypted form and never the plain text the caller sent.
        UserPassword = EncryptPassword.getEncryptedPassword(UserPassword);
        bool isAuthUser = false;
        ErrorObj ObjError = new ErrorObj();
        int userId = 0;
        eTimeTrackLiteLibrary.Manage.WebAPIServiceManagement.CheckAuthorisedUser(ref isAuthUser, UserName, UserPassword, ref ObjError, ref userId);
        // A non-empty message here means the authorisation lookup itself failed, and that message
        // goes back to the caller as it is; only when it is empty does isAuthUser decide between
        // continuing and "Unathorised User".
        if (ObjError.Message == "")
        {
            if (isAuthUser)
            {
                ObjError = new ErrorObj();
                bool isFaceDevice = false;
                int DeviceId = 0;
                string MasterId = "", SlaveDeviceTypeId = "0", MasterDeviceTypeId = "0", CompanySName = "";
                // GetDeviceIdBySerialNumber leaves DeviceId at 0 when no device matches, and that
                // 0 is the only signal checked; MasterDeviceTypeId is later handed to the helpers
                // as their master flag, while SlaveDeviceTypeId chooses the command format.
                DeviceManagement.GetDeviceIdBySerialNumber(SerialNumber, ref DeviceId, ref MasterDeviceTypeId, ref SlaveDeviceTypeId, ref ObjError, ref MasterId);
                if (DeviceId != 0)
                {
                    string commandIds = "";
                    // A SlaveDeviceTypeId containing "MUAI" takes the semicolon-separated command
                    // built by ExecuteDeviceCommands_AddUserToMAIDevice; the table passed here is
                    // empty, so no face template is appended.
                    if (SlaveDeviceTypeId.Contains("MUAI"))
                    {
                        DataTable objMAIFACEdatatable = new DataTable();
                        ObjError = new ErrorObj();
                        // Code and name are trimmed on this path only; the tab-format branch below
                        // passes them as received.
                        ExecuteDeviceCommands_AddUserToMAIDevice(Strings.Trim(EmployeeCode), Strings.Trim(EmployeeName), CardNumber,
                            SerialNumber, Conversions.ToString(DeviceId), MasterDeviceTypeId, ref CommandId, ref commandIds, objMAIFACEdatatable);
                    }
                    else
                    {
                        string Privilege = "", DeviceExpiryStartDate = "", DeviceExpiryEndDate = "";
                        ObjError = new ErrorObj();
                        Privilege = Conversions.ToString(0);
                        DeviceExpiryStartDate = "2000-01-01";
                        DeviceExpiryEndDate = "2025-01-01";
                        // Privilege "0" is passed both as the privilege and as the expiry rule,
                        // with an empty password and group "1". Because the rule is "0",
                        // ExecuteDeviceCommands_AddUser writes only Expires=0, and the start and
                        // end values set just above never reach the command text.
                        ExecuteDeviceCommands_AddUser(EmployeeCode, EmployeeName, "0", "", CardNumber, "1", Privilege, DeviceExpiryStartDate, DeviceExpiryEndDate, SerialNumber, Conversions.ToString(DeviceId), MasterDeviceTypeId, ref CommandId, ref commandIds, ref ObjError);
                    }

                    // In the MAI branch ObjError is still the object reset before the call,
                    // because ExecuteDeviceCommands_AddUserToMAIDevice keeps its errors in a local
                    // object; in the other branch it holds whatever the helper's last
                    // AddDeviceCommand call wrote.
                    if (ObjError.Message == "")
                    {
                        return "success";
                    }
                    else
                    {
                        return "failure";
                    }
                }
                else
                {
                    return "Device Not Exists";
                }

            }
            else
            {
                return "Unathorised User";
            }
        }
        else
        {
            return ObjError.Message;
        }
    }




    /// <summary>
    /// Queues a delete-user command for one employee code on the device and, through the helper, on
    /// its slaves. CommandId is a ref string, but it is overwritten with "0" before use, so the
    /// value sent in is ignored and the main device's new id comes back.
    /// </summary>
    [WebMethod]
    public string DeleteUser(string APIKey, string EmployeeCode, string SerialNumber, string UserName, string UserPassword, ref string CommandId)
    {
        UserPassword = EncryptPassword.getEncryptedPassword(UserPassword);
        CommandId = Conversions.ToString(0);
        bool isAuthUser = false;
        ErrorObj ObjError = new ErrorObj();
        int userId = 0;
        eTimeTrackLiteLibrary.Manage.WebAPIServiceManagement.CheckAuthorisedUser(ref isAuthUser, UserName, UserPassword, ref ObjError, ref userId);
        if (ObjError.Message == "")
        {
            if (isAuthUser)
            {
                ObjError = new ErrorObj();
                bool isFaceDevice = false;
                int DeviceId = 0;
                string MasterId = "", SlaveDeviceTypeId = "0", MasterDeviceTypeId = "0", CompanySName = "";
                DeviceManagement.GetDeviceIdBySerialNumber(SerialNumber, ref DeviceId, ref MasterDeviceTypeId, ref SlaveDeviceTypeId, ref ObjError, ref MasterId);
                if (DeviceId != 0)
                {
                    ObjError = new ErrorObj();
                    // The helper works with an int id, so the string is converted here and written
                    // back after the call; the comma list the helper builds stays local to this
                    // method.
                    int iCommandId = Conversions.ToInteger(CommandId);
                    string commandIds = "";
                    // SlaveDeviceTypeId is passed as the helper's FaceDeviceType, which makes it
                    // choose the MAI format when the type contains "MUAI".
                    ExecuteDeviceCommands_DeleteUser(EmployeeCode, SerialNumber, Conversions.ToString(DeviceId), MasterDeviceTypeId, SlaveDeviceTypeId, ref iCommandId, ref commandIds, ref ObjError);
                    CommandId = Conversions.ToString(iCommandId);
                    if (ObjError.Message == "")
                    {
                        return "success";
                    }
                    else
                    {
                        return "failure";
                    }
                }
                else
                {
                    return "Device Not Exists";
                }

            }
            else
            {
                return "Unathorised User";
            }
        }
        else
        {
            return ObjError.Message;
        }
    }



    /// <summary>
    /// Rewrites a user's name and group on the device, with the group chosen by IsBlock. Only the
    /// main device's command id is returned; ids queued on slave devices are not collected here.
    /// </summary>
    [WebMethod]
    public string BlockUnblockUser(string APIKey, string EmployeeCode, string EmployeeName, string SerialNumber, Boolean IsBlock, string UserName, string UserPassword, ref string CommandId)
    {
        UserPassword = EncryptPassword.getEncryptedPassword(UserPassword);
        CommandId = Conversions.ToString(0);
        bool isAuthUser = false;
        ErrorObj ObjError = new ErrorObj();
        int userId = 0;
        eTimeTrackLiteLibrary.Manage.WebAPIServiceManagement.CheckAuthorisedUser(ref isAuthUser, UserName, UserPassword, ref ObjError, ref userId);
        if (ObjError.Message == "")
        {
            if (isAuthUser)
            {
                ObjError = new ErrorObj();
                bool isFaceDevice = false;
                int DeviceId = 0;
                string MasterId = "", SlaveDeviceTypeId = "0", MasterDeviceTypeId = "0", CompanySName = "";
                DeviceManagement.GetDeviceIdBySerialNumber(SerialNumber, ref DeviceId, ref MasterDeviceTypeId, ref SlaveDeviceTypeId, ref ObjError, ref MasterId);
                if (DeviceId != 0)
                {
                    ObjError = new ErrorObj();
                    int iCommandId = Conversions.ToInteger(CommandId);
                    // No device-type check is made, so a MAI device receives the same
                    // tab-separated USERINFO command as any other type.
                    ExecuteDeviceCommands_BlockUnBlockUser(EmployeeCode, EmployeeName, SerialNumber, IsBlock, Conversions.ToString(DeviceId), MasterDeviceTypeId, ref iCommandId, ref ObjError);
                    CommandId = Conversions.ToString(iCommandId);
                    if (ObjError.Message == "")
                    {
                        return "success";
                    }
                    else
                    {
                        return "failure";
                    }
                }
                else
                {
                    return "Device Not Exists";
                }

            }
            else
            {
                return "Unathorised User";
            }
        }
        else
        {
            return ObjError.Message;
        }
    }

    /// <summary>
    /// Returns the stored status text of a previously queued command. CommandId is read and
    /// converted to an integer but never written back.
    /// </summary>
    [WebMethod]
    public string GetCommandStatus(ref string CommandId, string UserName, string UserPassword)
    {
        ErrorObj ObjError = new ErrorObj();
        string status = "";
        bool isAuthUser = false;
        UserPassword = EncryptPassword.getEncryptedPassword(UserPassword);
        int userId = 0;
        eTimeTrackLiteLibrary.Manage.WebAPIServiceManagement.CheckAuthorisedUser(ref isAuthUser, UserName, UserPassword, ref ObjError, ref userId);
        if (ObjError.Message == "")
        {
            if (isAuthUser)
            {
                ObjError = new ErrorObj();
                // A lookup error yields "failure"; a successful lookup that leaves status empty
                // yields "Command Id Not Exists"; otherwise the stored status text is returned
                // unchanged.
                eTimeTrackLiteLibrary.Manage.WebAPIServiceManagement.GetDeviceCommandStatus(Conversions.ToInteger(CommandId), ref status, ref ObjError);
                if (ObjError.Message == "")
                {
                    if (status != "")
                    {
                        return status;
                    }
                    else
                    {
                        return "Command Id Not Exists";
                    }
                }
                else
                {
                    return "failure";
                }
            }
            else
            {
                return "Unathorised User";
            }
        }
        else
        {
            return ObjError.Message;
        }
    }

    /// <summary>
    /// Returns the punch logs of one device between two instants. The log lines go out through
    /// strDataList, and the return value carries a date message, an authorisation message or "Logs
    /// Count:N".
    /// </summary>
    [WebMethod]
    public string GetTransactionsLog(string FromDateTime, string ToDateTime, string SerialNumber, string UserName, string UserPassword, ref string strDataList)
    {
        ErrorObj ObjError = new ErrorObj();
        string returnValue = "";
        bool isAuthUser = false;


        // Each bound is converted with the VB date conversion and rendered again as yyyy-MM-dd
        // HH:mm, which both validates it and drops the seconds; an end time given as 17:30:59
        // becomes 17:30.
        try
        {
            var dt = Conversions.ToDate(FromDateTime);
            FromDateTime = dt.ToString("yyyy-MM-dd HH:mm");

        }
        catch (Exception ex)
        {
            // The message echoes the raw input and names one format, though any text
            // Conversions.ToDate accepts passes this step.
            return "FromDate (" + FromDateTime + ") is not valid date format(yyyy-MM-dd HH:mm).";
        }

        try
        {
            var dt = Conversions.ToDate(ToDateTime);
            ToDateTime = dt.ToString("yyyy-MM-dd HH:mm");
        }
        catch (Exception ex)
        {
            return "ToDate (" + ToDateTime + ") is not valid date format(yyyy-MM-dd HH:mm).";
        }

        try
        {
            // Only a positive Compare result is rejected, so equal bounds are accepted and query a
            // single instant.
            if (DateTime.Compare(Convert.ToDateTime(FromDateTime), Convert.ToDateTime(ToDateTime)) > 0)
            {
                return "FromDateTime (" + FromDateTime + ") should be less than ToDateTime(" + ToDateTime + ").";
            }
        }
        catch (Exception ex)
        {

        }

        // Authorisation runs only after both dates pass, so a malformed date is reported even to a
        // caller whose credentials are wrong.
        UserPassword = EncryptPassword.getEncryptedPassword(UserPassword);
        int userId = 0;
        eTimeTrackLiteLibrary.Manage.WebAPIServiceManagement.CheckAuthorisedUser(ref isAuthUser, UserName, UserPassword, ref ObjError, ref userId);
        if (ObjError.Message == "")
        {
            if (isAuthUser)
            {
                ObjError = new ErrorObj();
                DataSet objDS = new DataSet();
                // GetPunchLogs fills objDS; the first table's UserId, LogDate and Direction
                // columns make up every output line.
                eTimeTrackLiteLibrary.Manage.WebAPIServiceManagement.GetPunchLogs(SerialNumber, Conversions.ToDate(FromDateTime), Conversions.ToDate(ToDateTime), ref objDS, ref ObjError);
                if (objDS.Tables[0].Rows.Count > 0)
                {
                    StringBuilder sb_punchlog = new StringBuilder();
                    DataTable dt_Punchlogs = objDS.Tables[0];
                    // DefaultView.ToTable copies the rows through the table's default view, so any
                    // sort or filter set on that view decides the output order.
                    dt_Punchlogs = dt_Punchlogs.DefaultView.ToTable();
                    for (var i = 0; i < dt_Punchlogs.Rows.Count; i++)
                    {

                        // Each line is UserId, LogDate as yyyy-MM-dd HH:mm:ss and Direction
                        // separated by tabs, and AppendLine ends it with Environment.NewLine;
                        // three rows give three lines and the return text "Logs Count:3".
                        var outRecord = dt_Punchlogs.Rows[i]["UserId"].ToString() + "\t" + Conversions.ToDate(dt_Punchlogs.Rows[i]["LogDate"].ToString()).ToString("yyyy-MM-dd HH:mm:ss") + "\t" + dt_Punchlogs.Rows[i]["Direction"].ToString();


                        sb_punchlog.AppendLine(outRecord);

                    }
                    strDataList = sb_punchlog.ToString();
                    returnValue = "Logs Count:" + dt_Punchlogs.Rows.Count.ToString();

                }


            }
            else
            {
                return "Unathorised User";
            }
        }
        else
        {
            return ObjError.Message;
        }

        // When the query returns no rows, returnValue is still empty and strDataList keeps the
        // caller's value, so an empty string is returned.
        return returnValue;

    }


    /// <summary>
    /// Resolves the employee record by code, company and group before queuing device commands, then
    /// pushes stored templates: the face row inside the add command for MAI devices, fingerprint
    /// commands for the others. The normalised group is used both for the lookup and as the device
    /// group.
    /// </summary>
    [WebMethod]
    public string AddEmployeeByCompanyShortName(string APIKey, string EmployeeCode, string EmployeeName, string CardNumber, string GroupId, string CompanyCode, string SerialNumber, string UserName, string UserPassword, ref int CommandId)
    {
        CommandId = 0;
        UserPassword = EncryptPassword.getEncryptedPassword(UserPassword);
        bool isAuthUser = false;
        ErrorObj ObjError = new ErrorObj();
        int EmployeeId = 0, iResult = 0, iGroupId = 0, userId = 0;
        eTimeTrackLiteLibrary.Manage.WebAPIServiceManagement.CheckAuthorisedUser(ref isAuthUser, UserName, UserPassword, ref ObjError, ref userId);

        if (ObjError.Message == "")
        {
            if (isAuthUser)
            {
                // An empty GroupId becomes "1", and a value Conversions.ToInteger rejects also
                // falls back to 1; "3" gives 3 and "abc" gives 1.
                if (GroupId == "")
                {
                    GroupId = "1";
                }

                try
                {
                    iGroupId = Conversions.ToInteger(GroupId);
                }
                catch (Exception ex)
                {
                    iGroupId = 1;
                }

                int iCompanyId = -1;
                // This lookup fills EmployeeId, iCompanyId and iResult and receives EmployeeName
                // by ref; EmployeeId is what the bio filters below use. ObjError is replaced right
                // after the call, so an error from this lookup does not stop the device step.
                EmployeeManagement.getEmployeeIdbyDeviceCodeForWebAPI(EmployeeCode, CompanyCode, userId, ref EmployeeId, ref ObjError, ref iCompanyId, iGroupId, ref EmployeeName, ref iResult);

                ObjError = new ErrorObj();
                bool isFaceDevice = false;
                int DeviceId = 0;
                string MasterId = "", SlaveDeviceTypeId = "0", MasterDeviceTypeId = "0", CompanySName = "";
                DeviceManagement.GetDeviceIdBySerialNumber(SerialNumber, ref DeviceId, ref MasterDeviceTypeId, ref SlaveDeviceTypeId, ref ObjError, ref MasterId);
                if (DeviceId != 0)
                {
                    string commandIds = "";
                    if (SlaveDeviceTypeId.Contains("MUAI"))
                    {
                        DataTable objMAIFACEdatatable = new DataTable();

                        // Getting AiFace Data with Template
                        try
                        {
                            ObjError = new ErrorObj();
                            string filterExpression = "";
                            // The filter selects this employee's Face rows with BioId 121; the MAI
                            // helper reads FaceBio1, FaceBio2 or Bio from the first row of that
                            // result.
                            filterExpression = " EmployeeId in (" + EmployeeId + ")";
                            filterExpression = filterExpression + " and BioType = 'Face' and BioId=121 ";
                            DataView objFaceDataView = new DataView();
                            EmployeeManagement.GetEmployeeBioWithFilterExperession(ref objFaceDataView, filterExpression, ref ObjError);
                            objMAIFACEdatatable = objFaceDataView.ToTable();

                        }
                        catch (Exception ex)
                        {

                        }
                        objMAIFACEdatatable.Dispose();

                        ExecuteDeviceCommands_AddUserToMAIDevice(Strings.Trim(EmployeeCode), Strings.Trim(EmployeeName), CardNumber,
                            SerialNumber, Conversions.ToString(DeviceId), MasterDeviceTypeId, ref CommandId, ref commandIds, objMAIFACEdatatable);
                    }
                    else
                    {
                        string Privilege = "", DeviceExpiryStartDate = "", DeviceExpiryEndDate = "";
                        ObjError = new ErrorObj();
                        Privilege = Conversions.ToString(0);
                        DeviceExpiryStartDate = "2000-01-01";
                        DeviceExpiryEndDate = "2025-01-01";
                        // The zero Privilege string goes in as both privilege and expiry rule, so
                        // the command carries Pri=0 and Expires=0 with no expiry dates, while Grp
                        // is the normalised iGroupId.
                        ExecuteDeviceCommands_AddUser(EmployeeCode, EmployeeName, Privilege, "", CardNumber, Convert.ToString(iGroupId), Privilege, DeviceExpiryStartDate, DeviceExpiryEndDate, SerialNumber, Conversions.ToString(DeviceId), MasterDeviceTypeId, ref CommandId, ref commandIds, ref ObjError);
                        // Fingerprints are pushed only after the add-user command queued without
                        // error, so a device is not sent templates for a user whose add failed to
                        // queue.
                        if (ObjError.Message == "")
                        {
                            try
                            {
                                DataView objEmployeeBioDataView = new DataView();
                                ObjError = new ErrorObj();
                                string filterExpression = "";
                                filterExpression = " EmployeeId in (" + EmployeeId + ")";
                                filterExpression = filterExpression + " and BioType = 'Fingerprint'";
                                EmployeeManagement.GetEmployeeBioWithFilterExperession(ref objEmployeeBioDataView, filterExpression, ref ObjError);
                                // Each fingerprint row becomes its own command; CommandId ends as
                                // the id of the last one queued on the main device, since every
                                // helper call overwrites it.
                                foreach (DataRowView dv in objEmployeeBioDataView)
                                {
                                    ObjError = new ErrorObj();
                                    string BioId = "", Bio = "";
                                    BioId = Conversions.ToString(dv["BioId"]);
                                    Bio = Conversions.ToString(dv["Bio"]);
                                    string Version = Conversions.ToString(dv["BioVersion"]);
                                    ExecuteDeviceCommands_AddUserFingerPrint(Strings.Trim(EmployeeCode), BioId, Bio, SlaveDeviceTypeId, Version, SerialNumber, Conversions.ToString(DeviceId), MasterDeviceTypeId, ref CommandId, ref commandIds, ref ObjError);
                                }

                            }
                            catch (Exception ex)
                            {

                            }
                        }
                    }

                    // The result reflects the ErrorObj from the last helper call, because ObjError
                    // is replaced before each call; an earlier fingerprint failure does not show
                    // here.
                    if (ObjError.Message == "")
                    {
                        return "success";
                    }
                    else
                    {
                        return "failure";
                    }
                }
                else
                {
                    return "Device Not Exists";
                }

            }
            else
            {
                return "Unathorised User";
            }
        }
        else
        {
            return ObjError.Message;
        }
    }


    /// <summary>
    /// Pushes a JSON array of employee codes to one device. Codes found in the database are sent
    /// with their stored device code, name, password, card, group, expiry, photo and templates;
    /// unknown codes are sent as bare users named after the code. All queued ids collect in
    /// CommandIds as "id,id,...," and "success" is returned once the device exists, whatever each
    /// employee's result.
    /// </summary>
    [WebMethod]
    public string AddMultipleEmployees(string APIKey, string EmployeesDataInJsonFormat, string SerialNumber, string UserName, string UserPassword, ref string CommandIds)
    {
        CommandIds = "";
        UserPassword = EncryptPassword.getEncryptedPassword(UserPassword);
        bool isAuthUser = false;
        ErrorObj ObjError = new ErrorObj();
        int userId = 0;
        int CommandId = 0;
        eTimeTrackLiteLibrary.Manage.WebAPIServiceManagement.CheckAuthorisedUser(ref isAuthUser, UserName, UserPassword, ref ObjError, ref userId);
        if (ObjError.Message == "")
        {
            if (isAuthUser)
            {
                ObjError = new ErrorObj();
                bool isFaceDevice = false;
                int DeviceId = 0;
                string MasterId = "", SlaveDeviceTypeId = "0", MasterDeviceTypeId = "0", CompanySName = "";
                DeviceManagement.GetDeviceIdBySerialNumber(SerialNumber, ref DeviceId, ref MasterDeviceTypeId, ref SlaveDeviceTypeId, ref ObjError, ref MasterId);

                if (DeviceId != 0)
                {

                    List<EmployeesData> postedEmployeesData = new List<EmployeesData>();
                    // Only EmployeeCode is read from each posted item; everything else sent to the
                    // device comes from the database record.
                    postedEmployeesData = JsonConvert.DeserializeObject<List<EmployeesData>>(EmployeesDataInJsonFormat);

                    if (postedEmployeesData.Count > 0)
                    {

                        for (int i = 0; i <= postedEmployeesData.Count - 1; i++)
                        {
                            string EmployeeCode = postedEmployeesData[i].EmployeeCode.Trim();
                            string EmployeeName = "", DeviceExpiryStartDate = "", DeviceExpiryEndDate = "", Password = "", GroupId = "", CardNo = "", DeviceExpiryRule = "", strImageString = "", Privilege = "0";

                            Employee objEmployee = new Employee();
                            ObjError = new ErrorObj();
                            objEmployee.EmployeeCode = EmployeeCode;
                            // GetEmployeeDetailsByCode fills objEmployee by code; an EmployeeId
                            // above 0 counts as found, and anything else takes the bare-user
                            // branch.
                            EmployeeManagement.GetEmployeeDetailsByCode(ref objEmployee, ref ObjError);
                            if (objEmployee.EmployeeId > 0)
                            {
                                ObjError = new ErrorObj();
                                DataView objEmployeeBioDataView = new DataView();
                                string filterExpression = "";
                                filterExpression = " EmployeeId in (" + Conversions.ToString(objEmployee.EmployeeId) + ")";
                                // All bio rows of the employee are loaded once into this view,
                                // which is filtered again below for the MAI face row or for
                                // fingerprint, palm and face rows in turn.
                                EmployeeManagement.GetEmployeeBioWithFilterExperession(ref objEmployeeBioDataView, filterExpression, ref ObjError);
                                DataTable dtEmpBio = new DataTable();
                                dtEmpBio = objEmployeeBioDataView.ToTable();
                                // From here EmployeeCode holds the stored device code, so
                                // tab-format commands address the user by DeviceCode rather than
                                // by the posted code.
                                EmployeeCode = objEmployee.DeviceCode;
                                EmployeeName = objEmployee.EmployeeName;
                                Password = objEmployee.EmployeeDevicePassword;
                                GroupId = objEmployee.EmployeeDeviceGroup;
                                CardNo = objEmployee.EmployeeRFIDNumber;
                                int EmployeeId = objEmployee.EmployeeId;
                                // The expiry rule is kept as text because
                                // ExecuteDeviceCommands_AddUser compares it with "0" to decide
                                // whether dates are written.
                                DeviceExpiryRule = Conversions.ToString(objEmployee.DeviceExpiryRule);
                                DeviceExpiryStartDate = objEmployee.DeviceExpirySartDate;
                                DeviceExpiryEndDate = objEmployee.DeviceExpiryEndDate;

                                // For the user with image

                                if (objEmployee.EmployeeEnrolledDevicePic != null)
                                {
                                    // The photo bytes are base64-encoded so they fit in a text
                                    // command; with no stored photo strImageString stays empty and
                                    // no picture command is queued.
                                    strImageString = Convert.ToBase64String(objEmployee.EmployeeEnrolledDevicePic);
                                }


                                Privilege = objEmployee.Privilege;

                                // For MAI Devices
                                if (SlaveDeviceTypeId.Contains("MUAI"))
                                {
                                    DataTable objMAIFACEdatatable = new DataTable();

                                    // Filtering AiFace Template
                                    try
                                    {
                                        if (objEmployeeBioDataView.Count > 0)
                                        {
                                            DataTable objEmployeeBioDataTable = new DataTable();
                                            objEmployeeBioDataTable = objEmployeeBioDataView.ToTable();
                                            // DataTable.Select returns the matching rows and
                                            // CopyToDataTable throws when there are none; the
                                            // catch then leaves objMAIFACEdatatable as the empty
                                            // table and the MAI command goes out without a face
                                            // template.
                                            objMAIFACEdatatable = objEmployeeBioDataTable.Select("EmployeeId=" + EmployeeId + " and BioType='Face' and BioId=121 ").CopyToDataTable();

                                        }
                                    }
                                    catch (Exception ex)
                                    {

                                    }
                                    ObjError = new ErrorObj();
                                    // The MAI path sends no picture, fingerprint, palm or face
                                    // commands of its own; only the first matching face row rides
                                    // inside the add command, addressed by the record's
                                    // EmployeeCode and EmployeeName.
                                    ExecuteDeviceCommands_AddUserToMAIDevice(Strings.Trim(objEmployee.EmployeeCode),
                                        Strings.Trim(objEmployee.EmployeeName),
                                        objEmployee.EmployeeRFIDNumber,
                                        SerialNumber,
                                        Conversions.ToString(DeviceId),
                                        MasterDeviceTypeId, ref CommandId, ref CommandIds, objMAIFACEdatatable);
                                }
                                else
                                {
                                    ObjError = new ErrorObj();
                                    // Every text argument is trimmed, and the record's
                                    // DeviceExpiryRule decides the expiry fields: any rule other
                                    // than "0" adds Expires, StartDatetime and EndDatetime.
                                    ExecuteDeviceCommands_AddUser(
                                        Strings.Trim(EmployeeCode),
                                        Strings.Trim(EmployeeName),
                                        Strings.Trim(Privilege),
                                        Strings.Trim(Password),
                                        Strings.Trim(CardNo),
                                        Strings.Trim(GroupId),
                                        DeviceExpiryRule,
                                        DeviceExpiryStartDate,
                                        DeviceExpiryEndDate,
                                        SerialNumber,
                                        Conversions.ToString(DeviceId),
                                        MasterDeviceTypeId, ref CommandId, ref CommandIds, ref ObjError);



                                    // For the user with image
                                    if (strImageString != "")
                                    {
                                        ObjError = new ErrorObj();
                                        ExecuteDeviceCommands_AddUserPic(
                                            Strings.Trim(EmployeeCode),
                                            strImageString,
                                            SerialNumber,
                                            Conversions.ToString(DeviceId),
                                            MasterDeviceTypeId, ref CommandId, ref CommandIds, ref ObjError);
                                    }

                                    // A DataView made with the parameterless constructor has no
                                    // Table until the bio lookup assigns one, so this check skips
                                    // all template commands when no bio view was produced.
                                    if (objEmployeeBioDataView.Table != null)
                                    {
                                        // For Fingerprint
                                        objEmployeeBioDataView.RowFilter = " EmployeeId=" + EmployeeId + " and BioType='Fingerprint' ";
                                        // Setting RowFilter replaces the previous filter rather
                                        // than adding to it, so each pass sees one BioType only;
                                        // fingerprints, palms and faces are queued in that order.
                                        foreach (DataRowView dv in objEmployeeBioDataView)
                                        {
                                            ObjError = new ErrorObj();
                                            string BioId = "", Bio = "", Version = "";
                                            BioId = Conversions.ToString(dv["BioId"]);
                                            Bio = Conversions.ToString(dv["Bio"]);
                                            Version = Conversions.ToString(dv["BioVersion"]);
                                            ExecuteDeviceCommands_AddUserFingerPrint(
                                                Strings.Trim(EmployeeCode),
                                                BioId,
                                                Bio,
                                                SlaveDeviceTypeId,
                                                Version,
                                                SerialNumber,
                                                Conversions.ToString(DeviceId),
                                                MasterDeviceTypeId, ref CommandId, ref CommandIds, ref ObjError);
                                        }
                                        // For Palm
                                        objEmployeeBioDataView.RowFilter = " EmployeeId=" + EmployeeId + " and BioType='Palm' ";
                                        // Palm rows go through the BIODATA helper, which places
                                        // the palm's BioId in the Index field.
                                        foreach (DataRowView dv in objEmployeeBioDataView)
                                        {
                                            ObjError = new ErrorObj();
                                            string BioId = "", Bio = "", Version = "";
                                            BioId = Conversions.ToString(dv["BioId"]);
                                            Bio = Conversions.ToString(dv["Bio"]);
                                            Version = Conversions.ToString(dv["BioVersion"]);
                                            ExecuteDeviceCommands_AddUserPalm(
                                                Strings.Trim(EmployeeCode),
                                                BioId,
                                                Bio,
                                                Version,
                                                SerialNumber,
                                                Conversions.ToString(DeviceId),
                                                MasterDeviceTypeId, ref CommandId, ref CommandIds, ref ObjError);
                                        }
                                        // For Face


                                        bool foundAIBioDataRows = false;
                                        // foundAIBioDataRows stays false for every face row here,
                                        // so ExecuteDeviceCommands_AddUserFace never skips a
                                        // FaceTMP device because of it.
                                        foundAIBioDataRows = false;
                                        objEmployeeBioDataView.RowFilter = " EmployeeId=" + EmployeeId + " and BioType='Face' ";
                                        // Sorting by BioId makes the face commands go out in BioId
                                        // order.
                                        objEmployeeBioDataView.Sort = "BioId";
                                        foreach (DataRowView dv in objEmployeeBioDataView)
                                        {
                                            string decryptedBio = "";
                                            // Merging old web BIO with OEM native BIO
                                            if (dv["BioId"].ToString() != "122")
                                            {
                                                string faceBio1 = "", faceBio2 = "", totalFaceBio = "";
                                                try
                                                {
                                                    faceBio1 = Conversions.ToString(dv["FaceBio1"]);
                                                    faceBio2 = Conversions.ToString(dv["FaceBio2"]);
                                                    totalFaceBio = faceBio1 + faceBio2;
                                                }
                                                catch (Exception ex)
                                                {

                                                }

                                                // When DBTypeCode is "123" the template is split
                                                // across FaceBio1 and FaceBio2 and is rebuilt by
                                                // joining them before decryption; otherwise the
                                                // whole value comes from the Bio column. If reading
                                                // either column throws, totalFaceBio stays empty.
                                                if (DatabaseConnection.DBTypeCode == "123")
                                                {
                                                    decryptedBio = Encryption64.Decrypt(totalFaceBio, "YOUR_ENCRYPTION_KEY");
                                                }
                                                else
                                                {
                                                    decryptedBio = Encryption64.Decrypt(Conversions.ToString(dv["Bio"]), "YOUR_ENCRYPTION_KEY");
                                                }
                                            }
                                            else
                                            {
                                                decryptedBio = Conversions.ToString(dv["Bio"]);
                                            }
                                            ObjError = new ErrorObj();
                                            string BioId = "", Bio = "", Version = "";
                                            BioId = Conversions.ToString(dv["BioId"]);
                                            Version = Conversions.ToString(dv["BioVersion"]);
                                            Bio = decryptedBio;
                                            // The face helper places this text in the TMP field,
                                            // or in Content when BioId is "121", depending on the
                                            // path it takes.
                                            ExecuteDeviceCommands_AddUserFace(
                                                Strings.Trim(EmployeeCode),
                                                BioId,
                                                Bio,
                                                foundAIBioDataRows,
                                                SlaveDeviceTypeId,
                                                Version,
                                                SerialNumber,
                                                Conversions.ToString(DeviceId),
                                                MasterDeviceTypeId, ref CommandId, ref CommandIds, ref ObjError);
                                        }
                                    }


                                }

                            }
                            else
                            {
                                // Unknown codes get Privilege "0", the code as both pin and name,
                                // no card or password, group "1" and expiry rule "0", so no expiry
                                // dates are written.
                                Privilege = Conversions.ToString(0);
                                DeviceExpiryStartDate = "2000-01-01";
                                DeviceExpiryEndDate = "2025-01-01";
                                if (SlaveDeviceTypeId.Contains("MUAI"))
                                {
                                    DataTable objMAIFACEdatatable = new DataTable();
                                    ObjError = new ErrorObj();
                                    ExecuteDeviceCommands_AddUserToMAIDevice(Strings.Trim(EmployeeCode), Strings.Trim(EmployeeCode), "",
                                        SerialNumber, Conversions.ToString(DeviceId), MasterDeviceTypeId, ref CommandId, ref CommandIds, objMAIFACEdatatable);
                                }
                                else
                                {
                                    ObjError = new ErrorObj();
                                    ExecuteDeviceCommands_AddUser(Strings.Trim(EmployeeCode), Strings.Trim(EmployeeCode), "0", "", "", "1",
                                        Privilege, DeviceExpiryStartDate, DeviceExpiryEndDate, SerialNumber, Conversions.ToString(DeviceId), MasterDeviceTypeId, ref CommandId, ref CommandIds, ref ObjError);

                                }
                            }

                        }
                    }

                }
                else
                {
                    return "Device Not Exists";
                }

            }
            else
            {
                return "Unathorised User";
            }

        }
        else
        {
            return ObjError.Message;
        }

        return "success";
    }

    /// <summary>
    /// Queues a delete command for each code in the JSON array, on the device and its slaves,
    /// collecting every id in CommandIds. Codes are used after trimming without a database lookup,
    /// and per-code errors do not change the "success" result.
    /// </summary>
    [WebMethod]
    public string DeleteMultipleEmployees(string APIKey, string EmployeesDataInJsonFormat, string SerialNumber, string UserName, string UserPassword, ref string CommandIds)
    {
        CommandIds = "";
        UserPassword = EncryptPassword.getEncryptedPassword(UserPassword);
        bool isAuthUser = false;
        ErrorObj ObjError = new ErrorObj();
        int userId = 0;
        eTimeTrackLiteLibrary.Manage.WebAPIServiceManagement.CheckAuthorisedUser(ref isAuthUser, UserName, UserPassword, ref ObjError, ref userId);
        if (ObjError.Message == "")
        {
            if (isAuthUser)
            {
                ObjError = new ErrorObj();
                bool isFaceDevice = false;
                int DeviceId = 0;
                string MasterId = "", SlaveDeviceTypeId = "0", MasterDeviceTypeId = "0", CompanySName = "";
                DeviceManagement.GetDeviceIdBySerialNumber(SerialNumber, ref DeviceId, ref MasterDeviceTypeId, ref SlaveDeviceTypeId, ref ObjError, ref MasterId);
                if (DeviceId != 0)
                {
                    ObjError = new ErrorObj();
                    List<EmployeesData> postedEmployeesData = new List<EmployeesData>();
                    postedEmployeesData = JsonConvert.DeserializeObject<List<EmployeesData>>(EmployeesDataInJsonFormat);

                    if (postedEmployeesData.Count > 0)
                    {

                        for (int i = 0; i <= postedEmployeesData.Count - 1; i++)
                        {
                            string EmployeeCode = postedEmployeesData[i].EmployeeCode.Trim();

                            ObjError = new ErrorObj();
                            // A fresh CommandId per code keeps one deletion's id from being
                            // carried into the next; only CommandIds carries the results out.
                            int CommandId = 0;
                            ExecuteDeviceCommands_DeleteUser(EmployeeCode, SerialNumber, Convert.ToString(DeviceId), MasterDeviceTypeId, SlaveDeviceTypeId, ref CommandId, ref CommandIds, ref ObjError);
                        }
                    }


                }
                else
                {
                    return "Device Not Exists";
                }

            }
            else
            {
                return "Unathorised User";
            }
        }
        else
        {
            return ObjError.Message;
        }
        return "success";
    }



    /// <summary>
    /// Asks the device to start on-device fingerprint enrolment for one user and finger, returning
    /// the queued id through CommandId; isOverWrite maps to OVERWRITE=1 or 0. Only the named device
    /// gets the command, and no slave lookup is made.
    /// </summary>
    [WebMethod]
    public string EnrollUserFP(string APIKey, string EmployeeCode, int FingerIndexNumber, bool isOverWrite, string SerialNumber, string UserName, string UserPassword, ref int CommandId)
    {
        CommandId = 0;
        UserPassword = EncryptPassword.getEncryptedPassword(UserPassword);
        bool isAuthUser = false;
        ErrorObj ObjError = new ErrorObj();
        int userId = 0;
        eTimeTrackLiteLibrary.Manage.WebAPIServiceManagement.CheckAuthorisedUser(ref isAuthUser, UserName, UserPassword, ref ObjError, ref userId);
        if (ObjError.Message == "")
        {
            if (isAuthUser)
            {
                ObjError = new ErrorObj();
                bool isFaceDevice = false;
                int DeviceId = 0;
                string MasterId = "", SlaveDeviceTypeId = "0", MasterDeviceTypeId = "0", CompanySName = "";
                DeviceManagement.GetDeviceIdBySerialNumber(SerialNumber, ref DeviceId, ref MasterDeviceTypeId, ref SlaveDeviceTypeId, ref ObjError, ref MasterId);
                if (DeviceId != 0)
                {
                    if (SlaveDeviceTypeId.Contains("MUAI"))
                    {

                    }
                    else
                    {
                        try
                        {
                            int OverWrite = 0;
                            if (isOverWrite)
                            {
                                OverWrite = 1;
                            }
                            ObjError = new ErrorObj();
                            DeviceCommand objDeviceCommand = new DeviceCommand();
                            var currentDateTime = DateAndTime.Now;
                            string CommandSentTime = currentDateTime.ToString("yyyy-MM-dd HH:mm");
                            string CommandExecutedTime = "1900-01-01";
                            objDeviceCommand.Title = "Enroll User";
                            // Example: pin 1001, finger 6 and overwrite true give
                            // "C:UniqueId:ENROLL_FP PIN=1001\tFID=6\tRETRY=2\tOVERWRITE=1\n". The
                            // pin passes through DeviceField so a tab or newline in it cannot
                            // start a new field or end the command early.
                            objDeviceCommand.DeviceCommand = "C:UniqueId:ENROLL_FP PIN=" + DeviceField(EmployeeCode) + "\tFID=" + FingerIndexNumber + "\tRETRY=2\tOVERWRITE=" + OverWrite + "\n";
                            objDeviceCommand.Type = "Enroll User";
                            // Title is assigned twice; this second value, the type followed by the
                            // code, is the one stored.
                            objDeviceCommand.Title = Conversions.ToString(objDeviceCommand.Type) + " " + EmployeeCode;
                            DeviceManagement.AddDeviceCommand(SerialNumber, objDeviceCommand, CommandSentTime, CommandExecutedTime, ref ObjError, ref CommandId, "");
                        }
                        catch (Exception ex)
                        {
                            // Any exception while building or queuing the command is reported as
                            // the plain string "Error", and CommandId keeps whatever value it had
                            // reached.
                            return "Error";
                        }
                    }

                    if (ObjError.Message == "")
                    {
                        return "success";
                    }
                    else
                    {
                        return "failure";
                    }
                }
                else
                {
                    return "Device Not Exists";
                }


            }
            else
            {
                return "Unathorised User";
            }
        }
        else
        {
            return ObjError.Message;
        }
    }

    /// <summary>
    /// Queues the same ENROLL_FP command as EnrollUserFP but with FID fixed at 111 and one retry,
    /// stored under type "Enroll User Face"; like that method it targets only the named device.
    /// </summary>
    [WebMethod]
    public string EnrollUserFace(string APIKey, string EmployeeCode, Boolean isOverWrite, string SerialNumber, string UserName, string UserPassword, ref int CommandId)
    {
        CommandId = 0;
        UserPassword = EncryptPassword.getEncryptedPassword(UserPassword);
        bool isAuthUser = false;
        ErrorObj ObjError = new ErrorObj();
        int userId = 0;
        eTimeTrackLiteLibrary.Manage.WebAPIServiceManagement.CheckAuthorisedUser(ref isAuthUser, UserName, UserPassword, ref ObjError, ref userId);
        if (ObjError.Message == "")
        {
            if (isAuthUser)
            {
                ObjError = new ErrorObj();
                bool isFaceDevice = false;
                int DeviceId = 0;
                string MasterId = "", SlaveDeviceTypeId = "0", MasterDeviceTypeId = "0", CompanySName = "";
                DeviceManagement.GetDeviceIdBySerialNumber(SerialNumber, ref DeviceId, ref MasterDeviceTypeId, ref SlaveDeviceTypeId, ref ObjError, ref MasterId);
                if (DeviceId != 0)
                {
                    if (SlaveDeviceTypeId.Contains("MUAI"))
                    {

                    }

                    else
                    {
                        try
                        {
                            int OverWrite = 0;
                            if (isOverWrite)
                            {
                                OverWrite = 1;
                            }
                            ObjError = new ErrorObj();
                            DeviceCommand objDeviceCommand = new DeviceCommand();
                            var currentDateTime = DateAndTime.Now;
                            string CommandSentTime = currentDateTime.ToString("yyyy-MM-dd HH:mm");
                            string CommandExecutedTime = "1900-01-01";
                            objDeviceCommand.Title = "Enroll User";
                            objDeviceCommand.DeviceCommand = "C:UniqueId:ENROLL_FP PIN=" + DeviceField(EmployeeCode) + "\tFID=111\tRETRY=1\tOVERWRITE=" + OverWrite + "\n";
                            objDeviceCommand.Type = "Enroll User Face";
                            objDeviceCommand.Title = Conversions.ToString(objDeviceCommand.Type) + " " + EmployeeCode;
                            DeviceManagement.AddDeviceCommand(SerialNumber, objDeviceCommand, CommandSentTime, CommandExecutedTime, ref ObjError, ref CommandId, "");
                        }
                        catch (Exception ex)
                        {
                            return "Error";
                        }
                    }

                    if (ObjError.Message == "")
                    {
                        return "success";
                    }
                    else
                    {
                        return "failure";
                    }
                }
                else
                {
                    return "Device Not Exists";
                }


            }
            else
            {
                return "Unathorised User";
            }
        }
        else
        {
            return ObjError.Message;
        }
    }


    /// <summary>
    /// Strips tab, carriage return and line feed from a value bound for a device command, because
    /// those commands separate fields with tabs and end with a newline; "Jo\tHn\n" becomes "JoHn".
    /// A null value is returned as null, and string concatenation then treats it as empty.
    /// </summary>
    private static string DeviceField(string value)
    {
        if (value == null)
        {
            return value;
        }
        return value.Replace("\t", "").Replace("\r", "").Replace("\n", "");
    }

    /// <summary>
    /// Builds a DATA USER command for one user and queues it on the given device and, when MasterId
    /// is "1", on every slave GetSlaveDeviceListByMaster returns. FirstCommandId gets the main
    /// device's id and CommandIds gains one "id," entry per positive id. Nothing is queued when
    /// SerialNumber is empty.
    /// </summary>
    public void ExecuteDeviceCommands_AddUser(string UserPin, string UserName, string Privilege, string Password, string Card, string UserGroup, string DeviceExpiryRule, string DeviceExpiryStartDate, string DeviceExpiryEndDate, string SerialNumber, string DeviceId, string MasterId, ref int FirstCommandId, ref string CommandIds, ref ErrorObj objError)
    {
        string CardHex;
        DeviceCommand objDeviceCommand = new DeviceCommand();
        CardHex = "";
        // An empty card leaves CardHex empty so the command carries an empty Card field; a card
        // value containing a letter or digit is sent unchanged.
        if (Card != "")
        {
            if (Regex.IsMatch(Card, "[a-zA-Z0-9]"))
            {
                CardHex = Card;
            }
            else
            {
                CommonFunctions.ConvertToHex(Conversions.ToInteger(Card), ref CardHex);
            }
        }
        // Example: pin 1001, name Test, privilege 0, no password or card and group 1 give
        // "C:UniqueId:DATA USER PIN=1001\tName=Test\tPri=0\tPasswd=\tCard=\tGrp=1" before the
        // expiry fields and newline are added.
        objDeviceCommand.DeviceCommand = "C:UniqueId:DATA USER PIN=" + DeviceField(UserPin) + "\tName=" + DeviceField(UserName) + "\tPri=" + DeviceField(Privilege) + "\tPasswd=" + DeviceField(Password) + "\tCard=" + DeviceField(CardHex) + "\tGrp=" + DeviceField(UserGroup);
        try
        {
            // Any rule other than "0" appends the rule and both dates as yyyy-MM-dd. The whole
            // right-hand side is evaluated before the assignment, so a date that fails to convert
            // throws before anything is appended and the catch leaves the command with no Expires
            // field at all.
            if (DeviceExpiryRule != "0")
            {
                objDeviceCommand.DeviceCommand = objDeviceCommand.DeviceCommand + "\tExpires=" + DeviceField(DeviceExpiryRule) + "\tStartDatetime=" + Conversions.ToDate(DeviceExpiryStartDate).ToString("yyyy-MM-dd") + "\tEndDatetime=" + Conversions.ToDate(DeviceExpiryEndDate).ToString("yyyy-MM-dd");
            }
            else
            {
                objDeviceCommand.DeviceCommand = objDeviceCommand.DeviceCommand + "\tExpires=" + DeviceField(DeviceExpiryRule);
            }
        }
        catch (Exception ex)
        {

        }
        // The newline closes the command; DeviceField has already removed newlines from the user
        // values, so this is the only line break in the text.
        objDeviceCommand.DeviceCommand = objDeviceCommand.DeviceCommand + "\n";
        objDeviceCommand.Type = "Add User";
        string CommandExecutedTime = "1900-01-01";
        var currentDateTime = DateAndTime.Now;
        string CommandSentTime = currentDateTime.ToString("yyyy-MM-dd HH:mm");
        int DeviceCommandId = 0;
        string baseDevice;
        if (SerialNumber != "")
        {
            objDeviceCommand.Title = objDeviceCommand.Type + " " + UserPin;
            eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(SerialNumber, objDeviceCommand, CommandSentTime, CommandExecutedTime, ref objError, ref DeviceCommandId, "");
            // Only positive ids are listed, so two successful queues turn "" into "41,42,";
            // FirstCommandId is assigned even when the id is 0.
            if (DeviceCommandId > 0)
            {
                CommandIds = CommandIds + Conversions.ToString(DeviceCommandId) + ",";
            }

            FirstCommandId = DeviceCommandId;

            // The same objDeviceCommand, title included, goes to each slave. objError is reset
            // first, so after the loop it holds the last slave call's result rather than the main
            // device's.
            if (MasterId == "1")
            {
                DataView objDataView = new DataView();
                objError = new ErrorObj();
                baseDevice = "";
                eTimeTrackLiteLibrary.Manage.DeviceManagement.GetSlaveDeviceListByMaster(ref objDataView, DeviceId, ref objError);
                foreach (DataRowView dv in objDataView)
                {
                    string SerialNo = Conversions.ToString(dv["SerialNumber"]);
                    // DeviceCommandId is cleared before each slave so a failed add does not list
                    // the previous id again.
                    DeviceCommandId = 0;
                    eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(SerialNo, objDeviceCommand, CommandSentTime, CommandExecutedTime, ref objError, ref DeviceCommandId, "");
                    if (DeviceCommandId > 0)
                    {
                        CommandIds = CommandIds + Conversions.ToString(DeviceCommandId) + ",";
                    }

                }
            }
        }
    }




    /// <summary>
    /// Builds a delete command in one of two formats and queues it like the add helper, on the
    /// device and then on its slaves when MasterId is "1". A FaceDeviceType containing "MUAI" gives
    /// the encoded pin and a semicolon with type "DELUSER"; any other type gives a tab-format
    /// DEL_USER line.
    /// </summary>
    public void ExecuteDeviceCommands_DeleteUser(string UserPin, string SerialNumber, string DeviceId, string MasterId, string FaceDeviceType, ref int FirstCommandId, ref string CommandIds, ref ErrorObj objError)
    {
        DeviceCommand objDeviceCommand = new DeviceCommand();
        string CommandExecutedTime = "1900-01-01";
        var currentDateTime = DateAndTime.Now;
        string CommandSentTime = currentDateTime.ToString("yyyy-MM-dd HH:mm");
        int DeviceCommandId = 0;
        if (FaceDeviceType.Contains("MUAI"))
        {
            // The MAI format uses semicolon-terminated fields with the pin run through
            // CommonFunctions.Base64Encode, the same layout the first field of
            // ExecuteDeviceCommands_AddUserToMAIDevice uses.
            objDeviceCommand.DeviceCommand = eTimeTrackLiteLibrary.Utilities.CommonFunctions.Base64Encode(UserPin) + ";";
            objDeviceCommand.Type = "DELUSER";
            objDeviceCommand.Title = "Delete User";
            objDeviceCommand.Title = objDeviceCommand.Title + " " + UserPin;
        }
        else
        {
            // Example: pin 1001 gives "C:UniqueId:DATA DEL_USER PIN=1001\n".
            objDeviceCommand.DeviceCommand = "C:UniqueId:DATA DEL_USER PIN=" + DeviceField(UserPin) + "\n";
            objDeviceCommand.Type = "Delete User";
            objDeviceCommand.Title = Conversions.ToString(objDeviceCommand.Type) + " " + UserPin;
        }


        if (SerialNumber != "")
        {
            eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(SerialNumber, objDeviceCommand, CommandSentTime, CommandExecutedTime, ref objError, ref DeviceCommandId, "");
            if (DeviceCommandId > 0)
            {
                CommandIds = CommandIds + Conversions.ToString(DeviceCommandId) + ",";
            }

            FirstCommandId = DeviceCommandId;

            // Slaves get the same command text as the main device, so the format follows the main
            // device's type, not each slave's.
            if (MasterId == "1")
            {
                DataView objDataView = new DataView();
                objError = new ErrorObj();
                string baseDevice = "";
                eTimeTrackLiteLibrary.Manage.DeviceManagement.GetSlaveDeviceListByMaster(ref objDataView, DeviceId, ref objError);
                foreach (DataRowView dv in objDataView)
                {
                    string SerialNo = Conversions.ToString(dv["SerialNumber"]);
                    DeviceCommandId = 0;
                    eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(SerialNo, objDeviceCommand, CommandSentTime, CommandExecutedTime, ref objError, ref DeviceCommandId, "");
                    if (DeviceCommandId > 0)
                    {
                        CommandIds = CommandIds + Conversions.ToString(DeviceCommandId) + ",";
                    }

                }
            }
        }
    }

    /// <summary>
    /// Queues a DATA UPDATE USERINFO command that rewrites the user's name and group: Grp=100 when
    /// isBlock is true, Grp=1 when false. CommandId receives the main device's id straight from
    /// AddDeviceCommand; slave ids land in a loop local and are not returned.
    /// </summary>
    public void ExecuteDeviceCommands_BlockUnBlockUser(string UserPin, string UserName, string SerialNumber, Boolean isBlock, string DeviceId, string MasterId, ref int CommandId, ref ErrorObj objError)
    {
        DeviceCommand objDeviceCommand = new DeviceCommand();
        if (isBlock)
        {
            objDeviceCommand.Type = "Block User";
            objDeviceCommand.DeviceCommand = "C:UniqueId:DATA UPDATE USERINFO PIN=" + DeviceField(UserPin) + "\tName=" + DeviceField(UserName) + "\tGrp=100\n";
        }
        else
        {
            objDeviceCommand.Type = "Un Block User";
            objDeviceCommand.DeviceCommand = "C:UniqueId:DATA UPDATE USERINFO PIN=" + DeviceField(UserPin) + "\tName=" + DeviceField(UserName) + "\tGrp=1\n";
        }
        string CommandExecutedTime = "1900-01-01";
        var currentDateTime = DateAndTime.Now;
        string CommandSentTime = currentDateTime.ToString("yyyy-MM-dd HH:mm");
        if (SerialNumber != "")
        {
            objDeviceCommand.Title = objDeviceCommand.Type + " " + UserPin;
            eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(SerialNumber, objDeviceCommand, CommandSentTime, CommandExecutedTime, ref objError, ref CommandId, "");
            if (MasterId == "1")
            {
                DataView objDataView = new DataView();
                objError = new ErrorObj();
                string baseDevice = "";
                eTimeTrackLiteLibrary.Manage.DeviceManagement.GetSlaveDeviceListByMaster(ref objDataView, DeviceId, ref objError);
                foreach (DataRowView dv in objDataView)
                {
                    string SerialNo = Conversions.ToString(dv["SerialNumber"]);
                    int SlaveCommandId = 0;
                    eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(SerialNo, objDeviceCommand, CommandSentTime, CommandExecutedTime, ref objError, ref SlaveCommandId, "");
                }
            }
        }
    }







    /// <summary>
    /// Queues one fingerprint template in either of two formats. A device whose type is exactly
    /// "Android" gets a BIODATA line with Type=1 and the version as MajorVer; any other gets a DATA
    /// FP line with the template length as Size. Each slave picks its format from its own
    /// FaceDeviceType column.
    /// </summary>
    public void ExecuteDeviceCommands_AddUserFingerPrint(string UserPin, string FID, string FingerPrint, string FaceDeviceType, string Version, string SerialNumber, string DeviceId, string MasterId, ref int FirstCommandId, ref string CommandIds, ref ErrorObj objError)
    {
        objError = new ErrorObj();
        DeviceCommand objDeviceCommand = new DeviceCommand();
        // Size counts the characters of the template text as given; a 1024-character template
        // gives Size=1024.
        int Size = FingerPrint.Length;
        // Version.Replace removes every ".0" in the version text, so "10.0" becomes MajorVer=10
        // and "12.0" becomes MajorVer=12.
        string BioDeviceCommand = "C:UniqueId:DATA UPDATE BIODATA Pin=" + DeviceField(UserPin) + "\tNo=" + FID + "\tIndex=0\tValid=1\tDuress=0\tType=1\tMajorVer=" + Version.Replace(".0", "") + "\tMinorVer=0\tFormat=0\tTmp=" + FingerPrint + "\n";
        string FPDeviceCommand = "C:UniqueId:DATA FP PIN=" + DeviceField(UserPin) + "\tFID=" + FID + "\tValid=1\tSize=" + Size + "\tTMP=" + FingerPrint + "\n";
        objDeviceCommand.DeviceCommand = FPDeviceCommand;
        objDeviceCommand.Type = "Add User Fingerprint";
        string CommandExecutedTime = "1900-01-01";
        var currentDateTime = DateAndTime.Now;
        string CommandSentTime = currentDateTime.ToString("yyyy-MM-dd HH:mm");
        int DeviceCommandId = 0;
        if (SerialNumber != "")
        {
            objDeviceCommand.Title = "Add User " + UserPin + " Fingerprint " + FID;
            // The comparison is exact and case-sensitive, so only the type "Android" itself
            // switches to the BIODATA format.
            if (FaceDeviceType == "Android")
            {
                objDeviceCommand.DeviceCommand = BioDeviceCommand;
            }
            eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(SerialNumber, objDeviceCommand, CommandSentTime, CommandExecutedTime, ref objError, ref DeviceCommandId, "");
            if (DeviceCommandId > 0)
            {
                CommandIds = CommandIds + Conversions.ToString(DeviceCommandId) + ",";
            }

            FirstCommandId = DeviceCommandId;

            if (MasterId == "1")
            {
                DataView objDataView = new DataView();
                objError = new ErrorObj();
                string baseDevice = "";
                eTimeTrackLiteLibrary.Manage.DeviceManagement.GetSlaveDeviceListByMaster(ref objDataView, DeviceId, ref objError);
                foreach (DataRowView dv in objDataView)
                {
                    // The text is reset to the FP format before each slave so that an Android
                    // slave earlier in the list does not leave the BIODATA text for the next one.
                    objDeviceCommand.DeviceCommand = FPDeviceCommand;
                    string SerialNo = Conversions.ToString(dv["SerialNumber"]);
                    if (Operators.ConditionalCompareObjectEqual(dv["FaceDeviceType"], "Android", false))
                    {
                        objDeviceCommand.DeviceCommand = BioDeviceCommand;
                    }
                    DeviceCommandId = 0;
                    eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(SerialNo, objDeviceCommand, CommandSentTime, CommandExecutedTime, ref objError, ref DeviceCommandId, "");
                    if (DeviceCommandId > 0)
                    {
                        CommandIds = CommandIds + Conversions.ToString(DeviceCommandId) + ",";
                    }
                }
            }
        }
    }

    /// <summary>
    /// Queues a USERPIC update that sends a base64 photo as "&lt;pin&gt;.jpg", with SIZE set to the
    /// length of the base64 text; a 2000-character photo for pin 1001 gives FileName=1001.jpg and
    /// SIZE=2000.
    /// </summary>
    public void ExecuteDeviceCommands_AddUserPic(string UserPin, string BioPhotoContent, string SerialNumber, string DeviceId, string MasterId, ref int FirstCommandId, ref string CommandIds, ref ErrorObj objError)
    {
        objError = new ErrorObj();
        DeviceCommand objDeviceCommand = new DeviceCommand();
        // With DBTypeCode "123" the command stops at "Content=" with no newline and the photo goes
        // in DeviceFaceBio tagged "121"; otherwise the photo and the closing newline are part of
        // the command text.
        if (DatabaseConnection.DBTypeCode == "123")
        {
            objDeviceCommand.DeviceCommand = "C:UniqueId:DATA UPDATE USERPIC PIN=" + DeviceField(UserPin) + "\tFileName=" + DeviceField(UserPin) + ".jpg\tSIZE=" + BioPhotoContent.Length + "\tContent=";
            objDeviceCommand.DeviceFaceBio = BioPhotoContent;
            objDeviceCommand.DeviceFaceBioId = "121";

        }
        else
        {
            objDeviceCommand.DeviceCommand = "C:UniqueId:DATA UPDATE USERPIC PIN=" + DeviceField(UserPin) + "\tFileName=" + DeviceField(UserPin) + ".jpg\tSIZE=" + BioPhotoContent.Length + "\tContent=" + BioPhotoContent + "\n";
        }
        objDeviceCommand.Type = "Add User Pic";
        string CommandExecutedTime = "1900-01-01";
        var currentDateTime = DateAndTime.Now;
        string CommandSentTime = currentDateTime.ToString("yyyy-MM-dd HH:mm");
        int DeviceCommandId = 0;
        if (SerialNumber != "")
        {
            objDeviceCommand.Title = objDeviceCommand.Type + " " + UserPin;
            eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(SerialNumber, objDeviceCommand, CommandSentTime, CommandExecutedTime, ref objError, ref DeviceCommandId, "");
            if (DeviceCommandId > 0)
            {
                CommandIds = CommandIds + Conversions.ToString(DeviceCommandId) + ",";
            }

            FirstCommandId = DeviceCommandId;

            if (MasterId == "1")
            {
                DataView objDataView = new DataView();
                objError = new ErrorObj();
                string baseDevice = "";
                eTimeTrackLiteLibrary.Manage.DeviceManagement.GetSlaveDeviceListByMaster(ref objDataView, DeviceId, ref objError);
                foreach (DataRowView dv in objDataView)
                {
                    string SerialNo = Conversions.ToString(dv["SerialNumber"]);
                    DeviceCommandId = 0;
                    eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(SerialNo, objDeviceCommand, CommandSentTime, CommandExecutedTime, ref objError, ref DeviceCommandId, "");
                    if (DeviceCommandId > 0)
                    {
                        CommandIds = CommandIds + Conversions.ToString(DeviceCommandId) + ",";
                    }
                }
            }
        }
    }

    /// <summary>
    /// Queues a BIODATA line with Type=8 for a palm template. No is fixed at 0 and the palm's id
    /// goes in Index, the reverse of the fingerprint BIODATA layout where No carries the id and
    /// Index is 0. There is no device-type check, so the device and every slave get this same line.
    /// </summary>
    public void ExecuteDeviceCommands_AddUserPalm(string UserPin, string PalmID, string Palm, string Version, string SerialNumber, string DeviceId, string MasterId, ref int FirstCommandId, ref string CommandIds, ref ErrorObj objError)
    {
        objError = new ErrorObj();
        DeviceCommand objDeviceCommand = new DeviceCommand();
        objDeviceCommand.DeviceCommand = "C:UniqueId:DATA UPDATE BIODATA Pin=" + DeviceField(UserPin) + "\tNo=0" + "\tIndex=" + PalmID + "\tValid=1\tDuress=0\tType=8\tMajorVer=" + Version.Replace(".0", "") + "\tMinorVer=0\tFormat=0\tTmp=" + Palm + "\n";
        objDeviceCommand.Type = "Add User Palm";
        string CommandExecutedTime = "1900-01-01";
        var currentDateTime = DateAndTime.Now;
        string CommandSentTime = currentDateTime.ToString("yyyy-MM-dd HH:mm");
        int DeviceCommandId = 0;
        if (SerialNumber != "")
        {
            objDeviceCommand.Title = "Add User " + UserPin + " Palm " + PalmID;
            eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(SerialNumber, objDeviceCommand, CommandSentTime, CommandExecutedTime, ref objError, ref DeviceCommandId, "");
            if (DeviceCommandId > 0)
            {
                CommandIds = CommandIds + Conversions.ToString(DeviceCommandId) + ",";
            }
            FirstCommandId = DeviceCommandId;

            if (MasterId == "1")
            {
                DataView objDataView = new DataView();
                objError = new ErrorObj();
                string baseDevice = "";
                eTimeTrackLiteLibrary.Manage.DeviceManagement.GetSlaveDeviceListByMaster(ref objDataView, DeviceId, ref objError);
                foreach (DataRowView dv in objDataView)
                {
                    string SerialNo = Conversions.ToString(dv["SerialNumber"]);
                    DeviceCommandId = 0;
                    eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(SerialNo, objDeviceCommand, CommandSentTime, CommandExecutedTime, ref objError, ref DeviceCommandId, "");
                    if (DeviceCommandId > 0)
                    {
                        CommandIds = CommandIds + Conversions.ToString(DeviceCommandId) + ",";
                    }
                }
            }
        }
    }

    /// <summary>
    /// Queues a face template, choosing by FID. FID "121" becomes a BIOPHOTO command sent only to
    /// devices typed "Android" or "FaceTMP"; any other FID becomes a FACE command sent only to
    /// devices whose type contains neither word. Slaves are filtered by the same rule on their own
    /// type, and when the main device fits neither rule nothing is queued and FirstCommandId is
    /// left unchanged.
    /// </summary>
    public void ExecuteDeviceCommands_AddUserFace(string UserPin, string FID, string Face, Boolean foundAIBioDataRows, string FaceDeviceType, string Version, string SerialNumber, string DeviceId, string MasterId, ref int FirstCommandId, ref string CommandIds, ref ErrorObj objError)
    {
        objError = new ErrorObj();
        DeviceCommand objDeviceCommand = new DeviceCommand();
        // DeviceFaceBioId starts as "0" and becomes "121" only on the BIOPHOTO path.
        objDeviceCommand.DeviceFaceBioId = "0";
        // This FACE text, with SIZE fixed at 1648, is kept only on the non-121 path; the 121 path
        // replaces it.
        objDeviceCommand.DeviceCommand = "C:UniqueId:DATA UPDATE FACE PIN=" + DeviceField(UserPin) + "\tFID=" + FID + "\tSIZE=1648\tValid=1\tTMP=" + Face + "\n";
        objDeviceCommand.Type = "Add User Face";
        string CommandExecutedTime = "1900-01-01";
        var currentDateTime = DateAndTime.Now;
        string CommandSentTime = currentDateTime.ToString("yyyy-MM-dd HH:mm");
        int DeviceCommandId = 0;
        if (SerialNumber != "")
        {
            if (FID == "121")  // Normal OEM Web or MAIS BIO Retro compatible 
            {
                if (DatabaseConnection.DBTypeCode == "123")
                {
                    // As in the photo helper, DBTypeCode "123" leaves Content empty with no
                    // newline, and the template is carried in DeviceFaceBio, set below.
                    objDeviceCommand.DeviceCommand = "C:UniqueId:DATA UPDATE BIOPHOTO PIN=" + DeviceField(UserPin) + "\tFileName=" + DeviceField(UserPin) + ".jpg\tType=2\tSIZE=309520\tContent=";

                }
                else
                {
                    objDeviceCommand.DeviceCommand = "C:UniqueId:DATA UPDATE BIOPHOTO PIN=" + DeviceField(UserPin) + "\tFileName=" + DeviceField(UserPin) + ".jpg\tType=2\tSIZE=309520\tContent=" + Face + "\n";
                }

                if (FaceDeviceType == "Android" || FaceDeviceType == "FaceTMP")
                {
                    objDeviceCommand.Title = "Add User " + UserPin + " Face " + FID;
                    objDeviceCommand.DeviceFaceBio = Face;
                    objDeviceCommand.DeviceFaceBioId = "121";
                    // A FaceTMP main device is skipped when foundAIBioDataRows is true; the slave
                    // loop still runs and applies the same skip to each FaceTMP slave.
                    if (FaceDeviceType == "FaceTMP" && foundAIBioDataRows)
                    {
                    }
                    else
                    {
                        eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(SerialNumber, objDeviceCommand, CommandSentTime, CommandExecutedTime, ref objError, ref DeviceCommandId, "");
                        if (DeviceCommandId > 0)
                        {
                            CommandIds = CommandIds + Conversions.ToString(DeviceCommandId) + ",";
                        }
                        // FirstCommandId is set only when the main device was actually sent the
                        // command.
                        FirstCommandId = DeviceCommandId;
                    }
                    if (MasterId == "1")
                    {
                        DataView objDataView = new DataView();
                        objError = new ErrorObj();
                        string baseDevice = "";
                        eTimeTrackLiteLibrary.Manage.DeviceManagement.GetSlaveDeviceListByMaster(ref objDataView, DeviceId, ref objError);
                        foreach (DataRowView dv in objDataView)
                        {
                            string SerialNo = Conversions.ToString(dv["SerialNumber"]);
                            // Slaves match only on the exact values "Android" or "FaceTMP",
                            // compared as objects through the VB operators because the column
                            // value is an object.
                            if (Conversions.ToBoolean(Operators.OrObject(Operators.CompareObjectEqual(dv["FaceDeviceType"], "Android", false), Operators.CompareObjectEqual(dv["FaceDeviceType"], "FaceTMP", false))))
                            {
                                if (Conversions.ToBoolean(Operators.AndObject(Operators.CompareObjectEqual(dv["FaceDeviceType"], "FaceTMP", false), foundAIBioDataRows)))
                                {
                                    continue;
                                }
                                DeviceCommandId = 0;
                                eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(SerialNo, objDeviceCommand, CommandSentTime, CommandExecutedTime, ref objError, ref DeviceCommandId, "");
                                if (DeviceCommandId > 0)
                                {
                                    CommandIds = CommandIds + Conversions.ToString(DeviceCommandId) + ",";
                                }
                            }
                        }
                    }
                }
            }
            else if (!FaceDeviceType.Contains("Android") && !FaceDeviceType.Contains("FaceTMP"))
            {    // for 2D, 3D, MAI custom device face RETRO based in certain version
                objDeviceCommand.Title = "Add User " + UserPin + " Face " + FID;
                eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(SerialNumber, objDeviceCommand, CommandSentTime, CommandExecutedTime, ref objError, ref DeviceCommandId, "");
                if (DeviceCommandId > 0)
                {
                    CommandIds = CommandIds + Conversions.ToString(DeviceCommandId) + ",";
                }

                FirstCommandId = DeviceCommandId;

                if (MasterId == "1")
                {
                    DataView objDataView = new DataView();
                    objError = new ErrorObj();
                    string baseDevice = "";
                    eTimeTrackLiteLibrary.Manage.DeviceManagement.GetSlaveDeviceListByMaster(ref objDataView, DeviceId, ref objError);
                    foreach (DataRowView dv in objDataView)
                    {
                        string SerialNo = Conversions.ToString(dv["SerialNumber"]);
                        // Contains is used here, so any slave whose type mentions "Android" or
                        // "FaceTMP" is left out; a DBNull type turns into an empty string and is
                        // included.
                        if (!dv["FaceDeviceType"].ToString().Contains("Android") && !dv["FaceDeviceType"].ToString().Contains("FaceTMP"))
                        {
                            DeviceCommandId = 0;
                            eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceCommand(SerialNo, objDeviceCommand, CommandSentTime, CommandExecutedTime, ref objError, ref DeviceCommandId, "");
                            if (DeviceCommandId > 0)
                            {
                                CommandIds = CommandIds + Conversions.ToString(DeviceCommandId) + ",";
                            }
                        }
                    }
                }
            }
        }
    }



    /// <summary>
    /// Builds the semicolon-separated add-user command for MAI devices: encoded pin, encoded name,
    /// card, a literal 0, and the face template when the first row of objMAIFACEdatatable yields a
    /// non-empty one, each followed by ";". Errors stay in the local ObjError, so callers see only
    /// FirstCommandId and CommandIds. Slaves get the same command only when the main add reported
    /// no error.
    /// </summary>
    public void ExecuteDeviceCommands_AddUserToMAIDevice(string UserPin, string UserName, string Card, string SerialNumber, string DeviceId, string MasterId, ref int FirstCommandId, ref string CommandIds, DataTable objMAIFACEdatatable)
    {
        ErrorObj ObjError = new ErrorObj();
        // Create the device command
        DeviceCommand objDeviceCommand = new DeviceCommand();
        string CardHex = "";
        if (Card != "")
        {
            // The card is copied as given, without the hex conversion the tab-format helper can
            // apply.
            CardHex = Card;
        }

        objDeviceCommand.Title = "Add User";
        objDeviceCommand.Type = "ADDUSER";
        string CommandExecutedTime = "1900-01-01";
        var currentDateTime = DateAndTime.Now;
        string CommandSentTime = currentDateTime.ToString("yyyy-MM-dd HH:mm");

        if (SerialNumber != "")
        {
            objDeviceCommand.Title = objDeviceCommand.Title + " " + UserPin;
            objDeviceCommand.DeviceCommand = eTimeTrackLiteLibrary.Utilities.CommonFunctions.Base64Encode(UserPin) + ";";
            objDeviceCommand.DeviceCommand = objDeviceCommand.DeviceCommand + eTimeTrackLiteLibrary.Utilities.CommonFunctions.Base64Encode(UserName) + ";";
            // Example without a template: encoded pin, encoded name, card 1234 and the fixed 0
            // give "<pin>;<name>;1234;0;".
            objDeviceCommand.DeviceCommand = objDeviceCommand.DeviceCommand + CardHex + ";";
            objDeviceCommand.DeviceCommand = objDeviceCommand.DeviceCommand + "0;";
            try
            {

                // Only Rows[0] is read, so when several face rows are passed the first supplies
                // the template.
                if (objMAIFACEdatatable.Rows.Count > 0)
                {
                    string Bio1 = "", Bio2 = "", decryptedBio = "", totalFaceBio = "";
                    try
                    {

                        Bio1 = Conversions.ToString(objMAIFACEdatatable.Rows[0]["FaceBio1"]);
                        Bio2 = Conversions.ToString(objMAIFACEdatatable.Rows[0]["FaceBio2"]);
                        totalFaceBio = Bio1 + Bio2;
                    }
                    catch (Exception ex)
                    {

                    }
                    // Same source choice as the face path in AddMultipleEmployees: joined FaceBio1
                    // and FaceBio2 when DBTypeCode is "123", the Bio column otherwise, then
                    // Encryption64.Decrypt; an empty result adds no template field.
                    if (DatabaseConnection.DBTypeCode == "123")
                    {
                        decryptedBio = Encryption64.Decrypt(totalFaceBio, "YOUR_ENCRYPTION_KEY");
                    }
                    else
                    {
                        decryptedBio = Encryption64.Decrypt(Conversions.ToString(objMAIFACEdatatable.Rows[0]["Bio"]), "YOUR_ENCRYPTION_KEY");
                    }
                    string strFaceTemplate = decryptedBio;
                    if (strFaceTemplate != "")
                    {
                        objDeviceCommand.DeviceCommand = objDeviceCommand.DeviceCommand + strFaceTemplate + ";";
                    }
                }
            }
            catch (Exception ex)
            {

            }

            int intFirstCommandId = 0;
            // The "MUAI" argument is the only difference from the tab-format helpers'
            // AddDeviceCommand calls, which pass an empty string.
            DeviceManagement.AddDeviceCommand(SerialNumber, objDeviceCommand, CommandSentTime, CommandExecutedTime, ref ObjError, ref intFirstCommandId, "MUAI");

            if (intFirstCommandId > 0)
            {
                CommandIds = CommandIds + Conversions.ToString(intFirstCommandId) + ",";
            }

            FirstCommandId = intFirstCommandId;


            if (ObjError.Message == "")
            {
                if (MasterId == "1")
                {
                    DataView objDataView = new DataView();
                    ObjError = new ErrorObj();
                    string baseDevice = "";
                    DeviceManagement.GetSlaveDeviceListByMaster(ref objDataView, DeviceId, ref ObjError);
                    foreach (DataRowView dv in objDataView)
                    {
                        string SerialNo = Conversions.ToString(dv["SerialNumber"]);
                        intFirstCommandId = 0;
                        DeviceManagement.AddDeviceCommand(SerialNo, objDeviceCommand, CommandSentTime, CommandExecutedTime, ref ObjError, ref intFirstCommandId, "MUAI");
                        if (intFirstCommandId > 0)
                        {
                            CommandIds = CommandIds + Conversions.ToString(intFirstCommandId) + ",";
                        }
                    }
                }
            }

        }
    }

    /// <summary>
    /// Imports employee records from a JSON array into the database without touching devices. Each
    /// item is mapped by GetEmployeevalueFromJson, imported by ImportEmployee and then given shifts
    /// from rosters; failures are listed in ErrorStatus by 1-based record number, and "success" is
    /// returned regardless.
    /// </summary>
    [WebMethod]
    public string AddMultipleEmployeesToDB(string EmployeesDataInJsonFormat, string UserName, string UserPassword, ref string ErrorStatus)
    {
        ErrorStatus = "";
        UserPassword = EncryptPassword.getEncryptedPassword(UserPassword);
        bool isAuthUser = false;
        int userId = 0;
        ErrorObj objError = new ErrorObj();
        eTimeTrackLiteLibrary.Manage.WebAPIServiceManagement.CheckAuthorisedUser(ref isAuthUser, UserName, UserPassword, ref objError, ref userId);
        if (objError.Message == "")
        {
            if (isAuthUser)
            {
                List<EmployeeDetails> postedEmployeesData = new List<EmployeeDetails>();
                postedEmployeesData = JsonConvert.DeserializeObject<List<EmployeeDetails>>(EmployeesDataInJsonFormat);


                if (postedEmployeesData.Count > 0)
                {
                    var objMasterSettings = new MasterSettings();
                    // Master settings are read once and handed to every mapping call, where they
                    // decide whether non-numeric codes are accepted and whether DeviceCode copies
                    // EmployeeCode.
                    MasterSettingsManagement.GetMasterSettingsDetails(ref objMasterSettings, ref objError, true);

                    objError = new ErrorObj();

                    int iIndex = 0; ErrorStatus = "";
                    for (iIndex = 0; iIndex <= postedEmployeesData.Count - 1; iIndex++)

                    {
                        Employee objEmployee = new Employee();
                        objError = new ErrorObj();
                        GetEmployeevalueFromJson(postedEmployeesData[iIndex], ref objEmployee, ref objError, objMasterSettings);
                        if (objError.Message == "")
                        {
                            objError = new ErrorObj();
                            // ImportEmployee returns its error as text, so the text is put into a
                            // fresh ErrorObj to keep the check below uniform; shifts are added
                            // only after a successful import.
                            objError.Message = EmployeeManagement.ImportEmployee(ref objEmployee, userId, true, false);
                            if (objError.Message == "")
                            {
                                ShiftRotationMasterManagement.AddEmployeeShiftFromRosters(objEmployee, ref objError);
                            }
                        }
                        // Example: if records 2 and 5 fail, ErrorStatus becomes the entry for
                        // record 2 followed by "\r\n" and the entry for record 5; the separator
                        // goes only before the second and later entries.
                        if (objError.Message != "")
                        {
                            if (ErrorStatus != "")
                            {
                                ErrorStatus = ErrorStatus + "\r\nError at record number: " + Conversions.ToString(iIndex + 1) + " EmployeeCode: " + objEmployee.EmployeeCode + " " + objError.Message.ToString();
                            }
                            else
                            {
                                ErrorStatus = ErrorStatus + "Error at record number: " + Conversions.ToString(iIndex + 1) + " EmployeeCode: " + objEmployee.EmployeeCode + " " + objError.Message.ToString();
                            }
                        }

                    }
                }
            }
            else
            {
                return "Unathorised User";
            }

        }
        else
        {
            return objError.Message;
        }

        return "success";
    }

    /// <summary>
    /// Copies and trims the posted fields into objemployee, fixes defaults and casing, converts
    /// dates with fallback defaults, and sets at most one reason in ObjError.Message when the code
    /// is not numeric where required or the code, company or department is empty. The device expiry
    /// defaults are applied only when none of those three fields is empty.
    /// </summary>
    public void GetEmployeevalueFromJson(EmployeeDetails postedEmployeeData, ref Employee objemployee, ref ErrorObj ObjError, MasterSettings ObjMasterSettings)
    {

        // DeviceCode starts as the posted EmployeeCode; the checks further down keep it filled
        // from the code.
        objemployee.EmployeeCode = Strings.Trim(postedEmployeeData.EmployeeCode);
        objemployee.EmployeeName = Strings.Trim(postedEmployeeData.EmployeeName);
        objemployee.DeviceCode = Strings.Trim(postedEmployeeData.EmployeeCode);
        objemployee.CompanySName = Strings.Trim(postedEmployeeData.CompanySName);
        objemployee.DepartmentSName = Strings.Trim(postedEmployeeData.DepartmentSName);
        objemployee.Location = Strings.Trim(postedEmployeeData.Location);
        objemployee.Designation = Strings.Trim(postedEmployeeData.Designation);
        objemployee.Grade = Strings.Trim(postedEmployeeData.Grade);
        // Team, category, holiday group and roster are fixed rather than read from the JSON: empty
        // team, "Default" category, holiday group -1 and no roster name.
        objemployee.Team = "";
        objemployee.SubDepartment = Strings.Trim(postedEmployeeData.SubDepartment);
        objemployee.Division = Strings.Trim(postedEmployeeData.Division);
        objemployee.CategorySName = "Default";
        objemployee.EmployementType = Strings.Trim(postedEmployeeData.EmployementType);
        objemployee.HolidayGroup = -1;
        string strUserDateFormat = "";
        // Dates are rendered in the server culture's short date pattern and converted back, which
        // drops the time of day; a join value carrying 10:30 becomes midnight of the same day.
        strUserDateFormat = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern;

        objemployee.ShiftRosterMasterName = "";
        objemployee.Gender = Strings.Trim(postedEmployeeData.Gender);

        try
        {
            // DateTime.Parse throws on a blank or unreadable value, and the catch then uses the
            // fallback join date; AdjustValue falls back to the same value when the rendered text
            // does not convert.
            objemployee.DOJ = DateTime.Parse(Strings.Trim(postedEmployeeData.DateOfJoin));
            string sDate;
            sDate = objemployee.DOJ.ToString(strUserDateFormat);
            objemployee.DOJ = Conversions.ToDate(AdjustValue(sDate, "1900-01-01", "Date"));
        }
        catch (Exception ex)
        {
            objemployee.DOJ = Conversions.ToDate("1900-01-01");
        }

        try
        {
            objemployee.DOC = DateTime.Parse(Strings.Trim(postedEmployeeData.DateOfConfirm));
            string sDate;
            sDate = objemployee.DOC.ToString(strUserDateFormat);
            objemployee.DOC = Conversions.ToDate(AdjustValue(sDate, "1900-01-01", "Date"));
        }
        catch (Exception ex)
        {
            objemployee.DOC = Conversions.ToDate("1900-01-01");
        }



        // The card number is always cleared; the import takes no card from the JSON.
        objemployee.EmployeeRFIDNumber = "";

        if (objemployee.DOJ.ToString() != "")
        {
            objemployee.DOJ = Conversions.ToDate(objemployee.DOJ.ToString(strUserDateFormat));
        }
        if (objemployee.DOC.ToString() != "")
        {
            objemployee.DOC = Conversions.ToDate(objemployee.DOC.ToString(strUserDateFormat));
        }

        // Only an empty value or the exact lower-case "permanent" is rewritten; other text such as
        // "Contract" is kept as sent.
        if (objemployee.EmployementType == "")
        {
            objemployee.EmployementType = "Permanent";
        }
        else if (objemployee.EmployementType == "permanent")
        {
            objemployee.EmployementType = "Permanent";
        }
        // Gender matching is case-sensitive: "male" and "female" are capitalised, an empty value
        // becomes "Male", and "MALE" or any other text passes through unchanged.
        if (objemployee.Gender == "male")
        {
            objemployee.Gender = "Male";
        }
        else if (objemployee.Gender == "female")
        {
            objemployee.Gender = "Female";
        }
        else if (objemployee.Gender == "")
        {
            objemployee.Gender = "Male";
        }

        objemployee.Status = "Working";
        // Status starts as "Working" and is then replaced by the trimmed posted EmployeeStatus;
        // the catch restores "Working" if reading it throws.
        try
        {
            objemployee.Status = Strings.Trim(postedEmployeeData.EmployeeStatus);
        }
        catch (Exception ex)
        {
            objemployee.Status = "Working";
        }
        try
        {
            // A resignation date that AdjustValue cannot convert falls back to the far-future
            // default given here, and the catch applies the same default if the final conversion
            // throws.
            objemployee.DOR = Conversions.ToDate(AdjustValue(postedEmployeeData.DateOfResign, "3000-01-01", "Date"));

        }
        catch (Exception ex)
        {
            objemployee.DOR = Conversions.ToDate("3000-01-01");
        }
        if (objemployee.DOR.ToString() != "")
        {
            objemployee.DOR = Conversions.ToDate(objemployee.DOR.ToString(strUserDateFormat));
        }

        // When the setting says the two codes are the same, DeviceCode is forced to EmployeeCode;
        // an empty DeviceCode is filled from EmployeeCode as well.
        if (Conversions.ToBoolean(ObjMasterSettings.IsEmpCodeAndEmpCodeInDeviceIsSame))
        {
            objemployee.DeviceCode = objemployee.EmployeeCode;
        }
        if (Strings.UCase(objemployee.DeviceCode) == "")
        {
            objemployee.DeviceCode = objemployee.EmployeeCode;
        }

        // The numeric check applies only when alphanumeric codes are disabled. A later branch that
        // finds the company or department empty overwrites its message, so only one reason is
        // reported: code "A12" with an empty department reports the department message.
        if (Strings.UCase(objemployee.EmployeeCode) != "" && !Conversions.ToBoolean(ObjMasterSettings.IsAlphaNumericEmployeeCode) && CommonFunctions.ValidateNumeric((object)objemployee.EmployeeCode) == false)
        {
            ObjError.Message = "Employee Code Should be Numeric only.";
        }

        if (Strings.UCase(objemployee.EmployeeCode) == "")
        {
            ObjError.Message = "Employee Code cannot be empty.";
        }
        else if (Strings.UCase(objemployee.CompanySName) == "")
        {
            ObjError.Message = "Company name cannot be empty.";
        }
        else if (Strings.UCase(objemployee.DepartmentSName) == "")
        {
            ObjError.Message = "Department name cannot be empty.";
        }
        else
        {
            // Every employee that passes the required-field checks gets expiry rule 0 and the
            // fixed start and end values below.
            objemployee.DeviceExpiryRule = 0;
            objemployee.DeviceExpirySartDate = "2000-01-01";
            objemployee.DeviceExpiryEndDate = "2025-01-01";

        }
    }

    /// <summary>
    /// Returns InValue as text when DataType is "Date" and it converts to a date, and DefaultValue
    /// otherwise. A valid value comes back in its original text, not reformatted, so callers
    /// convert it again. For any other DataType the result is always DefaultValue, because AdjVal
    /// stays empty and the blank check replaces it.
    /// </summary>
    public string AdjustValue(object InValue, string DefaultValue, string DataType)
    {
        string AdjVal = "";
        if (Operators.CompareString(DataType, "Date", false) == 0)
        {
            try
            {
                if (Information.IsDBNull(InValue))
                {
                    AdjVal = DefaultValue;
                }
                else
                {
                    // The converted date is not used; the conversion is only a validity test, and
                    // a throw sends control to the catch.
                    var Dumm1 = Conversions.ToDate(InValue);
                    AdjVal = Conversions.ToString(InValue);
                }

            }
            catch (Exception ex)
            {
                AdjVal = DefaultValue;
            }
        }

        // A blank or all-space result also falls back, so an empty input yields DefaultValue even
        // for "Date".
        if (Operators.CompareString(Strings.Trim(AdjVal), "", false) == 0)
        {
            AdjVal = DefaultValue;
        }

        return AdjVal;
    }

    /// <summary>
    /// Imports leave entries from a JSON array, recording the calling user as approver and last
    /// modifier. Each item is mapped by GetEmployeeLeaveEntriesFromJson, which also looks for an
    /// existing entry; a found entry is updated by id, otherwise a new one is added. Failures are
    /// listed in ErrorStatus as in the employee import, and "success" is returned regardless.
    /// </summary>
    [WebMethod]
    public string AddMultipleLeaveEntries(string LeaveEntryDataInJsonFormat, string UserName, string UserPassword, ref string ErrorStatus)
    {
        UserPassword = EncryptPassword.getEncryptedPassword(UserPassword);
        bool isAuthUser = false;
        ErrorObj ObjError = new ErrorObj();
        int userId = 0;
        eTimeTrackLiteLibrary.Manage.WebAPIServiceManagement.CheckAuthorisedUser(ref isAuthUser, UserName, UserPassword, ref ObjError, ref userId);
        if (ObjError.Message == "")
        {
            if (isAuthUser)
            {
                List<LeaveEntryDetails> postedLeaveEntryData = new List<LeaveEntryDetails>();
                postedLeaveEntryData = JsonConvert.DeserializeObject<List<LeaveEntryDetails>>(LeaveEntryDataInJsonFormat);

                if (postedLeaveEntryData.Count > 0)
                {

                    int iIndex = 0; ErrorStatus = "";
                    for (iIndex = 0; iIndex <= postedLeaveEntryData.Count - 1; iIndex++)

                    {
                        var objLeaveEntry = new LeaveEntry();
                        objLeaveEntry.ApprovedBy = UserName;
                        objLeaveEntry.LastModifiedBy = UserName;
                        ObjError = new ErrorObj();
                        GetEmployeeLeaveEntriesFromJson(postedLeaveEntryData[iIndex], ref objLeaveEntry, ref ObjError);

                        // Save the data to the database

                        if (ObjError.Message == "")
                        {
                            ObjError = new ErrorObj();
                            // LeaveEntryId is above 0 only when GetLeaveEntryIfExists matched an
                            // existing entry during mapping, so posting the same leave again
                            // updates it instead of adding a second one.
                            if (objLeaveEntry.LeaveEntryId > 0)
                            {
                                LeaveEntryManagement.UpdateLeaveEntryById(objLeaveEntry, ref ObjError);
                            }
                            else
                            {
                                var objErrorCode = new ArrayList();
                                LeaveEntryManagement.AddLeaveEntry(objLeaveEntry, ref objErrorCode, ref ObjError, true);
                                // AddLeaveEntry can finish without an error message while listing
                                // codes in objErrorCode; that case becomes the negative-balance
                                // message so it shows in ErrorStatus.
                                if (ObjError.Message == "" && objErrorCode.Count > 0)
                                {
                                    string strMessage;
                                    strMessage = "Leave Entry Having Negative Balance";
                                    ObjError.Message = strMessage;
                                }
                            }
                        }
                        if (ObjError.Message != "")
                        {
                            if (ErrorStatus != "")
                            {
                                ErrorStatus = ErrorStatus + "\r\nError at record number: " + Conversions.ToString(iIndex + 1) + " EmployeeCode: " + objLeaveEntry.EmployeeCode + " " + ObjError.Message.ToString();
                            }
                            else
                            {
                                ErrorStatus = ErrorStatus + "Error at record number: " + Conversions.ToString(iIndex + 1) + " EmployeeCode: " + objLeaveEntry.EmployeeCode + " " + ObjError.Message.ToString();
                            }
                        }

                    }
                }



            }
            else
            {
                return "Unathorised User";
            }

        }
        else
        {
            return ObjError.Message;
        }

        return "success";
    }

    /// <summary>
    /// Fills objLeaveEntry from one JSON item, resolving EmployeeId and LeaveTypeId from their
    /// codes and returning at the first date or lookup error with ObjError.Message set. The
    /// existing-entry lookup at the end sets LeaveEntryId and CreatedDate when a match is found.
    /// </summary>
    public void GetEmployeeLeaveEntriesFromJson(LeaveEntryDetails postedLeaveEntryData, ref LeaveEntry objLeaveEntry, ref ErrorObj ObjError)
    {
        objLeaveEntry.LeaveEntryId = 0;
        // Formatting to whole seconds and converting back drops fractions of a second from the
        // creation time.
        objLeaveEntry.CreatedDate = Conversions.ToDate(DateAndTime.Now.ToString("yyyy-MM-dd HH:mm:ss"));
        objLeaveEntry.EmployeeCode = postedLeaveEntryData.EmployeeCode.ToString().Trim();
        objLeaveEntry.LeaveTypeSName = postedLeaveEntryData.LeaveTypeSName.ToString().Trim();
        // Only NUL characters are trimmed from the duration, not spaces, so a leading space keeps
        // it from matching the duration names below.
        objLeaveEntry.LeaveDuration = postedLeaveEntryData.LeaveDuration.ToString().TrimStart('\0').TrimEnd('\0');
        try
        {
            objLeaveEntry.FromDate = Conversions.ToDate(AdjustValue(postedLeaveEntryData.LeaveFromDate, "1900-01-01", "Date"));
            // AdjustValue returns the fallback value for a missing or invalid date, so getting
            // that value back is treated as a date error.
            if (DateTime.Compare(objLeaveEntry.FromDate, Conversions.ToDate("1900-01-01")) == 0)
            {
                ObjError.Message = "From Date Error.";
                return;
            }
        }
        catch (Exception ex)
        {
            objLeaveEntry.FromDate = Conversions.ToDate("1900-01-01");
            ObjError.Message = "From Date Error.";
            return;
        }
        try
        {
            objLeaveEntry.ToDate = Conversions.ToDate(AdjustValue(postedLeaveEntryData.LeaveToDate, "1900-01-01", "Date"));
            if (DateTime.Compare(objLeaveEntry.ToDate, Conversions.ToDate("1900-01-01")) == 0)
            {
                ObjError.Message = "To Date Error.";
                return;
            }
        }
        catch (Exception ex)
        {
            objLeaveEntry.ToDate = Conversions.ToDate("1900-01-01");
            ObjError.Message = "To Date Error.";
            return;
        }
        objLeaveEntry.IsApproved = postedLeaveEntryData.IsApproved.ToString().Trim();
        objLeaveEntry.Remarks = postedLeaveEntryData.Remarks.ToString();
        // IsApproved "true" in any letter case becomes "-1"; every other value becomes "0".
        if (Operators.CompareString(objLeaveEntry.IsApproved.ToLower(), "true", false) == 0)
        {
            objLeaveEntry.IsApproved = "-1";
        }
        else
        {
            objLeaveEntry.IsApproved = "0";
        }

        // "full day" keeps ToDate but strips its time; "half day", "quarter day" and "three fourth
        // day" force ToDate to FromDate's date, so a partial leave covers one day. Any other
        // duration leaves LeaveStatus unset.
        if (Operators.CompareString(objLeaveEntry.LeaveDuration.ToLower(), "full day", false) == 0)
        {
            objLeaveEntry.LeaveStatus = "FullDay";
            objLeaveEntry.ToDate = Conversions.ToDate(objLeaveEntry.ToDate.ToString("yyyy-MM-dd"));
        }
        else if (Operators.CompareString(objLeaveEntry.LeaveDuration.ToLower(), "half day", false) == 0)
        {
            objLeaveEntry.LeaveStatus = "HalfDay";
            objLeaveEntry.ToDate = Conversions.ToDate(objLeaveEntry.FromDate.ToString("yyyy-MM-dd"));
        }
        else if (Operators.CompareString(objLeaveEntry.LeaveDuration.ToLower(), "quarter day", false) == 0)
        {
            objLeaveEntry.LeaveStatus = "QuarterDay";
            objLeaveEntry.ToDate = Conversions.ToDate(objLeaveEntry.FromDate.ToString("yyyy-MM-dd"));
        }
        else if (Operators.CompareString(objLeaveEntry.LeaveDuration.ToLower(), "three fourth day", false) == 0)
        {
            objLeaveEntry.LeaveStatus = "3/4Day";
            objLeaveEntry.ToDate = Conversions.ToDate(objLeaveEntry.FromDate.ToString("yyyy-MM-dd"));
        }

        objLeaveEntry.EmployeeId = 0;
        if (Operators.CompareString(objLeaveEntry.EmployeeCode, "", false) == 0)
        {
            ObjError.Message = "Employee code cannot be empty";
        }
        else
        {
            var objEmployee = new Employee();
            var objError1 = new ErrorObj();
            objEmployee.EmployeeCode = objLeaveEntry.EmployeeCode;
            // The lookup's own error object is not read; only a positive EmployeeId counts as
            // found.
            eTimeTrackLiteLibrary.Manage.EmployeeManagement.getEmployeeIdbyEmployeeCode(objEmployee, ref objError1);
            var objEmployeeList = new ArrayList();
            if (objEmployee.EmployeeId > 0)
            {
                objLeaveEntry.EmployeeId = objEmployee.EmployeeId;
                objEmployeeList.Add(objLeaveEntry.EmployeeId);
            }
            else
            {
                ObjError.Message = "Employee code not exists";
                return;
            }

            objLeaveEntry.LeaveTypeId = 0;
            var objLeaveType = new LeaveType();
            objError1 = new ErrorObj();
            objLeaveType.LeaveTypeSName = objLeaveEntry.LeaveTypeSName;
            eTimeTrackLiteLibrary.Manage.LeaveTypeManagement.getLeaveTypeIdbyLeaveTypeSName(objLeaveType, ref objError1);
            if (objLeaveType.LeaveTypeId > 0)
            {
                objLeaveEntry.LeaveTypeId = objLeaveType.LeaveTypeId;
            }

            else
            {
                ObjError.Message = "Leave type code not exists";
                return;
            }

            // EmployeeList holds just this employee's id.
            objLeaveEntry.EmployeeList = objEmployeeList;

            var objDataTable = new DataTable();
            // An empty message with at least one row means a matching entry exists; its id and
            // creation date are copied so the caller updates that entry and keeps its first
            // creation time.
            string strMessage = LeaveEntryManagement.GetLeaveEntryIfExists(objLeaveEntry, ref objDataTable);
            if (Operators.CompareString(strMessage, "", false) == 0 && objDataTable.Rows.Count > 0)
            {
                objLeaveEntry.LeaveEntryId = Conversions.ToInteger(objDataTable.Rows[0]["LeaveEntryId"].ToString());
                objLeaveEntry.CreatedDate = Conversions.ToDate(objDataTable.Rows[0]["CreatedDate"].ToString());
            }

        }
    }

    /// <summary>
    /// Adds or deletes holidays from a JSON array according to OperationType: exactly "delete"
    /// removes by date and company, any other value adds. Each item is mapped and validated by
    /// GetHolidaysDataFromJson; failures are listed in ErrorStatus and "success" is returned
    /// regardless.
    /// </summary>
    [WebMethod]
    public string AddOrDeleteMultipleHolidays(string HolidaysDataInJsonFormat, string UserName, string UserPassword, string OperationType, ref string ErrorStatus)
    {
        UserPassword = EncryptPassword.getEncryptedPassword(UserPassword);
        bool isAuthUser = false;
        ErrorObj ObjError = new ErrorObj();
        int userId = 0;
        eTimeTrackLiteLibrary.Manage.WebAPIServiceManagement.CheckAuthorisedUser(ref isAuthUser, UserName, UserPassword, ref ObjError, ref userId);
        if (ObjError.Message == "")
        {
            if (isAuthUser)
            {
                List<HolidayDetails> postedHolidaysData = new List<HolidayDetails>();
                postedHolidaysData = JsonConvert.DeserializeObject<List<HolidayDetails>>(HolidaysDataInJsonFormat);
                if (postedHolidaysData.Count > 0)
                {
                    int iIndex = 0; ErrorStatus = "";
                    for (iIndex = 0; iIndex <= postedHolidaysData.Count - 1; iIndex++)

                    {
                        var objHoliday = new Holiday();
                        ObjError = new ErrorObj();
                        GetHolidaysDataFromJson(postedHolidaysData[iIndex], ref objHoliday, OperationType, ref ObjError);

                        // Save the data to the database

                        if (ObjError.Message == "")
                        {
                            ObjError = new ErrorObj();

                            // The comparison is binary, so "Delete" or "DELETE" takes the add
                            // path.
                            if (Operators.CompareString(OperationType, "delete", false) == 0)
                            {
                                HolidayManagement.DeleteHolidayByDateAndCompanyId(objHoliday, ref ObjError);
                            }
                            else
                            {
                                HolidayManagement.AddHoliday(ref objHoliday, ref ObjError);
                            }
                        }
                        if (ObjError.Message != "")
                        {
                            // Unlike the employee and leave imports, each entry here ends with
                            // "\r\n", so a non-empty ErrorStatus always ends in a line break, as
                            // in "Error at record number 3 HolidayName:  X message\r\n".
                            ErrorStatus = ErrorStatus + "Error at record number " + Conversions.ToString(iIndex + 1) + " HolidayName:  " + objHoliday.HolidayName + " " + ObjError.Message.ToString() + "\r\n";
                        }

                    }
                }


            }
            else
            {
                return "Unathorised User";
            }
        }
        else
        {
            return ObjError.Message;
        }

        return "success";
    }

    /// <summary>
    /// Fills objHoliday from one JSON item: the name is required, the date must convert and is
    /// stored as yyyy-MM-dd, and the company is optional but must exist when named. ValidateHoliday
    /// runs only for adds and only when no earlier error was set, and its result becomes the
    /// message.
    /// </summary>
    public void GetHolidaysDataFromJson(HolidayDetails postedHolidaysData, ref Holiday objHoliday, string OperationType, ref ErrorObj ObjError)
    {
        objHoliday.HolidayId = 0;
        objHoliday.HolidayName = postedHolidaysData.HolidayName.ToString().Trim();
        if (Operators.CompareString(objHoliday.HolidayName, "", false) == 0)
        {
            ObjError.Message = "Holiday Name cannot be empty";
        }
        else
        {
            try
            {
                // AdjustValue returns the original text when it is a valid date, so comparing with
                // the fallback string catches only missing or invalid input; a valid date is then
                // normalised, turning slash-separated input into yyyy-MM-dd.
                objHoliday.HolidayDate = AdjustValue(postedHolidaysData.HolidayDate, "1900-01-01", "Date");
                if (Operators.CompareString(objHoliday.HolidayDate, "1900-01-01", false) == 0)
                {
                    ObjError.Message = "Holiday Date Error.";
                    return;
                }
                else
                {
                    objHoliday.HolidayDate = Conversions.ToDate(objHoliday.HolidayDate).ToString("yyyy-MM-dd");
                }
            }
            catch (Exception ex)
            {
                objHoliday.HolidayDate = "1900-01-01";
                ObjError.Message = "Holiday Date Error.";
                return;
            }
            // A blank company name stores CompanyId 0; a name that resolves to no positive id
            // stops with an error.
            if (Operators.CompareString(postedHolidaysData.CompanySName.ToString().Trim(), "", false) != 0)
            {
                var objCompany = new Company();
                var objError1 = new ErrorObj();
                objCompany.CompanySName = postedHolidaysData.CompanySName.ToString().Trim();
                eTimeTrackLiteLibrary.Manage.CompanyManagement.getCompanyIdbyCompanySName(objCompany, ref objError1);
                if (objCompany.CompanyId > 0)
                {
                    objHoliday.CompanyId = objCompany.CompanyId;
                }
                else
                {
                    ObjError.Message = "Company Name  not exists";
                    return;
                }
            }
            else
            {
                objHoliday.CompanyId = 0;
            }

            objHoliday.HolidayGroups = "";
            objHoliday.Description = postedHolidaysData.Remarks.ToString().Trim();
            if (Operators.CompareString(ObjError.Message, "", false) == 0 && Operators.CompareString(OperationType, "delete", false) != 0)
            {
                ObjError.Message = Conversions.ToString(HolidayManagement.ValidateHoliday(objHoliday));
            }
        }
    }
}
