/*
 * Fills an owner-drawn list with one item per installed font family that has a regular face, and
 * draws each item in its own face at the size taken from FontControl. Highlighting is tracked in
 * curSelected, separate from the ListBox selection, and items are repainted directly when it
 * changes. Dragging with the left button held starts a copy drag of a FontDataObject that carries
 * the item's family, the check box styles and the size. On a size change the list clears and
 * refills itself, so that every item is measured again.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;
using System.Drawing.Text;

namespace DragDemo
{
	/// <summary>
	/// A list item. AddFontFamily is the only place items are added, and it always sets the style
	/// to Regular.
	/// </summary>
	class FontMeta
	{
		public FontFamily family;
		public FontStyle style;

		public FontMeta(FontFamily family, FontStyle style)
		{
			this.family = family;
			this.style = style;
		}
	}

	/// <summary>
	/// Summary description for FontList.
	/// </summary>
	class FontList : ListBox
	{
		InstalledFontCollection fonts;
		FontControl fontControl;

		/// <summary>
		/// The index of the highlighted item, or -1 when none is highlighted. ListBox.SelectedIndex
		/// is not used.
		/// </summary>
		private int curSelected = -1;
		public FontList()
		{
			fonts = new InstalledFontCollection();
			this.DrawMode = DrawMode.OwnerDrawVariable;
			// Runs before FontControl is assigned, so any measuring done now falls back to
			// ItemHeight in CalcItemHeight.
			AddItems();
		}

		public FontControl FontControl
		{
			set
			{
				// Detaches from the previous control before attaching, so assigning again does not
				// leave two subscriptions.
				if(fontControl != null)
				{
					fontControl.FontSizeChanged -= new EventHandler(OnFontSizeChanged);
				}
				fontControl = value;
				if(fontControl != null)
				{
					fontControl.FontSizeChanged += new EventHandler(OnFontSizeChanged);
				}
			}
		}

		protected override void Dispose(bool disposing)
		{
			// Unsubscribes so that FontControl no longer holds a reference to this list.
			if(fontControl != null)
				fontControl.FontSizeChanged -= new EventHandler(OnFontSizeChanged);
			base.Dispose (disposing);
		}

		private void AddItems()
		{
			foreach(FontFamily family in fonts.Families)
			{
				AddFontFamily(family);
			}
		}


		private void AddFontFamily(FontFamily family)
		{
			// Families without a regular face are skipped, so each family produces at most one
			// item.
			if(family.IsStyleAvailable(FontStyle.Regular))
			{
				Items.Add(new FontMeta(family, FontStyle.Regular));
			}
		}


		private string FontStyleToString(FontStyle style)
		{
			// Both flags are tested first. Bold|Italic gives "Bold Italic", and Regular gives "",
			// which leaves a trailing space in the label.
			if((style & FontStyle.Bold) != 0 && (style & FontStyle.Italic) != 0)
			{
				return "Bold Italic";
			}
			if((style & FontStyle.Bold) != 0)
			{
				return "Bold";
			}
			if((style & FontStyle.Italic) != 0)
			{
				return "Italic";
			}
			return "";
		}

		private void PaintItem(int index, Graphics graph)
		{
			// The point size comes from FontControl, so nothing is drawn until it is assigned.
			if(fontControl == null)
				return;

			// Selection repaints pass null, so a Graphics is created from the window handle and
			// disposed at the end. A Graphics passed in belongs to the caller and is left open.
			Graphics g = (graph != null) ? graph : Graphics.FromHwnd(this.Handle); 

			FontMeta meta = (FontMeta)Items[index];
			Font itemFont = new Font(meta.family, fontControl.FontSize, meta.style);
			
			string itemName = meta.family.Name + " " + FontStyleToString( meta.style );
			Brush textBrush = new SolidBrush(this.ForeColor);
            // The background depends on curSelected, so ChangeSelection must update curSelected
            // before it repaints.
            Color backColor = (index == curSelected) ? Color.LightSteelBlue : this.BackColor; 
			Brush backBrush = new SolidBrush(backColor);
			Rectangle r = GetItemRectangle(index);
			

			g.FillRectangle(backBrush, r);
			g.DrawString(itemName, itemFont, textBrush, r);
			backBrush.Dispose();
			textBrush.Dispose();
			itemFont.Dispose();
            if (graph == null) g.Dispose();
		}

		protected override void OnDrawItem(DrawItemEventArgs e)
		{
			if (e.Index < 0 || e.Index >= Items.Count )
			{
				return;
			}
			PaintItem(e.Index, e.Graphics);
		}

		private void ChangeSelection(int newSelected)
		{
			if (newSelected == curSelected)
				return;

			if (curSelected >= 0)
			{
				// Unselect
				int oldItem = curSelected;
				// Cleared before the repaint so that the old item is drawn with the normal
				// background.
				curSelected = -1;
				PaintItem(oldItem, null);
			}

			if (newSelected >= 0 )
			{
				// Select.
				curSelected = newSelected;
				PaintItem(curSelected, null);
			}
		}

		private int GetItemAt(Point pt)
		{
			// Starts at TopIndex because items above it are scrolled out of view. Returns the
			// first item whose rectangle contains the point, or -1.
			for (int i = TopIndex; i < Items.Count; i++ )
			{
				Rectangle r = GetItemRectangle(i);
				if ( r.Contains(pt) )
				{
					return i;
				}
			}

			return -1;
		}

		protected override void OnMouseDown(MouseEventArgs e)
		{
			int item = GetItemAt(PointToClient(Control.MousePosition));
			if (item >= 0)
			{
				ChangeSelection(item);
			}
			base.OnMouseDown(e);
		}

		protected override void OnMouseMove(MouseEventArgs e)
		{
			int item = GetItemAt(PointToClient(Control.MousePosition));
			// Continues only when the left button is held over an item; otherwise normal mouse
			// handling runs.
			if ((Control.MouseButtons & MouseButtons.Left) == 0 || item < 0)
			{
				base.OnMouseMove (e);
				return;
			}
			FontMeta meta = (FontMeta)Items[item];
			FontStyle style = meta.style;
			// The check boxes add to the item's style. For example, Regular with Bold checked
			// becomes Bold.
			if(fontControl.Bold)
				style |= FontStyle.Bold;
			
			if(fontControl.Italic)
				style |= FontStyle.Italic;

			IDataObject ido = new DataObject(FontDataObject.format, new FontDataObject( meta.family, style, fontControl.FontSize ) );
			DoDragDrop( ido, DragDropEffects.Copy );
		}

		private int CalcItemHeight(int item)
		{
			FontMeta meta = (FontMeta)Items[item];
			if(meta == null || this.fontControl == null)
				return this.ItemHeight;
			Font itemFont = new Font(meta.family, fontControl.FontSize, meta.style);
			Graphics gr = Graphics.FromHwnd(Handle);
			// The height of "Q" in the item font, rounded down; for example, 18.6 becomes 18.
			int res = (int)Math.Floor(gr.MeasureString("Q", itemFont).Height);
			itemFont.Dispose();
			gr.Dispose();
			return res;
		}

		protected override void OnMeasureItem(MeasureItemEventArgs e)
		{
			if (e.Index < 0 || e.Index >= Items.Count )
			{
				return;
			}
			e.ItemWidth = ClientRectangle.Width;
			e.ItemHeight = CalcItemHeight(e.Index);
		}

		private void OnFontSizeChanged(object sender, EventArgs e)
		{
			// Saves the scroll position and restores it after the refill. BeginUpdate and
			// EndUpdate suppress redrawing in between.
			int topIndex = TopIndex;
			this.BeginUpdate();
			this.Items.Clear();
			AddItems();
			TopIndex = topIndex;
			this.EndUpdate();
		}

		
	}
}
