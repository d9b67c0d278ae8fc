-- Tables shared by the library and the project databases (same columns and types in both, so a new project can copy them).
-- Keep column definitions free of commas: DBManagement parses this text (SQLTableInf).
CREATE TABLE CategoryGroup (CategoryGroupID INTEGER PRIMARY KEY, GroupName TEXT, DisplayOrder INTEGER);
CREATE TABLE Category (CategoryID INTEGER PRIMARY KEY, CategoryGroupID INTEGER, NoneOptionGUID TEXT, NewConstructionDefaultOptionGUID TEXT, RetrofitDefaultOptionGUID TEXT, CategoryName TEXT, CategoryDescription TEXT, xmlName TEXT, DisplayOrder INTEGER, AffectsRendering INTEGER, DefaultOptionTypeID INTEGER);
CREATE TABLE CategoryOptionType (CategoryOptionTypeID INTEGER PRIMARY KEY, CategoryID INTEGER, CategoryOptionTypeName TEXT, XmlName TEXT);
CREATE TABLE PropertyLinkingGroup (PropertyLinkingGroupID INTEGER PRIMARY KEY, CategoryID INTEGER, PropertyLinkingGroupName TEXT);
CREATE TABLE PhysicalPropertyType (PhysicalPropertyTypeID INTEGER PRIMARY KEY, CategoryID INTEGER, PropertyTypeName TEXT, xmlName TEXT, Units TEXT, Definition TEXT, PropertyLinkingGroupID INTEGER, DisplayOrder INTEGER, DataType TEXT, MinInclude REAL, MinExclude REAL, MaxInclude REAL, MaxExclude REAL);
CREATE TABLE CategoryOptionTypePhysicalPropertyType (CategoryOptionTypeID INTEGER, PhysicalPropertyTypeID INTEGER, IsEditable INTEGER, ValueWhenNotEditable TEXT, PRIMARY KEY (CategoryOptionTypeID, PhysicalPropertyTypeID));
CREATE TABLE EconomicPropertyType (EconomicPropertyTypeID INTEGER PRIMARY KEY, CategoryID INTEGER, PropertyLinkingGroupID INTEGER, PhysicalPropertyTypeMultiplierID INTEGER, EconomicPropertyTypeName TEXT, Units TEXT, DisplayUnits TEXT, Definition TEXT, EconomicTypeID INTEGER, IsOptionType INTEGER);
CREATE TABLE CategoryProvideType (CategoryProvideTypeID INTEGER PRIMARY KEY, CategoryProvideTypeName TEXT, RequiresOption INTEGER);
CREATE TABLE CategoryProvide (CategoryID INTEGER, CategoryProvideTypeID INTEGER, PRIMARY KEY (CategoryID, CategoryProvideTypeID));
CREATE TABLE CategoryPreOptimize (ProviderCategoryID INTEGER, DependentCategoryID INTEGER, PRIMARY KEY (ProviderCategoryID, DependentCategoryID));
CREATE TABLE ActionType (ActionTypeID INTEGER PRIMARY KEY, ActionTypeName TEXT, BeforeMultiplier INTEGER, AfterMultiplier INTEGER, ApplicationTypeID INTEGER);
CREATE TABLE Action (ActionID INTEGER PRIMARY KEY, ActionTypeID INTEGER, CategoryID INTEGER, ActionName TEXT);
CREATE TABLE PerformanceLevelType (PerformanceLevelTypeID INTEGER PRIMARY KEY, PerformanceLevelTypeName TEXT, ClimateZone TEXT);
CREATE TABLE Option (OptionGUID TEXT PRIMARY KEY, CategoryID INTEGER, CategoryOptionTypeID INTEGER, OptionName TEXT, DisplayOrder INTEGER, IsNewProjectDefault INTEGER, IsRequiredByProject INTEGER, IsUserDefined INTEGER, RunInSimulationTests INTEGER);
CREATE TABLE PhysicalProperty (PhysicalPropertyGUID TEXT PRIMARY KEY, OptionGUID TEXT REFERENCES Option (OptionGUID) ON DELETE CASCADE ON UPDATE CASCADE, PhysicalPropertyTypeID INTEGER, PhysicalPropertyValue TEXT);
CREATE TABLE PerformanceLevel (PerformanceLevelGUID TEXT PRIMARY KEY, PerformanceLevelTypeID INTEGER, OptionGUID TEXT REFERENCES Option (OptionGUID) ON DELETE CASCADE ON UPDATE CASCADE, HowClose TEXT, FilterByPhysicalPropertyTypeID INTEGER, PerformanceLevelDate TEXT);
CREATE TABLE Measure (MeasureGUID TEXT PRIMARY KEY, CategoryID INTEGER, BeforeOptionGUID TEXT REFERENCES Option (OptionGUID) ON DELETE CASCADE ON UPDATE CASCADE, AfterOptionGUID TEXT REFERENCES Option (OptionGUID) ON DELETE CASCADE ON UPDATE CASCADE, ActionID INTEGER);
CREATE TABLE EconomicProperty (EconomicPropertyGUID TEXT PRIMARY KEY, EconomicPropertyTypeID INTEGER, OptionGUID TEXT REFERENCES Option (OptionGUID) ON DELETE CASCADE ON UPDATE CASCADE, ActionID INTEGER, MeasureGUID TEXT REFERENCES Measure (MeasureGUID) ON DELETE CASCADE ON UPDATE CASCADE, EconomicPropertyValue REAL);
CREATE TABLE EconomicPropertySelectionGroup (EconomicPropertySelectionGroupGUID TEXT PRIMARY KEY, EconomicPropertySelectionGroupName TEXT);
CREATE TABLE EconomicPropertySelection (EconomicPropertySelectionGroupGUID TEXT REFERENCES EconomicPropertySelectionGroup (EconomicPropertySelectionGroupGUID) ON DELETE CASCADE ON UPDATE CASCADE, EconomicPropertyGUID TEXT REFERENCES EconomicProperty (EconomicPropertyGUID) ON DELETE CASCADE ON UPDATE CASCADE, PRIMARY KEY (EconomicPropertySelectionGroupGUID, EconomicPropertyGUID));
CREATE TABLE EconomicDataset (EconomicDatasetGUID TEXT PRIMARY KEY, EconomicDatasetName TEXT);
