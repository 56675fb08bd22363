// Replacement of the designer library (which cannot be had), written from its callers in this
// repository: see README.md. The designer host and its services.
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
	/// The host of one Designer: a container whose sites hand GetService to the host, so that every
	/// designed component reaches the selection, change, menu and toolbox services.
	/// </summary>
	internal class DesignerHost : Container, IDesignerHost, IComponentChangeService
	{
		private readonly Designer designer;
		private readonly SelectionService selection = new SelectionService();
		private readonly VerbMenuService menu;
		private readonly ServiceContainer services = new ServiceContainer();
		private readonly Stack<DesignerTransaction> transactions = new Stack<DesignerTransaction>();
		internal IToolboxService Toolbox;
		internal bool loading;

		public DesignerHost(Designer designer)
		{
			this.designer = designer;
			menu = new VerbMenuService(this, designer);
		}

		internal SelectionService Selection
		{
			get { return selection; }
		}

		#region Container

		/// <summary>
		/// Sites the component under the given name, or under a new one when it is null or taken.
		/// </summary>
		public override void Add(IComponent component, string name)
		{
			if (name == null || name.Length == 0 || Components[name] != null)
				name = NewName(component.GetType());
			ComponentEventArgs e = new ComponentEventArgs(component);
			if (ComponentAdding != null)
				ComponentAdding(this, e);
			base.Add(component, name);
			Control control = component as Control;
			if (control != null)
				control.Name = name;
			if (ComponentAdded != null)
				ComponentAdded(this, e);
		}

		public override void Remove(IComponent component)
		{
			if (component.Site == null || component.Site.Container != this)
				return;
			ComponentEventArgs e = new ComponentEventArgs(component);
			if (ComponentRemoving != null)
				ComponentRemoving(this, e);
			base.Remove(component);
			selection.SetSelectedComponents(new object[] { component }, SelectionTypes.Remove);
			if (ComponentRemoved != null)
				ComponentRemoved(this, e);
		}

		/// <summary>
		/// The type's name with a lower-case first letter and the next free number: button1, label2.
		/// </summary>
		private string NewName(Type type)
		{
			string stem = char.ToLowerInvariant(type.Name[0]) + type.Name.Substring(1);
			for (int i = 1; ; i++)
			{
				if (Components[stem + i] == null)
					return stem + i;
			}
		}

		protected override object GetService(Type service)
		{
			if (service == typeof(IDesignerHost) || service == typeof(IContainer) || service == typeof(IComponentChangeService))
				return this;
			if (service == typeof(ISelectionService))
				return selection;
			if (service == typeof(IMenuCommandService))
				return menu;
			if (service == typeof(IToolboxService))
				return Toolbox;
			return services.GetService(service);
		}

		object IServiceProvider.GetService(Type service)
		{
			return GetService(service);
		}

		#endregion

		#region IDesignerHost

		public event EventHandler Activated;
		public event EventHandler Deactivated;
		public event EventHandler LoadComplete;
		public event DesignerTransactionCloseEventHandler TransactionClosed;
		public event DesignerTransactionCloseEventHandler TransactionClosing;
		public event EventHandler TransactionOpened;
		public event EventHandler TransactionOpening;

		IContainer IDesignerHost.Container
		{
			get { return this; }
		}

		public bool InTransaction
		{
			get { return transactions.Count > 0; }
		}

		public bool Loading
		{
			get { return loading; }
		}

		public IComponent RootComponent
		{
			get { return designer.DesignedForm; }
		}

		public string RootComponentClassName
		{
			get { return RootComponent == null ? null : RootComponent.GetType().FullName; }
		}

		public string TransactionDescription
		{
			get { return InTransaction ? transactions.Peek().Description : null; }
		}

		public void Activate()
		{
			Form form = designer.DesignedForm == null ? null : designer.DesignedForm.FindForm();
			if (form != null)
				form.Activate();
			if (Activated != null)
				Activated(this, EventArgs.Empty);
		}

		internal void OnDeactivated()
		{
			if (Deactivated != null)
				Deactivated(this, EventArgs.Empty);
		}

		internal void OnLoadComplete()
		{
			if (LoadComplete != null)
				LoadComplete(this, EventArgs.Empty);
		}

		public IComponent CreateComponent(Type componentClass)
		{
			return CreateComponent(componentClass, null);
		}

		public IComponent CreateComponent(Type componentClass, string name)
		{
			IComponent component = (IComponent)Activator.CreateInstance(componentClass);
			Add(component, name);
			return component;
		}

		public DesignerTransaction CreateTransaction()
		{
			return CreateTransaction(null);
		}

		/// <summary>
		/// A transaction is one undo step, however many changes it holds.
		/// </summary>
		public DesignerTransaction CreateTransaction(string description)
		{
			if (TransactionOpening != null)
				TransactionOpening(this, EventArgs.Empty);
			DesignerTransaction transaction = new HostTransaction(this, description);
			transactions.Push(transaction);
			designer.BeginChange();
			if (TransactionOpened != null)
				TransactionOpened(this, EventArgs.Empty);
			return transaction;
		}

		internal void CloseTransaction(bool commit)
		{
			DesignerTransactionCloseEventArgs e = new DesignerTransactionCloseEventArgs(commit, transactions.Count == 1);
			if (TransactionClosing != null)
				TransactionClosing(this, e);
			transactions.Pop();
			designer.EndChange();
			if (TransactionClosed != null)
				TransactionClosed(this, e);
		}

		public void DestroyComponent(IComponent component)
		{
			Remove(component);
			component.Dispose();
		}

		/// <summary>
		/// This host keeps no designer objects for its components.
		/// </summary>
		public IDesigner GetDesigner(IComponent component)
		{
			return null;
		}

		/// <summary>
		/// Resolves a type name, with or without its assembly, among the loaded assemblies too.
		/// </summary>
		public Type GetType(string typeName)
		{
			Type type = Type.GetType(typeName, false);
			if (type != null)
				return type;
			string fullName = typeName.Split(',')[0].Trim();
			foreach (System.Reflection.Assembly assembly in AppDomain.CurrentDomain.GetAssemblies())
			{
				type = assembly.GetType(fullName, false);
				if (type != null)
					return type;
			}
			return null;
		}

		public void AddService(Type serviceType, object serviceInstance)
		{
			services.AddService(serviceType, serviceInstance);
		}

		public void AddService(Type serviceType, object serviceInstance, bool promote)
		{
			services.AddService(serviceType, serviceInstance, promote);
		}

		public void AddService(Type serviceType, ServiceCreatorCallback callback)
		{
			services.AddService(serviceType, callback);
		}

		public void AddService(Type serviceType, ServiceCreatorCallback callback, bool promote)
		{
			services.AddService(serviceType, callback, promote);
		}

		public void RemoveService(Type serviceType)
		{
			services.RemoveService(serviceType);
		}

		public void RemoveService(Type serviceType, bool promote)
		{
			services.RemoveService(serviceType, promote);
		}

		#endregion

		#region IComponentChangeService

		public event ComponentEventHandler ComponentAdded;
		public event ComponentEventHandler ComponentAdding;
		public event ComponentChangedEventHandler ComponentChanged;
		public event ComponentChangingEventHandler ComponentChanging;
		public event ComponentEventHandler ComponentRemoved;
		public event ComponentEventHandler ComponentRemoving;
		public event ComponentRenameEventHandler ComponentRename;

		/// <summary>
		/// A change opens an undo step that OnComponentChanged closes.
		/// </summary>
		public void OnComponentChanging(object component, MemberDescriptor member)
		{
			designer.BeginChange();
			if (ComponentChanging != null)
				ComponentChanging(this, new ComponentChangingEventArgs(component, member));
		}

		public void OnComponentChanged(object component, MemberDescriptor member, object oldValue, object newValue)
		{
			designer.EndChange();
			if (ComponentChanged != null)
				ComponentChanged(this, new ComponentChangedEventArgs(component, member, oldValue, newValue));
		}
		#endregion
	}

	/// <summary>
	/// A transaction of the host; closing it closes its undo step.
	/// </summary>
	internal class HostTransaction : DesignerTransaction
	{
		private readonly DesignerHost host;

		public HostTransaction(DesignerHost host, string description) : base(description)
		{
			this.host = host;
		}

		protected override void OnCommit()
		{
			host.CloseTransaction(true);
		}

		protected override void OnCancel()
		{
			host.CloseTransaction(false);
		}
	}

	/// <summary>
	/// The selection; the first selected component is the primary one.
	/// </summary>
	internal class SelectionService : ISelectionService
	{
		private List<object> selected = new List<object>();

		public event EventHandler SelectionChanging;
		public event EventHandler SelectionChanged;

		public object PrimarySelection
		{
			get { return selected.Count > 0 ? selected[0] : null; }
		}

		public int SelectionCount
		{
			get { return selected.Count; }
		}

		public bool GetComponentSelected(object component)
		{
			return selected.Contains(component);
		}

		public ICollection GetSelectedComponents()
		{
			return selected.ToArray();
		}

		public void SetSelectedComponents(ICollection components)
		{
			SetSelectedComponents(components, SelectionTypes.Replace);
		}

		public void SetSelectedComponents(ICollection components, SelectionTypes selectionType)
		{
			bool toggle = (selectionType & SelectionTypes.Toggle) != 0;
			bool add = (selectionType & SelectionTypes.Add) != 0;
			bool remove = (selectionType & SelectionTypes.Remove) != 0;
			List<object> next = toggle || add || remove ? new List<object>(selected) : new List<object>();
			foreach (object component in components ?? new object[0])
			{
				if (remove || (toggle && next.Contains(component)))
					next.Remove(component);
				else if (!next.Contains(component))
					next.Add(component);
			}
			if (next.Count != selected.Count || !next.TrueForAll(selected.Contains))
				Select(next);
		}

		/// <summary>
		/// Selects nothing and says so, also when nothing was selected: a design starts.
		/// </summary>
		internal void Reset()
		{
			Select(new List<object>());
		}

		private void Select(List<object> next)
		{
			if (SelectionChanging != null)
				SelectionChanging(this, EventArgs.Empty);
			selected = next;
			if (SelectionChanged != null)
				SelectionChanged(this, EventArgs.Empty);
		}
	}

	/// <summary>
	/// Menu commands and verbs; the verbs show as a context menu on the designed form.
	/// </summary>
	internal class VerbMenuService : MenuCommandService
	{
		private readonly Designer designer;

		public VerbMenuService(IServiceProvider serviceProvider, Designer designer) : base(serviceProvider)
		{
			this.designer = designer;
		}

		public override void ShowContextMenu(CommandID menuID, int x, int y)
		{
			Control root = designer.DesignedForm;
			if (root == null || Verbs.Count == 0)
				return;
			ContextMenu menu = new ContextMenu();
			foreach (DesignerVerb verb in Verbs)
			{
				DesignerVerb chosen = verb;
				menu.MenuItems.Add(verb.Text, delegate { chosen.Invoke(); }).Enabled = verb.Enabled;
			}
			menu.Show(root, root.PointToClient(new Point(x, y)));
		}
	}
}
