/*
 * Holds display text with either a 16-bit key or an object key; ToString returns Text, so list
 * controls show the text.
 */
using System;

namespace PCconfigToolApp.UI
{
    public class HandheldUpDownItem
    {
        public HandheldUpDownItem()
        {
        }

        public HandheldUpDownItem(Int16 key, String text)
        {
            ShortKey = key;
            Text = text;
        }

        /// <summary>
        /// Sets only ObjectKey, leaving ShortKey at 0.
        /// </summary>
        public HandheldUpDownItem(Object key, String text)
        {
            ObjectKey = key;
            Text = text;
        }

        public Int16 ShortKey { get; set; }

        public Object ObjectKey { get; set; }

        public String Text { get; set; }

        public override string ToString()
        {
            return Text;
        }
    };
}
