/*
 * Declares the serializable callback signature that takes a sender and a ChangeEventArgs.
 */
using System;
using System.Security.Permissions;

namespace QuabeTro.ComponentModel 
{
	[Serializable()]
	public delegate void ChangeEventHandler(object sender, ChangeEventArgs e);
}
