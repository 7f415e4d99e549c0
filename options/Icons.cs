namespace MyTools
{
	using System.IO;
	using System.Security;

	/// <summary>
	/// The built-in icon set.
	/// </summary>
	public static class Icons
	{
		/// <summary>
		/// The default set as the XML that Options reads: a plain icon and a flip tag, with the
		/// placeholder images of the Icons folder beside the assembly.
		/// </summary>
		public static string DefaultIcons
		{
			get
			{
				string large = SecurityElement.Escape(Path.Combine(MyTools.mcpath, "Icons", "Default32.png"));
				string small = SecurityElement.Escape(Path.Combine(MyTools.mcpath, "Icons", "Default16.png"));
				return "<Collection>"
					+ "<Icon Type=\"Icon\"><ID>0</ID><Name>Refresh</Name><Command>Refresh</Command><Toolbar>Main</Toolbar>"
					+ "<Tooltip>Refresh the list</Tooltip><LargeIconPath>" + large + "</LargeIconPath><SmallIconPath>" + small + "</SmallIconPath></Icon>"
					+ "<Icon Type=\"FlipTag\"><ID>1</ID><Name>FlipIconWatched</Name><Command></Command><Toolbar>Main</Toolbar>"
					+ "<Tooltip>Watched or not</Tooltip><LargeIconPath>" + large + "</LargeIconPath><SmallIconPath>" + small + "</SmallIconPath>"
					+ "<FlipTagValue>Watched</FlipTagValue><FlopTagValue>Unwatched</FlopTagValue></Icon>"
					+ "</Collection>";
			}
		}
	}
}
