// Replacement of the designer library (which cannot be had), written from its callers in this
// repository: see README.md. The layout: the design as XML and back.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Xml;

namespace Greatis.FormDesigner
{
	/// <summary>
	/// A layout is a Layout element holding a Component element for the designed form, with its
	/// designed controls nested, and one for each non-visual component. Each has its type, its name
	/// and a Property element for every property whose value differs from the default, written
	/// with the property's TypeConverter as an invariant string.
	/// </summary>
	internal static class Layout
	{
		private const string LayoutElement = "Layout";
		private const string ComponentElement = "Component";
		private const string PropertyElement = "Property";

		#region Writing

		internal static XmlDocument Write(Designer designer)
		{
			XmlDocument document = new XmlDocument();
			XmlElement layout = (XmlElement)document.AppendChild(document.CreateElement(LayoutElement));
			if (designer.DesignedForm != null)
				layout.AppendChild(WriteComponent(designer, document, designer.DesignedForm));
			foreach (IComponent component in designer.Components())
			{
				if (!(component is Control))
					layout.AppendChild(WriteComponent(designer, document, component));
			}
			return document;
		}

		/// <summary>
		/// The layout of the given components, each with the name of the control that holds it.
		/// </summary>
		internal static XmlDocument WriteCopy(Designer designer, List<IComponent> components)
		{
			XmlDocument document = new XmlDocument();
			XmlElement layout = (XmlElement)document.AppendChild(document.CreateElement(LayoutElement));
			foreach (IComponent component in components)
			{
				XmlElement element = WriteComponent(designer, document, component);
				Control control = component as Control;
				if (control != null && control.Parent != null && control.Parent.Site != null)
					element.SetAttribute("parent", control.Parent.Site.Name);
				layout.AppendChild(element);
			}
			return document;
		}

		private static XmlElement WriteComponent(Designer designer, XmlDocument document, IComponent component)
		{
			XmlElement element = document.CreateElement(ComponentElement);
			element.SetAttribute("type", component.GetType().FullName + ", " + component.GetType().Assembly.GetName().Name);
			element.SetAttribute("name", component.Site.Name);
			foreach (PropertyDescriptor property in Properties(component))
			{
				string value;
				try
				{
					if (!property.ShouldSerializeValue(component))
						continue;
					value = property.Converter.ConvertToInvariantString(property.GetValue(component));
				}
				catch (Exception)
				{
					// A property that cannot be read as text here is left out of the layout.
					continue;
				}
				XmlElement propertyElement = document.CreateElement(PropertyElement);
				propertyElement.SetAttribute("name", property.Name);
				propertyElement.InnerText = value;
				element.AppendChild(propertyElement);
			}
			Control control = component as Control;
			if (control != null)
			{
				foreach (Control child in designer.DesignedChildren(control))
					element.AppendChild(WriteComponent(designer, document, child));
			}
			return element;
		}

		/// <summary>
		/// The properties a layout carries: browsable, writable, not hidden from serialization, and
		/// convertible to and from text. A form's ClientSize counts as browsable: under Mono it
		/// is not, and the form's Size is hidden from serialization.
		/// </summary>
		private static List<PropertyDescriptor> Properties(object component)
		{
			List<PropertyDescriptor> properties = new List<PropertyDescriptor>();
			foreach (PropertyDescriptor property in TypeDescriptor.GetProperties(component))
			{
				if (!property.IsReadOnly && (property.IsBrowsable || property.Name == "ClientSize") && property.Name != "Name"
					&& property.SerializationVisibility != DesignerSerializationVisibility.Hidden
					&& property.Converter.CanConvertFrom(typeof(string)))
					properties.Add(property);
			}
			return properties;
		}

		#endregion

		#region Reading

		private static XmlElement LayoutOf(XmlDocument document)
		{
			XmlElement layout = document.DocumentElement;
			if (layout == null || layout.Name != LayoutElement)
				throw new FormatException("The text is not a form layout: its root element is not " + LayoutElement + ".");
			return layout;
		}

		private static List<XmlElement> ComponentElements(XmlElement parent)
		{
			List<XmlElement> elements = new List<XmlElement>();
			foreach (XmlNode node in parent.ChildNodes)
			{
				if (node is XmlElement && node.Name == ComponentElement)
					elements.Add((XmlElement)node);
			}
			return elements;
		}

		private static Type TypeOf(Designer designer, XmlElement element)
		{
			Type type = designer.Host.GetType(element.GetAttribute("type"));
			if (type == null || !typeof(IComponent).IsAssignableFrom(type))
				throw new FormatException("The form layout names an unknown component type: " + element.GetAttribute("type"));
			return type;
		}

