/*
 * Tests AuthorizationPolicyLoader end to end. It loads the sample document policy from a file, a
 * stream and an embedded resource, and a small policy from an XML node or string. It checks the
 * type aliases and the defaults filled in for missing attributes, the errors for ambiguous or
 * wrongly rooted XML, the GetXml and SaveToFile round trip, and the static TypeResolver hook.
 * CustomRole and Resolver serve only the last test, which sets the hook and resets it in finally
 * so other tests load with default types.
 */
using System;
using System.Collections;
using System.IO;
using System.Reflection;
using System.Text;
using System.Xml;
using QuabeTro.Constable;
using QuabeTro.Constable.Design;
using QuabeTro.Constable.Model;
using Xunit;

namespace QuabeTro.Constable.Tests
{
	public class CustomRole : Role
	{
		public CustomRole(string id) : base(id) {}
		/// <summary>
		/// The test expects the loader to fill this from the element's level attribute.
		/// </summary>
		public string Level { get { return _level; } set { _level = value; } }
		private string _level = "";
	}

	class Resolver : IPolicyLoaderTypeResolver
	{
		public ArrayList Failures = new ArrayList();
		public object CreateInstance(IPolicyLoaderContext context)
		{
			// Only the name "Custom" is built here and any other name returns null. The test then
			// expects the loader's own attempt to fail and reach CreateFallbackInstance.
			if (context.TypeName == "Custom")
				return new CustomRole((string)context.ConstructorArgumentValues[0]);
			return null;
		}
		public object CreateFallbackInstance(IPolicyLoaderContext context)
		{
			// Failures are kept in order, so index 0 belongs to role b and index 1 to role c.
			Failures.Add(context.Exception);
			return new Role((string)context.ConstructorArgumentValues[0]);
		}
	}

