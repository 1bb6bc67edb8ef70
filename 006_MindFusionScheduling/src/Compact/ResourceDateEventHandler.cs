/*
 * Declares the callback type for events carrying resource and date arguments.
 */
using System;

namespace MindFusion.Scheduling.Compact
{
	public delegate void ResourceDateEventHandler(System.Object sender, ResourceDateEventArgs e);
}
