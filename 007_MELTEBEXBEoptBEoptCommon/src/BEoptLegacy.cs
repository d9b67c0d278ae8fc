/*
 * These are plain data holders for migrating options: an option type with its property-type
 * lookups, an option with its properties and EcoProps, a property with its value and possible
 * values, and one saved property value. Each constructor sets the identity fields and creates
 * empty collections, so the collections are never null and callers fill them afterwards. Apart
 * from the few public setters and SetValue, instances are not changed after construction.
 */
using System.Collections.Generic;

namespace MELTEBEX.BEopt.BEoptCommon
{
    public class MigrationOptionType
    {
        public int ID { get; private set; }
        public string Name { get; private set; }
        public string XmlName { get; private set; }

        /// <summary>
        /// Both dictionaries are keyed by property type ID. They start empty and this class never
        /// fills them.
        /// </summary>
        public IDictionary<int, string> PhysicalPropertyTypeNonEditableValues { get; private set; }
        public IDictionary<int, bool> PhysicalPropertyTypeIsEditable { get; private set; }

        /// <summary>
        /// The list of property type IDs that belong to this option type. It starts empty.
        /// </summary>
        public IList<int> PhysicalPropertyTypeIDs { get; private set; }

        public MigrationOptionType(int id, string name, string xmlName)
        {
            this.ID = id;
            this.Name = name;
            this.XmlName = xmlName;

            PhysicalPropertyTypeNonEditableValues = new Dictionary<int, string>();
            PhysicalPropertyTypeIsEditable = new Dictionary<int, bool>();

            PhysicalPropertyTypeIDs = new List<int>();
        }
    }

    public class MigrationOption
    {
        public System.Guid ID { get; private set; }
        public string Name { get; private set; }
        /// <summary>
        /// TypeID and TypeName have public setters, unlike the other identity fields, so an option
        /// can be given another type after it is built.
        /// </summary>
        public int TypeID { get; set; }
        public string TypeName { get; set; }
        public int CatID { get; private set; }
        public string CatName { get; private set; }
        public int DefaultOptionTypeID { get; private set; }

        /// <summary>
        /// Props and EcoProps start empty, and callers add to them after construction.
        /// </summary>
        public IList<MigrationProperty> Props { get; private set; }

        public IList<MigrationEcoProp> EcoProps { get; private set; }

        public MigrationOption(System.Guid id, string name, int typeID, string typeName, int catID, string catName, int defaultOptionTypeID)
        {
            this.ID = id;
            this.Name = name;
            this.TypeID = typeID;
            this.TypeName = typeName;
            this.CatID = catID;
            this.CatName = catName;
            this.DefaultOptionTypeID = defaultOptionTypeID;

            this.Props = new List<MigrationProperty>();
            this.EcoProps = new List<MigrationEcoProp>();
        }
    }

    public class MigrationProperty
    {
        public System.Guid ID { get; private set; }
        public string Name { get; private set; }
        public string Units { get; private set; }
        public int DisplayOrder { get; private set; }
        public string Value { get; private set; }
        public int TypeID { get; private set; }
        public string Definition { get; private set; }
        public string XmlName { get; private set; }

        /// <summary>
        /// Starts empty, and callers add the allowed values after construction.
        /// </summary>
        public IList<string> PossibleValues { get; private set; }

        public MigrationProperty(System.Guid id, string name, string units, int displayOrder, string value, int typeID, string definition, string xmlName)
        {
            this.ID = id;
            this.Name = name;
            this.Units = units;
            this.DisplayOrder = displayOrder;
            this.Value = value;
            this.TypeID = typeID;
            this.Definition = definition;
            this.XmlName = xmlName;

            this.PossibleValues = new List<string>();
        }

        /// <summary>
        /// This is the only way to change Value after construction, because its setter is private.
        /// </summary>
        public void SetValue(string val)
        {
            Value = val;
        }
    }

    /// <summary>
    /// Holds one stored value for a property type within an option and option type. Value stays
    /// writable so it can be replaced in place.
    /// </summary>
    internal class MigrationSavedPropValue
    {
        internal System.Guid OptID { get; private set; }
        internal int OptTypeID { get; private set; }
        internal int PropTypeID { get; private set; }
        internal string Value { get; set; }

        internal MigrationSavedPropValue(System.Guid optID, int optTypeID, int propTypeID, string value)
        {
            this.OptID = optID;
            this.OptTypeID = optTypeID;
            this.PropTypeID = propTypeID;
            this.Value = value;
        }
    }
}
