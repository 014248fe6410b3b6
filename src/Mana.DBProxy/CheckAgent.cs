/*
 * Validates user-entered strings against fixed, anchored regular expressions for phone numbers,
 * email, postcodes, identity and code values, names, free text, numbers, booleans, dates and
 * times. Most checks take a message label: on a mismatch they store the label plus a fixed suffix
 * in the static info field and return false, so a caller reads info right after a false result.
 * The checks without a label, and isNameString and isAddressString even though they take one, only
 * return the match result and leave info untouched. No check clears info on success, so it keeps
 * the last failure text until another failure overwrites it.
 */
using System;
using System.Text.RegularExpressions;
 

namespace Mana.DBProxy
{
    public class CheckAgent
    {
        /// <summary>
        /// Process-wide message of the most recent failed check. It is shared by every caller and
        /// only ever written on failure, so a stale message survives later successful checks.
        /// </summary>
        public static string info = "";

        #region 快速检查类型对错
        /// <summary>
        /// 检查是否是合法的电话号码。
        /// </summary>
        /// <param name="phone"></param>
        /// <param name="msg">当无效时，返回的信息。</param>
        /// <returns></returns>
        public static bool isPhoneString(string phone, string msg)
        {
            // Accepts an optional '(', up to five digits, an optional '-' or ')', then 3 to 10
            // digits, an optional '-' and up to five more digits. For example, "(010)12345678" and
            // "010-1234" both match, but "12" fails the 3-digit minimum.
            if (!Regex.IsMatch(phone, @"^\(?[\d]{0,5}[-\)]?\d{3,10}-?\d{0,5}$", RegexOptions.IgnoreCase))
            {
                info = msg + "含有系统不允许数据";
                return false;
            }
            return true;
        }

        /// <summary>
        /// 检查是否是合法的邮件地址。
        /// </summary>
        /// <param name="email"></param>
        /// <param name="msg">当无效时，返回的信息。</param>
        /// <returns></returns>
        public static bool isEmailString(string email, string msg)
        {
            if (!Regex.IsMatch(email, @"^\w{1,20}@\w{1,20}\.\w{1,10}$", RegexOptions.IgnoreCase))
            {
                info = msg + "含有系统不允许数据";
                return false;
            }
            return true;
        }

        /// <summary>
        /// 检查是否是合法的邮政编码。
        /// </summary>
        /// <param name="strPostcode"></param>
        /// <param name="msg">当无效时，返回的信息。</param>
        /// <returns></returns>
        public static bool isPostcodeString(string strPostcode, string msg)
        {
            // Digits only, two to eight of them; spaces or letters fail.
            if (!Regex.IsMatch(strPostcode, @"^\d{2,8}$", RegexOptions.IgnoreCase))
            {
                info = msg + "含有系统不允许数据";
                return false;
            }
            return true;
        }

        /// <summary>
        /// 检查是否是合法的身份证。
        /// </summary>
        /// <param name="strID"></param>
        /// <param name="msg">当无效时，返回的信息。</param>
        /// <returns></returns>
        public static bool isPersonIDString(string strID, string msg)
        {
            // Digits only, 15 to 20 of them, so any value containing a letter fails.
            if (!Regex.IsMatch(strID, @"^\d{15,20}$", RegexOptions.IgnoreCase))
            {
                info = msg + "含有系统不允许数据";
                return false;
            }
            return true;
        }

        /// <summary>
        /// 检查是否是合法的系统自动生成的编码，只能由字母与数字构成，长度不超过20个字符。
        /// </summary>
        /// <param name="strNO"></param>
        /// <param name="msg">当无效时，返回的信息。</param>
        /// <returns></returns>
        public static bool isNOString(string strNO, string msg)
        {
            // The {0,20} lower bound lets an empty string pass. In .NET, \w also matches
            // underscore and Unicode letters, so Chinese text passes as well as '#', '.' and '-'.
            if (!Regex.IsMatch(strNO, @"^[\w#\.-]{0,20}$", RegexOptions.IgnoreCase))
            {
                info = msg + "含有系统不允许数据";
                return false;
            }
            return true;
        }
        public static bool isSNString(string sn, string msg)
        {
            // Exactly 18 word characters, no more and no fewer; this check writes a different
            // suffix into info from the others.
            if (!Regex.IsMatch(sn, @"^[\w]{18}$", RegexOptions.IgnoreCase))
            {
                info = msg + "不符合系统要求.";
                return false;
            }
            return true;
        }
        /// <summary>
        /// 检查是否是合法的编码，只能由字母与数字构成，长度不超过20个字符.
        /// </summary>
        /// <param name="strCode"></param>
        /// <param name="msg">当无效时，返回的信息。</param>
        /// <returns></returns>
        public static bool isCodeString(string strCode, string msg)
        {
            // Requires 1 to 20 characters, so an empty string fails. Besides word characters it
            // allows '#', '.', '@', '-', '+' and both ASCII and full-width parentheses.
            if (!Regex.IsMatch(strCode, @"^[\w#\.@\-\+\(\)\（\）]{1,20}$", RegexOptions.IgnoreCase))
            {
                info = msg + "含有系统不允许数据";
                return false;
            }
            return true;
        }

