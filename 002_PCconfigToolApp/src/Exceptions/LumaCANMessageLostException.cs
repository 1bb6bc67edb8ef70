using System;

namespace PCconfigToolApp.Exceptions
{
    /// <summary>
    /// Raised when a device on the LumaCAN network does not answer a message.
    /// </summary>
    public class LumaCANMessageLostException : ApplicationException
    {
        public LumaCANMessageLostException() { }
    }
}
