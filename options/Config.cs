namespace MyTools
{
	using System.Configuration;

	/// <summary>
	/// The dialog's settings, kept between runs by Reload and Save.
	/// </summary>
	public sealed class Config : ApplicationSettingsBase
	{
		/// <summary>
		/// The icon set file saved or loaded last; "" means the built-in defaults.
		/// </summary>
		[UserScopedSetting]
		[DefaultSettingValue("")]
		public string IconConfig
		{
			get { return (string)this["IconConfig"]; }
			set { this["IconConfig"] = value; }
		}
	}
}
