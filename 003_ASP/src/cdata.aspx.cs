/*
 * Acts as the HTTP endpoint that devices poll, identified by the SN query value; the Load handler
 * records a last-ping time for every request and then branches on the HTTP method. A GET returns a
 * plain-text block of stamps and options from SendOptionsToDevice. A POST carries tab-separated
 * lines in its body, and the static IsWebServiceOrApplication field picks how it is handled. "Web
 * Application" parses the body on this page through UpdateLogs or UpdateOperations under the
 * static Working flag; any other value hands the raw body to ServiceManagement under a generated
 * file name. All static fields are shared by every request in the application domain, and most
 * failures end the request with a redirect to one fixed page.
 */
using System;
using System.Collections;
using System.Data;
using System.Linq;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using eTimeTrackLiteLibrary;
using eTimeTrackLiteLibrary.Data.Common;
using eTimeTrackLiteLibrary.Data.Master;
using eTimeTrackLiteLibrary.Manage;
using eTimeTrackLiteLibrary.Utilities;
using System.Data.OleDb;
using System.Data.SqlClient;

public partial class cdata : System.Web.UI.Page
{
    /// <summary>
    /// Shared by all requests. Page_Load replaces it with a fresh instance on each request,
    /// GetParallelDatabaseExportDetails fills it from the library, and AddMonthwiseDeviceLogs
    /// passes it to the library.
    /// </summary>
    private static eTimeTrackLiteLibrary.Data.Master.ParallelDatabaseDetails oParallelDatabaseDetails;
    /// <summary>
    /// Holds the message left by the last GetParallelDatabaseExportDetails call; it is static, so
    /// every request sees the latest value.
    /// </summary>
    private static string ErrorMessage = "";

    private static Object Lock = new Object();
    /// <summary>
    /// Set to true by Page_Load just before it handles a web-application POST; while it stays true,
    /// any other such POST is redirected instead of processed. Each handler clears it before it
    /// ends the response, and Page_Load also clears it once WorkingTime is more than two minutes
    /// old.
    /// </summary>
    private static bool Working = false;
    /// <summary>
    /// Starts far in the past, so the first request after start-up always sees more than two
    /// minutes elapsed and clears Working.
    /// </summary>
    private static DateTime WorkingTime = Conversions.ToDate("1900-01-01");

    /// <summary>
    /// Only the exact value "Web Application" selects the in-page parsing path for POSTs. Page_Load
    /// resets it to empty on non-postback requests, which routes those POSTs to the
    /// ServiceManagement branch.
    /// </summary>
    private static String IsWebServiceOrApplication = "";

    public cdata()
    {
        // Page_Load is wired by hand here rather than through auto event wire-up; all request
        // handling starts from it.
        this.Load += new EventHandler(Page_Load);
    }