        /// <summary>
        /// 检查是否是合法的名称，字母，数字，下划线及中文构成，长度不超过50个字符.
        /// </summary>
        /// <param name="strName"></param>
        /// <param name="msg">当无效时，返回的信息。</param>
        /// <returns></returns>
        public static bool isNameString(string strName, string msg)
        {
            // Returns the match result directly and writes nothing to info. Whitespace and
            // full-width parentheses are allowed, with a length of 1 to 50.
            return Regex.IsMatch(strName, @"^[\w\.#\s\(\)\（\）]{1,50}$", RegexOptions.IgnoreCase);
        }

        /// <summary>
        /// 检查输入是否为地址，只能是字母、数字、句点、空格、下划线构成.
        /// </summary>
        /// <param name="strCode"></param>
        /// <returns></returns>
        public static bool isAddressString(string strCode)
        {
            // Forwards with a fixed default label; the two-argument overload returns the match
            // result directly.
            return isAddressString(strCode, "地址");
        }

        /// <summary>
        /// 检查输入是否为地址，只能是字母、数字、句点、空格、下划线构成.
        /// </summary>
        /// <param name="strCode"></param>
        /// <param name="msg"></param>
        /// <returns></returns>
        public static bool isAddressString(string strCode, string msg)
        {
            // Up to 100 characters, and an empty string passes. \s covers spaces, tabs and line
            // breaks.
            return Regex.IsMatch(strCode, @"^[\w\.#\s]{0,100}$", RegexOptions.IgnoreCase);
        }

        public static bool isRemarkString(string strRemark, string msg)
        {
            // Up to 200 characters, and an empty string passes. Besides the name characters it
            // allows line breaks, '@', '-', and the full-width comma and full stop.
            if (!Regex.IsMatch(strRemark, @"^[\w\.#\s\r\n@\-，。]{0,200}$", RegexOptions.IgnoreCase))
            {
                info = msg + "含有系统不允许数据";
                return false;
            }
            return true;
        }
        /// <summary>
        /// 检查输入是否为备注，可以包括字母、数字、下划线、空格、@及中文.
        /// </summary>
        /// <param name="strRemark"></param>
        /// <returns></returns>
        public static bool isRemarkString(string strRemark)
        {
            // Forwards with a fixed default label, so a failure leaves that label plus the suffix
            // in info.
            return isRemarkString(strRemark, "备注");
        }

        /// <summary>
        /// 检查输入是否为内容，可以包括字母、数字、下划线、空格、@、?、=、_及中文。
        /// </summary>
        /// <param name="strValue"></param>
        /// <param name="showMsg"></param>
        /// <returns></returns>
        public static bool isContentString(string strValue, string showMsg)
        {
            // Same character set as remarks, but 1 to 1000 characters, so an empty string fails
            // here.
            if (!Regex.IsMatch(strValue, @"^[\w#\.\s\r\n@\-，。]{1,1000}$", RegexOptions.IgnoreCase))
            {
                info = showMsg + "含有系统不允许数据";
                return false;
            }
            return true;
        }
        /// <summary>
        /// 检查输入是否为消息，可以包括字母、数字、下划线、空格、@、?、=、_及中文。
        /// </summary>
        /// <param name="strValue"></param>
        /// <param name="showMsg"></param>
        /// <returns></returns>
        public static bool isMessageString(string strValue, string showMsg)
        {
            // Same character set, with 1 to 10000 characters.
            if (!Regex.IsMatch(strValue, @"^[\w#\.\s\r\n@\-，。]{1,10000}$", RegexOptions.IgnoreCase))
            {
                info = showMsg + "含有系统不允许数据";
                return false;
            }
            return true;
        }
        /// <summary>
        /// 检查输入是否为文档，可以包括字母、数字、下划线、空格、@及中文。
        /// </summary>
        /// <param name="strValue"></param>
        /// <param name="showMsg"></param>
        /// <returns></returns>
        public static bool isDocumentString(string strValue, string showMsg)
        {
            // No length bound, and '*' lets an empty string pass.
            if (!Regex.IsMatch(strValue, @"^[\w#\.\s\r\n@\-，。]*$", RegexOptions.IgnoreCase))
            {
                info = showMsg + "含有系统不允许数据";
                return false;
            }
            return true;
        }

