namespace PCconfigToolApp
{
    /// <summary>
    /// The user's settings, kept between runs: the interface language and the folder of the
    /// project databases (the user's own documents folder until one is chosen).
    /// </summary>
    internal sealed class user : global::System.Configuration.ApplicationSettingsBase
    {
        private static user defaultInstance = ((user)(global::System.Configuration.ApplicationSettingsBase.Synchronized(new user())));

        public static user Default
        {
            get { return defaultInstance; }
        }

        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("en-US")]
        public string Language
        {
            get { return ((string)(this["Language"])); }
            set { this["Language"] = value; }
        }

        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("")]
        public string ProjectFilePath
        {
            get
            {
                string path = (string)(this["ProjectFilePath"]);
                return path.Length > 0 ? path : global::System.Environment.GetFolderPath(global::System.Environment.SpecialFolder.Personal) + "\\";
            }
            set { this["ProjectFilePath"] = value; }
        }
    }
}
