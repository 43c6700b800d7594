/*
 * Exercises the authorization policy model: its named collections of roles, states, actions and
 * properties, the action and property rules that join them, actions that move the current state,
 * rule queries filtered by visibility and enabled options, role membership through principals and
 * an event, and serialization inside a DataSet. Most tests start from Load, which reads the shared
 * document policy file, sets a current state and gives the policy a generic principal with the
 * listed roles. Each test builds its own policy, either by Load or by the constructor, so changes
 * made in one test do not reach another.
 */
using System;
using System.Data;
using System.Diagnostics;
using System.IO;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;
using System.Runtime.Serialization.Formatters.Soap;
using System.Security.Principal;
using QuabeTro.Constable;
using QuabeTro.Constable.Model;
using QuabeTro.Constable.Principal;
using Xunit;

namespace QuabeTro.Constable.Tests
{
	/// <summary>
	/// A role held by whoever holds the Reviewer role.
	/// </summary>
	public class ReviewerLedRole : Role
	{
		public ReviewerLedRole(string id) : base(id) {}
		/// <summary>
		/// Membership is decided by asking the principal about the Reviewer role, not about this
		/// role's own id, so a principal holding only Author is not a member, as the
		/// ExtendedPrincipal test checks with the id Lead.
		/// </summary>
		public override bool IsMember(IPrincipal principal) { return principal.IsInRole("Reviewer"); }
	}

	public class PolicyTests
	{
		/// <summary>
		/// The file is read again on every call, so each test gets a fresh copy; the States indexer
		/// throws ArgumentException for an unknown state id.
		/// </summary>
		static AuthorizationPolicy Load(string state, params string[] roles)
		{
			AuthorizationPolicy policy = AuthorizationPolicyLoader.LoadFromFile(LoaderTests.DocumentPolicyFile);
			policy.CurrentState = policy.States[state];
			policy.CurrentPrincipal = new GenericPrincipal(new GenericIdentity("u"), roles);
			return policy;
		}

		[Fact]
		public void NamedObjectsAddRemoveClearAndDuplicates()
		{
			AuthorizationPolicy policy = new AuthorizationPolicy("p");
			State s = policy.States.AddNew("s");
			Assert.Same(s, policy.States.LookupItemById("s", true));
			Assert.Null(policy.States.LookupItemById("t", false));
			// The second argument of LookupItemById chooses between returning null and throwing
			// for a missing id; the indexer behaves like the throwing form.
			Assert.Throws<ArgumentException>(() => policy.States.LookupItemById("t", true));
			Assert.Throws<ArgumentException>(() => policy.States["t"]);
			// Ids are unique within a collection: both a new object with an existing id and the
			// same object added twice throw InvalidOperationException.
			Assert.Throws<InvalidOperationException>(() => policy.States.AddNew("s"));
			Assert.Throws<InvalidOperationException>(() => policy.States.Add(s));
			// The non-generic IList view still checks the element type, so a Role cannot enter the
			// states collection.
			Assert.Throws<InvalidCastException>(() => ((System.Collections.IList)policy.States).Add(new Role("r")));
			Assert.Throws<ArgumentNullException>(() => policy.States.AddNew(null));
			policy.Roles.AddNew("r");
			Assert.Equal("r", policy.Roles[0].ToString());
			// RemoveAt accepts an id here as well as an index, as Properties.RemoveAt(0) uses in a
			// later test.
			policy.Roles.RemoveAt("r");
			Assert.Equal(0, policy.Roles.Count);
			policy.States.Clear();
			Assert.False(policy.States.Contains(s));
		}

		[Fact]
		public void RulesAddRemoveDuplicatesAndUnknownIds()
		{
			AuthorizationPolicy policy = Load("New");
			// The arguments are action, role, state, target state, then the visible and enabled
			// flags; this rule starts hidden.
			ActionRule rule = policy.ActionRules.AddNew("Lock", "Reviewer", "New", "Locked", false, true);
			Assert.Same(rule, policy.ActionRules.Lookup("Lock", "Reviewer", "New"));
			Assert.Equal("Lock: Reviewer in New -> Locked", rule.ToString());
			Assert.False(rule.IsVisible);
			// A rule is identified by action, role and state only, so a second Lock rule for
			// Reviewer in New is a duplicate even with another target and other flags; the title
			// rule for Author in New already exists in the loaded file.
			Assert.Throws<DuplicateAuthorizationRuleException>(() => policy.ActionRules.AddNew("Lock", "Reviewer", "New", "Draft", true, true));
			Assert.Throws<DuplicateAuthorizationRuleException>(() => policy.PropertyRules.AddNew("title", "Author", "New", true, true));
			// Ids that name no object in the policy, such as the action Fly or the role Nobody,
			// are rejected with ArgumentException.
			Assert.Throws<ArgumentException>(() => policy.ActionRules.AddNew("Fly", "Reviewer", "New", "Draft", true, true));
			Assert.Throws<ArgumentException>(() => policy.PropertyRules.AddNew("title", "Nobody", "New", true, true));
			Assert.Equal("title: Reviewer in Draft", policy.PropertyRules.AddNew("title", "Reviewer", "Draft", true, true).ToString());
			// The Lock rule was added last, so index Count - 1 removes it.
			policy.ActionRules.RemoveAt(policy.ActionRules.Count - 1);
			Assert.Null(policy.ActionRules.Lookup("Lock", "Reviewer", "New"));
			policy.PropertyRules.Clear();
			Assert.Equal(0, policy.PropertyRules.Count);
		}

