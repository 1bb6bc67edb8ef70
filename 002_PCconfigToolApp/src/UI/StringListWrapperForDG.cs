using System.Collections.Generic;

namespace PCconfigToolApp.UI
{
    /// <summary>
    /// Holds a string as a property, so a DataGrid column can bind to it (MappingName "strValue").
    /// </summary>
    public class StringListWrapperForDG
    {
        public StringListWrapperForDG(string value)
        {
            strValue = value;
        }

        public string strValue { get; private set; }

        public static List<StringListWrapperForDG> GetStringList(List<string> strings)
        {
            return strings.ConvertAll(s => new StringListWrapperForDG(s));
        }
    }
}