        /// <summary>
        /// 检查输入是否为可以包括字母、数字、下划线、空格、@、?、=、_及中文。
        /// </summary>
        /// <param name="strValue"></param>
        /// <param name="showMsg"></param>
        /// <returns></returns>
        public static bool isTheString(string strValue, string showMsg, int len, bool need)
        {
            // need chooses the minimum length: 1 when true, 0 when false.
            int start = need ? 1 : 0;
            string myPattern;
            if (len > 0)
            {
                // With len 30 and need true, the quantifier becomes {1,30}; with need false it
                // becomes {0,30}.
                myPattern = @"^[\w#\.\s\r\n@\-，。]{" + start + "," + len + "}$";
            }
            else
            {
                // When len is zero or negative, the length is unbounded: '+' requires at least one
                // character and '*' allows none. For example, len 0 and need false give the same
                // pattern as isDocumentString.
                string asteriskLen = need ? "+" : "*";
                myPattern = @"^[\w#\.\s\r\n@\-，。]" + asteriskLen + "$";
            }
            if (!Regex.IsMatch(strValue, myPattern, RegexOptions.IgnoreCase))
            {
                info = showMsg + "含有系统不允许数据";
                return false;
            }
            return true;
        }

        /// <summary>
        /// 检查输入是否为合法的逻辑数据，只能是true、false、0、1。
        /// </summary>
        /// <param name="strBool"></param>
        /// <param name="msg">当无效时，返回的信息。</param>
        /// <returns></returns>
        public static bool isBoolString(string strBool, string msg)
        {
            // Anchored alternation with IgnoreCase, so "TRUE" and "False" pass but "yes" and "10"
            // fail.
            if (!Regex.IsMatch(strBool, @"^([01]|true|false)$", RegexOptions.IgnoreCase))
            {
                info = msg + "不是正确的逻辑数据";
                return false;
            }
            return true;
        }

        /// <summary>
        /// 检查输入是否为合法的整数，可以包括负号，但不能包含其他类型的符号。
        /// </summary>
        /// <param name="strInt"></param>
        /// <param name="msg">当输入无效时返回的信息。</param>
        /// <returns></returns>
        public static bool isIntString(string strInt, string msg)
        {
            // Only the character set is restricted, not the order: "-5", "5-3" and "--" all pass,
            // and so does a digit string too long for Int32.
            if (!Regex.IsMatch(strInt, @"^[\d\-]+$", RegexOptions.IgnoreCase))
            {
                info = msg + "无效整数";
                return false;
            }
            return true;
        }
        /// <summary>
        /// 检查输入是否为合法的整数，可以包括负号，但不能包含其他类型的符号。
        /// </summary>
        /// <param name="str1"></param>
        /// <returns></returns>
        public static bool isIntString(string str1)
        {
            return Regex.IsMatch(str1, @"^[\d\-]+$", RegexOptions.IgnoreCase);
        }

        /// <summary>
        /// 检查输入是否是合法的浮点数，可以包括负号和小数点。
        /// </summary>
        /// <param name="strFloat"></param>
        /// <param name="msg">当输入无效时返回的信息。</param>
        /// <returns></returns>
        public static bool isFloatString(string strFloat, string msg)
        {
            // Digits, commas, dots and hyphens in any order and count, so "1,234.5" passes and so
            // does "..".
            if (!Regex.IsMatch(strFloat, @"^[\d,.\-]+$", RegexOptions.IgnoreCase))
            {
                info = msg + "无效数字";
                return false;
            }
            return true;
        }
        /// <summary>
        /// 检查输入是否是合法的浮点数，可以包括负号和小数点。
        /// </summary>
        /// <param name="str1"></param>
        /// <returns></returns>
        public static bool isFloatString(string str1)
        {
            // Same set as the labelled overload, written in a different order inside the class.
            return Regex.IsMatch(str1, @"^[\d\-,.]+$", RegexOptions.IgnoreCase);
        }

