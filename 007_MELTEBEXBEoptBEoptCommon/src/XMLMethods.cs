/*
 * Validates physical property values by building a whole bldgdesc XML document and checking it
 * against bldgdesc.xsd in the modeling directory. The static constructor loads that schema and
 * caches each category's ID and XML name from the local library database.
 * ValidatePhysicalPropertyValues first reloads the property types of the category being edited. It
 * writes that category from the caller's values and every other category from its default option's
 * stored values, then reads the document with schema validation turned on. XMLSchemaErrorHandler
 * turns errors about the current property into a message in the static PropertyValidationErrors,
 * which is returned. All this state is static and shared between calls.
 */
using System;
using System.Data.SQLite;
using System.IO;
using System.Linq;
using System.Collections.Generic;
using System.Xml;
using System.Xml.Schema;
using System.Xml.XPath;
using MELTEBEX.BEopt.BEoptCommon.Properties;

namespace MELTEBEX.BEopt.BEoptCommon
{
    public class XMLMethods
    {
        #region Property Validation
        /// <summary>
        /// Cleared by ReInitialize and set by XMLSchemaErrorHandler. Each matching error replaces
        /// the earlier text, so at most one message is held.
        /// </summary>
        public static string PropertyValidationErrors { get; private set; }
        public static string OptionValidationXSDPath { get; private set; }
        public static XmlDocument OptionValidationXSD { get; private set; }

        /// <summary>
        /// Maps each property type's XML name to its Definition text for the current category.
        /// ReInitialize fills it.
        /// </summary>
        private static IDictionary<string, string> PropTypeList = new Dictionary<string, string>();
        /// <summary>
        /// Category ID to XML name, read once in the static constructor. Validation uses it when
        /// not migrating.
        /// </summary>
        private static IDictionary<int, string> CategoryList = new Dictionary<int, string>();
        private static XmlNamespaceManager nsMgr;
        /// <summary>
        /// These two are set for each validation so that the schema handler knows which property's
        /// errors to report and what to call it.
        /// </summary>
        private static string CurrentPropertyXmlName = string.Empty;
        private static string CurrentPropertyName = string.Empty;

        static XMLMethods()
        {
            OptionValidationXSDPath = Path.Combine(
                Path.Combine(ApplicationInfo.StartupPath, Settings.Default.ModelingDirectory),
                "bldgdesc.xsd");
            OptionValidationXSD = new XmlDocument();
            OptionValidationXSD.Load(OptionValidationXSDPath);

            // Because this runs in the static constructor, the first use of any member needs both
            // the schema file and the library database.
            using (SQLiteConnection conn = new SQLiteConnection())
            {
                using (SQLiteCommand cmd = new SQLiteCommand(conn))
                {
                    conn.ConnectionString = DBManagement.LocalLibraryDBConnectionString;

                    cmd.CommandText = @"SELECT C.CategoryID, C.xmlName FROM Category C JOIN CategoryGroup G ON C.CategoryGroupID = G.CategoryGroupID ORDER BY G.DisplayOrder, C.DisplayOrder;";

                    conn.Open();

                    using (SQLiteDataReader r = cmd.ExecuteReader())
                    {
                        if (r.HasRows)
                        {
                            while (r.Read())
                            {
                                CategoryList.Add(r.GetInt32(0), r.GetString(1));
                            }
                        }
                    }

                    conn.Close();
                }
            }

            System.GC.Collect();
        }

