// Stand-in for the maker's device activation and password service (a web reference to a
// licence server that can't be reached): it refuses every activation and hands back no code
// and no password.
using System.Data;

namespace DeviceActivationReference
{
    public class DeviceActivationCodeWebService
    {
        public int Timeout { get; set; }

        /// <summary>Always a refusal; activationCode is left empty.</summary>
        public string CheckForDeviceActivationCode(DataTable deviceDetails, ref string activationCode)
        {
            activationCode = "";
            return "Device activation refused: the activation service is not available.";
        }

        /// <summary>Always "": the old password form can't be computed here.</summary>
        public string GetEncryptedMD5Password(string password, ref string success)
        {
            success = "";
            return "";
        }
    }
}
