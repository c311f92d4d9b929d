using System;
using System.Net.Http;
using System.Text;
using Xunit;

namespace Global.Tests
{
    /// <summary>What devices push in the service mode is kept as dumps that Global's loop imports.</summary>
    public class BackgroundImportTests : IDisposable
    {
        public void Dispose() => Site.RemoveDevices();

        static string Tab(params string[] fields) => string.Join("\t", fields) + "\n";

        [Fact]
        public void PunchesOfAnActivatedDeviceAreImportedAndARefusedDevicesAreDropped()
        {
            string serial = Site.NewDevice(true), refused = Site.NewDevice(false);
            foreach (var sn in new[] { serial, refused })
                Assert.Equal("OK\r", Site.Post($"cdata.aspx?SN={sn}&table=ATTLOG&Stamp=501", new StringContent(Tab("8801", "2026-10-05 09:02:00", "0", "1", "0"))));
            Assert.Equal("501", Site.Eventually("SELECT TransactionStamp FROM Devices WHERE SerialNumber=@SN AND TransactionStamp<>'0'", "@SN", serial));
            Assert.Equal(1L, Site.Sql("SELECT COUNT(*) FROM DeviceLogs_10_2026 l JOIN Devices d ON d.DeviceId=l.DeviceId WHERE d.SerialNumber=@SN AND l.VerificationMode='Finger'", "@SN", serial));
            Assert.Equal("W-Error", Site.Eventually("SELECT ValidActivationStatus FROM Devices WHERE SerialNumber=@SN AND ValidActivationStatus<>''", "@SN", refused));
            Assert.Equal(0L, Site.Sql("SELECT COUNT(*) FROM DeviceLogs_10_2026 l JOIN Devices d ON d.DeviceId=l.DeviceId WHERE d.SerialNumber=@SN", "@SN", refused));
            Assert.Equal(0L, Site.Sql("SELECT COUNT(*) FROM DeviceTransactionDump WHERE DeviceTransactionName LIKE @Name", "@Name", "%" + refused + "%"));
        }

        [Fact]
        public void UsersFingerprintsAndFacesAreStored()
        {
            string serial = Site.NewDevice(true), pin = serial.Substring(1, 6);
            string body = Tab("USER PIN=" + pin, "Name=Joe Ray", "Pri=0", "Passwd=12", "Card=777", "Grp=1")
                + Tab("FP PIN=" + pin, "FID=3", "Size=8", "Valid=1", "TMP=RlBURU1QTA==")
                + Tab("FACE PIN=" + pin, "FID=50", "SIZE=1648", "VALID=1", "TMP=RkFDRVRNUA==");
            Assert.Equal("OK\r", Site.Post($"cdata.aspx?SN={serial}&OpStamp=77", new StringContent(body)));
            Assert.Equal("77", Site.Eventually("SELECT OpStamp FROM Devices WHERE SerialNumber=@SN AND OpStamp='77'", "@SN", serial));
            Assert.Equal("Joe Ray|777", Site.Sql("SELECT CONCAT(EmployeeName, '|', EmployeeRFIDNumber) FROM Employees WHERE EmployeeCodeInDevice=@Pin", "@Pin", pin));
            Assert.Equal(1L, Site.Sql("SELECT COUNT(*) FROM DeviceUsers u JOIN Devices d ON d.DeviceId=u.DeviceId JOIN Employees e ON e.EmployeeId=u.EmployeeId WHERE d.SerialNumber=@SN AND e.EmployeeCodeInDevice=@Pin", "@SN", serial, "@Pin", pin));
            Assert.Equal("RlBURU1QTA==", Site.Sql("SELECT b.Bio FROM EmployeeBio b JOIN Employees e ON e.EmployeeId=b.EmployeeId WHERE e.EmployeeCodeInDevice=@Pin AND b.BioType='Fingerprint' AND b.BioId=3", "@Pin", pin));
            string face = (string)Site.Sql("SELECT b.Bio FROM EmployeeBio b JOIN Employees e ON e.EmployeeId=b.EmployeeId WHERE e.EmployeeCodeInDevice=@Pin AND b.BioType='Face' AND b.BioId=50", "@Pin", pin);
            Assert.Equal("RkFDRVRNUA==", eTimeTrackLiteLibrary.Utilities.Encryption64.Decrypt(face, "YOUR_ENCRYPTION_KEY"));
        }

