/*
 * Message-less exception type; its meaning is carried by the type alone.
 */
using System;

namespace PCconfigToolApp.Exceptions
{
    public class LumaCANAddressInUseException : ApplicationException
    {
        public LumaCANAddressInUseException()
        {
        }
    }
}
