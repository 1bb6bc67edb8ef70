/*
 * Exception type whose only content is the message handed to its base.
 */
using System;

namespace PCconfigToolApp.Exceptions
{
    public class ProjectNotFoundException : ApplicationException
    {
        public ProjectNotFoundException(string msg) : base(msg) { }
    }
}
