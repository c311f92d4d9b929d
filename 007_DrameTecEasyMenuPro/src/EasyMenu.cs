using System;
using System.Collections;
using System.IO;
using System.Text;
using System.Xml;
using System.Security.Cryptography;
using DrameTec.EasyMenu_Pro.Designer;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters;
namespace DrameTec.EasyMenu_Pro
{
	/// <summary>
	/// Server control allows you to create a menu with unlimited nesting.
	/// </summary>
	[Designer(typeof(EasyMenuDesigner))]
	[PersistChildren(false), ParseChildren(true), Serializable, Themeable(true)]
	public class EasyMenu : Control, INamingContainer, ISerializable
	{
        void ISerializable.GetObjectData(SerializationInfo info, StreamingContext context)
        { }

        /// <summary>
        /// Deserialization constructor, for Session state mode.
        /// </summary>
        protected EasyMenu(SerializationInfo info, StreamingContext context)
		{
        }
       
        protected override void LoadViewState(object savedState)
        {
            // Base state is loaded first because the item and class XML strings live in ViewState.
            base.LoadViewState(savedState);
            //now the manual state loading
            deserializeCollection();
            // Classes are restored after the items. The Components collection was built over
            // CSSClassesCollection, so both fill the same collection instance.
            deserializeComponentsCSSClassesCollection();
        }
        /// <summary>
        /// Items and classes are written into ViewState before base.SaveViewState, so the returned
        /// state includes them.
        /// </summary>
        protected override object SaveViewState()
        {
            //the manual state saving
            serializeCollection();
            //Save the CSSClassesCollection state if there is one
            serializeComponentsCSSClassesCollection();            
            return base.SaveViewState();
        }
        private void serializeCollection()
        {
            XmlDocument doc = new XmlDocument();
            XmlElement collectionNode = doc.CreateElement("easymenu","");
            XmlElement elem;
            XmlAttribute attrib;
            // Each item becomes one element named after its ID, carrying its full type name in
            // "class". The ID must therefore be a valid XML name; an item without one, as a
            // separator may be, is named after its type.
            foreach(ItemBase item in Components)
            {
                elem = doc.CreateElement(string.IsNullOrEmpty(item.ID) ? item.GetType().Name : item.ID,"");
                attrib = doc.CreateAttribute("class","");
                //set the canonical type name
                attrib.Value = item.GetType().FullName;
                elem.Attributes.Append(attrib);
                //this will be overriden by the item's custom representation
                item.Serialize(ref elem);
                collectionNode.AppendChild(elem);
            }
            doc.AppendChild(collectionNode);
            //save the whole collection in the viewstate as a string
            ViewState["EasyMenu_MenuItems"] = doc.OuterXml;
        }
        private void deserializeCollection()
        {
            if (ViewState["EasyMenu_MenuItems"] == null)
            {
                return;
            }
            XmlDocument doc = new XmlDocument();
            doc.XmlResolver = null;
            doc.LoadXml(((string)ViewState["EasyMenu_MenuItems"]));
            if (doc.DocumentElement.HasChildNodes)
            {
                XmlNodeList nodes = doc.DocumentElement.ChildNodes;
                ItemBase item;
                for (int i = 0; i < nodes.Count; i++)
                {
                    //get the type represented by the node id and create an instance from it
                    item = (ItemBase)(System.Type.GetType(((XmlElement)nodes[i]).Attributes["class", ""].Value)).GetConstructor(Type.EmptyTypes).Invoke(null);
                    //do NOT recurse in this call
                    item.Deserialize((XmlElement)nodes[i]);
                    //and add it
                    Components.Add(item);
                }
            }
        }
        private void serializeComponentsCSSClassesCollection()
        {
            XmlDocument doc = new XmlDocument();
            //in order to load it as a string
            XmlNode mainNode = doc.CreateNode(XmlNodeType.Element, "easymenu", "");
            XmlElement itemNode;
            foreach (CSSClasses cls in this._classes)
            {
                // The element name is the CSSClasses type name. Deserialize uses a new CSSClasses
                // for each node whatever the name.
                itemNode = doc.CreateElement(cls.GetType().ToString());
                cls.Serialize(ref itemNode);
                mainNode.AppendChild(itemNode);
            }
            doc.AppendChild(mainNode);
            ViewState["MenuItemsCSSClasses"] = doc.OuterXml;
        }
        private void deserializeComponentsCSSClassesCollection()
        {
            if (ViewState["MenuItemsCSSClasses"] == null)
            {
                return;
            }
            XmlDocument doc = new XmlDocument();
            doc.XmlResolver = null;
            doc.LoadXml((string)ViewState["MenuItemsCSSClasses"]);
            if(doc.DocumentElement.HasChildNodes)
            {
                XmlNodeList nodes = doc.DocumentElement.ChildNodes;
                for (int i = 0; i < nodes.Count; i++)
                {
                    // Each restored entry starts as a class set for ItemBase, and its own data is
                    // then read from the node.
                    CSSClasses cls = new CSSClasses(typeof(ItemBase));
                    cls.Deserialize((XmlElement)nodes[i]);
                    this.CSSClassesCollection.Add(cls);
                }
            }
        }
		private	string script_version;
		private	bool DesignMode;
		protected int collectionIndex;
		
        ///<Summary>
		/// The EasyMenu constructor
		///</Summary>
		public EasyMenu()
		{
            DesignMode = LicenseManager.UsageMode == LicenseUsageMode.Designtime;
            // The version is the year followed by the month padded to two digits. For example,
            // year 2009 and month 5 give "200905".
            script_version = Constants.version_year.ToString() + Constants.version_month.ToString().PadLeft(2, '0');
		}

		private CSSClassesCollection _classes = null;
		/// <summary>
		/// Access to components' CSS classes collection.
		/// </summary>
		[DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Content)]
        [Description("A collection containing all Easy menu components' css classes.")]
		[NotifyParentProperty(true)]
		[Editor(typeof(MenuComponentsCSSClassesCollectionEditor), typeof(System.Drawing.Design.UITypeEditor))]
		[System.Web.UI.PersistenceMode(PersistenceMode.InnerProperty)]
        [Category("Behavior")]
		public CSSClassesCollection CSSClassesCollection
		{
			get
			{
				// Created on first access. Components depends on this instance, so both must stay
				// the same object.
				if(_classes == null)
				{
					_classes = new CSSClassesCollection();
				}
				return _classes;
			}
		}

