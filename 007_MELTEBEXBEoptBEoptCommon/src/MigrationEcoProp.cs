/*
 * Holds one property record whose ID, name, units, display order, type, definition and XML name
 * are set once at construction, while its string value can also be replaced later through
 * SetValue.
 */
using System;
using System.Data.SQLite;
using System.Xml.Serialization;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using NLog;
using NLog.Targets;
using System.Xml.Schema;
using Microsoft.Win32;

namespace MELTEBEX.BEopt.BEoptCommon
{
    public class MigrationEcoProp : Object
    {
        public Guid ID { get; private set; }
        public string Name { get; private set; }
        public string Units { get; private set; }
        public int DisplayOrder { get; private set; }
        /// <summary>
        /// Kept as a string whatever the TypeID; nothing here parses it or checks it against the
        /// type.
        /// </summary>
        public string Value { get; private set; }
        public int TypeID { get; private set; }
        public string Definition { get; private set; }
        public string XmlName { get; private set; }

        public MigrationEcoProp(Guid id, string name, string units, int displayOrder, string value, int typeID, string definition, string xmlName)
        {
            this.ID = id;
            this.Name = name;
            this.Units = units;
            this.DisplayOrder = displayOrder;
            this.Value = value;
            this.TypeID = typeID;
            this.Definition = definition;
            this.XmlName = xmlName;
        }

        /// <summary>
        /// Overwrites the value without validation, so null or empty strings are stored as given.
        /// </summary>
        public void SetValue(string val)
        {
            this.Value = val;
        }
    }
}
