using Components;
using Xunit;

public class ComponentsTests
{
    // The analysis cleans each page with HtmlPreparation before its rules run.
    [Fact]
    public void HtmlPreparationDropsScriptsStylesAndNbsp()
    {
        string html = "<style>p{}</style>a&nbsp;<SCRIPT>x()</SCRIPT>b";
        Assert.Equal("a b", StringUtility.HtmlPreparation(html));
    }
}
