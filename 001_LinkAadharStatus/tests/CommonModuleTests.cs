/*
 * Checks that getColumnName turns 1-based numbers into Excel letters (26 is Z, 28 is AB, 52 is
 * AZ), and that a ddMMyyyy string gains slashes while a seven-digit one gives an empty string.
 */
using Xunit;

namespace LinkAadharStatus.Tests
{
    public class CommonModuleTests
    {
        [Fact]
        public void ColumnLettersAndDatesFollowExcelsRules()
        {
            var module = new CommonModule();
            Assert.Equal("C", module.getColumnName(3));
            Assert.Equal("AB", module.getColumnName(28));
            Assert.Equal("Z", module.getColumnName(26));
            Assert.Equal("AZ", module.getColumnName(52));
            Assert.Equal("15/01/2024", module.GetDateWithSeparator("15012024"));
            Assert.Equal("", module.GetDateWithSeparator("1501202"));
        }
    }
}
