/*
 * Loads a set of tool icons, either from the XML file whose path Config holds or from a built-in
 * default XML string. Each icon becomes one row of listView1, and its 32x32 and 16x16 bitmaps go
 * into two image lists. The user can add, edit, reorder and delete rows, then write the list back
 * to an XML file whose path is stored in Config. The list rows and the two image lists are kept
 * aligned by image index, which also becomes each icon's ID on save. Options_Load must reload
 * Config before anything else reads IconConfig.
 */
namespace MyTools
{
	using System;
	using System.Drawing;
	using System.Windows.Forms;
	using System.Xml;
	using System.Text;
	using System.IO;

	/// <summary>
	/// Form for configuration and Tools icon editing.
	/// </summary>
	public class Options : System.Windows.Forms.Form
	{
		private System.ComponentModel.IContainer components;
		public  System.Windows.Forms.ListView listView1;
		private System.Windows.Forms.ImageList imageList1;
		private System.Windows.Forms.MenuStrip menuStrip1;
		private System.Windows.Forms.ToolStripMenuItem fileToolStripMenuItem;
		private System.Windows.Forms.ToolStripMenuItem viewToolStripMenuItem;
		private System.Windows.Forms.ToolStripMenuItem iconsToolStripMenuItem;
		private System.Windows.Forms.ToolStripMenuItem detailsToolStripMenuItem;
		private System.Windows.Forms.ToolStripMenuItem loadIconSetToolStripMenuItem;
		private System.Windows.Forms.ToolStripMenuItem saveIconSetToolStripMenuItem;
		private System.Windows.Forms.ToolStripMenuItem newToolStripMenuItem;
		private System.Windows.Forms.ToolStripMenuItem iconToolStripMenuItem;
		internal System.Windows.Forms.ColumnHeader columnHeader5;
		internal System.Windows.Forms.ColumnHeader columnHeader2;
		internal System.Windows.Forms.ColumnHeader columnHeader3;
		internal System.Windows.Forms.ColumnHeader columnHeader4;
		internal System.Windows.Forms.ToolStripMenuItem addToolStripMenuItem;
		private System.Windows.Forms.ToolStripMenuItem smallIconsToolStripMenuItem;
		internal System.Windows.Forms.ColumnHeader columnHeader6;
		private System.Windows.Forms.ToolStripMenuItem moveUpToolStripMenuItem1;
		private System.Windows.Forms.ToolStripMenuItem moveDownToolStripMenuItem1;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator2;
		private System.Windows.Forms.ToolStripMenuItem deleteSelectedToolStripMenuItem;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator4;
		private System.Windows.Forms.ToolStripMenuItem editToolStripMenuItem;
		internal System.Windows.Forms.Label message;
		internal System.Windows.Forms.ColumnHeader columnHeader1;
		internal System.Windows.Forms.ColumnHeader columnHeader7;
		internal System.Windows.Forms.ColumnHeader columnHeader8;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
		private System.Windows.Forms.ToolStripMenuItem loadDefaultsToolStripMenuItem;
		private System.Windows.Forms.ToolStripMenuItem exitWithoutSavingToolStripMenuItem;
		private System.Windows.Forms.ToolStripMenuItem saveThenExitToolStripMenuItem;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator3;
		private System.Windows.Forms.FontDialog fontDialog1;

		/// <summary>
		/// Column indices of the small-icon path (4) and large-icon path (3) headers, whose
		/// captions the view handlers swap and restore.
		/// </summary>
		private int Smallhdr = 4;
		private int Largehdr = 3;
		/// <summary>
		/// Original captions of those two headers, captured in the constructor after
		/// InitializeComponent has created the columns.
		/// </summary>
		private string SmallhdrText = "";
		private string LargehdrText = "";
		private string FlipText = "Flip Tag Value";
		private string FlopText = "Flop Tag Value";

		/// <summary>
		/// Holds IconConfig, the path of the active icon XML file; an empty string means the
		/// built-in defaults are in use.
		/// </summary>
		private Config config = new Config();
		/// <summary>
		/// Image lists that back the list view; an item's ImageIndex points into both, so they must
		/// grow in step.
		/// </summary>
		private ImageList largeimages = new ImageList();
		private ImageList smallimages = new ImageList();
		private ImageConverter LargeImage = new ImageConverter();
		private ImageConverter SmallImage = new ImageConverter();

		/// <summary>
		/// Path of the currently loaded icon file, or empty when the built-in defaults are loaded.
		/// </summary>
		private string XMLConfigFile = "";
		/// <summary>
		/// Last XML document loaded, reused by the load and save routines through ref parameters.
		/// </summary>
		XmlDocument xmlDoc = new XmlDocument();

		/// <summary>
		/// Sets the image sizes before the designer code runs, then records the two header captions
		/// so later view changes can restore them.
		/// </summary>
		public Options()
		{
			largeimages.ImageSize = new Size(32,32);
			smallimages.ImageSize = new Size(16,16);
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			// Columns[4] is "Small Icon (16 x 16) Path" and Columns[3] is "Large Icon (32 x 32)
			// Path", in the column order set in InitializeComponent.
			SmallhdrText = listView1.Columns[Smallhdr].Text;
			LargehdrText = listView1.Columns[Largehdr].Text;
		}

		/// <summary>
		/// Runs on the form's Load event, and decides between the built-in icon set and the
		/// configured file by the value of IconConfig.
		/// </summary>
		internal void Options_Load(System.Object sender, System.EventArgs e)
		{
			//- Creation code...
			config.Reload();

			// An empty IconConfig selects the defaults; the message shows which source was used.
			if(config.IconConfig == "")
			{
				message.Text = "MyTools Options: Default.";
				XMLConfigFile = "";
				LoadIconsFromResources();
			}
			else
			{
				XMLConfigFile = config.IconConfig;
				message.Text = "MyTools Options: " + XMLConfigFile;
				// Even if this fails, the list may already hold the rows read before the error,
				// and the message turns red.
				if(!LoadIconsFromXMLPaths(XMLConfigFile, ref xmlDoc, false))
				{
					message.ForeColor = Color.Red;
					message.Text = "Error loading icon configuration: " + XMLConfigFile;
				}
			}

			// Selecting the first row gives Edit, Move and Delete a current item straight after
			// loading.
			if(listView1.Items.Count > 0)
			{
				listView1.Items[0].Selected = true;
			}
		}



