/*
 * Serves a mobile attendance app through ASMX web methods that return status strings or JSON text:
 * login checks, attendance punches with a geofence test, listings of attendance, punch, shift,
 * leave and OD records, and adding, updating and deleting leave and OD entries with notification
 * mail. Most methods first resolve LoginName to the caller's employee row, take EmployeeId and
 * CompanyId from it and load the caller's department list. Listings then build a filter string,
 * scoped either to the caller or to other employees in those departments, and map the returned
 * rows into EmployeeObj items. Writes must pass CanModifyEmployeeEntry, and approvals must also
 * pass CanApproveForEmployee, before anything is saved.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Web.Services;
using System.Web.Script.Serialization;
using System.Collections;
using System.Data;
using System.Drawing;
using System.Device.Location;
using System.IO;
using eTimeTrackLiteLibrary.Data.Master;
using eTimeTrackLiteLibrary.Manage;
using eTimeTrackLiteLibrary.Utilities;
using eTimeTrackLiteLibrary.Data.Common;
using eTimeTrackLiteLibrary.Data;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using Microsoft.VisualBasic;



namespace MobileWebService
{
	/// <summary>
	/// Apart from the static field below, each web method builds its own ErrorObj, DataSet and
	/// Employee objects. It usually replaces ErrorObj before a manager call, so a message left by
	/// an earlier call is not read as the failure of the next one.
	/// </summary>
	[WebService(Namespace = "http://tempuri.org/")]
	[WebServiceBinding(ConformsTo = WsiProfiles.BasicProfile1_1)]
	public class MobileAppService : System.Web.Services.WebService
	{

		/// <summary>
		/// Static, so one value is shared by every request in the application domain.
		/// GetParallelDatabaseExportDetails overwrites it after each fetch that does not throw, and
		/// leaves it unchanged when the fetch throws.
		/// </summary>
		static ParallelDatabaseDetails oParallelDatabaseDetails;

		#region "Service 1 X"

		/// <summary>
		/// Returns the text that CheckExistingUser puts into ss, followed by ':yes:Done' when the
		/// authenticated employee has at least one entry in EmployeeDepartmentList and ':no:Done'
		/// when it has none. A reply text of X with two departments gives 'X:yes:Done'. Bad
		/// credentials give 'Invalid UserName/Password'. The password is encrypted before the
		/// check, and the employee's MigrateToOtherCryptography flag decides which encryption is
		/// used.
		/// </summary>
		[WebMethod]
		public string CheckAuthorisedUser(string UserName, string UserPassword)
		{
			eTimeTrackLiteLibrary.Data.Common.ErrorObj objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();

			// ss receives the reply prefix from CheckExistingUser and is returned only on the
			// authorised path.
			string ss = "";
			Boolean isAuthorised = false;


			eTimeTrackLiteLibrary.Data.Master.Employee objEmployee = new eTimeTrackLiteLibrary.Data.Master.Employee();
			objEmployee.LoginName = UserName;
			// Fills objEmployee.MigrateToOtherCryptography for this LoginName. The value decides
			// below whether the password is hashed through the remote activation service or with
			// the local EncryptPassword routine.
			eTimeTrackLiteLibrary.Manage.EmployeeManagement.CheckForMigratedToOtherCryptography(ref objEmployee, ref objError);


			// A flag of 0 takes the remote-hash path. Any other value uses only the local
			// encryption in the else branch.
			if (objEmployee.MigrateToOtherCryptography == 0)
			{
				try
				{
					string mm = "";
					string otherencryptedpassword = "";
					// The remote call runs inside a try whose catch is empty. A timeout or network
					// failure therefore leaves LoginPassword unset, and the login check then runs
					// with that unset value.
					DeviceActivationReference.DeviceActivationCodeWebService ws = new DeviceActivationReference.DeviceActivationCodeWebService();
					// Timeout is given in milliseconds, so 10000 limits the remote call to ten
					// seconds.
					ws.Timeout = 10000;
					otherencryptedpassword = ws.GetEncryptedMD5Password(UserPassword, ref mm);

					// An empty reply means no hash was produced, and in that case neither password
					// field is set.
					if (otherencryptedpassword != "")
					{
						objEmployee.LoginPassword = otherencryptedpassword;
						// LoginNewPassword holds the locally encrypted form next to the remote
						// hash, so objEmployee carries both encodings of the same password into
						// CheckExistingUser.
						objEmployee.LoginNewPassword = eTimeTrackLiteLibrary.Utilities.EncryptPassword.getEncryptedPassword(UserPassword);
					}
				}
				catch (Exception exp) { }

			}
			else
			{
				// An empty password skips encryption, so LoginPassword keeps whatever value the
				// new Employee object started with.
				if (UserPassword != "")
				{
					objEmployee.LoginPassword = eTimeTrackLiteLibrary.Utilities.EncryptPassword.getEncryptedPassword(UserPassword);
				}
			}

			objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
			// Sets isAuthorised and writes the reply prefix into ss. objEmployee is passed by
			// reference, and the department lookup below reads that same object.
			eTimeTrackLiteLibrary.Manage.MobileServiceManagement.CheckExistingUser(UserName, objEmployee.LoginPassword, ref isAuthorised, ref objError, ref ss, ref objEmployee);

			if (isAuthorised)
			{
				objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();

				eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeeDepartmentsList(ref objEmployee, ref objError);

				if (objEmployee.EmployeeDepartmentList.Count > 0)
				{
					ss = ss + ":yes";
				}
				else
				{
					ss = ss + ":no";
				}

				return ss + ":Done";
			}
			else
			{
				return "Invalid UserName/Password";
			}
		}


		/// <summary>
		/// LoginName as input Returns EmployeeCode|||CurrentDateTime
		/// </summary>
		/// <param name="LoginName"></param>
		/// <returns>EmployeeCode|||CurrentDateTime</returns>
		[WebMethod]
		public string GetEmployeeDetailForQRCode(string LoginName)
		{

			// Returns the employee code and the server's current local time joined by '|||'; code
			// E7 gives 'E7|||' followed by the time in yyyy-MM-dd HH:mm:ss. When LoginName matches
			// no row, reading Rows[0] throws, the empty catch swallows it, and the method returns
			// an empty string.
			string varEmployeeDetails = "";
			eTimeTrackLiteLibrary.Data.Common.ErrorObj objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
			DataSet varDataset = new DataSet();

			eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeesDetailsByLoginName(LoginName, ref varDataset, ref objError);

			string sempcode = "";
			int i = 0;
			try
			{
				varEmployeeDetails = varDataset.Tables[0].Rows[0]["EmployeeCode"].ToString() + "|||" + DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss");

			}
			catch (Exception e) { }

			return varEmployeeDetails;
		}


		/// <summary>
		/// FileName in "20200129153023-000013.jpg" format
		/// Direction can be In or Out
		/// </summary>
		/// <param name="LoginName"></param>
		/// <param name="Direction"></param>
		/// <returns>Returns string success messsage "Success" or Error</returns>
		[WebMethod]
		public string MarkEmployeeAttendance(string LoginName, string Direction, string fileName, string Latitude, string Longitude, string PhotoBase64String, string LocationAddress)
		{
			// Records one attendance punch for the caller. It decodes the photo, looks up the
			// employee, checks the geofence when one is assigned, shifts the punch time by the
			// device time zone and hands everything to AddDeviceLogsForWebMonthwise. Returns
			// 'Success' or one of the fixed messages below.
			byte[] byteArray = null;
			try
			{
				// A null or malformed base64 string throws here, and the empty catch leaves
				// byteArray null, so the punch is still stored without photo bytes. An empty
				// string decodes to a zero-length array.
				byte[] imageBytes = Convert.FromBase64String(PhotoBase64String);

				byteArray = imageBytes;
			}
			catch (Exception exp) { }

			try
			{

				Boolean isValidEmployee = false;
				eTimeTrackLiteLibrary.Data.Common.ErrorObj objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
				DataSet varDataset = new DataSet();

				eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeesDetailsByLoginName(LoginName, ref varDataset, ref objError);

				string sempcode = "";
				string iempid = "";
				int i = 0;
				int GeofenceId = 0;
				// The four reads run in order inside one try, so a failure stops at the first bad
				// column. A missing row leaves all four at their defaults. A null GeofenceId (its
				// ToString is empty and Convert.ToInt32 rejects it) keeps the codes and id already
				// read and leaves GeofenceId at 0, which turns the geofence check off.
				try
				{
					sempcode = varDataset.Tables[0].Rows[0]["EmployeeCodeInDevice"].ToString();
					iempid = varDataset.Tables[0].Rows[0]["EmployeeCode"].ToString();
					i = Convert.ToInt32(varDataset.Tables[0].Rows[0]["EmployeeId"].ToString());
					GeofenceId = Convert.ToInt32(varDataset.Tables[0].Rows[0]["GeofenceId"].ToString());
				}
				catch (Exception e) { }

				bool isValidGeofenceLocation = false;

				// An empty device code is the only sign used here that LoginName matched no
				// employee.
				if (sempcode != "")
				{
					// Any exception inside this try is swallowed: unreadable or null Locations, a
					// point with fewer than three parts, or unparsable coordinates. Control then
					// continues to the log insert with isValidGeofenceLocation still false. Only a
					// scan that completes with no match returns the geofence error.
					try
					{

						// A GeofenceId of 0 means no geofence is assigned, and the punch is
						// accepted from any location.
						if (GeofenceId > 0)
						{
							isValidGeofenceLocation = false;
							Geofence objGeofence = new Geofence();
							objGeofence.GeofenceId = GeofenceId;

							GeofenceManagement.GetGeofenceDetailsById(ref objGeofence, ref objError);

							string strGeofenceLocation = objGeofence.Locations;
							// Locations holds points separated by ':', and each point is
							// 'latitude,longitude,allowedDistance'. For '10,20,100:11,21,50' the
							// loop tests two circles of radius 100 and 50 around the two points.
							// The first circle that contains the caller's position ends the scan.
							string[] strGeofenceLocationArray = strGeofenceLocation.Split(':');

							String strGeofenceValidityStatus = "Invalid";

							for (int k = 0; k <= strGeofenceLocationArray.Length - 1; k++)
							{

								string strGeofenceLatLongItem = strGeofenceLocationArray[k];

								string[] latLongStringArray = strGeofenceLatLongItem.Split(',');

								string GeofenceAllocatedLatitude = latLongStringArray[0].ToString();
								string GeofenceAllocatedLongitude = latLongStringArray[1].ToString();
								double GeofenceAllowedDistance = Convert.ToDouble(latLongStringArray[2].ToString());
								double distanceBetween = 0;

								// The caller's coordinates are parsed again on every pass, so an
								// unparsable Latitude or Longitude throws on the first point and
								// ends the whole check.
								GeoCoordinate CurrentLocation = new GeoCoordinate(Convert.ToDouble(Latitude), Convert.ToDouble(Longitude));
								GeoCoordinate AllowedLocation = new GeoCoordinate(Convert.ToDouble(GeofenceAllocatedLatitude), Convert.ToDouble(GeofenceAllocatedLongitude));

								// GeoCoordinate.GetDistanceTo returns the distance in metres, so
								// the allowed distance in Locations is compared as metres.
								distanceBetween = CurrentLocation.GetDistanceTo(AllowedLocation);

								// The test is inclusive, so a punch exactly on the circle's edge
								// counts as inside.
								if (distanceBetween <= GeofenceAllowedDistance)
								{
									isValidGeofenceLocation = true;
									strGeofenceValidityStatus = "Valid";
									break;
								}
							}

							// This return happens before anything is written, so an out-of-area
							// punch leaves no log row.
							if (strGeofenceValidityStatus == "Invalid")
							{
								return "Invalid Geofence Location.";
							}
						}
					}
					catch (Exception exp) { }


					objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();

					Device objDevice = new Device();

					// DeviceId starts at 1 so the insert still has a device when GetMobileDeviceId
					// leaves it unchanged.
					objDevice.DeviceId = 1;

					DateTime attDateTime = DateTime.Now;

					try
					{
						eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetMobileDeviceId(ref objDevice, ref objError);
						// The time is moved back 330 minutes and then forward by the device
						// TimeZone in minutes. With TimeZone 330 the result equals server time;
						// with TimeZone 60 it is server time minus 270 minutes. If the lookup or
						// the conversion throws, the catch falls back to unshifted server time.
						attDateTime = DateTime.Now.AddMinutes(-330);
						attDateTime = attDateTime.AddMinutes(Convert.ToDouble(objDevice.TimeZone));
					}
					catch (Exception exp)
					{
						attDateTime = DateTime.Now;
					}


					// A missing file name is built from unshifted server time and the device code.
					// Its timestamp therefore differs from attDateTime whenever the net time-zone
					// shift is not zero.
					if (fileName == "")
					{
						fileName = System.DateTime.Now.ToString("yyyyMMddHHmmss") + "-" + sempcode + ".jpg";
					}



					// DeviceId is converted to a string and back to pass it as an int. The code
					// below treats isValidEmployee left false as a failed insert and reads
					// objError.Message for the reason. The geofence result is passed along with
					// the row.
					MobileServiceManagement.AddDeviceLogsForWebMonthwise(Convert.ToInt32(Convert.ToString(objDevice.DeviceId)), "", sempcode, attDateTime, Direction, fileName, Latitude, Longitude, byteArray, LocationAddress, ref isValidEmployee, ref objError, iempid, i, isValidGeofenceLocation);

					if (isValidEmployee == false)
					{
						// A failure message containing 'primary key', in any letter case, is
						// reported as a duplicate punch. Every other failure gets the generic
						// message.
						if (objError.Message.ToLower().Contains("primary key"))
						{
							return "Log entry already exists.";
						}
						else
						{
							return "Error while adding log record.";
						}
					}
				}
				else
				{
					return "Logged in employee not exists in DB.";
				}
			}
			catch (Exception exp)
			{
				// Any exception not handled by the inner blocks ends the call with 'Fail.' instead
				// of a service fault.
				return "Fail.";
			}
			// Reached only after the insert reported success, because every failing branch above
			// returns first.
			return "Success";
		}

		/// <summary>
		/// Not marked [WebMethod], so clients cannot call it. It copies the parallel database
		/// settings into the static field only when GetParallelDatabaseExportDetailsForWeb does not
		/// throw.
		/// </summary>
		public void GetParallelDatabaseExportDetails()
		{

			ParallelDatabaseDetails objParallelDatabaseDetails = new ParallelDatabaseDetails();
			eTimeTrackLiteLibrary.Data.Common.ErrorObj objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
			try
			{
				eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetParallelDatabaseDetailsForWeb(ref objParallelDatabaseDetails, ref objError);
				oParallelDatabaseDetails = objParallelDatabaseDetails;
			}
			catch (Exception ex)
			{

			}
		}

		/// <summary>
		/// Saves the bitmap in its own RawFormat into a memory stream and returns the bytes. The
		/// using block disposes the stream after ToArray has copied its contents.
		/// </summary>
		public static byte[] ConvertToByteArray(System.Drawing.Bitmap value)
		{
			using (var ms = new System.IO.MemoryStream())
			{
				value.Save(ms, value.RawFormat);
				return ms.ToArray();
			}
		}

		#region Attendance Logs Service

		/// <summary>
		/// AccessType can be self or others
		/// </summary>
		/// <param name="LoginName"></param>
		/// <param name="FromDate"></param>
		/// <param name="ToDate"></param>
		/// <param name="AccessType"></param>
		/// <param name="EmployeeCode"></param>
		/// <returns>Returns JSON string </returns>
		[WebMethod]
		[System.Web.Script.Services.ScriptMethod(ResponseFormat = System.Web.Script.Services.ResponseFormat.Json)]
		public string GetAttendanceLogs(string LoginName, string FromDate, string ToDate, string AccessType, string EmployeeCode)
		{


			// Lists attendance summary rows as JSON within the inclusive FromDate..ToDate range:
			// the caller's own rows when AccessType is 'self', otherwise other employees in the
			// caller's departments. Only this serializer has MaxJsonLength raised; the
			// early-return serializers keep the default limit. If the final serialisation still
			// fails, a plain message is returned instead of JSON.
			JavaScriptSerializer js = new JavaScriptSerializer();
			js.MaxJsonLength = Int32.MaxValue;

			List<EmployeeObj> objList = new List<EmployeeObj>();
			try
			{
				var objEmployee = new eTimeTrackLiteLibrary.Data.Master.Employee();
				Boolean IsSearchSuccess = false;
				eTimeTrackLiteLibrary.Data.Common.ErrorObj objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
				DataSet varDataset = new DataSet();

				eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeesDetailsByLoginName(LoginName, ref varDataset, ref objError);

				string sempid = "";

				// EmployeeId and CompanyId are read before the department lookup. A failed
				// department lookup therefore still leaves sempid set, and the method continues
				// with whatever list the Employee object holds.
				try
				{
					sempid = varDataset.Tables[0].Rows[0]["EmployeeId"].ToString();

					objEmployee.EmployeeId = Convert.ToInt32(sempid);
					objEmployee.CompanyId = Convert.ToInt32(varDataset.Tables[0].Rows[0]["CompanyId"].ToString());

					objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
					eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeeDepartmentsList(ref objEmployee, ref objError);
				}

				catch (Exception exp)
				{

				}



				if (sempid != "")
				{
					objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
					string strFilter = "";
					if (AccessType == "self")
					{
						// AttendanceLogId > 0 ends the self clause so that the date clause
						// appended later can start with ' and '.
						strFilter = " EmployeeId='" + sempid + "' and " + "  AttendanceLogId > 0 ";
					}
					else
					{
						// For others, the filter is the company, then department membership, then
						// excluding the caller. With CompanyId 1, departments 3 and 7 and caller
						// 42 it reads ' CompanyId=1 and  DepartmentId in(3,7) and  EmployeeId<>42
						// '.
						strFilter = " CompanyId=" + objEmployee.CompanyId + " and ";

						System.Collections.ArrayList departmentIDList = new System.Collections.ArrayList();
						departmentIDList = objEmployee.EmployeeDepartmentList;
						strFilter = strFilter + " DepartmentId in(";
						foreach (var DepartmentId in departmentIDList)
						{
							int intDepartmentId = Convert.ToInt32(DepartmentId);
							strFilter = strFilter + Convert.ToString(intDepartmentId) + ",";
						}
						// Remove cuts the trailing comma. With an empty department list there is
						// no comma, LastIndexOf returns -1 and Remove throws. The outer catch then
						// returns an empty JSON list, so a caller without departments sees no
						// other employees.
						strFilter = strFilter.Remove(strFilter.LastIndexOf(",")) + ") and ";

						strFilter = strFilter + " EmployeeId<>" + sempid + " ";

						// An empty code or 'All' skips the code filter. Any other code matches as
						// a substring, with single quotes doubled so they stay inside the quoted
						// literal. A null code also enters this branch and becomes '%%', which
						// matches every non-null code.
						if (EmployeeCode != "" && EmployeeCode != "All")
						{

							strFilter = strFilter + " and  EmployeeCode Like '%" + (EmployeeCode ?? "").Replace("'", "''") + "%' ";
						}

					}

					// Both bounds are inclusive, compare dates only and are written as
					// #yyyy-MM-dd# literals. A FromDate or ToDate that Convert.ToDateTime cannot
					// parse throws and yields an empty JSON list.
					strFilter = strFilter + " and ( AttendanceDate >=#" + Convert.ToDateTime(FromDate).ToString("yyyy-MM-dd") + "#" + "  And " + " AttendanceDate <=#" + Convert.ToDateTime(ToDate).ToString("yyyy-MM-dd") + "#" + " )";


					DataSet varDatasetatt = new DataSet();
					objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
					eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetAttendanceDetails(LoginName, strFilter, ref varDatasetatt, ref objError);

					// Reading Tables[0] expects GetAttendanceDetails to fill at least one table.
					// If it does not, the exception reaches the outer catch, which returns the
					// still empty list.
					if (varDatasetatt.Tables[0].Rows.Count > 0)
					{
						for (int i = 0; i < varDatasetatt.Tables[0].Rows.Count; i++)
						{
							EmployeeObj objData = new EmployeeObj();
							objData.AttendanceDate = Convert.ToDateTime(varDatasetatt.Tables[0].Rows[i]["AttendanceDate"].ToString()).ToString("yyyy-MM-dd");
							objData.EmployeeCode = varDatasetatt.Tables[0].Rows[i]["EmployeeCode"].ToString();
							objData.EmployeeName = varDatasetatt.Tables[0].Rows[i]["EmployeeName"].ToString();
							objData.Status = varDatasetatt.Tables[0].Rows[i]["StatusCode"].ToString();

							// In and out times that hold the placeholder date compared here are
							// shown as '-'. Other values are reduced to 24-hour HH:mm, so an in
							// time of 09:05 shows as '09:05'.
							if (Convert.ToDateTime(varDatasetatt.Tables[0].Rows[i]["Intime"]).ToString("yyyy-MM-dd") == "1900-01-01")
							{
								objData.InTime = "-";
							}
							else
							{
								objData.InTime = Convert.ToDateTime(varDatasetatt.Tables[0].Rows[i]["Intime"]).ToString("HH:mm");
							}

							if (Convert.ToDateTime(varDatasetatt.Tables[0].Rows[i]["OutTime"]).ToString("yyyy-MM-dd") == "1900-01-01")
							{
								objData.OutTime = "-";
							}
							else
							{
								objData.OutTime = Convert.ToDateTime(varDatasetatt.Tables[0].Rows[i]["OutTime"]).ToString("HH:mm");
							}
							objData.Duration = varDatasetatt.Tables[0].Rows[i]["Duration"].ToString();
							objData.Shift = varDatasetatt.Tables[0].Rows[i]["ShiftSName"].ToString();

							objList.Add(objData);

						}
					}
				}
				else
				{
					// An unknown LoginName produces the same empty JSON array as a period with no
					// records.
					JavaScriptSerializer jsss = new JavaScriptSerializer();
					return jsss.Serialize(objList);
				}

			}
			catch (Exception exp)
			{
				// Any exception returns the items mapped so far, so a bad row partway through
				// gives a partial list rather than an error text.
				JavaScriptSerializer jsss = new JavaScriptSerializer();
				return jsss.Serialize(objList);
			}

			// Serialising with MaxJsonLength at Int32.MaxValue can still fail on very large
			// results. The client then receives this plain text instead of a JSON array.
			try
			{
				return js.Serialize(objList);
			}
			catch (Exception exp)
			{
				return "Maximum result length crossed.";
			}

		}

		#endregion


		#region Punch logs

		/// <summary>
		/// Status can be All, Approved, NotApproved
		/// </summary>
		/// <param name="LoginName"></param>
		/// <returns></returns>
		[WebMethod]
		[System.Web.Script.Services.ScriptMethod(ResponseFormat = System.Web.Script.Services.ResponseFormat.Json)]
		public string GetPunchLogs(string LoginName, string FromDate, string ToDate, string Status, string AccessType, string EmployeeCode)
		{
			// Lists raw punch records as JSON, newest first, either for the caller (matched by
			// device code) or for other employees in the caller's departments. Status narrows the
			// list by approval: 'Approved' keeps IsApproved -1, 'NotApproved' keeps 0, and 'All'
			// or any other value adds no clause. The dates go to GetPunchLogs as DateTime values
			// rather than into the filter text.
			JavaScriptSerializer js = new JavaScriptSerializer();
			js.MaxJsonLength = Int32.MaxValue;

			List<EmployeeObj> objList = new List<EmployeeObj>();
			try
			{
				Boolean isValidEmployee = false;

				var objEmployee = new eTimeTrackLiteLibrary.Data.Master.Employee();

				eTimeTrackLiteLibrary.Data.Common.ErrorObj objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
				DataSet varDataset = new DataSet();

				eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeesDetailsByLoginName(LoginName, ref varDataset, ref objError);

				string sempid = "";

				// EmployeeCodeInDevice goes into DeviceCode because punch rows are matched on the
				// device user id (UserId) rather than on EmployeeId.
				try
				{
					sempid = varDataset.Tables[0].Rows[0]["EmployeeId"].ToString();

					objEmployee.EmployeeId = Convert.ToInt32(sempid);
					objEmployee.CompanyId = Convert.ToInt32(varDataset.Tables[0].Rows[0]["CompanyId"].ToString());
					objEmployee.DeviceCode = varDataset.Tables[0].Rows[0]["EmployeeCodeInDevice"].ToString();

					objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
					eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeeDepartmentsList(ref objEmployee, ref objError);
				}
				catch (Exception exp)
				{

				}

				if (sempid != "")
				{
					objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
					string strFilter = "";
					if (AccessType == "self")
					{
						// UserId is compared to the caller's device code as a quoted string.
						// DeviceLogId > 0 closes the clause so that the status clauses can start
						// with ' and '.
						strFilter = " UserId='" + objEmployee.DeviceCode + "' and " + "  DeviceLogId > 0 ";
					}
					else
					{
						strFilter = " CompanyId=" + objEmployee.CompanyId + " and ";

						System.Collections.ArrayList departmentIDList = new System.Collections.ArrayList();
						departmentIDList = objEmployee.EmployeeDepartmentList;
						strFilter = strFilter + " DepartmentId in(";
						foreach (var DepartmentId in departmentIDList)
						{
							int intDepartmentId = Convert.ToInt32(DepartmentId);
							strFilter = strFilter + Convert.ToString(intDepartmentId) + ",";
						}
						// As in the other listings, an empty department list makes Remove throw,
						// and the method returns an empty JSON list.
						strFilter = strFilter.Remove(strFilter.LastIndexOf(",")) + ") and ";

						// Excludes the caller's own punches by device code, so 'others' never
						// includes the caller.
						strFilter = strFilter + " UserId<>'" + objEmployee.DeviceCode + "' ";

						if (EmployeeCode != "" && EmployeeCode != "All")
						{

							strFilter = strFilter + " and  EmployeeCode Like '%" + (EmployeeCode ?? "").Replace("'", "''") + "%' ";
						}

					}

					if (Status == "All")
					{

					}
					else if (Status == "Approved")
					{
						strFilter = strFilter + " and IsApproved=-1 ";
					}
					else if (Status == "NotApproved")
					{
						strFilter = strFilter + " and IsApproved=0 ";
					}


					// FD and Td are parsed outside any inner try, so an unparsable date throws to
					// the outer catch and gives an empty list.
					DateTime FD = default(System.DateTime);
					FD = System.Convert.ToDateTime(FromDate);
					DateTime Td = default(System.DateTime);
					Td = System.Convert.ToDateTime(ToDate);

					DataSet varDatasetatt = new DataSet();

					eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetPunchLogs(LoginName, strFilter, FD, Td, ref varDatasetatt, ref objError);

					if (varDatasetatt.Tables[0].Rows.Count > 0)
					{
						DataTable dtNew = varDatasetatt.Tables[0];
						// Sorting through DefaultView and copying with ToTable gives a new table
						// ordered by LogDate, newest first. The loop below reads that copy, not
						// the rows in the order the manager returned them.
						dtNew.DefaultView.Sort = "LogDate desc"; 
						dtNew = dtNew.DefaultView.ToTable();

						for (int i = 0; i < dtNew.Rows.Count; i++)
						{
							

							EmployeeObj objData = new EmployeeObj();
							objData.LogDateTime = Convert.ToDateTime(dtNew.Rows[i]["LogDate"].ToString()).ToString("yyyy-MM-dd HH:mm:ss");
							objData.Direction = dtNew.Rows[i]["Direction"].ToString();
							objData.EmployeeCode = dtNew.Rows[i]["EmployeeCode"].ToString();
							objData.EmployeeName = dtNew.Rows[i]["EmployeeName"].ToString();

							// Only the exact text '0' is reported as 'Not Approved'. -1, empty or
							// any other value is reported as 'Approved'.
							if (dtNew.Rows[i]["IsApproved"].ToString() == "0")
							{
								objData.Status = "Not Approved";
							}
							else
							{
								objData.Status = "Approved";
							}
							objList.Add(objData);
						}
					}
				}
				else
				{
					JavaScriptSerializer jsss = new JavaScriptSerializer();
					return jsss.Serialize(objList);
				}

			}
			catch (Exception exp)
			{
				JavaScriptSerializer jsss = new JavaScriptSerializer();
				return jsss.Serialize(objList);
			}

			try
			{
				return js.Serialize(objList);
			}
			catch (Exception exp)
			{
				return "Maximum result length crossed.";
			}
		}

		#endregion


		#region Shifts

		/// <summary>
		/// AccessType can be self or others
		/// </summary>
		/// <param name="LoginName"></param>
		/// <param name="FromDate"></param>
		/// <param name="ToDate"></param>
		/// <param name="AccessType"></param>
		/// <param name="EmployeeCode"></param>
		/// <returns>Returns JSON string </returns>
		[WebMethod]
		[System.Web.Script.Services.ScriptMethod(ResponseFormat = System.Web.Script.Services.ResponseFormat.Json)]
		public string GetShifts(string LoginName, string FromDate, string ToDate, string AccessType, string EmployeeCode)
		{
			// Lists, as JSON, the shift assignments that overlap the requested period, for the
			// caller or for other employees in the caller's departments. Each clause of the filter
			// ends in ' and ', and 'EmployeeCode is Not Null' closes the chain. Optional pieces
			// can therefore be appended in any branch without leaving a dangling connector.
			JavaScriptSerializer js = new JavaScriptSerializer();
			js.MaxJsonLength = Int32.MaxValue;

			List<EmployeeObj> objList = new List<EmployeeObj>();
			try
			{
				Boolean isValidEmployee = false;

				eTimeTrackLiteLibrary.Data.Common.ErrorObj objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
				DataSet varDataset = new DataSet();

				var objEmployee = new eTimeTrackLiteLibrary.Data.Master.Employee();

				eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeesDetailsByLoginName(LoginName, ref varDataset, ref objError);

				string sempid = "";

				try
				{
					sempid = varDataset.Tables[0].Rows[0]["EmployeeId"].ToString();

					objEmployee.EmployeeId = Convert.ToInt32(sempid);
					objEmployee.CompanyId = Convert.ToInt32(varDataset.Tables[0].Rows[0]["CompanyId"].ToString());

					objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
					eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeeDepartmentsList(ref objEmployee, ref objError);
				}

				catch (Exception exp)
				{

				}



				if (sempid != "")
				{
					objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
					string strFilter = "";

					// A shift is kept when it starts inside the range, ends inside it, or covers
					// it entirely. For a range from day 10 to day 20, a shift on days 15..25
					// matches the first test, 5..12 the second and 1..30 the third. A shift on
					// days 1..9 matches none and is dropped.
					strFilter = strFilter + " ((FromDate >= #" + Convert.ToDateTime(FromDate).ToString("yyyy-MM-dd") + "# and " + " FromDate <= #" + Convert.ToDateTime(ToDate).ToString("yyyy-MM-dd") + "#) or " +
						" (ToDate >= #" + Convert.ToDateTime(FromDate).ToString("yyyy-MM-dd") + "# and " + " ToDate <= #" + Convert.ToDateTime(ToDate).ToString("yyyy-MM-dd") + "# ) or " +
						" (FromDate <= #" + Convert.ToDateTime(FromDate).ToString("yyyy-MM-dd") + "# and " + " ToDate >= #" + Convert.ToDateTime(ToDate).ToString("yyyy-MM-dd") + "# )) and ";




					strFilter = strFilter + "   EmployeeShiftId > 0  and ";

					if (AccessType == "self")
					{
						strFilter = strFilter + " EmployeeId='" + sempid + "' and ";
					}
					else
					{
						strFilter = strFilter + " CompanyId=" + objEmployee.CompanyId + " and ";

						System.Collections.ArrayList departmentIDList = new System.Collections.ArrayList();
						departmentIDList = objEmployee.EmployeeDepartmentList;
						strFilter = strFilter + " DepartmentId in(";
						foreach (var DepartmentId in departmentIDList)
						{
							int intDepartmentId = Convert.ToInt32(DepartmentId);
							strFilter = strFilter + Convert.ToString(intDepartmentId) + ",";
						}
						// An empty department list throws at Remove, and the outer catch returns
						// an empty JSON list.
						strFilter = strFilter.Remove(strFilter.LastIndexOf(",")) + ") and ";

						strFilter = strFilter + " EmployeeId<>" + sempid + " and ";

						if (EmployeeCode != "" && EmployeeCode != "All")
						{

							strFilter = strFilter + "  EmployeeCode Like '%" + (EmployeeCode ?? "").Replace("'", "''") + "%' and  ";
						}

					}

					// Closes the chain. Every earlier piece ends in ' and ', so this clause must
					// stay last. It also drops rows whose EmployeeCode is null.
					strFilter = strFilter + "  EmployeeCode is Not Null ";


					DataSet varDatasetshift = new DataSet();

					objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
					eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetShiftDetails(LoginName, strFilter, ref varDatasetshift, ref objError);


					if (varDatasetshift.Tables[0].Rows.Count > 0)
					{
						for (int i = 0; i < varDatasetshift.Tables[0].Rows.Count; i++)
						{
							EmployeeObj objData = new EmployeeObj();
							objData.ShiftCode = varDatasetshift.Tables[0].Rows[i]["ShiftSName"].ToString();
							objData.ShiftType = varDatasetshift.Tables[0].Rows[i]["ShiftType"].ToString();
							// Dates are read with Convert.ToDateTime on the raw column value. A
							// null Fromdate or Todate throws, and the outer catch returns the rows
							// mapped before it.
							objData.FromDate = Convert.ToDateTime(varDatasetshift.Tables[0].Rows[i]["Fromdate"]).ToString("yyyy-MM-dd");
							objData.ToDate = Convert.ToDateTime(varDatasetshift.Tables[0].Rows[i]["Todate"]).ToString("yyyy-MM-dd");
							objData.EmployeeCode = Convert.ToString(varDatasetshift.Tables[0].Rows[i]["EmployeeCode"]);
							objData.EmployeeName = Convert.ToString(varDatasetshift.Tables[0].Rows[i]["EmployeeName"]);
							objList.Add(objData);

						}
					}
				}
				else
				{
					JavaScriptSerializer jsss = new JavaScriptSerializer();
					return jsss.Serialize(objList);
				}

			}
			catch (Exception exp)
			{
				JavaScriptSerializer jsss = new JavaScriptSerializer();
				return jsss.Serialize(objList);
			}

			try
			{
				return js.Serialize(objList);
			}
			catch (Exception exp)
			{
				return "Maximum result length crossed.";
			}
		}

		#endregion


		#region Leave Entries

		/// <summary>
		/// AccessType can be self or others
		/// LeaveStatus can be All, Approved or Pending
		/// </summary>
		/// <param name="LoginName"></param>
		/// <param name="FromDate"></param>
		/// <param name="ToDate"></param>
		/// <param name="AccessType"></param>
		/// <returns>Returns JSON string </returns>
		[WebMethod]
		[System.Web.Script.Services.ScriptMethod(ResponseFormat = System.Web.Script.Services.ResponseFormat.Json)]
		public string GetEmployeeLeaveEntries(string LoginName, string FromDate, string ToDate, string AccessType, string LeaveStatus, string EmployeeCode)
		{
			// Lists leave entries that overlap the requested period as JSON, for the caller or for
			// other employees in the caller's departments, with an optional approval filter. Each
			// item carries LeaveEntryId, EmployeeId, IsApproved and CreatedDate, values that
			// UpdateEmployeeLeave and DeleteLeaveEntry take as arguments.
			JavaScriptSerializer js = new JavaScriptSerializer();
			js.MaxJsonLength = Int32.MaxValue;

			List<EmployeeObj> objList = new List<EmployeeObj>();
			try
			{
				Boolean isValidEmployee = false;

				eTimeTrackLiteLibrary.Data.Common.ErrorObj objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
				DataSet varDataset = new DataSet();

				var objEmployee = new eTimeTrackLiteLibrary.Data.Master.Employee();

				eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeesDetailsByLoginName(LoginName, ref varDataset, ref objError);

				string sempid = "";

				try
				{
					sempid = varDataset.Tables[0].Rows[0]["EmployeeId"].ToString();


					objEmployee.EmployeeId = Convert.ToInt32(sempid);
					objEmployee.CompanyId = Convert.ToInt32(varDataset.Tables[0].Rows[0]["CompanyId"].ToString());

					objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
					eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeeDepartmentsList(ref objEmployee, ref objError);
				}

				catch (Exception exp)
				{

				}



				if (sempid != "")
				{

					objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
					string strFilter = "";

					// Uses the same three-way overlap test as GetShifts: an entry is kept when it
					// starts in the range, ends in it or spans it.
					strFilter = strFilter + " ((FromDate >= #" + Convert.ToDateTime(FromDate).ToString("yyyy-MM-dd") + "# and " + " FromDate <= #" + Convert.ToDateTime(ToDate).ToString("yyyy-MM-dd") + "#) or " +
						" (ToDate >= #" + Convert.ToDateTime(FromDate).ToString("yyyy-MM-dd") + "# and " + " ToDate <= #" + Convert.ToDateTime(ToDate).ToString("yyyy-MM-dd") + "# ) or " +
						" (FromDate <= #" + Convert.ToDateTime(FromDate).ToString("yyyy-MM-dd") + "# and " + " ToDate >= #" + Convert.ToDateTime(ToDate).ToString("yyyy-MM-dd") + "# )) and ";


					if (AccessType == "self")
					{
						strFilter = strFilter + " EmployeeId='" + sempid + "' and ";
					}
					else
					{
						strFilter = strFilter + " CompanyId=" + objEmployee.CompanyId + " and ";

						System.Collections.ArrayList departmentIDList = new System.Collections.ArrayList();
						departmentIDList = objEmployee.EmployeeDepartmentList;
						strFilter = strFilter + " DepartmentId in(";
						foreach (var DepartmentId in departmentIDList)
						{
							int intDepartmentId = Convert.ToInt32(DepartmentId);
							strFilter = strFilter + Convert.ToString(intDepartmentId) + ",";
						}
						strFilter = strFilter.Remove(strFilter.LastIndexOf(",")) + ") and ";

						strFilter = strFilter + " EmployeeId<>" + sempid + " and ";

						if (EmployeeCode != "" && EmployeeCode != "All")
						{

							strFilter = strFilter + "  EmployeeCode Like '%" + (EmployeeCode ?? "").Replace("'", "''") + "%' and  ";
						}

					}


					// 'All' adds nothing and 'Approved' keeps IsApproved -1. Every other value,
					// including 'Pending' or a misspelling, keeps IsApproved 0.
					if (LeaveStatus != "All")
					{
						if (LeaveStatus == "Approved")
						{
							strFilter = strFilter + "  IsApproved= -1 and ";
						}
						else
						{
							strFilter = strFilter + "  IsApproved=0 and  ";
						}
					}

					// Closes the ' and ' chain, so this clause must stay last.
					strFilter = strFilter + "  LeaveEntryId >0 ";

					DataSet varDatasetatt = new DataSet();
					objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
					eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetLeaveEntries(LoginName, strFilter, ref varDatasetatt, ref objError);

					if (varDatasetatt.Tables[0].Rows.Count > 0)
					{
						for (int i = 0; i < varDatasetatt.Tables[0].Rows.Count; i++)
						{
							EmployeeObj objData = new EmployeeObj();
							objData.LeaveEntryId = Convert.ToInt32(varDatasetatt.Tables[0].Rows[i]["LeaveEntryId"]);
							objData.EmployeeId = Convert.ToInt32(varDatasetatt.Tables[0].Rows[i]["EmployeeId"]);
							objData.EmployeeCode = varDatasetatt.Tables[0].Rows[i]["EmployeeCode"].ToString();
							objData.EmployeeName = varDatasetatt.Tables[0].Rows[i]["EmployeeName"].ToString();
							objData.FromDate = Convert.ToDateTime(varDatasetatt.Tables[0].Rows[i]["Fromdate"]).ToString("yyyy-MM-dd");
							objData.ToDate = Convert.ToDateTime(varDatasetatt.Tables[0].Rows[i]["Todate"]).ToString("yyyy-MM-dd");
							objData.LeaveTypeCode = varDatasetatt.Tables[0].Rows[i]["LeaveTypeSName"].ToString();
							objData.LeaveStatus = varDatasetatt.Tables[0].Rows[i]["LeaveStatus"].ToString();
							// IsApproved is returned as the stored text, so clients see the
							// numeric flag such as -1 or 0 rather than a label.
							objData.IsApproved = varDatasetatt.Tables[0].Rows[i]["IsApproved"].ToString();
							objData.Remarks = varDatasetatt.Tables[0].Rows[i]["Remarks"].ToString();
							objData.LeaveTypeId = varDatasetatt.Tables[0].Rows[i]["LeaveTypeId"].ToString();
							objData.ApprovedBy = varDatasetatt.Tables[0].Rows[i]["ApprovedBy"].ToString();
							objData.CreatedDate = Convert.ToDateTime(varDatasetatt.Tables[0].Rows[i]["CreatedDate"]).ToString("yyyy-MM-dd HH:mm:ss");

							objList.Add(objData);
						}
					}
				}
				else
				{
					JavaScriptSerializer jsss = new JavaScriptSerializer();
					return jsss.Serialize(objList);
				}
			}
			catch (Exception exp)
			{
				JavaScriptSerializer jsss = new JavaScriptSerializer();
				return jsss.Serialize(objList);
			}

			try
			{
				return js.Serialize(objList);
			}
			catch (Exception exp)
			{
				return "Maximum result length crossed.";
			}
		}

		#endregion


		#region GetEmployeeLeaveBalance

		/// <param name="LoginName"></param>
		/// <param name="EmployeeId"></param>
		/// <param name="LeaveYear"></param>
		/// <returns>Returns JSON string </returns>
		[WebMethod]
		[System.Web.Script.Services.ScriptMethod(ResponseFormat = System.Web.Script.Services.ResponseFormat.Json)]
		public string GetEmployeeLeaveBalance(string LoginName, string EmployeeId, string LeaveYear)
		{
			// Returns allowed, taken and remaining leave per leave type for the employee given by
			// EmployeeId in LeaveYear. The caller's LoginName is only checked for a matching row.
			// The target's gender, read through GetEmployeeDetailsById, decides which leave types
			// get their yearly limit. A non-numeric EmployeeId throws and yields an empty JSON
			// list.
			List<EmployeeObj> objList = new List<EmployeeObj>();
			try
			{
				Boolean isValidEmployee = false;

				eTimeTrackLiteLibrary.Data.Common.ErrorObj objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
				DataSet varDataset = new DataSet();

				eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeesDetailsByLoginName(LoginName, ref varDataset, ref objError);

				string sempid = "";

				try
				{
					sempid = varDataset.Tables[0].Rows[0]["EmployeeId"].ToString();
				}
				catch (Exception exp)
				{

				}

				if (sempid != "")
				{
					objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();

					DataSet varDatasetatt = new DataSet();

					Employee objTarget = new Employee();
					objTarget.EmployeeId = Convert.ToInt32(EmployeeId);
					EmployeeManagement.GetEmployeeDetailsById(ref objTarget, ref objError);
					// GetLeaveTypeDetails adds one table to varDatasetatt, and that table is the
					// Tables[0] read below. The DataSet must therefore be empty when it is passed
					// in.
					GetLeaveTypeDetails(EmployeeId, LeaveYear, objTarget.Gender, ref varDatasetatt, ref objError);

					if (varDatasetatt.Tables[0].Rows.Count > 0)
					{
						for (int i = 0; i < varDatasetatt.Tables[0].Rows.Count; i++)
						{
							EmployeeObj objData = new EmployeeObj();
							objData.LeaveTypeId = varDatasetatt.Tables[0].Rows[i]["LeaveTypeId"].ToString();
							objData.LeaveTypeCode = varDatasetatt.Tables[0].Rows[i]["LeaveTypeSName"].ToString();
							objData.LeaveYear = varDatasetatt.Tables[0].Rows[i]["Year"].ToString();
							objData.ActualLeaves = varDatasetatt.Tables[0].Rows[i]["ActualLeaves"].ToString();
							objData.LeaveTaken = varDatasetatt.Tables[0].Rows[i]["LeaveTaken"].ToString();
							objData.LeaveBalance = varDatasetatt.Tables[0].Rows[i]["LeaveBalance"].ToString();

							objList.Add(objData);
						}
					}
				}
				else
				{
					JavaScriptSerializer jsss = new JavaScriptSerializer();
					return jsss.Serialize(objList);
				}
			}
			catch (Exception exp)
			{
				JavaScriptSerializer jsss = new JavaScriptSerializer();
				return jsss.Serialize(objList);
			}


			// This serializer keeps the default MaxJsonLength, unlike the listing methods that
			// raise it to Int32.MaxValue.
			JavaScriptSerializer js = new JavaScriptSerializer();
			return js.Serialize(objList);
		}

		#endregion


		#region GetLeaveTypes

		/// <summary>
		/// LoginName can be login name of any employee
		/// </summary>
		/// <param name="LoginName"></param>		
		/// <returns>Returns JSON string </returns>
		[WebMethod]
		[System.Web.Script.Services.ScriptMethod(ResponseFormat = System.Web.Script.Services.ResponseFormat.Json)]
		public string GetLeaveTypes(string LoginName)
		{
			// Returns the id and short name of every leave type as JSON once LoginName resolves to
			// an employee. GetLeaveTypes takes no employee argument, so the list is the same for
			// every caller.
			List<EmployeeObj> objList = new List<EmployeeObj>();
			try
			{
				Boolean isValidEmployee = false;

				eTimeTrackLiteLibrary.Data.Common.ErrorObj objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
				DataSet varDataset = new DataSet();

				eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeesDetailsByLoginName(LoginName, ref varDataset, ref objError);

				string sempid = "";
				string Gender = "";

				try
				{
					sempid = varDataset.Tables[0].Rows[0]["EmployeeId"].ToString();
					Gender = varDataset.Tables[0].Rows[0]["Gender"].ToString();
				}
				catch (Exception exp)
				{

				}

				if (sempid != "")
				{

					DataView varDataview = new DataView();
					objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();

					eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetLeaveTypes(ref varDataview, ref objError);
					DataSet varDatasetatt = new DataSet();

					// ToTable copies the view into a standalone table so that it can be read
					// through a DataSet, like the other methods' results.
					varDatasetatt.Tables.Add(varDataview.ToTable());

					if (varDatasetatt.Tables[0].Rows.Count > 0)
					{
						for (int i = 0; i < varDatasetatt.Tables[0].Rows.Count; i++)
						{
							EmployeeObj objData = new EmployeeObj();
							objData.LeaveTypeId = varDatasetatt.Tables[0].Rows[i]["LeaveTypeId"].ToString();
							objData.LeaveTypeCode = varDatasetatt.Tables[0].Rows[i]["LeaveTypeSName"].ToString();

							objList.Add(objData);
						}
					}
				}
				else
				{
					JavaScriptSerializer jsss = new JavaScriptSerializer();
					return jsss.Serialize(objList);
				}
			}
			catch (Exception exp)
			{
				JavaScriptSerializer jsss = new JavaScriptSerializer();
				return jsss.Serialize(objList);
			}


			JavaScriptSerializer js = new JavaScriptSerializer();
			return js.Serialize(objList);
		}

		#endregion


		#region Employees Details

		/// <summary>
		/// LoginName can be login name of any employee
		/// </summary>
		/// <param name="LoginName"></param>
		/// <returns>Returns JSON string </returns>
		[WebMethod]
		[System.Web.Script.Services.ScriptMethod(ResponseFormat = System.Web.Script.Services.ResponseFormat.Json)]
		public string GetEmployeesDetails(string LoginName)
		{
			// Lists as JSON the employees the caller can act for. When the caller has departments,
			// the list holds every other employee in them; when the caller has none, it holds only
			// the caller. Each item carries EmployeeId, code and name.
			List<EmployeeObj> objList = new List<EmployeeObj>();
			try
			{
				Boolean isValidEmployee = false;

				eTimeTrackLiteLibrary.Data.Common.ErrorObj objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
				DataSet varDataset = new DataSet();

				Employee objApplyingEmployee = new Employee();

				eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeesDetailsByLoginName(LoginName, ref varDataset, ref objError);

				string sempid = "";
				string Gender = "";

				try
				{
					sempid = varDataset.Tables[0].Rows[0]["EmployeeId"].ToString();
					Gender = varDataset.Tables[0].Rows[0]["Gender"].ToString();

					objApplyingEmployee.EmployeeId = Convert.ToInt32(sempid);

					objApplyingEmployee.CompanyId = Convert.ToInt32(varDataset.Tables[0].Rows[0]["CompanyId"].ToString());

					objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
					eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeeDepartmentsList(ref objApplyingEmployee, ref objError);
				}
				catch (Exception exp)
				{

				}

				if (sempid != "")
				{
					objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
					string strFilter = "";
					System.Collections.ArrayList departmentIDListSearch = new System.Collections.ArrayList();
					departmentIDListSearch = objApplyingEmployee.EmployeeDepartmentList;

					// With departments 3 and 7 and caller 42 the filter becomes ' DepartmentId
					// in(3,7) and EmployeeId<>42 and   EmployeeId>0 '. With no departments it
					// becomes 'EmployeeId=42 and   EmployeeId>0 '. The Count check keeps an empty
					// list away from the Remove call.
					if (departmentIDListSearch.Count > 0)
					{
						strFilter = " DepartmentId in(";
						foreach (var DepartmentId in departmentIDListSearch)
						{
							int intDepartmentId = Convert.ToInt32(DepartmentId);
							strFilter = strFilter + Convert.ToString(intDepartmentId) + ",";
						}
						strFilter = strFilter.Remove(strFilter.LastIndexOf(",")) + ") and EmployeeId<>" + Convert.ToString(objApplyingEmployee.EmployeeId) + " and ";
					}
					else
					{
						strFilter = "EmployeeId=" + Convert.ToString(objApplyingEmployee.EmployeeId) + " and ";
					}


					strFilter = strFilter + "  EmployeeId>0 ";


					DataSet varDatasetatt = new DataSet();

					DataView dvEmployeeList = new DataView();

					// CompanyId is passed separately from the filter, so company scoping is left
					// to the manager call rather than to the filter text.
					eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeeDetailsWithFilterExperession(ref dvEmployeeList, Convert.ToString(objApplyingEmployee.CompanyId), strFilter, ref objError);

					varDatasetatt.Tables.Add(dvEmployeeList.ToTable());

					if (varDatasetatt.Tables[0].Rows.Count > 0)
					{
						for (int i = 0; i < varDatasetatt.Tables[0].Rows.Count; i++)
						{
							EmployeeObj objData = new EmployeeObj();
							objData.EmployeeId = Convert.ToInt32(varDatasetatt.Tables[0].Rows[i]["EmployeeId"].ToString());
							objData.EmployeeCode = varDatasetatt.Tables[0].Rows[i]["EmployeeCode"].ToString();
							objData.EmployeeName = varDatasetatt.Tables[0].Rows[i]["EmployeeName"].ToString();
							objList.Add(objData);
						}
					}
				}
				else
				{
					JavaScriptSerializer jsss = new JavaScriptSerializer();
					return jsss.Serialize(objList);
				}
			}
			catch (Exception exp)
			{
				JavaScriptSerializer jsss = new JavaScriptSerializer();
				return jsss.Serialize(objList);
			}


			JavaScriptSerializer js = new JavaScriptSerializer();
			return js.Serialize(objList);
		}

		#endregion


		/// <summary>
		/// Builds the leave-balance table for one employee and year. It starts from all leave types
		/// and fills ActualLeaves and Year from the employee's leave summary or from each type's
		/// yearly limit. It then sums LeaveTaken from leave entries and sets LeaveBalance to
		/// ActualLeaves minus LeaveTaken. A copy of the result is added to varDatasetatt, which
		/// GetEmployeeLeaveBalance and GenerateMailBodyContentForLeave both read as Tables[0].
		/// </summary>
		private void GetLeaveTypeDetails(string EmployeeId, string LeaveYear, string Gender, ref DataSet varDatasetatt, ref eTimeTrackLiteLibrary.Data.Common.ErrorObj objError)
		{
			string strFilter = "EmployeeId=" + EmployeeId;

			DataView DataViewLeaveType = new DataView();
			objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
			eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetLeaveTypes(ref DataViewLeaveType, ref objError);

			DataViewLeaveType.Table.Columns.Add("ActualLeaves");
			DataViewLeaveType.Table.Columns.Add("Year");
			DataViewLeaveType.Table.Columns.Add("LeaveTaken");
			DataViewLeaveType.Table.Columns.Add("LeaveBalance");

			DataView DataViewLeaveSummary = new DataView();

			eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeeLeaveSummary(Convert.ToInt32(EmployeeId), LeaveYear, ref DataViewLeaveSummary, ref objError, "");

			int iRow = 0;

			// When the employee has summary rows, each leave type takes AllowedLeaves from the
			// summary row with the same LeaveTypeId, and types without one fall back to the gender
			// rule. With no summary rows at all, every type uses the gender rule.
			if (DataViewLeaveSummary.Count > 0)
			{
				for (iRow = 0; iRow != DataViewLeaveType.Count; iRow++)
				{
					int iSummaryCount;
					for (iSummaryCount = 0; iSummaryCount != DataViewLeaveSummary.Count; iSummaryCount++)
					{
						if (Convert.ToString(DataViewLeaveType[iRow]["LeaveTypeId"]) == Convert.ToString(DataViewLeaveSummary[iSummaryCount]["LeaveTypeId"]))
						{
							DataViewLeaveType[iRow]["ActualLeaves"] = DataViewLeaveSummary[iSummaryCount]["AllowedLeaves"];
							DataViewLeaveType[iRow]["Year"] = LeaveYear;
							break;
						}
					}
					// The inner loop reaches Count only when no summary row matched, since a match
					// breaks out early. This is how a type without a summary row is detected.
					if (DataViewLeaveSummary.Count == iSummaryCount)
					{
						// A type whose Gender equals the employee's gender, or is 'All', gets its
						// YearlyLimit. Any other type gets 0 allowed days, so a type restricted to
						// another gender shows 0 allowed.
						if (Gender == Convert.ToString(DataViewLeaveType[iRow]["Gender"]) || Convert.ToString(DataViewLeaveType[iRow]["Gender"]) == "All")
						{
							DataViewLeaveType[iRow]["ActualLeaves"] = DataViewLeaveType[iRow]["YearlyLimit"];
							DataViewLeaveType[iRow]["Year"] = LeaveYear;
						}
						else
						{
							DataViewLeaveType[iRow]["ActualLeaves"] = 0;
							DataViewLeaveType[iRow]["Year"] = LeaveYear;
						}
					}
				}
			}
			else
			{
				for (iRow = 0; iRow != DataViewLeaveType.Count; iRow++)
				{
					if (Gender == Convert.ToString(DataViewLeaveType[iRow]["Gender"]) || Convert.ToString(DataViewLeaveType[iRow]["Gender"]) == "All")
					{
						DataViewLeaveType[iRow]["ActualLeaves"] = DataViewLeaveType[iRow]["YearlyLimit"];
						DataViewLeaveType[iRow]["Year"] = LeaveYear;
					}
					else
					{
						DataViewLeaveType[iRow]["ActualLeaves"] = 0;
						DataViewLeaveType[iRow]["Year"] = LeaveYear;
					}
				}
			}

			DataView DataViewLeaveEntry = new DataView();
			// GetLeaveSummary supplies the employee's individual leave entries for the year. Each
			// entry is weighted by its LeaveStatus before it is added to its type's total.
			eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetLeaveSummary(Convert.ToInt32(EmployeeId), LeaveYear, ref DataViewLeaveEntry, ref objError);

			int i = 0;
			if (DataViewLeaveEntry.Count > 0)
			{
				// For each leave type, days starts at 0. Every leave entry with the same
				// LeaveTypeId adds its inclusive day count times a factor: 0.5 for HalfDay, 0.25
				// for QuarterDay, 0.75 for 3/4Day and 1 for anything else. A full-day entry from
				// day 10 to day 12 adds 3 and a one-day HalfDay entry adds 0.5, giving 3.5.
				for (; DataViewLeaveType.Count != i; i++)
				{
					int rowcount = 0;
					double days = 0;
					for (; DataViewLeaveEntry.Count != rowcount; rowcount++)
					{
						if (Convert.ToString(DataViewLeaveType[i]["LeaveTypeId"]) == Convert.ToString(DataViewLeaveEntry[rowcount]["LeaveTypeId"]))
						{
							if (Convert.ToString(DataViewLeaveEntry[rowcount]["LeaveStatus"]) == "HalfDay")
							{
								// DateDiff with DateInterval.Day gives the whole days between the
								// two dates. Math.Abs makes a reversed range count the same, and
								// +1 makes both ends inclusive, so a same-day entry counts as 1
								// before weighting. Dividing by 2.0 keeps the result fractional.
								days = days + (Math.Abs(DateAndTime.DateDiff(DateInterval.Day, Convert.ToDateTime(DataViewLeaveEntry[rowcount]["FromDate"]), Convert.ToDateTime(DataViewLeaveEntry[rowcount]["ToDate"]), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)) + 1) / 2.0;
							}
							else if (Convert.ToString(DataViewLeaveEntry[rowcount]["LeaveStatus"]) == "QuarterDay")
							{
								days = days + (Math.Abs(DateAndTime.DateDiff(DateInterval.Day, Convert.ToDateTime(DataViewLeaveEntry[rowcount]["FromDate"]), Convert.ToDateTime(DataViewLeaveEntry[rowcount]["ToDate"]), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)) + 1) / 4.0;
							}
							else if (Convert.ToString(DataViewLeaveEntry[rowcount]["LeaveStatus"]) == "3/4Day")
							{
								days = days + ((Math.Abs(DateAndTime.DateDiff(DateInterval.Day, Convert.ToDateTime(DataViewLeaveEntry[rowcount]["FromDate"]), Convert.ToDateTime(DataViewLeaveEntry[rowcount]["ToDate"]), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)) + 1) * (0.75));
							}
							else
							{
								days = days + (Math.Abs(DateAndTime.DateDiff(DateInterval.Day, Convert.ToDateTime(DataViewLeaveEntry[rowcount]["FromDate"]), Convert.ToDateTime(DataViewLeaveEntry[rowcount]["ToDate"]), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)) + 1);
							}
						}
					}
					DataViewLeaveType[i]["LeaveTaken"] = days;
				}
			}
			else
			{
				// Without any leave entries, every type has 0 days taken.
				for (; DataViewLeaveType.Count != i; i++)
				{
					DataViewLeaveType[i]["LeaveTaken"] = 0;
				}
			}

			int j = 0;
			for (; DataViewLeaveType.Count != j; j++)
			{
				// The balance is allowed minus taken, stored as text: 12 allowed and 3.5 taken
				// gives '8.5'. It goes negative when taken exceeds allowed.
				DataViewLeaveType[j]["LeaveBalance"] = Convert.ToString(Convert.ToDouble(DataViewLeaveType[j]["ActualLeaves"]) - Convert.ToDouble(DataViewLeaveType[j]["LeaveTaken"]));
			}

			// ToTable copies the view's rows into a new table, so varDatasetatt gets its own
			// table. The columns added above stay on the table behind the original view.
			varDatasetatt.Tables.Add(DataViewLeaveType.ToTable());
		}


		#region GetDepartmentHeads

		/// <summary>
		/// LoginName can be login name of any employee
		/// </summary>
		/// <param name="LoginName"></param>
		/// <returns>Returns JSON string </returns>
		[WebMethod]
		public string GetDepartmentHeads(string LoginName)
		{
			// Returns as JSON the heads of the caller's own DepartmentId (taken from the employee
			// row, not from the department list) within the caller's company. Only heads whose
			// IsRecieveNotification is '-1' are kept. Each head costs one GetEmployeeDetailsById
			// call.
			List<EmployeeObj> objList = new List<EmployeeObj>();
			try
			{
				Boolean isValidEmployee = false;

				eTimeTrackLiteLibrary.Data.Common.ErrorObj objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
				DataSet varDataset = new DataSet();

				Employee objApplyingEmployee = new Employee();

				eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeesDetailsByLoginName(LoginName, ref varDataset, ref objError);

				string sempid = "";
				string Gender = "";

				try
				{
					sempid = varDataset.Tables[0].Rows[0]["EmployeeId"].ToString();
					Gender = varDataset.Tables[0].Rows[0]["Gender"].ToString();
					objApplyingEmployee.EmployeeId = Convert.ToInt32(sempid);

					objApplyingEmployee.CompanyId = Convert.ToInt32(varDataset.Tables[0].Rows[0]["CompanyId"].ToString());
					// A missing or null DepartmentId throws here after EmployeeId and CompanyId
					// are already set. The filter below then uses whatever DepartmentId the new
					// Employee object holds.
					objApplyingEmployee.DepartmentId = Convert.ToInt32(varDataset.Tables[0].Rows[0]["DepartmentId"].ToString());

				}
				catch (Exception exp)
				{

				}

				if (sempid != "")
				{

					System.Collections.ArrayList departmentHeadList = new ArrayList();

					objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
					string sFilterExpression = "";

					sFilterExpression = " CompanyId=" + objApplyingEmployee.CompanyId + " and DepartmentId=" + objApplyingEmployee.DepartmentId;

					// Company and department both come from the caller's own row, never from
					// request arguments.
					eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetDepartmentHeadListByDepartmentId(ref departmentHeadList, sFilterExpression, ref objError);


					// foreach casts each item to RecordList, so the list must hold only RecordList
					// items. Id is used as the head's EmployeeId.
					foreach (RecordList item in departmentHeadList)
					{
						Employee employee = new Employee();
						objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
						employee.EmployeeId = item.Id;
						EmployeeManagement.GetEmployeeDetailsById(ref employee, ref objError);

						// The flag is compared as the text '-1'. Any other value, including empty,
						// leaves that head out.
						if (employee.IsRecieveNotification == "-1")
						{
							EmployeeObj objData = new EmployeeObj();
							objData.EmployeeId = item.Id;
							objData.EmployeeName = item.Name;
							objList.Add(objData);
						}
					}
				}
				else
				{
					JavaScriptSerializer jsss = new JavaScriptSerializer();
					return jsss.Serialize(objList);
				}
			}
			catch (Exception exp)
			{
				JavaScriptSerializer jsss = new JavaScriptSerializer();
				return jsss.Serialize(objList);
			}

			JavaScriptSerializer js = new JavaScriptSerializer();
			return js.Serialize(objList);
		}

		#endregion


		#region ApplyEmployeeLeave

		/// <summary>
		/// LeaveDurationStatus can be FullDay, 3/4Day, HalfDay or QuarterDay
		/// </summary>
		/// <param name="LoginName"></param>
		/// <param name="EmployeeId"></param>
		/// <returns>Returns status message </returns>
		[WebMethod]
		public string ApplyEmployeeLeave(string LoginName, string EmployeeId, string FromDate, string ToDate, string LeaveTypeId, string LeaveDurationStatus, string Remarks, string LeaveTypeName, string DepartmentHeads)
		{
			// Creates an unapproved leave entry for EmployeeId once the caller is shown to own it
			// or to approve that employee's department. It can then mail the listed department
			// heads. Returns the manager's error text, an insufficient-balance message, a mail
			// result or a success message. Dates are reduced to their date part, and partial-day
			// statuses always cover FromDate only.
			try
			{
				Boolean isValidEmployee = false;

				eTimeTrackLiteLibrary.Data.Common.ErrorObj objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
				DataSet varDataset = new DataSet();

				var objEmployee = new eTimeTrackLiteLibrary.Data.Master.Employee();

				eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeesDetailsByLoginName(LoginName, ref varDataset, ref objError);

				string sempid = "";
				string Gender = "";

				try
				{
					sempid = varDataset.Tables[0].Rows[0]["EmployeeId"].ToString();
					Gender = varDataset.Tables[0].Rows[0]["Gender"].ToString();

					objEmployee.EmployeeId = Convert.ToInt32(sempid);
					objEmployee.CompanyId = Convert.ToInt32(varDataset.Tables[0].Rows[0]["CompanyId"].ToString());
					objEmployee.EmployeeName = varDataset.Tables[0].Rows[0]["EmployeeName"].ToString();
					objEmployee.Gender = varDataset.Tables[0].Rows[0]["Gender"].ToString();
					objEmployee.EmployeeCode = varDataset.Tables[0].Rows[0]["EmployeeCode"].ToString();

					objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
					eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeeDepartmentsList(ref objEmployee, ref objError);
				}

				catch (Exception exp)
				{

				}



				if (sempid != "")
				{
					// Authorisation is checked from LoginName again, so CanModifyEmployeeEntry
					// repeats the employee lookup instead of reusing the values loaded above.
					if (!CanModifyEmployeeEntry(LoginName, EmployeeId))
					{
						return "Not authorised to apply leave for this employee.";
					}


					objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();

					eTimeTrackLiteLibrary.Data.Master.LeaveEntry objLeaveEntry = new eTimeTrackLiteLibrary.Data.Master.LeaveEntry();
					ArrayList alFailedEmployees = new ArrayList();
					objLeaveEntry.LeaveEntryId = 0;
					// Formatting to yyyy-MM-dd and parsing back drops any time of day, so an input
					// with a time still stores midnight of that date.
					DateTime dummyDate = Convert.ToDateTime(FromDate);
					string FromDateVal = dummyDate.ToString("yyyy-MM-dd");
					dummyDate = Convert.ToDateTime(ToDate);
					string ToDateVal = dummyDate.ToString("yyyy-MM-dd");
					objLeaveEntry.FromDate = Convert.ToDateTime(FromDateVal);
					objLeaveEntry.ToDate = Convert.ToDateTime(ToDateVal);
					objLeaveEntry.Remarks = Remarks;
					// New entries are always stored unapproved with an empty approver; approval
					// happens only through UpdateEmployeeLeave.
					objLeaveEntry.IsApproved = Convert.ToString(0);
					objLeaveEntry.LeaveTypeId = Convert.ToInt32(LeaveTypeId);
					objLeaveEntry.ApprovedBy = "";

					// FullDay keeps the requested ToDate. 3/4Day, HalfDay and QuarterDay reset
					// ToDate to FromDate, so a partial-day request covers one day whatever ToDate
					// was sent. Any other status leaves LeaveStatus at the LeaveEntry default and
					// ToDate as sent.
					if (LeaveDurationStatus == "FullDay")
					{
						objLeaveEntry.LeaveStatus = "FullDay";
						objLeaveEntry.ToDate = Convert.ToDateTime(ToDateVal);
					}
					else if (LeaveDurationStatus == "3/4Day")
					{
						objLeaveEntry.LeaveStatus = "3/4Day";
						objLeaveEntry.ToDate = Convert.ToDateTime(FromDateVal);
					}
					else if (LeaveDurationStatus == "HalfDay")
					{
						objLeaveEntry.LeaveStatus = "HalfDay";
						objLeaveEntry.ToDate = Convert.ToDateTime(FromDateVal);
					}
					else if (LeaveDurationStatus == "QuarterDay")
					{
						objLeaveEntry.LeaveStatus = "QuarterDay";
						objLeaveEntry.ToDate = Convert.ToDateTime(FromDateVal);
					}

					System.Collections.ArrayList alEmployees = new System.Collections.ArrayList();
					// The employee id is added as the string received. AddLeaveEntry reports any
					// employee it could not book through alFailedEmployees.
					alEmployees.Add(EmployeeId);
					objLeaveEntry.EmployeeList = alEmployees;

					// LastModifiedBy records the caller's name, which differs from the target
					// employee when someone applies on that employee's behalf.
					objLeaveEntry.LastModifiedBy = objEmployee.EmployeeName;

					// LeaveEntryId was set to 0 above, so this branch runs on every call that gets
					// this far.
					if (objLeaveEntry.LeaveEntryId == 0)
					{
						eTimeTrackLiteLibrary.Manage.MobileServiceManagement.AddLeaveEntry(objLeaveEntry, ref alFailedEmployees, ref objError);

						// A non-empty error message from AddLeaveEntry is returned to the client
						// word for word.
						if (objError.Message != "")
						{
							string message = objError.Message;
							return message;
						}
						else
						{
							// An empty error together with a non-empty failed list is reported as
							// insufficient balance.
							if (alFailedEmployees.Count > 0)
							{
								return "No sufficient balance to apply leave.";
							}
							else
							{
								// An empty DepartmentHeads skips mailing and returns the success
								// text directly.
								string DepartmentHeads_Local = DepartmentHeads;
								if (DepartmentHeads_Local != "")
								{
									//Mail Functionality To Approve Department Heads

									Employee objLeaveEmployee = new Employee();
									objLeaveEmployee.EmployeeId = Convert.ToInt32(EmployeeId);
									EmployeeManagement.GetEmployeeDetailsById(ref objLeaveEmployee, ref objError);

									// The mail uses details reloaded for the target employee, not
									// for the caller, so a manager applying for someone else sends
									// that person's code, name and gender. An empty reply from the
									// mail helper counts as success. Any other text is returned as
									// the result, although the entry is already saved.
									string respose = SendLeaveMailToDepartmentHead(objLeaveEntry, FromDate, ToDate, LeaveTypeId, LeaveTypeName, Convert.ToString(objLeaveEmployee.EmployeeId), objLeaveEmployee.EmployeeCode, objLeaveEmployee.EmployeeName, objLeaveEmployee.Gender, Remarks, DepartmentHeads);

									if (respose == "")
									{
										return "Leave Request Submitted Successfully. ";
									}
									else
									{
										return respose;
									}
								}
								else
								{
									return "Leave Request Submitted Successfully. ";
								}
							}
						}

					}
				}
				else
				{
					return "Logged in employee not exists in DB.";
				}
			}
			catch (Exception exp)
			{
				return "Fail";
			}

			return "Success";
		}

		/// <summary>
		/// Deletes one leave entry after loading it by id and checking that the caller owns it or
		/// approves its employee's department. There is no try block here, so a non-numeric
		/// LeaveEntryId throws out of the web method. An id with no matching row gets the same
		/// not-authorised message as a refused caller.
		/// </summary>
		[WebMethod]
		public string DeleteLeaveEntry(string LoginName, string LeaveEntryId)
		{

			eTimeTrackLiteLibrary.Data.Common.ErrorObj objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
			ArrayList alLeaveEntry = new ArrayList();

			int ileaveid = Convert.ToInt32(LeaveEntryId);
			alLeaveEntry.Add(ileaveid);

			DataSet dsLeaveEntry = new DataSet();
			// The filter is formatted from the parsed int, so only digits reach the filter text.
			eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetLeaveEntries(LoginName, " LeaveEntryId=" + ileaveid, ref dsLeaveEntry, ref objError);
			if (dsLeaveEntry.Tables.Count == 0 || dsLeaveEntry.Tables[0].Rows.Count == 0 || !CanModifyEmployeeEntry(LoginName, dsLeaveEntry.Tables[0].Rows[0]["EmployeeId"].ToString()))
			{
				return "Not authorised to delete this leave entry.";
			}
			objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
			eTimeTrackLiteLibrary.Manage.MobileServiceManagement.DeleteLeaveEntryById(alLeaveEntry, ref objError);

			if (objError.Message != "")
			{
				return objError.Message;
			}
			else
			{
				return "Leave Entry Deleted Successfully. ";
			}
		}

		/// <summary>
		/// Allows approval only when the target is not the approver and the target's DepartmentId
		/// is in the approver's EmployeeDepartmentList. For an approver with departments 3 and 7, a
		/// target in department 7 returns true and one in department 5 returns false. A failed
		/// target lookup returns false, and a non-numeric EmployeeId throws to the caller.
		/// </summary>
		private bool CanApproveForEmployee(Employee objApprover, string EmployeeId)
		{
			Employee objTarget = new Employee();
			var objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
			objTarget.EmployeeId = Convert.ToInt32(EmployeeId);
			// Self-approval is refused before any database call.
			if (objTarget.EmployeeId == objApprover.EmployeeId)
			{
				return false;
			}
			EmployeeManagement.GetEmployeeDetailsById(ref objTarget, ref objError);
			if (objError.Message != "")
			{
				return false;
			}
			// The approver object must already carry its department list; every caller here loads
			// it with GetEmployeeDepartmentsList first.
			foreach (var DepartmentId in objApprover.EmployeeDepartmentList)
			{
				if (Convert.ToInt32(DepartmentId) == objTarget.DepartmentId)
				{
					return true;
				}
			}
			return false;
		}

		/// <summary>
		/// Returns true when LoginName resolves to an employee whose EmployeeId text equals
		/// OwnerEmployeeId, or who can approve for that owner. The comparison is textual, so '42'
		/// matches employee 42 but '042' does not. '042' then falls through to the approver test,
		/// which parses it to 42 and refuses it as self-approval.
		/// </summary>
		private bool CanModifyEmployeeEntry(string LoginName, string OwnerEmployeeId)
		{
			var objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
			DataSet varDataset = new DataSet();
			eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeesDetailsByLoginName(LoginName, ref varDataset, ref objError);
			// An unknown LoginName returns false instead of throwing on Rows[0].
			if (varDataset.Tables.Count == 0 || varDataset.Tables[0].Rows.Count == 0)
			{
				return false;
			}
			var objEmployee = new eTimeTrackLiteLibrary.Data.Master.Employee();
			objEmployee.EmployeeId = Convert.ToInt32(varDataset.Tables[0].Rows[0]["EmployeeId"].ToString());
			objEmployee.CompanyId = Convert.ToInt32(varDataset.Tables[0].Rows[0]["CompanyId"].ToString());
			eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeeDepartmentsList(ref objEmployee, ref objError);
			return Convert.ToString(objEmployee.EmployeeId) == OwnerEmployeeId || CanApproveForEmployee(objEmployee, OwnerEmployeeId);
		}

		#endregion
		#region UpdateEmployeeLeave

		/// <summary>
		/// LeaveDurationStatus can be FullDay, 3/4Day, HalfDay or QuarterDay
		/// </summary>
		/// <param name="LoginName"></param>
		/// <param name="EmployeeId"></param>
		/// <returns>Returns status message </returns>
		[WebMethod]
		public string UpdateEmployeeLeave(string LoginName, string EmployeeId, string FromDate, string ToDate, string LeaveTypeId, string LeaveTypeName, string LeaveDurationStatus, string Remarks, Boolean IsApproved, string ApprovedBy, string LeaveEntryId, Boolean PreviousApproved, string CreatedDate)
		{
			// Rewrites an existing leave entry and mails the employee. The caller must own the
			// entry or approve the employee's department, and setting IsApproved also requires
			// CanApproveForEmployee, so employees cannot approve their own leave. ApprovedBy is
			// written from the caller's name, not from the ApprovedBy argument. An exception after
			// the update, such as an unparsable date in the mail template, returns 'Fail' although
			// the update is already saved.
			try
			{
				Boolean isValidEmployee = false;

				eTimeTrackLiteLibrary.Data.Common.ErrorObj objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
				DataSet varDataset = new DataSet();

				var objEmployee = new eTimeTrackLiteLibrary.Data.Master.Employee();

				eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeesDetailsByLoginName(LoginName, ref varDataset, ref objError);

				string sempid = "";
				string Gender = "";

				try
				{
					sempid = varDataset.Tables[0].Rows[0]["EmployeeId"].ToString();
					Gender = varDataset.Tables[0].Rows[0]["Gender"].ToString();

					objEmployee.EmployeeId = Convert.ToInt32(sempid);
					objEmployee.CompanyId = Convert.ToInt32(varDataset.Tables[0].Rows[0]["CompanyId"].ToString());
					objEmployee.EmployeeName = varDataset.Tables[0].Rows[0]["EmployeeName"].ToString();

					objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
					eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeeDepartmentsList(ref objEmployee, ref objError);
				}

				catch (Exception exp)
				{

				}



				if (sempid != "")
				{
					if (!CanModifyEmployeeEntry(LoginName, EmployeeId))
					{
						return "Not authorised to update this leave.";
					}


					objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();

					eTimeTrackLiteLibrary.Data.Master.LeaveEntry objLeaveEntry = new eTimeTrackLiteLibrary.Data.Master.LeaveEntry();
					objLeaveEntry.LeaveEntryId = 0;
					DateTime dummyDate = Convert.ToDateTime(FromDate);
					string FromDateVal = dummyDate.ToString("yyyy-MM-dd");
					dummyDate = Convert.ToDateTime(ToDate);
					string ToDateVal = dummyDate.ToString("yyyy-MM-dd");

					// The entry object is filled from the arguments alone, without reading the
					// stored row. Fields the client leaves out are therefore sent as empty or
					// default values.
					objLeaveEntry.LeaveEntryId = Convert.ToInt32(LeaveEntryId);
					objLeaveEntry.FromDate = Convert.ToDateTime(FromDateVal);
					objLeaveEntry.ToDate = Convert.ToDateTime(ToDateVal);
					objLeaveEntry.Remarks = Remarks;

					// Checked before any write, so a refused approval leaves the entry untouched.
					if (IsApproved && !CanApproveForEmployee(objEmployee, EmployeeId))
					{
						return "Not authorised to approve this leave.";
					}

					// The stored flag uses -1 for approved and 0 for not approved, matching the
					// IsApproved filters in the listings.
					if (IsApproved)
					{
						objLeaveEntry.IsApproved = Convert.ToString(-1);
					}
					else
					{
						objLeaveEntry.IsApproved = Convert.ToString(0);
					}

					objLeaveEntry.LeaveTypeId = Convert.ToInt32(LeaveTypeId);

					objLeaveEntry.ApprovedBy = "";

					// IsApprovedFlag starts from the new state and is adjusted after the update by
					// comparing it with PreviousApproved.
					string IsApprovedFlag = "";
					if (IsApproved)
					{
						IsApprovedFlag = "Approved";
						objLeaveEntry.ApprovedBy = objEmployee.EmployeeName;
					}
					else
					{
						IsApprovedFlag = "Not Approved";
						objLeaveEntry.ApprovedBy = "";
					}

					// Same duration rule as ApplyEmployeeLeave: partial-day statuses pin ToDate to
					// FromDate.
					if (LeaveDurationStatus == "FullDay")
					{
						objLeaveEntry.LeaveStatus = "FullDay";
						objLeaveEntry.ToDate = Convert.ToDateTime(ToDateVal);
					}
					else if (LeaveDurationStatus == "3/4Day")
					{
						objLeaveEntry.LeaveStatus = "3/4Day";
						objLeaveEntry.ToDate = Convert.ToDateTime(FromDateVal);
					}
					else if (LeaveDurationStatus == "HalfDay")
					{
						objLeaveEntry.LeaveStatus = "HalfDay";
						objLeaveEntry.ToDate = Convert.ToDateTime(FromDateVal);
					}
					else if (LeaveDurationStatus == "QuarterDay")
					{
						objLeaveEntry.LeaveStatus = "QuarterDay";
						objLeaveEntry.ToDate = Convert.ToDateTime(FromDateVal);
					}

					System.Collections.ArrayList alEmployees = new System.Collections.ArrayList();
					alEmployees.Add(EmployeeId);
					objLeaveEntry.EmployeeList = alEmployees;

					objLeaveEntry.LastModifiedBy = objEmployee.EmployeeName;

					objLeaveEntry.EmployeeId = Convert.ToInt32(EmployeeId);

					// LeaveEntryId comes from the client. An id of 0 or below skips the update and
					// falls through to the final 'Success'.
					if (objLeaveEntry.LeaveEntryId > 0)
					{
						eTimeTrackLiteLibrary.Manage.MobileServiceManagement.UpdateLeaveEntryById(objLeaveEntry, ref objError);


						if (objError.Message != "")
						{
							string message = objError.Message;
							return message;
						}
						else
						{
							string CreatedDateStr = "";
							try
							{
								// An unparsable CreatedDate leaves the 'Date Applied' cell blank
								// instead of failing the call.
								DateTime dummyDate1 = Convert.ToDateTime(CreatedDate);
								CreatedDateStr = dummyDate1.ToString("yyyy-MM-dd HH:mm");
							}
							catch (Exception exp)
							{
								CreatedDateStr = "";
							}

							// The mail wording follows the change. False to true gives 'Approved',
							// true to false gives 'cancel', false to false gives 'Not Approved',
							// and true to true keeps the 'Approved' set earlier.
							if (PreviousApproved != IsApproved)
							{
								IsApprovedFlag = "cancel";
								if (IsApproved)
								{
									IsApprovedFlag = "Approved";
								}
							}
							else if (PreviousApproved == IsApproved && IsApproved == false)
							{
								IsApprovedFlag = "Not Approved";
							}

							// Filling an empty ApprovedBy with the caller's name makes the mail
							// name who acted, also for cancellations and rejections. This runs
							// after UpdateLeaveEntryById, so the value passed to the update stayed
							// empty in those cases.
							if (objLeaveEntry.ApprovedBy == "")
							{
								objLeaveEntry.ApprovedBy = objEmployee.EmployeeName;
							}

							Employee LoginEmployee = new Employee();
							objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
							LoginEmployee.EmployeeId = Convert.ToInt32(EmployeeId);
							eTimeTrackLiteLibrary.Manage.EmployeeManagement.GetEmployeeDetailsById(ref LoginEmployee, ref objError);

							string respose = "";
							// LeaveDays comes from the FromDate and ToDate arguments as sent,
							// inclusive, so day 10 to day 12 gives 3. It is not adjusted for
							// partial-day statuses that stored a single day.
							int LeaveDays = Convert.ToInt32(DateAndTime.DateDiff(DateInterval.Day, Convert.ToDateTime(FromDate), Convert.ToDateTime(ToDate), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1);

							respose = GenerateLeaveTemplates(LoginEmployee.EmployeeName, LeaveTypeName, IsApprovedFlag, CreatedDateStr, FromDate, Convert.ToString(LeaveDays), Remarks, objLeaveEntry.ApprovedBy, ToDate, objLeaveEntry.LeaveStatus);

							// Mail problems do not change the result: SendLeaveMailToEmployee
							// catches exceptions from Sendmail and ignores the text it returns.
							SendLeaveMailToEmployee(Convert.ToInt32(EmployeeId), respose, IsApproved, PreviousApproved);

							return "Leave Entry Updated Successfully. ";
						}
					}
				}
				else
				{
					return "Logged in employee not exists in DB.";
				}
			}
			catch (Exception exp)
			{
				return "Fail";
			}

			return "Success";
		}

		/// <summary>
		/// Sends the same leave-application mail to each head in DepartmentHeads, a comma-separated
		/// list of 'code:...' items. Only the part before the first ':' is used as an employee
		/// code, so 'E1:A,E2:B' sends up to two mails. Heads whose lookup reports an error or who
		/// have no email are skipped. The returned text is that of the last Sendmail call made, or
		/// empty when no mail was sent.
		/// </summary>
		public string SendLeaveMailToDepartmentHead(eTimeTrackLiteLibrary.Data.Master.LeaveEntry objLeaveEntry, string FromDateVal, string ToDateVal, string LeaveTypeId, string LeaveTypeName, string EmployeeId, string EmployeeCode, string EmployeeName, string Gender, string Remarks, string DepartmentHeads)
		{
			string respose = "";

			string fromdate = FromDateVal;
			string todate = ToDateVal;

			// The subject uses FromDateVal and ToDateVal exactly as the client sent them, while
			// the body shows the stored dates as dd-MMM-yyyy.
			string Subject = LeaveTypeName + " Leave Applied By Employee '" + EmployeeCode + ":" + EmployeeName + "' from " + fromdate + " To " + todate + "";
			string Body = GenerateMailBodyContentForLeave(objLeaveEntry, EmployeeId, EmployeeCode, Gender, EmployeeName, LeaveTypeId, Remarks);

			Body = Body + "<br />To Approve the Leave of <b>" + EmployeeName + "</b> , use Attendance Portal Link/MobileApp.<br />";


			string MailBody = "";
			string[] arrDepartmentHead = DepartmentHeads.Split(',');

			if (arrDepartmentHead.Length > 0)
			{
				for (int i = 0; i < arrDepartmentHead.Length; i++)
				{
					string arrDepartmentHeadItem = arrDepartmentHead[i].ToString();
					string[] headList = arrDepartmentHeadItem.Split(':');

					MailBody = "";
					MailBody = Body;


					Employee objEmployee = new Employee();
					var objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
					objEmployee.EmployeeCode = headList[0].ToString();
					EmployeeManagement.GetEmployeeotherDetailsByCode(ref objEmployee, ref objError);


					// The non-short-circuit & evaluates both tests. A mail is sent only when the
					// lookup reported no error and found an address.
					if (objError.Message == "" & objEmployee.Email != "")
					{
						respose = MailManagement.Sendmail(objEmployee.Email, Subject, MailBody, true, false);
					}
				}
			}

			return respose;
		}

		/// <summary>
		/// Builds the HTML body of a leave application. It holds the applicant's code and name, the
		/// leave type's full and short names with LeaveStatus, the stored From and To dates as
		/// dd-MMM-yyyy, the remarks and a table of allowed and taken days per leave type. The table
		/// comes from GetLeaveTypeDetails for the current server year, not for the year of the
		/// leave dates.
		/// </summary>
		public string GenerateMailBodyContentForLeave(eTimeTrackLiteLibrary.Data.Master.LeaveEntry objLeaveEntry, string EmployeeId, string EmployeeCode, string Gender, string EmployeeName, string LeaveTypeId, string Remarks)
		{

			string MsgBody;
			MsgBody = "";
			MsgBody = MsgBody + "<table cellpadding='0' cellspacing='0' style='border-right: #CCCCCC thin solid; border-top: #CCCCCC thin solid; border-left: #CCCCCC thin solid; border-bottom: #CCCCCC thin solid;font-family:Verdana; font-size: 13px;'>";
			MsgBody = MsgBody + "<tr>";
			MsgBody = MsgBody + "<td colspan='2' align='center'  style=' border-bottom: #CCCCCC thin solid; font-family:Verdana; font-size: 15px;background-color: #365167;color: White;'>&nbsp;<b>Leave Application </b>";
			MsgBody = MsgBody + "</td>";
			MsgBody = MsgBody + " </tr>";
			MsgBody = MsgBody + " <tr>";
			MsgBody = MsgBody + " <td align='right' style='border-right: #CCCCCC 1px solid;  border-bottom: #CCCCCC 1px solid;background-color: #cbe0f4;' ><b>&nbsp;&nbsp;From:&nbsp;&nbsp;</b>";
			MsgBody = MsgBody + " </td>";
			MsgBody = MsgBody + " <td  style='border-right: #CCCCCC 1px solid;  border-bottom: #CCCCCC 1px solid; width: 464px;' >";
			MsgBody = MsgBody + "&nbsp;&nbsp;" + EmployeeCode + ":" + EmployeeName + "";
			MsgBody = MsgBody + "</td></tr>";
			MsgBody = MsgBody + "<tr>";
			MsgBody = MsgBody + " <td align='right'  style='border-right: #CCCCCC 1px solid;  border-bottom: #CCCCCC 1px solid;background-color: #cbe0f4;' >";
			MsgBody = MsgBody + "<b>&nbsp;&nbsp; Leave Applied:&nbsp;&nbsp;</b> ";
			MsgBody = MsgBody + " </td>";

			MsgBody = MsgBody + "<td  style='border-right: #CCCCCC 1px solid;  border-bottom: #CCCCCC 1px solid; width: 464px;' >";
			eTimeTrackLiteLibrary.Data.Master.LeaveType objLeaveType = new eTimeTrackLiteLibrary.Data.Master.LeaveType();
			objLeaveType.LeaveTypeId = Convert.ToInt32(LeaveTypeId);
			var objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
			// Loads the leave type by id for its full and short names; the LeaveTypeName sent by
			// the client appears only in the subject.
			eTimeTrackLiteLibrary.Manage.LeaveTypeManagement.GetLeaveTypeDetailsById(ref objLeaveType, ref objError);

			MsgBody = MsgBody + " &nbsp;&nbsp;" + objLeaveType.LeaveTypeFName + "(" + objLeaveType.LeaveTypeSName + ")&nbsp;" + objLeaveEntry.LeaveStatus;
			MsgBody = MsgBody + "</td> </tr>";




			MsgBody = MsgBody + "<tr>";
			MsgBody = MsgBody + "<td align='right'  style='border-right: #CCCCCC 1px solid;  border-bottom: #CCCCCC 1px solid;background-color: #cbe0f4;' ><b>&nbsp;&nbsp;From Date:&nbsp;&nbsp;</b>";
			MsgBody = MsgBody + " </td>";
			MsgBody = MsgBody + "<td  style='border-right: #CCCCCC 1px solid;  border-bottom: #CCCCCC 1px solid; width: 464px;' >";

			MsgBody = MsgBody + "&nbsp;&nbsp;" + objLeaveEntry.FromDate.ToString("dd-MMM-yyyy");
			MsgBody = MsgBody + " </td></tr>";
			MsgBody = MsgBody + " <tr>";
			MsgBody = MsgBody + "<td align='right'  style='border-right: #CCCCCC 1px solid;  border-bottom: #CCCCCC 1px solid;background-color: #cbe0f4;' ><b>&nbsp;&nbsp;To Date:&nbsp;&nbsp;</b>";
			MsgBody = MsgBody + "   </td>";
			MsgBody = MsgBody + "   <td style='border-right: #CCCCCC 1px solid;  border-bottom: #CCCCCC 1px solid; width: 464px;' >";
			MsgBody = MsgBody + " &nbsp;&nbsp;" + objLeaveEntry.ToDate.ToString("dd-MMM-yyyy");
			MsgBody = MsgBody + "   </td>";
			MsgBody = MsgBody + "  </tr>";

			MsgBody = MsgBody + " <tr>";
			MsgBody = MsgBody + "<td align='right'  style='border-right: #CCCCCC 1px solid;  border-bottom: #CCCCCC 1px solid;background-color: #cbe0f4;' > <b>&nbsp;&nbsp;Remarks:&nbsp;&nbsp;</b>";
			MsgBody = MsgBody + "   </td>";
			MsgBody = MsgBody + "<td  style='border-right: #CCCCCC 1px solid;  border-bottom: #CCCCCC 1px solid; width: 464px;' >";
			MsgBody = MsgBody + " &nbsp;&nbsp;" + Remarks;
			MsgBody = MsgBody + "   </td>";
			MsgBody = MsgBody + "  </tr>";
			MsgBody = MsgBody + " <tr>";
			MsgBody = MsgBody + "<td colspan='2' align='center'  style=' border-top: #CCCCCC thin solid; border-bottom: #CCCCCC thin solid; background-color: #365167; font-family:Verdana; font-size: 15px;color: White;'> &nbsp;<strong>Leave Summary </strong>";
			MsgBody = MsgBody + "   </td>";
			MsgBody = MsgBody + " </tr>";
			MsgBody = MsgBody + " <tr>";
			MsgBody = MsgBody + "<td colspan='2'  style='border-right: #CCCCCC 1px solid;  border-bottom: #CCCCCC 1px solid;' >";
			MsgBody = MsgBody + "  <table  cellpadding='0' cellspacing='0' >";
			MsgBody = MsgBody + " <tr>";
			MsgBody = MsgBody + "<th   style='border-right: #CCCCCC 1px solid;  border-bottom: #CCCCCC 1px solid;background-color: #cbe0f4;' ' >&nbsp;&nbsp;&nbsp;Leave Type&nbsp;&nbsp;&nbsp;</th>";
			MsgBody = MsgBody + "<th style='border-right: #CCCCCC 1px solid;  border-bottom: #CCCCCC 1px solid;background-color: #cbe0f4; ' >&nbsp;&nbsp;&nbsp;Allowed Leave&nbsp;&nbsp;&nbsp;</th>";
			MsgBody = MsgBody + "<th style='  border-bottom: #CCCCCC 1px solid;width:360px;background-color: #cbe0f4;' >&nbsp;&nbsp;&nbsp;Leave Taken</th>";
			MsgBody = MsgBody + "</tr>";

			DataSet dsDatasettxt = new DataSet();
			objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();

			// Calls GetLeaveTypeDetails with a fresh DataSet, which receives exactly one table, so
			// Tables[0] is its result. The computed balance column is not shown in the mail.
			GetLeaveTypeDetails(EmployeeId, DateTime.Now.Year.ToString(), Gender, ref dsDatasettxt, ref objError);
			foreach (DataRow row in dsDatasettxt.Tables[0].Rows)
			{
				MsgBody = MsgBody + " <tr>";
				MsgBody = MsgBody + "<td style='border-right: #CCCCCC 1px solid;  border-bottom: #CCCCCC 1px solid;' >&nbsp;&nbsp;" + row["LeaveTypeSName"].ToString() + "&nbsp;&nbsp;</td>";
				MsgBody = MsgBody + "<td   style='border-right: #CCCCCC 1px solid;  border-bottom: #CCCCCC 1px solid; ' >&nbsp;&nbsp;" + row["ActualLeaves"].ToString() + "&nbsp;&nbsp;</td>";
				MsgBody = MsgBody + "<td   style='  border-bottom: #CCCCCC 1px solid;width:360px' >&nbsp;&nbsp;" + row["LeaveTaken"].ToString() + "&nbsp;&nbsp;</td>";
				MsgBody = MsgBody + "</tr>";
			}
			MsgBody = MsgBody + "</table>";
			MsgBody = MsgBody + " </td>";
			MsgBody = MsgBody + " </tr>";
			MsgBody = MsgBody + "</table>";

			return MsgBody;
		}

		/// <summary>
		/// Builds the HTML body of the mail sent to an employee after an update. LeaveStatus picks
		/// the label shown before ApprovedBy: 'cancel' gives 'Cancelled By', 'Not Approved' gives
		/// 'Not Approved By', and any other value gives 'Approved by'. FromDate and ToDate are
		/// parsed and shown as dd-MMM-yyyy, so an unparsable value throws to the caller.
		/// </summary>
		public string GenerateLeaveTemplates(string EmpName, string LeaveType, string LeaveStatus, string DateApplied, string FromDate, string Days, string ApprovalRemarks, string ApprovedBy, string ToDate, string LeaveAppliedFor)
		{
			string MsgBody;
			MsgBody = "";
			// Interaction.IIf evaluates both branches before choosing one. Every branch here is a
			// string literal, so evaluating both has no side effect.
			string ApprovedStatus = Convert.ToString(Interaction.IIf(LeaveStatus == "cancel", "Cancelled By", Interaction.IIf(LeaveStatus == "Not Approved", "Not Approved By", "Approved by")));
			MsgBody = MsgBody + "<table cellspacing='0' cellpadding='0' style='border-left: #999999 thin solid; border-right: #999999 thin solid; '>";
			MsgBody = MsgBody + "<tr style='background-color:#80C0FF;'>";
			MsgBody = MsgBody + "<td colspan='3' align='center' style='height: 26px'>";
			MsgBody = MsgBody + "&nbsp; <strong>" + EmpName + "</strong></td>";
			MsgBody = MsgBody + "</tr>";
			MsgBody = MsgBody + "<tr>";
			MsgBody = MsgBody + "<td style='font-family: Verdana;font-size: 11px;color: #000000;\t height: 26px;'><b>Leave Type:&nbsp;</b>" + LeaveType + "&nbsp;&nbsp;</td>";
			MsgBody = MsgBody + "<td style='font-family: Verdana;font-size: 11px;color: #000000;\t height: 26px;'><b>LeaveStatus:&nbsp;</b>" + LeaveStatus + "&nbsp;&nbsp;</td>";
			MsgBody = MsgBody + "<td style='font-family: Verdana;font-size: 11px;color: #000000;\theight: 26px;'><b>Date Applied:&nbsp;</b>" + DateApplied + "&nbsp;&nbsp;</td>";
			MsgBody = MsgBody + "</tr>";
			MsgBody = MsgBody + "<tr>";
			MsgBody = MsgBody + "<td style='font-family: Verdana;font-size: 11px;color: #000000;\theight: 26px;'><b>From Date:&nbsp;</b>" + Convert.ToDateTime(FromDate).ToString("dd-MMM-yyyy") + "&nbsp;&nbsp;</td>";
			MsgBody = MsgBody + "<td style='font-family: Verdana;font-size: 11px;color: #000000;\theight: 26px;'><b>To Date:&nbsp;</b>" + Convert.ToDateTime(ToDate).ToString("dd-MMM-yyyy") + "&nbsp;&nbsp;</td>";
			MsgBody = MsgBody + "<td style='font-family: Verdana;font-size: 11px;color: #000000;\theight: 26px;'><b>Leave Applied:&nbsp;</b>" + LeaveAppliedFor + "</td>";
			MsgBody = MsgBody + "</tr>";
			MsgBody = MsgBody + "<tr>";
			MsgBody = MsgBody + "<td style='font-family: Verdana;font-size: 11px;color: #000000;\theight: 26px;'><b>Approval Remarks</b></td>";
			MsgBody = MsgBody + "<td colspan='2' style='width:350px;font-family: Verdana;font-size: 11px;color: #000000;'>" + ApprovalRemarks + "</td>";
			MsgBody = MsgBody + "</tr>";
			MsgBody = MsgBody + "<tr>";
			MsgBody = MsgBody + "<td style='font-family: Verdana;font-size: 11px;color: #000000;\theight: 26px;'><b>" + ApprovedStatus + "</b></td>";
			MsgBody = MsgBody + "<td style='font-family: Verdana;font-size: 11px;color: #000000;\theight: 26px;'>" + ApprovedBy + "&nbsp;&nbsp;</td>";
			MsgBody = MsgBody + "</tr>";
			MsgBody = MsgBody + "<tr style='background-color:#80C0FF;'>";
			MsgBody = MsgBody + "<td colspan='3' align='center' style='height: 26px'>&nbsp; </td></tr>";
			MsgBody = MsgBody + "</table>";

			return MsgBody;
		}
		/// <summary>
		/// Mails the employee the given HTML body under a subject built from the approval change.
		/// Both flags false gives 'Not Approved', IsApproved true gives 'Approved', and approved
		/// before but not now gives 'Cancelled'. Only the Sendmail call is inside the try, so
		/// anything thrown before it reaches the calling method.
		/// </summary>
		public void SendLeaveMailToEmployee(int EmployeeId, string MailContent, Boolean IsApproved, Boolean PreviousApproved)
		{
			// Mail Sending to Employee

			string ApprovedStatus = "Cancelled";
			if (PreviousApproved == IsApproved && IsApproved == false)
			{
				ApprovedStatus = "Not Approved";
			}
			else if (IsApproved)
			{
				ApprovedStatus = "Approved";
			}

			Employee empdata = new Employee();
			empdata.EmployeeId = EmployeeId;
			var objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
			eTimeTrackLiteLibrary.Manage.EmployeeManagement.GetEmployeeotherDetailsById(ref empdata, ref objError);

			string Subject = "Your leave request has been " + ApprovedStatus;
			string SendMailMobileNoList = "";
			// The recipient is the Email loaded for EmployeeId just above.
			SendMailMobileNoList = empdata.Email;
			try
			{
				string strMessageStatus = MailManagement.Sendmail(SendMailMobileNoList, Subject, MailContent, true, false);
			}
			catch (Exception exp)
			{

			}
		}

		#endregion
		#region Employees Details

		/// <summary>
		/// LoginName can be login name of any employee
		/// </summary>
		/// <param name="LoginName"></param>
		/// <returns>Returns JSON string </returns>
		[WebMethod]
		[System.Web.Script.Services.ScriptMethod(ResponseFormat = System.Web.Script.Services.ResponseFormat.Json)]
		public string GetEmployeeODEntries(string LoginName, string FromDate, string ToDate, string AccessType, string ODStatus, string EmployeeCode)
		{
			// Lists OD entries (SpecialEntry rows) that overlap the requested period as JSON, for
			// the caller or for other employees in the caller's departments, filtered on approval
			// by ODStatus. The filter follows GetEmployeeLeaveEntries step for step and is closed
			// by SpecialEntryId > 0. Items carry SpecialEntryId, IsApproved and CreatedDate, which
			// UpdateEmployeeOD and DeleteODEntry take as arguments.
			JavaScriptSerializer js = new JavaScriptSerializer();
			js.MaxJsonLength = Int32.MaxValue;

			List<EmployeeObj> objList = new List<EmployeeObj>();
			try
			{
				Boolean isValidEmployee = false;

				eTimeTrackLiteLibrary.Data.Common.ErrorObj objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
				DataSet varDataset = new DataSet();

				var objEmployee = new eTimeTrackLiteLibrary.Data.Master.Employee();

				eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeesDetailsByLoginName(LoginName, ref varDataset, ref objError);

				string sempid = "";

				try
				{
					sempid = varDataset.Tables[0].Rows[0]["EmployeeId"].ToString();

					objEmployee.EmployeeId = Convert.ToInt32(sempid);
					objEmployee.CompanyId = Convert.ToInt32(varDataset.Tables[0].Rows[0]["CompanyId"].ToString());

					objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
					eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeeDepartmentsList(ref objEmployee, ref objError);
				}

				catch (Exception exp)
				{

				}



				if (sempid != "")
				{
					objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
					string strFilter = "";

					// Keeps an entry that starts in the range, ends in it or spans it, with both
					// bounds inclusive.
					strFilter = strFilter + " ((FromDate >= #" + Convert.ToDateTime(FromDate).ToString("yyyy-MM-dd") + "# and " + " FromDate <= #" + Convert.ToDateTime(ToDate).ToString("yyyy-MM-dd") + "#) or " +
						" (ToDate >= #" + Convert.ToDateTime(FromDate).ToString("yyyy-MM-dd") + "# and " + " ToDate <= #" + Convert.ToDateTime(ToDate).ToString("yyyy-MM-dd") + "# ) or " +
						" (FromDate <= #" + Convert.ToDateTime(FromDate).ToString("yyyy-MM-dd") + "# and " + " ToDate >= #" + Convert.ToDateTime(ToDate).ToString("yyyy-MM-dd") + "# )) and ";

					if (AccessType == "self")
					{
						strFilter = strFilter + " EmployeeId='" + sempid + "' and ";
					}
					else
					{
						strFilter = strFilter + " CompanyId=" + objEmployee.CompanyId + " and ";

						System.Collections.ArrayList departmentIDList = new System.Collections.ArrayList();
						departmentIDList = objEmployee.EmployeeDepartmentList;
						strFilter = strFilter + " DepartmentId in(";
						foreach (var DepartmentId in departmentIDList)
						{
							int intDepartmentId = Convert.ToInt32(DepartmentId);
							strFilter = strFilter + Convert.ToString(intDepartmentId) + ",";
						}
						// An empty department list throws at Remove, and the outer catch returns
						// an empty JSON list.
						strFilter = strFilter.Remove(strFilter.LastIndexOf(",")) + ") and ";

						strFilter = strFilter + " EmployeeId<>" + sempid + " and ";

						if (EmployeeCode != "" && EmployeeCode != "All")
						{

							strFilter = strFilter + "  EmployeeCode Like '%" + (EmployeeCode ?? "").Replace("'", "''") + "%' and  ";
						}

					}

					// 'All' adds nothing, 'Approved' keeps IsApproved -1, and any other value
					// keeps IsApproved 0.
					if (ODStatus != "All")
					{
						if (ODStatus == "Approved")
						{
							strFilter = strFilter + "  IsApproved= -1 and ";
						}
						else
						{
							strFilter = strFilter + "  IsApproved=0 and  ";
						}
					}

					strFilter = strFilter + "  SpecialEntryId >0 ";

					DataSet varDatasetatt = new DataSet();
					objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
					eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetODEntries(LoginName, strFilter, ref varDatasetatt, ref objError);

					if (varDatasetatt.Tables[0].Rows.Count > 0)
					{
						for (int i = 0; i < varDatasetatt.Tables[0].Rows.Count; i++)
						{
							EmployeeObj objData = new EmployeeObj();

							objData.EmployeeCode = varDatasetatt.Tables[0].Rows[i]["EmployeeCode"].ToString();
							objData.EmployeeName = varDatasetatt.Tables[0].Rows[i]["EmployeeName"].ToString();
							objData.SpecialEntryId = Convert.ToInt32(varDatasetatt.Tables[0].Rows[i]["SpecialEntryId"].ToString());
							objData.SpecialType = varDatasetatt.Tables[0].Rows[i]["SpecialType"].ToString();
							objData.EmployeeId = Convert.ToInt32(varDatasetatt.Tables[0].Rows[i]["EmployeeId"].ToString());
							objData.FromDate = Convert.ToDateTime(varDatasetatt.Tables[0].Rows[i]["Fromdate"]).ToString("yyyy-MM-dd");
							objData.ToDate = Convert.ToDateTime(varDatasetatt.Tables[0].Rows[i]["Todate"]).ToString("yyyy-MM-dd");
							objData.Duration = varDatasetatt.Tables[0].Rows[i]["Duration"].ToString();
							// Both pairs of begin and end times are passed on as the stored text,
							// without formatting.
							objData.BeginTime = varDatasetatt.Tables[0].Rows[i]["BeginTime"].ToString();
							objData.EndTime = varDatasetatt.Tables[0].Rows[i]["EndTime"].ToString();
							objData.BeginTime2 = varDatasetatt.Tables[0].Rows[i]["BeginTime2"].ToString();
							objData.EndTime2 = varDatasetatt.Tables[0].Rows[i]["EndTime2"].ToString();
							objData.IsApproved = varDatasetatt.Tables[0].Rows[i]["IsApproved"].ToString();
							objData.Remarks = varDatasetatt.Tables[0].Rows[i]["Remarks"].ToString();
							objData.CreatedDate = Convert.ToDateTime(varDatasetatt.Tables[0].Rows[i]["CreatedDate"]).ToString("yyyy-MM-dd HH:mm:ss");

							objList.Add(objData);

						}
					}
				}
				else
				{
					JavaScriptSerializer jsss = new JavaScriptSerializer();
					return jsss.Serialize(objList);
				}
			}
			catch (Exception exp)
			{
				JavaScriptSerializer jsss = new JavaScriptSerializer();
				return jsss.Serialize(objList);
			}

			try
			{
				return js.Serialize(objList);
			}
			catch (Exception exp)
			{
				return "Maximum result length crossed.";
			}

		}

		#region ApplyEmployeeOD

		/// <param name="LoginName"></param>
		/// <param name="EmployeeId"></param>
		/// <returns>Returns status message </returns>
		[WebMethod]
		public string ApplyEmployeeOD(string LoginName, string EmployeeId, string FromDate, string ToDate, string BeginTime, string EndTime, string Duration, string Remarks, string DepartmentHeads)
		{
			// Creates an unapproved OD entry of SpecialType 'OD' for EmployeeId, after the same
			// owner-or-approver check used for leave, and can then mail the listed department
			// heads. Unlike leave, there is no duration status and no balance check: BeginTime,
			// EndTime and Duration are stored as sent. A manager error is returned with '::Error
			// from Server' appended.
			try
			{
				Boolean isValidEmployee = false;

				eTimeTrackLiteLibrary.Data.Common.ErrorObj objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
				DataSet varDataset = new DataSet();

				var objEmployee = new eTimeTrackLiteLibrary.Data.Master.Employee();

				eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeesDetailsByLoginName(LoginName, ref varDataset, ref objError);

				string sempid = "";
				string Gender = "";

				try
				{
					sempid = varDataset.Tables[0].Rows[0]["EmployeeId"].ToString();
					Gender = varDataset.Tables[0].Rows[0]["Gender"].ToString();

					objEmployee.EmployeeId = Convert.ToInt32(sempid);
					objEmployee.CompanyId = Convert.ToInt32(varDataset.Tables[0].Rows[0]["CompanyId"].ToString());
					objEmployee.EmployeeName = varDataset.Tables[0].Rows[0]["EmployeeName"].ToString();
					objEmployee.Gender = varDataset.Tables[0].Rows[0]["Gender"].ToString();
					objEmployee.EmployeeCode = varDataset.Tables[0].Rows[0]["EmployeeCode"].ToString();

					objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
					eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeeDepartmentsList(ref objEmployee, ref objError);
				}

				catch (Exception exp)
				{

				}



				if (sempid != "")
				{
					if (!CanModifyEmployeeEntry(LoginName, EmployeeId))
					{
						return "Not authorised to apply OD for this employee.";
					}


					objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();

					eTimeTrackLiteLibrary.Data.Master.SpecialEntry objSpecialEntry = new eTimeTrackLiteLibrary.Data.Master.SpecialEntry();
					ArrayList alFailedEmployees = new ArrayList();
					objSpecialEntry.SpecialEntryId = 0;
					// Going through yyyy-MM-dd and back drops any time of day from both dates.
					DateTime dummyDate = Convert.ToDateTime(FromDate);
					string FromDateVal = dummyDate.ToString("yyyy-MM-dd");
					dummyDate = Convert.ToDateTime(ToDate);
					string ToDateVal = dummyDate.ToString("yyyy-MM-dd");
					objSpecialEntry.FromDate = Convert.ToDateTime(FromDateVal);
					objSpecialEntry.ToDate = Convert.ToDateTime(ToDateVal);
					objSpecialEntry.Remarks = Remarks;
					// New OD entries start unapproved with an empty ApprovedBy.
					objSpecialEntry.IsApproved = Convert.ToString(0);
					objSpecialEntry.BeginTime = BeginTime;
					objSpecialEntry.EndTime = EndTime;
					objSpecialEntry.Duration = Duration;
					objSpecialEntry.SpecialType = "OD";

					objSpecialEntry.EmployeeId = Convert.ToInt32(EmployeeId);

					System.Collections.ArrayList alEmployees = new System.Collections.ArrayList();
					// The list here holds the parsed int id, whereas the leave methods and
					// UpdateEmployeeOD add the id string.
					alEmployees.Add(objSpecialEntry.EmployeeId);
					objSpecialEntry.EmployeeList = alEmployees;




					objSpecialEntry.LastModifiedBy = objEmployee.EmployeeName;
					objSpecialEntry.ApprovedBy = "";
					if (objSpecialEntry.SpecialEntryId == 0)
					{
						eTimeTrackLiteLibrary.Manage.MobileServiceManagement.AddODEntry(objSpecialEntry, ref objError);

						if (objError.Message != "")
						{
							string message = objError.Message + "::Error from Server";
							return message;
						}
						else
						{
							//Mail Notification
							string DepartmentHeads_Local = DepartmentHeads;
							if (DepartmentHeads_Local != "")
							{
								//Mail Functionality To Approve Department Heads

								Employee objODEmployee = new Employee();
								objODEmployee.EmployeeId = objSpecialEntry.EmployeeId;
								EmployeeManagement.GetEmployeeDetailsById(ref objODEmployee, ref objError);

								// Mail details come from the target employee reloaded by id. An
								// empty mail result counts as success; any other text is returned
								// even though the entry is already added.
								string respose = SendODMailToDepartmentHead(FromDate, ToDate, BeginTime, EndTime, Convert.ToString(objODEmployee.EmployeeId), objODEmployee.EmployeeCode, objODEmployee.EmployeeName, objODEmployee.Gender, Remarks, DepartmentHeads);

								if (respose == "")
								{
									return "OD Request Submitted Successfully. ";
								}
								else
								{
									return respose;
								}
							}
							else
							{
								return "OD Request Submitted Successfully. ";
							}
						}
					}
				}
				else
				{
					return "Logged in employee not exists in DB.";
				}
			}
			catch (Exception exp)
			{
				return "Fail";
			}

			return "Success";
		}

		/// <summary>
		/// Deletes one OD entry after loading it by SpecialEntryId and applying
		/// CanModifyEmployeeEntry to its EmployeeId. A missing row gets the not-authorised message.
		/// A non-numeric id throws out of the web method because there is no try block.
		/// </summary>
		[WebMethod]
		public string DeleteODEntry(string LoginName, string ODEntryId)
		{

			eTimeTrackLiteLibrary.Data.Common.ErrorObj objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
			ArrayList alLeaveEntry = new ArrayList();

			int ileaveid = Convert.ToInt32(ODEntryId);
			alLeaveEntry.Add(ileaveid);

			DataSet dsODEntry = new DataSet();
			// The numeric id alone forms the filter, and the stored row's EmployeeId decides
			// authorisation.
			eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetODEntries(LoginName, " SpecialEntryId=" + ileaveid, ref dsODEntry, ref objError);
			if (dsODEntry.Tables.Count == 0 || dsODEntry.Tables[0].Rows.Count == 0 || !CanModifyEmployeeEntry(LoginName, dsODEntry.Tables[0].Rows[0]["EmployeeId"].ToString()))
			{
				return "Not authorised to delete this OD entry.";
			}
			objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
			eTimeTrackLiteLibrary.Manage.MobileServiceManagement.DeleteODEntryById(alLeaveEntry, ref objError);

			if (objError.Message != "")
			{
				return objError.Message;
			}
			else
			{
				return "OD Entry Deleted Successfully. ";
			}
		}





		/// <param name="LoginName"></param>
		/// <param name="EmployeeId"></param>
		/// <returns>Returns status message </returns>
		[WebMethod]
		public string UpdateEmployeeOD(string LoginName, string EmployeeId, string FromDate, string ToDate, string BeginTime, string EndTime, string Duration, string Remarks, Boolean IsApproved, string ApprovedBy, string ODEntryId, Boolean PreviousApproved, string CreatedDate)
		{
			// Rewrites an existing OD entry and mails the employee, in the same way as
			// UpdateEmployeeLeave. The owner-or-approver check comes first, approval also needs
			// CanApproveForEmployee, and ApprovedBy is set from the caller's name. BeginTime,
			// EndTime and Duration are taken from the arguments. An id of 0 or below skips the
			// update and the call returns 'Success'.
			try
			{
				Boolean isValidEmployee = false;

				eTimeTrackLiteLibrary.Data.Common.ErrorObj objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
				DataSet varDataset = new DataSet();

				var objEmployee = new eTimeTrackLiteLibrary.Data.Master.Employee();

				eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeesDetailsByLoginName(LoginName, ref varDataset, ref objError);

				string sempid = "";
				string Gender = "";

				try
				{
					sempid = varDataset.Tables[0].Rows[0]["EmployeeId"].ToString();
					Gender = varDataset.Tables[0].Rows[0]["Gender"].ToString();

					objEmployee.EmployeeId = Convert.ToInt32(sempid);
					objEmployee.CompanyId = Convert.ToInt32(varDataset.Tables[0].Rows[0]["CompanyId"].ToString());
					objEmployee.EmployeeName = varDataset.Tables[0].Rows[0]["EmployeeName"].ToString();

					objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
					eTimeTrackLiteLibrary.Manage.MobileServiceManagement.GetEmployeeDepartmentsList(ref objEmployee, ref objError);
				}

				catch (Exception exp)
				{

				}



				if (sempid != "")
				{
					if (!CanModifyEmployeeEntry(LoginName, EmployeeId))
					{
						return "Not authorised to update this OD entry.";
					}


					objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();

					eTimeTrackLiteLibrary.Data.Master.SpecialEntry objSpecialEntry = new eTimeTrackLiteLibrary.Data.Master.SpecialEntry();
					objSpecialEntry.SpecialEntryId = 0;
					DateTime dummyDate = Convert.ToDateTime(FromDate);
					string FromDateVal = dummyDate.ToString("yyyy-MM-dd");
					dummyDate = Convert.ToDateTime(ToDate);
					string ToDateVal = dummyDate.ToString("yyyy-MM-dd");

					// As in the leave update, the entry is filled from the arguments alone,
					// without reading the stored row.
					objSpecialEntry.SpecialEntryId = Convert.ToInt32(ODEntryId);
					objSpecialEntry.FromDate = Convert.ToDateTime(FromDateVal);
					objSpecialEntry.ToDate = Convert.ToDateTime(ToDateVal);
					objSpecialEntry.Remarks = Remarks;

					// Refused before any write, so an employee cannot approve their own OD or one
					// outside their departments.
					if (IsApproved && !CanApproveForEmployee(objEmployee, EmployeeId))
					{
						return "Not authorised to approve this OD entry.";
					}

					if (IsApproved)
					{
						objSpecialEntry.IsApproved = Convert.ToString(-1);
					}
					else
					{
						objSpecialEntry.IsApproved = Convert.ToString(0);
					}

					objSpecialEntry.ApprovedBy = "";
					if (IsApproved)
					{
						objSpecialEntry.ApprovedBy = objEmployee.EmployeeName;
					}
					else
					{
						objSpecialEntry.ApprovedBy = "";
					}


					objSpecialEntry.Duration = Duration;
					objSpecialEntry.BeginTime = BeginTime;
					objSpecialEntry.EndTime = EndTime;
					objSpecialEntry.Duration = Duration;
					objSpecialEntry.SpecialType = "OD";

					System.Collections.ArrayList alEmployees = new System.Collections.ArrayList();
					alEmployees.Add(EmployeeId);
					objSpecialEntry.EmployeeList = alEmployees;




					objSpecialEntry.LastModifiedBy = objEmployee.EmployeeName;

					objSpecialEntry.EmployeeId = Convert.ToInt32(EmployeeId);

					if (objSpecialEntry.SpecialEntryId > 0)
					{
						eTimeTrackLiteLibrary.Manage.MobileServiceManagement.UpdateODEntryById(objSpecialEntry, ref objError);


						if (objError.Message != "")
						{
							string message = objError.Message;
							return message;
						}
						else
						{
							string CreatedDateStr = "";
							try
							{
								DateTime dummyDate1 = Convert.ToDateTime(CreatedDate);
								CreatedDateStr = dummyDate1.ToString("yyyy-MM-dd HH:mm");
							}
							catch (Exception exp)
							{
								CreatedDateStr = "";
							}


							string IsApprovedFlag = "";
							// Same wording rule as for leave: false to true gives 'Approved', true
							// to false gives 'cancel', and both false gives 'Not Approved'. Both
							// true leaves the flag empty, which the template shows as a blank
							// status with the label 'Approved by'.
							if (PreviousApproved != IsApproved)
							{
								IsApprovedFlag = "cancel";
								if (IsApproved)
								{
									IsApprovedFlag = "Approved";
								}
							}
							else if (PreviousApproved == IsApproved && IsApproved == false)
							{
								IsApprovedFlag = "Not Approved";
							}

							// Filled after UpdateODEntryById, so only the mail names the caller
							// for rejections and cancellations.
							if (objSpecialEntry.ApprovedBy == "")
							{
								objSpecialEntry.ApprovedBy = objEmployee.EmployeeName;
							}

							Employee LoginEmployee = new Employee();
							objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
							LoginEmployee.EmployeeId = Convert.ToInt32(EmployeeId);
							eTimeTrackLiteLibrary.Manage.EmployeeManagement.GetEmployeeDetailsById(ref LoginEmployee, ref objError);

							string respose = "";
							int LeaveDays = Convert.ToInt32(DateAndTime.DateDiff(DateInterval.Day, Convert.ToDateTime(FromDate), Convert.ToDateTime(ToDate), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1);

							// BeginTime and EndTime must parse as DateTime for the template. If
							// they do not, the exception returns 'Fail' although the update is
							// already saved.
							respose = GenerateODTemplates(LoginEmployee.EmployeeName, IsApprovedFlag, CreatedDateStr, FromDate, objSpecialEntry.BeginTime, objSpecialEntry.EndTime, Remarks, objSpecialEntry.ApprovedBy, ToDate);

							SendODMailToEmployee(Convert.ToInt32(EmployeeId), respose, IsApproved, PreviousApproved);


							return "OD Entry Updated Successfully. ";
						}
					}
				}
				else
				{
					return "Logged in employee not exists in DB.";
				}
			}
			catch (Exception exp)
			{
				return "Fail";
			}

			return "Success";
		}

		/// <summary>
		/// Sends the OD application mail to each head in DepartmentHeads, a comma-separated list of
		/// 'code:...' items, using only the part before the first ':' as the employee code. Heads
		/// without a clean lookup or an email address are skipped. The returned text is the last
		/// Sendmail result, or empty when nothing was sent.
		/// </summary>
		public string SendODMailToDepartmentHead(string FromDateVal, string ToDateVal, string BeginTime, string EndTime, string EmployeeId, string EmployeeCode, string EmployeeName, string Gender, string Remarks, string DepartmentHeads)
		{
			string respose = "";

			string fromdate = FromDateVal;
			string todate = ToDateVal;

			// Unlike the leave subject, the dates here are parsed and reformatted as dd-MMM-yyyy.
			// An unparsable date throws to ApplyEmployeeOD's catch and yields 'Fail' after the
			// entry was added.
			string Subject = " OD Applied By Employee '" + EmployeeCode + ":" + EmployeeName + "' from " + Convert.ToDateTime(fromdate).ToString("dd-MMM-yyyy") + " To " + Convert.ToDateTime(todate).ToString("dd-MMM-yyyy") + "";
			string Body = GenerateMailBodyContentForOD(FromDateVal, ToDateVal, BeginTime, EndTime, EmployeeId, EmployeeCode, Gender, EmployeeName, Remarks);

			Body = Body + "<br />To Approve the OD of <b>" + EmployeeName + "</b> , use Attendance Portal Link/MobileApp.<br />";


			string MailBody = "";

			string[] arrDepartmentHead = DepartmentHeads.Split(',');

			if (arrDepartmentHead.Length > 0)
			{
				for (int i = 0; i < arrDepartmentHead.Length; i++)
				{
					string arrDepartmentHeadItem = arrDepartmentHead[i].ToString();
					string[] headList = arrDepartmentHeadItem.Split(':');
					MailBody = "";
					MailBody = Body;


					Employee objEmployee = new Employee();
					var objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
					objEmployee.EmployeeCode = headList[0].ToString();
					EmployeeManagement.GetEmployeeotherDetailsByCode(ref objEmployee, ref objError);


					// The non-short-circuit & evaluates both tests. Mail goes out only with a
					// clean lookup and a non-empty address.
					if (objError.Message == "" & objEmployee.Email != "")
					{
						respose = MailManagement.Sendmail(objEmployee.Email, Subject, MailBody, true, false);
					}

				}
			}

			return respose;
		}

		/// <summary>
		/// Builds the HTML body of an OD application: the applicant's code and name, the dates as
		/// dd-MMM-yyyy, the begin and end times in 12-hour form, and the remarks. Unlike the leave
		/// mail, it has no leave summary.
		/// </summary>
		public string GenerateMailBodyContentForOD(string FromDateVal, string ToDateVal, string BeginTime, string EndTime, string EmployeeId, string EmployeeCode, string Gender, string EmployeeName, string Remarks)
		{

			string MsgBody;
			MsgBody = "";
			MsgBody = MsgBody + "<table cellpadding='0' cellspacing='0' style='border-right: #CCCCCC thin solid; border-top: #CCCCCC thin solid; border-left: #CCCCCC thin solid; border-bottom: #CCCCCC thin solid;font-family:Verdana; font-size: 13px;'>";
			MsgBody = MsgBody + "<tr>";
			MsgBody = MsgBody + "<td colspan='2' align='center'  style=' border-bottom: #CCCCCC thin solid; background-color: #365167;color: White;'>&nbsp;<b>OD Application </b>";
			MsgBody = MsgBody + "</td>";
			MsgBody = MsgBody + " </tr>";
			MsgBody = MsgBody + " <tr>";
			MsgBody = MsgBody + " <td align='right' style='border-right: #CCCCCC 1px solid;background-color: #cbe0f4;  border-bottom: #CCCCCC 1px solid;' ><b>&nbsp;&nbsp;From:&nbsp;&nbsp;</b>";
			MsgBody = MsgBody + " </td>";
			MsgBody = MsgBody + " <td  style='border-right: #CCCCCC 1px solid;  border-bottom: #CCCCCC 1px solid; width: 464px;' >";
			MsgBody = MsgBody + "&nbsp;&nbsp;" + EmployeeCode + ":" + EmployeeName + "";
			MsgBody = MsgBody + "</td></tr>";


			MsgBody = MsgBody + "<tr>";
			MsgBody = MsgBody + "<td align='right'  style='border-right: #CCCCCC 1px solid;background-color: #cbe0f4;  border-bottom: #CCCCCC 1px solid;' ><b>&nbsp;&nbsp;From Date:&nbsp;&nbsp;</b>";
			MsgBody = MsgBody + " </td>";
			MsgBody = MsgBody + "<td  style='border-right: #CCCCCC 1px solid;  border-bottom: #CCCCCC 1px solid; width: 464px;' >";

			MsgBody = MsgBody + "&nbsp;&nbsp;" + Convert.ToDateTime(FromDateVal).ToString("dd-MMM-yyyy");
			MsgBody = MsgBody + " </td></tr>";
			MsgBody = MsgBody + " <tr>";
			MsgBody = MsgBody + "<td align='right'  style='border-right: #CCCCCC 1px solid;background-color: #cbe0f4;  border-bottom: #CCCCCC 1px solid;' ><b>&nbsp;&nbsp;To Date:&nbsp;&nbsp;</b>";
			MsgBody = MsgBody + "   </td>";
			MsgBody = MsgBody + "   <td style='border-right: #CCCCCC 1px solid;  border-bottom: #CCCCCC 1px solid; width: 464px;' >";
			MsgBody = MsgBody + " &nbsp;&nbsp;" + Convert.ToDateTime(ToDateVal).ToString("dd-MMM-yyyy");
			MsgBody = MsgBody + "   </td>";
			MsgBody = MsgBody + "  </tr>";


			MsgBody = MsgBody + " <tr>";
			MsgBody = MsgBody + "<td align='right'  style='border-right: #CCCCCC 1px solid;background-color: #cbe0f4;  border-bottom: #CCCCCC 1px solid;' > <b>&nbsp;&nbsp;Begin Time:&nbsp;&nbsp;</b>";
			MsgBody = MsgBody + "   </td>";
			MsgBody = MsgBody + "<td  style='border-right: #CCCCCC 1px solid;  border-bottom: #CCCCCC 1px solid; width: 464px;' >";
			// Times are parsed with Convert.ToDateTime and shown as hh:mm tt, so '14:30' prints as
			// '02:30 PM'. A value that does not parse as a time throws.
			MsgBody = MsgBody + " &nbsp;&nbsp;" + Convert.ToDateTime(BeginTime).ToString("hh:mm tt");
			MsgBody = MsgBody + "   </td>";
			MsgBody = MsgBody + "  </tr>";



			MsgBody = MsgBody + " <tr>";
			MsgBody = MsgBody + "<td align='right'  style='border-right: #CCCCCC 1px solid;background-color: #cbe0f4;  border-bottom: #CCCCCC 1px solid;' > <b>&nbsp;&nbsp;End Time:&nbsp;&nbsp;</b>";
			MsgBody = MsgBody + "   </td>";
			MsgBody = MsgBody + "<td  style='border-right: #CCCCCC 1px solid;  border-bottom: #CCCCCC 1px solid; width: 464px;' >";
			MsgBody = MsgBody + " &nbsp;&nbsp;" + Convert.ToDateTime(EndTime).ToString("hh:mm tt");
			MsgBody = MsgBody + "   </td>";
			MsgBody = MsgBody + "  </tr>";




			MsgBody = MsgBody + " <tr>";
			MsgBody = MsgBody + "<td align='right'  style='border-right: #CCCCCC 1px solid;background-color: #cbe0f4;  border-bottom: #CCCCCC 1px solid;' > <b>&nbsp;&nbsp;Remarks:&nbsp;&nbsp;</b>";
			MsgBody = MsgBody + "   </td>";
			MsgBody = MsgBody + "<td  style='border-right: #CCCCCC 1px solid;  border-bottom: #CCCCCC 1px solid; width: 464px;' >";
			MsgBody = MsgBody + " &nbsp;&nbsp;" + Remarks;
			MsgBody = MsgBody + "   </td>";
			MsgBody = MsgBody + "  </tr>";

			MsgBody = MsgBody + "</table>";
			MsgBody = MsgBody + " </td>";
			MsgBody = MsgBody + " </tr>";
			MsgBody = MsgBody + "</table>";

			return MsgBody;
		}

		/// <summary>
		/// Builds the HTML body of the mail sent after an OD update. ODStatus picks the label shown
		/// before ApprovedBy: 'cancel' gives 'Cancelled By', 'Not Approved' gives 'Not Approved
		/// By', and anything else, including an empty status, gives 'Approved by'.
		/// </summary>
		public string GenerateODTemplates(string EmpName, string ODStatus, string DateApplied, string FromDate, string BeginTime, string EndTime, string ApprovalRemarks, string ApprovedBy, string ToDate)
		{
			string MsgBody;
			MsgBody = "";
			string ApprovedStatus = Convert.ToString(Interaction.IIf(ODStatus == "cancel", "Cancelled By", Interaction.IIf(ODStatus == "Not Approved", "Not Approved By", "Approved by")));
			MsgBody = MsgBody + "<table cellspacing='0' cellpadding='0' style='border-left: #999999 thin solid; border-right: #999999 thin solid; '>";
			MsgBody = MsgBody + "<tr style='background-color:#80C0FF;'>";
			MsgBody = MsgBody + "<td colspan='3' align='center' style='height: 26px'>";
			MsgBody = MsgBody + "&nbsp; <strong>" + EmpName + "</strong></td>";
			MsgBody = MsgBody + "</tr>";
			MsgBody = MsgBody + "<tr>";
			MsgBody = MsgBody + "<td colspan='2' style='font-family: Verdana;font-size: 11px;color: #000000;\t height: 26px;'><b>OD Status:&nbsp;</b>" + ODStatus + "&nbsp;&nbsp;</td>";
			MsgBody = MsgBody + "<td style='font-family: Verdana;font-size: 11px;color: #000000;\theight: 26px;'><b>Date Applied:&nbsp;</b>" + DateApplied + "&nbsp;&nbsp;</td>";
			MsgBody = MsgBody + "</tr>";
			MsgBody = MsgBody + "<tr>";
			MsgBody = MsgBody + "<td style='font-family: Verdana;font-size: 11px;color: #000000;\theight: 26px;'><b>From Date:&nbsp;</b>" + Convert.ToDateTime(FromDate).ToString("dd-MMM-yyyy") + "&nbsp;&nbsp;</td>";
			MsgBody = MsgBody + "<td colspan='2' style='font-family: Verdana;font-size: 11px;color: #000000;\theight: 26px;'><b>To Date:&nbsp;</b>" + Convert.ToDateTime(ToDate).ToString("dd-MMM-yyyy") + "&nbsp;&nbsp;</td>";
			MsgBody = MsgBody + "</tr>";

			MsgBody = MsgBody + "<tr>";
			// Unlike the application mail, times here use 24-hour HH:mm, so '2:30 PM' prints as
			// '14:30'.
			MsgBody = MsgBody + "<td style='font-family: Verdana;font-size: 11px;color: #000000;\theight: 26px;'><b>Begin Time:&nbsp;</b>" + Convert.ToDateTime(BeginTime).ToString("HH:mm") + "&nbsp;&nbsp;</td>";
			MsgBody = MsgBody + "<td colspan='2' style='font-family: Verdana;font-size: 11px;color: #000000;\theight: 26px;'><b>End Time:&nbsp;</b>" + Convert.ToDateTime(EndTime).ToString("HH:mm") + "&nbsp;&nbsp;</td>";
			MsgBody = MsgBody + "</tr>";
			MsgBody = MsgBody + "<tr>";
			MsgBody = MsgBody + "<td style='font-family: Verdana;font-size: 11px;color: #000000;\theight: 26px;'><b>Approval Remarks</b></td>";
			MsgBody = MsgBody + "<td colspan='2' style='width:350px;font-family: Verdana;font-size: 11px;color: #000000;'>" + ApprovalRemarks + "</td>";
			MsgBody = MsgBody + "</tr>";
			MsgBody = MsgBody + "<tr>";
			MsgBody = MsgBody + "<td style='font-family: Verdana;font-size: 11px;color: #000000;\theight: 26px;'><b>" + ApprovedStatus + "</b></td>";
			MsgBody = MsgBody + "<td style='font-family: Verdana;font-size: 11px;color: #000000;\theight: 26px;'>" + ApprovedBy + "&nbsp;&nbsp;</td>";
			MsgBody = MsgBody + "</tr>";
			MsgBody = MsgBody + "<tr style='background-color:#80C0FF;'>";
			MsgBody = MsgBody + "<td colspan='3' align='center' style='height: 26px'>&nbsp; </td></tr>";
			MsgBody = MsgBody + "</table>";

			return MsgBody;
		}
		/// <summary>
		/// Mails the OD update result to the employee, using the same subject rule as
		/// SendLeaveMailToEmployee. Both flags false gives 'Not Approved', approved now gives
		/// 'Approved', and approved before but not now gives 'Cancelled'. Only the send itself is
		/// inside the try.
		/// </summary>
		public void SendODMailToEmployee(int EmployeeId, string MailContent, Boolean IsApproved, Boolean PreviousApproved)
		{
			// Mail Sending to Employee

			string ApprovedStatus = "Cancelled";
			if (PreviousApproved == IsApproved && IsApproved == false)
			{
				ApprovedStatus = "Not Approved";
			}
			else if (IsApproved)
			{
				ApprovedStatus = "Approved";
			}

			Employee empdata = new Employee();
			empdata.EmployeeId = EmployeeId;
			var objError = new eTimeTrackLiteLibrary.Data.Common.ErrorObj();
			eTimeTrackLiteLibrary.Manage.EmployeeManagement.GetEmployeeotherDetailsById(ref empdata, ref objError);

			string Subject = "Your OD request has been " + ApprovedStatus;
			string SendMailMobileNoList = "";
			SendMailMobileNoList = empdata.Email;
			try
			{
				string strMessageStatus = MailManagement.Sendmail(SendMailMobileNoList, Subject, MailContent, true, false);
			}
			catch (Exception exp)
			{

			}
		}


		#endregion

		#endregion

		#endregion
	}
}