        /// <summary>
        /// cmd must be on an open connection. Its text and parameters are overwritten and its
        /// parameters are left cleared.
        /// </summary>
        public static void ReInitialize(SQLiteCommand cmd, int CategoryID)
        {
            // Clear errors
            PropertyValidationErrors = string.Empty;

            // Clear prop type lists
            PropTypeList.Clear();

            // Set up command for property types
            cmd.Parameters.Clear();
            cmd.CommandText = @"SELECT xmlName, Definition FROM PhysicalPropertyType WHERE CategoryID = @CategoryID ORDER BY DisplayOrder;";
            cmd.Parameters.Add(new SQLiteParameter("@CategoryID", CategoryID));

            using (SQLiteDataReader r = cmd.ExecuteReader())
            {
                if (r.HasRows)
                {
                    while (r.Read())
                    {
                        // Add throws if two property types in the category share an xmlName.
                        PropTypeList.Add(r.GetString(0), r.GetString(1));
                    }
                }
            }

            cmd.Parameters.Clear();
        }

        /// <summary>
        /// Builds one category element, such as
        /// &lt;cat&gt;&lt;optType&gt;&lt;prop&gt;5&lt;/prop&gt;&lt;/optType&gt;&lt;/cat&gt;. The
        /// element names come straight from the arguments.
        /// </summary>
        public static string GenerateOptionXML(string CategoryXMLName, IList<Tuple<string, string>> properties, string optionTypeXMLName, bool CategoryIsVisible)
        {
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(String.Format(@"<{0} />", CategoryXMLName));
            XmlNode root = doc.DocumentElement;
            
            if (!CategoryIsVisible)
            {
                XmlElement nameElem = doc.CreateElement("none");
                root.AppendChild(nameElem);
            }
            else if(!string.IsNullOrEmpty(optionTypeXMLName))
            {
                XmlElement optTypeElem = doc.CreateElement(optionTypeXMLName);
                root.AppendChild(optTypeElem);

                foreach (Tuple<string, string> p in properties)
                {
                    // Null values and "NA" in any letter case are left out entirely.
                    if (p.Item2 != null && p.Item2.ToUpper() != "NA")
                    {
                        XmlElement valElem = doc.CreateElement(p.Item1);

                        var vals = p.Item2.Split(',');
                        // Twelve or more comma-separated parts become trimmed <item> children, so
                        // "1,2,...,12" gives twelve items. Shorter values, including "a,b", stay
                        // as one text node.
                        if (vals.Count() >= 12)
                        {
                            foreach (string val in vals)
                            {
                                XmlElement childNode = doc.CreateElement("item");
                                childNode.InnerText = val.Trim();
                                valElem.AppendChild(childNode);
                            }
                        }
                        else
                        {
                            // Only single values are lowercased, for example "True" becomes
                            // "true". List items keep their case.
                            valElem.InnerText = p.Item2.ToLower();
                        }

                        optTypeElem.AppendChild(valElem);
                    }
                }
            }

            using (StringWriter sw = new StringWriter())
            {
                using (XmlReader reader = new XmlNodeReader(doc))
                {
                    // The document has no XML declaration, so the result is just the indented
                    // element with two-space indentation.
                    XmlTextWriter tx = new XmlTextWriter(sw) { Formatting = Formatting.Indented, Indentation = 2, IndentChar = ' ' };
                    tx.WriteNode(reader, true);

                    return sw.ToString();
                }
            }
        }

