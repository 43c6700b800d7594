/*
 * Reads and writes authorization policies as XML: an authorizationPolicy root whose child elements
 * hold states, roles, actions, properties, action rules and property rules. Loading parses the
 * XML, builds the policy object, then adds each kind of child to it in turn; rules are loaded last
 * because they look up their action, property, role and state by id in collections already filled.
 * Each object is built by reflection from a type name that comes from its "type" attribute, read
 * through a per-kind alias table. Constructor arguments come from fixed attributes, and every
 * other attribute is applied as a property. Saving runs the same alias tables in reverse and
 * writes the properties that pass the same serializability test used on load.
 */
namespace QuabeTro.Constable {
    using System;
    using System.Collections;
    using System.Diagnostics;
    using System.Reflection;
    using System.ComponentModel;
    using System.Xml;
    using System.Globalization;
    using System.Text;
    using System.IO;
    using System.Resources;
    using QuabeTro.Constable.Design;
    using QuabeTro.Constable.Model;

    public sealed class AuthorizationPolicyLoader {
        /// <summary>
        /// Process-wide hook that every load consults in CreateInstance; it is shared by all
        /// threads and all loader instances.
        /// </summary>
        private static IPolicyLoaderTypeResolver _resolver;
        private static object _resolverLock = new Object();
        /// <summary>
        /// The loader keeps no instance state, so this single instance is enough to serve the
        /// static IsPropertySerializable.
        /// </summary>
        private static AuthorizationPolicyLoader _defaultLoader = new AuthorizationPolicyLoader();

        /// <summary>
        /// Element names shared by the reading and writing paths, so both sides use the same
        /// spelling; the private constructor stops instances.
        /// </summary>
        sealed public class XmlElementNames {
            private XmlElementNames() {
            }

            public const string AuthorizationPolicy = "authorizationPolicy";
            public const string State = "state";
            public const string Role = "role";
            public const string Action = "action";
            public const string Property = "property";
            public const string ActionRule = "actionRule";
            public const string PropertyRule = "propertyRule";
        }

        private AuthorizationPolicyLoader() {
        }

