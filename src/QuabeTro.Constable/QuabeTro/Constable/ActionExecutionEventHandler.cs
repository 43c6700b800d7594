/*
 * Declares the serializable delegate type for events that pass an ActionExecutionEventArgs.
 */
using System;

namespace QuabeTro.Constable
{
	[Serializable]
	public delegate void ActionExecutionEventHandler(object sender, ActionExecutionEventArgs e);
}
