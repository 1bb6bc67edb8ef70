using System;
using System.Globalization;
using System.IO;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using PCconfigToolApp.UI.Base;

namespace PCconfigToolApp.UI.Configuring
{
    /// <summary>
    /// Chooses the user interface language, kept in the user setting Language that MainForm reads
    /// at start.
    /// </summary>
    public partial class LanguageDefaultsForm : PCconfigToolBaseForm
    {
        public LanguageDefaultsForm()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Offers en-US (the built-in strings) and each culture with a satellite resource
        /// assembly beside the program.
        /// </summary>
        private void LanguageDefaultsForm_Load(object sender, EventArgs e)
        {
            comboBoxLanguage.Items.Add(new CultureInfo("en-US"));
            string satellite = Assembly.GetExecutingAssembly().GetName().Name + ".resources.dll";
            foreach (string dir in Directory.GetDirectories(Application.StartupPath))
            {
                if (File.Exists(Path.Combine(dir, satellite)))
                {
                    comboBoxLanguage.Items.Add(new CultureInfo(Path.GetFileName(dir)));
                }
            }

            foreach (CultureInfo culture in comboBoxLanguage.Items)
            {
                if (culture.Name == user.Default.Language)
                {
                    comboBoxLanguage.SelectedItem = culture;
                }
            }
        }

        private void BtnOK_Click(object sender, EventArgs e)
        {
            if (comboBoxLanguage.SelectedItem != null)
            {
                CultureInfo culture = (CultureInfo)comboBoxLanguage.SelectedItem;
                user.Default.Language = culture.Name;
                user.Default.Save();
                // As at start in MainForm: forms opened from now on use the new language.
                Thread.CurrentThread.CurrentUICulture = culture;
            }
            Close();
        }

        private void BtnCancel_Click(object sender, EventArgs e)
        {
            Close();
        }
    }
}