	public class LoaderTests
	{
		internal static string DocumentPolicyFile
		{
			// Climbs five folders from the test output directory to the folder holding src, so it
			// depends on the depth of the build output.
			get { return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../src/QuabeTro.DocumentApproval.Server/_documentPolicy.caze"); }
		}

		/// <summary>
		/// Roles w and c use the windows and comPlus aliases. The actionRule names no state and the
		/// propertyRule names no property, which the loader is expected to fill from the single
		/// state and the single property.
		/// </summary>
		const string Small = "<authorizationPolicy id='p' currentState='s'>" +
			"<state id='s'/><role id='w' type='windows'/><role id='c' type='comPlus' name='C' description='d'/>" +
			"<action id='a'/><property id='x'/>" +
			"<actionRule action='a' role='w' isEnabled='false'/><propertyRule role='c' isVisible='false'/></authorizationPolicy>";

		[Fact]
		public void LoadsFromEverySource()
		{
			AuthorizationPolicy fromFile = AuthorizationPolicyLoader.LoadFromFile(DocumentPolicyFile);
			Assert.Equal(7, fromFile.States.Count);
			Assert.Equal(13, fromFile.ActionRules.Count);
			Assert.Equal(14, fromFile.PropertyRules.Count);
			using (Stream stream = File.OpenRead(DocumentPolicyFile))
				Assert.Equal(10, AuthorizationPolicyLoader.LoadFromStream(stream).Actions.Count);
			Assert.Equal(2, AuthorizationPolicyLoader.LoadFromXmlResource("DocumentPolicy.xml", Encoding.UTF8).Roles.Count);
			Assert.Throws<System.Resources.MissingManifestResourceException>(() => AuthorizationPolicyLoader.LoadFromXmlResource("none"));
			XmlDocument doc = new XmlDocument();
			doc.LoadXml("<root>" + Small + "</root>");
			Assert.Equal("p", AuthorizationPolicyLoader.LoadFromXml(doc.DocumentElement.FirstChild).Id);
		}

		[Fact]
		public void AliasesDefaultsAndCurrentState()
		{
			AuthorizationPolicy policy = AuthorizationPolicyLoader.LoadFromXml(Small);
			Assert.IsType<WindowsRole>(policy.Roles["w"]);
			Assert.IsType<ComPlusRole>(policy.Roles["c"]);
			Assert.Equal("C", policy.Roles["c"].Name);
			Assert.Equal("d", policy.Roles["c"].Description);
			Assert.Same(policy.States["s"], policy.CurrentState);
			ActionRule rule = policy.ActionRules[0];
			Assert.Same(policy.States["s"], rule.State);
			Assert.Same(policy.States["s"], rule.TargetState);
			Assert.False(rule.IsEnabled);
			Assert.True(rule.IsVisible);
			Assert.Same(policy.Properties["x"], policy.PropertyRules[0].Property);
			Assert.False(policy.PropertyRules[0].IsVisible);
		}

		[Fact]
		public void LoadErrors()
		{
			// With two roles and no role attribute on the actionRule, no default can be picked,
			// unlike the single state in Small.
			string twoRoles = "<authorizationPolicy id='p'><state id='s'/><role id='r1'/><role id='r2'/><action id='a'/>" +
				"<actionRule action='a' state='s'/></authorizationPolicy>";
			ConstableException ex = Assert.Throws<ConstableException>(() => AuthorizationPolicyLoader.LoadFromXml(twoRoles));
			Assert.Contains("'role'", ex.Message);
			Assert.Contains("actionRule", ex.Message);
			ArgumentException wrongRoot = Assert.Throws<ArgumentException>(() => AuthorizationPolicyLoader.LoadFromXml("<policy id='p'/>"));
			Assert.Contains("authorizationPolicy", wrongRoot.Message);
		}

		static string Body(string xml)
		{
			// Keeps the text from the root element on and drops whatever comes before it.
			return xml.Substring(xml.IndexOf("<authorizationPolicy"));
		}

		[Fact]
		public void GetXmlAndSaveToFileRoundTrip()
		{
			AuthorizationPolicy policy = AuthorizationPolicyLoader.LoadFromFile(DocumentPolicyFile);
			// Set before writing, so the check below shows that CurrentState survives the round
			// trip.
			policy.CurrentState = policy.States["Draft"];
			string xml = AuthorizationPolicyLoader.GetXml(policy);
			AuthorizationPolicy again = AuthorizationPolicyLoader.LoadFromXml(xml);
			// The leading comments carry the time of writing, which may tick between the calls.
			Assert.Equal(Body(xml), Body(AuthorizationPolicyLoader.GetXml(again)));
			Assert.Equal("Draft", again.CurrentState.Id);
			Assert.Equal("In review", again.States["InReview"].Name);

			string file = Path.GetTempFileName();
			try
			{
				AuthorizationPolicyLoader.SaveToFile(again, file);
				Assert.Equal(Body(xml), Body(AuthorizationPolicyLoader.GetXml(AuthorizationPolicyLoader.LoadFromFile(file))));
			}
			finally
			{
				File.Delete(file);
			}
		}

		[Fact]
		public void TypeResolverCreatesCustomTypeAndFallsBack()
		{
			Resolver resolver = new Resolver();
			AuthorizationPolicyLoader.TypeResolver = resolver;
			try
			{
				AuthorizationPolicy policy = AuthorizationPolicyLoader.LoadFromXml("<authorizationPolicy id='p'>" +
					"<role id='a' type='Custom' level='high'/><role id='b' type='No.Such.Type'/>" +
					"<role id='c' type='System.Text.StringBuilder, mscorlib'/></authorizationPolicy>");
				Assert.Equal("high", ((CustomRole)policy.Roles["a"]).Level);
				Assert.Equal(typeof(Role), policy.Roles["b"].GetType());
				Assert.IsType<TypeLoadException>(resolver.Failures[0]);
				Assert.Equal(typeof(Role), policy.Roles["c"].GetType());
				Assert.IsType<InvalidCastException>(resolver.Failures[1]);
			}
			finally
			{
				AuthorizationPolicyLoader.TypeResolver = null;
			}
		}
	}
}
