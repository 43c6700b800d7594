/*
 * Defines the event arguments and delegate used to decide whether a principal belongs to a role.
 * The principal and role are fixed at construction, while IsResolved and IsRoleMember are
 * settable, so handlers can record an outcome on the shared args object.
 */
using System;
using System.Security.Principal;
using QuabeTro.Constable.Model;

namespace QuabeTro.Constable
{
	[Serializable]
	public class ResolveRoleMembershipEventArgs : EventArgs
	{
		private IPrincipal _principal;
		private Role _role;
		private bool _isResolved;
		private bool _isRoleMember;

		/// <summary>
		/// Starts as unresolved and not a member.
		/// </summary>
		public ResolveRoleMembershipEventArgs(IPrincipal principal, Role role)
			: this(principal, role, false, false) {}

		public ResolveRoleMembershipEventArgs(IPrincipal principal, Role role, bool isResolved, bool isRoleMember)
		{
			// A null principal or role throws before any field is assigned.
			if (principal == null)
			{
				throw ExceptionHelper.GetArgumentNullException("principal");
			}
			if (role == null)
			{
				throw ExceptionHelper.GetArgumentNullException("role");
			}

			_principal = principal;
			_role = role;
			_isResolved = isResolved;
			_isRoleMember = isRoleMember;
		}

		public IPrincipal Principal
		{
			get { return _principal; }
		}

		public Role Role
		{
			get { return _role; }
		}

		public bool IsResolved
		{
			set { _isResolved = value; }
			get { return _isResolved; }
		}

		public bool IsRoleMember
		{
			set { _isRoleMember = value; }
			get { return _isRoleMember; }
		}
	}

	[Serializable]
	public delegate void ResolveRoleMembershipEventHandler(object sender, ResolveRoleMembershipEventArgs e);
}