        static ByteArrayContent Photo(string serial, string name, byte[] jpeg)
        {
            byte[] head = Encoding.ASCII.GetBytes($"PIN={name}\nSN={serial}\nsize={jpeg.Length}\nCMD=uploadphoto\0");
            var body = new byte[head.Length + jpeg.Length];
            head.CopyTo(body, 0);
            jpeg.CopyTo(body, head.Length);
            return new ByteArrayContent(body);
        }

        [Fact]
        public void PhotosGoOnTheMatchingPunchOrAreBlacklisted()
        {
            string serial = Site.NewDevice(true);
            Site.Post($"cdata.aspx?SN={serial}&table=ATTLOG&Stamp=9", new StringContent(Tab("8802", "2026-10-06 08:30:00", "0", "15", "0")));
            Site.Eventually("SELECT TransactionStamp FROM Devices WHERE SerialNumber=@SN AND TransactionStamp='9'", "@SN", serial);
            byte[] known = { 0xFF, 0xD8, 1, 2, 3, 0xFF, 0xD9 }, unknown = { 0xFF, 0xD8, 9, 0xFF, 0xD9 };
            Assert.Equal("OK\r", Site.Post($"fdata.aspx?SN={serial}&PhotoStamp=1", Photo(serial, "20261006083000-8802.jpg", known)));
            Assert.Equal("OK\r", Site.Post($"fdata.aspx?SN={serial}&PhotoStamp=2", Photo(serial, "20261006083500.jpg", unknown)));
            Assert.Equal(known, Site.Eventually("SELECT l.AttendancePhoto FROM DeviceLogs_10_2026 l JOIN Devices d ON d.DeviceId=l.DeviceId WHERE d.SerialNumber=@SN AND l.UserId='8802'", "@SN", serial));
            Assert.Equal(unknown, Site.Eventually("SELECT b.Photo FROM BlacklistedLogs b JOIN Devices d ON d.DeviceId=b.DeviceId WHERE d.SerialNumber=@SN AND b.LogDate='2026-10-06 08:35:00'", "@SN", serial));
            Assert.Equal("2", Site.Eventually("SELECT PhotoStamp FROM Devices WHERE SerialNumber=@SN AND PhotoStamp='2'", "@SN", serial));
        }

        [Fact]
        public void FaceTerminalUsersAreImported()
        {
            string serial = Site.NewDevice(true), pin = "9" + serial.Substring(1, 5);
            string user = $"[{{\"UserCode\":\"{Convert.ToBase64String(Encoding.UTF8.GetBytes(pin))}\",\"UserName\":\"{Convert.ToBase64String(Encoding.UTF8.GetBytes("Mia Fox"))}\",\"CardNumber\":\"31\",\"UserPhotoBase64string\":\"UEhPVE8=\"}}]";
            Assert.Equal("{\"Status\":\"1\"}", Site.Post("DeviceUsersPost.aspx?DeviceCode=" + serial, new StringContent(user)));
            Assert.Equal("Mia Fox", Site.Eventually("SELECT EmployeeName FROM Employees WHERE EmployeeCodeInDevice=@Pin AND EmployeeName='Mia Fox'", "@Pin", pin));
            string face = (string)Site.Sql("SELECT b.Bio FROM EmployeeBio b JOIN Employees e ON e.EmployeeId=b.EmployeeId WHERE e.EmployeeCodeInDevice=@Pin AND b.BioId=121", "@Pin", pin);
            Assert.Equal("UEhPVE8=", eTimeTrackLiteLibrary.Utilities.Encryption64.Decrypt(face, "YOUR_ENCRYPTION_KEY"));
        }
    }
}
