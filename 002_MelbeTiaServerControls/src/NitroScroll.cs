/*
 * Renders a web control that cycles through a list of scroll items in the browser, and falls back
 * to server-side rendering when script is unavailable. When the browser passes the script test,
 * CreateChildControls builds one absolutely positioned container plus one hidden panel per visible
 * item, and packs their client IDs and the display settings into a hidden field. OnPreRender then
 * registers the script that reads that field. Otherwise only the current item is rendered, with an
 * optional postback link, and the position is kept in view state. Each setting lives in view state
 * and falls back to a fixed default when unset, while ScrollItem keeps its own values in a private
 * state bag.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Reflection;
using System.IO;

namespace MelbeTia.ServerControls
{
	[
	ToolboxData("<{0}:NitroScroll runat=server Width=\"100px\" Height=\"100px\"></{0}:NitroScroll>"),
	DefaultProperty("Items"),
	ParseChildren(true, "Items"),
	PersistChildren(false)
	]
	
	public class NitroScroll : WebControl
	{
		/// <summary>
		/// Created lazily by the Items getter and null until then, which GetNumItems treats as zero
		/// items.
		/// </summary>
		private ScrollItemCollection _scrollItems = null;
		/// <summary>
		/// Static, so the prefix read from configuration is worked out once and then shared by
		/// every instance in the application domain.
		/// </summary>
		private static string _clientFilesUrlPrefix = null;
		/// <summary>
		/// Built by AddProp during CreateChildControls as a run of Name:Value; pairs and sent to
		/// the client through a hidden field.
		/// </summary>
		private string _strParams;

		/// <summary>
		/// Never returns null: the first read creates an empty collection, which the page parser
		/// fills from the inner markup.
		/// </summary>
		[
		Category("Behavior"),
		Description("The collection of items to scroll."),
		PersistenceMode(PersistenceMode.InnerDefaultProperty),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
		Bindable(true),
		NotifyParentProperty(true)
		]
		public ScrollItemCollection Items
		{
			get
			{
				if(_scrollItems == null)
				{
					_scrollItems = new ScrollItemCollection();
				}

				return _scrollItems;
			}
		}
		
		/// <summary>
		/// Reads fall back to White when the bag has no entry, so the default is never stored; only
		/// its R, G and B parts are sent to the client.
		/// </summary>
		[
		Category("Appearance"),
		DefaultValue(typeof(Color),"System.Drawing.Color.White"),
		Description("If mode is set to Fade or FadeAndScroll then this is the color that the fade sequence will start with."),
		TypeConverter(typeof(WebColorConverter)),
		Bindable(true)
		]
		public Color FadeStartColor
		{
			get
			{
				if(ViewState["FadeStartColor"] == null)
					return Color.White;
				else
					return (Color)ViewState["FadeStartColor"];
			}
			set
			{
				ViewState["FadeStartColor"] = value;
			}
		}

		/// <summary>
		/// Same pattern as FadeStartColor with Black as the fallback; its R, G and B become the
		/// EndR, EndG and EndB parameters.
		/// </summary>
		[
		Category("Appearance"),
		DefaultValue(typeof(Color),"Black"),
		Description("If mode is set to Fade or FadeAndScroll then this is the color that the fade sequence will end at."),
		TypeConverter(typeof(WebColorConverter)),
		Bindable(true)
		]
		public Color FadeEndColor
		{
			get
			{
				if(ViewState["FadeEndColor"] == null)
					return Color.Black;
				else
					return (Color)ViewState["FadeEndColor"];
			}
			set
			{
				ViewState["FadeEndColor"] = value;
			}
		}

		[
		Category("Appearance"),
		DefaultValue(true),
		Description("If Mode is set to Fade or FadeAndScroll then this controls whether or not Html links inside the scroll window will be faded."),
		Bindable(true)
		]
		public bool FadeLinks
		{
			get
			{
				if(ViewState["FadeLinks"] == null)
					return true;
				else
					return (bool)ViewState["FadeLinks"];
			}
			set
			{
				ViewState["FadeLinks"] = value;
			}
		}
		
		/// <summary>
		/// When false, OnPreRender emits a script tag pointing at the URL from GetClientFileUrl
		/// instead of inlining the embedded resource.
		/// </summary>
		[
		Category("Misc"),
		DefaultValue(true),
		Description("Determines if the script is embedded inside the Html or if it is included in an external file. If set to false make sure the NitroScroll.js file is correctly installed to the /aspnet_client directory."),
		Bindable(true)
		]
		public bool EmbedScript
		{
			get
			{
				if(ViewState["EmbedScript"] == null)
					return true;
				else
					return (bool)ViewState["EmbedScript"];
			}
			set
			{
				ViewState["EmbedScript"] = value;
			}
		}
		
		/// <summary>
		/// Only one of the conditions checked by DetermineRenderClientScript; turning it off forces
		/// the server-side, one-item-per-request rendering.
		/// </summary>
		[
		Category("Behavior"),
		DefaultValue(true),
		Description("Determines if the client will receive the script or not."),
		Bindable(true)
		]
		public bool EnableClientScript
		{
			get
			{
				if(ViewState["EnableClientScript"] == null)
					return true;
				else
					return (bool)ViewState["EnableClientScript"];
			}
			set
			{
				ViewState["EnableClientScript"] = value;
			}
		}
		/// <summary>
		/// CreateChildControls turns this into two flags: Fade is True for Fade and FadeAndScroll,
		/// Scroll is True for Scroll and FadeAndScroll, so None sends both as False.
		/// </summary>
		[
		Category("Behavior"),
		DefaultValue(ScrollMode.FadeAndScroll),
		Description("Determines how the NitroScroll will scroll between items."),
		Bindable(true)
		]
		public ScrollMode Mode
		{
			get
			{
				if(ViewState["Mode"] == null)
					return ScrollMode.FadeAndScroll;
				else
					return (ScrollMode)ViewState["Mode"];
			}
			set
			{
				ViewState["Mode"] = value;
			}
		}

		[
		Category("Behavior"),
		DefaultValue(5000),
		Description("Number of milliseconds to wait before the next scroll item is displayed."),
		Bindable(true)
		]
		public int ScrollDelay
		{
			get
			{
				if(ViewState["ScrollDelay"] == null)
					return 5000;
				else
					return (int)ViewState["ScrollDelay"];
			}
			set
			{
				ViewState["ScrollDelay"] = value;
			}
		}

		[
		Category("Behavior"),
		DefaultValue(400),
		Description("Number of milliseconds for the effect to be displayed."),
		Bindable(true)
		]
		public int EffectDelay
		{
			get
			{
				if(ViewState["EffectDelay"] == null)
					return 400;
				else
					return (int)ViewState["EffectDelay"];
			}
			set
			{
				ViewState["EffectDelay"] = value;
			}
		}

		/// <summary>
		/// Read only on the server-side path, where it adds a LinkButton under the item; the
		/// button's postback advances to the next item.
		/// </summary>
		[
		Category("Appearance"),
		DefaultValue(true),
		Description("Display a navigation link when EnableClientScript is false and/or when the client browser does not have support for DHTML."),
		Bindable(true)
		]
		public bool ScriptlessShowNavigation
		{
			get
			{
				if(ViewState["ScriptlessShowNavigation"] == null)
					return true;
				else
					return (bool)ViewState["ScriptlessShowNavigation"];
			}
			set
			{
				ViewState["ScriptlessShowNavigation"] = value;
			}
		}

		[
		Category("Appearance"),
		DefaultValue("Next->"),
		Description("Text to display for the navigation link if rendered."),
		Bindable(true)
		]
		public string ScriptlessNavigationText
		{
			get
			{
				if(ViewState["ScriptlessNavigationText"] == null)
					return "Next->";
				else
					return (string)ViewState["ScriptlessNavigationText"];
			}
			set
			{
				ViewState["ScriptlessNavigationText"] = value;
			}
		}

		[
		Category("Behavior"),
		DefaultValue(20),
		Description("Number of frames to display per effect. More frames look finer but use more resources."),
		Bindable(true)
		]
		public int NumFrames
		{
			get
			{
				if(ViewState["NumFrames"] == null)
					return 20;
				else
					return (int)ViewState["NumFrames"];
			}
			set
			{
				ViewState["NumFrames"] = value;
			}
		}

		/// <summary>
		/// True only when EnableClientScript is on, a request exists, the browser reports
		/// ECMAScript 1.2 or later and its major version is at least 5; any other case, including
		/// no page, selects the server-side rendering.
		/// </summary>
		private bool DetermineRenderClientScript()
		{
			bool result = false;

			if (Page != null && Page.Request != null && this.EnableClientScript)
			{
				HttpBrowserCapabilities bc = Page.Request.Browser;
				bool isJavaScriptEnabled = bc.EcmaScriptVersion.CompareTo(new Version(1, 2)) >= 0;
				bool isDhtmlVersion = bc.MajorVersion >= 5;
				// ecmascript 1.2 is js 1.2 or greater
				result = isJavaScriptEnabled && isDhtmlVersion;
			}


			return result;
		}

		/// <summary>
		/// Builds a client file URL from the clientScriptsLocation setting in
		/// system.web/webControls; with no setting the prefix is empty and the bare file name comes
		/// back.
		/// </summary>
		private string GetClientFileUrl(string fileName)
		{
			if (_clientFilesUrlPrefix == null)
			{
				string prefix = null;

				// Read from web.config
				if (Context != null)
				{
					IDictionary config = (IDictionary)Context.GetConfig("system.web/webControls");
					if (config != null)
						prefix = (string)config["clientScriptsLocation"];
				}

				if (prefix == null)
					prefix = String.Empty;
				else
					if (prefix.IndexOf("{0}") >= 0)
					{
						// The {0} placeholder takes the lowercased namespace with dots turned into
						// underscores, and {1} takes the assembly version treated the same way, so
						// MelbeTia.ServerControls becomes melbetia_servercontrols and a version
						// a.b.c.d becomes a_b_c_d.
						AssemblyName assemblyName = GetType().Assembly.GetName();
						string namespaceEquivalent = GetType().Namespace.Replace('.', '_').ToLower();
						string versionEquivalent = assemblyName.Version.ToString().Replace('.', '_');
						prefix = String.Format(prefix, namespaceEquivalent, versionEquivalent);
					}

				// Cached even when empty, so the configuration is not read again for the life of
				// the domain.
				_clientFilesUrlPrefix = prefix;
			}

			return _clientFilesUrlPrefix + fileName;
		}

		/// <summary>
		/// Counts only visible items, so hidden ones affect neither the client parameters nor the
		/// server-side position; items [visible, hidden, visible] give 2.
		/// </summary>
		private int GetNumItems()
		{
			if (_scrollItems == null)
				return 0;
			
			int i = 0;
			foreach (ScrollItem item in _scrollItems)
			{
				if (item.Visible)
					i ++;
			}
			return i;
		}

		protected override void AddAttributesToRender(HtmlTextWriter writer)
		{
			// Add default attributes before adding any new
			base.AddAttributesToRender(writer);

			// Overflow is hidden only when at least one visible item exists; with none the control
			// renders with its base attributes alone.
			if (GetNumItems() > 0)
				writer.AddStyleAttribute("OVERFLOW", "hidden");

		}

		protected override void Render(System.Web.UI.HtmlTextWriter writer)
		{
			// This was put in here because of a bug in marked. You crash the server if you try
			// to add an webcontrol to scrollitem object. The test below is meant only to see if we're in
			// the marked environment.
			if (Page.Application == null && GetNumItems() > 0 && _scrollItems[0].UserControl == "" && _scrollItems[0].Text.Length > 0)
			{
				// Replaces all built children with a single literal of the first item's text; this
				// indexes the raw collection, so the first item may be a hidden one.
				Controls.Clear();
				Literal lit = new Literal();
				lit.Text = _scrollItems[0].Text;
				Controls.Add(lit);
			}

			base.Render(writer);
		}

		/// <summary>
		/// Names may repeat, as Panel does once per visible item, so the order of the pairs carries
		/// meaning.
		/// </summary>
		private void AddProp(string strPropName, string strValue)
		{
			_strParams += (string.Format("{0}:{1};", strPropName, strValue));
		}

		/// <summary>
		/// Picks between the two renderings with the same test OnPreRender uses, so the hidden
		/// parameters and the registered script appear together or not at all.
		/// </summary>
		protected override void CreateChildControls()
		{
			if (GetNumItems() > 0 && DetermineRenderClientScript())
			{
				// Reset so that a second call does not append to pairs left from an earlier build.
				_strParams = "";
				
				// The first child is the absolutely positioned container whose client ID leads the
				// parameter string.
				Label panel = new Label();
				panel.ID = panel.UniqueID;
				panel.Style.Add("POSITION", "absolute");
				Controls.Add(panel);

				AddProp("Container", panel.ClientID);
				// Matches the number of Panel pairs appended below, since both count only visible
				// items.
				AddProp("NumItems", GetNumItems().ToString());
				AddProp("StartR", FadeStartColor.R.ToString());
				AddProp("StartG", FadeStartColor.G.ToString());
				AddProp("StartB", FadeStartColor.B.ToString());
				AddProp("EndR", FadeEndColor.R.ToString());
				AddProp("EndG", FadeEndColor.G.ToString());
				AddProp("EndB", FadeEndColor.B.ToString());
				AddProp("FadeLinks", FadeLinks.ToString());
				AddProp("ScrollDelay", ScrollDelay.ToString());
				AddProp("EffectDelay", EffectDelay.ToString());
				AddProp("Fade", (Mode == ScrollMode.Fade || Mode == ScrollMode.FadeAndScroll) ? true.ToString() : false.ToString());
				AddProp("Scroll", (Mode == ScrollMode.Scroll || Mode == ScrollMode.FadeAndScroll) ? true.ToString() : false.ToString());
				AddProp("NumFrames", NumFrames.ToString());
				// Height renders as a unit string such as 100px, so stripping px leaves 100; other
				// units such as % pass through untouched, and an unset Height gives an empty
				// value.
				AddProp("Height", Height.ToString().Replace("px",""));

				foreach (ScrollItem item in _scrollItems)
				{
					if (item.Visible)
					{

						// Each visible item gets its own hidden panel holding either the loaded
						// user control or the literal text, added after the container in
						// collection order.
						panel = new Label();
						panel.ID = panel.UniqueID;
						panel.Style.Add("VISIBILITY", "hidden");

						// A user control path takes precedence over Text, which is ignored when
						// both are set.
						if (item.UserControl.Length > 0)
						{
							Control ctrl = Page.LoadControl(item.UserControl);
							panel.Controls.Add(ctrl);
						}
						else
						{
							Literal lit = new Literal();
							lit.Text = item.Text;
							panel.Controls.Add(lit);
						}

						Controls.Add(panel);
						AddProp("Panel", panel.ClientID);

					}
				}

				// The field name ties the parameters to this control's client ID; the
				// GetFormVariable script registered in OnPreRender reads form fields by name.
				Page.RegisterHiddenField("Params_" + this.ClientID, _strParams);

			}
			else
			{
				// Reached only with visible items and no client script; with no visible items no
				// children are created at all.
				if (GetNumItems() > 0 && !DetermineRenderClientScript())
				{
					// This is a position among visible items, read from this control's view state;
					// a value past the end wraps to 0, so with three visible items a stored 3
					// shows the first item.
					int currentIndex = 0;
					if (ViewState["CurrentItem"] != null)
					{
						currentIndex = Convert.ToInt32(ViewState["CurrentItem"]);
					}
					if (currentIndex >= GetNumItems())
						currentIndex = 0;
	            	
					Label panel = new Label();

					ScrollItem current = null;
					int visibleIndex = 0;
					// Walks the visible items only, so currentIndex is a position among visible
					// items, not an index into the collection.
					foreach (ScrollItem item in _scrollItems)
					{
						if (!item.Visible)
							continue;
						if (visibleIndex == currentIndex)
						{
							current = item;
							break;
						}
						visibleIndex ++;
					}

					// current is always found, because currentIndex was brought below the visible
					// count above.
					Literal lit = new Literal();
					if (current.UserControl.Length > 0)
					{
						Control ctrl = Page.LoadControl(current.UserControl);
						panel.Controls.Add(ctrl);
					}
					else
					{
						lit.Text = current.Text;
						panel.Controls.Add(lit);
					}

					// The LinkButton has no handler of its own. Its postback simply rebuilds the
					// control, and the index stored below brings up the next item.
					if (ScriptlessShowNavigation)
					{
						lit = new Literal();
						lit.Text = "<br><br><font size=\"xx-small\">";
						panel.Controls.Add(lit);
						LinkButton btn = new LinkButton();
						btn.Text = ScriptlessNavigationText;
						panel.Controls.Add(btn);
						lit = new Literal();
						lit.Text = "</font>";
						panel.Controls.Add(lit);
					}

					Controls.Add(panel);
                
					// Storing the next index means each postback, such as one from the link, shows
					// the following item; after the last item the stored count wraps back to 0.
					currentIndex ++;
					ViewState["CurrentItem"] = currentIndex;
				}
			}
		}

		/// <summary>
		/// Walks up the parent chain until it reaches a control whose type name is HtmlForm; that
		/// form's name goes into the lookup script.
		/// </summary>
		private HtmlForm GetForm(Control c)
		{
			if (c.ToString() == "System.Web.UI.HtmlControls.HtmlForm")
			{
				return (HtmlForm)c;
			}
			return GetForm(c.Parent);
		}

		protected override void OnPreRender(EventArgs e)
		{
			base.OnPreRender(e);
			
			// Same test as CreateChildControls, so script is registered only when the hidden
			// parameter field was.
			if (GetNumItems() > 0 && DetermineRenderClientScript())
			{
				string clientScript;
				if (EmbedScript)
				{
					// Render the client script into the HTML for this control
					clientScript = "<script language=\"JavaScript\">";
					// Reads the script embedded in the assembly under this resource name and turns
					// each byte into one char, so the text is taken as single-byte characters.
					Stream fs = Assembly.GetExecutingAssembly().GetManifestResourceStream("MelbeTia.ServerControls.NitroScroll.js");
					byte[] bytes = new byte[fs.Length];
					fs.Read(bytes, 0, bytes.Length);
					char[] charArray = new char[fs.Length];
					fs.Close();
					for (int i=0;i<bytes.Length;i++)
						charArray[i] = Convert.ToChar(bytes[i]);
					clientScript += (new string(charArray));
					clientScript += "</script>";
				}
				else
				{
					// Render the client script as a SCRIPT element with the SRC pointing to the client files location
					clientScript = string.Format("<script language=\"JavaScript\" src=\"{0}\"></script>",
						GetClientFileUrl("NitroScroll.js"));
				}

				// GetFormVariable returns the value of a named form element, finding the form
				// through document.forms for Netscape browsers and as a document property
				// otherwise; {0} is the enclosing form's name.
				string strFormFunc = string.Format(@"
<script language=""JavaScript"">
function GetFormVariable(item)
{{
   var theform;
   if (window.navigator.appName.toLowerCase().indexOf(""netscape"") > -1) 
   {{
      theform = document.forms[""{0}""];
   }}
	else 
   {{
      theform = document.{0};
   }}
   return theform.elements[item].value;
}}
</script>", GetForm(this).Name);


				// Each control adds its client ID to the page-wide ScrollList array, while the two
				// script blocks use fixed keys and are registered once per page however many
				// controls there are.
				Page.RegisterArrayDeclaration("ScrollList", "'" + this.ClientID + "'");
				Page.RegisterClientScriptBlock("NitroScrollGetForm", strFormFunc);
				Page.RegisterClientScriptBlock("NitroScrollClientScript", clientScript);
			}

		}
	}

	/// <summary>
	/// Restricts a ScrollItem's inner markup: whitespace-only literals are dropped, entities in
	/// literal text are HTML-decoded, and any nested element throws.
	/// </summary>
	public class ScrollItemControlBuilder : ControlBuilder
	{
		public override bool AllowWhitespaceLiterals()
		{
			return false;
		}

		public override void AppendSubBuilder(ControlBuilder subBuilder)
		{
			throw new Exception("A ScrollItemControlBuilder control cannot contain objects.");
		}

		public override bool HtmlDecodeLiterals()
		{
			return true;
		}
	}

	/// <summary>
	/// Not a control: a plain object whose properties live in its own StateBag, created on first
	/// use.
	/// </summary>
	[
	ParseChildren(false),
	ControlBuilder(typeof(ScrollItemControlBuilder))
	]
	
	public class ScrollItem : IAttributeAccessor, IParserAccessor
	{
		private StateBag _viewState;

		public ScrollItem() : this(string.Empty)
		{
		}

        /// <summary>
        /// Setting Text here creates the state bag at once, so every constructed item has one.
        /// </summary>
        public ScrollItem(string text)
        {
            Text = text;
        }

        /// <summary>
        /// An unset entry reads as an empty string, never null; the value may contain HTML and is
        /// written out as a literal.
        /// </summary>
        [
        Category("Appearance"),
		DefaultValue(""),
		Description("Text to be shown in the scroll window. Html OK."),
        PersistenceMode(PersistenceMode.InnerDefaultProperty)
        ]
        public string Text
        {
            get
            {
                string s = (string)ViewState["Text"];
                return (s == null) ? String.Empty : s;
            }
            set
            {
                ViewState["Text"] = value;
            }
        }

        [
		Category("Behavior"),
		DefaultValue(true),
		Description("Text or user control is visible and rendered.")
		]
		public bool Visible
		{
			get
			{
				if (ViewState["Visible"] == null)
					return true;
				else
					return (bool)ViewState["Visible"];
			}
			set
			{
				ViewState["Visible"] = value;
			}
		}

		
        /// <summary>
        /// When non-empty, NitroScroll loads this path with Page.LoadControl and shows it in place
        /// of Text.
        /// </summary>
        [
		Category("Appearance"),
		DefaultValue(""),
		Description("File filename of a user control to be displayed instead of the text.")
		]
		public string UserControl
		{
			get
			{
				string s = (string)ViewState["UserControl"];
				return (s == null) ? String.Empty : s;
			}
			set
			{
				ViewState["UserControl"] = value;
			}
		}

		/// <summary>
		/// Markup attributes passed through this interface are stored as strings under their own
		/// names, in the same bag as the typed properties.
		/// </summary>
		string IAttributeAccessor.GetAttribute(string name)
		{
			return (string)ViewState[name];
		}
		
		void IAttributeAccessor.SetAttribute(string key, string value)
		{
			ViewState[key] = value;
		}

		/// <summary>
		/// Inner text arrives as a LiteralControl and becomes Text; each further literal replaces
		/// the previous one, and any other object throws.
		/// </summary>
		void IParserAccessor.AddParsedSubObject(object obj)
		{
			if (obj is LiteralControl)
				this.Text = ((LiteralControl)obj).Text;
			else
				throw new ArgumentException("The inner content must contain static text ");
		}

		[
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
		Browsable(false)
		]
		protected StateBag ViewState
		{
			get
			{
				// StateBag(false) makes keys case-sensitive, so Text and text are different
				// entries.
				if (_viewState == null) 
					_viewState = new StateBag(false);
				return _viewState;
			}
		}

		/// <summary>
		/// Marks every stored key dirty so the whole bag is saved with the next view state.
		/// </summary>
		internal void SetDirty()
		{
			if (_viewState != null)
			{
				ICollection keys = _viewState.Keys;
				foreach (string key in keys)
				{
					_viewState.SetItemDirty(key, true);
				}
			}
		}

		/// <summary>
		/// Returns just the type name for every instance, whatever its text.
		/// </summary>
		public override string ToString()
		{
			return this.GetType().Name;
		}


	}
}