        /// <summary>
        /// Returns the error text, or an empty string if nothing about the current property failed.
        /// cmd must be on an open connection, and its text and parameters are overwritten.
        /// </summary>
        public static string ValidatePhysicalPropertyValues(int CatID, string OptTypeXmlName, IList<Tuple<string, string>> props,
            string PropTypeXmlName, string PropTypeName, SQLiteCommand cmd, bool IsMigration = false)
        {
            string retString = string.Empty;
            string sOptTypeXmlName = string.Empty;

            IList<Tuple<string, string>> properties = new List<Tuple<string, string>>();
            IDictionary<int, string> categoryList = new Dictionary<int, string>();

            // Clear errors and re-init list of property types
            ReInitialize(cmd, CatID);
            // Set after ReInitialize and read by XMLSchemaErrorHandler, which runs during the read
            // below.
            CurrentPropertyXmlName = PropTypeXmlName;
            CurrentPropertyName = PropTypeName;
            
            // Set up validation .xsd
            XmlReaderSettings settings = new XmlReaderSettings();
            settings.CloseInput = true;
            settings.ValidationEventHandler += new System.Xml.Schema.ValidationEventHandler(XMLSchemaErrorHandler);
            settings.ValidationType = ValidationType.Schema;
            settings.ConformanceLevel = ConformanceLevel.Fragment;
            settings.IgnoreWhitespace = true;

            // A null target namespace means the namespace is taken from the schema file itself.
            settings.Schemas.Add(null, OptionValidationXSDPath);
            settings.ValidationFlags = XmlSchemaValidationFlags.ProcessInlineSchema
                | XmlSchemaValidationFlags.ProcessSchemaLocation
                | XmlSchemaValidationFlags.ReportValidationWarnings
                | XmlSchemaValidationFlags.ProcessIdentityConstraints;

            // The root's version attribute is the running product version.
            retString =
                       "<?xml version=\"1.0\" encoding=\"utf-8\" ?>" + Environment.NewLine +
                       "<bldgdesc version='" + ApplicationInfo.GetProductVersion() + "'>";

            // Migration reads the categories through cmd, so they come from the database cmd is
            // connected to rather than from the cached library list.
            if (IsMigration)
            {
                cmd.CommandText = @"SELECT C.CategoryID, C.xmlName FROM Category C JOIN CategoryGroup G ON C.CategoryGroupID = G.CategoryGroupID ORDER BY G.DisplayOrder, C.DisplayOrder;";

                using (SQLiteDataReader r = cmd.ExecuteReader())
                {
                    if (r.HasRows)
                    {
                        while (r.Read())
                        {
                            categoryList.Add(r.GetInt32(0), r.GetString(1));
                        }
                    }
                }
            }
            else
            {
                categoryList = CategoryList;
            }
            
            foreach (KeyValuePair<int, string> c in categoryList)
            {
                // The edited category uses the caller's values and option type, and every other
                // category uses stored defaults.
                if (c.Key == CatID)
                {
                    // Current property category
                    properties.Clear();
                    foreach (Tuple<string, string> p in props)
                    {
                        properties.Add(Tuple.Create(p.Item1, p.Item2));
                    }

                    sOptTypeXmlName = OptTypeXmlName;
                }
                else
                {
                    // Not current property category
                    cmd.Parameters.Clear();
                    // Convert.ToString turns a null or DBNull result into an empty string, and
                    // GenerateOptionXML then writes that category as an empty element.
                    cmd.CommandText = @"SELECT OT.xmlName FROM Category C JOIN CategoryOptionType OT ON C.DefaultOptionTypeID = OT.CategoryOptionTypeID WHERE C.CategoryID = @CatID;";
                    cmd.Parameters.Add(new SQLiteParameter("@CatID", c.Key));
                    // optTypeName returns null if there are no option types (e.g., "ventilation")
                    sOptTypeXmlName = Convert.ToString(cmd.ExecuteScalar());

                    cmd.CommandText = @"SELECT PT.XmlName, P.PhysicalPropertyValue FROM PhysicalProperty P " +
                        "JOIN PhysicalPropertyType PT ON PT.PhysicalPropertyTypeID = P.PhysicalPropertyTypeID " +
                        "WHERE P.OptionGUID IN (SELECT MAX(OptionGUID) FROM Option O JOIN Category C ON O.CategoryOptionTypeID = C.DefaultOptionTypeID WHERE C.CategoryID = @CatID);";
                    properties.Clear();

                    using (SQLiteDataReader r = cmd.ExecuteReader())
                    {
                        if (r.HasRows)
                        {
                            while (r.Read())
                            {
                                properties.Add(Tuple.Create(r.GetString(0), r.GetString(1)));
                            }
                        }
                    }
                }

                // Validate current category
                retString += GenerateOptionXML(c.Value, properties, sOptTypeXmlName, true);
            }

            retString += "</bldgdesc>";

            using (StringReader stringReader = new StringReader(retString))
            {
                using (XmlReader reader = XmlReader.Create(stringReader, settings))
                {
                    nsMgr = new XmlNamespaceManager(reader.NameTable);
                    nsMgr.AddNamespace("xs", "http://www.w3.org/2001/XMLSchema");

                    // Reading to the end is what drives validation. Each schema error or warning
                    // calls XMLSchemaErrorHandler during this loop.
                    while (reader.Read()) { }

                    nsMgr = null;
                    return PropertyValidationErrors;
                }
            }
        }

