/*
 * Defines a toolbar command component that holds the state shared by the tools bound to it (text,
 * image, enabled and checked flags, shortcut keys) and raises Executed when it runs. Property
 * setters that change what tools show call RefreshBands, which marks each matching tool in the
 * owning manager's bands dirty and refreshes those bands. The image stays in a local field until a
 * UiToolbarManager is assigned; it then moves into the manager's ImageManager and is reached by
 * slot index. Checking a command unchecks the other commands in the same Group. State round-trips
 * through a tagged binary record (Save/Load) and an XML form (SaveXml/LoadXml).
 */
using System;
using System.Windows.Forms;
using System.Reflection;
using System.Drawing;
using System.Drawing.Imaging;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Xml;
using System.IO;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;

namespace DataDynamics.SharpUI.Toolbars
{
	/// <summary>
	/// The attributes hide the class from the design surface and the toolbox; commands are reached
	/// through a manager's Commands collection and bound to tools through Tool.Command.
	/// </summary>
	[DesignTimeVisible(false)]
	[ToolboxItem(false)]
    public class Command : System.ComponentModel.Component
    {


        #region Events

        /// <summary>
        /// Occurs when a Command is Executed.
        /// </summary>
        [Description("Occurs when a Command is Executed.")]
        public event ToolbarManagerEventHandler Executed;

        /// <summary>
        /// Occurs when a Command's state is queried.
        /// </summary>
        [Description("Occurs when a Command's state is queried.")]
        public event System.EventHandler QueryState;

        /// <summary>
        /// Raises QueryState with empty arguments, or does nothing when no handler is attached; the
        /// caller decides when state is queried.
        /// </summary>
        internal void RaiseQueryState()
        {
            if (QueryState != null)
            {
                QueryState(this, System.EventArgs.Empty);
            }
        }



        /// <summary>
        /// Runs the Executed handlers and then applies AutoCheck. Returns false only when a handler
        /// sets Cancel, and in that case Checked is left unchanged. With AutoCheck on and no
        /// cancel, Checked flips, for example from false to true, and the Checked setter then also
        /// unchecks group peers.
        /// </summary>
        internal bool RaiseExecuted()
        {
            // Handlers run only while the command is enabled; Execute returns early for a disabled
            // command before reaching here.
            if (Executed != null && _enabled)
            {
                ToolbarManagerEventArgs e = new ToolbarManagerEventArgs();

                Executed(this, e);
                // The toggle waits until every handler has run, so any one of them can veto it
                // through Cancel.
                if (!e.Cancel)
                {
                    if (this._canToggle == true)
                    {
                        this.Checked = !this._isChecked;
                    }
                }

                return (e.Cancel == false);
            }
            else
            {
                // With no handler attached, AutoCheck still toggles and the call reports success.
                if (this._canToggle == true)
                {
                    this.Checked = !this._isChecked;
                }
                return true;
            }
        }

        #endregion


        #region Private Data

        /// <summary>
        /// The owning manager, null until UiToolbarManager is set. Band refresh, image slots and
        /// group lookups are skipped or kept local while it is null, but EditIcon needs it set.
        /// </summary>
        protected UiToolbarManager toolbarManager;

        /// <summary>
        /// Slot in toolbarManager.ImageManager that holds this command's image, or -1 when the
        /// image is held in _iconImage or there is none.
        /// </summary>
        private int _imageIndex = -1;
        private bool _enabled = true;
        private bool _isChecked = false;
        private bool _canToggle = false;
        private int _helpContextId = -1;
        /// <summary>
        /// The Priority setter keeps this within 1 to 5; the binary and XML loaders assign the
        /// field directly.
        /// </summary>
        private int _priority = 1;
        /// <summary>
        /// Auto-repeat interval in milliseconds; -1 by default.
        /// </summary>
        private int _autoTimeRepeat = -1;

        private string _tooltip = string.Empty;												// Flyby String
        private string _toolName = string.Empty;												// Client Defined Command Name
        private string _buttonText = string.Empty;												// Client Defined Shared Text
        private string _categoryName = string.Empty;
        private string _description = string.Empty;
        private string _group = string.Empty;

        /// <summary>
        /// Every constructor creates this collection with this command as owner, so it stays
        /// non-null until Dispose.
        /// </summary>
        private ShortcutKeyCollection _shortcutKeys;
       
        /// <summary>
        /// Holds the image while no manager is attached; it is moved into the manager's
        /// ImageManager and cleared once one is assigned.
        /// </summary>
        private Image _iconImage;

        /// <summary>
        /// Obtained when Site is set; it supplies the rename and add notifications that keep Name
        /// in step with the designer name.
        /// </summary>
        private System.ComponentModel.Design.IComponentChangeService _changeService = null;

        #endregion


        #region Constructors

        /// <summary>
        /// Command
        /// </summary>
        public Command()
        {
            // The collection receives this command as its owner.
            _shortcutKeys = new ShortcutKeyCollection(this);
		}

        /// <summary>
        /// Command
        /// </summary>
        public Command(string name)
        {
            _shortcutKeys = new ShortcutKeyCollection(this);
            _toolName = name;
        }

        /// <summary>
        /// Command
        /// </summary>
        public Command(string name, string category)
        {
            _shortcutKeys = new ShortcutKeyCollection(this);
            _categoryName = category;
            _toolName = name;
        }

        /// <summary>
        /// Command
        /// </summary>
        public Command(string name, string category, string text)
        {
            _shortcutKeys = new ShortcutKeyCollection(this);
            _categoryName = category;
            _toolName = name;
            _buttonText = text;
        }

