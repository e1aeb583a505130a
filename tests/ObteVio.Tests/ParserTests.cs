using System.Linq;
using ObteVio;
using Xunit;

namespace ObteVio.Tests
{
    public class ParserTests
    {
        [Fact]
        public void ParseSkipsNullEntriesAndKeepsEqualTitlesApartByTheirIndex()
        {
            string json = "{\"TitleEntries\":[{\"Title\":\"Alien\",\"ProdYear\":1979},null,{\"Title\":\"Alien\",\"ProdYear\":1979},{\"Title\":\"Aliens\",\"ProdYear\":1986}]}";

            var titles = clsParser.Parse(json);

            Assert.Equal(new[] { "Alien 1979 0000", "Alien 1979 0002", "Aliens 1986 0003" }, titles.Keys.ToArray());
        }
    }
}
