/*
 * Loads an authorization policy from the first argument or from a default path, then gives it a
 * generic principal with the Author role and the starting state New. It tries three actions in
 * turn, printing the state and its actions after each success or the denial message otherwise.
 */
using System;
using System.IO;
using System.Security.Principal;
using QuabeTro.Constable;
using QuabeTro.Constable.Model;

namespace ConstableExample
{
	class Program
	{
		static void PrintState(AuthorizationPolicy policy)
		{
			Console.Write("state {0}; actions:", policy.CurrentState.Id);
			foreach (ActionRule rule in policy.GetDefinedActionRules(VisibleOption.Visible, EnabledOption.Enabled))
				Console.Write(" {0}", rule.Action.Id);
			Console.WriteLine();
		}

		static void Main(string[] args)
		{
			string file = args.Length > 0 ? args[0] : Path.Combine(AppDomain.CurrentDomain.BaseDirectory,
				"../../../../../src/QuabeTro.DocumentApproval.Server/_documentPolicy.caze");
			AuthorizationPolicy policy = AuthorizationPolicyLoader.LoadFromFile(file);
			policy.CurrentPrincipal = new GenericPrincipal(new GenericIdentity("alice"), new string[] { "Author" });
			policy.CurrentState = policy.States["New"];
			PrintState(policy);

			foreach (string action in new string[] { "Save", "SaveAndRelease", "Approve" })
			{
				Console.Write("{0} -> ", action);
				// Only PermissionDeniedException is caught, so a denial skips just that action
				// while any other exception ends the program.
				try
				{
					policy.ExecuteAction(action);
					PrintState(policy);
				}
				catch (PermissionDeniedException ex)
				{
					Console.WriteLine("{0}: {1}", ex.GetType().Name, ex.Message);
				}
			}
		}
	}
}