		[Fact]
		public void RemovingObjectsTakesTheirRulesAlong()
		{
			AuthorizationPolicy policy = Load("Draft");
			// Removing an object also removes each rule that refers to it: the loaded file has 13
			// action rules, and the 3 that use Save go with it, leaving 10.
			policy.Actions.RemoveAt("Save");
			Assert.Null(policy.ActionRules.Lookup("Save", "Author", "New"));
			Assert.Equal(10, policy.ActionRules.Count);
			// Draft was the current state, so CurrentState becomes null, and the 5 rules that use
			// Draft go, leaving 5.
			policy.States.RemoveAt("Draft");
			Assert.Null(policy.CurrentState);
			Assert.Equal(5, policy.ActionRules.Count);
			policy.Properties.RemoveAt(0);
			Assert.Equal(6, policy.PropertyRules.Count);
			// Clearing roles empties both rule lists, yet the states stay: the XML written
			// afterwards still holds the 7 loaded states less Draft, so 6.
			policy.Roles.Clear();
			Assert.Equal(0, policy.ActionRules.Count);
			Assert.Equal(0, policy.PropertyRules.Count);
			string xml = AuthorizationPolicyLoader.GetXml(policy);
			Assert.Equal(6, AuthorizationPolicyLoader.LoadFromXml(xml).States.Count);
			// Clear empties the object collections themselves, which removing rules alone did not.
			policy.Clear();
			Assert.Equal(0, policy.States.Count + policy.Actions.Count + policy.Properties.Count);
		}

		[Fact]
		public void ExecuteActionMovesStateAndRaisesEvent()
		{
			AuthorizationPolicy policy = Load("New", "Author");
			ActionRule executed = null;
			policy.ActionExecuted += delegate(object sender, ActionExecutionEventArgs e) { executed = e.ActionRule; };
			// The Author may save in New; the rule's target Draft becomes current, and
			// ActionExecuted hands over the rule that was used.
			policy.ExecuteAction("Save");
			Assert.Equal("Draft", policy.CurrentState.Id);
			Assert.Equal("Save", executed.Action.Id);
			// A denied action throws PermissionDeniedException and leaves the state where it was.
			Assert.Throws<PermissionDeniedException>(() => policy.ExecuteAction("Approve"));
			Assert.Equal("Draft", policy.CurrentState.Id);
			// A rule that exists but is disabled denies the action too.
			policy.ActionRules.Lookup("Lock", "Author", "Draft").IsEnabled = false;
			Assert.Throws<PermissionDeniedException>(() => policy.ExecuteAction("Lock"));
		}

		[Fact]
		public void ExecuteActionRefusesNonDeterministicRules()
		{
			AuthorizationPolicy policy = Load("Draft", "Author", "Reviewer");
			// With both Author and Reviewer held, two Save rules in Draft now apply with different
			// targets, so the policy cannot choose and throws.
			policy.ActionRules.AddNew("Save", "Reviewer", "Draft", "Locked", true, true);
			Assert.Throws<NonDeterministicModelException>(() => policy.ExecuteAction("Save"));
			// The Author's Lock in Draft also leads to Locked, so two matching rules with the same
			// target are accepted.
			policy.ActionRules.AddNew("Lock", "Reviewer", "Draft", "Locked", true, true);
			policy.ExecuteAction("Lock");
			Assert.Equal("Locked", policy.CurrentState.Id);
		}