		#region Windows Form Designer generated code
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// Builds the menus, the label and the list view. The column order here fixes what each
		/// SubItems index holds: 0 name, 1 command, 2 toolbar, 3 large path, 4 small path, 5 flip
		/// value, 6 flop value, 7 tooltip. ControlBox is off, so the form closes only through the
		/// File menu's exit items.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			this.listView1 = new System.Windows.Forms.ListView();
			this.columnHeader2 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader3 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader4 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader5 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader6 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader7 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader8 = new System.Windows.Forms.ColumnHeader();
			this.imageList1 = new System.Windows.Forms.ImageList(this.components);
			this.menuStrip1 = new System.Windows.Forms.MenuStrip();
			this.fileToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.newToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.loadIconSetToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.saveIconSetToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
			this.loadDefaultsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.toolStripSeparator3 = new System.Windows.Forms.ToolStripSeparator();
			this.exitWithoutSavingToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.saveThenExitToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.iconToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.addToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.editToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.toolStripSeparator4 = new System.Windows.Forms.ToolStripSeparator();
			this.moveUpToolStripMenuItem1 = new System.Windows.Forms.ToolStripMenuItem();
			this.moveDownToolStripMenuItem1 = new System.Windows.Forms.ToolStripMenuItem();
			this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
			this.deleteSelectedToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.viewToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.iconsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.smallIconsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.detailsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.message = new System.Windows.Forms.Label();
			this.fontDialog1 = new System.Windows.Forms.FontDialog();
			this.menuStrip1.SuspendLayout();
			this.SuspendLayout();
			// 
			// listView1
			// 
			this.listView1.AllowDrop = true;
			this.listView1.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader2,
            this.columnHeader3,
            this.columnHeader4,
            this.columnHeader5,
            this.columnHeader6,
            this.columnHeader1,
            this.columnHeader7,
            this.columnHeader8});
			this.listView1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.listView1.Font = new System.Drawing.Font("Times New Roman", 11.25F);
			this.listView1.FullRowSelect = true;
			this.listView1.GridLines = true;
			this.listView1.HideSelection = false;
			this.listView1.Location = new System.Drawing.Point(0, 27);
			this.listView1.Margin = new System.Windows.Forms.Padding(4);
			this.listView1.MultiSelect = false;
			this.listView1.Name = "listView1";
			this.listView1.Size = new System.Drawing.Size(1031, 337);
			this.listView1.TabIndex = 0;
			this.listView1.UseCompatibleStateImageBehavior = false;
			this.listView1.View = System.Windows.Forms.View.Details;
			this.listView1.MouseDoubleClick += new System.Windows.Forms.MouseEventHandler(this.listView1_MouseDoubleClick);
			this.listView1.SelectedIndexChanged += new System.EventHandler(this.listView1_SelectedIndexChanged);
			// 
			// columnHeader2
			// 
			this.columnHeader2.Text = "     Icon Name";
			this.columnHeader2.Width = 145;
			// 
			// columnHeader3
			// 
			this.columnHeader3.Text = "Command or Filter Path";
			this.columnHeader3.Width = 175;
			// 
			// columnHeader4
			// 
			this.columnHeader4.Text = "Default Toolbar";
			this.columnHeader4.Width = 108;
			// 
			// columnHeader5
			// 
			this.columnHeader5.Text = "Large Icon (32 x 32) Path";
			this.columnHeader5.Width = 135;
			// 
			// columnHeader6
			// 
			this.columnHeader6.Text = "Small Icon (16 x 16) Path";
			this.columnHeader6.Width = 151;
			// 
			// columnHeader1
			// 
			this.columnHeader1.Text = "Flip Tag Value";
			this.columnHeader1.Width = 134;
			// 
			// columnHeader7
			// 
			this.columnHeader7.Text = "Flop Tag Value";
			this.columnHeader7.Width = 115;
			// 
			// columnHeader8
			// 
			this.columnHeader8.Text = "Tool Tip";
			this.columnHeader8.Width = 83;
			// 
			// imageList1
			// 
			this.imageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit;
			this.imageList1.ImageSize = new System.Drawing.Size(16, 16);
			this.imageList1.TransparentColor = System.Drawing.Color.Transparent;
			// 
			// menuStrip1
			// 
			this.menuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.fileToolStripMenuItem,
            this.iconToolStripMenuItem,
            this.viewToolStripMenuItem});
			this.menuStrip1.Location = new System.Drawing.Point(0, 0);
			this.menuStrip1.Name = "menuStrip1";
			this.menuStrip1.Padding = new System.Windows.Forms.Padding(9, 3, 0, 3);
			this.menuStrip1.Size = new System.Drawing.Size(1031, 27);
			this.menuStrip1.TabIndex = 1;
			this.menuStrip1.Text = "menuStrip1";
			// 
			// fileToolStripMenuItem
			// 
			this.fileToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.newToolStripMenuItem,
            this.loadIconSetToolStripMenuItem,
            this.saveIconSetToolStripMenuItem,
            this.toolStripSeparator1,
            this.loadDefaultsToolStripMenuItem,
            this.toolStripSeparator3,
            this.exitWithoutSavingToolStripMenuItem,
            this.saveThenExitToolStripMenuItem});
			this.fileToolStripMenuItem.Font = new System.Drawing.Font("Times New Roman", 11.25F);
			this.fileToolStripMenuItem.Name = "fileToolStripMenuItem";
			this.fileToolStripMenuItem.Size = new System.Drawing.Size(41, 21);
			this.fileToolStripMenuItem.Text = "File";
			this.fileToolStripMenuItem.Click += new System.EventHandler(this.fileToolStripMenuItem_Click);
			// 
			// newToolStripMenuItem
			// 
			this.newToolStripMenuItem.Name = "newToolStripMenuItem";
			this.newToolStripMenuItem.Size = new System.Drawing.Size(191, 22);
			this.newToolStripMenuItem.Text = "New";
			this.newToolStripMenuItem.Click += new System.EventHandler(this.newToolStripMenuItem_Click);
			// 
			// loadIconSetToolStripMenuItem
			// 
			this.loadIconSetToolStripMenuItem.Name = "loadIconSetToolStripMenuItem";
			this.loadIconSetToolStripMenuItem.Size = new System.Drawing.Size(191, 22);
			this.loadIconSetToolStripMenuItem.Text = "Load Icon Set";
			this.loadIconSetToolStripMenuItem.Click += new System.EventHandler(this.loadIconSetToolStripMenuItem_Click);
			// 
			// saveIconSetToolStripMenuItem
			// 
			this.saveIconSetToolStripMenuItem.Name = "saveIconSetToolStripMenuItem";
			this.saveIconSetToolStripMenuItem.Size = new System.Drawing.Size(191, 22);
			this.saveIconSetToolStripMenuItem.Text = "Save Icon Set";
			this.saveIconSetToolStripMenuItem.Click += new System.EventHandler(this.saveIconSetToolStripMenuItem_Click_1);
			// 
			// toolStripSeparator1
			// 
			this.toolStripSeparator1.Name = "toolStripSeparator1";
			this.toolStripSeparator1.Size = new System.Drawing.Size(188, 6);
			// 
			// loadDefaultsToolStripMenuItem
			// 
			this.loadDefaultsToolStripMenuItem.Name = "loadDefaultsToolStripMenuItem";
			this.loadDefaultsToolStripMenuItem.Size = new System.Drawing.Size(191, 22);
			this.loadDefaultsToolStripMenuItem.Text = "Load Defaults";
			this.loadDefaultsToolStripMenuItem.Click += new System.EventHandler(this.loadDefaultsToolStripMenuItem_Click);
			// 
			// toolStripSeparator3
			// 
			this.toolStripSeparator3.Name = "toolStripSeparator3";
			this.toolStripSeparator3.Size = new System.Drawing.Size(188, 6);
			// 
			// exitWithoutSavingToolStripMenuItem
			// 
			this.exitWithoutSavingToolStripMenuItem.Name = "exitWithoutSavingToolStripMenuItem";
			this.exitWithoutSavingToolStripMenuItem.Size = new System.Drawing.Size(191, 22);
			this.exitWithoutSavingToolStripMenuItem.Text = "Exit Without Saving";
			this.exitWithoutSavingToolStripMenuItem.Click += new System.EventHandler(this.exitWithoutSavingToolStripMenuItem_Click);
			// 
			// saveThenExitToolStripMenuItem
			// 
			this.saveThenExitToolStripMenuItem.Name = "saveThenExitToolStripMenuItem";
			this.saveThenExitToolStripMenuItem.Size = new System.Drawing.Size(191, 22);
			this.saveThenExitToolStripMenuItem.Text = "Save Then Exit";
			this.saveThenExitToolStripMenuItem.Click += new System.EventHandler(this.saveThenExitToolStripMenuItem_Click);
			// 
			// iconToolStripMenuItem
			// 
			this.iconToolStripMenuItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
			this.iconToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.addToolStripMenuItem,
            this.editToolStripMenuItem,
            this.toolStripSeparator4,
            this.moveUpToolStripMenuItem1,
            this.moveDownToolStripMenuItem1,
            this.toolStripSeparator2,
            this.deleteSelectedToolStripMenuItem});
			this.iconToolStripMenuItem.Font = new System.Drawing.Font("Times New Roman", 11.25F);
			this.iconToolStripMenuItem.Name = "iconToolStripMenuItem";
			this.iconToolStripMenuItem.Size = new System.Drawing.Size(46, 21);
			this.iconToolStripMenuItem.Text = "Icon";
			this.iconToolStripMenuItem.Click += new System.EventHandler(this.iconToolStripMenuItem_Click);
			// 
			// addToolStripMenuItem
			// 
			this.addToolStripMenuItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
			this.addToolStripMenuItem.Name = "addToolStripMenuItem";
			this.addToolStripMenuItem.Size = new System.Drawing.Size(169, 22);
			this.addToolStripMenuItem.Text = "Add";
			this.addToolStripMenuItem.Click += new System.EventHandler(this.addToolStripMenuItem_Click);
			// 
			// editToolStripMenuItem
			// 
			this.editToolStripMenuItem.Name = "editToolStripMenuItem";
			this.editToolStripMenuItem.Size = new System.Drawing.Size(169, 22);
			this.editToolStripMenuItem.Text = "Edit";
			this.editToolStripMenuItem.Click += new System.EventHandler(this.editToolStripMenuItem_Click);
			// 
			// toolStripSeparator4
			// 
			this.toolStripSeparator4.Name = "toolStripSeparator4";
			this.toolStripSeparator4.Size = new System.Drawing.Size(166, 6);
			// 
			// moveUpToolStripMenuItem1
			// 
			this.moveUpToolStripMenuItem1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
			this.moveUpToolStripMenuItem1.Name = "moveUpToolStripMenuItem1";
			this.moveUpToolStripMenuItem1.Size = new System.Drawing.Size(169, 22);
			this.moveUpToolStripMenuItem1.Text = "Move Up";
			this.moveUpToolStripMenuItem1.Click += new System.EventHandler(this.moveUpToolStripMenuItem1_Click);
			// 
			// moveDownToolStripMenuItem1
			// 
			this.moveDownToolStripMenuItem1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
			this.moveDownToolStripMenuItem1.Name = "moveDownToolStripMenuItem1";
			this.moveDownToolStripMenuItem1.Size = new System.Drawing.Size(169, 22);
			this.moveDownToolStripMenuItem1.Text = "Move Down";
			this.moveDownToolStripMenuItem1.Click += new System.EventHandler(this.moveDownToolStripMenuItem1_Click);
			// 
			// toolStripSeparator2
			// 
			this.toolStripSeparator2.Name = "toolStripSeparator2";
			this.toolStripSeparator2.Size = new System.Drawing.Size(166, 6);
			// 
			// deleteSelectedToolStripMenuItem
			// 
			this.deleteSelectedToolStripMenuItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
			this.deleteSelectedToolStripMenuItem.Name = "deleteSelectedToolStripMenuItem";
			this.deleteSelectedToolStripMenuItem.Size = new System.Drawing.Size(169, 22);
			this.deleteSelectedToolStripMenuItem.Text = "Delete Selected";
			this.deleteSelectedToolStripMenuItem.Click += new System.EventHandler(this.deleteSelectedToolStripMenuItem_Click);
			// 
			// viewToolStripMenuItem
			// 
			this.viewToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.iconsToolStripMenuItem,
            this.smallIconsToolStripMenuItem,
            this.detailsToolStripMenuItem});
			this.viewToolStripMenuItem.Font = new System.Drawing.Font("Times New Roman", 11.25F);
			this.viewToolStripMenuItem.Name = "viewToolStripMenuItem";
			this.viewToolStripMenuItem.Size = new System.Drawing.Size(51, 21);
			this.viewToolStripMenuItem.Text = "View";
			this.viewToolStripMenuItem.Click += new System.EventHandler(this.viewToolStripMenuItem_Click);
			// 
			// iconsToolStripMenuItem
			// 
			this.iconsToolStripMenuItem.Name = "iconsToolStripMenuItem";
			this.iconsToolStripMenuItem.Size = new System.Drawing.Size(147, 22);
			this.iconsToolStripMenuItem.Text = "Large Icons";
			this.iconsToolStripMenuItem.Click += new System.EventHandler(this.iconsToolStripMenuItem_Click);
			// 
			// smallIconsToolStripMenuItem
			// 
			this.smallIconsToolStripMenuItem.Name = "smallIconsToolStripMenuItem";
			this.smallIconsToolStripMenuItem.Size = new System.Drawing.Size(147, 22);
			this.smallIconsToolStripMenuItem.Text = "Small Icons";
			this.smallIconsToolStripMenuItem.Click += new System.EventHandler(this.smallIconsToolStripMenuItem_Click);
			// 
			// detailsToolStripMenuItem
			// 
			this.detailsToolStripMenuItem.Name = "detailsToolStripMenuItem";
			this.detailsToolStripMenuItem.Size = new System.Drawing.Size(147, 22);
			this.detailsToolStripMenuItem.Text = "Details";
			this.detailsToolStripMenuItem.Click += new System.EventHandler(this.detailsToolStripMenuItem_Click);
			// 
			// message
			// 
			this.message.AutoSize = true;
			this.message.Location = new System.Drawing.Point(162, 4);
			this.message.Name = "message";
			this.message.Size = new System.Drawing.Size(185, 19);
			this.message.TabIndex = 2;
			this.message.Text = "                                            ";
			this.message.Click += new System.EventHandler(this.message_Click);
			// 
			// Options
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(9F, 19F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(1031, 364);
			this.ControlBox = false;
			this.Controls.Add(this.message);
			this.Controls.Add(this.listView1);
			this.Controls.Add(this.menuStrip1);
			this.Font = new System.Drawing.Font("Times New Roman", 12F);
			this.MainMenuStrip = this.menuStrip1;
			this.Margin = new System.Windows.Forms.Padding(4);
			this.Name = "Options";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "MyTools Options";
			this.Load += new System.EventHandler(this.Options_Load);
			this.menuStrip1.ResumeLayout(false);
			this.menuStrip1.PerformLayout();
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion


		#region Build_Icon_List_From_Paths
		/// <summary>
		/// Adds one row and its two bitmaps. ID must equal the position the bitmaps take in the
		/// image lists. Loading passes the node counter, and Add passes the image count before
		/// adding, so 5 existing images give the new row ID 5.
		/// </summary>
		private void BuildIconListItem(int ID,		// Icon ID in image list and list view
										Bitmap licon, Bitmap sicon,	// Icon bitmaps
										string Name,	// File name without path or extention
										string Command, // Command or function module path to execute.
										string Toolbar, string Lpath, string Spath, string tooltip)
		{
			// Eight empty strings create eight subitems, so indices 0 to 7 can be assigned below
			// without adding any.
			ListViewItem listviewitemx = new ListViewItem(new string[8]);

			listviewitemx.Name = Name;
			// Both lists receive one image each per call, which keeps their indices equal.
			smallimages.Images.Add(sicon);
			//Small                                         		// ImageList -> ListView
			largeimages.Images.Add(licon);
			//Large
			listviewitemx.ImageIndex = ID;

			// The row's Tag keeps its image index, and SaveIconsFromXMLPaths writes that as the
			// <ID>, so reordering rows does not change it.
			listviewitemx.Tag = listviewitemx.ImageIndex;

			// SubItems[0].Tag keeps the name as first built, while the Text can later be edited.
			// Flip and flop icons are recognised by this Tag starting with "FlipIcon" or
			// "FlopIcon".
			listviewitemx.SubItems[0].Tag = Name;
			listviewitemx.SubItems[0].Text = Name;
			listviewitemx.SubItems[1].Text = Command;
			listviewitemx.SubItems[2].Text = Toolbar;
			listviewitemx.SubItems[3].Text = Lpath;
			listviewitemx.SubItems[4].Text = Spath;
			listviewitemx.SubItems[7].Text = tooltip;
			// Reassigning the same image lists on every call is harmless and ensures the view uses
			// them even after a clear.
			listView1.SmallImageList = smallimages;						// Setup the image list
			listView1.LargeImageList = largeimages;					// into the list view

			listView1.Items.Add(listviewitemx);							// Populate the list view
		}

		/// <summary>
		/// The defaults are an XML string, not a file path, so true is passed to make the loader
		/// parse the text directly.
		/// </summary>
		private void LoadIconsFromResources()
		{
			listView1.Items.Clear();
			LoadIconsFromXMLPaths(Icons.DefaultIcons, ref xmlDoc, true);
		}

		/// <summary>
		/// Fills the list from XML: filename is a path when XML is false, or the XML text itself
		/// when XML is true. It returns false on any exception, including a missing child element
		/// or an image path that cannot be opened, and keeps the rows added before the failure.
		/// </summary>
		private bool LoadIconsFromXMLPaths(string filename, ref XmlDocument xmldoc, bool XML)
		{
			// All three collections are cleared so that the node counter starts matching image
			// indices at 0.
			listView1.Items.Clear();
			smallimages.Images.Clear();
			largeimages.Images.Clear();

			try
			{
				if(XML)
				{
					xmlDoc.LoadXml(filename);
				}
				else
				{
					xmldoc.Load(filename);
				}

				XmlNodeList nodeList;
				int NodeID = 0;
				string IconName, Cmd, Toolbar, Tooltip, LPath, SPath, FlipTagValueText, FlopTagValueText;	// Paths in Icon XML
				
				// Only <Icon> children of the root <Collection> element are read.
				nodeList = xmldoc.SelectNodes("Collection/Icon");

				foreach(XmlNode node in nodeList)
				{
					// The first attribute is taken as the icon type. Only "Icon" and "FlipTag"
					// entries produce rows, but the counter below advances for every node.
					if(node.Attributes[0].Value == "Icon" | node.Attributes[0].Value == "FlipTag")
					{
						string ID = node.SelectSingleNode("ID").InnerText;
						IconName = node.SelectSingleNode("Name").InnerText;
						Cmd = node.SelectSingleNode("Command").InnerText;
						Toolbar = node.SelectSingleNode("Toolbar").InnerText;
						Tooltip = node.SelectSingleNode("Tooltip").InnerText;
						LPath = node.SelectSingleNode("LargeIconPath").InnerText;
						// This bitmap only tests whether the path loads. On failure a bare name
						// without ".png", such as "save", becomes save.png in mcpath's Icons folder if
						// that file exists. Otherwise the path is left as is, and the Bitmap at
						// the BuildIconListItem call throws.
						try
						{
							using(Bitmap licon = new Bitmap(LPath)) {}
						}
						catch
						{
							if(LPath.IndexOf(".png") < 0)
							{
								if(System.IO.File.Exists(System.IO.Path.Combine(MyTools.mcpath, "Icons", LPath + ".png")))
								{
									LPath = System.IO.Path.Combine(MyTools.mcpath, "Icons", LPath + ".png");
								}
							}
						}
						SPath = node.SelectSingleNode("SmallIconPath").InnerText;
						try
						{
							using(System.Drawing.Bitmap sicon = new Bitmap(SPath)) {}
						}
						catch
						{
							if(SPath.IndexOf(".png") < 0)
							{
								if(System.IO.File.Exists(System.IO.Path.Combine(MyTools.mcpath, "Icons", SPath + ".png")))
								{
									SPath = System.IO.Path.Combine(MyTools.mcpath, "Icons", SPath + ".png");
								}
							}
						}
						// These bitmaps are opened from the resolved paths, so an unreadable path
						// throws here and ends the whole load with false.
						BuildIconListItem(	NodeID,
							new System.Drawing.Bitmap(LPath),
							new System.Drawing.Bitmap(SPath),
							IconName,
							Cmd, Toolbar, LPath, SPath, Tooltip);
					}
					// FlipTag entries also carry the two tag values, put into columns 5 and 6 of
					// the row just built at index NodeID.
					if(node.Attributes[0].Value == "FlipTag")
					{
						FlipTagValueText = node.SelectSingleNode("FlipTagValue").InnerText;
						FlopTagValueText = node.SelectSingleNode("FlopTagValue").InnerText;
						listView1.Items[NodeID].SubItems[5].Text = FlipTagValueText;
						listView1.Items[NodeID].SubItems[6].Text = FlopTagValueText;
					}
					NodeID++;
				}
			}
			catch
			{
				// Any failure in parsing or building rows lands here, and the caller decides what
				// message to show.
				return false;
			}
			return true;
		}

		# endregion Build_Icon_List_From_Paths

		#region Save_Icon_List_From_Paths
		/// <summary>
		/// XMLSaved and the stream fs are shared by OutString and SaveIconsFromXMLPaths.
		/// </summary>
		bool XMLSaved;
		FileStream fs;
		/// <summary>
		/// Writes text as UTF-8 bytes without a byte-order mark and flushes after each piece, so
		/// the file holds everything written up to any failure.
		/// </summary>
		private void OutString(string text, FileStream fs)
		{
			UTF8Encoding utfc = new UTF8Encoding();
			byte[] utf8 = utfc.GetBytes(text);
			fs.Write(utf8, 0, utf8.Length);
			fs.Flush();
		}

		/// <summary>
		/// Writes the rows in their current order as an XML file. After the file is closed, it
		/// reloads the file into xmldoc and stores the path in Config, whether or not writing
		/// succeeded. If Load cannot parse the result, the exception goes to the caller.
		/// </summary>
		private bool SaveIconsFromXMLPaths(string filename, ref XmlDocument xmldoc)
		{
			bool retval = true;

			XMLSaved = true;
			try
			{
				// FileMode.Create overwrites an existing file of the same name.
				fs = new FileStream(filename, FileMode.Create); // Ascii, Unicode, BigEndianUnicode, Unknown, UTF7, UTF8
			}
			catch
			{
				System.Windows.Forms.MessageBox.Show("Cannot create file.");
				return false;
			}

			try
			{
				// Field text is escaped, so &, < and > read back as they were.
				OutString("<?xml version=\"1.0\"?>\r\n", fs);
				OutString("<!--MyTools Icon Configuration (c) 2009 TelbeTec-->\r\n", fs);
				OutString("<Collection>\r\n", fs);

				// Row order on screen becomes element order in the file, and a later load assigns
				// image indices in that order.
				for(int n = 0; n < listView1.Items.Count; n++)
				{
					// A row counts as a flip or flop icon when its original name starts with
					// "FlipIcon" or "FlopIcon". Such a row is typed FlipTag so that loading reads
					// its extra values.
					if(((string)listView1.Items[n].SubItems[0].Tag).IndexOf("FlipIcon") == 0 | ((string)listView1.Items[n].SubItems[0].Tag).IndexOf("FlopIcon") == 0)
					{
						OutString("  <Icon Type=\"FlipTag\">\r\n", fs);
					}
					else
					{
						OutString("  <Icon Type=\"Icon\">\r\n", fs);
					}

					// The ID is the image index from the row's Tag, not the row position, so after
					// moves it may differ from the order in the file.
					OutString("    <ID>" + listView1.Items[n].Tag.ToString() + "</ID>\r\n", fs);
					OutString("    <Name>" + System.Security.SecurityElement.Escape(listView1.Items[n].SubItems[0].Text) + "</Name>\r\n", fs);
					OutString("    <Command>" + System.Security.SecurityElement.Escape(listView1.Items[n].SubItems[1].Text) + "</Command>\r\n", fs);
					OutString("    <Toolbar>" + System.Security.SecurityElement.Escape(listView1.Items[n].SubItems[2].Text) + "</Toolbar>\r\n", fs);
					OutString("    <Tooltip>" + System.Security.SecurityElement.Escape(listView1.Items[n].SubItems[7].Text) + "</Tooltip>\r\n", fs);
					OutString("    <LargeIconPath>" + System.Security.SecurityElement.Escape(listView1.Items[n].SubItems[3].Text) + "</LargeIconPath>\r\n", fs);
					OutString("    <SmallIconPath>" + System.Security.SecurityElement.Escape(listView1.Items[n].SubItems[4].Text) + "</SmallIconPath>\r\n", fs);
					if(((string)listView1.Items[n].SubItems[0].Tag).IndexOf("FlipIcon") == 0 | ((string)listView1.Items[n].SubItems[0].Tag).IndexOf("FlopIcon") == 0)
					{
						OutString("    <FlipTagValue>" + System.Security.SecurityElement.Escape(listView1.Items[n].SubItems[5].Text) + "</FlipTagValue>\r\n", fs);
						OutString("    <FlopTagValue>" + System.Security.SecurityElement.Escape(listView1.Items[n].SubItems[6].Text) + "</FlopTagValue>\r\n", fs);
					}
					OutString("  </Icon>\r\n", fs);
				}

				OutString("</Collection>\r\n", fs);
			}
			catch(Exception e)
			{
				System.Windows.Forms.MessageBox.Show(e.Message);
				retval = false;
			}

			fs.Close();

			// Reloading makes xmlDoc reflect the file just written; the path then becomes the
			// active configuration and is saved.
			xmldoc.Load(filename);
			XMLConfigFile = filename;
			config.IconConfig = filename;
			config.Save();

			return retval;
		}


		#endregion Save_Icon_xml

		/// <summary>
		/// Each view handler first restores the header captions that the flip/flop handler may have
		/// replaced.
		/// </summary>
		private void iconsToolStripMenuItem_Click(object sender, System.EventArgs e)
		{
			listView1.Columns[Smallhdr].Text = SmallhdrText;
			listView1.Columns[Largehdr].Text = LargehdrText;
			listView1.View = View.LargeIcon;
		}

		private void smallIconsToolStripMenuItem_Click(object sender, System.EventArgs e)
		{
			listView1.Columns[Smallhdr].Text = SmallhdrText;
			listView1.Columns[Largehdr].Text = LargehdrText;
			listView1.View = View.SmallIcon;
		}

		private void detailsToolStripMenuItem_Click(object sender, System.EventArgs e)
		{
			listView1.Columns[Smallhdr].Text = SmallhdrText;
			listView1.Columns[Largehdr].Text = LargehdrText;
			listView1.View = View.Details;
		}

		/// <summary>
		/// Renames the large and small path headers to the flip and flop captions. Only the
		/// captions change; the columns still show the path subitems.
		/// </summary>
		private void flipTagsToolStripMenuItem_Click(object sender, System.EventArgs e)
		{
			listView1.Columns[Smallhdr].Text = FlopText;
			listView1.Columns[Largehdr].Text = FlipText;
			listView1.View = View.Details;
		}
					
		/// <summary>
		/// Adds a plain icon: the flip and flop controls are hidden, so new rows never get tag
		/// values.
		/// </summary>
		private void addToolStripMenuItem_Click(object sender, System.EventArgs e)
		{
			EditIcon editform = new EditIcon();

			editform.Text = "Add Icon";
			editform.floptagvalue.Visible = false;
			editform.fliptagvalue.Visible = false;
			editform.FlipValue.Visible = false;
			editform.FlopValue.Visible = false;
			DialogResult OnOK = editform.ShowDialog();

			if(OnOK == DialogResult.OK)
			{
				try
				{
					Bitmap licon = new Bitmap(editform.lpath.Text);
					Bitmap sicon = new Bitmap(editform.spath.Text);

					// Both bitmaps are opened above before any row is added, so a bad path adds
					// nothing. Unlike loading, a bare name such as "save" is not resolved to the
					// Icons folder here.
					BuildIconListItem(	largeimages.Images.Count,
										licon, sicon,
										editform.iconname.Text,
										editform.cmdpath.Text, editform.toolbar.Text,
										editform.lpath.Text, editform.spath.Text, editform.tooltip.Text);
				}
				catch
				{
					message.ForeColor = Color.Red;
					message.Text = "Error adding icon." ;
					return;
				}
				message.ForeColor = Color.Green;
				message.Text = "Icon added." ;
			} 
		}

		private void listView1_MouseDoubleClick(object sender, MouseEventArgs e)
		{
			editToolStripMenuItem_Click(sender, e);
		}

		/// <summary>
		/// Edits the selected row through the EditIcon dialog, also reached by double-clicking a
		/// row. For flip and flop icons the name box is disabled, because the name prefix decides
		/// how the row is saved.
		/// </summary>
		private void editToolStripMenuItem_Click(object sender, System.EventArgs e)
		{
			bool goodicon = true;

			if(listView1.SelectedIndices.Count > 0)
			{
				EditIcon editform = new EditIcon();

				editform.Text = "Edit Icon";
				editform.iconname.Text = listView1.Items[listView1.SelectedIndices[0]].SubItems[0].Text;
				editform.cmdpath.Text = listView1.Items[listView1.SelectedIndices[0]].SubItems[1].Text;
				editform.toolbar.Text = listView1.Items[listView1.SelectedIndices[0]].SubItems[2].Text;
				editform.lpath.Text = listView1.Items[listView1.SelectedIndices[0]].SubItems[3].Text;
				editform.spath.Text = listView1.Items[listView1.SelectedIndices[0]].SubItems[4].Text;
				editform.tooltip.Text = listView1.Items[listView1.SelectedIndices[0]].SubItems[7].Text;

				// The same flip/flop test is repeated before the dialog, during validation and
				// when applying, always on the row's original name in SubItems[0].Tag.
				if(((string)listView1.Items[listView1.SelectedIndices[0]].SubItems[0].Tag).IndexOf("FlipIcon") == 0 | ((string)listView1.Items[listView1.SelectedIndices[0]].SubItems[0].Tag).IndexOf("FlopIcon") == 0)
				{
					editform.fliptagvalue.Text = listView1.Items[listView1.SelectedIndices[0]].SubItems[5].Text;
					editform.floptagvalue.Text = listView1.Items[listView1.SelectedIndices[0]].SubItems[6].Text;

					editform.iconname.Enabled = false;
					editform.floptagvalue.Visible = true;
					editform.fliptagvalue.Visible = true;
					editform.FlipValue.Visible = true;
					editform.FlopValue.Visible = true;
				}
				else
				{
					editform.floptagvalue.Visible = false;
					editform.fliptagvalue.Visible = false;
					editform.FlipValue.Visible = false;
					editform.FlopValue.Visible = false;
				}

				DialogResult OnOK = editform.ShowDialog();

				// Name, toolbar and both image paths are required; flip icons also need both tag
				// values, and other icons need a command.
				if(editform.iconname.Text == "") { goodicon = false; }
				if(editform.toolbar.Text == "") { goodicon = false; }
				if(editform.lpath.Text == "") { goodicon = false; }
				if(editform.spath.Text == "") { goodicon = false; }
				if(((string)listView1.Items[listView1.SelectedIndices[0]].SubItems[0].Tag).IndexOf("FlipIcon") == 0 | ((string)listView1.Items[listView1.SelectedIndices[0]].SubItems[0].Tag).IndexOf("FlopIcon") == 0)
				{
					if(editform.fliptagvalue.Text == "") { goodicon = false; }
					if(editform.floptagvalue.Text == "") { goodicon = false; }
				}
				else
				{
					if(editform.cmdpath.Text == "") { goodicon = false; }
				}

				// Changes apply only when OK was pressed and every required field is filled;
				// otherwise the row is left as it was.
				if(OnOK == DialogResult.OK & goodicon)
				{
					if(((string)listView1.Items[listView1.SelectedIndices[0]].SubItems[0].Tag).IndexOf("FlipIcon") == 0 | ((string)listView1.Items[listView1.SelectedIndices[0]].SubItems[0].Tag).IndexOf("FlopIcon") == 0)
					{
						listView1.Items[listView1.SelectedIndices[0]].SubItems[5].Text = editform.fliptagvalue.Text;
						listView1.Items[listView1.SelectedIndices[0]].SubItems[6].Text = editform.floptagvalue.Text;
					}

					listView1.Items[listView1.SelectedIndices[0]].SubItems[0].Text = editform.iconname.Text;
					listView1.Items[listView1.SelectedIndices[0]].SubItems[1].Text = editform.cmdpath.Text;
					listView1.Items[listView1.SelectedIndices[0]].SubItems[2].Text = editform.toolbar.Text;
					listView1.Items[listView1.SelectedIndices[0]].SubItems[3].Text = editform.lpath.Text;
					listView1.Items[listView1.SelectedIndices[0]].SubItems[4].Text = editform.spath.Text;
					listView1.Items[listView1.SelectedIndices[0]].SubItems[7].Text = editform.tooltip.Text;

					Bitmap licon;
					Bitmap sicon;

					int n;

					// The bitmaps are replaced in place at the row's image index, so no new
					// image-list entries are created.
					n = listView1.Items[listView1.SelectedIndices[0]].ImageIndex;		// Image ID is also it's position in the stack as loaded

					try
					{
						licon = new Bitmap(editform.lpath.Text);
						listView1.LargeImageList.Images[n] = licon;
					}
					catch
					{
						// This is the same bare-name fallback as loading. The resolved path goes
						// only into the dialog's text box, after the row's text has been set, so
						// the row keeps the bare name. If no matching file exists, the old image
						// stays.
						if(editform.lpath.Text.IndexOf(".png") < 0)
						{
							if(System.IO.File.Exists(System.IO.Path.Combine(MyTools.mcpath, "Icons", editform.lpath.Text + ".png")))
							{
								editform.lpath.Text = System.IO.Path.Combine(MyTools.mcpath, "Icons", editform.lpath.Text + ".png");
								licon = new Bitmap(editform.lpath.Text);
								listView1.LargeImageList.Images[n] = licon;
							}
						}
					}

					try
					{
						sicon = new Bitmap(editform.spath.Text);
						listView1.SmallImageList.Images[n] = sicon;
					}
					catch
					{
						if(editform.spath.Text.IndexOf(".png") < 0)
						{
							if(System.IO.File.Exists(System.IO.Path.Combine(MyTools.mcpath, "Icons", editform.spath.Text + ".png")))
							{
								editform.spath.Text = System.IO.Path.Combine(MyTools.mcpath, "Icons", editform.spath.Text + ".png");
								sicon = new Bitmap(editform.spath.Text);
								listView1.SmallImageList.Images[n] = sicon;
							}
						}
					}

					message.ForeColor = Color.Green;
					message.Text = "Icon updated." ;
				}
				else
				{
					// Cancel and an incomplete entry both report "Icon unchanged." in green.
					message.ForeColor = Color.Green;
					message.Text = "Icon unchanged." ;
				}
			}
		}

		/// <summary>
		/// Refuses an empty list, then offers the current configured path as the default file name.
		/// </summary>
		private void saveIconSetToolStripMenuItem_Click_1(object sender, System.EventArgs e)
		{
			if(listView1.Items.Count == 0)
			{
				System.Windows.Forms.MessageBox.Show("Nothing to do!");
				return;
			}

			System.Windows.Forms.SaveFileDialog savefile = new System.Windows.Forms.SaveFileDialog();

			savefile.InitialDirectory = MyTools.mcpath;
			savefile.Filter = "Text Files | *.xml";
			savefile.FileName = config.IconConfig;
			savefile.Title = "Save Icon Config File";

			DialogResult OnOK = savefile.ShowDialog();

			if(OnOK == DialogResult.OK)
			{
				try
				{
					// A false return means writing failed; an exception here comes from reloading
					// or from saving Config.
					if(SaveIconsFromXMLPaths(savefile.FileName, ref xmlDoc))
					{
						message.ForeColor = Color.Green;
						message.Text = "Icon configuration saved.";
					}
					else
					{
						message.ForeColor = Color.Red;
						message.Text = "Error saving configuration file.";
					}
				}
				catch
				{
					message.ForeColor = Color.Red;
					message.Text = "Error saving icon configuration.";
				}
			}
		}

		/// <summary>
		/// Config is reloaded first so the dialog starts at the stored path. On a failed load,
		/// nothing is recorded, and the list may be empty or partly filled.
		/// </summary>
		private void loadIconSetToolStripMenuItem_Click(object sender, System.EventArgs e)
		{
			System.Windows.Forms.OpenFileDialog openfile = new System.Windows.Forms.OpenFileDialog();

			openfile.InitialDirectory = MyTools.mcpath;
			openfile.Filter = "XML Files | *.xml";
			openfile.Multiselect = false;

			config.Reload();

			openfile.FileName = config.IconConfig;
			openfile.Title = "Load Icon Config File";

			DialogResult OnOK = openfile.ShowDialog();

			if(OnOK == DialogResult.OK)
			{
				if(LoadIconsFromXMLPaths(openfile.FileName, ref xmlDoc, false))
				{
					config.IconConfig = openfile.FileName;
					XMLConfigFile = openfile.FileName;
					config.Save();
					// The loader has already loaded this file into xmlDoc, so this second load
					// re-reads the same file.
					xmlDoc.Load(XMLConfigFile);
				}
			}
		}

		/// <summary>
		/// Clears only the rows. The image lists keep their images, so the next Add still gets an
		/// index past the existing images.
		/// </summary>
		private void newToolStripMenuItem_Click(object sender, System.EventArgs e)
		{
			messageClear();

			DialogResult OnOK;

			OnOK = System.Windows.Forms.MessageBox.Show("Start new list?", "Confirmation", System.Windows.Forms.MessageBoxButtons.YesNo);
			if(OnOK == DialogResult.Yes)
			{
				listView1.Items.Clear();
			}
		}

		private void deleteSelectedToolStripMenuItem_Click(object sender, System.EventArgs e)
		{
			DialogResult OnOK;

			if(listView1.SelectedIndices.Count > 0)
			{
				OnOK = System.Windows.Forms.MessageBox.Show("Are You Sure?", "Confirmation", System.Windows.Forms.MessageBoxButtons.YesNo);
				if(OnOK == DialogResult.Yes)
				{
					// The selected item is removed by its index. Its images stay in both image lists.
					listView1.Items.RemoveAt(listView1.SelectedIndices[0]);

					// Selecting the first remaining row keeps a current item for the next Edit or
					// Delete.
					if(listView1.Items.Count > 0)
					{
						listView1.Items[0].Selected = true;
					}
				}
			}
		}

		/// <summary>
		/// Moves the selected row up by moving the row above it down. With selection at 3, the row
		/// at 2 is removed, the selected row shifts to 2, and the removed row is inserted at 3.
		/// </summary>
		private void moveUpToolStripMenuItem1_Click(object sender, System.EventArgs e)
		{
			if(listView1.Items.Count > 1)					// We have 2 or more
			{
				if(listView1.SelectedIndices.Count > 0)			// and we have at least 1 selected
				{
					if(listView1.SelectedIndices[0] != 0)		// And we are Not at the top
					{
						ListViewItem above = listView1.Items[listView1.SelectedIndices[0]-1];
						listView1.Items.Remove(above);
						listView1.Items.Insert(listView1.SelectedIndices[0]+1, above);
					}
				}
			}
		}

		/// <summary>
		/// Moves the selected row down by moving the row below it up. With selection at 3, the row
		/// at 4 is removed and inserted at 3, which pushes the selected row to 4.
		/// </summary>
		private void moveDownToolStripMenuItem1_Click(object sender, System.EventArgs e)
		{
			if(listView1.Items.Count > 1)
			{
				if(listView1.SelectedIndices.Count > 0)
				{
					if(listView1.SelectedIndices[0] < listView1.Items.Count-1)
					{
						ListViewItem below = listView1.Items[listView1.SelectedIndices[0]+1];
						listView1.Items.Remove(below);
						listView1.Items.Insert(listView1.SelectedIndices[0], below);
					}
				}
			}
		}
		/// <summary>
		/// Resets the status label; opening a menu, clicking the label and changing the selection
		/// all clear it.
		/// </summary>
		private void messageClear()
		{
			message.ForeColor = Color.Black;
			message.Text = "";
		}

		private void message_Click(object sender, EventArgs e)
		{
			messageClear();
		}

		private void viewToolStripMenuItem_Click(object sender, EventArgs e)
		{
			messageClear();
		}

		private void iconToolStripMenuItem_Click(object sender, EventArgs e)
		{
			messageClear();
		}

		private void fileToolStripMenuItem_Click(object sender, EventArgs e)
		{
			messageClear();
		}

		private void listView1_SelectedIndexChanged(object sender, EventArgs e)
		{
			messageClear();
		}

		/// <summary>
		/// Reloads the built-in set and clears IconConfig in memory only; this handler does not
		/// call config.Save.
		/// </summary>
		private void loadDefaultsToolStripMenuItem_Click(object sender, EventArgs e)
		{
			XMLConfigFile = "";
			LoadIconsFromResources();
			config.IconConfig = "";
		}

		private void exitWithoutSavingToolStripMenuItem_Click(object sender, EventArgs e)
		{
			this.Close();
		}

		/// <summary>
		/// The save handler runs first. Cancelling its dialog, or an empty list, still leads to the
		/// notice and to closing the form.
		/// </summary>
		private void saveThenExitToolStripMenuItem_Click(object sender, EventArgs e)
		{
			saveIconSetToolStripMenuItem_Click_1(sender, e);
			System.Windows.Forms.MessageBox.Show("To rebuild icons, disable then re-enable the plugin (checkbox).", "Icons Saved,");
			this.Close();
		}

	} // End of class options
	
}	// End of namespace MyTools