        /// <summary>
        /// 检查是否是合法的年龄，大于0且小于200.
        /// </summary>
        /// <param name="strAge"></param>
        /// <returns></returns>
        public static bool isAgeString(string strAge)
        {
            // The && order matters: the regex first ensures 1 to 3 digits, so Convert.ToInt32
            // never sees non-digits. "0" then fails the > 0 test and "250" fails the < 200 test.
            return Regex.IsMatch(strAge, @"^\d{1,3}$", RegexOptions.IgnoreCase) && (Convert.ToInt32(strAge) > 0) && (Convert.ToInt32(strAge) < 200);
        }

        /// <summary>
        /// 检查输入是否为逻辑类型的数字（0，1）
        /// </summary>
        /// <param name="str1"></param>
        /// <returns></returns>
        public static bool IsBinaryString(string str1)
        {
            // Exactly one character, either '0' or '1'.
            return Regex.IsMatch(str1, @"^[01]$", RegexOptions.IgnoreCase);
        }

        /// <summary>
        /// 检查输入是否为逻辑类型的数字（0，1）
        /// </summary>
        /// <param name="str1"></param>
        /// <returns></returns>
        public static bool IsBinaryString(string str1, string msg)
        {
            // Same single-character test; a failure writes the label plus the suffix into info.
            if (!Regex.IsMatch(str1, @"^[01]$", RegexOptions.IgnoreCase))
            {
                info = msg + "无效数字";
                return false;
            }
            return true;
        }

        /// <summary>
        /// 检查输入是否为合法的日期格式
        /// </summary>
        /// <param name="str1"></param>
        /// <returns></returns>
        public static bool isDateString(string str1)
        {
            // The year must be 2 or 4 digits and the month and day 1 or 2 digits each. Only the
            // digit counts are checked, not the ranges.
            return Regex.IsMatch(str1, @"^(\d{2}|\d{4})-\d{1,2}-\d{1,2}$", RegexOptions.IgnoreCase);
        }

        /// <summary>
        /// 检查输入是否为合法的日期格式，若不是合法的日期格式返回false，是则返回true
        /// </summary>
        /// <param name="str1"></param>
        /// <returns></returns>
        public static bool isDateString(string str1, string msg)
        {
            // Same pattern as the one-argument overload; a failure writes the label plus the
            // suffix into info.
            if (!Regex.IsMatch(str1, @"^(\d{2}|\d{4})-\d{1,2}-\d{1,2}$", RegexOptions.IgnoreCase))
            {
                info = msg + "非法日期格式!";
                return false;
            }
            return true;
        }

        /// <summary>
        /// 检查输入是否为合法的时间格式
        /// </summary>
        /// <param name="str1"></param>
        /// <returns></returns>
        public static bool isTimeString(string str1)
        {
            // Both colons are required, but the seconds part may be empty, so "8:30:" passes while
            // "8:30" fails.
            return Regex.IsMatch(str1, @"^\d{1,2}:\d{1,2}:\d{0,2}$", RegexOptions.IgnoreCase);
        }


        /// <summary>
        /// 检查输入是否为合法的日期带时间的格式
        /// </summary>
        /// <param name="str1"></param>
        /// <returns></returns>
        public static bool isDateTimeString(string str1)
        {
            // Date and time joined by zero to five whitespace characters, so the time may directly
            // follow the day with no separator.
            return Regex.IsMatch(str1, @"^(\d{2}|\d{4})-\d{1,2}-\d{1,2}\s{0,5}\d{1,2}:\d{1,2}:\d{0,2}$", RegexOptions.IgnoreCase);
        }

        /// <summary>
        /// 检查输入是否为合法的日期带时间的格式，若不是合法的日期格式返回false，是则返回true
        /// </summary>
        /// <param name="str1"></param>
        /// <returns></returns>
        public static bool isDateTimeString(string str1, string msg)
        {
            // Same pattern as the one-argument overload; a failure writes the label plus the
            // suffix into info.
            if (!Regex.IsMatch(str1, @"^(\d{2}|\d{4})-\d{1,2}-\d{1,2}\s{0,5}\d{1,2}:\d{1,2}:\d{0,2}$", RegexOptions.IgnoreCase))
            {
                info = msg + "非法日期格式!";
                return false;
            }
            return true;
        }

        #endregion
    }
}
