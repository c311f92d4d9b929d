/*
 * Exposes ASMX web methods through which a client logs in, reads door controller settings, posts
 * punch logs, reports and reads device connectivity status, and reads mail settings, each by
 * delegating to management classes in the referenced library. UserLogin is the shared gate: three
 * other methods call it first and go on only when it returns 1. Library calls signal failure
 * through an ErrorObj with a non-empty Message, so most calls are followed by a Message check, and
 * results come back as int codes and ref parameters.
 */
using System;
using System.Data;
using System.Web.Services;
using Microsoft.VisualBasic.CompilerServices;
using eTimeTrackLiteLibrary;

[System.Web.Services.WebServiceAttribute(Namespace = "http://tempuri.org/")]
[WebServiceBinding(ConformsTo = WsiProfiles.BasicProfile1_1)]
public class WebService : System.Web.Services.WebService
{
    /// <summary>
    /// Key handed to Encryption64.Decrypt in GetMailDetails to turn the stored SMTP password back
    /// into plain text before it is returned.
    /// </summary>
    private const string MailPasswordKey = "MAIL_PASSWORD_KEY_PLACEHOLDER";

    /// <summary>
    /// Returns a status for a login. It gives -1 when reading the master settings reports an error,
    /// and 0 when the login lookup errors, finds no user or finds no company list. It gives 2 when
    /// the user lacks the OnlineDownloader permission, and 1 otherwise. EnableSession is set, but
    /// this method neither reads nor writes session state.
    /// </summary>
    [WebMethod(EnableSession = true)]
    public int UserLogin(string LoginName, string Password)
    {
        eTimeTrackLiteLibrary.Data.Admin.MasterSettings objMasterSettings = new eTimeTrackLiteLibrary.Data.Admin.MasterSettings();
        eTimeTrackLiteLibrary.Data.Common.ErrorObj objErrorObj = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
        eTimeTrackLiteLibrary.Data.Admin.User objUser = new eTimeTrackLiteLibrary.Data.Admin.User();
        eTimeTrackLiteLibrary.Manage.MasterSettingsManagement.GetMasterSettingsDetails(ref objMasterSettings, ref objErrorObj, true);
        if (string.IsNullOrEmpty(objErrorObj.Message))
        {
            bool blnAllowConcurrent = true;

            if (blnAllowConcurrent == true)
            {
                // GetLoginDetails fills UserId, CompanyIdList and PermissionNameList on this
                // object, and the checks below read them. UserId starts at 0, so a lookup that
                // leaves it unset counts as a failed login.
                objUser.Login = LoginName;
                objUser.MigrateToOtherCryptography = 1;
                objUser.APassword = Password;
                objUser.Password = eTimeTrackLiteLibrary.Utilities.EncryptPassword.getEncryptedPassword(Password);
                objUser.UserId = 0;

                eTimeTrackLiteLibrary.Manage.UserManagement.GetLoginDetails(ref objUser, ref objErrorObj);
                if (!string.IsNullOrEmpty(objErrorObj.Message))
                {
                    return 0;
                }
                else
                {
                    if (objUser.UserId == 0)
                    {
                        return 0; // User Name or Password is incorrect
                    }
                    else
                    {
                        if (string.IsNullOrEmpty(objUser.CompanyIdList))
                        {
                            return 0; // Your profile is not associated with any Company, Functional Area or Department. Request Admin to do the needful.
                        }
                        else
                        {
                            // A user who passes every other check but lacks this permission gets
                            // 2, which the calling methods turn into their own code 6.
                            if (objUser.PermissionNameList.Contains("OnlineDownloader") == false)
                            {
                                return 2; // Invalid User
                            }
                        }
                    }
                }

                return 1;
            }
            else
            {
                return 0;
            }
        }
        else
        {
            return -1; // Connection Fail
        }
    }

    /// <summary>
    /// Authenticates, looks the door controller up by name, fills the four ref outputs and returns
    /// 1. The UserLogin results -1, 0 and 2 map to 3, 5 and 6, and an error from either device
    /// lookup also gives 3. On any return other than 1, the ref outputs keep the values the caller
    /// sent.
    /// </summary>
    [WebMethod]
    public int GetDoorControllerDetails(string UserName, string Password, int CompanyId, string DoorControllerName, ref string ConnectionType, ref string DeviceNo, ref string BaudRate, ref string IPAddress)
    {
        eTimeTrackLiteLibrary.Data.Common.ErrorObj objErrorObj = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();

        int UserLoginReturn = UserLogin(UserName, Password);
        if (UserLoginReturn == -1)
        {
            return 3;
        }
        else if (UserLoginReturn == 0)
        {
            return 5;
        }
        else if (UserLoginReturn == 2)
        {
            return 6;
        }

        int intDeviceId = 0;
        eTimeTrackLiteLibrary.Data.Master.Device objDevice = new eTimeTrackLiteLibrary.Data.Master.Device();
        eTimeTrackLiteLibrary.Data.Common.ErrorObj objErrorObj1 = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
        eTimeTrackLiteLibrary.Manage.DeviceManagement.GetDeviceIdByName(DoorControllerName, ref intDeviceId, ref objErrorObj1);
        if (string.IsNullOrEmpty(objErrorObj1.Message))
        {
            objDevice.DeviceId = intDeviceId;
            eTimeTrackLiteLibrary.Manage.DeviceManagement.GetDeviceDetailsById(ref objDevice, ref objErrorObj1);
            if (string.IsNullOrEmpty(objErrorObj1.Message))
            {
                ConnectionType = objDevice.ConnectionType;
                // DeviceNo carries the device's id, converted to text.
                DeviceNo = Conversions.ToString(objDevice.DeviceId);
                BaudRate = objDevice.BaudRate;
                IPAddress = objDevice.IpAddress;
            }
            else
            {
                return 3;
            }
        }
        else
        {
            return 3;
        }
        return 1;
    }

