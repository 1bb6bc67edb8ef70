/*
 * Exception type with no message or data; callers tell it apart by type.
 */
using System;

namespace PCconfigToolApp.Exceptions
{
    public class DatabaseCorruptedAndRepairedException : ApplicationException
    {
        public DatabaseCorruptedAndRepairedException()
        {
        }            
    }
}
