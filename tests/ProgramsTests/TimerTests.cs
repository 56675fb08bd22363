using System.Windows.Forms;
using Xunit;

namespace ProgramsTests
{
	public class TimerTests
	{
		[Fact]
		public void TickCountsUpInTheLabel()
		{
			using (Timer.Form1 form = new Timer.Form1())
			{
				form.Show();
				Label label = Ui.Field<Label>(form, "label1");
				Assert.True(Ui.Pump(() => label.Text != "0"));
				Assert.Equal(Ui.Field<int>(form, "counter").ToString(), label.Text);
			}
		}
	}
}