        /// <summary>
        /// Command
        /// </summary>
        public Command(string name, string category, string text, Image image)
        {
            _shortcutKeys = new ShortcutKeyCollection(this);
            _categoryName = category;
            _toolName = name;
            _buttonText = text;
            // The image is kept locally until a manager is assigned, and then UiToolbarManager
            // moves it into the image manager.
            _iconImage = image;
        }

      

        #endregion


        #region  Public Members

        /// <summary>
        /// Gets or sets the Help Context Id that is associated with this Command.
        /// </summary>
        [DefaultValue(-1)]
        [Description("Gets or sets the Help Context Id that is associated with this Command.")]
        [Localizable(true)]
        public int HelpContextId
        {
            get
            {
                return _helpContextId;
            }
            set
            {
                _helpContextId = value;
            }
        }
      

        /// <summary>
        /// Gets of sets the order of moving Tool objects to the MoreTools dropdown menu when all the Tool objects do not fit in the band.  The higher a Command's priority, the sooner it will disappear.
        /// </summary>
        [DefaultValue(1)]
        [Localizable(true)]
        [Description("Gets of sets the order of moving Tool objects to the MoreTools dropdown menu when all the Tool objects do not fit in the band.  The higher a Command's priority, the sooner it will disappear.")]
        public int Priority
        {
            get
            {
                return _priority;
            }
            set
            {
                // Only 1 through 5 are accepted; 0 or 6 throws ArgumentOutOfRangeException and
                // keeps the old value.
                if (value < 1)
                {
                    throw new ArgumentOutOfRangeException("value must be in the range of 1 to 5");
                }
                else if (value > 5)
                {
                    throw new ArgumentOutOfRangeException("value must be in the range of 1 to 5");
                }
                _priority = value;
            }
        }

        /// <summary>
        /// Returns all short cut keys
        /// </summary>
        [
        EditorAttribute("DataDynamics.SharpUI.Toolbars.Design.ShortcutValueEditor, SharpUI.Toolbars.Design", typeof(System.Drawing.Design.UITypeEditor)),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
        TypeConverter("DataDynamics.SharpUI.Toolbars.Design.ShortcutKeysConverter, SharpUI.Toolbars.Design"),
        Description("Gets a collection of ShortcutKey objects that are associated with this Command.")
        ]
        public ShortcutKeyCollection Shortcuts
        {
            get
            {
                // Returned by reference, so callers add and remove keys on it directly; this is
                // why it is serialized as Content.
                return _shortcutKeys;
            }
        }

     
        /// <summary>
        /// Refreshes the Tool objects associated
        /// with this Command.
        /// </summary>
        internal void RefreshBands(bool updateText)
        {
            // Scans every tool on every band of the owning manager and marks the tools bound to
            // this command dirty. With updateText it also makes them re-read their text from the
            // command. Each band with a match is refreshed once, not once per tool, and the dock
            // manager resets bands at the end. Does nothing without a manager.
            if (toolbarManager != null)
            {
                int nBands = toolbarManager.Bands.Count;
                Band b;
                bool tessstRefresh = false;
                Tool t = null;

                for (int i = 0; i < nBands; i++)
                {
                    // Reset for each band, so a band is refreshed only when one of its own tools
                    // matched.
                    tessstRefresh = false;
                    b = toolbarManager.Bands[i];

                    {
                        int nTools = b.Tools.Count;

                        for (int j = 0; j < nTools; j++)
                        {
                            t = b.Tools[j];
                            if (t.Command == this)
                            {
                                t.IsDirty = true;
                                if (updateText)
                                {
                                    // Only the Text setter passes true; image, enabled and checked
                                    // changes leave the tools' text alone.
                                    t.ResetCommandText();
                                }
                                tessstRefresh = true;
                            }
                        }
                    }

                    if (tessstRefresh)
                    {
                        if (t == null)
                        {
                            b.Refresh();
                        }
                        else
                        {
                            t.ParentBand.Refresh();
                        }
                    }
                }

                if (toolbarManager.BandDockManager != null)
                {
                    // Runs after all bands are marked, so the docking layout is reset once per
                    // call.
                    toolbarManager.BandDockManager.ResetBands();
                }
            }
        }

        internal string ShortcutText
        {
            get
            {
                // Joins the display text of the non-null shortcut keys with "; ". For example,
                // keys showing "Ctrl+S" and "F12" give "Ctrl+S; F12". With no keys the result is
                // empty.
                string shortcutText = string.Empty;
                if (_shortcutKeys != null)
                {
                    bool firstAdd = true;
                    int nKeys = _shortcutKeys.Count;
                    ShortcutKey key;

                    for (int i = 0; i < nKeys; i++)
                    {
                        key = _shortcutKeys[i];
                        if (key != null)
                        {
                            // firstAdd stops the string from starting with a separator, and
                            // skipped null entries add no separator.
                            if (firstAdd == false)
                            {
                                shortcutText += "; ";
                            }
                            shortcutText += key.DisplayText;
                            firstAdd = false;
                        }
                    }
                }

                return shortcutText;
            }
        }

        internal string ShortcutDisplayText
        {
            get
            {
                // Only the first shortcut's display text is used, or empty when there are no keys.
                string displayText = string.Empty;
                if (_shortcutKeys != null &&
                    _shortcutKeys.Count > 0)
                {
                    displayText = _shortcutKeys[0].DisplayText;
                }
                return displayText;
            }
        }

