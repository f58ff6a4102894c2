/*
 * Stand-in for the IE Web Controls' Toolbar (Microsoft.Web.UI.WebControls) of 014_UseToolBar: the
 * members the code-behind and the markup use. The toolbar renders its items as plain HTML form
 * elements, takes the posted text, checks and selection back, raises ButtonClick (and the clicked
 * button's own ButtonClick) with the clicked item as sender and CheckChange when a check changed,
 * and keeps the items added at run time in view state across postbacks.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Microsoft.Web.UI.WebControls
{
	public delegate bool ToolbarItemEventHandler(object sender, EventArgs e);

	public class CssCollection
	{
		public readonly string Css;

		public CssCollection() { }
		/// <summary>
		/// Keeps the CSS text whole, and only Style reads it; the IE Web Controls' CssCollection
		/// splits it into separate attributes that can be read and set one by one.
		/// </summary>
		public CssCollection(string css) { Css = css; }
	}

	public abstract class ToolbarItem
	{
		public string ID;
		public string Text = "";
		public CssCollection DefaultStyle;

		internal string Style
		{
			get { return DefaultStyle == null ? "" : " style=\"" + HttpUtility.HtmlAttributeEncode(DefaultStyle.Css) + "\""; }
		}
	}

	public class ToolbarLabel : ToolbarItem { }

	public class ToolbarTextBox : ToolbarItem { }

	public class ToolbarButton : ToolbarItem
	{
		public event ToolbarItemEventHandler ButtonClick;

		internal void OnButtonClick()
		{
			if (ButtonClick != null)
				ButtonClick(this, EventArgs.Empty);
		}
	}

	public class ToolbarCheckButton : ToolbarItem
	{
		public bool Selected;
	}

	[ParseChildren(true, "Items")]
	public class ToolbarCheckGroup : ToolbarItem
	{
		readonly CheckButtonCollection items = new CheckButtonCollection();

		[PersistenceMode(PersistenceMode.InnerDefaultProperty)]
		public CheckButtonCollection Items { get { return items; } }
	}

	public class CheckButtonCollection : CollectionBase
	{
		public ToolbarCheckButton this[int index] { get { return (ToolbarCheckButton)List[index]; } }
		public int Add(ToolbarCheckButton item) { return List.Add(item); }
	}

	[ParseChildren(true, "Items")]
	public class ToolbarDropDownList : ToolbarItem
	{
		readonly ListItemCollection items = new ListItemCollection();
		public int SelectedIndex;

		[PersistenceMode(PersistenceMode.InnerDefaultProperty)]
		public ListItemCollection Items { get { return items; } }

		public ListItem SelectedItem { get { return SelectedIndex < items.Count ? items[SelectedIndex] : null; } }
	}

	public class ToolbarItemCollection : CollectionBase
	{
		public ToolbarItem this[int index] { get { return (ToolbarItem)List[index]; } }
		public int Add(ToolbarItem item) { return List.Add(item); }
	}

	[ParseChildren(true, "Items")]
	public class Toolbar : WebControl, IPostBackDataHandler
	{
		readonly ToolbarItemCollection items = new ToolbarItemCollection();
		int declared;
		ToolbarButton clicked;
		bool checkChanged;

		public event EventHandler ButtonClick, CheckChange;
		public bool AutoPostBack;

		public Toolbar() : base(HtmlTextWriterTag.Div) { }

		[PersistenceMode(PersistenceMode.InnerDefaultProperty)]
		public ToolbarItemCollection Items { get { return items; } }

		protected override void OnInit(EventArgs e)
		{
			declared = items.Count;
			Page.RegisterRequiresPostBack(this);
			base.OnInit(e);
		}

		// The items added after the markup's, as type, id, text and style.
		protected override object SaveViewState()
		{
			var added = new ArrayList();
			for (int i = declared; i < items.Count; i++)
				added.Add(new[] { items[i].GetType().Name, items[i].ID, items[i].Text, items[i].DefaultStyle == null ? null : items[i].DefaultStyle.Css });
			return new object[] { base.SaveViewState(), added, AutoPostBack };
		}

		protected override void LoadViewState(object savedState)
		{
			var state = (object[])savedState;
			base.LoadViewState(state[0]);
			foreach (string[] item in (ArrayList)state[1])
			{
				var added = (ToolbarItem)Activator.CreateInstance(Type.GetType(typeof(Toolbar).Namespace + "." + item[0]));
				added.ID = item[1];
				added.Text = item[2];
				added.DefaultStyle = item[3] == null ? null : new CssCollection(item[3]);
				items.Add(added);
			}
			AutoPostBack = (bool)state[2];
		}

		string Name(int index) { return UniqueID + "_" + index; }

		public bool LoadPostData(string postDataKey, NameValueCollection posted)
		{
			for (int i = 0; i < items.Count; i++)
			{
				string value = posted[Name(i)];
				var item = items[i];
				if (item is ToolbarTextBox && value != null)
					item.Text = value;
				else if (item is ToolbarButton && value != null)
					clicked = (ToolbarButton)item;
				else if (item is ToolbarCheckButton)
					checkChanged |= Check((ToolbarCheckButton)item, value != null);
				else if (item is ToolbarCheckGroup)
				{
					var group = ((ToolbarCheckGroup)item).Items;
					for (int j = 0; j < group.Count; j++)
						checkChanged |= Check(group[j], value == j.ToString());
				}
				else if (item is ToolbarDropDownList && value != null)
					((ToolbarDropDownList)item).SelectedIndex = int.Parse(value);
			}
			return clicked != null || checkChanged;
		}

		static bool Check(ToolbarCheckButton button, bool selected)
		{
			bool changed = button.Selected != selected;
			button.Selected = selected;
			return changed;
		}

		public void RaisePostDataChangedEvent()
		{
			if (checkChanged && CheckChange != null)
				CheckChange(this, EventArgs.Empty);
			if (clicked != null)
			{
				clicked.OnButtonClick();
				if (ButtonClick != null)
					ButtonClick(clicked, EventArgs.Empty);
			}
		}

		protected override void RenderContents(HtmlTextWriter writer)
		{
			string submit = AutoPostBack ? " onchange=\"this.form.submit()\"" : "";
			for (int i = 0; i < items.Count; i++)
			{
				var item = items[i];
				string name = " name=\"" + Name(i) + "\"" + item.Style;
				string text = HttpUtility.HtmlAttributeEncode(item.Text);
				if (item is ToolbarLabel)
					writer.Write("<span" + item.Style + ">" + HttpUtility.HtmlEncode(item.Text) + "</span>");
				else if (item is ToolbarTextBox)
					writer.Write("<input type=\"text\"" + name + " value=\"" + text + "\" />");
				else if (item is ToolbarButton)
					writer.Write("<input type=\"submit\"" + name + " value=\"" + text + "\" />");
				else if (item is ToolbarCheckButton)
					writer.Write("<label><input type=\"checkbox\"" + name + submit + (((ToolbarCheckButton)item).Selected ? " checked" : "") + " />" + HttpUtility.HtmlEncode(item.Text) + "</label>");
				else if (item is ToolbarCheckGroup)
				{
					var group = ((ToolbarCheckGroup)item).Items;
					for (int j = 0; j < group.Count; j++)
						writer.Write("<label><input type=\"radio\"" + name + " value=\"" + j + "\"" + submit + (group[j].Selected ? " checked" : "") + " />" + HttpUtility.HtmlEncode(group[j].Text) + "</label>");
				}
				else if (item is ToolbarDropDownList)
				{
					var list = (ToolbarDropDownList)item;
					writer.Write("<select" + name + submit + ">");
					for (int j = 0; j < list.Items.Count; j++)
						writer.Write("<option value=\"" + j + "\"" + (j == list.SelectedIndex ? " selected" : "") + ">" + HttpUtility.HtmlEncode(list.Items[j].Text) + "</option>");
					writer.Write("</select>");
				}
				else
					writer.Write("<span> | </span>");
			}
		}
	}

	public class ToolbarSeparator : ToolbarItem { }
}