    /// <summary>
    /// Authenticates, stores one punch log for the named device, then finds the employee behind the
    /// device code and returns that employee's code, name and department short name. It returns 3,
    /// 5 or 6 for the UserLogin results -1, 0 and 2. It returns 4 when the device is not found or
    /// resolves to id 0, 2 when storing the log fails, 3 when the employee lookup fails, and 1 on
    /// success.
    /// </summary>
    [WebMethod]
    public int AppenedLogs(string LoginName, string Password, string EmpCodeInDevice, string LogDate, string PunchDirection, string WorkCode, string DeviceName, ref string EmployeeCode, ref string EmployeeName, ref string Department)
    {
        int UserLoginReturn;
        UserLoginReturn = UserLogin(LoginName, Password);
        if (UserLoginReturn == -1)
        {
            return 3;
        }
        else if (UserLoginReturn == 0)
        {
            return 5;
        }
        else if (UserLoginReturn == 2)
        {
            return 6;
        }
        else
        {
            int intDeviceId = 0;
            eTimeTrackLiteLibrary.Data.Common.ErrorObj objErrorObj1 = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
            // The outputs are set to No data before the device lookup, so the 4, 2 and 3 failures
            // below return these values. The login failures above return earlier and leave the
            // caller's values in place.
            EmployeeCode = "No data";
            EmployeeName = "No data";
            Department = "No data";
            eTimeTrackLiteLibrary.Manage.DeviceManagement.GetDeviceIdByName(DeviceName, ref intDeviceId, ref objErrorObj1);
            if (string.IsNullOrEmpty(objErrorObj1.Message) & intDeviceId != 0)
            {
                eTimeTrackLiteLibrary.Data.Master.DeviceLogs objDeviceLog = new eTimeTrackLiteLibrary.Data.Master.DeviceLogs();
                objDeviceLog.DeviceEmpCode = EmpCodeInDevice;
                // Newline characters are stripped from the device's employee code, so "105\n" is
                // stored as "105".
                objDeviceLog.DeviceEmpCode = objDeviceLog.DeviceEmpCode.Replace("\n", "");
                // The log date is parsed with Visual Basic conversion rules and rewritten in a
                // fixed year-month-day, 24-hour layout with seconds, so the stored text does not
                // depend on the format the client sent.
                objDeviceLog.LogDateInString = Conversions.ToDate(LogDate).ToString("yyyy-MM-dd HH:mm:ss");
                objDeviceLog.PunchDirectionId = Conversions.ToInteger(PunchDirection);
                // Only the exact string "0" maps to in. "1", or any other value that converts to
                // an integer, maps to out, while PunchDirectionId keeps the numeric value.
                if (PunchDirection == "0")
                {
                    objDeviceLog.DeviceDirection = "in";
                }
                else
                {
                    objDeviceLog.DeviceDirection = "out";
                }
                objDeviceLog.DeviceId = intDeviceId;
                objDeviceLog.DownloadDate = DateTime.Now.ToString("yyyy-MM-dd HH:mm");
                objDeviceLog.WorkCode = WorkCode;
                eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceLogsForWeb(objDeviceLog, ref objErrorObj1);
                if (string.IsNullOrEmpty(objErrorObj1.Message))
                {
                    // Each later library call gets a fresh error object, so a message from one
                    // step is not read as the outcome of the next.
                    objErrorObj1 = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
                    eTimeTrackLiteLibrary.Data.Admin.User objUser = new eTimeTrackLiteLibrary.Data.Admin.User();
                    // The caller's login is looked up again to get the UserId that
                    // getEmployeeIdbyDeviceCodeForWeb receives.
                    objUser.Login = LoginName;
                    objUser.APassword = Password;
                    objUser.Password = eTimeTrackLiteLibrary.Utilities.EncryptPassword.getEncryptedPassword(Password);
                    objUser.UserId = 0;
                    eTimeTrackLiteLibrary.Manage.UserManagement.GetLoginDetails(ref objUser, ref objErrorObj1);

                    int intEmployeeId = 0;
                    string EmployeeCode1 = EmpCodeInDevice;
                    int UserId = objUser.UserId;
                    int intDeviceBranchId = 0;
                    string CompanyIdList = "";
                    string DepartmentIdList = Conversions.ToString(0);
                    string EmployeeName1 = "";
                    int intPayrollEmpId = 0;

                    // Of the values this call fills, only intEmployeeId is used below. It drives
                    // the employee details lookup, whose DepartmentId then drives the department
                    // lookup.
                    eTimeTrackLiteLibrary.Manage.DeviceManagement.getEmployeeIdbyDeviceCodeForWeb(EmployeeCode1, UserId, ref intEmployeeId, ref objErrorObj1, ref intDeviceBranchId, CompanyIdList, DepartmentIdList, ref EmployeeName1, ref intPayrollEmpId);
                    if (string.IsNullOrEmpty(objErrorObj1.Message))
                    {
                        eTimeTrackLiteLibrary.Data.Master.Employee objEmployee = new eTimeTrackLiteLibrary.Data.Master.Employee();
                        objEmployee.EmployeeId = intEmployeeId;
                        eTimeTrackLiteLibrary.Manage.EmployeeManagement.GetEmployeeDetailsById(ref objEmployee, ref objErrorObj1);
                        EmployeeCode = objEmployee.EmployeeCode;
                        EmployeeName = objEmployee.EmployeeName;
                        objErrorObj1 = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
                        eTimeTrackLiteLibrary.Data.Master.Department objDept = new eTimeTrackLiteLibrary.Data.Master.Department();
                        objDept.DepartmentId = objEmployee.DepartmentId;
                        eTimeTrackLiteLibrary.Manage.DepartmentManagement.GetDepartmentDetailsById(ref objDept, ref objErrorObj1);
                        Department = objDept.DepartmentShortName;
                    }
                    else
                    {
                        return 3;
                    }
                }
                else
                {
                    return 2;
                }
            }
            else
            {
                return 4;
            }
        }
        return 1;
    }

