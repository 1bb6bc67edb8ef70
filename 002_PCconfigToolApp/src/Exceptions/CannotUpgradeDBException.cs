/*
 * Declares a parameterless ApplicationException subtype that carries no message or inner
 * exception.
 */
using System;

namespace PCconfigToolApp.Exceptions
{
	public class CannotUpgradeDBException : ApplicationException
	{
		public CannotUpgradeDBException() : base() { }
	}
}
