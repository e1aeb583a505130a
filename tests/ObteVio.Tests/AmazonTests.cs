using ObteVio;
using Xunit;

namespace ObteVio.Tests
{
    public class AmazonTests
    {
        [Fact]
        public void SupportedSiteFollowsTheLocalityOfTheId()
        {
            Assert.True(clsAmazon.SupportedSite("025192047427"));
            Assert.True(clsAmazon.SupportedSite("5050582721331.4"));
            // 1 has no Amazon store.
            Assert.False(clsAmazon.SupportedSite("9312345678901.1"));
        }
    }
}