		/// <summary>
		/// Applies a whole layout: components found by name take its values, missing ones are
		/// created, and designed ones that it leaves out are destroyed.
		/// </summary>
		internal static void Apply(Designer designer, XmlDocument document)
		{
			XmlElement layout = LayoutOf(document);
			List<string> names = new List<string>();
			foreach (XmlElement element in layout.GetElementsByTagName(ComponentElement))
			{
				TypeOf(designer, element);
				names.Add(element.GetAttribute("name"));
			}
			// A load starts a new history before it changes anything, so that the change events it
			// raises find no step to undo or redo.
			if (designer.Host.Loading)
				designer.ClearSteps();
			foreach (IComponent component in designer.Components())
			{
				if (component != designer.DesignedForm && component.Site != null && !names.Contains(component.Site.Name))
					designer.Destroy(component);
			}
			foreach (XmlElement element in ComponentElements(layout))
			{
				if (!typeof(Control).IsAssignableFrom(TypeOf(designer, element)))
					ApplyComponent(designer, element, null);
				else if (designer.DesignedForm != null)
					ApplyControl(designer, element, designer.DesignedForm);
			}
		}

		/// <summary>
		/// Finds the named component of the element's type, or creates it, and gives it the
		/// element's values.
		/// </summary>
		private static IComponent ApplyComponent(Designer designer, XmlElement element, Control parent)
		{
			Type type = TypeOf(designer, element);
			IComponent component = designer.Host.Components[element.GetAttribute("name")];
			if (component != null && component.GetType() != type)
			{
				designer.Destroy(component);
				component = null;
			}
			if (component == null)
				component = designer.Host.CreateComponent(type, element.GetAttribute("name"));
			Control control = component as Control;
			if (control != null && control.Parent != parent)
				parent.Controls.Add(control);
			if (control != null)
				ApplyControl(designer, element, control);
			else
				ApplyProperties(component, element, true);
			return component;
		}

		private static void ApplyControl(Designer designer, XmlElement element, Control control)
		{
			ApplyProperties(control, element, true);
			List<Control> children = new List<Control>();
			foreach (XmlElement childElement in ComponentElements(element))
				children.Insert(0, (Control)ApplyComponent(designer, childElement, control));
			// Brought to the front last to first, the children stand in the layout's order, whatever
			// else the control holds (the tray, the handles that each change brings to the front).
			foreach (Control child in children)
				child.BringToFront();
		}

		/// <summary>
		/// Sets the properties the element gives; with reset, the others first go back to their
		/// defaults (a value with no reset, such as a control's Size, to a new component's).
		/// </summary>
		private static void ApplyProperties(IComponent component, XmlElement element, bool reset)
		{
			PropertyDescriptorCollection all = TypeDescriptor.GetProperties(component);
			List<string> given = new List<string>();
			foreach (XmlNode node in element.ChildNodes)
			{
				if (node.Name == PropertyElement)
					given.Add(((XmlElement)node).GetAttribute("name"));
			}
			IComponent fresh = null;
			if (reset)
				foreach (PropertyDescriptor property in Properties(component))
				{
					if (given.Contains(property.Name))
						continue;
					if (property.CanResetValue(component))
						property.ResetValue(component);
					else if (property.ShouldSerializeValue(component))
					{
						fresh = fresh ?? (IComponent)Activator.CreateInstance(component.GetType());
						property.SetValue(component, property.GetValue(fresh));
					}
				}
			if (fresh != null)
				fresh.Dispose();
			foreach (XmlNode node in element.ChildNodes)
			{
				PropertyDescriptor property = node.Name == PropertyElement ? all[((XmlElement)node).GetAttribute("name")] : null;
				if (property == null || property.IsReadOnly)
					continue;
				object value = property.Converter.ConvertFromInvariantString(node.InnerText);
				try
				{
					property.SetValue(component, value);
				}
				catch (ArgumentException)
				{
					// A value that this platform writes but does not take back (under Mono a
					// ListView's TileSize of 0, 0) stays as it is.
				}
			}
		}

		/// <summary>
		/// Creates copies of the layout's components under new names, each in the control named as
		/// its parent (else the designed form), the outermost ones moved by the offset.
		/// </summary>
		internal static List<IComponent> Paste(Designer designer, XmlDocument document, Point offset)
		{
			List<IComponent> pasted = new List<IComponent>();
			foreach (XmlElement element in ComponentElements(LayoutOf(document)))
			{
				Control parent = designer.Host.Components[element.GetAttribute("parent")] as Control;
				IComponent component = Copy(designer, element, parent ?? designer.DesignedForm);
				Control control = component as Control;
				if (control != null)
				{
					Designer.SetProperty(control, "Location", control.Location + new Size(offset));
					control.BringToFront();
				}
				pasted.Add(component);
			}
			return pasted;
		}

		private static IComponent Copy(Designer designer, XmlElement element, Control parent)
		{
			IComponent component = designer.Host.CreateComponent(TypeOf(designer, element));
			ApplyProperties(component, element, false);
			Control control = component as Control;
			if (control != null)
			{
				parent.Controls.Add(control);
				foreach (XmlElement childElement in ComponentElements(element))
					Copy(designer, childElement, control);
			}
			return component;
		}

		#endregion
	}
}
