using System;
using App.Resources;
using ICSharpCode.SharpZipLib.Checksums;
using Microsoft.VisualBasic.CompilerServices;

namespace App.Data4
{
    internal class CodeFormatter
    {
        public CodeFormatter()
        {
        }

        /// <summary>
        /// pin5 is formatted before pin4, and the three text pins are upper-cased, so that casing
        /// does not change the code. The CRC-32 is unsigned, at most 4294967295, so padding to 10
        /// digits gives a fixed width, e.g. 12345 becomes "0000012345".
        /// </summary>
        public static string ComputeChecksumCode(int arg, string pin1, string pin2, string pin3, int pin4, int pin5)
        {
            string s = string.Format(StringTable.aVm(), new object[]
            {
                Conversions.ToString(arg),
                pin1.ToUpper(),
                pin2.ToUpper(),
                pin3.ToUpper(),
                Conversions.ToString(pin5),
                Conversions.ToString(pin4)
            });
            Crc32 crc = new Crc32();
            // Encoding.Default depends on the machine's code page, so non-ASCII input can give
            // different codes on different systems.
            crc.Update(System.Text.Encoding.Default.GetBytes(s));
            return crc.Value.ToString().PadLeft(10, '0');
        }

        /// <summary>
        /// Expects at least 10 characters and splits them 3-3-4, e.g. "5551234567" gives "555",
        /// "123", "4567". Shorter input throws ArgumentOutOfRangeException.
        /// </summary>
        public static string FormatPhoneNumber(string phone)
        {
            return string.Format(StringTable.aVN(), phone.Substring(0, 3), phone.Substring(3, 3), phone.Substring(6, 4));
        }
    }
}
