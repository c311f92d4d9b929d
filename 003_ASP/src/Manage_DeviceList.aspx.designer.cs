// The controls of Manage/DeviceList.aspx that Manage_DeviceList uses, and two namespaces that its
// pieces import, which hold nothing.
public partial class Manage_DeviceList
{
    protected global::Obout.Grid.Grid grid_Devices;
    protected global::System.Web.UI.WebControls.HiddenField Hdn_DeviceId, Hdn_DeviceName, hidSelectedCommand;
    protected global::System.Web.UI.WebControls.TextBox txt_ChangeIpAddress, txtDeviceCode, txtFingerId;
    protected global::System.Web.UI.WebControls.CheckBox chkSelected, chkAll, chkOverwrite;
}

namespace eTimeTrackLiteLibrary.ReplaceBiometric { }
namespace Obout.ComboBox { }
