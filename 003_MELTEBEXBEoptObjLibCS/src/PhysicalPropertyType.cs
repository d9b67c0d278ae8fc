using MELTEBEX.BEopt.BEoptCommon.Properties;
using MELTEBEX.BEopt.BEoptCommon;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Collections;

namespace MELTEBEX.BEopt.ObjLibCS
{
    /// <summary>
    /// <see cref="PhysicalPropertyType"/> provides you with details of what the physical property represents (display name, range of values, etc.). <br/>
    /// Use <see cref="PhysicalPropertyType"/> to access all things not directly relating to actual properties (more static, rarely user-edited properties like allowable properties
    /// and data types).
    /// </summary>
    public class PhysicalPropertyType 
    {
        #region Construtor
        private Category _category;
        private PropertyLinkingGroup _linkingGroup;

        public PhysicalPropertyType(int propertyTypeId, int categoryId, string name, string xml, string units, string definition,
            int linkingGroup, int displayOrder, string datatype,
            float? minInclude, float? minExclude, float? maxInclude, float? maxExclude)
        {
            PropertyTypeId = propertyTypeId;
            Name = name;
            CategoryId = categoryId;
            LinkingGroupId = linkingGroup;
            XmlName = xml;
            Units = units;
            Definition = definition;
            DisplayOrder = displayOrder;
            DataType = datatype;
            MinInclude = minInclude;
            MinExclude = minExclude;
            MaxInclude = maxInclude;
            MaxExclude = maxExclude;
            PossibleValues = new List<string>();
        }

        public override string ToString()
        {
            return string.Format("({0}, Units: {1})", Name, Units);
        }
        #endregion

        /// <summary>
        /// ID to identify the physical property type in a query against the library DB
        /// </summary>
        public int PropertyTypeId { get; set; }

        /// <summary>
        /// Id for the <see cref="Category"/> which this <see cref="PhysicalPropertyType"/> belongs to
        /// </summary>
        public int CategoryId { get; set; }

        /// <summary>
        /// <see cref="PropertyLinkingGroup"/> of which this <see cref="PhysicalPropertyType"/> is a member
        /// </summary>
        public int LinkingGroupId { get; set; }

        /// <summary>
        /// Property name shown in the combo box
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// Name when you export the building to an XML, which is also used to attach properties inside the XML to a
        /// an <see cref="Option"/> when you import a building. <br/>
        /// XmlName is also embedded in each choiceWorkBook_x_y.xls workbook in a hidden worksheet and used to create an
        /// optionProps.dat in each optionLib.xls workbook.
        /// </summary>
        public string XmlName { get; set; }

        /// <summary>
        /// <para>Units in which the physical property represents (e.g., ft, ft^2, deg)</para>
        /// <para>When you enter multiple values in the data property text box, you can enter a different unit on a per property basis.  
        /// That way you can enter a different unit on the fly rather than having to go through the wordy process of changing the overall settings.</para>
        /// </summary>
        public string Units { get; set; }

        /// <summary>
        /// Description within <see cref="Category"/> to aid user
        /// </summary>
        public string Definition { get; set; }

        /// <summary>
        /// <para>Data type of the physical property in DB representations. <br/>
        /// This is a SQL Server datatype string occasionally (varchar, bigint).  Rather than a string it's often a float</para>
        /// <para>Datatype carries not just the type of data (float || string) but also its known
        /// value range in the case of a string (e.g., varchar(5) - true/false value).  While every datatype row where
        /// datatype=varchar has a list of <see cref="PossibleValues"/> that are defined, only the booleans are restricted to this set</para>
        /// </summary>
        public string DataType { get; set; }

        /// <summary>
        /// This is sorting the properties in the TreeView
        /// </summary>
        public int DisplayOrder { get; set; }

        /// <summary>
        /// Minimum value verification range for a floating point data type. <br/>
        /// A floating point <see cref="PhysicalProperty"/> with a value less than the value of this property is invalid
        /// </summary>
        public float? MinInclude { get; set; }

        /// <summary>
        /// Minimum value verification range for a floating point data type. <br/>
        /// A floating point <see cref="PhysicalProperty"/> with a value less than or equal to the value of this property is invalid
        /// </summary>
        public float? MinExclude { get; set; }

        /// <summary>
        /// Maximum value verification range for a floating point data type. <br/>
        /// A floating point <see cref="PhysicalProperty"/> with a value greater than the value of this property is invalid
        /// </summary>
        public float? MaxInclude { get; set; }

        /// <summary>
        /// Maximum value verification range for a floating point data type. <br/>
        /// A floating point <see cref="PhysicalProperty"/> with a value greater than or equal to the value of this property is invalid
        /// </summary>
        public float? MaxExclude { get; set; }

        /// <summary>
        /// Valid possible values for the <see cref="PhysicalProperty"/> when the programmatic data type is a string
        /// </summary>
        public IList<String> PossibleValues { get; private set; }

        /// <summary>
        /// Possible String substitutions are populated from DB when they exist; otherwise empty list
        /// <para>For example, orientations for doors, windows, etc.let you pick between N, S, E, W, etc.</para>
        /// </summary>
        public IList<String> PossibleDropdownValues
        {
            get { return (IsStringDatatype || IsBooleanDatatype ? PossibleValues.Select(pv => pv).ToList() : new List<String>()); }
        }

        /// <summary>
        /// <see cref="PropertyLinkingGroup"/> of which this <see cref="PhysicalPropertyType"/> is a member
        /// </summary>
        public PropertyLinkingGroup LinkingGroup
        {
            get
            {
                if (_linkingGroup == null)
                    _linkingGroup = Category.LinkingGroups.Where(lg => lg.ID == LinkingGroupId).FirstOrDefault();
                return _linkingGroup;
            }
        }
        #region Helpers
        /// <summary>
        /// <see cref="Category"/> that physical property type belongs to. <br/>
        /// Categories include Location, Equipment, Geometry, various forms or Loads, etc.
        /// </summary>
        public Category Category
        {
            get
            {
                if (_category == null)
                    _category = BEoptProject.AllCategories.Where(c => c.ID == CategoryId).FirstOrDefault();
                return _category;
            }
        }

        /// <summary>
        /// Returns true if DataType is any version of a string used to enter schedule data, otherwise returns false.
        /// </summary>
        public bool IsScheduleDatatype
        {
            get
            {
                return DataType.ToUpper() == "VARCHAR(127)" ||
                        DataType.ToUpper() == "VARCHAR(255)" ||
                        DataType.ToUpper() == "VARCHAR(510)" || DataType.ToUpper() == "VARCHAR(8760)" ||
                        DataType.ToUpper() == "VARCHAR(8761)" || DataType.ToUpper() == "VARCHAR(MAX)";
            }
        }

        /// <summary>
        /// <para>Returns true if property type is a string</para>
        /// <para>There are two broad categories of restricted types that are registered in the DB:
        /// string lengths, and possible values.  If the datatype is a string, then no possible
        /// values are registered.  If it is a number (the spreadsheet often marks this as text),
        /// then possible values and/or a min/max might exist.  We are only applying ranges
        /// to numerical properties, which skips all strings</para>
        /// </summary>
        public bool IsStringDatatype
        {
            get
            {
                return (DataType.ToUpper() == "VARCHAR");
            }
        }

        /// <summary>
        /// Returns true if DataType requires the value of the <see cref="PhysicalProperty"/> to be true or false, otherwise returns false. <br/>
        /// </summary>
        public bool IsBooleanDatatype
        {
            get
            {
                return (DataType.ToUpper() == "VARCHAR(5)") ;
            }
        }
        #endregion
    }
}