        /// <summary>
        /// Gets or sets the optional group name.  All Command objects with the same Group name will have a mutually exclusive checked
        /// relationship - One and only one command can be checked.
        /// </summary>
        [DefaultValue("")]
        [Localizable(true)]
        [Description("Gets or sets the optional group name.  All Command objects with the same Group name will have a mutually exclusive checked relationship - One and only one command can be checked.")]
        public string Group
        {
            get
            {
                return _group;
            }
            set
            {
                _group = value;
                Checked = _isChecked;
            }
        }

        /// <summary>
        /// Gets or sets the Image associated with this command.  This image is used when the Tool that is associated with this Command does not have an image to display.
        /// </summary>
        [DefaultValue(null)]
        [Localizable(true)]
        [EditorAttribute(typeof(ImageCapturer), typeof(System.Drawing.Design.UITypeEditor))]
        [Description("Gets or sets the Image associated with this command.  This image is used when the Tool that is associated with this Command does not have an image to display.")]
        public Image Image
        {
            get
            {
                // A manager slot takes precedence; _iconImage is read only while no slot exists.
                if (toolbarManager != null && _imageIndex != -1)
                {
                    return toolbarManager.ImageManager[_imageIndex];
                }
                return _iconImage;
            }
            set
            {
                // With a manager the image goes into its shared ImageManager; without one it is
                // only stored locally.
                if (toolbarManager != null)
                {
                    if (value == null)
                    {
                        // Clearing releases the slot back to the image manager and then refreshes
                        // the bound tools.
                        if (_imageIndex != -1)
                        {
                            toolbarManager.ImageManager.ReleaseImage(_imageIndex);
                            _imageIndex = -1;
                        }
                        RefreshBands(false);
                        return;
                    }
                    if (_imageIndex == -1)
                    {
                        // The first image for this command is added as a new slot; value must be a
                        // Bitmap here or the cast throws InvalidCastException.
                        _imageIndex = toolbarManager.ImageManager.AddImage((Bitmap)value);
                    }
                    else
                    {
                        // ReplaceImage returns the index to use from now on, which can differ from
                        // the old one.
                        _imageIndex = toolbarManager.ImageManager.ReplaceImage(value, _imageIndex);
                    }
                }
                else
                {
                    _iconImage = value;
                }
                // Without a manager this call does nothing, because RefreshBands returns at once.
                RefreshBands(false);
            }
        }


        /// <summary>
		/// Determines if the command can be executed.
		/// </summary>
        [Localizable(true)]
        [DefaultValue(true)]
        [Description("Gets or sets whether this Command is Enabled.")]
		public bool Enabled
		{
			get
			{
				return _enabled;
			}
			set
			{
                // Refreshes only on a real change, so repeated assignments of the same value don't
                // redraw.
                if (_enabled != value)
                {
                    _enabled = value;
                    RefreshBands(false);
                }
			}
		}

		/// <summary>
		/// Determines if the Checked state toggles automatically when the command is executed.
		/// </summary>
		[
        Localizable(true), 
        DefaultValue(false),
        Description("Gets or sets if this Command's Checked property should automatically toggle when executed.")
        ] 
		
		public bool AutoCheck
		{
			get
			{
				return _canToggle;
			}
			set
			{
                // Read by RaiseExecuted; setting it does not change Checked.
                _canToggle = value;
			}
		}

        /// <summary>
        /// Gets or sets the amount of time (in milliseconds) between the auto repeating Execute
        /// events.  If the Command is associated with a tool not on a DockableBand or the value is less than 1 
        /// there is no repeating.
        /// </summary>
        [
        Localizable(true),
        DefaultValue(-1),
        Description("Gets or sets the amount of time (in milliseconds) between the auto repeating Execute events.  If the Command is associated with a tool not on a DockableBand or the value is less than 1 there is no repeating.")
        ]
        
        public int AutoRepeatTime
        {
            get
            {
                return _autoTimeRepeat;
            }
            set
            {
                // No range check; values below 1 are stored as given.
                _autoTimeRepeat = value;
            }
        }

      
        /// <summary>
		/// Determines if command is in a toggled state.
		/// </summary>
        [Localizable(true)]
        [DefaultValue(false)]
        [Description("Gets or sets whether this Command is Checked.")]
		public bool Checked
		{
			get
			{
				return _isChecked;
			}
			set
			{

                // The early return on an unchanged value also stops the group loop below from
                // recursing through peers that are already unchecked.
                if (_isChecked == value)
				{
					return;
				}

				_isChecked = value;

                if (toolbarManager != null)
                {
                    if (_isChecked)
                    {
                        // Checking this command unchecks every other command in the manager whose
                        // Group is equal. Peers are skipped by Name, so a command with the same
                        // Name as this one is left alone. Unchecking does not touch peers.
                        if (_group != null && _group.Length > 0)
                        {
                            foreach (Command c in toolbarManager.Commands)
                            {
                                if (c.Name == Name)
                                {
                                    continue;
                                }
                                else if (c.Group != null && c.Group.Equals(_group))
                                {
                                    // Each peer's setter refreshes that peer's bands; setting
                                    // false does not walk the group again.
                                    c.Checked = false;
                                }
                            }
                        }
                    }

                    // Refreshes only with a manager; otherwise the new value is just stored.
                    RefreshBands(false);
                }
			}
		}
		/// <summary>
		/// Gets or sets the toolbar manager this command belongs to.
		/// </summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual UiToolbarManager UiToolbarManager
        {
            get
            {
                return toolbarManager;
            }
            set
            {
                toolbarManager = value;
                if ( toolbarManager != null)
                {
                    // An image held locally is moved into the new manager's ImageManager through
                    // the Image setter. The local reference is then dropped so the getter reads
                    // the slot.
                    if (_iconImage != null &&
                        _imageIndex == -1 )
                    {
                        Image = _iconImage;
                        _iconImage = null;
                    }
                }
            }
        }
		
