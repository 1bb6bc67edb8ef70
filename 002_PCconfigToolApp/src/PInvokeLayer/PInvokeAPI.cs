using System;

namespace PInvokeLayer
{
    /// <summary>
    /// Windows' GetLocalTime and its SYSTEMTIME, answered from the managed clock so that no
    /// kernel32 is needed.
    /// </summary>
    public static class PInvokeAPI
    {
        public struct SYSTEMTIME
        {
            public ushort WYear;
            public ushort WMonth;
            public ushort WDay;
            public ushort WHour;
            public ushort WMinute;
            public ushort WSecond;
        }

        public static void GetLocalTime(ref SYSTEMTIME time)
        {
            DateTime now = DateTime.Now;
            time.WYear = (ushort)now.Year;
            time.WMonth = (ushort)now.Month;
            time.WDay = (ushort)now.Day;
            time.WHour = (ushort)now.Hour;
            time.WMinute = (ushort)now.Minute;
            time.WSecond = (ushort)now.Second;
        }
    }
}
