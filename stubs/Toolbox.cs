// Replacement of the designer library (which cannot be had), written from its callers in this
// repository: see README.md. The toolbox control and its tool window.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using System.Drawing.Design;
using System.Windows.Forms;

namespace Greatis.FormDesigner
{
	/// <summary>
	/// A tool window holding a toolbox control.
	/// </summary>
	public class ToolboxEx : Form
	{
		private readonly ToolboxControl toolboxCtrl = new ToolboxControl();

		public ToolboxEx()
		{
			toolboxCtrl.Dock = DockStyle.Fill;
			Controls.Add(toolboxCtrl);
			ClientSize = new Size(200, 260);
			FormBorderStyle = FormBorderStyle.SizableToolWindow;
			ShowInTaskbar = false;
			StartPosition = FormStartPosition.Manual;
			Text = "Toolbox";
		}

		public ToolboxControl ToolboxCtrl
		{
			get { return toolboxCtrl; }
		}
	}

	/// <summary>
	/// Lists toolbox items under their categories, the default category first. Once its Designer
	/// is set it is that designer's IToolboxService: the item chosen here is placed by the next
	/// click on the designed form.
	/// </summary>
	public class ToolboxControl : UserControl, IToolboxService
	{
		private const string DefaultCategory = "General";

		private readonly TreeView tree = new TreeView();
		private Designer designer;

		public ToolboxControl()
		{
			tree.Dock = DockStyle.Fill;
			tree.HideSelection = false;
			tree.Nodes.Add(DefaultCategory, DefaultCategory);
			Controls.Add(tree);
		}

		public Designer Designer
		{
			set
			{
				if (designer != null)
					designer.Host.Toolbox = null;
				designer = value;
				if (value != null)
					value.Host.Toolbox = this;
			}
		}

		private IEnumerable<TreeNode> ItemNodes(string category)
		{
			foreach (TreeNode categoryNode in tree.Nodes)
			{
				if (category != null && categoryNode.Text != category)
					continue;
				foreach (TreeNode node in categoryNode.Nodes)
					yield return node;
			}
		}

		private ToolboxItemCollection Items(string category)
		{
			List<ToolboxItem> items = new List<ToolboxItem>();
			foreach (TreeNode node in ItemNodes(category))
				items.Add((ToolboxItem)node.Tag);
			return new ToolboxItemCollection(items.ToArray());
		}

		#region IToolboxService

		public CategoryNameCollection CategoryNames
		{
			get
			{
				List<string> names = new List<string>();
				foreach (TreeNode node in tree.Nodes)
					names.Add(node.Text);
				return new CategoryNameCollection(names.ToArray());
			}
		}

		public string SelectedCategory
		{
			get
			{
				TreeNode node = tree.SelectedNode;
				return node == null ? null : (node.Parent ?? node).Text;
			}
			set { tree.SelectedNode = tree.Nodes[value]; }
		}

		public void AddToolboxItem(ToolboxItem toolboxItem)
		{
			AddToolboxItem(toolboxItem, DefaultCategory);
		}

		public void AddToolboxItem(ToolboxItem toolboxItem, string category)
		{
			TreeNode categoryNode = tree.Nodes[category] ?? tree.Nodes.Add(category, category);
			categoryNode.Nodes.Add(toolboxItem.DisplayName).Tag = toolboxItem;
			categoryNode.Expand();
		}

		public void AddLinkedToolboxItem(ToolboxItem toolboxItem, IDesignerHost host)
		{
			AddToolboxItem(toolboxItem);
		}

		public void AddLinkedToolboxItem(ToolboxItem toolboxItem, string category, IDesignerHost host)
		{
			AddToolboxItem(toolboxItem, category);
		}

		public void RemoveToolboxItem(ToolboxItem toolboxItem)
		{
			RemoveToolboxItem(toolboxItem, null);
		}

		public void RemoveToolboxItem(ToolboxItem toolboxItem, string category)
		{
			foreach (TreeNode node in new List<TreeNode>(ItemNodes(category)))
			{
				if (node.Tag == toolboxItem)
					node.Remove();
			}
		}

		public ToolboxItemCollection GetToolboxItems()
		{
			return Items(null);
		}

		public ToolboxItemCollection GetToolboxItems(IDesignerHost host)
		{
			return Items(null);
		}

		public ToolboxItemCollection GetToolboxItems(string category)
		{
			return Items(category);
		}

		public ToolboxItemCollection GetToolboxItems(string category, IDesignerHost host)
		{
			return Items(category);
		}

		public ToolboxItem GetSelectedToolboxItem()
		{
			return tree.SelectedNode == null ? null : tree.SelectedNode.Tag as ToolboxItem;
		}

		public ToolboxItem GetSelectedToolboxItem(IDesignerHost host)
		{
			return GetSelectedToolboxItem();
		}

		public void SetSelectedToolboxItem(ToolboxItem toolboxItem)
		{
			tree.SelectedNode = null;
			foreach (TreeNode node in ItemNodes(null))
			{
				if (node.Tag == toolboxItem)
					tree.SelectedNode = node;
			}
		}

		/// <summary>
		/// The chosen item has been placed: nothing is chosen any more.
		/// </summary>
		public void SelectedToolboxItemUsed()
		{
			tree.SelectedNode = null;
		}

		public bool SetCursor()
		{
			if (GetSelectedToolboxItem() == null)
				return false;
			Cursor.Current = Cursors.Cross;
			return true;
		}

		/// <summary>
		/// Toolbox items travel as a data object holding the item.
		/// </summary>
		public object SerializeToolboxItem(ToolboxItem toolboxItem)
		{
			return new DataObject(toolboxItem);
		}

		public ToolboxItem DeserializeToolboxItem(object serializedObject)
		{
			IDataObject data = serializedObject as IDataObject;
			return data == null ? null : data.GetData(typeof(ToolboxItem)) as ToolboxItem;
		}

		public ToolboxItem DeserializeToolboxItem(object serializedObject, IDesignerHost host)
		{
			return DeserializeToolboxItem(serializedObject);
		}

		public bool IsSupported(object serializedObject, IDesignerHost host)
		{
			return IsToolboxItem(serializedObject);
		}

		public bool IsSupported(object serializedObject, ICollection filterAttributes)
		{
			return IsToolboxItem(serializedObject);
		}

		public bool IsToolboxItem(object serializedObject)
		{
			return DeserializeToolboxItem(serializedObject) != null;
		}

		public bool IsToolboxItem(object serializedObject, IDesignerHost host)
		{
			return IsToolboxItem(serializedObject);
		}

		/// <summary>
		/// Items come as ToolboxItem objects only; creators for other data are not taken.
		/// </summary>
		public void AddCreator(ToolboxItemCreatorCallback creator, string format)
		{
			throw new NotSupportedException("This toolbox takes no toolbox item creators.");
		}

		public void AddCreator(ToolboxItemCreatorCallback creator, string format, IDesignerHost host)
		{
			AddCreator(creator, format);
		}

		public void RemoveCreator(string format)
		{
			throw new NotSupportedException("This toolbox takes no toolbox item creators.");
		}

		public void RemoveCreator(string format, IDesignerHost host)
		{
			RemoveCreator(format);
		}

		#endregion
	}
}