        /// <summary>
        /// Takes the first two quoted names from the schema message. For a message shaped like "The
        /// 'r' element is invalid - The value 'abc' is invalid", xmlTag becomes "r" and xmlVal
        /// becomes "abc".
        /// </summary>
        public static void XMLSchemaErrorHandler(Object sender, ValidationEventArgs e)
        {
            string xmlTag = string.Empty;
            string xmlVal = string.Empty;

            if (e.Severity == XmlSeverityType.Error || e.Severity == XmlSeverityType.Warning)
            {
                xmlTag = e.Exception.Message;

                // First cleanup the line
                if (xmlTag.Contains("'"))
                {
                    xmlTag = xmlTag.Substring(xmlTag.IndexOf("'"));
                }

                if (xmlTag.Substring(0, 1) == "'")
                {
                    xmlTag = xmlTag.Substring(1);
                }

                if (xmlTag.Contains("'"))
                {
                    xmlVal = xmlTag.Substring(xmlTag.IndexOf("'"));

                    if (xmlVal.Substring(0, 1) == "'")
                    {
                        xmlVal = xmlVal.Substring(1);
                    }

                    if (xmlVal.Contains("'"))
                    {
                        xmlVal = xmlVal.Substring(xmlVal.IndexOf("'"));

                        if (xmlVal.Substring(0, 1) == "'")
                        {
                            xmlVal = xmlVal.Substring(1);
                        }

                        if (xmlVal.Contains("'"))
                        {
                            xmlVal = xmlVal.Substring(0, xmlVal.IndexOf("'")).Replace("'", string.Empty);
                        }
                    }

                    xmlTag = xmlTag.Substring(0, xmlTag.IndexOf("'")).Replace("'", string.Empty);
                }                

                // Errors about other elements are ignored. The names "hour" and "month" are also
                // treated as errors in the current property.
                if (xmlTag == CurrentPropertyXmlName || xmlTag == "hour" || xmlTag == "month")
                {
                    string info = string.Empty;

                    // The current property must be among those that ReInitialize loaded, or this
                    // lookup throws. If its Definition contains the restriction prefix, the text
                    // from that prefix onward is added after a blank line.
                    if (PropTypeList[CurrentPropertyXmlName].Contains(Resources.ValueRestrictionPrefix))
                    {
                        info = Environment.NewLine + Environment.NewLine + PropTypeList[CurrentPropertyXmlName].Substring(PropTypeList[CurrentPropertyXmlName].IndexOf(Resources.ValueRestrictionPrefix));                    
                    }

                    // Resetting here means only the last matching error in a document is reported.
                    PropertyValidationErrors = string.Empty;
                    // This message means the number of <item> children does not fit the schema, so
                    // it is reported as a wrong item count rather than a bad value.
                    if (e.Exception.Message.Contains("List of possible elements expected"))
                    {
                        PropertyValidationErrors += "Property '" + CurrentPropertyName + "' has an invalid number of items entered.";
                    }
                    else
                    {
                        PropertyValidationErrors += "Property '" + CurrentPropertyName + "' has an invalid value of '" + xmlVal + "'.";
                    }
                    PropertyValidationErrors += info;
                    PropertyValidationErrors += Environment.NewLine + Environment.NewLine;
                }
            }
        }
        #endregion
    }
}
