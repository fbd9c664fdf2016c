/*
 * Checks PTComboBox with xUnit: a new box holds one Random Location item coded "**", accepted
 * codes append named items, and bad codes raise ApplicationException with set messages.
 */
using System;
using System.ComponentModel;
using System.Globalization;
using Xunit;

namespace PTcmbloc.Tests
{
    public class PTComboBoxTests
    {
        private static PTComboBox NewBox()
        {
            // A fresh Container per test keeps items from leaking between tests.
            return new PTComboBox(new Container());
        }

        [Fact]
        public void StartsWithRandomLocationAndNamesEachAddedCountry()
        {
            var box = NewBox();
            Assert.Equal("**", box.PTGetSelectedCode());

            box.PTAdd("DE");
            // Mono's RegionInfo doesn't know Aruba, so its name comes from countries.txt.
            box.PTAdd("aw");

            Assert.Equal(new[] {"Random Location", new RegionInfo("de").DisplayName, "Aruba"},
                new[] {box.Items[0].ToString(), box.Items[1].ToString(), box.Items[2].ToString()});
        }

        [Theory]
        [InlineData("de", "Duplicate Value")]
        [InlineData("deu", "Invalid length contry code")]
        [InlineData("zz", "Country code not Found")]
        public void PTAddRejectsARepeatAWrongLengthAndAnUnknownCode(string code, string message)
        {
            var box = NewBox();
            // Adding "de" first makes the first case a duplicate; the other two fail on length or
            // on lookup.
            box.PTAdd("de");
            Assert.Equal(message, Assert.Throws<ApplicationException>(() => box.PTAdd(code)).Message);
        }

        [Fact]
        public void SubregionGoesRightUnderItsCountryAndCanBeSelected()
        {
            var box = NewBox();
            box.PTAdd("de");
            box.PTAddSubregion("us.ny", "New York");
            // A code without the dot is refused; the earlier call added the US entry itself, found
            // at index 2 after Random Location and Germany.
            Assert.Throws<ApplicationException>(() => box.PTAddSubregion("usca", "California"));

            Assert.Equal(new RegionInfo("us").DisplayName, box.Items[2].ToString());
            Assert.Equal("New York", box.Items[3].ToString());

            box.PTSetSelected("us.ny");
            Assert.Equal("us.ny", box.PTGetSelectedCode());

            box.PTClear();
            // Clearing keeps only Random Location and resets the selection to "**".
            Assert.Single(box.Items);
            Assert.Equal("**", box.PTGetSelectedCode());
        }

        [Fact]
        public void Code2CountryNamesListedCodesOnly()
        {
            var box = NewBox();
            Assert.Equal("Germany", box.Code2Country("de"));
            // Unlisted codes give "Unknown" rather than an exception.
            Assert.Equal("Unknown", box.Code2Country("zz"));
        }
    }
}