		/// <summary>
		/// Creates child controls.
		/// </summary>
		protected override void CreateChildControls()
		{			
			// Items become child controls so that they take part in the control tree and naming
			// container.
			foreach(ItemBase item in Components)
				Controls.Add(item);
			base.CreateChildControls ();
		}
		private MenuItemBaseCollection _items = null;
		/// <summary>
		/// Access to EasyMenu components collection
		/// </summary>
		[DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Content)]
		[Description("EasyMenu components collection.")]
		[NotifyParentProperty(true)]
		[Editor(typeof(EasyMenuItemsEditor), typeof(System.Drawing.Design.UITypeEditor))]
		[System.Web.UI.PersistenceMode(PersistenceMode.InnerProperty)]
        [Category("Behavior")]
		public MenuItemBaseCollection Components
		{
			get
			{
				if(_items == null)
				{
					// The items collection holds a reference to the class collection, so this
					// getter creates the class collection first if needed.
					_items = new MenuItemBaseCollection(this.CSSClassesCollection);
				}
				return _items;
			}
		}
		/// <summary>
		/// Gets or sets the Cascading Style Sheet (CSS) class rendered by the Web server control on the client.
		/// </summary>
		/// <returns>
		/// The CSS class rendered by the Web server control on the client. The default is "easyMenu".
		/// </returns>
		/// <remarks>
		/// The text that you specify for this property is applied as the value of the HTML class attribute. (The class attribute is defined in the HTML 4.0 specification.) For more information, see your HTML documentation.
		/// </remarks>
		[Category("Styles")]
		[Bindable(true)]
		[DefaultValue("easyMenu")]
		[Description("CSS class name for Menu.")]
		public string CSSMenu
		{
			get
			{
				object obj2 = this.ViewState["CSSMenu"];
				if (obj2 != null) return (string)obj2;
				return "easyMenu";
			}
			set
			{
				this.ViewState["CSSMenu"] = value;
			}
		}
		/// <summary>
		/// Gets or sets the Cascading Style Sheet (CSS) class rendered by the Web server control on the client.
		/// </summary>
		/// <returns>
		/// The CSS class rendered by the Web server control on the client. The default is "easyMenuItemContainer".
		/// </returns>
		/// <remarks>
		/// The text that you specify for this property is applied as the value of the HTML class attribute. (The class attribute is defined in the HTML 4.0 specification.) For more information, see your HTML documentation.
		/// </remarks>
		[Category("Styles")]
		[Bindable(true)]
		[DefaultValue("easyMenuItemContainer")]
		[Description("CSS class name for MenuItem Containers.")]
		public string CSSMenuItemContainer
		{
			get
			{
				object obj2 = this.ViewState["CSSMenuItemContainer"];
				if (obj2 != null) return (string)obj2;
				return "easyMenuItemContainer";
			}
			set
			{
				this.ViewState["CSSMenuItemContainer"] = value;
			}
		}
		/// <summary>
		/// Menu's horizontal offset.
		/// </summary>		
		[Bindable(true)]
		[DefaultValue(0)]
		[Description("Horizontal menu offset relative to the mouse pointer.")]
		[Category("Menu settings")]
		public int OffsetHorizontal
		{
			get
			{
				object obj2 = this.ViewState["OffsetHorizontal"];
				if (obj2 != null) return (int)obj2;
				return 0;
			}
			set
			{	this.ViewState["OffsetHorizontal"] = value;	}
		}
		/// <summary>
		/// Menu's vertical offset.
		/// </summary>
		[DefaultValue(0)]
		[Bindable(true)]
		[Description("Vertical menu offset relative to the mouse pointer.")]
		[Category("Menu settings")]
		public int OffsetVertical
		{
			get
			{
				object obj2 = this.ViewState["OffsetVertical"];
				if (obj2 != null) return (int)obj2;
				return 0;
			}
			set
			{ this.ViewState["OffsetVertical"] = value; }
		}
		/// <summary>
		/// Url of a secure page.
		/// </summary>
		[Browsable(false)]
		public string securedPageUrl
		{
			get 
			{
				object obj2 = this.ViewState["SecuredPageUrl"];
				if (obj2 != null) return (string)obj2; 
				return "javascript:false;";
			}
			set
			{ this.ViewState["SecuredPageUrl"] = value; }
		}
		/// <summary>
		/// EasyMenu's z-index.
		/// </summary>
		[Bindable(true)]
		[DefaultValue(0)]
		[Description("z-index css property for the menu.")]
		[Category("Menu settings")]
        public int ZIndex
        {
            get
            {
                object obj2 = this.ViewState["ZIndex"];
                // The value is parsed from its string form, so it reads back both an int and a
                // numeric string.
                if (obj2 != null) return int.Parse(obj2.ToString()); 
                return 0;
            }
            set
            {
                this.ViewState["ZIndex"] = value;				
            }
        }
		/// <summary>
		/// Gets or sets IDs of attached objects.
		/// </summary>
		[Bindable(true)]
		[DefaultValue("document")]
		[Description("Controls IDs to which the menu is to attach itself (separated by commas).")]
		[Category("Menu settings")]
		public string AttachTo
		{
			get
			{
				object obj2 = this.ViewState["AttachTo"];
				if (obj2 != null) return (string)obj2; 
				return "document";
			}
			set
			{
				this.ViewState["AttachTo"] = value;
			}
		}
		/// <summary>
		/// Specifies whether the icons should be displayed on the menu.
		/// </summary>
		[Bindable(true)]
		[DefaultValue(false)]
		[Description("Specifies whether the menu should use icons.")]
		[Category("Menu settings")]
		[NotifyParentProperty(true)]
		public bool UseIcons
		{
			get
			{
				object obj2 = this.ViewState["UseIcons"];
				return (obj2 != null ? (bool)obj2 : false);
			}
			set
			{
				this.ViewState["UseIcons"] = value;
			}
		}
		/// <summary>
		/// Specifies whether the icons should be rendered to the left or right side of the menu.
		/// </summary>
		[Bindable(true)]
		[DefaultValue(MenuIconsPosition.Left)]
		[Description("Specifies whether the icons should be displayed on the left side or right side of the menu.")]
		[Category("Menu settings")]
		public MenuIconsPosition IconsPosition
		{
			get
			{
				object obj2 = this.ViewState["IconsPosition"];
				if(obj2 != null) return (MenuIconsPosition)obj2;
				return MenuIconsPosition.Left;
			}
			set
			{
				this.ViewState["IconsPosition"] = value;
			}
		}
		/// <summary>
		/// The link to the style files.
		/// </summary>
		[Bindable(true)]
		[DefaultValue("")]
		[Description("Path to the folder containing the style.css file with menu classes.")]
		[Category("Appearance")]
		[Editor(typeof(System.Web.UI.Design.UrlEditor), typeof(System.Drawing.Design.UITypeEditor))]
		public string StyleFolder
		{
			get
			{
				object oValue = this.ViewState["StyleFolder"];
				if(oValue == null)
				{
					// The default is stored into ViewState on first read, so it is saved with the
					// rest of the state.
					this.ViewState["StyleFolder"] = "";
					return "";
				}
				return (string)oValue;	
			}
			set
			{
				// Null here throws when Trim is called.
				this.ViewState["StyleFolder"] = value.Trim();
			}
		}
		/// <summary>
		/// The link to the icons folder.
		/// </summary>
		[Bindable(true)]
		[DefaultValue("~/emstyles/icons")]
		[Description("Path to the folder containing the icons for the menu classes.")]
		[Category("Appearance")]
		[Editor(typeof(System.Web.UI.Design.UrlEditor), typeof(System.Drawing.Design.UITypeEditor))]
		public string IconsFolder
		{
			get
			{
				object oValue = this.ViewState["IconsFolder"];
				if(oValue == null)
				{

					this.ViewState["IconsFolder"] = "~/emstyles/icons";
					return "~/emstyles/icons";
				}
				return (string)oValue;	
			}
			set
			{
				this.ViewState["IconsFolder"] = value.Trim();
			}
		}
		/// <summary>
		/// Specifies the url to the script with events.
		/// </summary>
		[DefaultValue("~/emstyles/script")]
		[Bindable(true)]
		[Description("Path to EasyMenu events javascript file.")]
		[Category("Menu settings")]
		[Editor(typeof(System.Web.UI.Design.UrlEditor), typeof(System.Drawing.Design.UITypeEditor))]
		public string EventsScriptPath
		{
			get
			{
				object oValue = this.ViewState["EventsScriptPath"];
				if(oValue == null)
				{
					this.ViewState["EventsScriptPath"] = "~/emstyles/script";
					return "~/emstyles/script";
				}
				return (string)oValue;
			}
			set
			{
				this.ViewState["EventsScriptPath"] = value.Trim();
			}
		}
		/// <summary>
		/// Gets or sets the selected menu item's ID.
		/// </summary>
		[Category("Menu settings")]
		[Bindable(true)]
		[DefaultValue("")]
		[Description("The id of the selected menu item.")]
		public string SelectedItemId
		{
			get
			{
				object oValue = ViewState["SelectedItemId"];
				if(oValue == null)
				{
					ViewState["SelectedItemId"] = "";
					return "";
				}
				return (string)oValue;
			}
			set
			{
				ViewState["SelectedItemId"] = value.Trim();
			}
		}
		/// <summary>
		/// Menu's position.
		/// </summary>
		[DefaultValue(MenuAlign.Cursor)]
		[Description("EasyMenu's align position.")]
		[Editor(typeof(System.Web.UI.Design.UrlEditor), typeof(System.Drawing.Design.UITypeEditor))]
		[Bindable(true)]
		[Category("Menu settings")]
		public MenuAlign Align
		{
			get
			{
				object oValue = ViewState["Align"];
				if(oValue == null)
				{
					ViewState["Align"] = MenuAlign.Cursor;
					return MenuAlign.Cursor;
				}
				return (MenuAlign)oValue;
			}
			set
			{
				ViewState["Align"] = value;				
				// Each preset sets which corner of the menu is snapped to which corner of the
				// element. For example, Under puts the menu's top-left corner on the element's
				// bottom-left corner. Cursor and Advanced fall to the default pair.
				switch(value)
				{
					case MenuAlign.Above:
						AlignMenuCorner = Corner.BottomLeft;
						AlignElementCorner = Corner.TopLeft;
						break;
					case MenuAlign.Under:
						AlignMenuCorner = Corner.TopLeft;
						AlignElementCorner = Corner.BottomLeft;
						break;
					case MenuAlign.Left:
						AlignMenuCorner = Corner.TopRight;
						AlignElementCorner = Corner.TopLeft;
						break;
					default:
						AlignMenuCorner = Corner.TopLeft;
						AlignElementCorner = Corner.TopRight;
						break;
				}
			}
		}

		/// <summary>
		/// Position of menu items.
		/// </summary>
		[DefaultValue(MenuPosition.Vertical)]
		[Description("EasyMenu's position.")]
		[Editor(typeof(System.Web.UI.Design.UrlEditor), typeof(System.Drawing.Design.UITypeEditor))]
		[Bindable(true)]
		[Category("Menu settings")]
		public MenuPosition Position
		{
			get
			{
				object oValue = ViewState["Position"];
				if(oValue == null)
				{
					ViewState["Position"] = MenuPosition.Vertical;
					return MenuPosition.Vertical;
				}
				return (MenuPosition)oValue;				
			}
			set
			{
				ViewState["Position"] = value;
			}
		}

		/// <summary>
		/// The corner to snap.
		/// </summary>
		[DefaultValue(Corner.TopLeft)]
		[Description("EasyMenu's menu corner to align.")]
		[Editor(typeof(System.Web.UI.Design.UrlEditor), typeof(System.Drawing.Design.UITypeEditor))]
		[Bindable(true)]
		[Category("Menu settings")]
		public Corner AlignMenuCorner
		{
			get
			{
				object oValue = ViewState["AlignMenuCorner"];
				if(oValue == null)
				{
					ViewState["AlignMenuCorner"] = Corner.TopLeft;
					return Corner.TopLeft;
				}
				return (Corner)oValue;	
			}
			set
			{
				ViewState["AlignMenuCorner"] = value;
			}
		}

		/// <summary>
		/// The attached element's corner to snap to.
		/// </summary>
		[DefaultValue(Corner.TopRight)]
		[Description("EasyMenu's element corner to align.")]
		[Editor(typeof(System.Web.UI.Design.UrlEditor), typeof(System.Drawing.Design.UITypeEditor))]
		[Bindable(true)]
		[Category("Menu settings")]
		public Corner AlignElementCorner
		{
			get
			{
				object oValue = ViewState["AlignElementCorner"];
				if(oValue == null)
				{
					ViewState["AlignElementCorner"] = Corner.TopRight;
					return Corner.TopRight;
				}
				return (Corner)oValue;

			}
			set
			{
				ViewState["AlignElementCorner"] = value;
			}
		}

		/// <summary>
		/// List of comma separated events.
		/// </summary>
		[DefaultValue("")]
		[Description("List of comma separated events to call for this EasyMenu.")]
		[Editor(typeof(System.Web.UI.Design.UrlEditor), typeof(System.Drawing.Design.UITypeEditor))]
		[Bindable(true)]
		[Category("Menu settings")]
		public string EventList
		{
			get
			{
				object oValue = ViewState["EventList"];
				if(oValue == null)
				{
					return "";
				}
				return (string)oValue;
			}
			set
			{
				ViewState["EventList"] = value;
			}
		}
		/// <summary>
		/// ShowEvent of child menu componenets.
		/// </summary>
		[Bindable(true)]
		[DefaultValue(MenuShowEvent.ContextMenu)]
		[Description("Event on which EasyMenu is shown.")]
		[Editor(typeof(System.Web.UI.Design.UrlEditor), typeof(System.Drawing.Design.UITypeEditor))]
		[Category("Menu settings")]
		public MenuShowEvent ShowEvent
		{
			get
			{
				object oValue = ViewState["ShowEvent"];
				if(oValue == null)
				{
					ViewState["ShowEvent"] = MenuShowEvent.ContextMenu;
					return MenuShowEvent.ContextMenu;
				}
				return (MenuShowEvent)oValue;
			}
			set
			{
				ViewState["ShowEvent"] = value;
			}
		}
		/// <summary>
		/// Width of ezMenu.
		/// </summary>
		[Bindable(true)]
		[DefaultValue("100px")]
		[Description("The width of the EasyMenu.")]
		[NotifyParentProperty(true)]
		[Category("Menu settings")]
		public string Width
		{
			get
			{
				object oValue = ViewState["Width"];
				if(oValue == null)
				{
					ViewState["Width"] = "100px";
					return "100px";
				}
				return (string)oValue;
			}
			set
			{
				// The value is lowered and gets "px" unless it ends in px or %. For example, "150"
				// becomes "150px" and "50%" stays "50%". Null throws.
				string s = value.Trim().ToLower();
				ViewState["Width"] = s + (s.EndsWith("px") || s.EndsWith("%") ? "" : "px");
			}
		}
		/// <summary>
		/// SelectTreeNode property sets whether the treenode attached to the mai should be selected when the menu shows
		/// </summary>
		[DefaultValue(false)]
		[Description("If menu is attached to a treenode then select it.")]
		[Bindable(true)]
		[Category("Menu settings")]
		public bool SelectTreeNode
		{
			get
			{
				object oValue = ViewState["SelectTreeNode"];
				if(oValue == null)
				{
					ViewState["SelectTreeNode"] = false;
					return false;
				}
				return (bool)oValue;
			}
			set
			{
				ViewState["SelectTreeNode"] = value;
			}
		}
		/// <summary>
		/// Adds new easymenuitem.
		/// </summary>
		/// <param name="id">Unique ID of the new item.</param>
		/// <param name="innerHtml">Item's display value.</param>
		/// <param name="icon">Item's icon url.</param>
		/// <param name="url">Item's url.</param>
		/// <param name="urlTarget">Item's url target.</param>
		/// <param name="onClientClick">Item's JavaScript.</param>
		/// <returns></returns>
		public int AddMenuItem(string id, string innerHtml, string icon, string url, string urlTarget, string onClientClick)
		{
			// An empty ID is rejected because IDs key serialization, submenu attachment and
			// selection.
			if(id == null || id == string.Empty)
			{
				throw (new Exception("obout EasyMenu AddParent: ID is not set."));
			}
			MenuItem aItem = new MenuItem();
			aItem.ID = id;
			aItem.InnerHtml = innerHtml;
			aItem.Url = url;
			aItem.UrlTarget = urlTarget;
			// A null script is stored as an empty string.
			aItem.OnClientClick = (onClientClick == null) ? string.Empty : onClientClick;
			aItem.Icon = icon;
			return AddItem(aItem);
		}
		/// <summary>
		/// Adds a MenuItem in the designated location.
		/// </summary>
		/// <param name="index">The designated place that the item should be placed in the EasyMenu's ControlCollection.</param>
		/// <param name="id">Unique ID of the new item.</param>
		/// <param name="innerHtml">Item's display value.</param>
		/// <param name="icon">Item's icon url.</param>
		/// <param name="url">Item's url.</param>
		/// <param name="urlTarget">Item's url target.</param>
		/// <param name="onClientClick">The client-side script that executes when the control's MenuItem.Click event is raised.</param>
		/// <returns>The zero-based index of the element within the calling MenuItemBaseCollection.</returns>
		public int AddMenuItemAt(int index, string id, string innerHtml, string icon, string url, string urlTarget, string onClientClick)
		{
			if(id == null || id == string.Empty)
			{
				throw (new Exception("obout EasyMenu AddParent: ID is not set."));
			}
			MenuItem aItem = new MenuItem();
			aItem.ID = id;
			aItem.InnerHtml = innerHtml;
			aItem.Url = url;
			aItem.UrlTarget = urlTarget;
			aItem.OnClientClick = (onClientClick == null) ? string.Empty : onClientClick;
			aItem.Icon = icon;
			return AddItemAt(index, aItem);
		}
		/// <summary>
		/// Adds new items separator.
		/// </summary>
		/// <param name="id">ID of the item.</param>
		/// <param name="InnerHtml">Display InnerHtml.</param>
		/// <returns></returns>
		public int AddSeparator(string id, string InnerHtml)
		{
			// Separators are not checked for an ID here, unlike items.
			MenuSeparator MenuSeparator = new MenuSeparator();
			MenuSeparator.ID = id;
			MenuSeparator.InnerHtml = InnerHtml;
			return AddItem(MenuSeparator);
		}
		/// <summary>
		/// Adds a MenuSeparator in the designated location.
		/// </summary>
		/// <param name="index">The designated place that the item should be placed in the EasyMenu's ControlCollection.</param>
		/// <param name="id">ID of the item.</param>
		/// <param name="InnerHtml">Display InnerHtml.</param>
		/// <returns>The zero-based index of the element within the calling MenuItemBaseCollection.</returns>
		public int AddSeparatorAt(int index, string id, string InnerHtml)
		{
			MenuSeparator MenuSeparator = new MenuSeparator();
			MenuSeparator.ID = id;
			MenuSeparator.InnerHtml = InnerHtml;
			return AddItemAt(index, MenuSeparator);
		}
		/// <summary>
		/// Adds new ItemBase in the EasyMenu.Items collection.
		/// </summary>
		/// <param name="item"></param>
		/// <returns></returns>
		public int AddItem(ItemBase item)
		{
			return Components.Add(item);
		}
		/// <summary>
		/// Adds ItemBase in the designated location.
		/// </summary>
		/// <param name="index">The zero-based index where the ItemBase should be inserted.</param>
		/// <param name="item">The ItemBase to insert.</param>
		/// <returns>The zero-based index of the element within the calling MenuItemBaseCollection.</returns>
		public int AddItemAt(int index, ItemBase item)
		{
			return Components.AddAt(item, index);
		}
		/// <summary>
		/// Removes the object specified from the MenuItemBaseCollection in the EasyMenu.
		/// </summary>
		/// <param name="item">The ItemBase to remove.</param>
		public void RemoveItem(ItemBase item)
		{
			Components.Remove(item);
		}
		/// <summary>
		/// Removes the object specified from the MenuItemBaseCollection in the EasyMenu.
		/// </summary>
		/// <param name="ID">The ID of the ItemBase to remove.</param>
		public void RemoveItemByID(string ID)
		{
			// The loop breaks right after Remove, so the collection is never enumerated after it
			// has changed. Only the first match is removed.
			foreach (ItemBase item in Components)
			{
				if(item.ID == ID)
				{
					Components.Remove(item);
					break;
				}
			}
		}
		/// <summary>
		/// Removes the element at the specified index of the MenuItemBaseCollection in the EasyMenu.
		/// </summary>
		/// <param name="index">The zero-based index of the ItemBase to remove.</param>
		public void RemoveItemAt(int index)
		{
			Components.RemoveAt(index);
		}
		/// <summary>
		/// Returns a string containing EasyMenu's version.
		/// </summary>
		[Browsable(false)]		
		public string ComponentVersion
		{
			get
			{
				return "3." + Constants.version_year.ToString() + "." + Constants.version_month.ToString() + "." + Constants.version_number.ToString();
			}
		}
        private string _UniqueRenderdMenuID = null;
        private string UniqueRenderdMenuID
        {
            get
            {
                // A new Guid is made once per instance. The client script maps ob_em_ID to this
                // value.
                if (_UniqueRenderdMenuID == null)
                {
                    _UniqueRenderdMenuID = "UniqueRenderdMenuID_" + Guid.NewGuid().ToString();
                }
                return _UniqueRenderdMenuID;
            }
        }
		/// <summary>
		/// Registers the EasyMenu in the page's menus collection kept in the Session.
		/// </summary>
		/// <param name="e">EventArgs e.</param>
		protected override void OnPreRender(EventArgs e)
		{
			base.OnPreRender(e);
			// This flag is reset on every PreRender. Only the first menu to reach Render emits the
			// shared includes and sets the flag to true. Later menus skip that block.
			Page.Session["ob_em_collectionRendered"] = false;
			if (Page.Session["ob_em_easyMenus"] == null)
			{
				Page.Session["ob_em_easyMenus"] = new EasyMenusCollection();
			}
			// Every menu on the page adds itself to one shared list in Session during PreRender.
			// The first menu to render then writes the scripts and styles for all of them, so all
			// PreRender calls must finish before any Render.
			collectionIndex = ((EasyMenusCollection)Page.Session["ob_em_easyMenus"]).Add(this);
			// The flag was set to false just above, so this test is always true here. Every menu
			// subscribes its own Unload handler.
			if (!(bool)Page.Session["ob_em_collectionRendered"])
			{
				Page.Unload += new EventHandler(Page_Unload);
			}
		}
		/// <summary>
		/// Renders the EasyMenu and necessary JavaScript to the page.
		/// </summary>
		/// <param name="writer">HtmlTextWriter which renders EasyMenu.</param>
		protected override void Render(HtmlTextWriter writer)
		{
            // Header changes can throw, for example when headers have already been sent. Failures
            // are ignored so that rendering goes on.
            try
            {
                Page.Response.CacheControl = "no-cache";
                Page.Response.AddHeader("Pragma", "no-cache");
                Page.Response.Expires = -1;
                Page.Response.Cache.SetAllowResponseInBrowserHistory(false);
                Page.Response.Cache.SetCacheability(HttpCacheability.NoCache);
            }
            catch { }
			writer.WriteLine("<div style=\"height:100%;\">");

            #region Expired
            // Once the later evaluation limit has passed in a trial build, only a notice and the
            // version comment are rendered, and the menu is not drawn.
            if (Constants.SecondExpirationDate && Constants.isTrial)
            {
                string rand = this.RandomString(8);
                StringBuilder build = new StringBuilder();
                build.Append("<div id='" + rand + "' style='padding-top:5px; padding-bottom:5px; border: 2px solid #cccccc; height: 60 px; width:150px; font: 8pt verdana; background-color: #eeeeee; text-align:center;'>");
                build.Append("<a href='http://www.obout.example/'>obout EasyMenu</a><br />");
                build.Append("Evaluation has expired<br />");
                build.Append("<a href='http://www.obout.example/inc/purchase.aspx'>License...</a>");
                build.Append("</div>");

                writer.WriteLine(build);

                writer.WriteLine("<!--   DrameTec EasyMenu Pro " + (Constants.isTrial ? "Trial " : "") + "component version " + ComponentVersion + "   http://www.obout.example   -->");
                return;
            }
            else
            {
                writer.WriteLine("<span style=\"display:none\">&nbsp;</span>");
            }
            #endregion            
            // The shared block runs once per request. It writes the main script, the stylesheets,
            // the menu id array and the map of unique ids for every registered menu.
            if (!(bool)Page.Session["ob_em_collectionRendered"])
			{
				string mainScript = Page.ClientScript.GetWebResourceUrl(this.GetType(), "DrameTec.EasyMenu_Pro.Resources.easy_menu_script.js");
                if (new ScriptManagerHelper(this).IsAjax && Page.IsCallback)
                {
                    new ScriptManagerHelper(this).RegisterClientScriptInclude(this, "mainScript", mainScript);
                }
                else
                {
                    writer.WriteLine("<script language=\"javascript\" src=\"" + mainScript + "\"></script>");
                }

				string esaymenu_parentmenus = "";
				string easymenu_menusUnique = "";
                EasyMenusCollection easymenus = (EasyMenusCollection)Page.Session["ob_em_easyMenus"];
                Page.Session["ob_em_stylePairs"] = new ArrayList(easymenus.Count);
                ArrayList stylePairs = (ArrayList)Page.Session["ob_em_stylePairs"];
				int count = 1;
				bool differentStyles = false;
				bool eventList = false;

				// Menus without an ID are dropped from the shared list, and i is stepped back so
				// the element that moved into slot i is not skipped.
				for(int i=0; i<easymenus.Count; i++)
				{
					if(easymenus[i].ID == null || easymenus[i].ID.Length == 0)
					{
						easymenus[i].collectionIndex = -1;
						easymenus.RemoveAt(i);
						i--;
						continue;
					}
					if(easymenus[i].EventList.Length > 0)
						eventList = true;

					// Each menu gets a style title. Neighbouring menus with the same StyleFolder
					// share the previous title. A folder that differs reuses the title of any
					// earlier menu with the same folder, or else takes a new numbered title. For
					// example, folders A, B, A give ob_em_style_1, ob_em_style_2, ob_em_style_1.
					stylePairs.Add("ob_em_style_" + count);
					if(i>0)
					{
						if(easymenus[i-1].StyleFolder.Trim().ToLower() != easymenus[i].StyleFolder.Trim().ToLower())
						{
							// The first time folders differ, the previous menu's stylesheet is
							// written as well, because nothing was written for it while all the
							// folders matched.
							if(!differentStyles)
							{
								if(easymenus[i-1].StyleFolder != string.Empty)
                                    writer.WriteLine("<link rel=\"" + (this.ShowEvent == MenuShowEvent.Always ? "" : "alternate ") + "stylesheet\" type=\"text/css\" href=\"" + ArrangePath(easymenus[i-1].StyleFolder, "style.css") + "\" " + (this.ShowEvent == MenuShowEvent.Always ? "" : " title=\"ob_em_style_" + count + "\"") + " />");
								else
								{
									string path = Page.ClientScript.GetWebResourceUrl(this.GetType(), "DrameTec.EasyMenu_Pro.Resources.style.css");
                                    writer.WriteLine("<link rel=\"" + (this.ShowEvent == MenuShowEvent.Always ? "" : "alternate ") + "stylesheet\" type=\"text/css\" href=\"" + path + "\" " + (this.ShowEvent == MenuShowEvent.Always ? "" : " title=\"ob_em_style_" + count + "\"") + " />");
								}
							}
							bool found = false;
							for(int j=0; j<i; j++)
							{
								if(easymenus[j].StyleFolder.ToLower() == easymenus[i].StyleFolder.ToLower())
								{
									found = true;
									stylePairs[i] = stylePairs[j];
								}
							}
							if(!found)
							{
								count++;
								stylePairs[i] = "ob_em_style_" + count;
								if(easymenus[i].StyleFolder != string.Empty)
                                    writer.WriteLine("<link rel=\"" + (this.ShowEvent == MenuShowEvent.Always ? "" : "alternate ") + "stylesheet\" type=\"text/css\" href=\"" + ArrangePath(easymenus[i].StyleFolder, "style.css") + "\" title=\"ob_em_style_" + count + "\" />");
								else
								{
									string path = Page.ClientScript.GetWebResourceUrl(this.GetType(), "DrameTec.EasyMenu_Pro.Resources.style.css");
                                    writer.WriteLine("<link rel=\"" + (this.ShowEvent == MenuShowEvent.Always ? "" : "alternate ") + "stylesheet\" type=\"text/css\" href=\"" + path + "\" title=\"ob_em_style_" + count + "\" />");
								}
							}
							differentStyles = true;
						}
						else
						{
							stylePairs[i] = stylePairs[i-1];
						}

					}

					// collectionIndex is set again to the menu's position after removals, so
					// the stylePairs lookup in Render uses the adjusted index.
					easymenus[i].collectionIndex = i;

					esaymenu_parentmenus += esaymenu_parentmenus.Length == 0 ? "" : ",";
					esaymenu_parentmenus += "'ob_em_" + easymenus[i].ID + "'";

					easymenu_menusUnique += easymenu_menusUnique.Length == 0 ? "" : ",";
					easymenu_menusUnique += "'ob_em_" + easymenus[i].ID + "':'" + easymenus[i].UniqueRenderdMenuID +"'";
				}
				

				
				// With a single menu, or several menus sharing one folder, only one plain
				// stylesheet link is written. easymenus[0] is read only when at least one menu
				// with an ID is left.
				bool manyMenus = easymenus.Count > 1;
				if(easymenus.Count > 0 && (!manyMenus || (manyMenus && !differentStyles)))
				{
					if(easymenus[0].StyleFolder != string.Empty)
						writer.WriteLine("<link rel=\"stylesheet\" type=\"text/css\" href=\"" + ArrangePath(easymenus[0].StyleFolder, "style.css") + "\" />");
					else
					{
						string path = Page.ClientScript.GetWebResourceUrl(this.GetType(), "DrameTec.EasyMenu_Pro.Resources.style.css");
						writer.WriteLine("<link rel=\"stylesheet\" type=\"text/css\" href=\"" + path + "\" />");
					}
				}
				
				if(eventList)
				{
					// The events script file name carries script_version, for example
					// easy_menu_events_200905.js for year 2009 and month 5.
					string eventsScript = ArrangePath(EventsScriptPath, "easy_menu_events_" + script_version + ".js");
                    if (new ScriptManagerHelper(this).IsAjax && Page.IsCallback)
                    {
                        new ScriptManagerHelper(this).RegisterClientScriptInclude(this, "eventScript", eventsScript);
                    }
                    else
                    {
                        writer.WriteLine("<script language=\"javascript\" src=\"" + eventsScript + "\"></script>");
                    }
				}

				//Add array of menus to the page
                if (!new ScriptManagerHelper(this).IsAjax)
                {
                    writer.Write("<script language=\"javascript\">");
                    writer.Write("var ob_em_Menus = new Array(" + esaymenu_parentmenus + ");");
                    writer.Write("var ob_em_MenusUniqueRep = {" + easymenu_menusUnique + "};");
                    writer.Write("</script>");
                }
                else
                {
                    StringBuilder sb = new StringBuilder();
                    sb.Append("<script language=\"javascript\">");
                    sb.Append("var ob_em_Menus = new Array(" + esaymenu_parentmenus + ");");
                    sb.Append("var ob_em_MenusUniqueRep = {" + easymenu_menusUnique + "};");
                    sb.Append("</script>");
                    new ScriptManagerHelper(this).RegisterStartupScript(this, "mcScript" + this.ID, sb.ToString(), false);
                }
				Page.Session["ob_em_collectionRendered"] = true;
			}
			if(ShowEvent != MenuShowEvent.Always)
			{ 
				// When the menu is a pop-up, a hidden iframe and div are written with ids based on
				// the control ID, for the client script to use beneath the menu.
				writer.Write("<iframe id=\"" +ID+ "__iframe\" src=\"javascript:false;\" frameBorder=\"0\" class=\"menuContainerIframeUnderlay\" style=\"display:none;\"></iframe>");
				writer.Write("<div id=\"" +ID+ "__underlay\" class=\"menuContainerIframeUnderlay\" style=\"display:none;\"></div>");
			}

            // A MenuItem is marked as having a submenu when some other menu's AttachTo equals that
            // item's ID exactly. This mark controls whether its arrow cell is shown below.
            foreach (EasyMenu menu in ((EasyMenusCollection)Page.Session["ob_em_easyMenus"]))
            {
                foreach (ItemBase i in menu._items)
                {
                    if (i is MenuItem)
                    {
                        foreach (EasyMenu submenu in ((EasyMenusCollection)Page.Session["ob_em_easyMenus"]))
                        {
                            // Only the whole AttachTo string is compared, so a menu attached to
                            // several ids separated by commas does not mark any item.
                            if (submenu.AttachTo == i.ID)
                            {
                                ((MenuItem)i).HasSubmenu = true;
                                break;
                            }
                        }
                    }
                }
            } 


			// Spaces next to commas are removed and each comma becomes "','", so "a , b" is
			// written as "a','b". The client script then wraps the value in quotes to form an
			// array literal.
			writer.Write("<div attachTo=\"" + AttachTo.Replace(" ,",",").Replace(", ",",").Replace(",","','") + "\" id=\""
				+ ID +"\""+(CSSMenu != string.Empty? " class=\""+CSSMenu+"\"" : "")+" style=\"width:" + Width + ";display:none;" + (ShowEvent == MenuShowEvent.Always ? "position:relative;top:0px;left:0px;" : "position:absolute;") + "\">");

			writer.Write("<table class=\"" + CSSMenuItemContainer + "\">");
			if(Position == MenuPosition.Horizontal)
				writer.Write("<tr>");
            
            foreach (ItemBase item in Components)
			{
                // Hidden items are skipped entirely, and no row or cell is written for them.
                if (!(item.Visible))
                {
                    continue;
                }

				// An item is shown as selected when its ID equals SelectedItemId. It then uses the
				// Over classes and gets selected="true".
				bool selected = (SelectedItemId == item.ID);
				if(Position == MenuPosition.Vertical)
					writer.Write("<tr>");


						StringWriter strWriter = new StringWriter();
						HtmlTextWriter textWriter = new HtmlTextWriter(strWriter);
						item.RenderControl(textWriter);
						textWriter.Flush();
						string innerHTML = strWriter.ToString();

						// Classes are looked up by the item's runtime type. A missing entry is
						// filled with a default CSSClasses, so the render always has class names
						// to write.
						CSSClasses cls = this.CSSClassesCollection[item.GetType()];
						if(cls == null)
						{
							cls = new CSSClasses();
							this.CSSClassesCollection.Add(cls);
						}
						writer.Write("<td emType=\""
                            + item.GetType().Name + "\" class=\"" 
							+ (!selected? cls.Component : cls.ComponentOver) + "\" " + (item.AddonAttributes != string.Empty? item.AddonAttributes : "") 
							+" nohide=\"" + (!item.AutoHideMenu).ToString().ToLower() + "\" id=\"" + (item.ID) + "\""
							+ (selected? " selected=\"true\"" : "") + ">");
							
						writer.Write("<table id=\"ob_em_mc\"><tr>");
							
						StringBuilder leftRoundCornerCell =
							new StringBuilder("<td emType=\"lrc\" class=\"" + (!selected? cls.ComponentLeftRoundCornerCell : cls.ComponentLeftRoundCornerCellOver) + "\" ></td>" );
						
						StringBuilder iconCell =
							new StringBuilder("<td emType=\"i\" class=\"" + (!selected? cls.ComponentIconCell : cls.ComponentIconCellOver) + "\">" );
						if(item.Icon != string.Empty)
							iconCell.Append("<img src=\"" + ArrangePath(IconsFolder, item.Icon) + "\" border=\"0\" />" );
						else
							iconCell.Append("&nbsp;");
                        iconCell.Append("</td>");
						
						// With icons turned on, an item type that takes no icon spans three
						// columns instead of two, filling the place of the icon cell.
						StringBuilder contentCell = new StringBuilder("<td emType=\"c\" "
							+ (UseIcons && !item.AllowsIcon? "colspan=\"3\"" : "colspan=\"2\"")
							+ " class=\"" + (!selected? cls.ComponentContentCell : cls.ComponentContentCellOver) + "\" >");
						
						// A link is written only for enabled MenuItems with a Url. Disabled items
						// render their content without an anchor.
						if(item is MenuItem && ((MenuItem)item).Url != string.Empty && !((MenuItem)item).Disabled)
							contentCell.Append("<a href=\"" + this.ResolveUrl(((MenuItem)item).Url) + "\"" + ( ((MenuItem)item).UrlTarget != string.Empty? " target=\"" + ((MenuItem)item).UrlTarget + "\"" : "" ) + ">");
						
						contentCell.Append(innerHTML);

						if(item is MenuItem && ((MenuItem)item).Url != string.Empty && !((MenuItem)item).Disabled)
							contentCell.Append("</a>");
						
						contentCell.Append("</td>");

						string subMenuCellStyle = "";
						// The arrow cell is always written but hidden for separators and for items
						// without a submenu, so every row keeps the same number of cells.
						if(item is MenuItem && !((MenuItem)item).HasSubmenu || item is MenuSeparator)
							subMenuCellStyle = "style=\"display:none;\"" ;
                        
                        StringBuilder subMenuCell =
                            new StringBuilder("<td emType=\"m\" "+ subMenuCellStyle +" align=\"right\" >" );
                        subMenuCell.Append("<div class=\"" + (!selected? cls.ComponentSubMenuCell : cls.ComponentSubMenuCellOver) + "\">&nbsp;</div>");
                                                  
                        subMenuCell.Append("</td>");
						
						StringBuilder rightRoundCornerCell =
							new StringBuilder("<td emType=\"rrc\" class=\"" + (!selected? cls.ComponentRightRoundCornerCell : cls.ComponentRightRoundCornerCellOver) + "\" ></td>" );
						
						
						writer.Write(leftRoundCornerCell);
						// With icons on the right, the order of cells is reversed: arrow, content,
						// icon.
						if(IconsPosition == MenuIconsPosition.Left)
						{
							if(UseIcons)
								writer.Write(iconCell);
							writer.Write(contentCell);
							writer.Write(subMenuCell);
						}
						else
						{
							writer.Write(subMenuCell);							
							writer.Write(contentCell);
							if(UseIcons)
								writer.Write(iconCell);
						}
						writer.Write(rightRoundCornerCell);
						
						writer.Write("</tr>");
						writer.Write("</table>");
					writer.Write("</td>");

				if(Position == MenuPosition.Vertical)
					writer.Write("</tr>");
			}
			if(Position == MenuPosition.Horizontal)
				writer.Write("</tr>");

			writer.Write("</table>");
			writer.Write("</div>");

			StringBuilder menu_sb = new StringBuilder();

            if (!new ScriptManagerHelper(this).IsAjax)
            {
                writer.Write("<script language=\"javascript\">");
                writer.Write("var ob_em_" + ID + ";");
            }
            else
            {
                menu_sb.Append("<script language=\"javascript\">");
                menu_sb.Append("var ob_em_" + ID + ";");
            }

			StringWriter sw = new StringWriter();
			HtmlTextWriter hw = new HtmlTextWriter(sw);

            // Once the earlier evaluation limit has passed, script appends a row with the notice
            // into the menu's table, and the menu still works.
            if (Constants.FirstExpirationDate && Constants.isTrial)
            {
                string rand = this.RandomString(8);
                StringBuilder build = new StringBuilder();
                build.Append("<div id='" + rand + "' style='padding-top:5px; padding-bottom:5px; border: 2px solid #cccccc; height: 60 px; font: 8pt verdana; background-color: #eeeeee; text-align:center;'>");
                build.Append("<a href='http://www.obout.example/'>obout EasyMenu</a><br />");
                build.Append("Evaluation has expired<br />");
                build.Append("<a href='http://www.obout.example/inc/purchase.aspx'>License...</a>");
                build.Append("</div>");

                hw.Write("var tr=document.createElement('tr');var td=document.createElement('td');td.height='60px';td.align='center';td.id='"+ID+"_7r14l';td.name='"+ID+"';tr.appendChild(td);td.innerHTML=\"" + build.ToString() + "\";document.getElementById('"+ID+"').firstChild.firstChild.appendChild(tr);");
            }

			// The constructor call is wrapped in try/catch. A script error in one menu therefore
			// does not stop later script on the page. The argument order here must match the
			// ob_EasyMenu signature in the embedded script.
			hw.Write("try{ob_em_" + ID + " = new ob_EasyMenu('" + ID + "',new Array('"
				+ AttachTo.Replace(" ,",",").Replace(", ",",").Replace(",","','") + "')," + UseIcons.ToString().ToLower() + "," + (IconsPosition == MenuIconsPosition.Left).ToString().ToLower() + "," + OffsetHorizontal + "," + OffsetVertical + ",");

			// When no classes are configured, a MenuItem class set is added first, so the script
			// always receives a classes argument.
			if(CSSClassesCollection.Count == 0)
				CSSClassesCollection.Add(new CSSClasses(typeof(MenuItem)));
			CSSClassesCollection.Render(hw);
			
			// Assigning Align to itself re-runs its setter, which rewrites AlignMenuCorner and
			// AlignElementCorner to the pair for that preset. This makes the two corners written
			// just below always match the chosen preset. Only Advanced keeps corners that were set
			// by hand.
			if(Align != MenuAlign.Advanced)
			    Align = Align;
			
			// With Cursor alignment the two corner arguments are sent as empty strings, so any
			// stored corner values are ignored for that mode.
			if(Align!=MenuAlign.Cursor)
				hw.Write("," + "'" + Align.ToString() + "','" + this.AlignMenuCorner.ToString() + "','" + AlignElementCorner.ToString() + "'" );
			else
				hw.Write("," + "'" + Align.ToString() + "','',''");
			
			hw.Write(",'" + this.ShowEvent.ToString() + "'");
			hw.Write("," + this.ZIndex.ToString());
            hw.Write("," + ((new ScriptManagerHelper(this).IsAjax) && new ScriptManagerHelper(this).IsInAsyncCallback ? "true" : "false"));
            hw.Write("," + ((new ScriptManagerHelperAJAXPage(this).IsAJAXPage) && new ScriptManagerHelper(this).IsInAsyncCallback ? "true" : "false"));
			// The style title is looked up by collectionIndex, so it must match the slot that the
			// first-rendered menu filled in ob_em_stylePairs. EventList is reduced to letters and
			// commas before it is quoted into a JavaScript array. For example, "show, hide()"
			// becomes ['show','hide'].
			hw.Write(",'" + (collectionIndex >= 0 ? ((ArrayList)Page.Session["ob_em_stylePairs"])[collectionIndex] : "") + "'," + (Position == MenuPosition.Vertical).ToString().ToLower() + ", '" + (this.IconsFolder).Replace("'","\\'") + "', ['" + System.Text.RegularExpressions.Regex.Replace(EventList, "[^a-zA-Z,]*", "").Replace(",", "','") + "']" );
			hw.Write(",'" + this.UniqueRenderdMenuID + "'");
            hw.Write("," + (SelectTreeNode ? "true" : "false") +"");
			hw.Write(")}catch(ex){}");
			hw.Flush();
			if(!new ScriptManagerHelper(this).IsAjax)
            {
                writer.Write(sw.GetStringBuilder().ToString());
            }
            else
            {
                menu_sb.Append(sw.GetStringBuilder().ToString());
            }
            if (!new ScriptManagerHelper(this).IsAjax)
            {
                writer.Write("</script>");
            }
            else
            {                
                menu_sb.Append("</script>");
                new ScriptManagerHelper(this).RegisterStartupScript(this, "startScript" + this.ID, menu_sb.ToString(), false);
            }
            writer.WriteLine("<!--   DrameTec EasyMenu Pro " + (Constants.isTrial ? "Trial " : "") + "component version " + ComponentVersion + "   http://www.obout.example   -->");
			writer.WriteLine("</div>");
		}
		/// <summary>
		/// Removes remaining easymenus from page Session variables when page is unloaded.
		/// </summary>
		/// <param name="sender">Object sender;</param>
		/// <param name="e">EventArgs e.</param>
		private void Page_Unload(object sender, EventArgs e)
		{
            // All the shared Session keys are cleared when the page unloads, so the next request
            // builds a new list of menus.
            Page.Session["ob_em_easyMenus"] = null;
            Page.Session["ob_em_stylePairs"] = null;
            Page.Session["ob_em_collectionRendered"] = null;
		}
		/// <summary>
		/// ArrangePath concats prefix with file, turns '\' into '/' and resolves the resulting url.
		/// </summary>
		/// <param name="prefix">The first part of filepath.</param>
		/// <param name="file">The next part of filepath.</param>
		/// <returns></returns>
		private string ArrangePath(string prefix, string file)
		{
			// A backslash from Path.Combine is turned into a slash before the "~" path is
			// resolved. For example, "~/emstyles/icons" and "a.gif" give the resolved path of
			// "~/emstyles/icons/a.gif".
			string str = System.IO.Path.Combine(prefix,file);
			str = str.Replace("\\","/");
            str = ResolveUrl(str);
			return str;
		}
        private string RandomString(int size)
        {
            StringBuilder builder = new StringBuilder();
            Random random = new Random();
            char ch;
            for (int i = 0; i < size; i++)
            {
                // The value 26 * NextDouble() + 65 is converted with rounding, so the codes range
                // from 65 to 91. That gives A to Z plus '[' when it rounds up to 91, and the
                // result is then lower-cased.
                ch = Convert.ToChar(Convert.ToInt32(26 * random.NextDouble() + 65));
                builder.Append(ch);
            }
            return builder.ToString().ToLower();
        }
	}	
}