		/// <summary>
		/// Gets or sets the general button text to display
		/// </summary>
        [Localizable(true)]
        [Description("Gets or sets the string that is associated with this Command.")]
		public string Text
		{
			get
			{
				return _buttonText;
			}
			set
			{
                if (_buttonText != value)
				{
					_buttonText = value;
                    // Passing true makes bound tools reset their text from the command.
                    RefreshBands(true);
				}
			}
		}

        /// <summary>
        /// Resets to using a default value for the button text.	
        /// </summary>
        private void ResetText()
        {
            // Follows the designer's Reset naming pattern for Text; it clears Text through the
            // setter, so bound tools refresh.
            this.Text = string.Empty;
        }



		/// <summary>
        /// Gets or sets the flyby text associated with this instance.
		/// </summary>
         [DefaultValue("")]
         [Description("Gets or sets the tooltip associated with this Command.")]
        [Localizable(true)]
        public string Tooltip
		{
			get
			{
                return this._tooltip;
			}
			set
			{
                // Unlike Text, changes to Tooltip, Category and Description do not refresh the
                // bands.
                this._tooltip = value;
			}
		}

		/// <summary>
		/// Gets or sets the category to associate with this instance.
		/// </summary>
        [DefaultValue("")]
        [Description("Gets or sets the Category this command is associated with.")]
        [Localizable(true)]
        public string Category
		{
			get
			{
				return _categoryName;
			}
			set
			{
				_categoryName = value;
			}
		}

		/// <summary>
		/// Gets or sets the description associated with this instance.
		/// </summary>
       
        [DefaultValue("")]
        [Description("Gets or sets a description of this command.")]
        [Localizable(true)]
        public string Description
		{
			get
			{
				return _description;
			}
			set
			{
				_description = value;
			}
		}

       

		/// <summary>
		/// Gets or sets the name used to identify this instance.
		/// </summary>
        [Browsable(false)]
        [Description("Gets or sets a unique name for this Command.")]
		public string Name
		{
			get
			{
				return _toolName;
			}
			set
			{            	
				// A null or empty name throws ArgumentException before any state changes.
				if (value == null || value.Length <= 0)
				{
					throw new ArgumentException("Invalid value for a name");
				}

                // While attached to a manager with bands, a new name is made unique among the
                // manager's commands. The prefix passed to EnsureUniqueName is the short name of
                // the runtime type with a lowercase first letter:
                // "DataDynamics.SharpUI.Toolbars.Command" becomes "Command" and then "command".
                if (UiToolbarManager != null &&
                    UiToolbarManager.Bands != null)
				{
                    string uniqueName = value;
                    // Reassigning the current name skips the uniqueness pass.
                    if (uniqueName != _toolName)
					{
                        string shortName = this.GetType().ToString();
                        if (shortName.IndexOf(".") != -1)
                        {
                            shortName = shortName.Substring(shortName.LastIndexOf(".") + 1);
                        }
                        shortName = shortName.Substring(0, 1).ToLower() + shortName.Substring(1);

                        // EnsureUniqueName can change uniqueName through ref; the adjusted result
                        // is stored, not value.
                        toolbarManager.Commands.EnsureUniqueName(ref uniqueName, shortName);
                        _toolName = uniqueName;

                        // In design mode the site name is updated as well, so the designer and the
                        // command agree.
                        if (toolbarManager.DesignTimeMode && Site != null)
						{
                            Site.Name = uniqueName;
                        }
					}
				}
				else
				{
					// Without a manager or bands the name is stored as given, with no uniqueness
					// check.
					_toolName = value;
				}
			}
		}


        /// <summary>
        /// Returns a copy of this instance and all its values.
        /// </summary>
        public Command Clone()
        {
            // Fields are copied directly, which bypasses the Name uniqueness check and the
            // Priority range check. The clone has no manager or site, so its image ends up in its
            // own _iconImage. Shortcut keys are rebuilt as new ShortcutKey objects.
            Command newItem = new Command();
            newItem._enabled = this._enabled;
            newItem._isChecked = this._isChecked;
            newItem._canToggle = this._canToggle;
            newItem._autoTimeRepeat = this._autoTimeRepeat;
            newItem._helpContextId = this._helpContextId;
            newItem._priority = this._priority;
            newItem._toolName = this._toolName;																// Client Defined Command Name
            newItem._tooltip = this._tooltip;												// Flyby String
            newItem._buttonText = this._buttonText;												// Client Defined Shared Text
            newItem._description = this._description;
            newItem._categoryName = this._categoryName;
            newItem._group = this._group;

            // The getter reads this command's slot or local image, and the clone, having no
            // manager, stores that reference locally.
            newItem.Image = this.Image;


            // The clone gets the same handler lists, so existing handlers run for both commands.
            // Delegates are immutable, so later subscriptions on either command do not reach the
            // other.
            newItem.Executed = Executed;
            newItem.QueryState = QueryState;


            foreach (ShortcutKey key in this._shortcutKeys)
            {
                newItem.Shortcuts.Add(new ShortcutKey(key.KeyStrokes, key.Text, key.Alt, key.Shift, key.Control));
            }

            return newItem;
        }

		

	
		#endregion


        #region Serialization

