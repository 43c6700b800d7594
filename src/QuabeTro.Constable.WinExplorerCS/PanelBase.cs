using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace QuabeTro.Constable.WinExplorerCS
{
	/// <summary>
	/// Base for policy panels: holds the policy and raises a change notification that subclasses
	/// use to rebind.
	/// </summary>
	public class PanelBase : System.Windows.Forms.UserControl
	{
		#region " Windows Form Designer generated code "

		public PanelBase() : base()
		{
			InitializeComponent();
		}

		//UserControl overrides dispose to clean up the component list.
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		//Required by the Windows Form Designer
		private System.ComponentModel.IContainer components;

		//NOTE: The following procedure is required by the Windows Form Designer
		//It can be modified using the Windows Form Designer.
		//Do not modify it using the code editor.
		[DebuggerStepThrough()]		private void InitializeComponent()
		{
			components = new System.ComponentModel.Container();
		}

		#endregion

		protected delegate void PolicyChangedEventHandler(PolicyObjectChanged objectChanged);

		private PolicyChangedEventHandler PolicyChangedEvent;
		/// <summary>
		/// Add and remove are synchronized and use Delegate.Combine and Delegate.Remove, so
		/// handlers can be attached from any thread.
		/// </summary>
		protected event PolicyChangedEventHandler PolicyChanged
		{
			[MethodImpl(MethodImplOptions.Synchronized)] add
			{
				PolicyChangedEvent = (PolicyChangedEventHandler)Delegate.Combine(PolicyChangedEvent, value);
			}
			[MethodImpl(MethodImplOptions.Synchronized)] remove
			{
				PolicyChangedEvent = (PolicyChangedEventHandler)Delegate.Remove(PolicyChangedEvent, value);
			}
		}

		private AuthorizationPolicy _Policy;
		public AuthorizationPolicy Policy
		{
			get
			{
				return _Policy;
			}
			// Assigning a policy raises PolicyBase so listeners rebind everything; with no
			// listeners the assignment is silent.
			set
			{
				_Policy = value;
				if (PolicyChangedEvent != null)
					OnChange(PolicyObjectChanged.PolicyBase);
			}
		}

		private PanelNotificationDispatcher _NotificationDispatcher;
		public PanelNotificationDispatcher NotificationDispatcher
		{
			get
			{
				return _NotificationDispatcher;
			}
			set
			{
				_NotificationDispatcher = value;
			}
		}

		/// <summary>
		/// Public so outside code can ask the panel to refresh after changing roles, states or
		/// rules.
		/// </summary>
		public void OnChange(PolicyObjectChanged objectChanged)
		{
			if (PolicyChangedEvent != null)
				PolicyChangedEvent(objectChanged);
		}
	}
}