        public static IPolicyLoaderTypeResolver TypeResolver {
            get {
                return _resolver;
            }
            // The setter takes the lock but the getter does not; CreateInstance copies the field
            // into a local once, so a change made during a load affects only later calls.
            set {
                lock(_resolverLock) {
                    _resolver = value;
                }
            }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        public static bool IsPropertySerializable(PropertyDescriptor property) {
            // A null descriptor returns false here rather than reaching the core test, where it
            // would trip the Debug.Assert.
            return property != null && _defaultLoader.IsPropertySerializableCore(property);
        }

        public static AuthorizationPolicy LoadFromStream(Stream stream) {
            if(stream == null)
                throw ExceptionHelper.GetArgumentNullException("stream");

            XmlDocument document = new XmlDocument();
            // With no resolver, no external DTD or entity named in the document is fetched while
            // parsing.
            document.XmlResolver = null;
            document.Load(stream);
            AuthorizationPolicyLoader loader = new AuthorizationPolicyLoader();
            // GetPolicyNodeFromDocument throws ArgumentException if the document element is not
            // authorizationPolicy.
            return loader.Load(GetPolicyNodeFromDocument(document));
        }

        public static AuthorizationPolicy LoadFromFile(string xmlFileName) {
            if(xmlFileName == null)
                throw ExceptionHelper.GetArgumentNullException("xmlFileName");

            XmlDocument document = new XmlDocument();
            document.XmlResolver = null;
            document.Load(xmlFileName);
            AuthorizationPolicyLoader loader = new AuthorizationPolicyLoader();
            return loader.Load(GetPolicyNodeFromDocument(document));
        }

        public static AuthorizationPolicy LoadFromXmlResource(string resourceName) {
            // The calling assembly is captured in these public overloads, so the resource is
            // looked up in the caller's manifest and not in this library's.
            return LoadFromXmlResourceInternal(resourceName, Encoding.Default, Assembly.GetCallingAssembly());
        }

        public static AuthorizationPolicy LoadFromXmlResource(string resourceName, Encoding encoding) {
            return LoadFromXmlResourceInternal(resourceName, encoding, Assembly.GetCallingAssembly());
        }

        static AuthorizationPolicy LoadFromXmlResourceInternal(string resourceName, Encoding encoding, Assembly callingAssembly) {
            // GetManifestResourceStream returns null for an unknown name, which is turned into
            // MissingManifestResourceException before any reading starts.
            using(Stream resourceStream = callingAssembly.GetManifestResourceStream(resourceName)) {
                if(resourceStream == null)
                    throw new MissingManifestResourceException(ResHelper.GetString("Err_ResourceNotFound", resourceName));

                using(StreamReader reader = new StreamReader(resourceStream, encoding)) {
                    // The resource is decoded to a string with the chosen encoding, so any
                    // encoding declared inside the XML does not affect how its bytes are decoded.
                    string xml = reader.ReadToEnd();
                    return LoadFromXml(xml);
                }
            }
        }

        public static AuthorizationPolicy LoadFromXml(string xml) {
            XmlDocument document = new XmlDocument();
            document.XmlResolver = null;
            document.LoadXml(xml);
            AuthorizationPolicyLoader loader = new AuthorizationPolicyLoader();
            return loader.Load(GetPolicyNodeFromDocument(document));
        }

        /// <summary>
        /// Takes an already-parsed node, so the root-element check that the other entry points make
        /// is skipped; any element can be passed as the policy.
        /// </summary>
        public static AuthorizationPolicy LoadFromXml(XmlNode policyNode) {
            if(policyNode == null)
                throw ExceptionHelper.GetArgumentNullException("policyNode");

            AuthorizationPolicyLoader loader = new AuthorizationPolicyLoader();
            return loader.Load(policyNode);
        }

        private static XmlNode GetPolicyNodeFromDocument(XmlDocument doc) {
            // The leading slash anchors the query at the document, so only a root element with
            // this name matches; a nested one is not found.
            XmlNode node = doc.SelectSingleNode("/" + XmlElementNames.AuthorizationPolicy);
            if(node == null)
                throw new ArgumentException(ResHelper.GetString("Err_UnexpectedXmlElement", XmlElementNames.AuthorizationPolicy));

            return node;
        }

        AuthorizationPolicy Load(XmlNode policyNode) {
            // The root is loaded first so the collections below have a policy to be added to; its
            // "id" attribute goes to the constructor.
            AuthorizationPolicy policy = LoadAuthorizationPolicyNode(policyNode);

            //
            // load all states
            //
            foreach(XmlNode node in policyNode.SelectNodes(XmlElementNames.State))
                policy.States.Add((State)LoadNamedObjectNode(node, typeof(State), GetStateTypeAliases()));

            //
            // find the current state
            //
            if(policyNode.Attributes != null) {
                // Read only after all states are loaded, because the attribute holds a state id
                // that is resolved against policy.States.
                XmlAttribute attrib = (XmlAttribute)policyNode.Attributes.GetNamedItem("currentState");
                if(attrib != null)
                    policy.CurrentState = policy.States[attrib.Value];
            }

            //
            // load all roles
            //
            foreach(XmlNode node in policyNode.SelectNodes(XmlElementNames.Role))
                policy.Roles.Add((Role)LoadNamedObjectNode(node, typeof(Role), GetRoleTypeAliases()));

            //
            // load all actions
            //
            foreach(XmlNode node in policyNode.SelectNodes(XmlElementNames.Action))
                policy.Actions.Add((Model.Action)LoadNamedObjectNode(node, typeof(Model.Action), GetActionTypeAliases()));

            //
            // load all properties
            //
            foreach(XmlNode node in policyNode.SelectNodes(XmlElementNames.Property))
                policy.Properties.Add((Property)LoadNamedObjectNode(node, typeof(Property), GetPropertyTypeAliases()));

            //
            // load action rules
            //
            foreach(XmlNode node in policyNode.SelectNodes(XmlElementNames.ActionRule))
                policy.ActionRules.Add(LoadActionRule(node, policy));

            //
            // load property rules
            //
            foreach(XmlNode node in policyNode.SelectNodes(XmlElementNames.PropertyRule))
                policy.PropertyRules.Add(LoadPropertyRule(node, policy));

            // SelectNodes with a bare name matches only direct children, so the order of elements
            // in the file does not matter; rules may even appear before the objects they refer to.
            return policy;
        }

        public static string GetXml(AuthorizationPolicy policy) {
            if(policy == null)
                throw ExceptionHelper.GetArgumentNullException("policy");

            AuthorizationPolicyLoader loader = new AuthorizationPolicyLoader();

            using(StringWriter writer = new StringWriter()) {
                // No encoding is passed below, so no XML declaration is written and the text is
                // whatever a StringWriter produces.
                XmlTextWriter xmlWriter = new XmlTextWriter(writer);
                loader.InitializeXmlTextWriter(xmlWriter, null);
                loader.Save(policy, xmlWriter);
                return writer.ToString();
            }
        }

        public static void SaveToFile(AuthorizationPolicy policy, string fileName) {
            SaveToFile(policy, fileName, null);
        }

        public static void SaveToFile(AuthorizationPolicy policy, string fileName, Encoding encoding) {
            if(fileName == null)
                throw ExceptionHelper.GetArgumentNullException("fileName");

            // A null encoding falls back to UTF-8, and the same encoding is named in the
            // declaration written by InitializeXmlTextWriter.
            if(encoding == null)
                encoding = Encoding.UTF8;

            XmlTextWriter writer = new XmlTextWriter(fileName, encoding);
            try {
                AuthorizationPolicyLoader loader = new AuthorizationPolicyLoader();
                loader.InitializeXmlTextWriter(writer, encoding);
                loader.Save(policy, writer);
            }
            finally {
                // Closing in finally releases the file even when Save throws part way through.
                writer.Close();
            }
        }

        void Save(AuthorizationPolicy policy, XmlTextWriter writer) {
            if(policy == null)
                throw ExceptionHelper.GetArgumentNullException("policy");
            if(writer == null)
                throw ExceptionHelper.GetArgumentNullException("writer");

            // Two XML comments head the output: the loader's assembly-qualified type name, and the
            // machine name with the local time in invariant format.
            writer.WriteComment(ResHelper.GetString("Info_Loader_GeneratedBy", GetType().AssemblyQualifiedName));
            writer.WriteComment(ResHelper.GetString("Info_Loader_GeneratedOn", Environment.MachineName, DateTime.Now.ToString(CultureInfo.InvariantCulture)));

            // The root element is left open (last argument false) so that the currentState
            // attribute and all child elements can still be written inside it.
            WriteNamedObject(policy, XmlElementNames.AuthorizationPolicy, writer, GetAuthorizationPolicyTypeAliases(), false);

            // Attributes can still be added here because nothing has yet been written inside the
            // open root element.
            if(policy.CurrentState != null)
                writer.WriteAttributeString("currentState", policy.CurrentState.Id);

            // Sections are written roles first, then states; the load order differs, which is fine
            // because loading selects each kind by element name.
            writer.WriteComment("Roles");
            foreach(Role role in policy.Roles)
                WriteNamedObject(role, XmlElementNames.Role, writer, GetRoleTypeAliases(), true);

            writer.WriteComment("States");
            foreach(State state in policy.States)
                WriteNamedObject(state, XmlElementNames.State, writer, GetStateTypeAliases(), true);

            writer.WriteComment("Actions");
            foreach(Model.Action action in policy.Actions)
                WriteNamedObject(action, XmlElementNames.Action, writer, GetActionTypeAliases(), true);

            writer.WriteComment("Properties");
            foreach(Property property in policy.Properties)
                WriteNamedObject(property, XmlElementNames.Property, writer, GetPropertyTypeAliases(), true);

            writer.WriteComment("Action authorization rules");
            foreach(ActionRule rule in policy.ActionRules)
                WriteActionRule(rule, writer);

            writer.WriteComment("Property authorization rules");
            foreach(PropertyRule rule in policy.PropertyRules)
                WritePropertyRule(rule, writer);

            // Closes the root element left open by the first WriteNamedObject call.
            writer.WriteEndElement();
        }

        void InitializeXmlTextWriter(XmlTextWriter xmlWriter, Encoding encoding) {
            xmlWriter.IndentChar = '\t';
            xmlWriter.Indentation = 1;
            xmlWriter.Formatting = Formatting.Indented;

            if(encoding != null)
                xmlWriter.WriteProcessingInstruction("xml", string.Format("version=\"1.0\" encoding=\"{0}\"", encoding.BodyName));
        }

        /// <summary>
        /// Writes id always, and name and description only when non-empty. Then it writes the type
        /// attribute and the remaining serializable properties; the three names are excluded so
        /// they are not written twice.
        /// </summary>
        void WriteNamedObject(NamedObjectBase namedObject, string elementName, XmlTextWriter writer, Hashtable typeAliases, bool writeEndElement) {
            writer.WriteStartElement(elementName);
            writer.WriteAttributeString("id", namedObject.Id);
            if(namedObject.Name.Length > 0)
                writer.WriteAttributeString("name", namedObject.Name);
            if(namedObject.Description.Length > 0)
                writer.WriteAttributeString("description", namedObject.Description);

            // An object of exactly the default type resolves to the "" alias, so no type attribute
            // is written and loading falls back to the default type.
            string objectTypeName = ResolveAliasedTypeName(namedObject.GetType(), typeAliases);
            if(objectTypeName.Length > 0)
                writer.WriteAttributeString("type", objectTypeName);

            WriteObjectProperties(writer, namedObject, new string[] { "id", "name", "description" });
            if(writeEndElement)
                writer.WriteEndElement();
        }

        void WriteActionRule(ActionRule rule, XmlTextWriter writer) {
            writer.WriteStartElement(XmlElementNames.ActionRule);
            // The referenced objects are stored by id only; on load these ids are looked up again
            // in the policy's collections.
            writer.WriteAttributeString("action", rule.Action.Id);
            writer.WriteAttributeString("role", rule.Role.Id);
            writer.WriteAttributeString("state", rule.State.Id);
            writer.WriteAttributeString("targetState", rule.TargetState.Id);
            // bool.ToString gives "True" or "False", which Convert.ChangeType parses back when
            // isEnabled is applied as a settable property on load.
            writer.WriteAttributeString("isEnabled", rule.IsEnabled.ToString());

            string ruleTypeName = ResolveAliasedTypeName(rule.GetType(), GetActionRuleTypeAliases());
            if(ruleTypeName.Length > 0)
                writer.WriteAttributeString("type", ruleTypeName);

            // Excluded names match property names case-insensitively through the hashtable, so
            // "action" also skips a property called Action.
            WriteObjectProperties(writer, rule, new string[] {"action", "role", "state", "targetState", "isEnabled"});
            writer.WriteEndElement();
        }

        /// <summary>
        /// Writes each readable property that is not excluded, passes IsPropertySerializableCore
        /// and is not null, as an attribute of the current element.
        /// </summary>
        void WriteObjectProperties(XmlTextWriter writer, object obj, string[] excludedProps) {
            Hashtable excludedPropsHash = CreateHashtable(excludedProps);
            PropertyDescriptorCollection col = TypeDescriptor.GetProperties(obj);
            foreach(PropertyDescriptor pd in col) {
                if(excludedPropsHash.ContainsKey(pd.Name))
                    continue;
                if(IsPropertySerializableCore(pd) == false)
                    continue;

                object value = pd.GetValue(obj);
                if(value == null)
                    continue;

                // Lower-cases only the first letter: a property MaxCount becomes attribute
                // "maxCount", which InitializeSettableProperties finds again by case-insensitive
                // name.
                string propName = pd.Name.Substring(0, 1).ToLower() + pd.Name.Substring(1);
                // Invariant culture keeps numbers and dates readable regardless of the machine's
                // culture, matching the invariant parsing in ChangeType.
                string propValue = Convert.ToString(value, CultureInfo.InvariantCulture);
                if(propValue != null)
                    writer.WriteAttributeString(propName, propValue);
            }
        }

        void WritePropertyRule(PropertyRule rule, XmlTextWriter writer) {
            writer.WriteStartElement(XmlElementNames.PropertyRule);
            writer.WriteAttributeString("property", rule.Property.Id);
            writer.WriteAttributeString("role", rule.Role.Id);
            writer.WriteAttributeString("state", rule.State.Id);
            // isVisible and isEnabled are not constructor arguments on load; they come back
            // through the settable-property path.
            writer.WriteAttributeString("isVisible", rule.IsVisible.ToString());
            writer.WriteAttributeString("isEnabled", rule.IsEnabled.ToString());

            string ruleTypeName = ResolveAliasedTypeName(rule.GetType(), GetPropertyRuleTypeAliases());
            if(ruleTypeName.Length > 0)
                writer.WriteAttributeString("type", ruleTypeName);

            WriteObjectProperties(writer, rule, new string[] {"property", "role", "state", "isVisible", "isEnabled"});
            writer.WriteEndElement();
        }

        /// <summary>
        /// Reverse alias lookup: if the assembly-qualified name matches an alias value, ignoring
        /// case, the short key is returned; for example WindowsRole gives "windows". Otherwise the
        /// full assembly-qualified name is written.
        /// </summary>
        string ResolveAliasedTypeName(Type type, Hashtable typeAliases) {
            string typeName = type.AssemblyQualifiedName;
            foreach(DictionaryEntry entry in typeAliases) {
                if(string.Compare(typeName, (string)entry.Value, true) == 0)
                    return (string)entry.Key;
            }
            return typeName;
        }

        ActionRule LoadActionRule(XmlNode node, AuthorizationPolicy policy) {
            // Attribute names in the order of the ActionRule constructor's parameters (action,
            // role, state, target state); the value array below follows the same indexes.
            string[] ctorArgNames = new string[] {"action", "role", "state", "targetState"};
            object[] ctorArgValues = GetNodeAttributeValues(node, ctorArgNames);
            ctorArgValues[0] = policy.Actions.LookupItemById((string)ctorArgValues[0], false);
            ctorArgValues[1] = policy.Roles.LookupItemById((string)ctorArgValues[1], false);
            ctorArgValues[2] = policy.States.LookupItemById((string)ctorArgValues[2], false);
            ctorArgValues[3] = policy.States.LookupItemById((string)ctorArgValues[3], false);

            // When an id is missing or unknown and the policy has exactly one candidate, that one
            // is used; for example, a policy with a single role accepts rules with no role
            // attribute.
            if(ctorArgValues[0] == null && policy.Actions.Count == 1)
                ctorArgValues[0] = policy.Actions[0];
            if(ctorArgValues[1] == null && policy.Roles.Count == 1)
                ctorArgValues[1] = policy.Roles[0];
            if(ctorArgValues[2] == null && policy.States.Count == 1)
                ctorArgValues[2] = policy.States[0];
            // A missing target state means the action leaves the state unchanged, so it is set to
            // the resolved source state.
            if(ctorArgValues[3] == null)
                ctorArgValues[3] = ctorArgValues[2];

            // Any reference still unresolved after the defaults is reported by its attribute name
            // as a required attribute.
            for(int i=0; i < ctorArgNames.Length; i++) {
                if(ctorArgValues[i] == null)
                    throw ExceptionHelper.GetXmlAttributeRequiredException(ctorArgNames[i], XmlElementNames.ActionRule);
            }

            string ruleTypeName = ResolveType(node, typeof(ActionRule), GetActionRuleTypeAliases());
            // The constructor attributes are excluded; isEnabled, type and any other attributes
            // become settable properties.
            Hashtable properties = GetSettableProperties(node, ctorArgNames);
            return (ActionRule)CreateInstance(typeof(ActionRule), ruleTypeName,
                new Type[] {typeof(Model.Action), typeof(Role), typeof(State), typeof(State)},
                ctorArgValues,
                properties);
        }

        /// <summary>
        /// Mirrors LoadActionRule with three constructor arguments and no target state; the
        /// single-candidate defaults apply the same way.
        /// </summary>
        PropertyRule LoadPropertyRule(XmlNode node, AuthorizationPolicy policy) {
            string[] ctorArgNames = new string[] {"property", "role", "state"};
            object[] ctorArgValues = GetNodeAttributeValues(node, ctorArgNames);
            ctorArgValues[0] = policy.Properties.LookupItemById((string)ctorArgValues[0], false);
            ctorArgValues[1] = policy.Roles.LookupItemById((string)ctorArgValues[1], false);
            ctorArgValues[2] = policy.States.LookupItemById((string)ctorArgValues[2], false);

            if(ctorArgValues[0] == null && policy.Properties.Count == 1)
                ctorArgValues[0] = policy.Properties[0];
            if(ctorArgValues[1] == null && policy.Roles.Count == 1)
                ctorArgValues[1] = policy.Roles[0];
            if(ctorArgValues[2] == null && policy.States.Count == 1)
                ctorArgValues[2] = policy.States[0];

            for(int i=0; i < ctorArgNames.Length; i++) {
                if(ctorArgValues[i] == null)
                    throw ExceptionHelper.GetXmlAttributeRequiredException(ctorArgNames[i], XmlElementNames.PropertyRule);
            }

            string ruleTypeName = ResolveType(node, typeof(PropertyRule), GetPropertyRuleTypeAliases());
            Hashtable properties = GetSettableProperties(node, ctorArgNames);
            return (PropertyRule)CreateInstance(typeof(PropertyRule), ruleTypeName,
                new Type[] {typeof(Property), typeof(Role), typeof(State)},
                ctorArgValues,
                properties);
        }

        /// <summary>
        /// The root is built like any named object: optional type attribute, "id" passed to a
        /// string constructor, and other attributes set as properties.
        /// </summary>
        AuthorizationPolicy LoadAuthorizationPolicyNode(XmlNode node) {
            return (AuthorizationPolicy) LoadObject(node,
                typeof(AuthorizationPolicy),
                GetAuthorizationPolicyTypeAliases(),
                new Type[] {typeof(string)},
                new string[] {"id"});
        }

        NamedObjectBase LoadNamedObjectNode(XmlNode node, Type defaultType, Hashtable objectTypeAliases) {
            return (NamedObjectBase) LoadObject(node,
                defaultType,
                objectTypeAliases,
                new Type[] {typeof(string)},
                new string[] {"id"});
        }

        Hashtable GetAuthorizationPolicyTypeAliases() {
            return GetDefaultTypeAliases(typeof(AuthorizationPolicy));
        }

        Hashtable GetStateTypeAliases() {
            return GetDefaultTypeAliases(typeof(State));
        }

        Hashtable GetRoleTypeAliases() {
            Hashtable typeAliases = GetDefaultTypeAliases(typeof(Role));
            // Besides the default "" entry, roles accept the short names "windows" and "comPlus";
            // these are matched case-insensitively when reading.
            typeAliases.Add("windows", typeof(WindowsRole).AssemblyQualifiedName);
            typeAliases.Add("comPlus", typeof(ComPlusRole).AssemblyQualifiedName);
            return typeAliases;
        }

        Hashtable GetActionTypeAliases() {
            return GetDefaultTypeAliases(typeof(Model.Action));
        }

        Hashtable GetPropertyTypeAliases() {
            return GetDefaultTypeAliases(typeof(Property));
        }

        Hashtable GetActionRuleTypeAliases() {
            return GetDefaultTypeAliases(typeof(ActionRule));
        }

        Hashtable GetPropertyRuleTypeAliases() {
            return GetDefaultTypeAliases(typeof(PropertyRule));
        }

        /// <summary>
        /// Each call builds a new table, so callers can add entries without touching another call's
        /// aliases. The "" key stands for "no type attribute" when writing, and an explicit type=""
        /// reads back as the default type.
        /// </summary>
        Hashtable GetDefaultTypeAliases(Type defaultType) {
            Hashtable typeAliases = CreateHashtable();
            typeAliases.Add("", defaultType.AssemblyQualifiedName);
            return typeAliases;
        }

        object LoadObject(XmlNode node, Type defaultType, Hashtable typeAliases, Type[] ctorArgTypes, string[] ctorArgAttrNames) {
            //
            // Load the constructor argument values
            //
            string typeName = ResolveType(node, defaultType, typeAliases);
            // Missing attributes leave null at their index; ChangeType passes null through, so the
            // constructor gets null for an absent id.
            object[] ctorValues = GetNodeAttributeValues(node, ctorArgAttrNames);
            for(int i=0; i < ctorArgTypes.Length; i++)
                ctorValues[i] = ChangeType(ctorValues[i], ctorArgTypes[i]);

            // Excluding the constructor attributes stops them from also being applied as
            // properties; for named objects, "name" and "description" arrive here.
            Hashtable properties = GetSettableProperties(node, ctorArgAttrNames);
            return CreateInstance(defaultType, typeName, ctorArgTypes, ctorValues, properties);
        }

        Hashtable GetSettableProperties(XmlNode node, string[] excludedAttrNames) {
            Debug.Assert(node != null);
            Debug.Assert(excludedAttrNames != null);

            Hashtable excludedAttrs = CreateHashtable(excludedAttrNames);
            Hashtable properties = CreateHashtable();

            if(node.Attributes == null)
                return properties;

            // Attribute names are unique within an element in well-formed XML, so Add does not
            // meet a duplicate key here.
            foreach(XmlAttribute attr in node.Attributes) {
                if(excludedAttrs.ContainsKey(attr.Name) == false)
                    properties.Add(attr.Name, attr.Value);
            }
            return properties;
        }

        void InitializeSettableProperties(object instance, Hashtable properties) {
            Debug.Assert(instance != null);
            Debug.Assert(properties != null);

            PropertyDescriptorCollection col = TypeDescriptor.GetProperties(instance);
            foreach(string propertyName in properties.Keys) {
                // Lookup ignores case; attributes with no matching writable, serializable property
                // are skipped without error.
                PropertyDescriptor pd = col.Find(propertyName, true);
                if(pd != null && !pd.IsReadOnly && IsPropertySerializableCore(pd)) {
                    // The attribute text is converted to the property's type first; a value that
                    // cannot be parsed throws and stops the whole load.
                    object propertyValue = ChangeType(properties[propertyName], pd.PropertyType);
                    pd.SetValue(instance, propertyValue);
                }
            }
        }

        bool IsPropertySerializableCore(PropertyDescriptor pd) {
            Debug.Assert(pd != null);

            if(pd == null)
                return false;

            // An explicit SerializablePropertyAttribute decides in either direction, overriding
            // the type test below.
            SerializablePropertyAttribute attr = pd.Attributes[typeof(SerializablePropertyAttribute)] as SerializablePropertyAttribute;
            if(attr != null)
                return attr.Serializable;

            // Without the attribute, only types that ChangeType can convert from a string qualify:
            // primitives, string, enums, DateTime, decimal and Guid.
            return (pd.PropertyType.IsPrimitive ||
                pd.PropertyType.Equals(typeof(string)) ||
                pd.PropertyType.IsEnum ||
                pd.PropertyType.Equals(typeof(DateTime)) ||
                pd.PropertyType.Equals(typeof(decimal)) ||
                pd.PropertyType.Equals(typeof(Guid)));
        }

        /// <summary>
        /// Returns values in the same order as attrNames, with null for each attribute that is
        /// absent.
        /// </summary>
        object[] GetNodeAttributeValues(XmlNode node, string[] attrNames) {
            object[] values = new object[attrNames.Length];
            if(node.Attributes == null)
                return values;

            for(int i=0; i < attrNames.Length; i++) {
                XmlAttribute attrib = (XmlAttribute)node.Attributes.GetNamedItem(attrNames[i]);
                if(attrib != null) {
                    values[i] = attrib.Value;
                }
            }

            return values;
        }

        Hashtable CreateHashtable(string[] keys) {
            Hashtable hashtable = CreateHashtable();
            if(keys != null) {
                // Keys map to themselves; callers use only ContainsKey. A duplicate name in keys
                // would throw from Add.
                foreach(string key in keys)
                    hashtable.Add(key, key);
            }
            return hashtable;
        }

        /// <summary>
        /// A type attribute is first looked up as an alias, ignoring case, and otherwise used as a
        /// literal type name; with no attribute, the default type is used.
        /// </summary>
        string ResolveType(XmlNode node, Type defaultType, Hashtable objectTypeAliases) {
            string typeName = defaultType.AssemblyQualifiedName;
            XmlAttribute attrib = null;
            if(node.Attributes != null)
                attrib = node.Attributes["type"];

            if(attrib != null) {
                typeName = (string)objectTypeAliases[attrib.Value];
                if(typeName == null)
                    typeName = attrib.Value;
            }
            Debug.Assert(typeName != null);
            return typeName;
        }

        Hashtable CreateHashtable() {
            // All tables here ignore case, so aliases, excluded names and attribute keys match
            // regardless of capitalization.
            return new Hashtable(new CaseInsensitiveHashCodeProvider(), new CaseInsensitiveComparer());
        }

        object CreateInstance(Type baseType, string typeName, Type[] ctorArgTypes, object[] ctorArgValues, Hashtable properties) {
            Debug.Assert(baseType != null);
            Debug.Assert(typeName != null);
            Debug.Assert(ctorArgTypes != null);
            Debug.Assert(ctorArgValues != null);
            Debug.Assert(properties != null);

            string assemblyName = "";
            int commaSepPos = typeName.IndexOf(',');
            if(commaSepPos > 0) {
                assemblyName = typeName.Substring(commaSepPos+1).Trim();
                typeName = typeName.Substring(0, commaSepPos).Trim();
            }

            PolicyLoaderContext context = new PolicyLoaderContext(baseType, assemblyName, typeName, ctorArgTypes, ctorArgValues, properties, null);
            // Read once into a local so one call uses the same resolver throughout even if
            // TypeResolver is set meanwhile.
            IPolicyLoaderTypeResolver resolver = _resolver;
            object instance = null;
            try {
                if(resolver != null)
                    instance = resolver.CreateInstance(context);

                // The built-in path runs only if there is no resolver or the resolver returned
                // null; if the resolver throws, this is skipped.
                if(instance == null)
                    instance = CreateInstanceCore(context);
            }
            catch(Exception ex) {
                // With no resolver the error propagates unchanged; with one, it is recorded on the
                // context and the fallback below gets a chance.
                if(resolver == null)
                    throw;

                context.SetException(ex);
            }

            if(instance == null && resolver != null)
                instance = resolver.CreateFallbackInstance(context);

            if(instance == null)
                throw new InvalidOperationException(ResHelper.GetString("Err_CannotCreateInstance", context.AssemblyQualifiedTypeName));

            // Properties are set between BeginInit and EndInit, so an object implementing
            // ISupportInitialize can defer validation until all values are in.
            ISupportInitialize initObj = instance as ISupportInitialize;
            if(initObj != null)
                initObj.BeginInit();

            // Uses the property values carried on the context, the same object the resolver was
            // given.
            InitializeSettableProperties(instance, context.PropertyValues);

            if(initObj != null)
                initObj.EndInit();

            return instance;
        }

        object ChangeType(object value, Type type) {
            if(value == null || type == null)
                return value;

            // Enum names are parsed ignoring case, so "readonly" matches a member ReadOnly.
            if(type.IsEnum && value is string)
                return Enum.Parse(type, (string)value, true);

            if(type.Equals(typeof(Guid)) && value is string)
                return new Guid((string)value);

            // Anything else goes through Convert.ChangeType with invariant culture; for example
            // "3.5" becomes a double 3.5 on any machine.
            return Convert.ChangeType(value, type, CultureInfo.InvariantCulture);
        }

        object CreateInstanceCore(PolicyLoaderContext context) {
            Debug.Assert(context != null);

            Type type = null;
            if(context.AssemblyName.Length > 0) {
                // Both lookups throw if the type is not found and match its name ignoring case.
                type = Assembly.Load(context.AssemblyName).GetType(context.TypeName, true, true);
            }
            else {
                // Without an assembly name, Type.GetType searches only the currently executing
                // assembly and mscorlib, so types from other assemblies need an assembly-qualified
                // name or alias.
                type = Type.GetType(context.TypeName, true, true);
            }

            // Only the model type expected here or a type derived from it is built.
            if(!context.BaseType.IsAssignableFrom(type))
                throw ExceptionHelper.GetInvalidCastException(context.BaseType, type);

            // Needs a public constructor whose parameters match the given types exactly, for
            // example (string) for named objects or (Action, Role, State, State) for action rules.
            ConstructorInfo ctor = type.GetConstructor(context.ConstructorArgumentTypes);
            if(ctor == null)
                throw new AmbiguousMatchException(ResHelper.GetString("Err_NoRequiredConstructor", type.AssemblyQualifiedName));

            // Argument values are passed in the same order as the types used to find the
            // constructor.
            return ctor.Invoke(context.ConstructorArgumentValues);
        }
    }
}
