namespace MyTools
{
	using System.IO;

	/// <summary>
	/// Where the dialog's own files are.
	/// </summary>
	public static class MyTools
	{
		/// <summary>
		/// The folder that holds the dialog's assembly and its Icons folder, ending in a separator; the
		/// code base is used, since a test runner may run a shadow copy of the assembly.
		/// </summary>
		public static readonly string mcpath = Path.GetDirectoryName(new System.Uri(typeof(MyTools).Assembly.CodeBase).LocalPath) + Path.DirectorySeparatorChar;
	}
}
