using System.Drawing;
using System.IO;
using System.Web.UI;
using Xunit;

public class WebControlTests
{
	[Fact]
	public void SimplestControlRendersItsTextInASpanWithItsColour()
	{
		SimplestWebControlVB.SimplestWebControlCtrlVB control = new SimplestWebControlVB.SimplestWebControlCtrlVB();
		control.Text = "Hello";
		control.ForeColor = Color.Green;
		StringWriter html = new StringWriter();
		control.RenderControl(new HtmlTextWriter(html));
		Assert.Equal("<span style=\"color:Green;\">Hello</span>", html.ToString());
	}
}
