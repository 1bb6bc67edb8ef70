namespace PCconfigToolApp
{
    /// <summary>
    /// The user's settings, kept between runs: the interface language and the folder of the
    /// project databases (the user's own documents folder until one is chosen).
    /// </summary>
    public sealed class user : global::System.Configuration.ApplicationSettingsBase
    {
        private static user defaultInstance = ((user)(global::System.Configuration.ApplicationSettingsBase.Synchronized(new user())));

        public static user Default
        {
            get { return defaultInstance; }
        }

        /// <summary>
        /// Saves every setting with its value; Mono would write a setting still at its default
        /// as empty.
        /// </summary>
        public override void Save()
        {
            foreach (global::System.Configuration.SettingsPropertyValue value in PropertyValues)
            {
                value.PropertyValue = value.PropertyValue;
            }
            base.Save();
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