        private void OnNameChanged()
        {
            // Acts only in design mode. When the site name differs from the command name, the
            // command takes the site name, uses it as Text when Text is empty, and notifies the
            // manager's Commands collection.
            if (Site != null)
            {
                if (Site.DesignMode)
                {
                    if (_toolName == null || _toolName.Equals(Site.Name) == false)
                    {
                        _toolName = Site.Name;
                        if (_buttonText == null || _buttonText.Length <= 0)
                        {
                            // Goes through the Text setter, so bound tools refresh their text.
                            Text = _toolName;
                        }
                        if (toolbarManager != null)
                        {
                            toolbarManager.Commands.NotifyChanged();
                        }
                    }
                }
            }
        }


        internal virtual void Load(BinaryReader brIn)
        {
            // Reads tagged records until the 0xfff end tag. Each record is a 16-bit tag from the
            // cases below, followed by that field's value. Fields whose tags are missing keep
            // their current values. Shortcuts are cleared and the slot index is reset first, so
            // the stream decides both. The reader must be at the start of a record written by
            // Save.
            _imageIndex = -1;
          
            _shortcutKeys.Clear();
            while (true)
            {
                short iType = brIn.ReadInt16();
                if (iType == 0xfff)
                {
                    break;
                }
                switch (iType)
                {
                    // Tag 0x105 carries no value; only the tag itself is read.
                    case 0x105:
                        break;

                    case 0x101:
                        _enabled = brIn.ReadBoolean();
                        break;

                    case 0x102:
                        _isChecked = brIn.ReadBoolean();
                        break;

                    case 0x119:
                        _canToggle = brIn.ReadBoolean();
                        break;
                        
                    case 0x11a:
                        _autoTimeRepeat = brIn.ReadInt32();
                        break;

                    case 0x103:
                        _helpContextId = brIn.ReadInt32();
                        break;

                    case 0x104:
                        _priority = brIn.ReadInt32();
                        break;

                    case 0x10b:
                        _group = brIn.ReadString();
                        break;


                    case 0x106:
                        string name = brIn.ReadString();

                        try
                        {
                            // Goes through the setter, so the name is made unique while attached.
                            // If that throws, a generated unique name is used instead, and any
                            // inner exception is rethrown.
                            this.Name = name;
                        }
                        catch (Exception e)
                        {
                            if (toolbarManager != null &&
                                toolbarManager.Commands != null)
                            {
                                _toolName = toolbarManager.Commands.GenerateUniqueName(string.Empty);
                            }

                            if (e.InnerException != null)
                            {
                                throw e.InnerException;
                            }
                        }
                        break;

                    case 0x107:
                        _tooltip = brIn.ReadString();
                        break;

                    case 0x108:
                        _buttonText = brIn.ReadString();
                        break;

                    case 0x10a:
                        _description = brIn.ReadString();
                        break;

                    case 0x109:
                        this._categoryName = brIn.ReadString();
                        break;

                    case 0x10c:
                        {
                            // Deserialization goes through ImageBinder, so only Bitmap or Metafile
                            // payloads load; any other type throws SerializationException. The
                            // result is assigned through Image, so it enters the manager's
                            // ImageManager when one is attached.
                            BinaryFormatter bb = new BinaryFormatter();
                            bb.Binder = new ImageBinder();
                            this.Image = (Image)bb.Deserialize(brIn.BaseStream);								
                        }
                        break;

                    // The shortcut list is a run of keys. Each key is a series of sub-tags ended
                    // by 0xfff, and one more 0xfff ends the list. With two keys the stream is
                    // 0xa0d, key1 fields, 0xfff, key2 fields, 0xfff, 0xfff. The loop here stops on
                    // the last of those, and the main loop then reads the record's own end tag.
                    case 0xa0d:
                        iType = brIn.ReadInt16();
                        while (iType != 0xfff)
                        {
                            ShortcutKey shortcutKey = new ShortcutKey();
                            while (iType != 0xfff)
                            {
                                switch (iType)
                                {
                                    case 0x501:
                                        shortcutKey.Alt = brIn.ReadBoolean();
                                        break;

                                    case 0x502:
                                        shortcutKey.Control = brIn.ReadBoolean();
                                        break;

                                    case 0x503:
                                        shortcutKey.Shift = brIn.ReadBoolean();
                                        break;

                                    case 0x504:
                                        shortcutKey.KeyStrokes = brIn.ReadString();
                                        break;

                                    // Inside a shortcut block, tag 0x108 carries the key's Text.
                                    case 0x108:
                                        shortcutKey.Text = brIn.ReadString();
                                        break;
                                }
                                iType = brIn.ReadInt16();
                            }
                            _shortcutKeys.Add(shortcutKey);
                            iType = brIn.ReadInt16();
                        }
                        break;
                }
            }
        }

