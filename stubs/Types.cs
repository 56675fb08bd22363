// Replacement of the designer library (which cannot be had), written from its callers in this
// repository: see README.md. The small types that the programs name.
using System.ComponentModel;
using System.ComponentModel.Design;

namespace Greatis.FormDesigner
{
	/// <summary>
	/// How Designer.Align lines the selected controls up with the primary selection. The centre
	/// values go by two names each.
	/// </summary>
	public enum AlignType
	{
		Left,
		Right,
		Top,
		Bottom,
		/// <summary>Centres on one vertical line.</summary>
		CenterHorizontal,
		/// <summary>Centres on one horizontal line.</summary>
		CenterVertical,
		Center = CenterHorizontal,
		Middle = CenterVertical
	}

	/// <summary>
	/// Which size Designer.MakeSameSize takes over from the primary selection.
	/// </summary>
	public enum ResizeType
	{
		Width,
		Height,
		All,
		SameBoth = All
	}

	/// <summary>
	/// Called when data of a registered format is dropped on the designed form; serializedObject
	/// is the drop's IDataObject. Returns the components that the drop made.
	/// </summary>
	public delegate IComponent[] CreateComponentsCallback(string format, object serializedObject, IDesignerHost host);

	/// <summary>
	/// Companion component of a Designer; it holds the settings that the generated code gives it.
	/// </summary>
	public class Treasury : Component
	{
		private string logFile;
		private bool showErrorMessage = true;
		private IDesignerHost designerHost;

		public string LogFile
		{
			get { return logFile; }
			set { logFile = value; }
		}

		public bool ShowErrorMessage
		{
			get { return showErrorMessage; }
			set { showErrorMessage = value; }
		}

		public IDesignerHost DesignerHost
		{
			get { return designerHost; }
			set { designerHost = value; }
		}
	}
}
