/*
 * Tests for the static CheckAgent validators and the BinaryAccess hex writers. On failure a
 * validator returns false and leaves a message in the static CheckAgent.info, built from the field
 * label passed in followed by a fixed suffix. Because info is shared static state, each check
 * reads it right after the call that set it.
 */
using Mana.DBProxy;
using Xunit;

namespace Mana.DBProxy.Tests
{
    public class CheckAgentTests
    {
        [Fact]
        public void ValidatorsAcceptTheirShapeAndReportTheFieldOtherwise()
        {
            Assert.True(CheckAgent.isPhoneString("(010)12345678", "电话"));
            Assert.True(CheckAgent.isEmailString("a@b.cn", "邮件"));
            Assert.False(CheckAgent.isEmailString("a.b@c.d.cn", "邮件"));
            Assert.Equal("邮件含有系统不允许数据", CheckAgent.info);
            Assert.False(CheckAgent.isSNString("12345", "序号"));
            Assert.Equal("序号不符合系统要求.", CheckAgent.info);
            Assert.True(CheckAgent.isRemarkString("中文备注，可以。"));
            Assert.True(CheckAgent.isBoolString("TRUE", "标志"));
            Assert.False(CheckAgent.isIntString("1.5", "数量"));
            Assert.Equal("数量无效整数", CheckAgent.info);
            Assert.True(CheckAgent.isDateTimeString("2026-12-15 10:30:00"));
            Assert.False(CheckAgent.isDateString("2026/12/15", "日期"));
            Assert.Equal("日期非法日期格式!", CheckAgent.info);
        }

        [Fact]
        public void LengthAndRangeRules()
        {
            // Arguments are value, label, maximum length and whether a value is required: empty
            // passes only when not required, and 11 characters exceeds 10.
            Assert.True(CheckAgent.isTheString("", "x", 10, false));
            Assert.False(CheckAgent.isTheString("", "x", 10, true));
            Assert.False(CheckAgent.isTheString("12345678901", "x", 10, false));
            Assert.False(CheckAgent.isTheString("", "x", 0, true));
            // Ages 1 to 199 pass; 0 and 200 fall outside.
            Assert.True(CheckAgent.isAgeString("199"));
            Assert.False(CheckAgent.isAgeString("0"));
            Assert.False(CheckAgent.isAgeString("200"));
            Assert.False(CheckAgent.isContentString("", "内容"));
            Assert.True(CheckAgent.isContentString("two words", "内容"));
            Assert.True(CheckAgent.isNOString("", "编号"));
        }

        [Fact]
        public void BinaryAccessWritesUppercaseHexHighNibbleFirst()
        {
            // The bytes mix letters with a zero byte and a low single digit, so the expected
            // string checks uppercase output and two-digit padding, for example 0x05 to "05".
            byte[] lBytes = { 0xAE, 0x00, 0xCF, 0x05 };
            Assert.Equal("AE00CF05", BinaryAccess.ToHexString(lBytes));
            Assert.Equal("AE00CF05", BinaryAccess.BytesToHexString(lBytes));
        }
    }
}
