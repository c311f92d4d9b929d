/*
 * Checks that a device without an activation code has its pushes dropped. Under a new serial from
 * Site.NewDevice, the test posts a punch line, a user record, a photo and a face terminal user,
 * each of which the site must acknowledge. It then waits through Site.Eventually for the
 * background loop to mark the device and for its dump rows to vanish. Finally it checks that no
 * employee was made and that the device's stamps stay at 0. Dispose removes the test devices after
 * each test.
 */
using System;
using System.Net.Http;
using System.Text;
using Xunit;

namespace Global.Tests
{
    /// <summary>What devices push in the service mode is kept as dumps that Global's loop imports for an activated device.</summary>
    public class BackgroundImportTests : IDisposable
    {
        public void Dispose() => Site.RemoveDevices();

        /// <summary>
        /// One record line of a push body: the fields joined by tabs, ending in a newline.
        /// </summary>
        static string Tab(params string[] fields) => string.Join("\t", fields) + "\n";

        static ByteArrayContent Photo(string serial, string name, byte[] jpeg)
        {
            // The photo body is a text header ending in a NUL byte, followed by the JPEG bytes.
            // Its size line gives the JPEG length, here 5.
            byte[] head = Encoding.ASCII.GetBytes($"PIN={name}\nSN={serial}\nsize={jpeg.Length}\nCMD=uploadphoto\0");
            var body = new byte[head.Length + jpeg.Length];
            head.CopyTo(body, 0);
            jpeg.CopyTo(body, head.Length);
            return new ByteArrayContent(body);
        }

        /// <summary>
        /// The maker's activation service refuses every device: the loop marks the device "W-Error" and
        /// drops its punches, users, photos and face terminal users unimported.
        /// </summary>
        [Fact]
        public void WhatARefusedDevicePushesIsDroppedUnimported()
        {
            // The pin is cut from the random serial, so each run's user codes differ.
            string serial = Site.NewDevice(), pin = serial.Substring(1, 6);
            Assert.Equal("OK\r", Site.Post($"cdata.aspx?SN={serial}&table=ATTLOG&Stamp=501", new StringContent(Tab("8801", "2026-10-05 09:02:00", "0", "1", "0"))));
            Assert.Equal("OK\r", Site.Post($"cdata.aspx?SN={serial}&OpStamp=77", new StringContent(Tab("USER PIN=" + pin, "Name=Joe Ray", "Pri=0", "Passwd=12", "Card=777", "Grp=1"))));
            Assert.Equal("OK\r", Site.Post($"fdata.aspx?SN={serial}&PhotoStamp=1", Photo(serial, "20261005090200-8801.jpg", new byte[] { 0xFF, 0xD8, 1, 0xFF, 0xD9 })));
            string user = $"[{{\"UserCode\":\"{Convert.ToBase64String(Encoding.UTF8.GetBytes("9" + pin))}\",\"UserName\":\"TWlhIEZveA==\",\"CardNumber\":\"31\",\"UserPhotoBase64string\":\"\"}}]";
            Assert.Equal("{\"Status\":\"1\"}", Site.Post("DeviceUsersPost.aspx?DeviceCode=" + serial, new StringContent(user)));
            // Waits for any non-empty activation status and expects it to be "W-Error".
            Assert.Equal("W-Error", Site.Eventually("SELECT ValidActivationStatus FROM Devices WHERE SerialNumber=@SN AND ValidActivationStatus<>''", "@SN", serial));
            // Each dump table is matched by the serial anywhere in the row's name. The query
            // answers non-null only once all three tables hold no such row.
            Assert.NotNull(Site.Eventually("SELECT 1 FROM DUAL WHERE NOT EXISTS (SELECT 1 FROM DeviceTransactionDump WHERE DeviceTransactionName LIKE @Name) AND NOT EXISTS (SELECT 1 FROM DeviceUserDump WHERE DeviceUserName LIKE @Name) " +
                "AND NOT EXISTS (SELECT 1 FROM AttendancePhotoDump WHERE AttendancePhotoName LIKE @Name)", "@Name", "%" + serial + "%"));
            Assert.Equal(0L, Site.Sql("SELECT COUNT(*) FROM Employees WHERE EmployeeCodeInDevice IN (@Pin, @Face)", "@Pin", pin, "@Face", "9" + pin));
            // All three stamps stay 0, although the posts carried 501, 77 and 1.
            Assert.Equal("0|0|0", Site.Sql("SELECT CONCAT_WS('|', TransactionStamp, OpStamp, PhotoStamp) FROM Devices WHERE SerialNumber=@SN", "@SN", serial));
        }
    }
}
