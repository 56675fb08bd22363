namespace DragDemo
{
	/// <summary>
	/// The designer library's toolbox window, handing out its toolbox control as ToolboxControl.
	/// </summary>
	public class ToolBoxForm : Greatis.FormDesigner.ToolboxEx
	{
		public Greatis.FormDesigner.ToolboxControl ToolboxControl
		{
			get { return ToolboxCtrl; }
		}
	}
}
