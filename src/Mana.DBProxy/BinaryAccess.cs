/*
 * Converts a byte array to uppercase hexadecimal text, two characters per byte, either through a
 * lookup table or through per-byte string formatting; both give the same text, and an empty array
 * gives an empty string.
 */
using System.Linq;
using System.Text;

namespace Mana.DBProxy
{
    public class BinaryAccess
    {
        public static string ToHexString(byte[] bytes) // 0xae00cf => "AE00CF"
        {
            char[] chars = new char[bytes.Length * 2];
            for (int i = 0; i < bytes.Length; i++)
            {
                int b = bytes[i];
                // The high nibble comes first and the low nibble second, so byte 0xAE gives 'A'
                // then 'E'.
                chars[i * 2] = hexDigits[b >> 4];
                chars[i * 2 + 1] = hexDigits[b & 0xF];
            }
            return new string(chars);
        }

        public static string BytesToHexString(byte[] bytes)
        {
            StringBuilder tRetunStb = new StringBuilder(64);
            for (int i = 0; i < bytes.Length; i++)
                tRetunStb.Append(string.Format("{0:X2}", bytes[i]));
            return tRetunStb.ToString();
        }

        private static char[] hexDigits =
            {
             '0', '1', '2', '3', '4', '5', '6', '7',
             '8', '9', 'A', 'B', 'C', 'D', 'E', 'F'
             }; 
    }
}