		[Fact]
		public void DefinedRulesFollowOptionsAndPropertyChangeability()
		{
			AuthorizationPolicy policy = Load("Draft", "Author");
			policy.ActionRules.Lookup("Delete", "Author", "Draft").IsVisible = false;
			policy.ActionRules.Lookup("Lock", "Author", "Draft").IsEnabled = false;
			// With Author in Draft four action rules apply; after hiding Delete and disabling
			// Lock, two are visible and enabled, one is hidden and one is disabled.
			Assert.Equal(2, policy.GetDefinedActionRules(VisibleOption.Visible, EnabledOption.Enabled).Count);
			Assert.Equal(1, policy.GetDefinedActionRules(VisibleOption.NotVisible, EnabledOption.Any).Count);
			Assert.Equal(1, policy.GetDefinedActionRules(VisibleOption.Any, EnabledOption.NotEnabled).Count);
			Assert.Equal(4, policy.GetDefinedActionRules(VisibleOption.Any, EnabledOption.Any).Count);
			Assert.Equal(2, policy.GetDefinedPropertyRules(VisibleOption.Visible, EnabledOption.Enabled).Count);
			Assert.True(policy.IsPropertyChangeable("title"));
			// In Released the title property stops being changeable: its two property rules there
			// are visible but not enabled.
			policy.CurrentState = policy.States["Released"];
			Assert.False(policy.IsPropertyChangeable("title"));
			Assert.Equal(2, policy.GetDefinedPropertyRules(VisibleOption.Visible, EnabledOption.NotEnabled).Count);
			Assert.Equal(0, policy.GetDefinedPropertyRules(VisibleOption.NotVisible, EnabledOption.Any).Count);
		}

		[Fact]
		public void ResolveRoleMembershipHandlerDecides()
		{
			AuthorizationPolicy policy = Load("New");
			policy.ResolveRoleMembership += delegate(object sender, ResolveRoleMembershipEventArgs e)
			{
				// Only the Author role is resolved, always as a member, even though the principal
				// holds no roles; so SaveAndRelease is allowed while Review is denied.
				e.IsResolved = e.Role.Id == "Author";
				e.IsRoleMember = true;
			};
			policy.ExecuteAction("SaveAndRelease");
			Assert.Equal("Released", policy.CurrentState.Id);
			Assert.Throws<PermissionDeniedException>(() => policy.ExecuteAction("Review"));
		}

		[Fact]
		public void ExtendedPrincipalChecksPlainAndWindowsRoles()
		{
			ExtendedPrincipal principal = new ExtendedPrincipal(new GenericIdentity("u"), new string[] { "Author" });
			Assert.True(principal.IsInRole("Author"));
			Assert.False(principal.IsInRole("Reviewer"));
			// A null role name is answered with false rather than an exception.
			Assert.False(principal.IsInRole(null));
			principal.Roles.Add(new ReviewerLedRole("Lead"));
			// Lead is a ReviewerLedRole, which asks for Reviewer, and this principal holds only
			// Author.
			Assert.False(principal.IsInRole("Lead"));

			// A Windows role asks the operating system account: its primary group holds it.
			ProcessStartInfo info = new ProcessStartInfo("id", "-gn");
			info.UseShellExecute = false;
			info.RedirectStandardOutput = true;
			string group = Process.Start(info).StandardOutput.ReadToEnd().Trim();
			ExtendedPrincipal windows = new ExtendedPrincipal();
			windows.Roles.Add(new WindowsRole(group));
			windows.Roles.Add(new WindowsRole("no-such-group-here"));
			Assert.True(windows.IsInRole(group));
			Assert.False(windows.IsInRole("no-such-group-here"));
			AuthorizationPolicy policy = Load("New", "Author");
			// Putting the ExtendedPrincipal in place of the generic one still grants Save in New,
			// through its plain Author role.
			policy.CurrentPrincipal = principal;
			policy.ExecuteAction("Save");
			Assert.Equal("Draft", policy.CurrentState.Id);
		}

		[Fact]
		public void PolicyTravelsInDataSetThroughBinaryAndSoap()
		{
			// Each formatter gets its own DataSet whose single cell holds a policy, so the policy
			// must survive serialization as a column value.
			foreach (IFormatter formatter in new IFormatter[] { new BinaryFormatter(), new SoapFormatter() })
			{
				DataSet ds = new DataSet();
				DataTable table = ds.Tables.Add("doc");
				table.Columns.Add("DocPolicy", typeof(AuthorizationPolicy));
				table.Rows.Add(new object[] { Load("Released") });
				MemoryStream stream = new MemoryStream();
				formatter.Serialize(stream, ds);
				// Rewinds so Deserialize reads from the start of what was written.
				stream.Position = 0;
				DataSet copy = (DataSet)formatter.Deserialize(stream);
				AuthorizationPolicy policy = (AuthorizationPolicy)copy.Tables[0].Rows[0]["DocPolicy"];
				Assert.Equal("DocumentPolicy", policy.Id);
				Assert.Equal("Released", policy.CurrentState.Id);
				Assert.Equal(13, policy.ActionRules.Count);
				// The copy still works as a model: removing Released drops the 4 rules that use
				// it, from 13 to 9.
				policy.States.RemoveAt("Released");
				Assert.Equal(9, policy.ActionRules.Count);
			}
		}
	}
}
