/*
 * Plain data holders with almost no logic. One bundles three SQL statement strings, and the others
 * carry rows of measure, level, group, dataset, option, property and display-order values keyed by
 * Guids. Most properties can be set only through the constructor. Name, Value, DisplayOrder,
 * Migrate and NewID stay writable so callers can change them later. The only logic is the filter
 * normalization in TempLevel and the NewID default in SelGroup.
 */
using System;

namespace MELTEBEX.BEopt.BEoptCommon
{
    /// <summary>
    /// Carries three SQL statement strings as one unit, set only through the constructor; nothing
    /// here runs them or fixes their order.
    /// </summary>
    public class DynamicComparisonSQL
    {
        public string RemoveNULLsSQLStatement { get; private set; }
        public string MainSQLStatement { get; private set; }
        public string RestoreNULLsSQLStatement { get; private set; }

        public DynamicComparisonSQL(string removeNULLsSQLStatement, string mainSQLStatement, string restoreNULLsSQLStatement)
        {
            RemoveNULLsSQLStatement = removeNULLsSQLStatement;
            MainSQLStatement = mainSQLStatement;
            RestoreNULLsSQLStatement = restoreNULLsSQLStatement;
        }
    }

    #region Temp Library Domain Objects
    // Used for Apply/Remove Measures considering master menus
    public class TempMeasure
    {
        public Guid BeforeOptionID { get; private set; }
        public Guid AfterOptionID { get; private set; }
        public int ActionID { get; private set; }

        public TempMeasure(Guid BeforeOpt, Guid AfterOpt, int action)
        {
            BeforeOptionID = BeforeOpt;
            AfterOptionID = AfterOpt;
            ActionID = action;
        }
    }
    // Used for Apply/Remove Measures considering master menus
    public class TempLevel
    {
        public Guid OptionID { get; private set; }
        public Int32 TypeID { get; private set; }
        public String LevelDate { get; private set; }
        public String HowClose { get; private set; }
        public Int32? FilterID { get; private set; }

        public TempLevel(Guid optionID, Int32 typeID, string levelDate, string howClose, Int32? filterID)
        {
            OptionID = optionID;
            TypeID = typeID;
            LevelDate = levelDate;
            HowClose = howClose;
            // Both null and -1 become null, so readers only need to test HasValue: -1 gives null,
            // while 7 stays 7.
            FilterID = (filterID ?? -1) == -1 ? (int?)null : filterID;
        }
    }

    /// <summary>
    /// ID is fixed at construction, while Name, Migrate and NewID can be changed afterwards by
    /// callers.
    /// </summary>
    public class SelGroup
    {
        public Guid ID { get; private set; }
        public string Name { get; set; }
        public bool Migrate { get; set; }
        public Guid NewID { get; set; }

        public SelGroup(Guid id, string name, bool migrate)
        {
            ID = id;
            Name = name;
            Migrate = migrate;
            // NewID starts equal to ID, so a group whose NewID is never reassigned shows no change
            // of identity when the two are compared.
            NewID = id;
        }
    }

    /// <summary>
    /// Pairs a fixed Guid with a name that callers may overwrite.
    /// </summary>
    public class TempDataset
    {
        public Guid ID { get; private set; }
        public string Name { get; set; }

        public TempDataset(Guid id, string name)
        {
            ID = id;
            Name = name;
        }
    }

    // Used for the Apply/Remove Measures considering master menus
    public class TempOption
    {
        public Guid ID { get; private set; }
        public int CatID { get; private set; }
        public int OptTypeID { get; private set; }
        public string Name { get; set; }
        public int DisplayOrder { get; private set; }
        public bool IsNewProjDefault { get; private set; }
        public bool IsRequired { get; private set; }
        public int MinOptTypeID { get; private set; }
        public int OptTypeCount { get; private set; }

        /// <summary>
        /// Every value is fixed here except Name, which callers may rename after construction.
        /// </summary>
        public TempOption(Guid id, int catID, int optTypeID, string name, int displayOrder, bool isNewProjDefault, bool isRequired, int minOptTypeID, int optTypeCount)
        {
            ID = id;
            Name = name;
            CatID = catID;
            OptTypeID = optTypeID;
            DisplayOrder = displayOrder;
            IsNewProjDefault = isNewProjDefault;
            IsRequired = isRequired;
            MinOptTypeID = minOptTypeID;
            OptTypeCount = optTypeCount;
        }
    }

    // Used for the Apply/Remove Measures considering master menus
    public class TempProp
    {
        public Guid ID { get; private set; }
        public string Value { get; set; }
        public int CategoryID { get; private set; }
        public Guid OptionID { get; private set; }
        public string OptTypeXML { get; private set; }
        public string PropTypeXML { get; private set; }
        public string Name { get; private set; }

        /// <summary>
        /// Only Value can change after construction; the identifying Guids, category, XML strings
        /// and name stay as given.
        /// </summary>
        public TempProp(Guid id, string value, int catID, Guid optID, string optTypeXML, string propTypeXML, string name)
        {
            ID = id;
            Value = value;
            CategoryID = catID;
            OptionID = optID;
            OptTypeXML = optTypeXML;
            PropTypeXML = propTypeXML;
            Name = name;
        }
    }

    // Used for the Apply/Remove Measures considering master menus
    public class TempDisplayOrder
    {
        public Guid ID { get; private set; }
        public int DisplayOrder { get; set; }
        public bool IsUserDefined { get; private set; }
        public int OldDisplayOrder { get; private set; }

        /// <summary>
        /// OldDisplayOrder never changes while DisplayOrder can be rewritten, so a caller can
        /// compare the new position with the one the object started from.
        /// </summary>
        public TempDisplayOrder(Guid id, int dispOrder, bool isUserDefined, int oldDispOrder)
        {
            ID = id;
            DisplayOrder = dispOrder;
            IsUserDefined = isUserDefined;
            OldDisplayOrder = oldDispOrder;
        }
    }
    #endregion

}
