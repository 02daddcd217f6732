/*
 * Checks that AmountInWords spells whole rupees, adds paise only when nonzero, reads "157.5" and
 * "157.50" alike, and groups by crore and lakh.
 */
using Fennoren.Web.Help;
using Xunit;

namespace Fennoren.Tests
{
    public class HelperTests
    {
        [Fact]
        public void AmountInWordsGivesRupeesPaiseLakhAndCrore()
        {
            Assert.Equal("Rupees Four Hundred Forty One Only", Helper.AmountInWords("441"));
            Assert.Equal("Rupees One Hundred Fifty Seven and Fifty Paise Only", Helper.AmountInWords("157.5"));
            Assert.Equal(Helper.AmountInWords("157.5"), Helper.AmountInWords("157.50"));
            // 123456708.05 gives 12345670805 paise, and 123456708 splits into 12 crore, 34 lakh,
            // 56 thousand and 708.
            Assert.Equal("Rupees Twelve Crore Thirty Four Lakh Fifty Six Thousand Seven Hundred Eight and Five Paise Only",
                Helper.AmountInWords("123456708.05"));
        }
    }
}