    /// <summary>
    /// Passes the filter expression to the library and returns the table behind the resulting view.
    /// DataView.Table is the view's source table, so a RowFilter set only on the view would not
    /// carry over to the returned rows.
    /// </summary>
    [WebMethod]
    public DataTable GetDeviceStatusLogs(string FilterExpression)
    {
        eTimeTrackLiteLibrary.Data.Common.ErrorObj objErrorObj = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
        DataView dvDeviceStatusLogs = new DataView();
        eTimeTrackLiteLibrary.Manage.DeviceManagement.GetDeviceConnectivityLogStatusWithFilterExpression(ref dvDeviceStatusLogs, FilterExpression, ref objErrorObj);
        return dvDeviceStatusLogs.Table;
    }

    /// <summary>
    /// Records a connectivity status for the named device, stamped with the server's local time to
    /// the second and labelled with the fixed source text Downloader exe. It returns without
    /// writing when the name lookup reports an error or yields id 0, and because it is void, the
    /// caller gets no sign of which outcome happened.
    /// </summary>
    [WebMethod]
    public void AddDeviceConnectivityStatus(string DeviceSName, string DeviceStatus)
    {
        eTimeTrackLiteLibrary.Data.Common.ErrorObj objErrorObj = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
        DateTime d;
        d = DateTime.Now;
        string dtServerTime;
        dtServerTime = d.ToString("yyyy-MM-dd HH:mm:ss");
        int intDeviceId = 0;
        eTimeTrackLiteLibrary.Manage.DeviceManagement.GetDeviceIdByName(DeviceSName, ref intDeviceId, ref objErrorObj);
        if (!string.IsNullOrEmpty(objErrorObj.Message) | intDeviceId == 0)
        {
            return;
        }
        objErrorObj = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
        eTimeTrackLiteLibrary.Manage.DeviceManagement.AddDeviceConnectivityStatus(dtServerTime, Conversions.ToString(intDeviceId), ref DeviceStatus, "Downloader exe", ref objErrorObj);
    }

    /// <summary>
    /// Returns the stored SMTP settings through ref parameters, decrypting the password with
    /// MailPasswordKey first. Unless UserLogin returns exactly 1, the method returns at once and
    /// every ref parameter keeps the value the caller sent.
    /// </summary>
    [WebMethod]
    public void GetMailDetails(string UserName, string Password, ref string email, ref bool EnableSSL, ref int Port, ref string SMTPHost, ref string SMTPPassword, ref string SMTPUserName)
    {
        if (UserLogin(UserName, Password) != 1)
        {
            return;
        }
        eTimeTrackLiteLibrary.Data.Common.ErrorObj objErrorObj = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
        eTimeTrackLiteLibrary.Data.Master.MailDetails objMailDetails = new eTimeTrackLiteLibrary.Data.Master.MailDetails();
        eTimeTrackLiteLibrary.Manage.MailManagement.GetMailDetails(ref objMailDetails, ref objErrorObj);
        email = objMailDetails.email;
        EnableSSL = objMailDetails.EnableSSL;
        Port = objMailDetails.Port;
        SMTPHost = objMailDetails.SMTPHost;
        SMTPPassword = eTimeTrackLiteLibrary.Utilities.Encryption64.Decrypt(objMailDetails.SMTPPassword, MailPasswordKey);
        SMTPUserName = objMailDetails.SMTPUserName;
    }

}