    /// <summary>
    /// Appends one line to ErrorFiles\EncryptedLogsData.txt under the application base directory.
    /// Any exception, such as a missing folder, is swallowed so that logging can never fail a
    /// request.
    /// </summary>
    private static void WriteErrorText1( string str)
    {
        string filename = System.AppDomain.CurrentDomain.BaseDirectory + "\\ErrorFiles\\EncryptedLogsData.txt";
        try
        {
            // Opening with append set to true adds to the end of the file and creates it if it
            // does not exist.
            System.IO.StreamWriter sw = Microsoft.VisualBasic.FileIO.FileSystem.OpenTextFileWriter(filename, true);
            sw.WriteLine(str);
            sw.Close();
        }
        catch (Exception ex)
        {
        }
    }
    /// <summary>
    /// Handles a POST that carries a Stamp value: it reads the whole body, then dispatches on the
    /// table query value. ATTLOG bodies go to AddMonthwiseDeviceLogs and OPERLOG bodies go to
    /// AddDeviceOperationLogs. On success it writes "OK\r" and ends the response itself, so control
    /// does not return to Page_Load.
    /// </summary>
    public void UpdateLogs()
    {
        string SerialNo = Request.QueryString["SN"];
        ErrorObj objErrorObj = new ErrorObj();
        string strez = "";

        // The body length is taken from the stream and narrowed to int; the buffer below is sized
        // from it.
        int total_bytes = (int)Request.InputStream.Length;
        // A stream length that differs from Content-Length is treated as a broken upload.
        // Response.End stops the page at once by raising ThreadAbortException, so no reading
        // happens after this point.
        if ((Request.InputStream.Length != Request.ContentLength))
        {
            Working = false;
            Response.Write("Error Occured\r");
            Response.Flush();
            Response.End();
        }

        byte[] bytes = new byte[total_bytes];
        int total_read = 0;
        // Reads in chunks of at most 2048 bytes. i starts at 1 so the first pass always runs, and
        // the loop stops when the buffer is full or Read returns 0. For example, a 5000-byte body
        // is read as 2048, 2048 and then 904 bytes.
        for (int i = 1; (total_read < total_bytes) & (!(i == 0)); total_read += i)
        {
            i = Request.InputStream.Read(bytes, total_read, Math.Min(2048, total_bytes - total_read));
        }

        //********** Reading from the Request object complete **********
        if (total_read == 0)
        {
            // An empty body only clears the flag; the "OK\r" reply is then written by Page_Load
            // after this method returns.
            Working = false;
        }
        else
        {
            int total_lines = Request.ContentLength;
            // ASCII decoding turns every byte above 127 into '?', so non-ASCII user names or codes
            // do not survive this step.
            string strData = System.Text.Encoding.ASCII.GetString(bytes);

            // NameValueCollection.GetKey(1) needs at least two query keys; with only SN present it
            // throws ArgumentOutOfRangeException.
            string f = Request.QueryString.GetKey(1);
            {
                string table = Request.QueryString["table"];
                // Table values other than ATTLOG and OPERLOG match no case, so the body is dropped
                // and the device still receives "OK\r".
                switch (table)
                {
                    case "ATTLOG":
                        string strTransStamp = Request.QueryString["Stamp"];
                        global::System.Boolean isDirty = false;
                        bool IsErrorOccured = false;
                        objErrorObj = new ErrorObj();

                        int DeviceID = 0;
                        // A successful lookup that yields DeviceID 0 skips the insert but still
                        // replies OK. A failed lookup redirects.
                        if (GetDeviceIdBySerialNumber(SerialNo, ref DeviceID))
                        {
                            if (DeviceID > 0)
                            {
                                //**********Add Data into Database **********
                                if (AddMonthwiseDeviceLogs(DeviceID, strData, ref isDirty, ref IsErrorOccured, SerialNo))
                                {
                                    // The stored transaction stamp moves forward only when the
                                    // library reported through isDirty that rows were written. A
                                    // failed stamp update redirects, and the device then gets no
                                    // OK.
                                    if (isDirty && !UpdateDeviceTransactionStamp(SerialNo, strTransStamp))
                                    {
                                        Working = false;
                                        // Response.Redirect with a single argument ends the
                                        // response, so nothing after a redirect in this method
                                        // runs, including the OK reply.
                                        Response.Redirect("aaaaaaaaaaa.aspx");
                                    }
                                }
                                else
                                {
                                    Working = false;
                                    Response.Redirect("aaaaaaaaaaa.aspx");
                                }
                            }
                        }
                        else
                        {
                            Working = false;
                            Response.Redirect("aaaaaaaaaaa.aspx");
                        }
                        strez = "OK:1\r";
                        break;
                    case "OPERLOG":
                        string strOpStamp = Request.QueryString["OpStamp"];
                        if (!AddDeviceOperationLogs(strData, SerialNo))
                        {
                            Working = false;
                            Response.Redirect("aaaaaaaaaaa.aspx");
                        }
                        strez = "OK:1\r";
                        break;
                }
            }

            Working = false;
            //********** Send Response **********
            Response.Write("OK\r");
            Response.Flush();
            Response.End();
        }
    }
    /// <summary>
    /// Handles a POST that carries an OpStamp value. It reads the body the same way UpdateLogs
    /// does, then runs three steps in order: it records OPLOG lines, applies user, fingerprint and
    /// delete lines, and stores the OpStamp. Because the stamp is stored last, it is advanced only
    /// after both earlier steps succeed.
    /// </summary>
    public void UpdateOperations()
    {
        string SerialNo = Request.QueryString["SN"];
        ErrorObj objErrorObj = new ErrorObj();
        string strez = "";

        //********** Start reading from the Request object **********
        int total_bytes = (int)Request.InputStream.Length;
        if ((Request.InputStream.Length != Request.ContentLength))
        {
            Working = false;
            Response.Write("Error Occured\r");
            Response.Flush();
            Response.End();
        }

        byte[] bytes = new byte[total_bytes];
        int total_read = 0;
        // This is the same chunked read as in UpdateLogs: at most 2048 bytes per Read, stopping
        // when the buffer is full or a Read returns 0.
        for (int i = 1; (total_read < total_bytes) & (!(i == 0)); total_read += i)
        {
            i = Request.InputStream.Read(bytes, total_read, Math.Min(2048, total_bytes - total_read));
        }
        //********** Reading from the Request object complete **********
        if (total_read == 0)
        {
            // An empty body writes nothing here; Page_Load sends "OK\r" after this method returns.
            Working = false;
        }
        else
        {
            int total_lines = Request.ContentLength;
            string strData = System.Text.Encoding.ASCII.GetString(bytes);

            string f = Request.QueryString.GetKey(1);

            //********** Add Data into Database **********
            string strOprStamp = Request.QueryString["OpStamp"];

            // The full body is scanned once for OPLOG lines and once more in ExecuteOperation
            // below, so a body may mix operation records with user and fingerprint lines.
            if (!AddDeviceOperationLogs(strData, SerialNo))
            {
                Working = false;
                Response.Redirect("aaaaaaaaaaa.aspx");
            }

            // Strings.Mid is 1-based, so this takes the first eight characters of the body.
            string strOperationType = Strings.Mid(strData, 1, 8);
            if (!ExecuteOperation(SerialNo, strData))
            {
                Working = false;
                Response.Redirect("aaaaaaaaaaa.aspx");
            }

            objErrorObj = new ErrorObj();
            // The OpStamp comes straight from the query string and is passed to the library as
            // text, with no parsing.
            if (UpdateDeviceOpStamp(SerialNo, strOprStamp))
            {
            }
            else
            {
                Working = false;
                Response.Redirect("aaaaaaaaaaa.aspx");
            }


            strez = "OK:1\r";
            Working = false;
            //********** Send Response **********
            Response.Write("OK\r");
            Response.Flush();
            Response.End();
        }

    }
    /// <summary>
    /// Converts bytes from code page 936 into UTF-8 bytes, then decodes those into a string. The
    /// result is the same text the code-page bytes represent, now held as a .NET string.
    /// </summary>
    public string GB2312ToUTF8(byte[] toConv)
    {
        System.Text.Encoding utf8, gb2312;
        utf8 = System.Text.Encoding.UTF8;
        gb2312 = System.Text.Encoding.GetEncoding(936);
        byte[] gb = toConv;
       byte[] utf8Bytes=System.Text.Encoding.Convert(gb2312, utf8, gb);
        string s = System.Text.Encoding.UTF8.GetString(utf8Bytes);
        return s;

    }
    /// <summary>
    /// Records each OPLOG line of a body through the library. Returns false at the first line whose
    /// insert reports an error other than a primary-key clash; duplicate rows are passed over.
    /// </summary>
    public bool AddDeviceOperationLogs(string strdata, string SerialNo)
    {
        int i = 0;
        eTimeTrackLiteLibrary.Data.Common.ErrorObj objErrorObj = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
        int OperationID = 0;
        string strDeviceUser = "";
        string OperationTime = "";

        //***Normalize Line Break			
        strdata = strdata.Replace("\n", "\r\n");
        string[] datalist = strdata.Split('\r');

        for (i = 0; i < (datalist.Length - 1); i++)
        {
            string[] rowdata = datalist[i].Split('\t');
            // Contains rather than StartsWith matters here, because every line after the first
            // begins with the leftover '\n' from the split.
            if (rowdata[0].Contains("OPLOG"))
            {
                // The operation number is whatever follows "OPLOG " in the first tab field; for
                // example, "OPLOG 4" gives 4.
                OperationID = Conversions.ToInteger(rowdata[0].Replace("OPLOG ", ""));
                // The third tab field is the operation time, re-emitted as yyyy-MM-dd HH:mm:ss. A
                // value that cannot be parsed as a date throws, and nothing here catches it.
                OperationTime = Conversions.ToDate(rowdata[2]).ToString("yyyy-MM-dd HH:mm:ss");

                DeviceManagement.AddDeviceOperationLogs(OperationID, OperationTime, SerialNo, ref objErrorObj);

                // On failure the error log receives the failing line and the whole body, joined by
                // "/".
                if (ErrorOccured(objErrorObj, datalist[i] + "/" + strdata))
                {
                    return false;
                }
            }
        }
        return true;

    }
    /// <summary>
    /// Stores the server's current local time as the device's last ping. Any non-empty error
    /// message from the library counts as failure.
    /// </summary>
    public bool UpdateDeviceLastPing(string SerialNumber)
    {
        eTimeTrackLiteLibrary.Data.Common.ErrorObj objErrorObj = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
        string LastPinque = DateAndTime.Now.ToString("yyyy-MM-dd HH:mm:ss");
        DeviceManagement.UpdateDeviceLastPingBySerialNumber(SerialNumber, ref LastPinque, ref objErrorObj);
        if (objErrorObj.Message != "")
        {
            return false;
        }
        else
        {
            objErrorObj = null;
            return true;
        }
    }
    /// <summary>
    /// Returns true exactly when the library leaves the error message empty. The stamp is passed by
    /// reference, so the library may change the caller's copy.
    /// </summary>
    public bool UpdateDeviceTransactionStamp(string SerialNumber, string TransactionStamp)
    {
        eTimeTrackLiteLibrary.Data.Common.ErrorObj objErrorObj = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
        DeviceManagement.UpdateDeviceTransactionStampBySerialNumber(SerialNumber, ref TransactionStamp, ref objErrorObj);
        if (objErrorObj.Message != "")
        {
            return false;
        }
        else
        {
            return true;
        }
    }
    /// <summary>
    /// Works the same way as UpdateDeviceTransactionStamp, but for the operation stamp: success
    /// means the library left no error message.
    /// </summary>
    public bool UpdateDeviceOpStamp(string SerialNumber, string OpStamp)
    {
        ErrorObj objErrorObj = new ErrorObj();
        DeviceManagement.UpdateDeviceOpStampBySerialNumber(SerialNumber,ref OpStamp,ref objErrorObj);
        if (objErrorObj.Message != "")
        {
            return false;
        }
        else
        {
            return true;
        }
    }
    /// <summary>
    /// Only DeviceId and the error message reach the caller. The time zone, host address and mode
    /// values that the library fills are discarded, and their "0" and empty starting values are
    /// just initial values for the reference parameters.
    /// </summary>
    public bool GetDeviceIdBySerialNumber(string SerialNumber, ref int DeviceId)
    {
        eTimeTrackLiteLibrary.Data.Common.ErrorObj objErrorObj = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
        string DeviceTimeZone = "0";
        string HostAddress = "0";
        string WebServiceOrApplication = "";
        DeviceManagement.GetDeviceIdBySerialNumber(SerialNumber, ref DeviceId,ref DeviceTimeZone, ref HostAddress, ref objErrorObj, ref WebServiceOrApplication);
        if (objErrorObj.Message != "")
        {
            return false;
        }
        else
        {
            return true;
        }
    }
    /// <summary>
    /// Parses a tab-separated attendance body line by line and inserts each row. A row has the user
    /// code in field 0, the time in field 1, the status in field 2 and an optional work code in
    /// field 4. The method returns false at the first library error, at a failed employee lookup,
    /// or on any exception.
    /// </summary>
    public bool AddDeviceLogs(int DeviceId, string strData,ref bool IsErrorOccured)
    {
        //***Normalize Line Break			
        strData = strData.Replace("\n", "\r\n");
        string[] datalist = strData.Split('\r');
        int i = 0;
        try
        {
            for (; i < datalist.Length-1; i++)
            {
                bool isduplicate = false;
                datalist[i] = datalist[i].Replace("\t", "\t");
                string[] rowdata = datalist[i].Split('\t');
                string status = "";
                eTimeTrackLiteLibrary.Data.Master.DeviceLogs objDeviceLogs = new eTimeTrackLiteLibrary.Data.Master.DeviceLogs();
                eTimeTrackLiteLibrary.Data.Common.ErrorObj objErrorObj = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
                objDeviceLogs.DeviceEmpCode = Strings.Trim(rowdata[0]);
                // Remove unwanted \n from eContact Version:- 14.0.0.0 Issue:- Enrolled UserCode having \n, which is preventing it to recognize UserCode.
                objDeviceLogs.DeviceEmpCode = objDeviceLogs.DeviceEmpCode.Replace("\n", "");
                // The log time is normalised to yyyy-MM-dd HH:mm:ss; an unparseable time throws
                // into the outer catch.
                objDeviceLogs.LogDateInString = (Conversions.ToDate(rowdata[1])).ToString("yyyy-MM-dd HH:mm:ss");
                status = rowdata[2];
                // A status that is not numeric throws here and aborts the rest of the body through
                // the outer catch.
                objDeviceLogs.PunchDirectionId = Conversions.ToInteger(status);
                // Only status "0" counts as "in"; every other value, such as "1" or "4", is stored
                // as "out".
                if (status == "0")
                {
                    objDeviceLogs.DeviceDirection = "in";
                }
                else
                {
                    objDeviceLogs.DeviceDirection = "out";
                }

                // Rows without a fifth field throw IndexOutOfRangeException, which this catch
                // turns into work code "0".
                try
                {
                    objDeviceLogs.WorkCode = Strings.Trim(rowdata[4]);
                }
                catch (Exception ex)
                {
                    objDeviceLogs.WorkCode = "0";
                }

                objDeviceLogs.DeviceId = DeviceId;
                // The download time is kept only to the minute.
                objDeviceLogs.DownloadDate = DateAndTime.Now.ToString("yyyy-MM-dd HH:mm");
                DeviceManagement.AddDeviceLogsForWeb(objDeviceLogs, ref objErrorObj);

                if (ErrorOccured(objErrorObj, datalist[i] + "/" + strData))
                {
                    return false;
                }

                if (objErrorObj.Message == "duplicate")
                {
                    isduplicate = true;
                }

                objErrorObj = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
                int EmployeeId = 0;
                string empCode = objDeviceLogs.DeviceEmpCode;
                int IsMachineCodeOriginal = 1;
                int EmployeeNo = 0;
                string CompanyCode = "";
                string EmployeeName = Convert.ToString(0);
                string EmployeeCode = "";
                int ResultCount = 0;
                // The lookup result is used only to check for an error; the employee id and code
                // it returns are not read later in this loop.
                DeviceManagement.getEmployeeIdbyDeviceCodeForWeb(empCode,IsMachineCodeOriginal, ref EmployeeId, ref objErrorObj, ref EmployeeNo, CompanyCode, EmployeeName, ref EmployeeCode, ref ResultCount);

                if (objErrorObj.Message != "")
                {
                    return false;
                }

                // Parallel Database Version:- 5.5.0.1
                if (((eTimeTrackLiteLibrary.Data.Master.ParallelDatabaseDetails)ViewState["oParallelDatabaseDetails"]).IsParallelDatabaseDowload != 0 && Operators.ConditionalCompareObjectEqual(ViewState["ErrorMessage"], "", false))
                {
                    // The export runs only when the ViewState details enable parallel download and
                    // the ViewState error message is empty. A failed export stores a non-empty
                    // message there, so the remaining rows in the same call are not exported.
                    UploadLogsToParallelDatabase(objDeviceLogs);
                }
                // Parallel Database Version:- 5.5.0.1
            }
        }
        catch (Exception ex)
        {
            // The failing row index i is still in scope, so the log shows the exact line that
            // threw as well as the whole body.
            eTimeTrackLiteLibrary.Data.Common.ErrorObj objErrorObj = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
            objErrorObj.Message = "AddDeviceLogsToDB: " + ex.Message;
            ErrorOccured(objErrorObj, datalist[i] + "/" + strData);
            return false;
        }

        return true;
    }
    /// <summary>
    /// Hands the whole body to the library in one call, together with the shared parallel-database
    /// details. The body is passed by reference, so the text logged on error is whatever the
    /// library leaves in strData. A primary-key error still counts as success, so a re-sent batch
    /// of rows that already exist is not reported as a failure.
    /// </summary>
    public bool AddMonthwiseDeviceLogs(int DeviceId, string strData,ref bool isDirty, ref bool IsErrorOccured, string SerialNo)
    {
        eTimeTrackLiteLibrary.Data.Common.ErrorObj objErrorObj = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
        DeviceManagement.AddDeviceLogsForWebMonthwise(DeviceId,ref strData, ref isDirty, ref objErrorObj, oParallelDatabaseDetails, SerialNo);
        if (objErrorObj.Message != "")
        {
            ErrorOccured(objErrorObj, strData);
            if (objErrorObj.Message.Contains("PRIMARY KEY"))
            {
                return true;
            }
            return false;
        }
        else
        {
            return true;
        }
    }
    // Parallel Database Version:- 5.5.0.1
    public void GetParallelDatabaseExportDetails()
    {
        // Loads the parallel-database settings into the static fields, replacing them for every
        // request. If the library throws, the exception is swallowed and the previous values stay
        // in place.
        eTimeTrackLiteLibrary.Data.Master.ParallelDatabaseDetails objParallelDatabaseDetails = new eTimeTrackLiteLibrary.Data.Master.ParallelDatabaseDetails();
        eTimeTrackLiteLibrary.Data.Common.ErrorObj objErrorObj = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
        try
        {
            DeviceManagement.GetParallelDatabaseDetailsForWeb(ref objParallelDatabaseDetails, ref objErrorObj);

            oParallelDatabaseDetails = objParallelDatabaseDetails;
            ErrorMessage = objErrorObj.Message;
        }
        catch (Exception ex)
        {
        }
    }
    /// <summary>
    /// Builds one INSERT and one existence-check SELECT from the configured column names; an empty
    /// column name leaves that column out. The value list is written in the same order as the
    /// column list. The method then decrypts the stored password, builds a connection string for
    /// the configured database type, and passes all three strings to the library. The outcome is
    /// stored in ViewState["ErrorMessage"].
    /// </summary>
    public void UploadLogsToParallelDatabase(eTimeTrackLiteLibrary.Data.Master.DeviceLogs objDeviceLogs)
    {
        // Cleared first, so the message left at the end describes only this row.
        ViewState["ErrorMessage"] = "";
        string InsertSql = "";
        // Remove unwanted '0' from sql insert
        if ((objDeviceLogs.DeviceEmpCode.Length == 9))
        {
            objDeviceLogs.DeviceEmpCode = objDeviceLogs.DeviceEmpCode.Substring(1);
        }

        eTimeTrackLiteLibrary.Data.Master.ParallelDatabaseDetails objParallelDatabaseDetails = ((eTimeTrackLiteLibrary.Data.Master.ParallelDatabaseDetails)ViewState["oParallelDatabaseDetails"]);
        try
        {
            // The employee code and work code are written into the statement without quotes, so
            // each must consist of ASCII digits only. Anything else raises FormatException, and
            // the catch records it.
            if (objParallelDatabaseDetails.EmployeeCode != "" && !IsNumericCode(objDeviceLogs.DeviceEmpCode))
            {
                throw new FormatException("Employee code is not numeric: " + objDeviceLogs.DeviceEmpCode);
            }
            if (objParallelDatabaseDetails.WorkCode != "" && !IsNumericCode(objDeviceLogs.WorkCode))
            {
                throw new FormatException("Work code is not numeric: " + objDeviceLogs.WorkCode);
            }
            InsertSql = "Insert Into " + objParallelDatabaseDetails.TableName + "(";
            // The check query gets its WHERE clause from the employee-code column; the date and
            // time conditions after it are appended with " and ".
            string checkSql = "Select 1 from " + objParallelDatabaseDetails.TableName;
            eTimeTrackLiteLibrary.Data.Common.ErrorObj objErrorObj = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();

            if (objParallelDatabaseDetails.EmployeeCode != "")
            {
                InsertSql = InsertSql + objParallelDatabaseDetails.EmployeeCode + ",";

                // The employee code is placed unquoted, which relies on the digit check above.
                checkSql = checkSql + " where " + objParallelDatabaseDetails.EmployeeCode + "=" + objDeviceLogs.DeviceEmpCode;
            }
            if (objParallelDatabaseDetails.LogDateTime != "")
            {
                InsertSql = InsertSql + objParallelDatabaseDetails.LogDateTime + ",";
                // Each date column is formatted with its own configured format string, and the
                // insert below uses the same format so that the check matches the row it would
                // write.
                checkSql = checkSql + " and " + objParallelDatabaseDetails.LogDateTime + "='" + Conversions.ToDate(objDeviceLogs.LogDateInString).ToString(objParallelDatabaseDetails.LogDateTimeFormat) + "'";
            }
            if (objParallelDatabaseDetails.LogDate != "")
            {
                InsertSql = InsertSql + objParallelDatabaseDetails.LogDate + ",";
                checkSql = checkSql + " and " + objParallelDatabaseDetails.LogDate + "='" + Conversions.ToDate(objDeviceLogs.LogDateInString).ToString(objParallelDatabaseDetails.LogDateFormat) + "'";
            }
            if (objParallelDatabaseDetails.LogTime != "")
            {
                InsertSql = InsertSql + objParallelDatabaseDetails.LogTime + ",";
                checkSql = checkSql + " and " + objParallelDatabaseDetails.LogTime + "='" + Conversions.ToDate(objDeviceLogs.LogDateInString).ToString(objParallelDatabaseDetails.LogTimeFormat) + "'";
            }
            // Direction, work code and reserved fields appear only in the insert, never in the
            // existence check.
            if (objParallelDatabaseDetails.Direction != "")
            {
                InsertSql = InsertSql + objParallelDatabaseDetails.Direction + ",";
            }
            if (objParallelDatabaseDetails.WorkCode != "")
            {
                InsertSql = InsertSql + objParallelDatabaseDetails.WorkCode + ",";
            }
            // The non-short-circuit & still requires both conditions: the reserved field must be
            // enabled and must have a column name.
            if (objParallelDatabaseDetails.IsReservedField1 != 0 & objParallelDatabaseDetails.ReservedField1 != "")
            {
                InsertSql = InsertSql + objParallelDatabaseDetails.ReservedField1 + ",";
            }
            if (objParallelDatabaseDetails.IsReservedField2 != 0 & objParallelDatabaseDetails.ReservedField2 != "")
            {
                InsertSql = InsertSql + objParallelDatabaseDetails.ReservedField2 + ",";
            }
            // Drops the trailing comma; for example, "Insert Into T(Emp,Dt," becomes "Insert Into
            // T(Emp,Dt". If no column is configured, LastIndexOf returns -1 and Remove throws,
            // which the catch records as an export error.
            InsertSql = InsertSql.Remove(InsertSql.LastIndexOf(","));
            InsertSql += ") ";
            InsertSql += "Values(";
            // The values must follow the column order above exactly, because the statement names
            // no column-to-value pairing apart from position.
            if (objParallelDatabaseDetails.EmployeeCode != "")
            {
                InsertSql = InsertSql + objDeviceLogs.DeviceEmpCode + ",";
            }
            if (objParallelDatabaseDetails.LogDateTime != "")
            {
                InsertSql = InsertSql + "'" + Conversions.ToDate(objDeviceLogs.LogDateInString).ToString(objParallelDatabaseDetails.LogDateTimeFormat) + "',";
            }
            if (objParallelDatabaseDetails.LogDate != "")
            {
                InsertSql = InsertSql + "'" + Conversions.ToDate(objDeviceLogs.LogDateInString).ToString(objParallelDatabaseDetails.LogDateFormat) + "',";
            }
            if (objParallelDatabaseDetails.LogTime != "")
            {
                InsertSql = InsertSql + "'" + Conversions.ToDate(objDeviceLogs.LogDateInString).ToString(objParallelDatabaseDetails.LogTimeFormat) + "',";
            }
            if (objParallelDatabaseDetails.Direction != "")
            {
                string strSql = "";
                // Direction "in" maps to the configured InValue; any other direction maps to
                // OutValue, written as a quoted literal.
                InsertSql = InsertSql + "'" + Convert.ToString(((objDeviceLogs.DeviceDirection == "in")
               ? objParallelDatabaseDetails.InValue : objParallelDatabaseDetails.OutValue) + "',");
            }
            if (objParallelDatabaseDetails.WorkCode != "")
            {
                InsertSql = InsertSql + objDeviceLogs.WorkCode + ",";
            }
            if (objParallelDatabaseDetails.IsReservedField1 != 0 & objParallelDatabaseDetails.ReservedField1 != "")
            {
                // Reserved values are inserted as stored in the settings, without quotes, so any
                // quoting must already be part of the configured value.
                InsertSql = InsertSql + objParallelDatabaseDetails.ReservedField1Value + ",";
            }
            if (objParallelDatabaseDetails.IsReservedField2 != 0 & objParallelDatabaseDetails.ReservedField2 != "")
            {
                InsertSql = InsertSql + objParallelDatabaseDetails.ReservedField2Value + ",";
            }

            // This is the same trailing-comma removal as for the column list; at least one value
            // always exists here whenever the column list was non-empty.
            InsertSql = InsertSql.Remove(InsertSql.LastIndexOf(","));
            InsertSql += ") ";
            string connectionString = "";
            string ProviderType = "";
            string DatabasePass = objParallelDatabaseDetails.DatabasePassword;
            // The stored database password is decrypted with the library's Encryption64 routine;
            // the result is used only in the connection strings below.
            string FPRatio = eTimeTrackLiteLibrary.Utilities.Encryption64.Decrypt(DatabasePass, "ENCRYPTION_KEY_PLACEHOLDER");

            // For Oracle, the OLE DB data source is an inline connect descriptor built from the
            // server, port and service name.
            if (objParallelDatabaseDetails.DatabaseType == "Oracle")
            {
                ProviderType = "OraOLEDB.Oracle";
                string connectString = "(DESCRIPTION=(ADDRESS_LIST=(ADDRESS=(PROTOCOL=TCP)(HOST=" + objParallelDatabaseDetails.ServerName + ")(PORT=" + objParallelDatabaseDetails.Port + ")))(CONNECT_DATA=(SERVICE_NAME=" + objParallelDatabaseDetails.Service + ")))";
                connectionString = "Provider=" + ProviderType + ";User ID= " + Strings.Trim(objParallelDatabaseDetails.DatabaseUserName) + ";password= " + FPRatio + ";Data Source= " + connectString + "";
            }
            else if (objParallelDatabaseDetails.DatabaseType == "MS SQL Server")
            {
                // An empty database user name selects integrated Windows security; any other name
                // uses uid and password.
                string WindowsAuthentication = (Convert.ToString((objParallelDatabaseDetails.DatabaseUserName == "")
               ? "Windows Authentication" : "SQL Server Authentication"));
                String SqlProviderType = "sqloledb";
                // The library may replace the default "sqloledb" provider through the reference
                // parameter before it is used in either SQL Server connection string.
                eTimeTrackLiteLibrary.Utilities.CommonFunctions.GetSQLProviderType(ref SqlProviderType);
                string strProvType = SqlProviderType;
                if (WindowsAuthentication != "Windows Authentication")
                {
                    ProviderType = strProvType;
                    connectionString = "Provider=" + ProviderType + ";Server=" + objParallelDatabaseDetails.ServerName + ";database=" + objParallelDatabaseDetails.DatabaseName + ";uid=" + objParallelDatabaseDetails.DatabaseUserName + ";password=" + FPRatio + "";
                }
                else
                {
                    ProviderType = strProvType;
                    connectionString = "Provider=" + ProviderType + ";Server=" + objParallelDatabaseDetails.ServerName + ";database=" + objParallelDatabaseDetails.DatabaseName + ";Integrated Security  = true;Integrated Security  = sspi";
                }
            }
            else if (objParallelDatabaseDetails.DatabaseType == "My Sql")
            {
                // For MySQL an ODBC-style string is built. Any DatabaseType other than the three
                // names checked leaves connectionString empty, and the library receives it that
                // way.
                connectionString = "DRIVER={MySQL ODBC 5.1 Driver};SERVER=" + objParallelDatabaseDetails.ServerName + ";Port=" + objParallelDatabaseDetails.Port + ";DATABASE=" + objParallelDatabaseDetails.DatabaseName + ";UID=" + objParallelDatabaseDetails.DatabaseUserName + ";PASSWORD="+ FPRatio + ";";

            }
            objErrorObj.Message = "";

            // MySQL goes through its own library method; every other type, including unrecognised
            // ones, uses the OLE DB path.
            if (objParallelDatabaseDetails.DatabaseType == "My Sql")
            {
                DeviceManagement.AddDeviceLogsToParallelMySqlDatabase(InsertSql, checkSql, connectionString, ref objErrorObj);
            }
            else
            {
                DeviceManagement.AddDeviceLogsToParallelDatabase(InsertSql, checkSql, connectionString, ref objErrorObj);
            }


            ViewState["ErrorMessage"] = objErrorObj.Message;
        }
        catch (Exception ex)
        {
            // Any exception, including a failed digit check, is stored for the caller's gate and
            // logged against the device serial number. The log includes the INSERT text as far as
            // it had been built.
            ViewState["ErrorMessage"] = ex.Message;
            eTimeTrackLiteLibrary.Data.Common.ErrorObj objErrorObj = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
            string SerialNumber = Request.QueryString["SN"];
            string strError = "Parallel Database export Error:- " + ex.Message;
            string strData = InsertSql;
            string TransStamp = DateAndTime.Now.ToString("yyyy-MM-dd HH:mm");
            DeviceManagement.AddDeviceErrorMessage(SerialNumber, strError, strData, TransStamp, ref objErrorObj);
        }
    }
    /// <summary>
    /// Accepts only a non-empty string of ASCII digits: "0042" passes, while "", "-5", "12a" and
    /// full-width digits fail.
    /// </summary>
    private static bool IsNumericCode(string value)
    {
        if (string.IsNullOrEmpty(value))
        {
            return false;
        }
        foreach (char c in value)
        {
            if (c < '0' || c > '9')
            {
                return false;
            }
        }
        return true;
    }
    // Parallel Database Version:- 5.5.0.1
    public void SendOptionsToDevice(string SerialNumber, string PushVersion)
    {
        // Writes the option block returned for a GET. Each option is one "name=value" line ending
        // in "\r", and the block ends with an empty line. Stamps come from the library for this
        // serial number; the time zone keeps "330" unless the library replaces it. Any library
        // error redirects before anything is written.
        eTimeTrackLiteLibrary.Data.Common.ErrorObj objErrorObj = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
        eTimeTrackLiteLibrary.Data.Master.Device objDevice = new eTimeTrackLiteLibrary.Data.Master.Device();
        string TransactionStamp = "";
        string OpStamp = "";
        string PhotoStamp = "";
        string TimeZone = "330";
        DeviceManagement.GetDeviceTransactionStampAndOpStampAndTimeZoneBySerialNumber(SerialNumber, ref TransactionStamp,ref TimeZone, ref OpStamp, ref PhotoStamp, ref objErrorObj);

        if (ErrorOccured(objErrorObj, ""))
        {
            Response.Redirect("aaaaaaaaaaa.aspx");
        }

        string strOut = "GET OPTION FROM: " + SerialNumber + "\r";
        // A stored OpStamp of "0" forces the shorter reply format, whatever push version the
        // device reports.
        if (OpStamp == "0")
        {
            PushVersion = "";
        }

        // Without a push version the reply carries only Stamp, OpStamp and PhotoStamp. With one,
        // it also repeats the stamps under ATTLOGStamp and OPERLOGStamp, adds ATTPHOTOStamp, and
        // ends with a trailing "ok".
        if (PushVersion == "")
        {
            Response.Write("Stamp=" + TransactionStamp + "\r");
            Response.Write("OpStamp=" + OpStamp + "\r");
            Response.Write("PhotoStamp=" + PhotoStamp + "\r");
            Response.Write("ErrorDelay=60\r");
            Response.Write("Delay=60\r");
            Response.Write("TransTimes=18:20;18:25\r");
            Response.Write("TransInterval=1\r");
            Response.Write("TransFlag=111111101101\r");
            Response.Write("Realtime=1\r");
            Response.Write("TimeOut=60\r");
            // Adding TimeZone option feature
            Response.Write("TimeZone=" + TimeZone + "\r");
            Response.Write("Encrypt=0\r\r");
        }
        else
        {
            // A transaction stamp of "0" is sent back unchanged under both stamp names.
            if (TransactionStamp == "0")
            {
                Response.Write("Stamp=" + TransactionStamp + "\r");
                Response.Write("ATTLOGStamp=" + TransactionStamp + "\r");
                Response.Write("OpStamp=" + OpStamp + "\r");
                Response.Write("OPERLOGStamp=" + OpStamp + "\r");
            }
            else if (OpStamp == "0")
            {
                Response.Write("Stamp=9999\r");
                Response.Write("ATTLOGStamp=9999\r");
                Response.Write("OpStamp=" + OpStamp + "\r");
                Response.Write("OPERLOGStamp=" + OpStamp + "\r");
            }
            else
            {
                Response.Write("Stamp=" + TransactionStamp + "\r");
                Response.Write("ATTLOGStamp=" + TransactionStamp + "\r");
                Response.Write("OpStamp=" + OpStamp + "\r");
                Response.Write("OPERLOGStamp=" + OpStamp + "\r");
            }

            Response.Write("ATTPHOTOStamp=" + PhotoStamp + "\r");
            Response.Write("ErrorDelay=60\r");
            Response.Write("Delay=60\r");
            // The transfer times differ from the short format, 18:30 here against 18:25 above;
            // changing one format does not change the other.
            Response.Write("TransTimes=18:20;18:30\r");
            Response.Write("TransInterval=1\r");
            Response.Write("TransFlag=111111101101\r");
            Response.Write("TimeOut=60\r");
            // Adding TimeZone option feature
            Response.Write("TimeZone=" + TimeZone + "\r");
            Response.Write("Realtime=1\r");
            Response.Write("Encrypt=0\r\r");
            Response.Write("ok");
        }

        Response.Flush();//writes data to OutputStream Object for sending 
        Response.End();//stop the page execution and sends all other data
    }
    //return False if no error
    public bool ErrorOccured(eTimeTrackLiteLibrary.Data.Common.ErrorObj objErrorObj, string StrData)
    {
        // A primary-key clash counts as no error and is not logged. Any other non-empty message is
        // logged with the SN query value, the given data and a minute-precision time, and the
        // method returns true. The same ErrorObj is passed by reference to the logging call, so
        // its Message may change after logging.
        if (objErrorObj.Message.Contains("PRIMARY KEY"))
        {
            return false;
        }
        else if (objErrorObj.Message != "")
        {
            DeviceManagement.AddDeviceErrorMessage(Request.QueryString["SN"], objErrorObj.Message, StrData, (DateAndTime.Now).ToString("yyyy-MM-dd HH:mm"), ref objErrorObj);

            return true;
        }
        return false;
    }
    /// <summary>
    /// Splits an operation body into lines and sends each one to a handler chosen by a marker in
    /// its first tab field: "USER PIN", then "FP PIN", then "OPLOG 9", then "OPLOG 13". The checks
    /// run in that order, and a line that matches none of them is ignored. Each handler receives a
    /// single line, and the first handler failure stops the rest of the body.
    /// </summary>
    public bool ExecuteOperation(string SerialNumber,string strData)
    {
        //***Normalize Line Break			
        strData = strData.Replace("\n", "\r\n");
        string[] datalist = strData.Split('\r');
        int i = 0;
        // As in the other parsers, the piece after the final line break is skipped.
        for (; i < datalist.Length - 1; i++)
        {
            string[] rowdata = datalist[i].Split('\t');
            if (rowdata[0].Contains("USER PIN"))
            {
                if (!AddUsers(SerialNumber, datalist[i]))
                {
                    return false;
                }
            }
            else if (rowdata[0].Contains("FP PIN"))
            {
                if (!AddUserFPs(datalist[i]))
                {
                    return false;
                }
            }
            else if (rowdata[0].Contains("OPLOG 9"))
            {
                if (!DeleteUsersByUserpin(datalist[i]))
                {
                    return false;
                }
            }
            else if (rowdata[0].Contains("OPLOG 13"))
            {
                if (!DeleteAllUsers())
                {
                    return false;
                }
            }
        }
        return true;
    }
    public bool DeleteAllUsers()
    {
        eTimeTrackLiteLibrary.Data.Common.ErrorObj objErrorObj = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
        if (ErrorOccured(objErrorObj, ""))
        {
            return false;
        }
        else
        {
            return true;
        }
    }
    /// <summary>
    /// Applies one "USER PIN=" line to the matching employee. Field 0 holds the code and field 1
    /// holds "Name=". Password, card, group and privilege are found by key anywhere in the line, so
    /// their order does not matter. Codes the library does not recognise are skipped without error.
    /// </summary>
    public bool AddUsers(string SerialNo, string strData)
    {
        string privi = "";
        string password = "";
        string cardNo = "";
        string badgenumber = "";
        string groupID = "";
        int EmployeeId = 0;
        string strDeviceName = "9";
        System.Collections.ArrayList FPData = new System.Collections.ArrayList();

        //***Normalize Line Break			
        strData = strData.Replace("\n", "\r\n");
        string[] datalist = strData.Split('\r');
        int i = 0;
        string[] rowdata;
        try
        {
            for (; i < datalist.Length; i++)
            {
                // The split on '=' is used only to test the marker; the fields themselves come
                // from the tab split below.
                rowdata = datalist[i].Split('=');
                if (rowdata[0].Contains("USER PIN"))
                {
                    datalist[i] = datalist[i].Replace("\t", "\t");
                    string[] rawdata = datalist[i].Split('\t');
                    eTimeTrackLiteLibrary.Data.Master.Employee objEmployee = new eTimeTrackLiteLibrary.Data.Master.Employee();
                    eTimeTrackLiteLibrary.Data.Common.ErrorObj objErrorObj = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
                    objEmployee.DeviceCode = rawdata[0].Replace("USER PIN=", "");
                    // The stray line feed left by the line-break normalisation is removed before
                    // trimming, so the code matches stored device codes.
                    objEmployee.DeviceCode = Strings.Trim(objEmployee.DeviceCode.Replace("\n", ""));
                    objEmployee.EmployeeName = Strings.Trim(rawdata[1].Replace("Name=", ""));

                    int j = 0;
                    try
                    {
                        // Keys are tested in order, so a field containing both "Passwd=" and
                        // another key is treated as the password.
                        for (; j < rawdata.Length; j++)
                        {
                            if (rawdata[j].Contains("Passwd="))
                            {
                                password = rawdata[j].Replace("Passwd=", "");
                            }
                            else if (rawdata[j].Contains("Card="))
                            {
                                cardNo = rawdata[j].Replace("Card=", "");
                            }
                            else if (rawdata[j].Contains("Grp="))
                            {
                                groupID = rawdata[j].Replace("Grp=", "");
                            }
                            else if (rawdata[j].Contains("Pri="))
                            {
                                privi = rawdata[j].Replace("Pri=", "");
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                    }
                    int isPriChanged = 0;
                    int isDBPriChanged = 0;
                    int isDataExist = 0;
                    // The device's privilege is kept here. If the line has no "Pri=" field, privi
                    // stays empty and the integer conversion throws, and the outer catch logs
                    // that.
                    isPriChanged = Conversions.ToInteger(privi);

                    string empCode = objEmployee.DeviceCode;
                    int IsMachineCodeOriginal = 1;
                    int EmployeeNo = Conversions.ToInteger(privi);
                    string DBPri = Convert.ToString(isDBPriChanged);
                    string DataExist = Convert.ToString(isDataExist);
                    string EmployeeCode = "";
                    int ResultCount = 0;
                    EmployeeId = 0;
                    DeviceManagement.getEmployeeIdbyDeviceCodeForWeb(empCode,IsMachineCodeOriginal, ref EmployeeId, ref objErrorObj, ref EmployeeNo, DBPri, DataExist, ref EmployeeCode, ref ResultCount);
                    if (ErrorOccured(objErrorObj, datalist[i]+"/"+strData))
                    {
                        return false;
                    }
                    // A zero id means the code is unknown; the line is skipped rather than treated
                    // as a failure.
                    if (EmployeeId == 0)
                    {
                        continue;
                    }

                    privi = Convert.ToString(EmployeeNo);
                    //********** Save Employee **********
                    objErrorObj = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
                    // The group must be numeric, or the conversion throws into the outer catch.
                    // The fingerprint list is empty here, -1 is passed as the finger index, and
                    // the device name is the fixed value "9".
                    DeviceManagement.SaveEmployeeBioForWeb(EmployeeId, objEmployee.EmployeeName, password, cardNo, Conversions.ToInteger(groupID), FPData, badgenumber, strDeviceName, ref objErrorObj, -1);
                    // When the device privilege differs from the one the lookup returned, the
                    // device value wins. For example, device Pri=14 with stored 0 saves "14".
                    if ((isPriChanged != Conversions.ToInteger(privi)))
                    {
                        privi = Convert.ToString(isPriChanged);
                        DeviceManagement.SaveEmployeePrivilege(EmployeeId, privi, ref objErrorObj);
                    }
                    if (ErrorOccured(objErrorObj, datalist[i]+"/"+strData))
                    {
                        return false;
                    }
                }
            }
        }
        catch (Exception ex)
        {
            eTimeTrackLiteLibrary.Data.Common.ErrorObj objErrorObj = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
            objErrorObj.Message = "AddUser: " + ex.Message;
            ErrorOccured(objErrorObj, datalist[i]+"/"+strData);
            return false;
        }
        return true;
    }
    /// <summary>
    /// Applies one "FP PIN=" line to the matching employee. The fields are read by position: code,
    /// "FID=", "Size=", an unread fourth field, then "TMP=" holding the template text. Unknown
    /// codes are skipped; a lookup or save error, or any exception, returns false.
    /// </summary>
    public bool AddUserFPs(string strData)
    {
        eTimeTrackLiteLibrary.Data.Common.ErrorObj objErrorObj = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
        string privi = "";
        string password = "";
        string cardNo = "";

        int groupID = 0;
        string strDeviceName = "9";
        int EmployeeId = 0;
        //***Normalize Line Break			
        strData = strData.Replace("\n", "\r\n");
        string[] datalist = strData.Split('\r');
        int i = 0;

        string[] rowdata;
        string FPNumber = "";
        string FPString = "";
        string EmployeeName = "";
        string EmployeeCode = "";
        int FPRatio = 0;

        try
        {
            for ( ; i < datalist.Length; i++)
            {
                rowdata = datalist[i].Split('=');
                if (rowdata[0].Contains("FP PIN"))
                {
                    System.Collections.ArrayList FPData = new System.Collections.ArrayList();
                    eTimeTrackLiteLibrary.Data.Master.Employee objEmployee = new eTimeTrackLiteLibrary.Data.Master.Employee();
                    objErrorObj = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();

                    datalist[i] = datalist[i].Replace("\t", "\t");
                    string[] rawdata = datalist[i].Split('\t');
                    objEmployee.DeviceCode = rawdata[0].Replace("FP PIN=", "");
                    objEmployee.DeviceCode = Strings.Trim(objEmployee.DeviceCode.Replace("\n", ""));
                    FPNumber = rawdata[1].Replace("FID=", "");
                    // The Size value picks the device name passed to the library: a size below 700
                    // gives "9", and 700 or more gives "10". For example, 512 gives "9" and 1200
                    // gives "10".
                    FPRatio = Conversions.ToInteger(rawdata[2].Replace("Size=", ""));
                    if (FPRatio < 700)
                    {
                        strDeviceName = "9";
                    }
                    else
                    {
                        strDeviceName = "10";
                    }

                    FPString = rawdata[4].Replace("TMP=", "");

                    // The template travels as the single element of a new list, so each line saves
                    // exactly one template.
                    FPData.Add(FPString);
                    int EmployeeNo = 0;
                    int index = 0;
                    string empCode = objEmployee.DeviceCode;
                    int IsMachineCodeOriginal = 1;

                    string DBPri = Convert.ToString(index);
                    string DataExist = Convert.ToString(EmployeeNo);
                    string ECode = "";
                    int ResultCount = 0;
                    EmployeeId = 0;
                    DeviceManagement.getEmployeeIdbyDeviceCodeForWeb(empCode,IsMachineCodeOriginal, ref EmployeeId, ref objErrorObj, ref EmployeeNo, DBPri, DataExist, ref ECode, ref ResultCount);
                    if (ErrorOccured(objErrorObj, datalist[i]+"/"+strData))
                    {
                        return false;
                    }
                    if (EmployeeId == 0)
                    {
                        continue;
                    }

                    objErrorObj = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
                    EmployeeName = "";
                    //********** Save Employee **********
                    DeviceManagement.SaveEmployeeBioForWeb(EmployeeId, EmployeeName, password, cardNo, groupID, FPData, EmployeeCode, strDeviceName, ref objErrorObj, Conversions.ToInteger(FPNumber));
                    if (ErrorOccured(objErrorObj, datalist[i]+"/"+strData))
                    {
                        return false;
                    }
                }
            }
        }
        catch (Exception ex)
        {
            objErrorObj = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
            objErrorObj.Message = "AddUserFPs: " + ex.Message;
            ErrorOccured(objErrorObj, datalist[i]+"/"+strData);
            return false;
        }

        return true;
    }
    /// <summary>
    /// Looks up the user named in the fourth tab field of each non-empty line of the given text; a
    /// line with fewer than four fields throws, and nothing here catches it.
    /// </summary>
    public bool DeleteUsersByUserpin(string strData)
    {
        //***Normalize Line Break			
        strData = strData.Replace("\n", "\r\n");
        string[] datalist = strData.Split('\r');
        int i = 0;
        for (; i < datalist.Length; i++)
        {
            string[] rowdata = datalist[i].Split('\t');

            if (rowdata[0] != "")
            {
                eTimeTrackLiteLibrary.Data.Common.ErrorObj objErrorObj = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
                string empCode = Strings.Trim(rowdata[3]);
                int EmployeeId = 0;
                int IsMachineCodeOriginal = 1;
                int EmployeeNo =0;
                string DBPri = Convert.ToString(EmployeeNo);
                string DataExist = Convert.ToString(0);
                string ECode = "";
                int ResultCount = 0;
                DeviceManagement.getEmployeeIdbyDeviceCodeForWeb(empCode,IsMachineCodeOriginal, ref EmployeeId, ref objErrorObj, ref EmployeeNo, DBPri, DataExist, ref ECode, ref ResultCount);
                objErrorObj = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
                if (ErrorOccured(objErrorObj, datalist[i]+"/"+strData))
                {
                    return false;
                }
            }
        }

        return true;
    }
    protected void Page_Load(object sender, EventArgs e)
    {

        eTimeTrackLiteLibrary.Data.Common.ErrorObj objErrorObj = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
        //***Working would be True only while inserting records into the Database.
        //***so that if a device is not responding there is way that system is released after
        //***2 minutes.
        if (Math.Abs(DateAndTime.DateDiff(DateInterval.Minute, WorkingTime, DateAndTime.Now)) > 2)
        {
            // For example, with WorkingTime at 10:00 and a request at 10:03, the difference is 3
            // minutes, which exceeds 2, so the flag is cleared. Math.Abs also releases the flag if
            // the clock has moved backwards.
            Working = false;
        }

        // Each request starts with empty parallel-database details; this method does not load them
        // from the library.
        oParallelDatabaseDetails = new eTimeTrackLiteLibrary.Data.Master.ParallelDatabaseDetails();
        // The library's static CurrentURL is set to this request's full URL before any of the
        // library calls below.
        DatabaseConnection.CurrentURL = Request.Url.ToString();
        if (!IsPostBack)
        {
            IsWebServiceOrApplication = "";
        }

        //' to bring info text in one line for firefox
        Response.ContentType = "text/plain";
        eTimeTrackLiteLibrary.Data.Common.ErrorObj objOErrorObj = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
        //***Environment.NewLine is not supported in device so "\r" is used and @"\n" is not supported in 
        //***sysmetry evo device. so there are sevral places in this code where "\n" is beening Replaced by "\r"
        string SerialNo = Request.QueryString["SN"];
        // This is always true, so every request goes through the ping update below.
        bool needSendOptionsCommand = true;
       
        objOErrorObj = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
        if (needSendOptionsCommand)
        {
            // A failed ping update redirects before either the GET or the POST branch runs.
            if (!UpdateDeviceLastPing(SerialNo))
            {
                Response.Redirect("aaaaaaaaaaa.aspx");
            }

            if (Request.HttpMethod == "GET")
            {
                // ***** Handle the 'handshake' from the device *****
                //***stamp is a marker, updated from and to the device. It is used in pull operation, to 
                //***indicate how much data has been received
                //*** in pull operation, if time > Stamp and time < now, then its ngenerated new.

                //***OpStamp is the marker, last operation performed by the device		
                //***sent by device. updated from and to the device. 

                //***in case of adding users,its firat add the user from the device and update the OpStamp in the 
                //***Device and majorly not added


                string pushver = "";
                // A missing pushver leaves it empty, which selects the shorter option format.
                if (Request.QueryString["pushver"] != null)
                {
                    pushver = Request.QueryString["pushver"];
                }
                //****getting Data Start
                SendOptionsToDevice(SerialNo, pushver);

            }
            else if (Request.HttpMethod == "POST")
            {
                // ***** Data from the device, process it! *****
                //To Control Concurrency, some mechanism must be used. But if lock mechanism is used, the device 
                //gets response only when one is finished. Our aim is to make the device quicker.
                //so a flag 'working' is used, and one request comes, the others responds with bulsy and everybody 
                //is happy.
                if (IsWebServiceOrApplication == "Web Application")
                {
                    if (Working)
                    {
                        Response.Redirect("aaaaaaaaaaa.aspx");
                    }
                    else
                    {
                        // The flag and its time are set before the body is read, so the two-minute
                        // release above measures from the start of this work.
                        Working = true;
                        WorkingTime = DateAndTime.Now;

                        string strez = "";
                        int total_bytes = (int)Request.InputStream.Length;
                        if ((Request.InputStream.Length != Request.ContentLength))
                        {
                            Working = false;
                            Response.Write("Error Occured\r");
                            Response.Flush();
                            Response.End();
                        }
                        string filepath = "";
                        // Stamp takes precedence over OpStamp. When neither is present, the body
                        // is not read, and the device still receives "OK\r" below.
                        if (Request.QueryString["Stamp"] != null)
                        {
                            filepath = System.AppDomain.CurrentDomain.BaseDirectory + "\\DeviceInfo\\stamp_" + Request.QueryString["Stamp"].ToString() + "_" + SerialNo + "_" + DateAndTime.Now.ToString("yyyy_MM_dd_HH_mm_ss_fffffff") + ".txt";
                            UpdateLogs();
                        }
                        else if (Request.QueryString["OpStamp"] != null)
                        {
                            filepath = System.AppDomain.CurrentDomain.BaseDirectory + "\\DeviceInfo\\opstamp_" + Request.QueryString["OpStamp"].ToString() + "_" + SerialNo + "_" + DateAndTime.Now.ToString("yyyy_MM_dd_HH_mm_ss_fffffff") + ".txt";
                            UpdateOperations();
                        }
                        // This is reached only when the helper returned without ending the
                        // response (an empty body), or when no stamp was present.
                        Working = false;
                        //********** Send Response **********
                        Response.Write("OK\r");
                        Response.Flush();
                        Response.End();
                    }
                }
                else
                {
                    // This branch does not use the Working flag, so concurrent requests from
                    // different devices are all processed.
                    string strez = "";
                    int total_bytes = (int)Request.InputStream.Length;
                    if ((Request.InputStream.Length != Request.ContentLength))
                    {
                        Response.Write("Error Occured\r");
                        Response.Flush();
                        Response.End();
                    }

                    byte[] bytes = new byte[total_bytes];
                    int total_read = 0;
                    // This loop stops only when the buffer is full, relying on each Read returning
                    // more bytes.
                    while (total_read < total_bytes)
                    {
                        total_read += Request.InputStream.Read(bytes, total_read, Math.Min(2048, total_bytes - total_read));
                    }
                    int total_lines = Request.ContentLength;
                    string strData = System.Text.Encoding.ASCII.GetString(bytes);
                    try
                    {
                        string SettingsFilePath = "";
                        string FolderPath = System.AppDomain.CurrentDomain.BaseDirectory;
                        System.IO.DirectoryInfo objDirectoryInfo = new System.IO.DirectoryInfo(FolderPath);
                        // The wildcard can match several files, such as "OldSettings.txt", but
                        // only the one named exactly "Settings.txt" is used. If that file does not
                        // exist, the path stays empty.
                        System.IO.FileInfo[] SettingsFiles = objDirectoryInfo.GetFiles("*Settings.txt");
                        foreach (System.IO.FileInfo objFileInfo in SettingsFiles)
                        {
                            if (objFileInfo.Name == "Settings.txt")
                            {
                                SettingsFilePath = objFileInfo.FullName;
                            }
                        }

                        string FileName = "";
                        if (Request.QueryString["Stamp"] != null)
                        {
                            // The name joins the stamp, serial number and a timestamp with seven
                            // fractional-second digits. For example, Stamp 123 from SN ABC gives
                            // "stamp_123_ABC_" followed by that timestamp.
                            FileName = "stamp_" + Request.QueryString["Stamp"].ToString() + "_" + SerialNo + "_" + DateAndTime.Now.ToString("yyyy_MM_dd_HH_mm_ss_fffffff");
                            ServiceManagement.AddTransactionToDB(FileName, strData, SettingsFilePath, HttpContext.Current.Request.Url.ToString(), "");
                        }
                        else if (Request.QueryString["OpStamp"] != null)
                        {
                            FileName = "opstamp_" + Request.QueryString["OpStamp"].ToString() + "_" + SerialNo + "_" + DateAndTime.Now.ToString("yyyy_MM_dd_HH_mm_ss_fffffff");
                            // Operation bodies that contain "OPLOG" anywhere are not forwarded at
                            // all, and they still receive OK.
                            if (!strData.Contains("OPLOG"))
                            {
                                ServiceManagement.AddUsersToDB(FileName, strData, SettingsFilePath, HttpContext.Current.Request.Url.ToString(), "");
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        // Any exception from the file search or the forwarding calls redirects
                        // instead of replying OK.
                        Response.Redirect("aaaaaaaaaaa.aspx");
                    }
                    // This clears the shared details for every request, not only this one, until
                    // the next request replaces them.
                    oParallelDatabaseDetails = null;

                    //********** Send Response **********
                    Response.Write("OK\r");
                    Response.Flush();
                    Response.End();
                }
            }
        }
    }
}
