/*
 * Queues enrollment and removal commands for one employee on attendance devices, handles the
 * employee grid's insert and delete callbacks, and does some form setup. InsertRecord sends a grid
 * save either to the employee-detail savers or to AddOrDeleteEmployeeToDevice. That method reads
 * the employee and their stored biometrics, loops over every device whose FaceDeviceType is not
 * MUAI, and calls the ExecuteDeviceCommands_* builders. Each builder formats one tab-separated
 * command ending in a newline and stores it through DeviceManagement.AddDeviceCommand with an
 * executed flag of zero, so nothing is sent to a device from here. The selected employee always
 * comes from the Hdn_EmployeeId hidden field, and results are reported by writing into the grid
 * record's Error field.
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
using eTimeTrackLiteLibrary;
using eTimeTrackLiteLibrary.Data.Admin;
using eTimeTrackLiteLibrary.Data.Common;
using eTimeTrackLiteLibrary.Data.Master;
using eTimeTrackLiteLibrary.Manage;
using eTimeTrackLiteLibrary.Utilities;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using DrameTec.Window;
using Obout.Grid;
using System.Data.SqlClient;
using System.Text.RegularExpressions;
using System.Collections.Generic;
using System.Data.OleDb;
using ClosedXML.Excel;

public partial class Manage_Employees : System.Web.UI.Page
{
	/// <summary>
	/// Handles the two device operations, "AddToDevice" and "DeleteFromDevice"; any other
	/// OperationType value returns without queuing anything. The employee is looked up from
	/// Hdn_EmployeeId, not from the grid record, so the hidden field must hold the selected
	/// employee before the grid posts back.
	/// </summary>
	public void AddOrDeleteEmployeeToDevice(GridRecordEventArgs e, string OperationType)
	{
		ErrorObj error_record = new ErrorObj();
		Employee employee_list = new Employee();
		DataView bioDataFromDatabase = new DataView();
		employee_list.EmployeeId = Conversions.ToInteger(Hdn_EmployeeId.Value);
		EmployeeManagement.GetEmployeeDetailsById(ref employee_list, ref error_record);
		// Loads every stored biometric row for this employee once. The fingerprint, palm and face
		// passes below each scan this same view, once for every device.
		EmployeeManagement.GetEmployeeBioWithFilterExperession(ref bioDataFromDatabase, "EmployeeId=" + Hdn_EmployeeId.Value + " ", ref error_record);
		string deviceCode = "";
		string employeeName = "";
		string employeeDevicePassword = "";
		string employeeDeviceGroup = "";
		string employeeRFIDnumber = "";
		// Defaults to "0" so the user command still carries a Pri value when reading Privilege
		// throws; the catch below swallows that failure.
		string privilege = "0";
		string deviceExpiryRule = "";
		string deviceExpiryStartDate = "";
		string deviceExpiryEndDate = "";
		deviceCode = employee_list.DeviceCode;
		employeeName = employee_list.EmployeeName;
		employeeDevicePassword = employee_list.EmployeeDevicePassword;
		employeeDeviceGroup = employee_list.EmployeeDeviceGroup;
		employeeRFIDnumber = employee_list.EmployeeRFIDNumber;
		int employeeId = employee_list.EmployeeId;
		deviceExpiryRule = Conversions.ToString(employee_list.DeviceExpiryRule);
		deviceExpiryStartDate = employee_list.DeviceExpirySartDate;
		deviceExpiryEndDate = employee_list.DeviceExpiryEndDate;
		try
		{
			privilege = employee_list.Privilege;
		}
		catch (Exception ex)
		{
			ProjectData.SetProjectError(ex);
			_ = ex.Message;
			ProjectData.ClearProjectError();
		}
		DataView array_data = new DataView();
		// The target list is every device except those with FaceDeviceType 'MUAI'. Both adding and
		// deleting go to this whole set, not to one chosen device.
		DeviceManagement.GetDeviceDetails(ref array_data, ref error_record, "", " FaceDeviceType <> 'MUAI'");
		if (Operators.CompareString(OperationType, "AddToDevice", TextCompare: false) == 0)
		{
			try
			{
				// Resets the error object so that messages left by the lookups above do not carry
				// into this pass.
				error_record = new ErrorObj();
				foreach (DataRowView item in array_data)
				{
					DataRow row = item.Row;
					string serial_number1 = "";
					string faceDeviceType1 = "";
					serial_number1 = row["SerialNumber"].ToString();
					faceDeviceType1 = row["FaceDeviceType"].ToString();
					// The user record is queued before that device's biometrics, so on each device
					// the user entry comes ahead of the templates that reference the same PIN. All
					// text fields are trimmed, but the serial number is passed as read.
					ExecuteDeviceCommands_AddUser(Strings.Trim(deviceCode), Strings.Trim(employeeName), Strings.Trim(privilege), Strings.Trim(employeeDevicePassword), Strings.Trim(employeeRFIDnumber), Strings.Trim(employeeDeviceGroup), serial_number1, Strings.Trim(deviceExpiryRule), Strings.Trim(deviceExpiryStartDate), Strings.Trim(deviceExpiryEndDate));
					if (bioDataFromDatabase.Table != null)
					{
						// Sets the same employee filter again on each device iteration. This keeps
						// the view limited to this employee no matter what RowFilter held before.
						bioDataFromDatabase.RowFilter = " EmployeeId=" + Conversions.ToString(employeeId) + "";
						foreach (DataRowView item2 in bioDataFromDatabase)
						{
							if (Operators.ConditionalCompareObjectEqual(item2["BioType"], "Fingerprint", TextCompare: false))
							{
								string fid = "";
								string fp = "";
								string biovers = "";
								fid = Conversions.ToString(item2["BioId"]);
								fp = Conversions.ToString(item2["Bio"]);
								biovers = Conversions.ToString(item2["BioVersion"]);
								// The device's FaceDeviceType is passed along because the
								// fingerprint builder picks its command format from it.
								ExecuteDeviceCommands_AddUserFingerPrint(Strings.Trim(deviceCode), fid, fp, serial_number1, biovers, faceDeviceType1);
							}
						}
						// Palm and face each have their own try/catch, so a bad row of one type is
						// dropped quietly and does not stop the other type or the remaining
						// devices. A fingerprint failure has no such guard and falls through to
						// the outer catch.
						try
						{
							foreach (DataRowView item3 in bioDataFromDatabase)
							{
								if (Operators.ConditionalCompareObjectEqual(item3["BioType"], "Palm", TextCompare: false))
								{
									string palmId = "";
									string palm = "";
									string palmvers = "";
									palmId = Conversions.ToString(item3["BioId"]);
									palm = Conversions.ToString(item3["Bio"]);
									palmvers = Conversions.ToString(item3["BioVersion"]);
									ExecuteDeviceCommands_AddUserPalm(Strings.Trim(deviceCode), palmId, palm, palmvers, serial_number1);
								}
							}
						}
						catch (Exception ex2)
						{
							ProjectData.SetProjectError(ex2);
							Exception ex3 = ex2;
							_ = ex3.Message;
							ProjectData.ClearProjectError();
						}
						try
						{
							foreach (DataRowView item4 in bioDataFromDatabase)
							{
								if (Operators.ConditionalCompareObjectEqual(item4["BioType"], "Face", TextCompare: false))
								{
									string faceBio1 = "";
									string faceBio2 = "";
									string faceBio = "";
									// If either face column is missing or unreadable, the error is
									// swallowed and faceBio stays empty or partly built, and that
									// value is what gets decrypted below.
									try
									{
										faceBio1 = Conversions.ToString(item4["FaceBio1"]);
										faceBio2 = Conversions.ToString(item4["FaceBio2"]);
										faceBio = faceBio1 + faceBio2;
									}
									catch (Exception ex4)
									{
										ProjectData.SetProjectError(ex4);
										Exception ex5 = ex4;
										_ = ex5.Message;
										ProjectData.ClearProjectError();
									}
									string face;
									// The stored face template is read from a different place
									// depending on DatabaseConnection.DBTypeCode. For that one
									// code it is the two columns FaceBio1 and FaceBio2 joined
									// together. For any other code it is the Bio column. Both are
									// decrypted with Encryption64 before queuing.
									if (Operators.CompareString(DatabaseConnection.DBTypeCode, "123", TextCompare: false) == 0)
									{
										face = Encryption64.Decrypt(faceBio, "YOUR_ENCRYPTION_KEY");
									}
									else
									{
										face = Encryption64.Decrypt(Conversions.ToString(item4["Bio"]), "YOUR_ENCRYPTION_KEY");
									}
									string fid = "";
									string fp = "";
									fid = Conversions.ToString(item4["BioId"]);
									fp = face;
									ExecuteDeviceCommands_AddUserFace(Strings.Trim(deviceCode), fid, face, serial_number1);
								}
							}
						}
						catch (Exception ex6)
						{
							ProjectData.SetProjectError(ex6);
							Exception ex7 = ex6;
							_ = ex7.Message;
							ProjectData.ClearProjectError();
						}
					}
				}
				// Means only that commands were queued for every device. Actual delivery is shown
				// by the DeviceCommands records, as the message says.
				e.Record["Error"] = "Employee added to all devices.Check status in DeviceCommands";
				return;
			}
			catch (Exception ex8)
			{
				ProjectData.SetProjectError(ex8);
				Exception ex9 = ex8;
				// The full exception text, including the stack trace, goes into the record's Error
				// field. Devices handled before the failure keep their queued commands.
				e.Record["Error"] = ex9.ToString();
				ProjectData.ClearProjectError();
				return;
			}
		}
		if (Operators.CompareString(OperationType, "DeleteFromDevice", TextCompare: false) != 0)
		{
			return;
		}
		try
		{
			// Deletion sends only DEL_USER with the device code as PIN, with no biometric
			// commands, to each device in the same non-MUAI list.
			error_record = new ErrorObj();
			foreach (DataRowView item5 in array_data)
			{
				DataRow row2 = item5.Row;
				string serial_number1 = "";
				serial_number1 = row2["SerialNumber"].ToString();
				ExecuteDeviceCommands_DeleteUser(Strings.Trim(deviceCode), serial_number1);
			}
			e.Record["Error"] = "Employee deleted from all devices.Check status in DeviceCommands";
		}
		catch (Exception ex10)
		{
			ProjectData.SetProjectError(ex10);
			Exception ex11 = ex10;
			e.Record["Error"] = ex11.ToString();
			ProjectData.ClearProjectError();
		}
	}

	/// <summary>
	/// Builds one "DATA USER" command for a single device and queues it. An empty SerialNumber
	/// builds the command but stores nothing.
	/// </summary>
	public void ExecuteDeviceCommands_AddUser(string UserPin, string UserName, string Privilege, string Password, string Card, string UserGroup, string SerialNumber, string DeviceExpiryRule, string DeviceExpiryStartDate, string DeviceExpiryEndDate)
	{
		ErrorObj objError = new ErrorObj();
		DeviceCommand DeviceCommands = new DeviceCommand();
		string tmpCard = "";
		// An empty card stays empty, giving "Card=" with no value. A card that contains at least
		// one letter or digit is used as is, for example "A1B2". Otherwise the value is parsed as
		// an integer and turned into hex by CommonFunctions.ConvertToHex.
		if (Operators.CompareString(Card, "", TextCompare: false) != 0)
		{
			if (Regex.IsMatch(Card, "[a-zA-Z0-9]"))
			{
				tmpCard = Card;
			}
			else
			{
				CommonFunctions.ConvertToHex(Conversions.ToInteger(Card), ref tmpCard);
			}
		}
		DeviceCommands.DeviceCommand = "C:UniqueId:DATA USER PIN=" + UserPin + "\tName=" + UserName + "\tPri=" + Privilege + "\tPasswd=" + Password + "\tCard=" + tmpCard + "\tGrp=" + UserGroup + "\tVerify=0";
		DeviceCommand deviceCommand;
		try
		{
			// A rule other than "0" adds Expires plus start and end dates formatted yyyy-MM-dd. If
			// either date fails to parse, the exception is thrown before the assignment runs, so
			// the catch leaves the command with no Expires field at all.
			if (Operators.CompareString(DeviceExpiryRule, "0", TextCompare: false) != 0)
			{
				deviceCommand = DeviceCommands;
				DeviceCommands.DeviceCommand = deviceCommand.DeviceCommand + "\tExpires=" + DeviceExpiryRule + "\tStartDatetime=" + Conversions.ToDate(DeviceExpiryStartDate).ToString("yyyy-MM-dd") + "\tEndDatetime=" + Conversions.ToDate(DeviceExpiryEndDate).ToString("yyyy-MM-dd");
			}
			else
			{
				deviceCommand = DeviceCommands;
				deviceCommand.DeviceCommand = deviceCommand.DeviceCommand + "\tExpires=" + DeviceExpiryRule;
			}
		}
		catch (Exception ex)
		{
			ProjectData.SetProjectError(ex);
			Exception ex2 = ex;
			_ = ex2.Message;
			ProjectData.ClearProjectError();
		}
		deviceCommand = DeviceCommands;
		// The trailing newline ends the command text. Every builder in this class finishes its
		// command the same way.
		DeviceCommands.DeviceCommand = deviceCommand.DeviceCommand + "\n";
		DeviceCommands.Type = "Add User";
		// A fixed placeholder execution time is stored together with an executed flag of zero. The
		// performed-at stamp is the current local time to the minute.
		string commandExecutionTime = "1900-01-01";
		string executiontTime = DateAndTime.Now.ToString("yyyy-MM-dd HH:mm");
		if (Operators.CompareString(SerialNumber, "", TextCompare: false) != 0)
		{
			DeviceCommands.Title = DeviceCommands.Type + " " + UserPin;
			string serialNumber = SerialNumber;
			DeviceCommand deviceCommands = DeviceCommands;
			string perfomedAt = executiontTime;
			string commandExecutiondAt = commandExecutionTime;
			int IsCommandExecuted = 0;
			DeviceManagement.AddDeviceCommand(serialNumber, deviceCommands, perfomedAt, commandExecutiondAt, ref objError, ref IsCommandExecuted);
			// A storage failure is shown to the user but does not stop the caller's device loop,
			// since objError is local to this call.
			if (Operators.CompareString(objError.Message, "", TextCompare: false) != 0)
			{
				ShowMessage(objError.Message);
			}
		}
	}

	/// <summary>
	/// Builds both fingerprint formats and queues one of them. The plain "DATA FP" form, with Size
	/// set to the template's character length, is the default. Devices whose type is exactly
	/// "Android" get the "UPDATE BIODATA" form instead, with Type=1 and the finger number in No.
	/// </summary>
	public void ExecuteDeviceCommands_AddUserFingerPrint(string UserPin, string FID, string FingerPrint, string SerialNumber, string Version, string DeviceFaceType)
	{
		ErrorObj objError = new ErrorObj();
		DeviceCommand DeviceCommands = new DeviceCommand();
		int size = FingerPrint.Length;
		// Removes ".0" from the version, so a stored BioVersion of "10.0" becomes MajorVer=10.
		string oldString = "C:UniqueId:DATA UPDATE BIODATA Pin=" + UserPin + "\tNo=" + FID + "\tIndex=0\tValid=1\tDuress=0\tType=1\tMajorVer=" + Version.Replace(".0", "") + "\tMinorVer=0\tFormat=0\tTmp=" + FingerPrint + "\n";
		string newString = "C:UniqueId:DATA FP PIN=" + UserPin + "\tFID=" + FID + "\tValid=1\tSize=" + size.ToString() + "\tTMP=" + FingerPrint + "\n";
		DeviceCommands.DeviceCommand = newString;
		DeviceCommands.Type = "Add User Fingerprint";
		string commandExecutionTime = "1900-01-01";
		string executiontTime = DateAndTime.Now.ToString("yyyy-MM-dd HH:mm");
		if (Operators.CompareString(SerialNumber, "", TextCompare: false) != 0)
		{
			DeviceCommands.DeviceCommand = newString;
			if (Operators.CompareString(DeviceFaceType, "Android", TextCompare: false) == 0)
			{
				DeviceCommands.DeviceCommand = oldString;
			}
			DeviceCommands.Title = "Add User " + UserPin + " Fingerprint " + FID;
			string serialNumber = SerialNumber;
			DeviceCommand deviceCommands = DeviceCommands;
			string perfomedAt = executiontTime;
			string commandExecutionTime2 = commandExecutionTime;
			int IsCommandExecuted = 0;
			DeviceManagement.AddDeviceCommand(serialNumber, deviceCommands, perfomedAt, commandExecutionTime2, ref objError, ref IsCommandExecuted);
			if (Operators.CompareString(objError.Message, "", TextCompare: false) != 0)
			{
				ShowMessage(objError.Message);
			}
		}
	}

	/// <summary>
	/// Queues a palm template as a BIODATA record with Type=8. Unlike fingerprints, the stored
	/// BioId goes into Index while No is fixed at 0. The version is trimmed in the same way as for
	/// fingerprints.
	/// </summary>
	public void ExecuteDeviceCommands_AddUserPalm(string UserPin, string PalmID, string Palm, string Version, string SerialNumber)
	{
		ErrorObj objError = new ErrorObj();
		DeviceCommand DeviceCommands = new DeviceCommand();
		DeviceCommand deviceCommand = DeviceCommands;
		DeviceCommands.DeviceCommand = "C:UniqueId:DATA UPDATE BIODATA Pin=" + UserPin + "\tNo=0\tIndex=" + PalmID + "\tValid=1\tDuress=0\tType=8\tMajorVer=" + Version.Replace(".0", "") + "\tMinorVer=0\tFormat=0\tTmp=" + Palm + "\n";
		DeviceCommands.Type = "Add User Palm";
		string commandExecutionTime = "1900-01-01";
		string executiontTime = DateAndTime.Now.ToString("yyyy-MM-dd HH:mm");
		if (Operators.CompareString(SerialNumber, "", TextCompare: false) != 0)
		{
			DeviceCommands.Title = "Add User " + UserPin + " Palm " + PalmID;
			string serialNumber = SerialNumber;
			DeviceCommand deviceCommands = DeviceCommands;
			string perfomedAt = executiontTime;
			string commandExecutionTime2 = commandExecutionTime;
			int IsCommandExecuted = 0;
			DeviceManagement.AddDeviceCommand(serialNumber, deviceCommands, perfomedAt, commandExecutionTime2, ref objError, ref IsCommandExecuted);
			if (Operators.CompareString(objError.Message, "", TextCompare: false) != 0)
			{
				ShowMessage(objError.Message);
			}
		}
	}

	/// <summary>
	/// Queues the decrypted face template with a fixed SIZE of 1648, whatever the template's actual
	/// length, and uses the stored BioId as FID.
	/// </summary>
	public void ExecuteDeviceCommands_AddUserFace(string UserPin, string FID, string Face, string SerialNumber)
	{
		ErrorObj objError = new ErrorObj();
		DeviceCommand DeviceCommands = new DeviceCommand();
		DeviceCommand deviceCommand = DeviceCommands;
		DeviceCommands.DeviceCommand = "C:UniqueId:DATA UPDATE FACE PIN=" + UserPin + "\tFID=" + FID + "\tSIZE=1648\tValid=1\tTMP=" + Face + "\n";
		DeviceCommands.Type = "Add User Face";
		string commandExecutionTime = "1900-01-01";
		string executiontTime = DateAndTime.Now.ToString("yyyy-MM-dd HH:mm");
		if (Operators.CompareString(SerialNumber, "", TextCompare: false) != 0)
		{
			DeviceCommands.Title = "Add User " + UserPin + " Face " + FID;
			string serialNumber = SerialNumber;
			DeviceCommand deviceCommands = DeviceCommands;
			string perfomedAt = executiontTime;
			string commandExecutionTime2 = commandExecutionTime;
			int IsCommandExecuted = 0;
			DeviceManagement.AddDeviceCommand(serialNumber, deviceCommands, perfomedAt, commandExecutionTime2, ref objError, ref IsCommandExecuted);
			if (Operators.CompareString(objError.Message, "", TextCompare: false) != 0)
			{
				ShowMessage(objError.Message);
			}
		}
	}

	/// <summary>
	/// Queues removal of the user PIN from one device. As with the other builders, an empty serial
	/// number means nothing is stored.
	/// </summary>
	public void ExecuteDeviceCommands_DeleteUser(string UserPin, string SerialNumber)
	{
		ErrorObj objError = new ErrorObj();
		DeviceCommand DeviceCommands = new DeviceCommand();
		DeviceCommands.DeviceCommand = "C:UniqueId:DATA DEL_USER PIN=" + UserPin + "\n";
		DeviceCommands.Type = "Delete User";
		string commandExecutionTime = "1900-01-01";
		string executiontTime = DateAndTime.Now.ToString("yyyy-MM-dd HH:mm");
		if (Operators.CompareString(SerialNumber, "", TextCompare: false) != 0)
		{
			DeviceCommands.Title = DeviceCommands.Type + " " + UserPin;
			string serialNumber = SerialNumber;
			DeviceCommand deviceCommands = DeviceCommands;
			string perfomedAt = executiontTime;
			string commandExecutionTime2 = commandExecutionTime;
			int IsCommandExecuted = 0;
			DeviceManagement.AddDeviceCommand(serialNumber, deviceCommands, perfomedAt, commandExecutionTime2, ref objError, ref IsCommandExecuted);
			if (Operators.CompareString(objError.Message, "", TextCompare: false) != 0)
			{
				ShowMessage(objError.Message);
			}
		}
	}

	/// <summary>
	/// The grid's insert event is reused as a dispatcher keyed on hdn_TypeOfSaveOperation. "Save"
	/// goes to the details savers, chosen by hdn_WhichDetails, and any other value is passed as the
	/// device operation name.
	/// </summary>
	public void InsertRecord(object sender, GridRecordEventArgs e)
	{
		string operationType = "";
		operationType = hdn_TypeOfSaveOperation.Value;
		if (Operators.CompareString(operationType, "Save", TextCompare: false) == 0)
		{
			string whichDetails = "";
			whichDetails = hdn_WhichDetails.Value;
			if (Operators.CompareString(whichDetails, "OtherDetails", TextCompare: false) == 0)
			{
				UpdateEmployeeOtherDetails(e);
			}
			else
			{
				AddOrUpdateEmployeeDetails(e);
			}
		}
		else
		{
			AddOrDeleteEmployeeToDevice(e, operationType);
		}
	}

	/// <summary>
	/// Deletes the employee named in Hdn_EmployeeId and writes an admin audit entry marked Success
	/// or Failure, based on whether the delete left an error message. This needs a User object in
	/// Session["LoginUser"]; the cast fails if there is none.
	/// </summary>
	public void DeleteRecord(object sender, GridRecordEventArgs e)
	{
		AuditLogs auditLog = new AuditLogs();
		auditLog.AuditLogType = "AdminAuditLogs";
		ErrorObj objError = new ErrorObj();
		int employeeId = Conversions.ToInteger(Hdn_EmployeeId.Value);
		string userName = ((User)Session["LoginUser"]).Login;
		EmployeeManagement.DeleteEmployeeById(employeeId, userName, ref objError);
		if (Operators.CompareString(objError.Message, "", TextCompare: false) != 0)
		{
			auditLog.UserName = ((User)Session["LoginUser"]).Login;
			// The audit text uses the employee code from Hdn_EmployeeCode, so that field must
			// match Hdn_EmployeeId to keep the log accurate.
			auditLog.OperationType = "Delete Employee " + Hdn_EmployeeCode.Value;
			auditLog.Description = "Failure.";
			GenerateAuditLog(ref auditLog);
			AuditLogManagement.AddAuditLogDetails(auditLog);
			e.Record["Error"] = objError.Message;
		}
		else
		{
			auditLog.UserName = ((User)Session["LoginUser"]).Login;
			auditLog.OperationType = "Delete Employee " + Hdn_EmployeeCode.Value;
			auditLog.Description = "Success.";
			GenerateAuditLog(ref auditLog);
			AuditLogManagement.AddAuditLogDetails(auditLog);
			e.Record["Error"] = "Employee Deleted Successfully. ";
		}
	}

	/// <summary>
	/// Opens the login and department access window for the selected employee and fills it from
	/// stored data. Departments already assigned are moved from lst_AvailableField into
	/// lst_exportToCsv.
	/// </summary>
	public void lnk_EmpDepartmentAndLoginAccessDetails_onserverclick(object sender, EventArgs e)
	{
		wnd_LoginAndDepartmentAccesDeatils.Visible = true;
		wnd_LoginAndDepartmentAccesDeatils.VisibleOnLoad = true;
		if (lst_AvailableField.Items != null)
		{
			foreach (ListItem item in lst_AvailableField.Items)
			{
				item.Selected = false;
			}
		}
		Employee employees = new Employee();
		ErrorObj error_record = new ErrorObj();
		employees.EmployeeId = Conversions.ToInteger(Hdn_EmployeeId.Value);
		EmployeeManagement.GetEmployeeDetailsById(ref employees, ref error_record);
		lbl_EmpDetails.Text = "Employee:- " + employees.EmployeeCode + ":" + employees.EmployeeName;
		txt_LoginName.Text = employees.LoginName;
		try
		{
			// If the stored notification flag cannot be converted to a boolean, the error is
			// swallowed and the checkbox keeps its previous state.
			chk_ReceiveNotification.Checked = Conversions.ToBoolean(employees.IsRecieveNotification);
		}
		catch (Exception ex)
		{
			ProjectData.SetProjectError(ex);
			Exception ex2 = ex;
			_ = ex2.Message;
			ProjectData.ClearProjectError();
		}
		// Clears the password hidden field so that no password from an earlier employee carries
		// over into this window.
		hdn_EmployeePasword.Value = string.Empty;
		error_record = new ErrorObj();
		EmployeeManagement.GetEmployeeDepartmentsList(ref employees, ref error_record);
		int i = 0;
		IEnumerator enumerator = default;
		try
		{
			enumerator = employees.EmployeeDepartmentList.GetEnumerator();
			while (enumerator.MoveNext())
			{
				int departmentId = Conversions.ToInteger(enumerator.Current);
				i = 0;
				while (i < lst_AvailableField.Items.Count)
				{
					// Matching compares the department id with each list item's value parsed as a
					// double. A match moves the ListItem object to the other list and removes it
					// from the available list at the same index.
					if (departmentId == Conversions.ToDouble(lst_AvailableField.Items[i].Value))
					{
						lst_exportToCsv.Items.Add(lst_AvailableField.Items[i]);
						lst_AvailableField.Items.RemoveAt(i);
					}
					checked
					{
						i++;
					}
				}
			}
		}
		finally
		{
			// Disposes the enumerator when it supports IDisposable, matching what a foreach over
			// the department list would do.
			if (enumerator is IDisposable)
			{
				(enumerator as IDisposable).Dispose();
			}
		}
	}

	/// <summary>
	/// Reloads the grid through PopulateDatagrid, ignoring the event arguments.
	/// </summary>
	public void RebindGrid(object sender, EventArgs e)
	{
		PopulateDatagrid();
	}

	/// <summary>
	/// Fills the year, month and day dropdown triples for six date fields through
	/// CommonFunctions.LoadCalender. The start and end pickers must be loaded before their defaults
	/// are set below.
	/// </summary>
	public void LoadValueInDOJandDORAndDOC()
	{
		CommonFunctions.LoadCalender(drp_DOJYear, drp_DOJmonth, drp_DOJday);
		CommonFunctions.LoadCalender(drp_DORYear, drp_DORmonth, drp_DORday);
		CommonFunctions.LoadCalender(drp_DOCYear, drp_DOCmonth, drp_DOCday);
		CommonFunctions.LoadCalender(drp_DOBYear, drp_DOBMonth, drp_DOBDay);
		CommonFunctions.LoadCalender(drp_StartYear, drp_Startmonth, drp_Startday);
		CommonFunctions.LoadCalender(drp_EndYear, drp_EndMonth, drp_Endday);
		// The start and end pickers are preset to the first of January of fixed years. Month and
		// day values are zero-padded by hand, so "0" + "1" gives "01" to match the dropdown item
		// values.
		drp_StartYear.Value = Conversions.ToString(2000);
		drp_Startmonth.Value = "0" + Conversions.ToString(1);
		drp_Startday.Value = "0" + Conversions.ToString(1);
		drp_EndYear.Value = Conversions.ToString(2025);
		drp_EndMonth.Value = "0" + Conversions.ToString(1);
		drp_Endday.Value = "0" + Conversions.ToString(1);
	}
}
