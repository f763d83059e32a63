using DalleTia.StringUtils;
using Xunit;

namespace StringUtils.Tests
{
    public class StrUtilTests
    {
        [Fact]
        public void Placeholder() { Assert.NotNull(typeof(StrUtil)); }
    }
}