        internal virtual void LoadXml(XmlElement elm)
        {
            // Every attribute missing from elm resets its field to a fixed default instead of
            // keeping the current value: true for Enabled, false for Checked and AutoCheck, -1 for
            // HelpContext and AutoTimeRepeat, 5 for Priority, and empty for strings. Fields are
            // written directly, so Name skips the uniqueness check and no bands refresh.
            this._imageIndex = -1;
            if (!ImageSerializer.XmlAttributeHelper.TryGetBool(elm, "Enabled", ref this._enabled))
            {
                this._enabled = true;
            }
            if (!ImageSerializer.XmlAttributeHelper.TryGetBool(elm, "Checked", ref this._isChecked))
            {
                this._isChecked = false;
            }
            if (!ImageSerializer.XmlAttributeHelper.TryGetBool(elm, "AutoCheck", ref this._canToggle))
            {
                this._canToggle = false;
            }
            if (!ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "HelpContext", ref this._helpContextId))
            {
                this._helpContextId = -1;
            }
            if (!ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "Priority", ref this._priority))
            {
                this._priority = 5;
            }
            if (!ImageSerializer.XmlAttributeHelper.TryGetInt(elm, "AutoTimeRepeat", ref this._autoTimeRepeat))
            {
                this._autoTimeRepeat = -1;
            }
            if (!ImageSerializer.XmlAttributeHelper.TryGetString(elm, "Name", ref this._toolName))
            {
                this._toolName = "";
            }
            if (!ImageSerializer.XmlAttributeHelper.TryGetString(elm, "Tooltip", ref this._tooltip))
            {
                this._tooltip = "";
            }
            if (!ImageSerializer.XmlAttributeHelper.TryGetString(elm, "Text", ref this._buttonText))
            {
                this._buttonText = "";
            }
            if (!ImageSerializer.XmlAttributeHelper.TryGetString(elm, "Description", ref this._description))
            {
                this._description = "";
            }
            if (!ImageSerializer.XmlAttributeHelper.TryGetString(elm, "Category", ref this._categoryName))
            {
                this._categoryName = "";
            }
            if (!ImageSerializer.XmlAttributeHelper.TryGetString(elm, "Group", ref this._group))
            {
                this._group = "";
            }
            // Shortcuts are rebuilt from the Shortcuts child. Each element inside it becomes a key
            // loaded by ShortcutKey.LoadXml, and non-element nodes are skipped.
            this._shortcutKeys.Clear();
            int childNodeCount = elm.ChildNodes.Count;
            for (int i = 0; i < childNodeCount; i++)
            {
                XmlNode node = elm.ChildNodes[i];
                if (node.NodeType == XmlNodeType.Element)
                {
                    if (((XmlElement)node).Name == "Shortcuts")
                    {
                        int iNumKeys = node.ChildNodes.Count;
                        XmlNode n;
                        for (int j = 0; j < iNumKeys; j++)
                        {
                            n = node.ChildNodes[j];
                            if (n != null && n.NodeType == XmlNodeType.Element)
                            {
                                ShortcutKey key = new ShortcutKey();
                                key.LoadXml((XmlElement)n);
                                _shortcutKeys.Add(key);
                            }
                        }
                    }
                    
                    else if (((XmlElement)node).Name == "Image")
                    {
                        // The Image child's text is decoded by HexImageCodec, its Bisque pixels
                        // are made transparent, and the result is assigned through Image so it
                        // reaches the manager's store. The decoded image must be a Bitmap for the
                        // cast to succeed.
                        string strData = node.InnerText;
                        Bitmap image = (Bitmap)ImageSerializer.HexImageCodec.StringToImage(strData);
                        image.MakeTransparent(Color.Bisque);
                        this.Image = image;
                    }
                }
            }
        }

        internal virtual void Save(BinaryWriter bwOut)
        {
            // Writes the record that Load reads: a tag and a value per field. Strings are written
            // only when non-null, the image only when its size is not empty, and the shortcut
            // block only when keys exist. A closing 0xfff is always written.
            bwOut.Write((short)0x101);
            bwOut.Write(_enabled);

            bwOut.Write((short)0x102);
            bwOut.Write(_isChecked);

            bwOut.Write((short)0x119);
            bwOut.Write(_canToggle);

            bwOut.Write((short)0x11a);
            bwOut.Write(_autoTimeRepeat);

            bwOut.Write((short)0x103);
            bwOut.Write(_helpContextId);

            bwOut.Write((short)0x104);
            bwOut.Write(_priority);

            if (_group != null)
            {
                bwOut.Write((short)0x10b);
                bwOut.Write(_group);
            }


            if (_toolName != null)
            {
                bwOut.Write((short)0x106);
                bwOut.Write(_toolName);
            }

            if (_tooltip != null)
            {
                bwOut.Write((short)0x107);
                bwOut.Write(_tooltip);
            }

            if (_buttonText != null)
            {
                bwOut.Write((short)0x108);
                bwOut.Write(_buttonText);
            }

            if (_description != null)
            {
                bwOut.Write((short)0x10a);
                bwOut.Write(_description);
            }

            if (_categoryName != null)
            {
                bwOut.Write((short)0x109);
                bwOut.Write(_categoryName);
            }

            // Read through the property, so an image held in a manager slot is saved too.
            Image image = this.Image;
            if (image != null)
            {
                if (image.Size != Size.Empty)
                {
                    bwOut.Write((short)0x10c);
                    BinaryFormatter bb = new BinaryFormatter();
                    // Written straight to BaseStream after the tag; Load deserializes from the
                    // same position.
                    bb.Serialize(bwOut.BaseStream, image);
                }
            }
            int iNumShortKeys = this._shortcutKeys.Count;
            int i;
            ShortcutKey shortcutKey;
            if (iNumShortKeys > 0)
            {
                bwOut.Write((short)0xa0d);
                for (i = 0; i < iNumShortKeys; i++)
                {
                    shortcutKey = this._shortcutKeys[i];
                    bwOut.Write((short)0x501);
                    bwOut.Write(shortcutKey.Alt);
                    bwOut.Write((short)0x502);
                    bwOut.Write(shortcutKey.Control);
                    bwOut.Write((short)0x503);
                    bwOut.Write(shortcutKey.Shift);
                    bwOut.Write((short)0x504);
                    bwOut.Write(shortcutKey.KeyStrokes);
                    // A null shortcut Text is left out, and Load then leaves that key's Text at
                    // its default.
                    if (shortcutKey.Text != null)
                    {
                        bwOut.Write((short)0x108);
                        bwOut.Write(shortcutKey.Text);
                    }
                    // Ends this key; the 0xfff written after the loop ends the list.
                    bwOut.Write((short)0xfff);
                }
                bwOut.Write((short)0xfff);
            }
            bwOut.Write((short)0xfff);
        }

        internal virtual void SaveXml(XmlElement elm, XmlDocument layoutDoc)
        {
            // Strings are written only when non-empty; LoadXml restores missing ones as empty, so
            // the round trip gives the same values. Booleans and integers are always written. The
            // image and shortcuts go into child elements created from layoutDoc, which must be the
            // document that owns elm.
            if (this._toolName != null && this._toolName.Length > 0)
            {
                ImageSerializer.XmlAttributeHelper.SetStringAttribute(elm, "Name", this._toolName);
            }
            if (this._tooltip != null && this._tooltip.Length > 0)
            {
                ImageSerializer.XmlAttributeHelper.SetStringAttribute(elm, "Tooltip", this._tooltip);
            }
            if (this._buttonText != null && this._buttonText.Length > 0)
            {
                ImageSerializer.XmlAttributeHelper.SetStringAttribute(elm, "Text", this._buttonText);
            }
            if (this._description != null && this._description.Length > 0)
            {
                ImageSerializer.XmlAttributeHelper.SetStringAttribute(elm, "Description", this._description);
            }
            if (this._categoryName != null && this._categoryName.Length > 0)
            {
                ImageSerializer.XmlAttributeHelper.SetStringAttribute(elm, "Category", this._categoryName);
            }
            if (this._group != null && this._group.Length > 0)
            {
                ImageSerializer.XmlAttributeHelper.SetStringAttribute(elm, "Group", this._group);
            }
            ImageSerializer.XmlAttributeHelper.SetBoolAttribute(elm, "Enabled", this._enabled);
            ImageSerializer.XmlAttributeHelper.SetBoolAttribute(elm, "Checked", this._isChecked);
            ImageSerializer.XmlAttributeHelper.SetBoolAttribute(elm, "AutoCheck", this._canToggle);
            ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "HelpContext", this._helpContextId);
            ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "Priority", this._priority);
            ImageSerializer.XmlAttributeHelper.SetIntAttribute(elm, "AutoTimeRepeat", this._autoTimeRepeat);

            if (this.Image != null)
            {
                XmlElement imageElement = layoutDoc.CreateElement("Image");
                elm.AppendChild(imageElement);

                MemoryStream memStr = new MemoryStream();
                // A copy is processed, so the Bisque step does not alter the command's own image;
                // LoadXml makes Bisque transparent again on read.
                Bitmap image = new Bitmap(this.Image);
                ImageSerializer.BitmapEffects.MakeColorTransparent(ref image, Color.Bisque);
                image.Save(memStr, System.Drawing.Imaging.ImageFormat.Bmp);

                memStr.Seek(0, SeekOrigin.Begin);
                char[] data = ImageSerializer.HexImageCodec.StreamToHexChars(memStr, -1);
                // A fixed prefix goes before the hex image data, and HexImageCodec.StringToImage
                // in LoadXml reads it back; both sides have to agree on it.
                string imgID = "03000000";
                string strData = imgID + new string(data);
                imageElement.InnerText = strData;

                memStr.Dispose();
            }

            int iNumShortKeys = this._shortcutKeys.Count;
            if (iNumShortKeys > 0)
            {
                XmlElement shortcuts = layoutDoc.CreateElement("Shortcuts");
                elm.AppendChild(shortcuts);

                XmlElement n;
                for (int i = 0; i < iNumShortKeys; i++)
                {
                    n = layoutDoc.CreateElement("ShortcutKey");
                    // Each key writes its own data into a new ShortcutKey element, in the same
                    // order as _shortcutKeys.
                    this._shortcutKeys[i].SaveXml(n);
                    shortcuts.AppendChild(n);
                }
            }
        }

		/// <summary>
        /// Executes the command.  Returns TRUE if its executable.
		/// </summary>
        /// <returns>True if the command should be executed.</returns>
        public bool Execute()
        {
            // A disabled command neither runs handlers nor toggles Checked.
            if (!_enabled)
            {
                return false;
            }

            bool handled = false;

            if (toolbarManager != null)
            {
                // The manager gets the first chance. When it reports the click handled, Executed
                // is not raised and AutoCheck is not applied here.
                handled = toolbarManager.RaiseToolClickForCommand(this, GeneratedByTypes.None);
            }

            if (handled)
            {
                return true;
            }

            // Otherwise the result comes from RaiseExecuted, which returns false only when a
            // handler cancelled.
            if (RaiseExecuted())
            {
                return true;
            }

            return false;
        }

		/// <summary>
		/// Allows the user to edit the image for this command object.
		/// </summary>
		public void EditIcon()
		{
			// Needs an attached manager, which is used without a null check. The manager supplies
			// right-to-left layout and the last folder and dialog bounds, and it receives them
			// back when the dialog closes with OK.
			ImageEditForm dlg = new ImageEditForm();


            dlg.RightToLeft = toolbarManager.RightToLeft;
            Image existingImage = this.Image;
            if (existingImage != null)
            {
                // An image that is not a Bitmap, such as a Metafile, becomes null through the as
                // cast.
                dlg.Image = existingImage as Bitmap;
            }
            else
            {
                // With no image yet, editing starts from a blank 16 by 16 bitmap.
                dlg.Image = new Bitmap(16, 16);
            }

            if (toolbarManager.LastImagePath != null && toolbarManager.LastImagePath.Length > 0)
            {
                dlg.LastPath = toolbarManager.LastImagePath;
            }

            if (toolbarManager.LastImageEditorBounds != Rectangle.Empty)
            {
                dlg.LastBounds = toolbarManager.LastImageEditorBounds;
            }

            if (dlg.ShowDialog() == DialogResult.OK)
			{
                // Copied into a new Bitmap, so the stored image is independent of the dialog,
                // which is disposed below.
                Bitmap b = new Bitmap(dlg.Image);
                this.Image = b;
                if (dlg.LastPath != null && dlg.LastPath.Length > 0)
                {
                    toolbarManager.LastImagePath = dlg.LastPath;
                }

                // The saved location and size let the next EditIcon call reopen the editor where
                // this one closed.
                Rectangle r = Rectangle.Empty;
                r.Location = dlg.Location;
                r.Size = dlg.Bounds.Size;
                toolbarManager.LastImageEditorBounds = r;
            }
			dlg.Dispose();
		}

		/// <summary>
		/// Returns the name of this instance.
		/// </summary>
		/// <returns>The name of this instance.</returns>
		public override string ToString()
		{
            // Returns Text when it is set, otherwise Name.
            string text = this.Text;
            if (text == null || text.Length == 0)
            {
                text = Name;
            }
            return text;
		}


        /// <summary>
        /// Gets or sets the site of this component and listens for designer rename and add notifications.
        /// </summary>
        public override ISite Site
        {
            get
            {
                return base.Site;
            }
            set
            {
                base.Site = value;

                // The service is looked up after base.Site is set because GetService resolves
                // through the site. With no site or no change service, no handlers are attached.
                _changeService = GetService(typeof(IComponentChangeService)) as IComponentChangeService;
                if (_changeService != null)
                {
                    _changeService.ComponentRename += new ComponentRenameEventHandler(ComponentChangeService_ComponentRename);
                    // Add notifications use a same-named overload taking ComponentEventArgs, so a
                    // newly added command also takes its site name in design mode.
                    _changeService.ComponentAdded += new ComponentEventHandler(ComponentChangeService_ComponentRename);
                }
            }
        }



		/// <summary>
		/// Creates a Tool of the appropriate type for this command.
		/// </summary>
		protected internal virtual Tool Create()
		{
            // Uses a ButtonTool by default; subclasses can override Create(Tool) to supply another
            // tool type.
            return Create(null);
		}

        protected internal virtual Tool Create(Tool tool)
        {
            if (tool == null)
            {
                tool = new ButtonTool();
            }

            if (tool != null)
            {
                // Binds the tool, whether passed in or created above, to this command.
                tool.Command = this;
            }
            return tool;
        }
        #endregion

        /// <summary>
        /// Processes a rename notification.
        /// </summary>
        /// <param name="sender">Event source object.</param>
        /// <param name="e">Event argument object.</param>
        private void ComponentChangeService_ComponentRename(object sender, ComponentRenameEventArgs e)
        {
            // The change service reports every component, so only notifications about this command
            // are handled.
            if (e.Component == this)
            {
                OnNameChanged();
            }
        }

        /// <summary>
        /// Processes an add notification.
        /// </summary>
        /// <param name="sender">Event source object.</param>
        /// <param name="e">Event argument object.</param>
        private void ComponentChangeService_ComponentRename(object sender, ComponentEventArgs e)
        {
            // Same filter for add notifications.
            if (e.Component == this)
            {
                OnNameChanged();
            }
        }

        /// <summary>
        /// Restricts deserialized image data to image types.
        /// </summary>
        private sealed class ImageBinder : SerializationBinder
        {
            public override Type BindToType(string assemblyName, string typeName)
            {
                // Matches by full type name and ignores the assembly name; anything other than
                // Bitmap or Metafile stops deserialization with an exception.
                if (typeName == typeof(Bitmap).FullName)
                {
                    return typeof(Bitmap);
                }
                if (typeName == typeof(Metafile).FullName)
                {
                    return typeof(Metafile);
                }
                throw new SerializationException("Unexpected type in image data: " + typeName);
            }
        }

        #region Dispose

        // Called when this object is being disposed
        protected override void Dispose(bool disposing)
        {
            // The finalizer leaves the image, the shortcuts and the events, which belong to
            // objects it may not touch.
            if (!disposing)
            {
                base.Dispose(disposing);
                return;
            }
            // The local image is disposed here. An image held by the manager is released by index
            // instead, since the manager's store holds it.
            if (_iconImage != null)
            {
                _iconImage.Dispose();
                _iconImage = null;
            }
            if (_imageIndex != -1)
            {
                if (toolbarManager != null &&
                    toolbarManager.ImageManager != null )
                {
                    // Without a manager or image manager, the index is cleared but nothing is
                    // released.
                    toolbarManager.ImageManager.ReleaseImage(_imageIndex );
                }
                _imageIndex = -1;
            }
            if (_shortcutKeys != null)
            {
                // After this, Shortcuts returns null.
                _shortcutKeys.Dispose();
                _shortcutKeys = null;
            }

            if (this.toolbarManager != null)
            {
                toolbarManager = null;
            }
            if (base.Events != null)
            {
                // Disposes the component's event handler list before the base disposal runs.
                base.Events.Dispose();
            }

            base.Dispose(disposing);
        }
        #endregion
    }
}
