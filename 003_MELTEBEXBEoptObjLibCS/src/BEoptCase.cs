/*
 * Models one analysis case of a project: its site, building and optimization settings, its
 * designs, per-fuel rates, category visibility, economics and geometry, and the output points
 * produced for it. Settings reach a case through three constructors (a database load, a fresh case
 * with defaults, or a copy of another case) and then change through property setters that set the
 * inherited IsDirty flag. Save later writes the case row with INSERT or UPDATE, chosen by IsNew,
 * and then saves each child object. Output points are read lazily from the temporary output SQLite
 * database through the shared DBManagement.OutputTempDBCommand, which most queries here clear and
 * rebind before use. Changing AnalysisMode or ApplicationType reshapes the Designs list through
 * RecalculateAnalysisDesigns and RecalculateApplicationDesigns and raises change events.
 * GenerateDetailedReport writes a CSV report from those output points, and ExportSelectedPoints
 * builds a new design-mode case from them.
 */
namespace MELTEBEX.BEopt.ObjLibCS
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Linq;
    using System.IO;
    using System.IO.Compression;
    using System.Runtime.InteropServices;
    using MELTEBEX.BEopt.BEoptCommon;
    using MELTEBEX.BEopt.ObjLibVB;
    using System.Data.SQLite;
    using System.Windows.Forms;
    using System.Text;

    /// <summary>
    /// A case is one row of the BEoptCase table, identified by the ID handed to the base class,
    /// which also carries the IsNew and IsDirty flags that Save reads and clears. Many members read
    /// project-wide state from the static BEoptProject collections, so a case expects the project's
    /// categories, fuel types, groups and end uses to be loaded before it is built or used.
    /// </summary>
    public class BEoptCase : DBProjectObject
    {
        #region VB Interfaced Objects
        /// <summary>
        /// Geometry of the case. Save writes its renderer angles and zoom into the case row,
        /// DetermineCategoryVisibilityFromGeometry reads its surfaces, and the report reads floor
        /// area, bedrooms, bathrooms, occupants and home age from it.
        /// </summary>
        public DrawingGeometry DwgGeo { get; set; }
        /// <summary>
        /// Financial settings for the case. Its analysis period sets the number of yearly columns
        /// in several report sections, Save copies most of its fields into the case row, and its
        /// incentives and incentive limits save themselves.
        /// </summary>
        public Economics Economics { get; private set; }
        public EconomicPropertySelectionGroup EconomicPropertySelectionGroup { get; set; }
        /// <summary>
        /// Holds every design of the case, whatever its DesignTypeEnum. GetDesign returns only the
        /// first design of a type, so code that expects a single Existing, Reference, Start,
        /// Optimization or Parametric design relies on the Recalculate methods keeping one of each.
        /// </summary>
        public IList<BEoptDesign> Designs { get; private set; }
        /// <summary>
        /// A fresh case gets one CaseFuel per project fuel type. The CaseFuel* lookups below find
        /// entries by fuel type name, and the utility bill report section finds them by fuel type
        /// ID.
        /// </summary>
        public IList<CaseFuel> Fuels { get; private set; }
        /// <summary>
        /// One entry per project category, carrying the visibility flag read by VisibleCategories,
        /// by the report and by DetermineCategoryVisibilityFromGeometry.
        /// </summary>
        public IList<CaseCategory> CaseCategories { get; private set; }
        /// <summary>
        /// IDs of designs removed by DeleteDesign. Save issues one DELETE per queued ID against the
        /// project database and then empties the list.
        /// </summary>
        private IList<int> DeletedDesigns { get; set; }
        /// <summary>
        /// Raised by RunEquipmentSizingScript with the tag "sizing_run" and one message for each
        /// error it extracts from the run log, or a single generic message.
        /// </summary>
        public event UpdateErrorWindowDelegate UpdateErrorWindow;
        #endregion

        #region Case variable defaults set on new case creation

        /// <summary>
        /// These initializers are what the database-loading constructor leaves in place, since it
        /// does not set these fields. The fresh-case constructor assigns the same values again, and
        /// the copy constructor overwrites them from the source case.
        /// </summary>
        public EnumEndUseMetric EndUseMetric = EnumEndUseMetric.SourceEnergy;
        public bool EndUseShowDataLabels = true;
        public bool EndUseShowProduction = true;
        public bool EndUseShowConstantEndUses = true;
        public CommonEnums.EnumOptionsMetric OptionsMetric = CommonEnums.EnumOptionsMetric.TEDI;
        public CommonEnums.EnumCostEnergyMetric OptionsCostEnergyXMetric = CommonEnums.EnumCostEnergyMetric.TEDI;
        #endregion

        #region Private Constants
        
        /// <summary>
        /// Table name handed to the base constructor by both constructors.
        /// </summary>
        private const string _tableName = "BEoptCase";
        /// <summary>
        /// Name given to a new Design-type design by CreateDesign and to designs converted back to
        /// Design by RecalculateAnalysisDesigns, so a case in design mode can hold several designs
        /// with this same name.
        /// </summary>
        private const string DefaultDesignName = "My Design";

        #endregion

        #region Private Variables
        
        private int _displayOrder;
        private string _name;
        private RefBldgType _referenceBuildingType;
        private string _referenceBuildingDesignName;
        private TerrainTypeEnum _terrain;
        private float _groundConductivity;
        private bool _geometryUpdated;
        private string _optimizationStopContraint;
        private CommonEnums.EnumCostEnergyMetric _optimizationYmetric;
        private CommonEnums.EnumCostEnergyMetric _optimizationXmetric;
        /// <summary>
        /// Both reference-building output flags are forced back to false whenever HasOutput is set
        /// to false.
        /// </summary>
        private bool _refBldgIsNewOutputPoint;
        private bool _refBldgChanged;
        /// <summary>
        /// Cache behind OutputPoints. A null or an empty list makes the getter query the output
        /// database again on the next read.
        /// </summary>
        private IList<OutputPoint> _outputPoints;
        /// <summary>
        /// Cache behind RefOutputPoint. It is cleared whenever OutputPoints is replaced, so the
        /// next read searches the new list.
        /// </summary>
        private OutputPoint _refOutputPoint;
        private string _buildingName;
        private string _buildingStreet;
        private string _buildingCity;
        private string _buildingState;
        private string _buildingZip;
        private string _buildingCountry;
        private string _buildingNotes;
        private string _simulationRuntime;
        private int _timestep;
        private bool _dviewSelected;
        private string _weatherFileName;
        private string _weatherState;
        /// <summary>
        /// Current analysis mode object. AnalysisModeID and many members dereference it, and each
        /// constructor assigns it.
        /// </summary>
        private AnalysisMode _analysisMode;
        /// <summary>
        /// The fresh-case constructor never assigns this field, so a case built with defaults
        /// starts with the enum's zero value, newConstruction.
        /// </summary>
        private ApplicationTypeEnum _applicationType;
        private bool _hasOutput;
        /// <summary>
        /// Resolved lazily by the ReferenceBuilding getter when null, using the analysis mode's
        /// list together with the stored type and design name.
        /// </summary>
        private RefBldg _referenceBuilding;
        public IList<string> excludedColumnPropTypes;

        public bool runMgrTimeseriesOutput;
        /// <summary>
        /// Chart axis settings held in memory only. Save does not write them, and no constructor
        /// copies them.
        /// </summary>
        public double? XaxisMin, XaxisMax, YaxisMin, YaxisMax;
        public bool XaxisAutoscale, YaxisAutoscale;
        /// <summary>
        /// Set by UpdateSmallParametric and read through SmallParametric. It stays false until that
        /// method runs.
        /// </summary>
        private bool _smallParametric = false;

        /// <summary>
        /// EndUseAggregate and the Options* flags are copied by the copy constructor and reset by
        /// the fresh-case constructor, but Save does not write them.
        /// </summary>
        public EndUseGraphAggregate EndUseAggregate;
        public bool OptionsUseIncrementalCosts = false;
        public bool OptionsShowDifferencesOnly = false;

        #endregion

        #region Constructors

        /// <summary>
        /// Rebuilds a case from stored values. Output points and the reference building are left
        /// unset here, and the OutputPoints and ReferenceBuilding getters fill them on first use.
        /// The weather file must exist and be readable, because its first line is read to find the
        /// state.
        /// </summary>
        public BEoptCase(int id, string name, int displayOrder, AnalysisModeEnum analysisModeID, ApplicationTypeEnum applicationType, RefBldgType referenceBuildingTypeID, TerrainTypeEnum terrain, string referenceBuildingDesignName, bool hasOutput, string optimizationStopContraint, CommonEnums.EnumCostEnergyMetric optimizationXmetric, CommonEnums.EnumCostEnergyMetric optimizationYmetric, bool refBldgIsNewOutputPoint, bool refBldgChanged, string weatherFileName, Economics e, DrawingGeometry geo, string bldgName, string bldgStreet, string bldgCity, string bldgState, string bldgZip, string bldgCountry, string bldgNotes, string simRuntime, int tstep, bool dviewselected, float groundConductivity)
            : base(id, _tableName, false)
        {
            _name = name;
            // Created first, so that DeleteDesign can append to it as soon as designs exist.
            DeletedDesigns = new List<int>();
            _displayOrder = displayOrder;
            // The stored enum is turned into a mode object by the factory. That object is what the
            // rest of the class calls into for reference buildings and point iteration.
            _analysisMode = AnalysisModeFactory.GetAnalysisModeObject(analysisModeID);
            _applicationType = applicationType;
            _referenceBuildingType = referenceBuildingTypeID;
            _terrain = terrain;
            _groundConductivity = groundConductivity;
            _referenceBuildingDesignName = referenceBuildingDesignName;
            _hasOutput = hasOutput;
            _optimizationStopContraint = optimizationStopContraint;
            _optimizationXmetric = optimizationXmetric;
            _optimizationYmetric = optimizationYmetric;
            _refBldgIsNewOutputPoint = refBldgIsNewOutputPoint;
            _refBldgChanged = refBldgChanged;
            // Only the file name of the stored path is kept and joined to the EPWdir setting. For
            // example, a stored path ending in \weather\city.epw becomes EPWdir joined with
            // city.epw, so the folder part of the stored path is ignored.
            _weatherFileName = Path.Combine(BEoptCommon.Properties.Settings.Default.EPWdir, Path.GetFileName(weatherFileName));
            // Reads the weather file. A missing file, an empty file, or a first line with fewer
            // than three comma fields makes the constructor throw.
            _weatherState = GetStateFromWeatherFile(_weatherFileName);
            _buildingName = bldgName;
            _buildingStreet = bldgStreet;
            _buildingCity = bldgCity;
            _buildingState = bldgState;
            _buildingZip = bldgZip;
            _buildingCountry = bldgCountry;
            _buildingNotes = bldgNotes;
            _simulationRuntime = simRuntime;
            _timestep = tstep;
            _dviewSelected = dviewselected;
            // Economics and geometry are stored by reference as passed in.
            this.Economics = e;
            DwgGeo = geo;
            // Designs, Fuels and CaseCategories have private setters, so anything that fills them
            // after this constructor adds to these same list instances.
            Designs = new List<BEoptDesign>();
            Fuels = new List<CaseFuel>();
            CaseCategories = new List<CaseCategory>();
        }

        /// <summary>
        /// Creates a new case, either with defaults when sourceCase is null or as a copy of
        /// sourceCase. The ID is one above the largest in BEoptProject.AllCaseIDs, or 1 when there
        /// are none: with IDs 1, 2 and 7 the new case gets 8. DisplayOrder likewise becomes one
        /// above the largest existing display order, and stays 0 when the project has no cases.
        /// </summary>
        public BEoptCase(string aName, AnalysisMode defaultAnalysisMode, string defaultWeatherFileName, BEoptCase sourceCase = null)
            : base(BEoptProject.AllCaseIDs.Count == 0 ? 1 : BEoptProject.AllCaseIDs.Max() + 1, _tableName, false)
        {
            _name = aName;
            DeletedDesigns = new List<int>();
            if (BEoptProject.Cases.Count > 0)
            {
                _displayOrder = BEoptProject.Cases.Select(c => c.DisplayOrder).Max() + 1;
            }
            _hasOutput = false;
            // A new or copied case never starts with output, even when the source case has
            // results.
            _simulationRuntime = string.Empty;

            if (sourceCase == null)
            {
                _refBldgIsNewOutputPoint = false;
                _refBldgChanged = false;
                // Defaults come from user settings. The two metric settings are stored as integers
                // and cast to the enum.
                _timestep = BEoptCommon.Properties.Settings.Default.EPtimestep;
                _dviewSelected = false;
                _optimizationXmetric = (CommonEnums.EnumCostEnergyMetric)BEoptCommon.Properties.Settings.Default.OptimizationXaxisMetricEnumValue;
                _optimizationYmetric = (CommonEnums.EnumCostEnergyMetric)BEoptCommon.Properties.Settings.Default.OptimizationYaxisMetricEnumValue;
                _optimizationStopContraint = BEoptCommon.Properties.Settings.Default.OptimizationStopAtConstraint;
                _terrain = TerrainTypeEnum.Suburban;
                _groundConductivity = 1f;
                // An empty list is not a final state. The OutputPoints getter treats an empty list
                // like null and queries the output database.
                _outputPoints = new List<OutputPoint>();
                EndUseAggregate = EndUseGraphAggregate.None;
                EndUseMetric = EnumEndUseMetric.SourceEnergy;
                EndUseShowDataLabels = true;
                EndUseShowProduction = true;
                EndUseShowConstantEndUses = true;
                OptionsMetric = CommonEnums.EnumOptionsMetric.TEDI;
                OptionsCostEnergyXMetric = CommonEnums.EnumCostEnergyMetric.TEDI;
                OptionsUseIncrementalCosts = false;
                OptionsShowDifferencesOnly = false;
                Designs = new List<BEoptDesign>();
                Fuels = new List<CaseFuel>();
                CaseCategories = new List<CaseCategory>();

                // Every project category gets an entry for this case, and each starts visible.
                foreach (Category category in BEoptProject.AllCategories)
                {
                    CaseCategories.Add(new CaseCategory(0, ID, category.ID, true));
                }
                // One fuel entry per project fuel type, so the CaseFuelElectricity lookup and the
                // similar lookups find their fuel whenever the project defines it.
                foreach (FuelType fuelType in BEoptProject.FuelTypes)
                {
                    CaseFuel caseFuel = new CaseFuel(this, fuelType);
                    Fuels.Add(caseFuel);
                }

                // Geometry is created for this case's ID, which the base constructor call has
                // already fixed.
                DwgGeo = new DrawingGeometry(ID, true);
                this.Economics = new Economics(this);
                // The analysis mode has to be set before the reference-building search below,
                // which calls into it.
                _analysisMode = defaultAnalysisMode;
                // Going through the property also sets _weatherState from the file. The folder is
                // replaced by EPWdir, as in the loading constructor.
                WeatherFileName = Path.Combine(BEoptCommon.Properties.Settings.Default.EPWdir, Path.GetFileName(defaultWeatherFileName));

                // The Reference design is added first and the Design second. Each CreateDesign
                // call appends to Designs and raises the designs-changed event.
                CreateDesign(this, null, BEoptDesign.DesignTypeEnum.Reference);
                CreateDesign(this, null, BEoptDesign.DesignTypeEnum.Design);

                // A new case starts with the user-design reference building. Only the first match
                // is taken; its type and name are kept too, as the setter keeps them, for Save.
                foreach (RefBldg refBldg in _analysisMode.GetReferenceBuildings(_applicationType, this))
                {
                    if (refBldg.Type == RefBldgType.UserDesign)
                    {
                        _referenceBuilding = refBldg;
                        _referenceBuildingType = refBldg.Type;
                        _referenceBuildingDesignName = refBldg.Name;
                        break;
                    }
                }
            }
            else
            {
                // The copy starts from empty collections and fills them with DeepCopy results that
                // are given this case.
                Designs = new List<BEoptDesign>();
                Fuels = new List<CaseFuel>();
                _outputPoints = new List<OutputPoint>();
                CaseCategories = new List<CaseCategory>();
                _analysisMode = sourceCase.AnalysisMode;
                _applicationType = sourceCase.ApplicationType;
                // The source's reference building is copied, together with its stored type and
                // design name.
                _referenceBuilding = sourceCase.ReferenceBuilding.DeepCopy();
                _referenceBuildingType = sourceCase.ReferenceBuildingType;
                _referenceBuildingDesignName = sourceCase.ReferenceBuildingDesignName;
                _terrain = sourceCase.Terrain;
                _groundConductivity = sourceCase.GroundConductivity;
                _optimizationStopContraint = sourceCase.OptimizationStopContraint;
                _optimizationXmetric = sourceCase.OptimizationXmetric;
                _optimizationYmetric = sourceCase.OptimizationYmetric;
                _refBldgIsNewOutputPoint = sourceCase.RefBldgIsNewOutputPoint;
                _refBldgChanged = sourceCase.RefBldgChanged;
                _buildingName = sourceCase.BuildingName;
                _buildingStreet = sourceCase.BuildingStreet;
                _buildingCity = sourceCase.BuildingCity;
                _buildingState = sourceCase.BuildingState;
                _buildingZip = sourceCase.BuildingZip;
                _buildingCountry = sourceCase.BuildingCountry;
                _buildingNotes = sourceCase.BuildingNotes;
                _timestep = sourceCase.Timestep;
                _dviewSelected = sourceCase.DViewSelected;
                // The weather path is copied exactly as stored, without joining it to EPWdir as
                // the other constructors do, and the state is read again from that file.
                _weatherFileName = sourceCase.WeatherFileName;
                _weatherState = GetStateFromWeatherFile(_weatherFileName);
                EndUseAggregate = sourceCase.EndUseAggregate;
                EndUseMetric = sourceCase.EndUseMetric;
                EndUseShowDataLabels = sourceCase.EndUseShowDataLabels;
                EndUseShowProduction = sourceCase.EndUseShowProduction;
                EndUseShowConstantEndUses = sourceCase.EndUseShowConstantEndUses;
                OptionsMetric = sourceCase.OptionsMetric;
                OptionsCostEnergyXMetric = sourceCase.OptionsCostEnergyXMetric;
                OptionsUseIncrementalCosts = sourceCase.OptionsUseIncrementalCosts;
                OptionsShowDifferencesOnly = sourceCase.OptionsShowDifferencesOnly;

                foreach (CaseCategory cc in sourceCase.CaseCategories)
                {
                    CaseCategories.Add(cc.DeepCopy(this));
                }
                foreach (CaseFuel caseFuel in sourceCase.Fuels)
                {
                    Fuels.Add(caseFuel.DeepCopy(this));
                }

                // The geometry copy is tied to this case's new ID.
                DwgGeo = sourceCase.DwgGeo.DeepCopy(false, ID, false);
                this.Economics = sourceCase.Economics.DeepCopy(this);

                // Designs keep the source's order, so GetDesign finds the same first design of
                // each type as it does in the source.
                for (int i = 0; i < sourceCase.Designs.Count; i++)
                {
                    Designs.Add(sourceCase.Designs[i].DeepCopy(this));
                }
            }

            // Whichever branch ran, this marks the case for INSERT on the next Save.
            IsNew = true;
        }

        #endregion

        #region Exposed Properties

        /// <summary>
        /// This setter and the similar plain setters below store the value and set IsDirty, so the
        /// next Save rewrites the case row. They neither validate the value nor compare it with the
        /// old one.
        /// </summary>
        public int DisplayOrder
        {
            set 
            {
                _displayOrder = value;
                IsDirty = true;
            }
            get
            {
                return _displayOrder;
            }
        }
        public string Name
        {
            set 
            {
                _name = value;
                IsDirty = true;
            }
            get
            {
                return _name;
            }
        }
        public RefBldgType ReferenceBuildingType
        {
            set 
            {
                _referenceBuildingType = value;
                IsDirty = true;
            }
            get
            {
                return _referenceBuildingType;
            }
        }
        public string ReferenceBuildingDesignName
        {
            set 
            {
                _referenceBuildingDesignName = value;
                IsDirty = true;
            }
            get
            {
                return _referenceBuildingDesignName;
            }
        }
        public TerrainTypeEnum Terrain
        {
            set 
            {
                _terrain = value;
                IsDirty = true;
            }
            get
            {
                return _terrain;
            }
        }
        public float GroundConductivity
        {
            set
            {
                _groundConductivity = value;
                IsDirty = true;
            }
            get
            {
                return _groundConductivity;
            }
        }
        /// <summary>
        /// Unlike the other setters, this flag does not set IsDirty, and Save does not write it.
        /// </summary>
        public bool GeometryUpdated
        {
            set
            {
                _geometryUpdated = value;
            }
            get
            {
                return _geometryUpdated;
            }
        }
        public string OptimizationStopContraint
        {
            set 
            {
                _optimizationStopContraint = value;
                IsDirty = true;
            }
            get
            {
                return _optimizationStopContraint;
            }
        }
        public CommonEnums.EnumCostEnergyMetric OptimizationYmetric
        {
            set
            {
                _optimizationYmetric = value;
                IsDirty = true;
            }
            get
            {
                return _optimizationYmetric;
            }
        }
        public CommonEnums.EnumCostEnergyMetric OptimizationXmetric
        {
            set
            {
                _optimizationXmetric = value;
                IsDirty = true;
            }
            get
            {
                return _optimizationXmetric;
            }
        }
        public bool RefBldgIsNewOutputPoint
        {
            set 
            {
                _refBldgIsNewOutputPoint = value;
                IsDirty = true;
            }
            get
            {
                return _refBldgIsNewOutputPoint;
            }
        }
        public bool RefBldgChanged
        {
            set
            {
                _refBldgChanged = value;
                IsDirty = true;
            }
            get
            {
                return _refBldgChanged;
            }
        }
        public string BuildingName
        {
            set 
            {
                _buildingName = value;
                IsDirty = true;
            }
            get
            {
                return _buildingName;
            }
        }
        public string BuildingStreet
        {
            set 
            {
                _buildingStreet = value;
                IsDirty = true;
            }
            get
            {
                return _buildingStreet;
            }
        }
        public string BuildingCity
        {
            set 
            {
                _buildingCity = value;
                IsDirty = true;
            }
            get
            {
                return _buildingCity;
            }
        }
        public string BuildingState
        {
            set 
            {
                _buildingState = value;
                IsDirty = true;
            }
            get
            {
                return _buildingState;
            }
        }
        public string BuildingZip
        {
            set 
            {
                _buildingZip = value;
                IsDirty = true;
            }
            get
            {
                return _buildingZip;
            }
        }
        public string BuildingCountry
        {
            set 
            {
                _buildingCountry = value;
                IsDirty = true;
            }
            get
            {
                return _buildingCountry;
            }
        }
        public string BuildingNotes
        {
            set 
            {
                _buildingNotes = value;
                IsDirty = true;
            }
            get
            {
                return _buildingNotes;
            }
        }
        /// <summary>
        /// Emptied by ClearOutput. A new or copied case starts with an empty runtime.
        /// </summary>
        public string SimulationRuntime
        {
            set 
            {
                _simulationRuntime = value;
                IsDirty = true;
            }
            get
            {
                return _simulationRuntime;
            }
        }
        public int Timestep
        {
            set 
            {
                _timestep = value;
                IsDirty = true;
            }
            get
            {
                return _timestep;
            }
        }
        public bool DViewSelected
        {
            set 
            {
                _dviewSelected = value;
                IsDirty = true;
            }
            get
            {
                return _dviewSelected;
            }
        }

        // Will only load output points if they don't already exist (first time requested)
        public IList<OutputPoint> OutputPoints
        {
            // Replacing the list also drops the cached reference point, so RefOutputPoint searches
            // the new list on its next read.
            set 
            { 
                _outputPoints = value;
                IsDirty = true;
                _refOutputPoint = null;
            }
            get
            {
                // A null or empty cache triggers a database read, so a case with no stored points
                // queries the database again on every access.
                if (_outputPoints == null || _outputPoints.Count == 0)
                {
                    // When the temporary output database file does not exist, a new empty list is
                    // returned and not cached. Changes a caller makes to that list, such as the
                    // Clear in ClearOutput, leave _outputPoints unchanged.
                    if (File.Exists(DBManagement.TempOutputTempDBPath))
                    {
                        if (_outputPoints == null)
                        {
                            _outputPoints = new List<OutputPoint>();
                        }

                        // The shared command is reused by other queries in this class, so its
                        // parameters are cleared before the case ID is bound.
                        SQLiteCommand cmd = DBManagement.OutputTempDBCommand;
                        cmd.Parameters.Clear();
                        cmd.Parameters.Add(new SQLiteParameter("@CaseID", ID));

                        // Points come back ordered by iteration and, within an iteration, by point
                        // number. The cached list keeps that order.
                        cmd.CommandText = "SELECT OutputPointID, CaseID, OutputPointName, IsOptimal, OptimalDisplayOrder, IsRefBldg, IterationNum, PointNum, PVsizeInKW FROM BEoptOutputPoint WHERE CaseID = @CaseID ORDER BY IterationNum, PointNum;";

                        using (SQLiteDataReader reader = cmd.ExecuteReader())
                        {
                            if (reader.HasRows)
                            {
                                while (reader.Read())
                                {
                                    int ID = reader.GetInt32(0);
                                    int CaseID = reader.GetInt32(1);
                                    string name = reader.GetString(2);
                                    bool isOptimal = reader.GetBoolean(3);
                                    int? optimalDisplayOrder = null;
                                    // OptimalDisplayOrder is nullable. Rows without a value get
                                    // null, which OptimalPoints sorts ahead of numbered points.
                                    if (!reader.IsDBNull(4)) { optimalDisplayOrder = reader.GetInt32(4); }
                                    bool isRefBldg = reader.GetBoolean(5);
                                    // Columns are read by position, so the SELECT list and these
                                    // indices must stay in step. PVsizeInKW is read as a float.
                                    OutputPoint op = new OutputPoint(ID, CaseID, name, isOptimal, optimalDisplayOrder, isRefBldg, reader.GetInt32(6), reader.GetInt32(7), reader.GetFloat(8));
                                    _outputPoints.Add(op);
                                }
                            }
                        }
                    }
                    else
                    {
                        return new List<OutputPoint>();
                    }
                }
                return _outputPoints;
            }
        }
        public AnalysisMode AnalysisMode
        {
            set 
            {
                AnalysisModeEnum prevAnalysisModeID = (_analysisMode == null) ? AnalysisModeEnum.design : _analysisMode.Index;
                _analysisMode = value;
                IsDirty = true;
                // When the mode index changes, designs are converted to the new mode's types and
                // listeners are told. Setting the same mode again skips both steps. Example: going
                // from parametric to optimization renames the Parametric design to Optimization
                // and adds a Start design copied from it.
                if (!prevAnalysisModeID.Equals(value.Index) | _analysisMode == null)
                {
                    RecalculateAnalysisDesigns();
                    RaiseAnalysisModeChangedEvent(this, new EventArgs());
                }
                // Child designs are refreshed on every assignment, even when the mode is
                // unchanged.
                if (Designs != null)
                {
                    foreach (BEoptDesign design in Designs)
                    {
                        design.RefreshChildDesigns();
                    }
                }
            }
            get
            {
                return _analysisMode;
            }
        }
        public AnalysisModeEnum AnalysisModeID
        {
            get
            {
                return _analysisMode.Index;
            }
        }
        public ApplicationTypeEnum ApplicationType
        {
            set 
            {
                // Setting the same value still runs every step below. SetApplicationType is the
                // entry point that skips an unchanged value.
                _applicationType = value;
                IsDirty = true;
                if (Designs != null)
                {
                    // RecalculateApplicationDesigns removes the Existing design for new
                    // construction or adds one for retrofit, so it has to run before the Existing
                    // design is looked up below.
                    if (Designs.Count > 0)
                    {
                        RecalculateApplicationDesigns();
                    }

                    // New construction clears option selections on every design. Retrofit clears
                    // only the Existing design and leaves the other designs' selections as they
                    // were.
                    if (_applicationType == ApplicationTypeEnum.newConstruction)
                    {
                        foreach (BEoptDesign design in Designs)
                        {
                            design.ResetSelectedDesignOptions();
                        }
                    }
                    else
                    {
                        GetDesign(BEoptDesign.DesignTypeEnum.Existing).ResetSelectedDesignOptions();
                    }
                    // Reset sizing of HVAC systems
                    foreach (BEoptDesign design in Designs)
                    {
                        // The Existing design keeps its HVAC sizing. Every other design is put
                        // back to autosize for cooling, heating and supplemental heating.
                        if (design.DesignType == BEoptDesign.DesignTypeEnum.Existing) continue;
                        design.CoolingSizeType = HVACsizeType.autosize;
                        design.HeatingSizeType = HVACsizeType.autosize;
                        design.SupplHeatingSizeType = HVACsizeType.autosize;
                    }

                    foreach (BEoptDesign design in Designs)
                    {
                        design.RefreshChildDesigns();
                    }

                    // The change event is raised only when the case has at least one design.
                    if (Designs.Count > 0)
                    {
                        RaiseApplicationTypeChangedEvent(this, new EventArgs());
                    }
                }
                // This runs even when Designs is null. The loop has no break, so if the mode lists
                // several Existing-type reference buildings the last one is assigned. If it lists
                // none, the current reference building stays.
                foreach (RefBldg refBldg in this.AnalysisMode.GetReferenceBuildings(_applicationType, this))
                {
                    if (refBldg.Type == RefBldgType.Existing)
                    {
                        ReferenceBuilding = refBldg;
                    }
                }
            }
            get
            {
                return _applicationType;
            }
        }
        public bool HasOutput
        {
            set
            {
                _hasOutput = value;
                IsDirty = true;
                // Turning output off also clears the two reference-building output flags through
                // their setters, which mark the case dirty.
                if (!_hasOutput)
                {
                    RefBldgIsNewOutputPoint = false;
                    RefBldgChanged = false;
                }
                // The event fires on every assignment, including one that does not change the
                // value.
                RaiseCaseHasOutputChangedEvent();
            }
            get
            {
                return _hasOutput;
            }
        }
        public RefBldg ReferenceBuilding
        {
            set 
            {
                _referenceBuilding = value; 
                IsDirty = true;
                // Type and name are copied through their setters so Save writes the choice, and so
                // the lazy getter can find the same entry again after a reload.
                ReferenceBuildingType = _referenceBuilding.Type;
                ReferenceBuildingDesignName = _referenceBuilding.Name;

                // Reset the design and reference sizings for HVAC systems
                if (Designs != null)
                {
                    // Child designs are refreshed first. Then, for an Existing-type reference
                    // building, the Reference design's HVAC sizing is reset to autosize.
                    foreach (BEoptDesign design in Designs)
                    {
                        design.RefreshChildDesigns();
                    }

                    if (ReferenceBuilding != null && ReferenceBuilding.Type == RefBldgType.Existing)
                    {
                        BEoptDesign refDes = GetDesign(BEoptDesign.DesignTypeEnum.Reference);
                        refDes.CoolingSizeType = HVACsizeType.autosize;
                        refDes.HeatingSizeType = HVACsizeType.autosize;
                        refDes.SupplHeatingSizeType = HVACsizeType.autosize;
                    }
                }

                // Raised after the designs are updated, so handlers see the new sizing.
                RaiseReferenceBuildingChangedEvent(this, new EventArgs());
            }
            get
            {
                // Reference Building is empty if this instance is a new canonical case or a case loaded from an old project file
                if (_referenceBuilding == null)
                {
                    // Look for the previously selected reference building (in the case's list of analysis mode RefBldg objects)
                    RefBldg[] refBldgList = this.AnalysisMode.GetReferenceBuildings(ApplicationType, this);
                    // Takes the first entry of the stored type. For UserDesign the entry's name
                    // must also equal ReferenceBuildingDesignName. Example: with type UserDesign
                    // and name "My Design", a UserDesign entry named "Design 2" is skipped and one
                    // named "My Design" is taken. When nothing matches, the field stays null and
                    // the search repeats on the next read.
                    for (int i = 0; i <= refBldgList.GetUpperBound(0); i++)
                    {
                        if (refBldgList[i].Type == ReferenceBuildingType)
                        {
                            if (ReferenceBuildingType == RefBldgType.UserDesign && refBldgList[i].Name != ReferenceBuildingDesignName)
                            {
                                continue;
                            }
                            _referenceBuilding = refBldgList[i];
                            break;
                        }
                    }
                }
                return _referenceBuilding;
            }
        }
        public bool SmallParametric
        {
            get
            {
                return _smallParametric;
            }
        }
        /// <summary>
        /// Counts the points the analysis mode returns for iteration 1, with no prior points and no
        /// option restrictions, passing MaxSelectedDesigns + 2 as the final argument. The case
        /// counts as small only in parametric mode with at most MaxSelectedDesigns + 1 points: with
        /// a setting of 10, 11 points qualify and 12 do not. The flag is reset to false first, so
        /// calling this after leaving parametric mode clears it.
        /// </summary>
        public void UpdateSmallParametric
        ()
        {
            _smallParametric = false;
            IList<OutputPoint> optPoints = this.AnalysisMode.GetIterOutputPoints( 1, new List<OutputPoint>(), this, new Dictionary<Category, IList<Option>>(), true, BEoptCommon.Properties.Settings.Default.MaxSelectedDesigns + 2 );
            int cnt = optPoints.Count();
            if (this.AnalysisMode.Index == AnalysisModeEnum.parametric && cnt <= BEoptCommon.Properties.Settings.Default.MaxSelectedDesigns + 1)
            {
                _smallParametric = true;
            }
        }
        /// <summary>
        /// Each fuel lookup compares the fuel type name ignoring case and culture, and returns the
        /// first match or null when the case has no such fuel. The detailed report reads members of
        /// all four lookups, so it expects each of these fuels to be present.
        /// </summary>
        public CaseFuel CaseFuelElectricity
        {
            get
            {
                foreach (CaseFuel cf in Fuels)
                {
                    if (string.Equals("Electricity", cf.FuelType.Name, StringComparison.InvariantCultureIgnoreCase))
                        return cf;
                }
                return null;
            }
        }
        public CaseFuel CaseFuelNaturalGas
        {
            get
            {
                foreach (CaseFuel cf in Fuels)
                {
                    if (string.Equals("Natural gas", cf.FuelType.Name, StringComparison.InvariantCultureIgnoreCase))
                        return cf;
                }
                return null;
            }
        }
        public CaseFuel CaseFuelOil
        {
            get
            {
                foreach (CaseFuel cf in Fuels)
                {
                    if (string.Equals("Oil", cf.FuelType.Name, StringComparison.InvariantCultureIgnoreCase))
                        return cf;
                }
                return null;
            }
        }
        public CaseFuel CaseFuelPropane
        {
            get
            {
                foreach (CaseFuel cf in Fuels)
                {
                    if (string.Equals("Propane", cf.FuelType.Name, StringComparison.InvariantCultureIgnoreCase))
                        return cf;
                }
                return null;
            }
        }
        public IList<Simulation> Simulations
        {
            // Reading OutputPoints may query the database. The simulations of every output period
            // are gathered, and duplicates are removed using the default equality of Simulation.
            get
            {
                // The below is expensive to call.  Use sparingly!
                return new List<Simulation>(OutputPoints.SelectMany(op => op.OutputPeriods).Select(opd => opd.Sim).Distinct());
            }
        }
        public IList<Category> VisibleCategories
        {
            get
            {
                // Keeps CaseCategories order, returning the Category of each entry flagged
                // visible.
                return CaseCategories.Where(cc => cc.IsCategoryVisible).Select(cc => cc.Category).ToList<Category>();
            }
        }
        public string WeatherFileName
        {
            set 
            { 
                // Setting the path rereads the file's first line for the state. It does not set
                // IsDirty, so a changed weather file alone does not mark the case for saving.
                _weatherFileName = value;
                _weatherState = GetStateFromWeatherFile(_weatherFileName);
            }
            get
            {
                return _weatherFileName;
            }
        }
        public string WeatherState
        {
            get
            {
                // Cached when a constructor runs or WeatherFileName is set. It is not read from
                // the file on each access.
                return _weatherState;
            }
        }
        public bool HasPV
        {
            get
            {
                // Check to see if this is a true PV case.
                Category PVCategory = BEoptProject.PVCategory;
                // When the project has no PV category, no case can have PV.
                if (PVCategory == null)
                    return false;

                // True as soon as any design has a selected PV option other than None. Every
                // design type is checked, Reference and Existing included.
                foreach (BEoptDesign design in Designs)
                {
                    foreach (Option selectedOption in design.SelectedOptionsInCategory(PVCategory))
                    {
                        if (!selectedOption.IsNone)
                        {
                            return true;
                        }
                    }
                }

                return false;
            }
        }

        public Option MaxSelectedPVOption
        {
            get
            {
                // Scans the Optimization design's selected PV options and keeps the one with the
                // largest size parsed from PVSizeProperty.Value. The comparison is >= starting
                // from 0, so a size of 0 can be chosen and ties go to the later option: sizes "2",
                // "5", "5" select the third. Values that do not parse are skipped, and if none
                // parse the result is null.
                Option OpSelOption = null;
                float MaxSelPVSize = 0f;
                Category PVCategory = BEoptProject.PVCategory;

                foreach (Option pvOption in GetDesign(BEoptDesign.DesignTypeEnum.Optimization).SelectedOptionsInCategory(PVCategory))
                {
                    float isize;
                    // float.TryParse uses the current culture, so the decimal separator in the
                    // stored text must match it.
                    if (float.TryParse(pvOption.PVSizeProperty.Value, out isize))
                    {
                        if (isize >= MaxSelPVSize)
                        {
                            MaxSelPVSize = isize;
                            OpSelOption = pvOption;
                        }
                    }
                }

                return OpSelOption;
            }
        }

        public IList<OutputPoint> OptimalPoints
        {
            get
            {
                // Only points flagged optimal, ordered by OptimalDisplayOrder. A null order sorts
                // before any number.
                return OutputPoints.Where(op => op.IsOptimal).OrderBy(op => op.OptimalDisplayOrder).ToList();
            }
        }

        public OutputPoint RefOutputPoint
        {
            get
            {
                // The first reference-building point is cached. If there is none, null is returned
                // and the search repeats on each read. The setter stores any value without marking
                // the case dirty.
                if (_refOutputPoint == null)
                {
                    _refOutputPoint = OutputPoints.Where(op => op.IsRefBldg).FirstOrDefault();
                }
                return _refOutputPoint;
            }
            set
            {
                _refOutputPoint = value;
            }
        }

        public static string CostEnergyMetricOptimizationName(OutputCostEnergyMetric metric)
        {
            // Joins the metric's optimization name and units as "name (units)", or returns the
            // name alone when units are empty; for example name "Cost" with units "$/yr" gives
            // "Cost ($/yr)". StopAtConstraintsForXmetric matches its argument against this same
            // text, so both must use this method.
            string name = metric.OptimizationName;
            
            if (!String.IsNullOrEmpty(metric.Units))
            {
                name = name + " (" + metric.Units + ")";
            }

            return name;
        }
            

        /// <summary>
        /// Builds the stop-at choices for the X metric whose formatted name equals XmetricName. The
        /// loop has no break, so the last match wins. Units containing % give 10% through 90% in
        /// steps of 10. Units containing MBTU in any letter case give twenty values in steps of 20
        /// with the units appended. Other units give no numeric entries. Three fixed entries
        /// follow, plus two PV entries when hasPV is true.
        /// </summary>
        public static IList<string> StopAtConstraintsForXmetric(string XmetricName, bool hasPV)
        {
            IList<string> constraints = new List<string>();
            OutputCostEnergyMetric metric = null;
            foreach (OutputCostEnergyMetric s in BEoptProject.OutputCostEnergyMetrics)
            {
                if (CostEnergyMetricOptimizationName(s) == XmetricName)
                {
                    metric = s;
                }
            }

            if (metric.Units.Contains("%"))
            {
                for (int i = 1; i < 10; i++)
                {
                    constraints.Add((i * 10).ToString() + "%");
                }
            }
            else
            {
                if (metric.Units.ToUpper().Contains("MBTU"))
                {
                    if (metric.WantToMinimize)
                    {
                        // A minimized metric counts down and any other counts up. Example with
                        // units "MBtu/yr" and minimizing: "400 MBtu/yr", "380 MBtu/yr", and so on
                        // down to "20 MBtu/yr".
                        for (int i = 20; i > 0; i--)
                        {
                            constraints.Add((i * 20).ToString() + " " + metric.Units);
                        }
                    }
                    else
                    {
                        for (int i = 1; i <= 20; i++)
                        {
                            constraints.Add((i * 20).ToString() + " " + metric.Units);
                        }
                    }
                }

            }
            // The fixed entries always come in this order after the numeric ones: the
            // metric-specific stop text, then minimum cost, then neutral cost.
            constraints.Add(AnalysisModeOptimization.OptimizationStopAtString(XmetricName));
            constraints.Add(BEoptCommon.Properties.Resources.OptimizationStopMinCost);
            constraints.Add(BEoptCommon.Properties.Resources.OptimizationStopNeutralCost);
            if (hasPV == true)
            {
                constraints.Add(BEoptCommon.Properties.Resources.OptimizationStopPVStart);
                constraints.Add(BEoptCommon.Properties.Resources.OptimizationStopPVEnd);
            }
                
            return constraints;
        }

        public static List<string> XaxisOptimizationMetrics()
        {
            // Lists the formatted names of X-axis metrics that can be optimized over. The axis
            // letter is compared in upper case, and the list is sorted with the default string
            // comparer before it is returned.
            List<string> XaxisMetrics = new List<string>();
            foreach (OutputCostEnergyMetric metric in BEoptProject.OutputCostEnergyMetrics)
            {
                // Skip metrics that cannot be optimized over
                if (metric.CanOptimizeOver == false)
                    continue;

                if (metric.Axis.ToUpper() == "X")
                {
                    XaxisMetrics.Add(CostEnergyMetricOptimizationName(metric));
                }
            }
            XaxisMetrics.Sort();
            return XaxisMetrics;
        }
        /// <summary>
        /// Same filter and sort as XaxisOptimizationMetrics, applied to the Y axis.
        /// </summary>
        public static List<string> YaxisOptimizationMetrics()
        {
            List<string> YaxisMetrics = new List<string>();
            foreach (OutputCostEnergyMetric metric in BEoptProject.OutputCostEnergyMetrics)
            {
                if (metric.CanOptimizeOver == false)
                    continue;

                if (metric.Axis.ToUpper() == "Y")
                {
                    YaxisMetrics.Add(CostEnergyMetricOptimizationName(metric));
                }
            }
            YaxisMetrics.Sort();
            return YaxisMetrics;
        }
        /// <summary>
        /// Finds the last optimal point before PV appears. It returns null unless the case is in
        /// optimization mode with PV and output and the project has a PV category. Walking the
        /// optimal points in order, at the first point whose first PV option is not None it returns
        /// the previous point, or that point itself when it comes first: with A (None), B (None), C
        /// (PV) the result is B. When no point has PV, the last point is returned if its value on
        /// OptimizationXmetric is below 100; otherwise null.
        /// </summary>
        public OutputPoint PVStartOutputPoint(IList<OutputPoint> optimalPts = null)
        {
            if (AnalysisMode.Index != AnalysisModeEnum.optimization || HasPV == false || HasOutput == false)
                return null;

            Category PVCategory = BEoptProject.PVCategory;
            if (PVCategory == null)
                return null;

            // Passing a list skips building OptimalPoints. The list is read in the order given.
            if (optimalPts == null)
            {
                optimalPts = OptimalPoints;
            }

            for (int i = 0; i < optimalPts.Count; i++)
            {
                // Only the first selected PV option of each point is checked.
                if (optimalPts[i].GetSelectedOptionsByCategory(PVCategory.ID)[0].IsNone == false)
                {
                    if (i > 0)
                    {
                        return optimalPts[i - 1];
                    }
                    else
                    {
                        return optimalPts[i];
                    }
                }
            }
            if (optimalPts[(optimalPts.Count) - 1].X(this.OptimizationXmetric) < 100)
            {
                return optimalPts[(optimalPts.Count) - 1];
            }
            return null;
        }
        /// <summary>
        /// Returns the first optimal point whose first PV option is MaxSelectedPVOption. It uses
        /// the same mode, PV and output guards as PVStartOutputPoint, and returns null when no
        /// point matches.
        /// </summary>
        public OutputPoint PVEndOutputPoint(IList<OutputPoint> optimalPts = null)
        {
            if (AnalysisMode.Index != AnalysisModeEnum.optimization || HasPV == false || HasOutput == false)
                return null;

            Category PVCategory = BEoptProject.PVCategory;
            if (PVCategory == null)
                return null;

            if (optimalPts == null)
            {
                optimalPts = OptimalPoints;
            }

            foreach (OutputPoint optPoint in optimalPts)
            {
                // MaxSelectedPVOption is evaluated again on each pass of this loop.
                if (optPoint.GetSelectedOptionsByCategory(PVCategory.ID)[0] == MaxSelectedPVOption)
                {
                    return optPoint;
                }
            }
            return null;
        }
        /// <summary>
        /// Picks the optimal point with the largest X for the given metric. Because the start value
        /// is -99999 and the test is &gt;=, ties go to the later point and a value of exactly
        /// -99999 still qualifies. With no optimal points the result is null.
        /// </summary>
        public OutputPoint MaxXOptimalPoint(CommonEnums.EnumCostEnergyMetric currentXaxisMetric)
        {
            double xVal = -99999;
            OutputPoint maxXOptimalPoint = null;
            foreach (OutputPoint point in OptimalPoints)
            {
                if (point.X(currentXaxisMetric) >= xVal)
                {
                    xVal = point.X(currentXaxisMetric);
                    maxXOptimalPoint = point;
                }
            }
            return maxXOptimalPoint;
        }
        /// <summary>
        /// Picks the optimal point with the smallest non-negative X below 99999. The strict &lt;
        /// keeps the earlier of tied points, and negative values are never chosen. The result is
        /// null when no point qualifies.
        /// </summary>
        public OutputPoint MinXOptimalPoint(CommonEnums.EnumCostEnergyMetric currentXaxisMetric)
        {
            double xVal = 99999;
            OutputPoint minXOptimalPoint = null;
            foreach (OutputPoint point in OptimalPoints)
            {
                if (point.X(currentXaxisMetric) < xVal && point.X(currentXaxisMetric) >= 0)
                {
                    xVal = point.X(currentXaxisMetric);
                    minXOptimalPoint = point;
                }
            }
            return minXOptimalPoint;
        }
        /// <summary>
        /// Searches all output points, not only optimal ones, for the best Y: the lowest when the
        /// metric is minimized and the highest otherwise, starting from a 99999 or -99999 sentinel.
        /// Strict comparisons keep the first of tied points. If no point beats the sentinel, the
        /// first optimal point is returned, which needs at least one optimal point.
        /// </summary>
        public OutputPoint BestYOutputPoint(CommonEnums.EnumCostEnergyMetric currentYaxisMetric)
        {
            OutputCostEnergyMetric selectedYaxisMetric = OutputCostEnergyMetric.GetMetricFromEnum(currentYaxisMetric);
            double yVal;
            if (selectedYaxisMetric.WantToMinimize)
            {
                yVal = 99999;
            }
            else
            {
                yVal = -99999;
            }
            OutputPoint minYOutputPoint = null;
            foreach (OutputPoint point in this.OutputPoints)
            {
                if ((point.Y(currentYaxisMetric) < yVal && selectedYaxisMetric.WantToMinimize) || (point.Y(currentYaxisMetric) > yVal && !selectedYaxisMetric.WantToMinimize))
                {
                    yVal = point.Y(currentYaxisMetric);
                    minYOutputPoint = point;
                }
            }

            if (minYOutputPoint == null)
            {
                minYOutputPoint = this.OptimalPoints[0];
            }

            return minYOutputPoint;
        }
        /// <summary>
        /// Appends a CSV report for this case to fileName, so successive calls can write several
        /// cases into one file. Input sections come first. When the case has output, every output
        /// section follows, once for optimal points (optimization mode only) and once for all
        /// points. Progress is reported as numReportsGenerated plus the completed fraction of this
        /// case's sections, with numReportsToGenerate as the second value: optimization with output
        /// has 4 + 8 × 2 = 20 sections, so after 5 the first value is numReportsGenerated + 0.25.
        /// </summary>
        public void GenerateDetailedReport(string fileName, int numReportsGenerated, int numReportsToGenerate, Action<float, float> UpdateProgressBar)
        {
            // Sentinels for cells that neither a point nor the reference point fills: -99999 as a
            // float for values, and as an integer for eval types and year ranges.
            int errorNum = -99999;
            float errorVal = -99999f;

            // The file is opened for append and is closed by sw.Close at the end of the method.
            StreamWriter sw = CommonMethods.NewStreamWriter(CommonMethods.NewFileStream(fileName, FileMode.Append, FileAccess.Write));

            // The Existing design, which is null for new construction. It is used only in the
            // retrofit wear-out check, and that check tests ApplicationType before it uses this
            // design.
            BEoptDesign Ex_BEopt_Des = GetDesign(BEoptDesign.DesignTypeEnum.Existing);

            // The mode's working design: the first Design in design mode, the Optimization design,
            // or the Parametric design. It too is used only in the retrofit wear-out check.
            BEoptDesign Design2 = null;
            if (AnalysisModeID == AnalysisModeEnum.design)
            {
                Design2 = GetDesigns(BEoptDesign.DesignTypeEnum.Design)[0];
            }
            else if (AnalysisModeID == AnalysisModeEnum.optimization)
            {
                Design2 = GetDesign(BEoptDesign.DesignTypeEnum.Optimization);
            }
            else if (AnalysisModeID == AnalysisModeEnum.parametric)
            {
                Design2 = GetDesign(BEoptDesign.DesignTypeEnum.Parametric);
            }

            StringBuilder sb = new StringBuilder();
            // The case name line is CSV-escaped and followed by blank lines before the first
            // section.
            sb.Append(CommonMethods.CsvFormat("Case: " + Name));
            sb.AppendLine();
            sb.AppendLine();
            sb.AppendLine();
            sw.Write(sb.ToString());

            // true stands for the optimal-point pass and false for the all-points pass.
            // Optimization mode gets both, in that order, and other modes get only the second.
            IList<bool> pointTypes = new List<bool>();
            if (AnalysisModeID == AnalysisModeEnum.optimization)
            {
                pointTypes.Add(true);
            }
            pointTypes.Add(false);

            // Set total progress bar count
            int totalSections = Enum.GetValues(typeof(InputReportSections)).Length;
            // Output sections count toward the total only when the case has output, once per pass.
            if (HasOutput)
            {
                totalSections += Enum.GetValues(typeof(OutputReportSections)).Length * pointTypes.Count;
            }
            int currSections = 0;

            #region Input
            // Sections run in enum value order. Data rows start with two empty cells (",,") so
            // their values line up under the headers that FinalizeReportSection writes.
            foreach (InputReportSections section in Enum.GetValues(typeof(InputReportSections)))
            {
                StringBuilder title = new StringBuilder();
                StringBuilder header1 = new StringBuilder();
                StringBuilder header2 = new StringBuilder();
                StringBuilder header3 = new StringBuilder();

                switch (section)
                {
                    case InputReportSections.InputToolbar:
                        title.Append("Input - General");
                        header1.Append("Input,Value");
                        // Title and header are written before the rows. For input sections the
                        // header gets two leading empty cells and no Point column.
                        FinalizeReportSection(title, header1, header2, header3, sw, ",", false);

                        sw.WriteLine(",,Application Type," + CommonMethods.CsvFormat(BEoptProject.AppTypeName(ApplicationType)));
                        sw.WriteLine(",,Analysis Mode," + AnalysisMode.Name);
                        sw.WriteLine(",,Reference Building," + ReferenceBuilding.Name);
                        currSections++;
                        // The float cast makes the fraction fractional: 1 of 20 sections gives
                        // 0.05 rather than integer 0.
                        UpdateProgressBar.Invoke(  numReportsGenerated + (float)(currSections) / totalSections, numReportsToGenerate );
                        break;
                    case InputReportSections.GeometryInputScreen:
                        title.Append("Input - Geometry Screen");
                        header1.Append("Input,Value,Units");
                        FinalizeReportSection(title, header1, header2, header3, sw, ",", false);

                        sw.WriteLine(",,Finished Floor Area," + DwgGeo.FFA + ",sqft");
                        sw.WriteLine(",,Bedrooms," + DwgGeo.NumBeds);
                        sw.WriteLine(",,Bathrooms," + DwgGeo.NumBaths);
                        // A null occupant count is written as Default.
                        if (DwgGeo.NumOccupants == null)
                        {
                            sw.WriteLine(",,Occupants,Default");
                        }
                        else
                        {
                            sw.WriteLine(",,Occupants," + DwgGeo.NumOccupants);
                        }
                        // Home age is reported only for retrofit cases.
                        if (ApplicationType == ApplicationTypeEnum.retrofit)
                        {
                            sw.WriteLine(",,Age of Home," + DwgGeo.RetrofitAgeOfHome + ",years");
                        }
                        currSections++;
                        UpdateProgressBar.Invoke(numReportsGenerated + (float)(currSections) / totalSections, numReportsToGenerate);
                        break;
                    case InputReportSections.OptionsInputScreen:
                        title.Append("Input - Options Screen");

                        // Assemble list of columns (designs)
                        IList<BEoptDesign> designList = new List<BEoptDesign>();
                        // Column order: Existing for retrofit, Reference unless the reference
                        // building is a user design, Start in optimization mode, then every
                        // remaining design in Designs order. When the reference building is a user
                        // design, the Reference design is left out of the columns entirely.
                        if (ApplicationType == ApplicationTypeEnum.retrofit)
                        {
                            designList.Add(GetDesign(BEoptDesign.DesignTypeEnum.Existing));
                        }
                        if (ReferenceBuilding.Type != RefBldgType.UserDesign)
                        {
                            designList.Add(GetDesign(BEoptDesign.DesignTypeEnum.Reference));
                        }
                        if (AnalysisMode.Index == AnalysisModeEnum.optimization)
                        {
                            designList.Add(GetDesign(BEoptDesign.DesignTypeEnum.Start));
                        }
                        foreach (BEoptDesign d in Designs)
                        {
                            // Contains keeps a design from being listed twice when it was already
                            // added above.
                            if (!designList.Contains(d))
                            {
                                if (d.DesignType != BEoptDesign.DesignTypeEnum.Reference || ReferenceBuilding.Type != RefBldgType.UserDesign)
                                    designList.Add(d);
                            }
                        }

                        // Write headers
                        header1.Append("Group Name,Category Name,Option Name,");
                        // The second header row puts Selected under each design column, after
                        // three empty cells that sit under Group, Category and Option.
                        header2.Append(",,,");

                        // Design names
                        foreach (BEoptDesign d in designList)
                        {
                            header1.Append(CommonMethods.CsvFormat(d.Name) + ",");
                            header2.Append("Selected,");
                        }

                        FinalizeReportSection(title, header1, header2, header3, sw, ",", false);
                        // Groups come in project order. Within each group come the case's visible
                        // categories of that group, and within each category every option, with an
                        // x in each design column whose corresponding design option is selected.
                        foreach (Group g in BEoptProject.Groups)
                        {
                            sw.WriteLine(",," + CommonMethods.CsvFormat(g.Name));

                            // Iterate through each category in project
                            foreach (CaseCategory cc in CaseCategories)
                            {
                                // Group/category header
                                if ((Group)cc.Category.Group == g && cc.IsCategoryVisible == true)
                                {
                                    sw.WriteLine(",,," + CommonMethods.CsvFormat(cc.Category.Name));

                                    // Iterate through each option in category
                                    foreach (Option opt in cc.Category.Options)
                                    {
                                        sw.Write(",,,," + CommonMethods.CsvFormat(opt.Name) + ",");

                                        // Check to see if selected for each design
                                        foreach (BEoptDesign d in designList)
                                        {
                                            // Each design column ends with a comma whether or not
                                            // the x is written, so empty cells keep the columns
                                            // aligned.
                                            if (opt.GetCorrespondingDesignOption(d).Selected == true)
                                                sw.Write("x");

                                            sw.Write(",");
                                        }
                                        sw.WriteLine();
                                    }
                                }
                            }
                        }

                        currSections++;
                        UpdateProgressBar.Invoke(numReportsGenerated + (float)(currSections) / totalSections, numReportsToGenerate);
                        break;
                    case InputReportSections.SiteInputScreen:
                        title.Append("Input - Site Screen");
                        header1.Append("Input,Value,Units");
                        FinalizeReportSection(title, header1, header2, header3, sw, ",", false);

                        // Only the weather file name is written, without its folder.
                        sw.WriteLine(",,EPW Location," + CommonMethods.CsvFormat(Path.GetFileName(WeatherFileName)));
                        sw.WriteLine(",,Terrain," + Terrain);
                        sw.WriteLine(",,GroundConductivity," + GroundConductivity);
                        sw.WriteLine(",,Project Analysis Period," + Economics.AnalysisPd + ",years");
                        // Rates are stored as fractions and written as percentages: 0.03 is
                        // written as 3.
                        sw.WriteLine(",,Inflation Rate," + (Economics.InflationRate * 100) + ",%");
                        sw.WriteLine(",,Discount Rate (Real)," + (Economics.RealDiscountRate * 100) + ",%");

                        // New construction reports mortgage terms and both income tax rates.
                        // Retrofit reports loan terms only for non-cash payment types, adds the
                        // tax rates only for tax-deductible loans, and writes 100% cash otherwise.
                        if (ApplicationType == ApplicationTypeEnum.newConstruction)
                        {
                            sw.WriteLine(",,Down Payment," + (Economics.DownPayment * 100) + ",%");
                            sw.WriteLine(",,Mortgage Period," + Economics.LoanPd + ",years");
                            sw.WriteLine(",,Mortgage Interest Rate," + (Economics.NomLoanInterestRate * 100) + ",%");
                            sw.WriteLine(",,"+ CommonMethods.CsvFormat("Marginal Income Tax Rate, Federal") + "," + (Economics.FederalIncomeTaxRate * 100) + ",%");
                            sw.WriteLine(",," + CommonMethods.CsvFormat("Marginal Income Tax Rate, State") + "," + (Economics.StateIncomeTaxRate * 100) + ",%");
                        }
                        else
                        {
                            if (Economics.RetrofitPaymentType != EnumRetrofitPaymentType.Cash)
                            {
                                sw.WriteLine(",,Cash Payment," + (Economics.DownPayment * 100) + ",%");
                                sw.WriteLine(",,Payment Type," + Economics.RetrofitPaymentType);
                                sw.WriteLine(",,Loan Period," + Economics.LoanPd + ",years");
                                sw.WriteLine(",,Loan Interest Rate," + (Economics.NomLoanInterestRate * 100) + ",%");
                                if (Economics.RetrofitPaymentType == EnumRetrofitPaymentType.TaxDeductibleLoan)
                                {
                                    sw.WriteLine(",," + CommonMethods.CsvFormat("Marginal Income Tax Rate, Federal") + "," + (Economics.FederalIncomeTaxRate * 100) + ",%");
                                    sw.WriteLine(",," + CommonMethods.CsvFormat("Marginal Income Tax Rate, State") + "," + (Economics.StateIncomeTaxRate * 100) + ",%");
                                }
                            }
                            else
                            {
                                sw.WriteLine(",,Cash Payment,100,%");
                            }

                        }

                        sw.WriteLine(",,Efficiency Material Cost Multiplier," + Economics.EfficiencyMaterialCostMultiplier);
                        sw.WriteLine(",,Efficiency Labor Cost Multiplier," + Economics.EfficiencyLaborCostMultiplier);
                        sw.WriteLine(",,PV Material Cost Multiplier," + Economics.PVMaterialCostMultiplier);
                        sw.WriteLine(",,PV Labor Cost Multiplier," + Economics.PVLaborCostMultiplier);

                        #region Incentives

                        // Only enabled incentives are written. Each row label joins PV or
                        // Efficiency, the entity, the fuel type when set, Tax Credit or Rebate,
                        // and the incentive type, each followed by a space.
                        foreach (Incentive inc in Economics.Incentives)
                        {
                            if (inc.Enabled)
                            {
                                string incEntityName = inc.Entity.ToString().Trim() + " ";
                                string incType = inc.Type.ToString().Trim() + " ";
                                string incTaxCredit = inc.IsTaxCredit ? "Tax Credit " : "Rebate ";
                                string incIsPV = inc.IsPV ? "PV " : "Efficiency ";
                                string incFuelType = inc.FuelType != null ? inc.FuelType.Name + " " : "";

                                // A tiered incentive writes three rows per tier: the minimum with
                                // kW or % units, the value with the incentive's units, and the
                                // to-next-tier value.
                                if (inc.UseTiers)
                                {
                                    string tierMinType = (inc.TiersMinType == CommonEnums.EnumIncentiveTierMinType.kW) ? "kW" : "%";
                                    foreach (IncentiveTier t in inc.Tiers)
                                    {
                                        sw.WriteLine(",," + incIsPV + incEntityName + incFuelType + incTaxCredit + incType + "Tier #" + t.Number + " Min," + t.Min + "," + tierMinType);
                                        sw.WriteLine(",," + incIsPV + incEntityName + incFuelType + incTaxCredit + incType + "Tier #" + t.Number + " Value," + t.Value + "," + inc.ValueUnits);
                                        sw.WriteLine(",," + incIsPV + incEntityName + incFuelType + incTaxCredit + incType + "Tier #" + t.Number + " To Next Tier," + t.ToNextTier);
                                    }
                                }
                                else
                                {
                                    // A percent incentive is stored as a fraction and written
                                    // multiplied by 100. Other types are written as stored.
                                    if (inc.Type == CommonEnums.EnumIncentiveType.Percent)
                                    {
                                        sw.WriteLine(",," + incIsPV + incEntityName + incFuelType + incTaxCredit + incType + "Value," + (inc.Value * 100) + "," + inc.ValueUnits);
                                    }
                                    else
                                    {
                                        sw.WriteLine(",," + incIsPV + incEntityName + incFuelType + incTaxCredit + incType + "Value," + (inc.Value) + "," + inc.ValueUnits);
                                    }
                                }

                                // Term and escalation rows appear only for per-kWh PV incentives.
                                if (inc.Type == CommonEnums.EnumIncentiveType.PerKWh && inc.IsPV == true)
                                {
                                    sw.WriteLine(",," + incIsPV + incEntityName + incFuelType + incTaxCredit + incType + "Term," + inc.Term + ",years");
                                    sw.WriteLine(",," + incIsPV + incEntityName + incFuelType + incTaxCredit + incType + "Escalation (Nominal)," + (inc.Escalation * 100) + ",%/year");
                                }
                            }
                        }
                        // Limit rows are written only for the maximums that are set. The percent
                        // maximum is written multiplied by 100.
                        foreach (IncentiveLimit inclimit in Economics.IncentiveLimits)
                        {
                            string incEntityName = inclimit.Entity.ToString().Trim() + " ";
                            string incTaxCredit = inclimit.IsTaxCredit ? "Tax Credit " : "Rebate ";
                            string incIsPV = inclimit.IsPV ? "PV " : "Efficiency ";
                            if (inclimit.MaxAmount != null)
                            {
                                sw.WriteLine(",," + incIsPV + incEntityName + incTaxCredit + "Max Amount," + inclimit.MaxAmount + ",$");
                            }
                            if (inclimit.MaxPercent != null)
                            {
                                sw.WriteLine(",," + incIsPV + incEntityName + incTaxCredit + "Max Percent," + (inclimit.MaxPercent * 100) + ",%");
                            }

                        }

                        // Electricity rows depend on the rate type: the two file-based types write
                        // a file name, and any other type writes marginal rate, fixed charge and
                        // average rate.
                        sw.WriteLine(",," + "Electricity Rate Type," + CaseFuelElectricity.MarginalRateType);

                        if (CaseFuelElectricity.MarginalRateType == MarginalRateTypes.OpenEI)
                            sw.WriteLine(",,Electricity Utility Rate," + CaseFuelElectricity.OpenEIfilename);
                        else if (CaseFuelElectricity.MarginalRateType == MarginalRateTypes.UserComplex)
                            sw.WriteLine(",,Electricity Utility Rate," + CaseFuelElectricity.CustomRateFilename);
                        else
                        {
                            sw.WriteLine(",,Electricity Marginal Rate," + CaseFuelElectricity.MarginalRate + ",$/kWh");
                            sw.WriteLine(",,Electricity Fixed Charge," + CaseFuelElectricity.MonthlyFixedCharge + ",$/month");
                            sw.WriteLine(",,Electricity Average Rate," + CaseFuelElectricity.AvgRate + ",$/kWh");
                        }

                        sw.WriteLine(",,Electricity Fuel Escalation (Real)," + CaseFuelElectricity.RealEscalationRate * 100 + ",%/year");
                        sw.WriteLine(",,Electricity PV Production Type," + CaseFuelElectricity.PVProductionType);
                        // Sellback rows appear only for net metering with sellback, and the rate
                        // itself only when it is user-specified. A feed-in tariff writes its
                        // hourly value and its escalation instead.
                        if (CaseFuelElectricity.PVProductionType == PVProductionTypes.NetMeteringWithSellback)
                        {
                            sw.WriteLine(",,Electricity Net Metering Annual Excess Sellback Rate Type," + CaseFuelElectricity.SellbackRateType);
                            if (CaseFuelElectricity.SellbackRateType == SellbackRateTypes.UserSpecified)
                            {
                                sw.WriteLine(",,Electricity Net Metering Annual Excess Sellback Rate," + CaseFuelElectricity.SellbackRate + ",$/kWh");
                            }
                        }
                        else if (CaseFuelElectricity.PVProductionType == PVProductionTypes.FeedInTariff)
                        {
                            sw.WriteLine(",,Electricity Feed-In Tariff Hourly Value," + CaseFuelElectricity.FeedInTariffHourlyValue + ",$/kWh");
                            sw.WriteLine(",,Electricity Feed-In Tariff Escalation Rate (Real)," + CaseFuelElectricity.FeedInTariffEscalationRate + ",%/yr");
                        }
                        // A non-negative per-kW connection fee is written. A negative one selects
                        // the flat monthly fee instead.
                        if (CaseFuelElectricity.PVConnectionFeePerkW >= 0)
                        {
                            sw.WriteLine(",,Electricity Monthly Grid Connection Fee," + CaseFuelElectricity.PVConnectionFeePerkW + "$/kW/month");
                        }
                        else
                        {
                            sw.WriteLine(",,Electricity Monthly Grid Connection Fee," + CaseFuelElectricity.PVConnectionFee + "$/month");
                        }

                        sw.WriteLine(",,Electricity Source/Site Ratio," + CaseFuelElectricity.SourceToSiteRatio);

                        // The annual-factor CO2e type writes the factor, and any other type writes
                        // the file name.
                        if (CaseFuelElectricity.CO2eType == CO2eTypes.AnnualFactor)
                            sw.WriteLine(",,Electricity CO2e Factor," + CaseFuelElectricity.CO2eFactor + ",lb/MWh");
                        else
                            sw.WriteLine(",,Electricity CO2e File," + CaseFuelElectricity.CO2eFile);

                        // The remaining fuels write fixed rows with no branches.
                        sw.WriteLine(",,Natural Gas Rate Type," + CaseFuelNaturalGas.MarginalRateType);
                        sw.WriteLine(",,Natural Gas Marginal Rate," + CaseFuelNaturalGas.MarginalRate + ",$/therm");
                        sw.WriteLine(",,Natural Gas Fixed Charge," + CaseFuelNaturalGas.MonthlyFixedCharge + ",$/month");
                        sw.WriteLine(",,Natural Gas Average Rate," + CaseFuelNaturalGas.AvgRate + ",$/therm");
                        sw.WriteLine(",,Natural Gas Fuel Escalation (Real)," + CaseFuelNaturalGas.RealEscalationRate * 100 + ",%/year");
                        sw.WriteLine(",,Natural Gas Source/Site Ratio," + CaseFuelNaturalGas.SourceToSiteRatio);
                        sw.WriteLine(",,Natural Gas CO2e Factor," + CaseFuelNaturalGas.CO2eFactor + ",lb/MBtu");

                        sw.WriteLine(",,Oil Rate Type," + CaseFuelOil.MarginalRateType);
                        sw.WriteLine(",,Oil Marginal Rate," + CaseFuelOil.MarginalRate + ",$/gal");
                        sw.WriteLine(",,Oil Fuel Escalation (Real)," + CaseFuelOil.RealEscalationRate * 100 + ",%/year");
                        sw.WriteLine(",,Oil Source/Site Ratio," + CaseFuelOil.SourceToSiteRatio);
                        sw.WriteLine(",,Oil CO2e Factor," + CaseFuelOil.CO2eFactor + ",lb/MBtu");

                        sw.WriteLine(",,Propane Rate Type," + CaseFuelPropane.MarginalRateType);
                        sw.WriteLine(",,Propane Marginal Rate," + CaseFuelPropane.MarginalRate + ",$/gal");
                        sw.WriteLine(",,Propane Fuel Escalation (Real)," + CaseFuelPropane.RealEscalationRate * 100 + ",%/year");
                        sw.WriteLine(",,Propane Source/Site Ratio," + CaseFuelPropane.SourceToSiteRatio);
                        sw.WriteLine(",,Propane CO2e Factor," + CaseFuelPropane.CO2eFactor + ",lb/MBtu");

                        #endregion

                        currSections++;
                        UpdateProgressBar.Invoke(numReportsGenerated + (float)(currSections) / totalSections, numReportsToGenerate);
                        break;
                }

                // Every input section sets a title, so two blank lines follow each one.
                if (title.ToString().Length > 0)
                {
                    sb.Clear();
                    sb.AppendLine();
                    sb.AppendLine();
                    sw.Write(sb.ToString());
                }
            }
            #endregion

            #region Output
            // Each pass needs output and at least one loaded point. Otherwise it writes nothing.
            foreach (bool isOptimalPoints in pointTypes)
            {
                if (HasOutput && OutputPoints.Count > 0)
                {
                    string optText = isOptimalPoints ? "Optimal " : "";

                    SQLiteCommand cmd = DBManagement.OutputTempDBCommand;

                    cmd.Parameters.Clear();
                    // The project database is attached as PROJECTDB so
                    // ReportOutputPointOptionNames can join the option, category and group tables.
                    // Single quotes in the path are doubled for the SQL string literal. The
                    // finally block detaches it even when a section throws.
                    cmd.CommandText = "ATTACH '" + DBManagement.TempProjectDBPath.Replace("'", "''") + "' AS PROJECTDB";
                    cmd.ExecuteNonQuery();

                    try
                    {
                        // Same content as VisibleCategories, captured once for every section of
                        // this pass.
                        IList<Category> visibleCategories = CaseCategories.Where(c => c.IsCategoryVisible).Select(c => c.Category).ToList();

                        // Iterate through each available output point
                        // Reference building = Start point of optimization
                        // Optimized designs = data points in optimization
                        IDictionary<int, string> outputPoints = new Dictionary<int, string>();

                        cmd.Parameters.Clear();
                        cmd.Parameters.Add(new SQLiteParameter("@CaseID", ID));

                        cmd.CommandText = "SELECT OutputPointID FROM BEoptOutputPoint WHERE CaseID = @CaseID AND IsRefBldg = 1";
                        // The reference point's ID is read from the database. Later sections fall
                        // back to its values when a point has none of its own.
                        int refPointID = int.Parse(cmd.ExecuteScalar().ToString());

                        cmd.Parameters.Clear();
                        cmd.Parameters.Add(new SQLiteParameter("@CaseID", ID));
                        // The optimal pass reads only points that have an OptimalDisplayOrder, in
                        // that order. The all-points pass reads every point by iteration and point
                        // number.
                        if (isOptimalPoints)
                        {
                            cmd.CommandText = "SELECT OutputPointID, OutputPointName, IsRefBldg, OptimalDisplayOrder FROM BEoptOutputPoint WHERE CaseID = @CaseID AND OptimalDisplayOrder IS NOT NULL ORDER BY OptimalDisplayOrder;";
                        }
                        else
                        {
                            cmd.CommandText = "SELECT OutputPointID, OutputPointName, IsRefBldg, OptimalDisplayOrder FROM BEoptOutputPoint WHERE CaseID = @CaseID ORDER BY IterationNum, PointNum;";
                        }

                        int optIter = 0;
                        using (SQLiteDataReader reader = cmd.ExecuteReader())
                        {
                            if (reader.HasRows)
                            {
                                while (reader.Read())
                                {
                                    int opID = reader.GetInt32(0);
                                    string opName = reader.GetString(1);
                                    bool isRef = reader.GetBoolean(2);
                                    // A null display order becomes -1.
                                    int opDO = (reader.IsDBNull(3)) ? -1 : reader.GetInt32(3);

                                    if (isOptimalPoints)
                                    {
                                        // In the optimal pass names are replaced: a display order
                                        // of 0 becomes Start unless the point is the reference
                                        // point, which keeps its stored name, and every other
                                        // point is numbered in order. Example: rows (reference,
                                        // 0), (5), (9) become the stored name, Optimal #1 and
                                        // Optimal #2.
                                        if (!isRef || opDO != 0)
                                        {
                                            if (opDO == 0)
                                            {
                                                opName = "Start";
                                            }
                                            else
                                            {
                                                optIter++;
                                                opName = "Optimal #" + optIter.ToString();
                                            }
                                        }
                                    }
                                    // Each output point ID becomes one row in every section,
                                    // written by enumerating this dictionary's keys.
                                    outputPoints.Add(opID, opName);
                                }
                            }
                        }

                        // Each section writes a header block and then one row per output point,
                        // starting with two empty cells and the point label.
                        foreach (OutputReportSections section in Enum.GetValues(typeof(OutputReportSections)))
                        {
                            StringBuilder title = new StringBuilder();
                            StringBuilder header1 = new StringBuilder();
                            StringBuilder header2 = new StringBuilder();
                            StringBuilder header3 = new StringBuilder();

                            switch (section)
                            {
                                case OutputReportSections.OptionNames:
                                    title.Append(optText + "Output - Option Names");

                                    // Category names
                                    foreach (Category c in visibleCategories)
                                    {
                                        header1.Append(CommonMethods.CsvFormat(c.Name));
                                        header1.Append(",");
                                    }

                                    FinalizeReportSection(title, header1, header2, header3, sw, ",", true);

                                    // The reference point's options are read once and serve as the
                                    // fallback for any category a point has no row for.
                                    IDictionary<int, Tuple<string, int>> refCategoryOption = ReportOutputPointOptionNames(cmd, refPointID);

                                    foreach (int outputPointID in outputPoints.Keys)
                                    {
                                        sw.Write(",," + CommonMethods.CsvFormat(outputPoints[outputPointID]) + ",");
                                        // Each point's options are read with one query per point.
                                        IDictionary<int, Tuple<string, int>> categoryOption = ReportOutputPointOptionNames(cmd, outputPointID);

                                        // Iterate through visible categories
                                        foreach (Category category in visibleCategories)
                                        {
                                            Tuple<string, int> o;

                                            // Check if this output point has selected option for this category
                                            if (categoryOption.ContainsKey(category.ID))
                                            {
                                                o = categoryOption[category.ID];
                                            }
                                            // Otherwise we assume that the reference building has the same option
                                            else if (refCategoryOption.ContainsKey(category.ID))
                                            {
                                                o = refCategoryOption[category.ID];
                                            }
                                            else
                                            {
                                                // NA marks a category for which neither the point
                                                // nor the reference point has an option.
                                                o = new Tuple<string, int>("NA", errorNum);
                                            }

                                            string optionText = o.Item1;

                                            // If EconLifetime <= 0, Measure is a wear out measure
                                            if (o.Item2 == (int)RetrofitEvalType.EvalWearOut && ApplicationType == ApplicationTypeEnum.retrofit && !Design2.AllSelectedEconPropsInCategoryAreTheSpecifiedValue(category, EconomicType.Lifetime, Ex_BEopt_Des, 0))
                                            {
                                                // Wear Out is appended only when all of these hold:
                                                // the option's eval type is wear-out, the case is
                                                // retrofit, the working design's lifetimes in this
                                                // category are not all 0, and they are not all the
                                                // infinite lifetime value.
                                                if (!Design2.AllSelectedEconPropsInCategoryAreTheSpecifiedValue(category, EconomicType.Lifetime, Ex_BEopt_Des, EconomicProperty.InfiniteLifetimeValue, true))
                                                {
                                                    optionText += " (Wear Out)";
                                                }
                                            }
                                            sw.Write(CommonMethods.CsvFormat(optionText));
                                            sw.Write(",");
                                        }
                                        sw.WriteLine();
                                    }

                                    currSections++;
                                    UpdateProgressBar.Invoke(numReportsGenerated + (float)(currSections) / totalSections, numReportsToGenerate);

                                    break;
                                case OutputReportSections.CostEnergyGraphMetrics:
                                    IList<int> outputCacheColumnIDs = new List<int>();

                                    title.Append(optText + "Output - Cost/Energy Graph Metrics");

                                    // Iterate through metrics in the "Cost/Energy Graph" in order to generate appropriate header
                                    foreach (CommonEnums.EnumCostEnergyMetric metric in Enum.GetValues(typeof(CommonEnums.EnumCostEnergyMetric)).Cast<CommonEnums.EnumCostEnergyMetric>().Distinct())
                                    {
                                        // Distinct drops the repeated values Enum.GetValues
                                        // returns for names that share a value, so each metric
                                        // gives at most one column. X-axis metrics are listed
                                        // first, then Y-axis ones, and outputCacheColumnIDs
                                        // records their IDs in that column order.
                                        OutputCostEnergyMetric outputCEmetric = OutputCostEnergyMetric.GetMetricFromEnum(metric);

                                        // Is metric for x axis of graph
                                        if (outputCEmetric.Axis == "X")
                                        {
                                            header1.Append(CommonMethods.CsvFormat(outputCEmetric.DisplayName));
                                            header1.Append(",");
                                            // X-axis units are always bracketed. For Y-axis
                                            // metrics the units cell is left empty when there are
                                            // no units, but its comma is still written.
                                            header2.Append(CommonMethods.CsvFormat("[" + outputCEmetric.Units + "]"));
                                            header2.Append(",");
                                            // Remember order of IDs for adding values to report table later
                                            outputCacheColumnIDs.Add(outputCEmetric.ID);
                                        }
                                    }

                                    // Same procedure for y-axis values
                                    foreach (CommonEnums.EnumCostEnergyMetric metric in Enum.GetValues(typeof(CommonEnums.EnumCostEnergyMetric)).Cast<CommonEnums.EnumCostEnergyMetric>().Distinct())
                                    {
                                        OutputCostEnergyMetric outputCEmetric = OutputCostEnergyMetric.GetMetricFromEnum(metric);

                                        if (outputCEmetric.Axis == "Y")
                                        {
                                            header1.Append(CommonMethods.CsvFormat(outputCEmetric.DisplayName));
                                            header1.Append(",");
                                            if (!String.IsNullOrEmpty(outputCEmetric.Units))
                                            {
                                                header2.Append(CommonMethods.CsvFormat("[" + outputCEmetric.Units + "]"));
                                            }
                                            header2.Append(",");
                                            outputCacheColumnIDs.Add(outputCEmetric.ID);
                                        }
                                    }

                                    FinalizeReportSection(title, header1, header2, header3, sw, ",", true);

                                    foreach (int outputPointID in outputPoints.Keys)
                                    {
                                        sw.Write(",," + CommonMethods.CsvFormat(outputPoints[outputPointID]) + ",");

                                        cmd.Parameters.Clear();
                                        cmd.Parameters.Add(new SQLiteParameter("@OutputPointID", outputPointID));

                                        // Columns are read by position and stored under metric
                                        // IDs, so column 0 fills key 1, column 2 fills key 19, and
                                        // so on. Every ID recorded in outputCacheColumnIDs must be
                                        // one of these keys for the lookup below.
                                        cmd.CommandText = "SELECT SourceEnergySavingsPercent, AnnualizedCosts, NetPresentValue, LifeCycleCost, SourceEnergySavingsAbs, SiteEnergySavingsAbs, SiteEnergySavingsPercent, SourceEnergyUseAbs, SiteEnergyUseAbs, InternalRateOfReturn, ModifiedInternalRateOfReturn, CO2SavingsAbs, CO2SavingsPercent, CO2UseAbs, SimplePayback, ModifiedPayback, LevelizedCostOfEnergy FROM BEoptOutputPointCostEnergyGraph WHERE OutputPointID = @OutputPointID;";

                                        IDictionary<int, float?> CEGraphValues = new Dictionary<int, float?>();

                                        using (SQLiteDataReader reader = cmd.ExecuteReader())
                                        {
                                            if (reader.HasRows)
                                            {
                                                while (reader.Read())
                                                {
                                                    // In order of query table column
                                                    if (reader.IsDBNull(0)) { CEGraphValues.Add(1, null); } else { CEGraphValues.Add(1, reader.GetFloat(0)); }
                                                    if (reader.IsDBNull(1)) { CEGraphValues.Add(2, null); } else { CEGraphValues.Add(2, reader.GetFloat(1)); }
                                                    if (reader.IsDBNull(2)) { CEGraphValues.Add(19, null); } else { CEGraphValues.Add(19, reader.GetFloat(2)); }
                                                    if (reader.IsDBNull(3)) { CEGraphValues.Add(20, null); } else { CEGraphValues.Add(20, reader.GetFloat(3)); }
                                                    if (reader.IsDBNull(4)) { CEGraphValues.Add(3, null); } else { CEGraphValues.Add(3, reader.GetFloat(4)); }
                                                    if (reader.IsDBNull(5)) { CEGraphValues.Add(4, null); } else { CEGraphValues.Add(4, reader.GetFloat(5)); }
                                                    if (reader.IsDBNull(6)) { CEGraphValues.Add(5, null); } else { CEGraphValues.Add(5, reader.GetFloat(6)); }
                                                    if (reader.IsDBNull(7)) { CEGraphValues.Add(7, null); } else { CEGraphValues.Add(7, reader.GetFloat(7)); }
                                                    if (reader.IsDBNull(8)) { CEGraphValues.Add(8, null); } else { CEGraphValues.Add(8, reader.GetFloat(8)); }
                                                    if (reader.IsDBNull(9)) { CEGraphValues.Add(17, null); } else { CEGraphValues.Add(17, reader.GetFloat(9)); }
                                                    if (reader.IsDBNull(10)) { CEGraphValues.Add(18, null); } else { CEGraphValues.Add(18, reader.GetFloat(10)); }
                                                    if (reader.IsDBNull(11)) { CEGraphValues.Add(21, null); } else { CEGraphValues.Add(21, reader.GetFloat(11)); }
                                                    if (reader.IsDBNull(12)) { CEGraphValues.Add(22, null); } else { CEGraphValues.Add(22, reader.GetFloat(12)); }
                                                    if (reader.IsDBNull(13)) { CEGraphValues.Add(23, null); } else { CEGraphValues.Add(23, reader.GetFloat(13)); }
                                                    if (reader.IsDBNull(14)) { CEGraphValues.Add(27, null); } else { CEGraphValues.Add(27, reader.GetFloat(14)); }
                                                    if (reader.IsDBNull(15)) { CEGraphValues.Add(28, null); } else { CEGraphValues.Add(28, reader.GetFloat(15)); }
                                                    if (reader.IsDBNull(16)) { CEGraphValues.Add(29, null); } else { CEGraphValues.Add(29, reader.GetFloat(16)); }
                                                }
                                            }
                                        }

                                        foreach (int outputCacheColumnID in outputCacheColumnIDs)
                                        {
                                            // A null value is written as the text of double.NaN,
                                            // so the column stays filled.
                                            if (CEGraphValues[outputCacheColumnID] != null)
                                            {
                                                sw.Write(CommonMethods.CsvFormat(CEGraphValues[outputCacheColumnID].ToString()));
                                                sw.Write(",");
                                            }
                                            // Output point not selected, deleted, made invalid
                                            else
                                            {
                                                sw.Write(double.NaN);
                                                sw.Write(",");
                                            }
                                        }
                                        sw.WriteLine();
                                    }
                                    currSections++;
                                    UpdateProgressBar.Invoke(numReportsGenerated + (float)(currSections) / totalSections, numReportsToGenerate);
                                    break;
                                case OutputReportSections.EndUseGraphMetrics:
                                    IList<Tuple<int, int>> metricEndUses = new List<Tuple<int, int>>();

                                    title.Append(optText + "Output - End Use Graph Metrics");

                                    // Iterate through each end use metric in "End Use Graph"
                                    foreach (EnumEndUseMetric outputIDs in Enum.GetValues(typeof(EnumEndUseMetric)).Cast<EnumEndUseMetric>().Distinct())
                                    {
                                        // Use first element _outputPoints only to extrapolate resulting end uses
                                        foreach (EndUseValue eu in OutputPoints[0].AllEndUseValues)
                                        {
                                            // Headers come only from the end uses of the first
                                            // loaded output point, grouped by metric in enum
                                            // order. Each column records its (metric ID, end use
                                            // ID) pair.
                                            if (eu.Metric.ID == (int)outputIDs)
                                            {
                                                header1.Append(CommonMethods.CsvFormat(eu.Metric.DisplayName));
                                                header1.Append(",");
                                                // End uses that have a fuel type show its letter in
                                                // parentheses after the name.
                                                if (eu.EndUse.FuelType != null)
                                                {
                                                    header2.Append(CommonMethods.CsvFormat(eu.EndUse.OutputName + " (" + eu.EndUse.FuelType.Letter + ")"));
                                                    header2.Append(",");
                                                }
                                                else
                                                {
                                                    header2.Append(CommonMethods.CsvFormat(eu.EndUse.OutputName));
                                                    header2.Append(",");
                                                }
                                                header3.Append(CommonMethods.CsvFormat("[" + eu.Metric.Units + "]"));
                                                header3.Append(",");

                                                // Remember order of columns
                                                metricEndUses.Add(new Tuple<int, int>(eu.Metric.ID, eu.EndUse.ID));
                                            }
                                        }
                                    }

                                    FinalizeReportSection(title, header1, header2, header3, sw, ",", true);

                                    // Reference values are read once. For each point, a pair
                                    // missing from its own values falls back to the reference
                                    // value, then to -99999.
                                    IDictionary<Tuple<int, int>, float> refEndUseValues = ReportEndUseValues(cmd, refPointID);

                                    foreach (int outputPointID in outputPoints.Keys)
                                    {
                                        sw.Write(",," + CommonMethods.CsvFormat(outputPoints[outputPointID]) + ",");

                                        IDictionary<Tuple<int, int>, float> endUseValues = ReportEndUseValues(cmd, outputPointID);

                                        foreach (Tuple<int, int> t in metricEndUses)
                                        {
                                            float endUse;
                                            if (endUseValues.ContainsKey(t))
                                            {
                                                endUse = endUseValues[t];
                                            }
                                            else if (refEndUseValues.ContainsKey(t))
                                            {
                                                endUse = refEndUseValues[t];
                                            }
                                            else
                                            {
                                                endUse = errorVal;
                                            }
                                            sw.Write(CommonMethods.CsvFormat(endUse.ToString()));
                                            sw.Write(",");
                                        }
                                        sw.WriteLine();
                                    }

                                    currSections++;
                                    UpdateProgressBar.Invoke(numReportsGenerated + (float)(currSections) / totalSections, numReportsToGenerate);
                                    break;
                                case OutputReportSections.OptionsGraphMetrics:
                                    IList<Tuple<int, int>> outputMetricIDs = new List<Tuple<int, int>>();

                                    title.Append(optText + "Output - Options Graph Metrics");

                                    // Iterate through each metric in "Options Graph"
                                    foreach (CommonEnums.EnumOptionsMetric outputIDs in Enum.GetValues(typeof(CommonEnums.EnumOptionsMetric)).Cast<CommonEnums.EnumOptionsMetric>().Distinct())
                                    {
                                        // Columns are every options metric crossed with every
                                        // visible category, metric first: with 2 metrics and 3
                                        // visible categories there are 6 columns.
                                        OutputOptionsMetric metric = OutputOptionsMetric.GetMetricFromEnum(outputIDs);
                                        foreach (CaseCategory cc in CaseCategories)
                                        {
                                            if (cc.IsCategoryVisible == true)
                                            {
                                                header1.Append(CommonMethods.CsvFormat(metric.DisplayName));
                                                header1.Append(",");
                                                header2.Append(CommonMethods.CsvFormat(cc.Category.Name));
                                                header2.Append(",");
                                                header3.Append(CommonMethods.CsvFormat("[" + metric.Units + "]"));
                                                header3.Append(",");
                                                outputMetricIDs.Add(new Tuple<int, int>(metric.ID, cc.Category.ID));
                                            }
                                        }
                                    }

                                    FinalizeReportSection(title, header1, header2, header3, sw, ",", true);

                                    IDictionary<int, Tuple<float, float>> refOptionsValues = ReportOutputPointOptionsValues(cmd, refPointID);

                                    foreach (int outputPointID in outputPoints.Keys)
                                    {
                                        sw.Write(",," + CommonMethods.CsvFormat(outputPoints[outputPointID]) + ",");
                                        
                                        IDictionary<int, Tuple<float, float>> optionsValues = ReportOutputPointOptionsValues(cmd, outputPointID);

                                        foreach (Tuple<int, int> t in outputMetricIDs)
                                        {
                                            Tuple<float, float> optionValue;
                                            // Values are looked up by category only, and the
                                            // metric decides which half of the pair is written:
                                            // IncrCapCost writes the capital cost, and every other
                                            // metric writes the present value.
                                            if (optionsValues.ContainsKey(t.Item2))
                                            {
                                                optionValue = optionsValues[t.Item2];
                                            }
                                            else if (refOptionsValues.ContainsKey(t.Item2))
                                            {
                                                optionValue = refOptionsValues[t.Item2];
                                            }
                                            else
                                            {
                                                optionValue = new Tuple<float, float>(errorVal, errorVal);
                                            }

                                            // Incremental cost
                                            if (t.Item1 == (int)CommonEnums.EnumOptionsMetric.IncrCapCost)
                                            {
                                                sw.Write(CommonMethods.CsvFormat(optionValue.Item1.ToString()));
                                            }
                                            // Present value
                                            else
                                            {
                                                sw.Write(CommonMethods.CsvFormat(optionValue.Item2.ToString()));
                                            }
                                            sw.Write(",");
                                        }
                                        sw.WriteLine();
                                    }

                                    currSections++;
                                    UpdateProgressBar.Invoke(numReportsGenerated + (float)(currSections) / totalSections, numReportsToGenerate);
                                    break;
                                case OutputReportSections.SimulationEndUses:
                                    IList<int> allowableEndUses = new List<int>();

                                    title.Append(optText + "Output - Simulation End Uses");

                                    // Columns cover the end uses present in the reference point's
                                    // data whose units are not $/yr, one per year from 1 to the
                                    // analysis period: with a 30-year period, each end use takes
                                    // 30 columns.
                                    IDictionary<int, IList<Tuple<float, int, int>>> refEndUses = ReportSimEndUses(cmd, refPointID);

                                    foreach (EndUse  endUse in BEoptProject.EndUses)
                                    {
                                        if (refEndUses.ContainsKey(endUse.ID) && endUse.Units != "$/yr")
                                        {
                                            for (int i = 1; i <= Economics.AnalysisPd; i++)
                                            {
                                                header1.Append("Year ");
                                                header1.Append(i);
                                                header1.Append(",");
                                                if (endUse.FuelType != null)
                                                {
                                                    header2.Append(CommonMethods.CsvFormat(endUse.OutputName + " (" + endUse.FuelType.Letter + ")"));
                                                    header2.Append(",");
                                                }
                                                else
                                                {
                                                    header2.Append(CommonMethods.CsvFormat(endUse.OutputName));
                                                    header2.Append(",");
                                                }
                                                header3.Append(CommonMethods.CsvFormat("[" + endUse.Units + "]"));
                                                header3.Append(",");
                                            }
                                            allowableEndUses.Add(endUse.ID);

                                        }
                                    }

                                    FinalizeReportSection(title, header1, header2, header3, sw, ",", true);

                                    foreach (int outputPointID in outputPoints.Keys)
                                    {
                                        sw.Write(",," + CommonMethods.CsvFormat(outputPoints[outputPointID]) + ",");

                                        IDictionary<int, IList<Tuple<float, int, int>>> endUseValues = ReportSimEndUses(cmd, outputPointID);

                                        foreach (int allowableEndUse in allowableEndUses)
                                        {
                                            // Always true here, since allowableEndUses was filled
                                            // only from keys of refEndUses.
                                            if (refEndUses.ContainsKey(allowableEndUse))
                                            {
                                                int i = 1;
                                                while (i <= Economics.AnalysisPd)
                                                {
                                                    Tuple<float, int, int> endUse = null;
                                                    // For year i, the point's first row with StartYear ≤
                                                    // i ≤ EndYear is used. Example: a row covering years
                                                    // 1 to 10 serves each of those ten years.
                                                    if (endUseValues.ContainsKey(allowableEndUse))
                                                    {
                                                        endUse = (from d in endUseValues[allowableEndUse]
                                                                where d.Item2 <= i && !(d.Item3 < i) // start year <= yr and end year >= yr
                                                                select d).FirstOrDefault();
                                                    }

                                                    // Without such a row, the reference point's row
                                                    // starting in year 1 is used, and failing that the
                                                    // -99999 sentinel.
                                                    if ((endUse == null) && refEndUses.ContainsKey(allowableEndUse))
                                                    {
                                                        endUse = (from d in refEndUses[allowableEndUse]
                                                                where d.Item2 == 1
                                                                select d).FirstOrDefault();
                                                    }

                                                    if (endUse == null)
                                                    {
                                                        endUse = new Tuple<float, int, int>(errorVal, errorNum, errorNum);
                                                    }
                                                    sw.Write(CommonMethods.CsvFormat(endUse.Item1.ToString()));
                                                    sw.Write(",");

                                                    i++;
                                                }
                                            }
                                        }
                                        sw.WriteLine();
                                    }

                                    currSections++;
                                    UpdateProgressBar.Invoke(numReportsGenerated + (float)(currSections) / totalSections, numReportsToGenerate);
                                    break;
                                case OutputReportSections.SimulationUtilityBills:
                                    IList<Tuple<int, string>> allowableFuelTypeEndUseIDs = new List<Tuple<int, string>>();

                                    title.Append(optText + "Output - Simulation Utility Bills");

                                    // $/yr end uses form the bill columns, one per year. Each
                                    // records its fuel type ID and end use name, so these end uses
                                    // need a fuel type.
                                    foreach (EndUse endUse in BEoptProject.EndUses)
                                    {
                                        if (endUse.Units == "$/yr")
                                        {
                                            for (int i = 1; i <= Economics.AnalysisPd; i++)
                                            {
                                                header1.Append("Year ");
                                                header1.Append(i);
                                                header1.Append(",");
                                                if (endUse.FuelType != null)
                                                {
                                                    header2.Append(CommonMethods.CsvFormat(endUse.OutputName + " (" + endUse.FuelType.Letter + ")"));
                                                    header2.Append(",");
                                                }
                                                else
                                                {
                                                    header2.Append(CommonMethods.CsvFormat(endUse.OutputName));
                                                    header2.Append(",");
                                                }
                                                header3.Append(CommonMethods.CsvFormat("[" + endUse.Units + "]"));
                                                header3.Append(",");
                                            }
                                            allowableFuelTypeEndUseIDs.Add(new Tuple<int, string>(endUse.FuelType.ID, endUse.Name));
                                        }
                                    }

                                    FinalizeReportSection(title, header1, header2, header3, sw, ",", true);

                                    // Reference bills are read once. Bills are keyed by fuel type
                                    // ID.
                                    IDictionary<int, IList<Tuple<float, float, float, float, int, int>>> refUtilBills = ReportSimUtilBills(cmd, refPointID);

                                    foreach (int outputPointID in outputPoints.Keys)
                                    {
                                        sw.Write(",," + CommonMethods.CsvFormat(outputPoints[outputPointID]) + ",");

                                        IDictionary<int, IList<Tuple<float, float, float, float, int, int>>> utilBills = ReportSimUtilBills(cmd, outputPointID);

                                        // The case must have a fuel for each fuel type ID, because
                                        // First throws when none matches.
                                        foreach (Tuple<int, string> fuelTypeEndUseID in allowableFuelTypeEndUseIDs)
                                        {
                                            // Retrieve corresponding case fuel object for casting into simulation util bill
                                            CaseFuel caseFuel = Fuels.Where(cf => cf.FuelTypeID == fuelTypeEndUseID.Item1).First();

                                            // Iterate from initial year to final analysis year
                                            int i = 1;
                                            while (i <= Economics.AnalysisPd)
                                            {
                                                // Year selection follows the end-use section: the
                                                // point's row covering year i, then the reference
                                                // row starting in year 1, then sentinels.
                                                Tuple<float, float, float, float, int, int> endUse = null;

                                                // Use the simulation corresponding to current year if it exists
                                                if (utilBills.ContainsKey(fuelTypeEndUseID.Item1))
                                                {
                                                    endUse = (from d in utilBills[fuelTypeEndUseID.Item1]
                                                                where d.Item5 <= i && !(d.Item6 < i) // start year <= yr and end year >= yr
                                                                select d).FirstOrDefault();
                                                }

                                                // Otherwise use reference simulation
                                                if (endUse == null && refUtilBills.ContainsKey(fuelTypeEndUseID.Item1))
                                                {
                                                    endUse = (from d in refUtilBills[fuelTypeEndUseID.Item1]
                                                                where d.Item5 == 1
                                                                select d).FirstOrDefault();
                                                }

                                                if (endUse == null)
                                                {
                                                    endUse = new Tuple<float, float, float, float, int, int>(errorVal, errorVal, errorVal, errorVal, errorNum, errorNum);
                                                }

                                                // The end use name, compared in lower case, picks
                                                // the stored component. Fixed, energy and demand
                                                // charges pass the first, second and third value to
                                                // AnnualChargeOfYear. Any other name passes the
                                                // production credit to AnnualCreditOfYear. The year,
                                                // this case and the fuel go along with the value.
                                                if (fuelTypeEndUseID.Item2.ToLower() == "fixed charges")
                                                {
                                                    float annCC = SimulationUtilityBill.AnnualChargeOfYear(i, this, endUse.Item1, caseFuel);
                                                    sw.Write(CommonMethods.CsvFormat(annCC.ToString()));
                                                }
                                                else if (fuelTypeEndUseID.Item2.ToLower() == "energy charges")
                                                {
                                                    float annCC = SimulationUtilityBill.AnnualChargeOfYear(i, this, endUse.Item2, caseFuel);
                                                    sw.Write(CommonMethods.CsvFormat(annCC.ToString()));
                                                }
                                                else if (fuelTypeEndUseID.Item2.ToLower() == "demand charges")
                                                {
                                                    float annCC = SimulationUtilityBill.AnnualChargeOfYear(i, this, endUse.Item3, caseFuel);
                                                    sw.Write(CommonMethods.CsvFormat(annCC.ToString()));
                                                }
                                                else // Production Credit and other
                                                {
                                                    float annCC = SimulationUtilityBill.AnnualCreditOfYear(i, this, endUse.Item4, caseFuel);
                                                    sw.Write(CommonMethods.CsvFormat(annCC.ToString()));
                                                }
                                                sw.Write(",");
                                                i++;
                                            }
                                        }
                                        sw.WriteLine();
                                    }
                                    currSections++;
                                    UpdateProgressBar.Invoke(numReportsGenerated + (float)(currSections) / totalSections, numReportsToGenerate);
                                    break;
                                case OutputReportSections.SimulationCostMultipliers:
                                    IList<Tuple<int, string>> allowableCategoryIDs = new List<Tuple<int, string>>();

                                    title.Append(optText + "Output - Simulation Cost Multipliers");

                                    // For each visible category, each distinct DisplayUnits among
                                    // its Cost-type economic property types gets one column per
                                    // year, and a (category ID, units) key recorded in column
                                    // order.
                                    foreach (CaseCategory cc in CaseCategories)
                                    {
                                        if (cc.IsCategoryVisible == true)
                                        {
                                            IList<string> validUnitMultipliers = new List<string>();
                                            
                                            foreach (EconomicPropertyType ept in cc.Category.EconomicPropertyTypes)
                                            {
                                                if (!validUnitMultipliers.Contains(ept.DisplayUnits))
                                                {
                                                    if (ept.Type == EconomicType.Cost)
                                                    {
                                                        validUnitMultipliers.Add(ept.DisplayUnits);
                                                        for (int i = 1; i <= Economics.AnalysisPd; i++)
                                                        {
                                                            header1.Append("Year ");
                                                            header1.Append(i);
                                                            header1.Append(",");
                                                            header2.Append(CommonMethods.CsvFormat(cc.Category.Name));
                                                            header2.Append(",");
                                                            // The units row strips $/ and $: "$/sqft" gives
                                                            // [sqft], while "$" alone leaves the cell empty
                                                            // apart from its comma.
                                                            if (ept.DisplayUnits.Replace("$", "").Length > 0)
                                                            {
                                                                header3.Append(CommonMethods.CsvFormat("[" + ept.DisplayUnits.Replace("$/", "").Replace("$", "") + "]"));
                                                            }
                                                            header3.Append(",");
                                                        }
                                                        allowableCategoryIDs.Add(new Tuple<int, string>(cc.Category.ID, ept.DisplayUnits));
                                                    }
                                                }
                                            }
                                        }
                                    }
                                    
                                    FinalizeReportSection(title, header1, header2, header3, sw, ",", true);

                                    // Lookups use the (category ID, units) pair, with the same
                                    // year rules as the end-use section.
                                    IDictionary<Tuple<int, string>, IList<Tuple<float, int, int>>> refCostMultipliers = ReportSimCostMultipliers(cmd, refPointID);

                                    foreach (int outputPointID in outputPoints.Keys)
                                    {
                                        sw.Write(",," + CommonMethods.CsvFormat(outputPoints[outputPointID]) + ",");

                                        IDictionary<Tuple<int, string>, IList<Tuple<float, int, int>>> costMultipliers = ReportSimCostMultipliers(cmd, outputPointID);

                                        foreach (Tuple<int, string> categoryIDAndDisplayUnits in allowableCategoryIDs)
                                        {
                                            int i = 1;
                                            while (i <= Economics.AnalysisPd)
                                            {
                                                Tuple<float, int, int> costMultiplier = null;
                                                if (costMultipliers.ContainsKey(categoryIDAndDisplayUnits))
                                                {
                                                    costMultiplier = (from d in costMultipliers[categoryIDAndDisplayUnits]
                                                                where d.Item2 <= i && !(d.Item3 < i) // start year <= yr and end year >= yr
                                                                select d).FirstOrDefault();
                                                }

                                                if (costMultiplier == null && refCostMultipliers.ContainsKey(categoryIDAndDisplayUnits))
                                                {
                                                    costMultiplier = (from d in refCostMultipliers[categoryIDAndDisplayUnits]
                                                                where d.Item2 == 1
                                                                select d).FirstOrDefault();
                                                }

                                                if (costMultiplier == null)
                                                {
                                                    costMultiplier = new Tuple<float, int, int>(errorVal, errorNum, errorNum);
                                                }
                                                sw.Write(CommonMethods.CsvFormat(costMultiplier.Item1.ToString()));
                                                sw.Write(",");

                                                i++;
                                            }
                                        }
                                        sw.WriteLine();
                                    }
                                    currSections++;
                                    UpdateProgressBar.Invoke(numReportsGenerated + (float)(currSections) / totalSections, numReportsToGenerate);
                                    break;
                                case OutputReportSections.CashFlows:
                                    title.Append(optText + "Output - Cash Flows");

                                    // Cash flow columns run from year 0 to the analysis period
                                    // inclusive, so a 30-year period gives 31 columns per cash
                                    // flow type.
                                    foreach (EnumNominalCashFlowType cashFlowType in Enum.GetValues(typeof(EnumNominalCashFlowType)))
                                    {
                                        for (int i = 0; i <= Economics.AnalysisPd; i++)
                                        {
                                            header1.Append("Year ");
                                            header1.Append(i);
                                            header1.Append(",");
                                            header2.Append(CommonMethods.CsvFormat(cashFlowType.ToString()));
                                            header2.Append(",");
                                            header3.Append("[$]");
                                            header3.Append(",");
                                        }
                                    }

                                    FinalizeReportSection(title, header1, header2, header3, sw, ",", true);

                                    foreach (int outputPointID in outputPoints.Keys)
                                    {
                                        sw.Write(",," + CommonMethods.CsvFormat(outputPoints[outputPointID]) + ",");

                                        cmd.Parameters.Clear();
                                        cmd.Parameters.Add(new SQLiteParameter("@OutputPointID", outputPointID));
                                        // Each amount column is divided by 100.0 in SQL.
                                        cmd.CommandText = "SELECT Year, LoanPrincipal/100.0, LoanInterest/100.0, ReplacementCost/100.0, UtilityBill/100.0, LoanTaxDeduction/100.0, ResidualValue/100.0, Incentives/100.0, FederalTaxCredits/100.0, NonFederalTaxCredits/100.0, CashPayment/100.0 FROM BEoptOutputPointCashFlow WHERE OutputPointID = @OutputPointID;";

                                        IDictionary<Tuple<int, int>, float> cashFlows = new Dictionary<Tuple<int, int>, float>();

                                        // Initialize 0 values
                                        foreach (EnumNominalCashFlowType cashFlowType in Enum.GetValues(typeof(EnumNominalCashFlowType)))
                                        {
                                            // Filling in zeros first lets years missing from the
                                            // table print as 0 instead of failing the lookup.
                                            for (int year = 0; year <= Economics.AnalysisPd; year++)
                                            {
                                                cashFlows.Add(new Tuple<int, int>((int)cashFlowType, year), 0);
                                            }
                                        }

                                        using (SQLiteDataReader reader = cmd.ExecuteReader())
                                        {
                                            if (reader.HasRows)
                                            {
                                                while (reader.Read())
                                                {
                                                    // In order of query table column (note, "/100.0" will turn SQL result into a float)
                                                    cashFlows[new Tuple<int, int>(0, reader.GetInt32(0))] = reader.GetFloat(1);
                                                    // Keys 0 through 9 take query columns 1 through 10
                                                    // in order, and they must equal the integer values
                                                    // of EnumNominalCashFlowType. A year outside 0 to
                                                    // the analysis period adds a new key that is never
                                                    // printed.
                                                    cashFlows[new Tuple<int, int>(1, reader.GetInt32(0))] = reader.GetFloat(2);
                                                    cashFlows[new Tuple<int, int>(2, reader.GetInt32(0))] = reader.GetFloat(3);
                                                    cashFlows[new Tuple<int, int>(3, reader.GetInt32(0))] = reader.GetFloat(4);
                                                    cashFlows[new Tuple<int, int>(4, reader.GetInt32(0))] = reader.GetFloat(5);
                                                    cashFlows[new Tuple<int, int>(5, reader.GetInt32(0))] = reader.GetFloat(6);
                                                    cashFlows[new Tuple<int, int>(6, reader.GetInt32(0))] = reader.GetFloat(7);
                                                    cashFlows[new Tuple<int, int>(7, reader.GetInt32(0))] = reader.GetFloat(8);
                                                    cashFlows[new Tuple<int, int>(8, reader.GetInt32(0))] = reader.GetFloat(9);
                                                    cashFlows[new Tuple<int, int>(9, reader.GetInt32(0))] = reader.GetFloat(10);
                                                }
                                            }
                                        }

                                        foreach (EnumNominalCashFlowType cashFlowType in Enum.GetValues(typeof(EnumNominalCashFlowType)))
                                        {
                                            for (int year = 0; year <= Economics.AnalysisPd; year++)
                                            {
                                                sw.Write(CommonMethods.CsvFormat(cashFlows[new Tuple<int, int>((int)cashFlowType, year)].ToString()));
                                                sw.Write(",");
                                            }
                                        }
                                        sw.WriteLine();
                                    }
                                    currSections++;
                                    UpdateProgressBar.Invoke(numReportsGenerated + (float)(currSections) / totalSections, numReportsToGenerate);
                                    break;
                            }

                            if (title.ToString().Length > 0)
                            {
                                sb.Clear();
                                sb.AppendLine();
                                sb.AppendLine();
                                sw.Write(sb.ToString());
                            }
                        }
                    }
                    finally
                    {
                        // Detaching leaves the shared command's connection without the attachment
                        // for later callers.
                        cmd.CommandText = "DETACH PROJECTDB";
                        cmd.ExecuteNonQuery();
                    }
                }
            }
            #endregion
            sw.Close();
        }
        /// <summary>
        /// Builds a new design-mode case holding one design per selected output point. This case is
        /// copied under a name made unique against every case name and then switched to design
        /// mode, which converts its designs. All Design-type designs are then deleted and replaced.
        /// The new case is returned but not added to BEoptProject.Cases here.
        /// </summary>
        public BEoptCase ExportSelectedPoints()
        {
            // Make a copy of this case, remove its designs, and create a design
            // matching each selected output point.

            #region Handle case name
            string newCaseName = this.Name;
            IList<string> caseNames = new List<string>();
            foreach (BEoptCase c in BEoptProject.Cases)
            {
                caseNames.Add(c.Name);
            }
            #endregion


            // Case in design mode
            BEoptCase destinationCase = new BEoptCase(CommonMethods.GetNewName(newCaseName, caseNames), this.AnalysisMode, this.WeatherFileName, this) { AnalysisMode = AnalysisModeFactory.GetAnalysisModeObject(AnalysisModeEnum.design) };

            // Delete the designs that were just copied over
            for (int i = destinationCase.Designs.Count - 1; i >= 0; i--)
            {
                // The loop runs backwards because DeleteDesign removes from the list being
                // indexed.
                if (destinationCase.Designs[i].DesignType == BEoptDesign.DesignTypeEnum.Design)
                {
                    destinationCase.DeleteDesign(destinationCase.Designs[i]);
                }
            }

            foreach (OutputPoint oldPt in this.OutputPoints)
            {
                if (oldPt.IsSelected == true)
                {
                    // Create new BEoptDesign per output point
                    BEoptDesign destCaseDesign = destinationCase.CreateDesign(destinationCase, designType: BEoptDesign.DesignTypeEnum.Design);
                    // The reference point is named RefPoint unless the reference building is a
                    // user design, in which case the point's own name is used.
                    if (oldPt.IsRefBldg && this.ReferenceBuildingType != RefBldgType.UserDesign)
                    {
                        destCaseDesign.Name = "RefPoint";
                    }
                    else
                    {
                        destCaseDesign.Name = oldPt.Name;
                    }

                    // HVAC sizing comes from the point's simulation for the final analysis year.
                    Simulation oldPt_curSimulation = oldPt.GetSimulationOfYear(Economics.AnalysisPd);
                    destCaseDesign.CoolingSizeType = oldPt_curSimulation.CoolingSizeType;
                    destCaseDesign.HeatingSizeType = oldPt_curSimulation.HeatingSizeType;
                    destCaseDesign.SupplHeatingSizeType = oldPt_curSimulation.SupplHeatingSizeType;
                    destCaseDesign.FixedCoolingSizeTons = oldPt_curSimulation.FixedCoolingSizeTons;
                    destCaseDesign.FixedHeatingSizekBtuh = oldPt_curSimulation.FixedHeatingSizekBtuh;
                    destCaseDesign.FixedSupplHeatingSizekBtuh = oldPt_curSimulation.FixedSupplHeatingSizekBtuh;

                    // Some simple error checking...
                    if (destCaseDesign.HeatingSizeType == HVACsizeType.fixedSize)
                    {
                        // A fixed size that is missing or not in the project's list of allowed
                        // sizes falls back to autosize. Cooling is checked against coolingSizes,
                        // and heating and supplemental heating against heatingSizes.
                        if (destCaseDesign.FixedHeatingSizekBtuh == null || !BEoptProject.heatingSizes.Contains((float)destCaseDesign.FixedHeatingSizekBtuh) )
                        {
                            destCaseDesign.HeatingSizeType = HVACsizeType.autosize;
                        }
                    }
                    if (destCaseDesign.CoolingSizeType == HVACsizeType.fixedSize)
                    {
                        if (destCaseDesign.FixedCoolingSizeTons == null || !BEoptProject.coolingSizes.Contains((float)destCaseDesign.FixedCoolingSizeTons))
                        {
                            destCaseDesign.CoolingSizeType = HVACsizeType.autosize;
                        }
                    }
                    if (destCaseDesign.SupplHeatingSizeType == HVACsizeType.fixedSize)
                    {
                        if (destCaseDesign.FixedSupplHeatingSizekBtuh == null || !BEoptProject.heatingSizes.Contains((float)destCaseDesign.FixedSupplHeatingSizekBtuh) )
                        {
                            destCaseDesign.SupplHeatingSizeType = HVACsizeType.autosize;
                        }
                    }

                    // When the first exported design is created, the case's reference building
                    // becomes the mode's UserDesign entry. With several UserDesign entries, the
                    // last one is kept.
                    if (destinationCase.GetDesigns(BEoptDesign.DesignTypeEnum.Design).Count == 1)
                    {
                        foreach (RefBldg refBldg in destinationCase.AnalysisMode.GetReferenceBuildings(destinationCase.ApplicationType, destinationCase))
                        {
                            if (refBldg.Type == RefBldgType.UserDesign)
                            {
                                destinationCase.ReferenceBuilding = refBldg;
                            }
                        }
                    }

                    // MassSelect is on while selections are rewritten and off afterwards. Every
                    // option starts unselected and is selected when the point lists the same
                    // Option, which also copies the point's retrofit eval type.
                    destCaseDesign.MassSelect = true;
                    foreach (DesignOption destCaseDesignOption in destCaseDesign.DesignOptions)
                    {
                        destCaseDesignOption.Selected = false;

                        foreach (OutputPointOption outputOption in oldPt.OutputPointOptions)
                        {
                            if (destCaseDesignOption.Option == outputOption.Option)
                            {
                                destCaseDesignOption.Selected = true;
                                destCaseDesignOption.RetrofitEvalType = outputOption.RetrofitEvalType;
                            }
                        }
                    }
                    destCaseDesign.MassSelect = false;
                }
            }

            return destinationCase;
        }
        /// <summary>
        /// Removes all output of the case. It calls BEoptProject.SetDeletedLargeOutputDataState for
        /// this case, sets HasOutput to false (which clears the reference flags and raises its
        /// event) and empties the runtime. The loaded list is cleared and a garbage collection is
        /// forced. Then every output point row of the case is deleted, plus orphaned simulations
        /// when deleteSimulationsFromDB is true.
        /// </summary>
        public void ClearOutput(bool deleteSimulationsFromDB = true)
        {
            BEoptProject.SetDeletedLargeOutputDataState(this);

            HasOutput = false;
            IsDirty = true;
            SimulationRuntime = string.Empty;
            OutputPoints.Clear();
            GC.Collect();

            DeleteCaseDBOutputData("", deleteSimulationsFromDB);
        }
        /// <summary>
        /// Returns the first point flagged IsFirstPoint, or null. SecondOutputPoint does the same
        /// for IsSecondPoint.
        /// </summary>
        public OutputPoint FirstOutputPoint
        {
            get
            {
                foreach (OutputPoint op in OutputPoints)
                {
                    if (op.IsFirstPoint)
                        return op;
                }

                return null;
            }
        }
        public OutputPoint SecondOutputPoint
        {
            get
            {
                foreach (OutputPoint op in OutputPoints)
                {
                    if (op.IsSecondPoint)
                        return op;
                }

                return null;
            }
        }
        /// <summary>
        /// Builds a new list on every read, in OutputPoints order.
        /// </summary>
        public IList<OutputPoint> SelectedOutputPoints
        {
            get
            {
                IList<OutputPoint> selectedOutputPoints = new List<OutputPoint>();
                foreach (OutputPoint op in OutputPoints)
                {
                    if (op.IsSelected)
                        selectedOutputPoints.Add(op);
                }

                return selectedOutputPoints;
            }
        }
        public IList<OutputPoint> SelectedAndAutoSelectedOutputPoints
        {
            get
            {
                IList<OutputPoint> selectedOutputPoints = new List<OutputPoint>();
                foreach (OutputPoint op in OutputPoints)
                {
                    if (op.IsSelected || op.IsAutoSelected)
                        selectedOutputPoints.Add(op);
                }

                return selectedOutputPoints;
            }
        }
        /// <summary>
        /// Each count rebuilds the list it counts.
        /// </summary>
        public int NumberOfSelectedOutputPoints
        {
            get
            {
                return SelectedOutputPoints.Count;
            }
        }
        public int NumberOfSelectedAndAutoSelectedOutputPoints
        {
            get
            {
                return SelectedAndAutoSelectedOutputPoints.Count;
            }
        }
        /// <summary>
        /// True when every selected or auto-selected point's total for this end use is within 0.001
        /// of the first point's total: 5.0 and 5.0005 count as constant, while 5.0 and 5.002 do
        /// not. Each point is compared with the first point, not with its neighbour. Each property
        /// read rebuilds the list, and the first lookup needs at least one point.
        /// </summary>
        public bool IsEndUseByNoneValueConstant(EnumEndUseMetric metric, string endUse)
        {
            int matches = 0;
            int n = NumberOfSelectedAndAutoSelectedOutputPoints;
            double firstEndUse = SelectedAndAutoSelectedOutputPoints[0].GetEndUseTotalByNone(metric, endUse);

            foreach (OutputPoint op in SelectedAndAutoSelectedOutputPoints)
            {
                if (Math.Abs(op.GetEndUseTotalByNone( metric,endUse) - firstEndUse) < 0.001)
                {
                    matches++;
                }
            }

            if (matches == n)
            {
                return true;
            }
            else
            {
                return false;
            }
        }
        /// <summary>
        /// Same test as IsEndUseByNoneValueConstant, using the end-use totals.
        /// </summary>
        public bool IsEndUseByEndUseValueConstant(EnumEndUseMetric metric, string endUse)
        {
            int matches = 0;
            int n = NumberOfSelectedAndAutoSelectedOutputPoints;
            double firstEndUse = SelectedAndAutoSelectedOutputPoints[0].GetEndUseTotalByEndUse(metric, endUse);

            foreach (OutputPoint op in SelectedAndAutoSelectedOutputPoints)
            {
                if (Math.Abs(op.GetEndUseTotalByEndUse(metric, endUse) - firstEndUse) < 0.001)
                {
                    matches++;
                }
            }

            if (matches == n)
            {
                return true;
            }
            else
            {
                return false;
            }
        }
        /// <summary>
        /// Same test again, using the fuel-type totals.
        /// </summary>
        public bool IsEndUseByFuelTypeValueConstant(EnumEndUseMetric metric, string fuelType)
        {
            int matches = 0;
            int n = NumberOfSelectedAndAutoSelectedOutputPoints;
            double firstEndUse = SelectedAndAutoSelectedOutputPoints[0].GetEndUseTotalByFuelType(metric, fuelType);

            foreach (OutputPoint op in SelectedAndAutoSelectedOutputPoints)
            {
                if (Math.Abs(op.GetEndUseTotalByFuelType( metric, fuelType) - firstEndUse) < 0.001)
                {
                    matches++;
                }
            }

            if (matches == n)
            {
                return true;
            }
            else
            {
                return false;
            }
        }
        /// <summary>
        /// With no name, deletes every output point row of the case. Otherwise only rows with
        /// exactly that name are deleted.
        /// </summary>
        public  void DeleteCaseDBOutputData(string OutputPointName = "", bool deleteSimulations = true)
        {
            SQLiteCommand cmd = DBManagement.OutputTempDBCommand;
            cmd.Parameters.Clear();
            cmd.Parameters.Add(new SQLiteParameter("@CaseID", ID));
            if (string.IsNullOrEmpty(OutputPointName))
            {
                cmd.CommandText = "DELETE FROM BEoptOutputPoint WHERE CaseID = @CaseID";
            }
            else
            {
                cmd.Parameters.Add(new SQLiteParameter("@Name", OutputPointName));

                cmd.CommandText = "DELETE FROM BEoptOutputPoint WHERE CaseID = @CaseID AND OutputPointName = @Name";
            }
            cmd.ExecuteNonQuery();

            // The cleanup removes every simulation that no output period references, across the
            // whole output database and not only this case. The @CaseID parameter is still bound
            // but this statement does not use it.
            if (deleteSimulations == true)
            {
                cmd.CommandText = "DELETE FROM BEoptSimulation WHERE SimulationID NOT IN (SELECT SimulationID FROM BEoptOutputPeriod)";
                cmd.ExecuteNonQuery();
            }
        }

        #endregion

        /// <summary>
        /// Finds the design by reference, searching from the end, queues its ID for deletion at
        /// Save, and removes it. The case is marked dirty even when the design is not found.
        /// </summary>
        public void DeleteDesign(BEoptDesign design)
        {
            IsDirty = true;
            for (int i = Designs.Count - 1; i >= 0; i--)
            {
                if (Designs[i] == design)
                {
                    DeletedDesigns.Add(Designs[i].ID);
                    Designs.RemoveAt(i);
                    break;
                }
            }
        }

        /// <summary>
        /// Writes the case to the project database in a fixed order: queued design deletions, the
        /// case row, then geometry, categories, fuels, designs, incentives and incentive limits,
        /// each through its own Save. The flags are cleared only after all of these succeed.
        /// </summary>
        public void Save()
        {
            SQLiteCommand cmd = DBManagement.ProjectDBCommand;

            //Delete Designs first
            cmd.Parameters.Clear();
            // One statement and one parameter serve all the deletions. Only the parameter value
            // changes per ID.
            cmd.Parameters.Add(new SQLiteParameter("@ID", ID));
            cmd.CommandText = "DELETE FROM BEoptDesign WHERE DesignID = @ID;";
            foreach (int d in DeletedDesigns)
            {
                cmd.Parameters[0].Value = d;
                cmd.ExecuteNonQuery();
            }
            DeletedDesigns.Clear();

            // Commit Case settings (geometry supplemental)
            cmd.Parameters.Clear();
            cmd.Parameters.Add(new SQLiteParameter("@ID", ID));
            // IsNew picks INSERT ... SELECT of the parameters. Otherwise the row with this ID is
            // updated. Both statements use the same parameter names, which are added below.
            if (IsNew)
            {
                cmd.CommandText = "INSERT INTO BEoptCase (CaseID, DisplayOrder, AnalysisModeID, ApplicationTypeID, ReferenceBuildingTypeID, TerrainTypeID, CaseName, ReferenceBuildingDesignName, RealDiscountRate, NomLoanInterestRate, FederalIncomeTaxRate, AnalysisPeriod, LoanPeriod, InflationRate, RetrofitPaymentType, EfficiencyMaterialCostMultiplier, EfficiencyLaborCostMultiplier, WeatherFileName, HasOutput, OptimizationStopContraint, OptimizationXmetric, OptimizationYmetric, RefBldgIsNewOutputPoint, StateIncomeTaxRate, DownPayment, RefBldgChanged, BuildingName, BuildingStreet, BuildingCity, BuildingState, BuildingZip, BuildingCountry, BuildingNotes, SimulationRuntime, Timestep, DViewSelected, PVMaterialCostMultiplier, PVLaborCostMultiplier, RenderingRotateAngleVertical, RenderingRotateAngleZ, RenderingZoomFactor, GroundConductivity)" +
                      "SELECT @ID, @DisplayOrder, @AnalysisModeID, @ApplicationTypeID, @ReferenceBuildingTypeID, @TerrainTypeID, @CaseName, @ReferenceBuildingDesignName, @RealDiscountRate, @NomLoanInterestRate, @FederalIncomeTaxRate, @AnalysisPeriod, @LoanPeriod, @InflationRate, @RetrofitPaymentType, @EfficiencyMaterialCostMultiplier, @EfficiencyLaborCostMultiplier, @WeatherFileName, @HasOutput, @OptimizationStopContraint, @OptimizationXmetric, @OptimizationYmetric, @RefBldgIsNewOutputPoint, @StateIncomeTaxRate, @DownPayment, @RefBldgChanged, @BuildingName, @BuildingStreet, @BuildingCity, @BuildingState, @BuildingZip, @BuildingCountry, @BuildingNotes, @SimulationRuntime, @Timestep, @DViewSelected, @PVMaterialCostMultiplier, @PVLaborCostMultiplier, @RenderingRotateAngleVertical, @RenderingRotateAngleZ, @RenderingZoomFactor, @GroundConductivity;";
            }
            else
            {
                cmd.CommandText = "UPDATE BEoptCase SET DisplayOrder = @DisplayOrder, AnalysisModeID = @AnalysisModeID, ApplicationTypeID = @ApplicationTypeID, ReferenceBuildingTypeID = @ReferenceBuildingTypeID, TerrainTypeID = @TerrainTypeID, CaseName = @CaseName, ReferenceBuildingDesignName = @ReferenceBuildingDesignName, RealDiscountRate = @RealDiscountRate, NomLoanInterestRate = @NomLoanInterestRate, FederalIncomeTaxRate = @FederalIncomeTaxRate, AnalysisPeriod = @AnalysisPeriod, LoanPeriod = @LoanPeriod, InflationRate = @InflationRate, RetrofitPaymentType = @RetrofitPaymentType, EfficiencyMaterialCostMultiplier = @EfficiencyMaterialCostMultiplier, EfficiencyLaborCostMultiplier = @EfficiencyLaborCostMultiplier, WeatherFileName = @WeatherFileName, HasOutput = @HasOutput, OptimizationStopContraint = @OptimizationStopContraint, OptimizationXmetric = @OptimizationXmetric, OptimizationYmetric = @OptimizationYmetric, RefBldgIsNewOutputPoint = @RefBldgIsNewOutputPoint, StateIncomeTaxRate = @StateIncomeTaxRate, DownPayment = @DownPayment, RefBldgChanged = @RefBldgChanged, BuildingName = @BuildingName, BuildingStreet = @BuildingStreet, BuildingCity = @BuildingCity, BuildingState = @BuildingState, BuildingZip = @BuildingZip, BuildingCountry = @BuildingCountry, BuildingNotes = @BuildingNotes, SimulationRuntime = @SimulationRuntime, Timestep = @Timestep, DViewSelected = @DViewSelected, PVMaterialCostMultiplier = @PVMaterialCostMultiplier, PVLaborCostMultiplier = @PVLaborCostMultiplier, RenderingRotateAngleVertical = @RenderingRotateAngleVertical, RenderingRotateAngleZ = @RenderingRotateAngleZ, RenderingZoomFactor = @RenderingZoomFactor, GroundConductivity = @GroundConductivity WHERE CaseID = @ID;";
            }
            cmd.Parameters.Add(new SQLiteParameter("@DisplayOrder", DisplayOrder));
            // Enum values are stored as their numbers: ToString("d") gives the digits, for example
            // Suburban gives "1", which int.Parse turns into 1.
            cmd.Parameters.Add(new SQLiteParameter("@AnalysisModeID", int.Parse(AnalysisModeID.ToString("d"))));
            cmd.Parameters.Add(new SQLiteParameter("@ApplicationTypeID", int.Parse(ApplicationType.ToString("d"))));
            cmd.Parameters.Add(new SQLiteParameter("@ReferenceBuildingTypeID", int.Parse(ReferenceBuildingType.ToString("d"))));
            cmd.Parameters.Add(new SQLiteParameter("@TerrainTypeID", int.Parse(Terrain.ToString("d"))));                        
            cmd.Parameters.Add(new SQLiteParameter("@CaseName", Name));
            cmd.Parameters.Add(new SQLiteParameter("@ReferenceBuildingDesignName", ReferenceBuildingDesignName));
            cmd.Parameters.Add(new SQLiteParameter("@RealDiscountRate", Economics.RealDiscountRate));
            cmd.Parameters.Add(new SQLiteParameter("@NomLoanInterestRate", Economics.NomLoanInterestRate));
            cmd.Parameters.Add(new SQLiteParameter("@FederalIncomeTaxRate", Economics.FederalIncomeTaxRate));
            cmd.Parameters.Add(new SQLiteParameter("@AnalysisPeriod", Economics.AnalysisPd));
            cmd.Parameters.Add(new SQLiteParameter("@LoanPeriod", Economics.LoanPd));
            cmd.Parameters.Add(new SQLiteParameter("@InflationRate", Economics.InflationRate));
            cmd.Parameters.Add(new SQLiteParameter("@RetrofitPaymentType", Economics.RetrofitPaymentType));
            cmd.Parameters.Add(new SQLiteParameter("@EfficiencyMaterialCostMultiplier", Economics.EfficiencyMaterialCostMultiplier));
            cmd.Parameters.Add(new SQLiteParameter("@EfficiencyLaborCostMultiplier", Economics.EfficiencyLaborCostMultiplier));
            cmd.Parameters.Add(new SQLiteParameter("@WeatherFileName", WeatherFileName));
            cmd.Parameters.Add(new SQLiteParameter("@HasOutput", HasOutput));
            cmd.Parameters.Add(new SQLiteParameter("@OptimizationStopContraint", OptimizationStopContraint));
            cmd.Parameters.Add(new SQLiteParameter("@OptimizationXmetric", OptimizationXmetric));
            cmd.Parameters.Add(new SQLiteParameter("@OptimizationYmetric", OptimizationYmetric));
            cmd.Parameters.Add(new SQLiteParameter("@RefBldgIsNewOutputPoint", RefBldgIsNewOutputPoint));
            cmd.Parameters.Add(new SQLiteParameter("@StateIncomeTaxRate", Economics.StateIncomeTaxRate));
            cmd.Parameters.Add(new SQLiteParameter("@DownPayment", Economics.DownPayment));
            cmd.Parameters.Add(new SQLiteParameter("@RefBldgChanged", RefBldgChanged));
            cmd.Parameters.Add(new SQLiteParameter("@BuildingName", BuildingName));
            cmd.Parameters.Add(new SQLiteParameter("@BuildingStreet", BuildingStreet));
            cmd.Parameters.Add(new SQLiteParameter("@BuildingCity", BuildingCity));
            cmd.Parameters.Add(new SQLiteParameter("@BuildingState", BuildingState));
            cmd.Parameters.Add(new SQLiteParameter("@BuildingZip", BuildingZip));
            cmd.Parameters.Add(new SQLiteParameter("@BuildingCountry", BuildingCountry));
            cmd.Parameters.Add(new SQLiteParameter("@BuildingNotes", BuildingNotes));
            cmd.Parameters.Add(new SQLiteParameter("@SimulationRuntime", SimulationRuntime));
            cmd.Parameters.Add(new SQLiteParameter("@Timestep", Timestep));
            cmd.Parameters.Add(new SQLiteParameter("@DViewSelected", DViewSelected));
            cmd.Parameters.Add(new SQLiteParameter("@PVMaterialCostMultiplier", Economics.PVMaterialCostMultiplier));
            cmd.Parameters.Add(new SQLiteParameter("@PVLaborCostMultiplier", Economics.PVLaborCostMultiplier));
            // Renderer angles and zoom come from the geometry's renderer and are saved in the case
            // row.
            cmd.Parameters.Add(new SQLiteParameter("@RenderingRotateAngleVertical", DwgGeo.DwgRenderer.RotateAngleVertical));
            cmd.Parameters.Add(new SQLiteParameter("@RenderingRotateAngleZ", DwgGeo.DwgRenderer.RotateAngleZ));
            cmd.Parameters.Add(new SQLiteParameter("@RenderingZoomFactor", DwgGeo.DwgRenderer.zoomFactor));
            cmd.Parameters.Add(new SQLiteParameter("@GroundConductivity", GroundConductivity));
            cmd.ExecuteNonQuery();

            if (DwgGeo != null)
            {
                DwgGeo.Save();
            }

            if (CaseCategories != null)
            {
                foreach (CaseCategory cc in CaseCategories)
                {
                    cc.Save();
                }
            }

            if (Fuels != null)
            {
                foreach (CaseFuel caseFuel in Fuels)
                {
                    caseFuel.Save();
                }
            }
            if (Designs != null)
            {
                foreach (BEoptDesign design in Designs)
                {
                    design.Save();
                }
            }

            if (Economics.Incentives != null)
            {
                foreach (Incentive incentive in Economics.Incentives)
                {
                    incentive.Save();
                }
            }

            if (Economics.IncentiveLimits != null)
            {
                foreach (IncentiveLimit incentivelimit in Economics.IncentiveLimits)
                {
                    incentivelimit.Save();
                }
            }

            IsNew = false;
            IsDirty = false;
        }
        /// <summary>
        /// Assigns only on a real change, so the setter's resets of selections and HVAC sizing, and
        /// its events, do not run for the same value.
        /// </summary>
        public void SetApplicationType(ApplicationTypeEnum appType)
        {
            if (this.ApplicationType != appType)
            {
                this.ApplicationType = appType;
            }
        }
        /// <summary>
        /// Matches the Category by reference. Returns null when the case has no entry for it.
        /// </summary>
        public CaseCategory GetCaseCategory(Category cat)
        {
            foreach (CaseCategory cc in CaseCategories)
            {
                if (cc.Category == cat)
                {
                    return cc;
                }
            }

            return null;
        }
        /// <summary>
        /// For every design, each project category with no selection gets its first non-None option
        /// selected. MassSelect is turned off afterwards if it was on.
        /// </summary>
        public void DefaultSelections()
        {
            if (Designs != null)
            {
                foreach (BEoptDesign design in Designs)
                {
                    foreach (Category category in BEoptProject.AllCategories)
                    {
                        design.SelectFirstNonNoneOptionIfNoSelection(category);
                    }

                    if (design.MassSelect)
                    {
                        design.MassSelect = false;
                    }
                }
            }
        }


        /// <summary>
        /// Compares names in upper case against every case in the project, including the one being
        /// renamed, so keeping a case's current name reports false.
        /// </summary>
        public static bool IsUniqueName(string aName)
        {
            foreach (BEoptCase c in BEoptProject.Cases)
            {
                if (c.Name.ToUpper() == aName.ToUpper())
                {
                    return false;
                }
            }
            return true;
        }
        /// <summary>
        /// Copies site settings into the building description passed by reference: the analysis
        /// period as text, the ground conductivity, and the terrain. Terrain is matched by enum
        /// name in upper case. TerrainTypeSpecified is set only together with one of the three
        /// recognized names.
        /// </summary>
        public void AddVarsToBldgObj(ref bldgdesc bldgObj)
        {
            if (bldgObj.site == null)
            {
                bldgObj.site = new bldgdescSite();
            }
            bldgObj.site.analysis_period = Economics.AnalysisPd.ToString();
            bldgObj.site.ground_conductivity = this.GroundConductivity;
            switch (Terrain.ToString().ToUpper())
            {
                case "RURAL":
                    bldgObj.site.TerrainType = bldgdescSiteTerrainType.Rural;
                    bldgObj.site.TerrainTypeSpecified = true;
                    break;
                case "SUBURBAN":
                    bldgObj.site.TerrainType = bldgdescSiteTerrainType.Suburban;
                    bldgObj.site.TerrainTypeSpecified = true;
                    break;
                case "URBAN":
                    bldgObj.site.TerrainType = bldgdescSiteTerrainType.Urban;
                    bldgObj.site.TerrainTypeSpecified = true;
                    break;
            }
        }

        /// <summary>
        /// Derives the default name from the enum field whose constant value equals designType, so
        /// Reference gives "Reference", while Design-type designs get My Design instead. With a
        /// source design, the name is made unique from the source's name against aCase's design
        /// names. The new design is built for aCase but appended to this case's Designs, and then
        /// the designs-changed event is raised with its name. Every call shown passes the case
        /// itself.
        /// </summary>
        public BEoptDesign CreateDesign(BEoptCase aCase, BEoptDesign sourceDesign = null, BEoptDesign.DesignTypeEnum designType = BEoptDesign.DesignTypeEnum.Design)
        {
            string name = typeof(BEoptDesign.DesignTypeEnum).GetFields().First(f => f.IsLiteral && designType.Equals(f.GetValue(null))).Name;
            if (designType == BEoptDesign.DesignTypeEnum.Design)
            {
                name = DefaultDesignName;
            }
            if (sourceDesign != null)
            {
                string existingName = sourceDesign.Name;
                IList<string> existingNames = new List<string>();
                foreach (BEoptDesign design in aCase.Designs)
                {
                    existingNames.Add(design.Name);
                }
                name = CommonMethods.GetNewName(existingName, existingNames);
            }
            BEoptDesign newDesign = new BEoptDesign(aCase, name, sourceDesign, designType);
            Designs.Add(newDesign);

            RaiseDesignsChangedEvent(this, new EventArgs(), name);
            return newDesign;
        }

        /// <summary>
        /// First design of the given type in list order, or null.
        /// </summary>
        public BEoptDesign GetDesign(BEoptDesign.DesignTypeEnum type)
        {
            return Designs.Where(d => d.DesignType == type).FirstOrDefault<BEoptDesign>();
        }

        /// <summary>
        /// All designs of the type, in list order, copied into a new list.
        /// </summary>
        public IList<BEoptDesign> GetDesigns(BEoptDesign.DesignTypeEnum type)
        {
            IList<BEoptDesign> designs = new List<BEoptDesign>();
            foreach (BEoptDesign d in Designs.Where(d => d.DesignType == type))
            {
                designs.Add(d);
            }
            return designs;
        }

        /// <summary>
        /// True when every selected option of the Reference design is also selected in the
        /// Optimization design. Also true when the Reference design has no selections.
        /// </summary>
        public bool IsRefBldgSelectedOnOptimizationTab()
        {
            BEoptDesign refDes = GetDesign(BEoptDesign.DesignTypeEnum.Reference);
            BEoptDesign optDes = GetDesign(BEoptDesign.DesignTypeEnum.Optimization);
            foreach (DesignOption optDesOpt in refDes.SelectedDesignOptions)
            {
                DesignOption optDesDesOpt = optDesOpt.GetCorrespondingDesignOption(optDes);
                if (!optDesDesOpt.Selected)
                    return false;
            }
            return true;
        }

        /// <summary>
        /// Runs the sizing script through cmd /C with the executable and script paths from
        /// settings, passing the quoted file after -x plus --sizing-run, with the startup path as
        /// working folder. Success requires the runner to return true and
        /// outputPath\run\beopt_sizing.csv to exist, and then that path is returned. Otherwise
        /// errors from run\run.log go to UpdateErrorWindow and an empty string is returned.
        /// </summary>
        public string RunEquipmentSizingScript(string tmpFileAndPath, string outputPath)
        {
            ScriptRunner runner = new ScriptRunner();

            string tmpDir = Path.GetDirectoryName(tmpFileAndPath);

            string cmd = "cmd";
            string openStudioExe = BEoptCommon.Properties.Settings.Default.OpenStudioExe;
            string runSimulationRb = BEoptCommon.Properties.Settings.Default.RunSimulationRb;
            string args = "/C " + openStudioExe + " " + runSimulationRb + " -x \"" + tmpFileAndPath + "\" --sizing-run";

            bool ret = runner.RunMultiOutputScript(ApplicationInfo.StartupPath, cmd, args, false);

            string csvFN = Path.Combine(outputPath, "run", "beopt_sizing.csv");
            string logFN =  Path.Combine(outputPath, "run", "run.log");
            if (ret == false || !File.Exists(csvFN))
            {
                IList<string> errorMsgs = new List<string>();
                if (File.Exists(logFN))
                {
                    string[] logTxt = File.ReadAllLines(logFN);
                    foreach (string s in logTxt)
                    {
                        string t = s;
                        // Only lines starting with Error: are kept. A trailing " [context: ..."
                        // part is cut off, a second word naming hpxml.xml is dropped, and one
                        // round of double spaces is collapsed: "Error: a/hpxml.xml Bad value
                        // [context: x]" becomes "Error: Bad value".
                        if (t.StartsWith("Error:"))
                        {
                            if (t.Contains(" [context: "))
                            {
                                int n = t.IndexOf(" [context: ");
                                t = t.Substring(0, n);
                            }
                            IList<string> words = t.Split(' ').ToList();
                            if (words[1].Contains("hpxml.xml"))
                            {
                                words.RemoveAt(1);
                            }
                            t = String.Join(" ", words).Replace("  " , " ");                
                            
                            errorMsgs.Add(t);
                        }
                    }
                }
                // With no Error: lines, or no log at all, a single generic message is sent.
                if (errorMsgs.Count == 0)
                {
                    UpdateErrorWindow("sizing_run", "Unexpected error.");
                }
                else
                { 
                    foreach( string s in errorMsgs)
                    {
                        UpdateErrorWindow("sizing_run", s);
                    }
                }

                return string.Empty;
            }
            else
            {
                return csvFN;
            }
        }
        /// <summary>
        /// Builds cmd /C arguments from the executable and pre-optimize script in settings,
        /// followed by the quoted type and folder. xmlFiles is appended as given, so the caller
        /// supplies any quoting. Returns whatever RunSingleOutputScript returns.
        /// </summary>
        public string RunPreOptimizeScript(string xmlDir, string xmlFiles, string preOptimizeType)
        {
            ScriptRunner runner = new ScriptRunner();

            string cmd = "cmd";
            string openStudioExe = BEoptCommon.Properties.Settings.Default.OpenStudioExe;
            string preOptimizeRb = BEoptCommon.Properties.Settings.Default.PreOptimizeRb;
            string args = "/C " + openStudioExe + " " + preOptimizeRb + " \"" + preOptimizeType +  "\" \"" + xmlDir + "\" " + xmlFiles;
            
            string res = runner.RunSingleOutputScript(ApplicationInfo.StartupPath, cmd, args, true, false);

            return res;
        }

        /// <summary>
        /// Decides which geometry-dependent categories are shown. The categories listed below start
        /// hidden and are switched on by matching surfaces, and every other category counts as
        /// shown. The result is applied per category, and categories that turn hidden have their
        /// options reset in every design.
        /// </summary>
        public void DetermineCategoryVisibilityFromGeometry()
        {
            // hide maps each category's XmlName to its current visibility flag, despite its name,
            // while show holds the computed visibility. Both are keyed by XmlName, so those names
            // must be unique within the case.
            IDictionary<string, bool> hide = new Dictionary<string, bool>();
            IDictionary<string, bool> show = new Dictionary<string, bool>();
            foreach (CaseCategory cc in CaseCategories)
            {
                hide.Add(cc.Category.XmlName, cc.IsCategoryVisible);
                show.Add(cc.Category.XmlName, true);
            }

            // These are hidden unless the geometry requires them
            show["interzonal_walls"] = false;
            // Assigning a name that is not among the case categories adds a new key, which the
            // count check after the surface loop reports.
            show["unfinished_attic"] = false; 
            show["finished_roof"] = false;
            show["radiant_barrier"] = false;
            show["slab"] = false;
            show["finished_basement"] = false;
            show["unfinished_basement"] = false; 
            show["crawlspace"] = false;
            show["pierbeam"] = false;
            show["interzonal_floor"] = false;
            show["floor_mass"] = false;

            foreach (Surface sur in this.DwgGeo.Surfaces)
            {
                // Walls
                if (sur.SurfaceType == Surface.SurfaceTypeEnum.Wall)
                {
                    // For walls, SpaceInterior and SpaceExterior are read into variables named
                    // above and below. Interzonal walls are shown for a wall touching the finished
                    // basement, the finished attic or living space on either side, with the
                    // per-side exclusions in the condition: for example, a living-space wall whose
                    // exterior is ambient does not count.
                    Space.SpaceTypeEnum above = (Space.SpaceTypeEnum)sur.SpaceInterior;
                    Space.SpaceTypeEnum below = (Space.SpaceTypeEnum)sur.SpaceExterior;
                    if (((above == Space.SpaceTypeEnum.FinHeatedBasement) && (below != Space.SpaceTypeEnum.Ground) && (below != Space.SpaceTypeEnum.Neighbors)) ||
                        (below == Space.SpaceTypeEnum.FinHeatedBasement) ||
                        ((above == Space.SpaceTypeEnum.FinHeatedAttic) && (below != Space.SpaceTypeEnum.Ambient) && (below != Space.SpaceTypeEnum.Neighbors)) ||
                        ((below == Space.SpaceTypeEnum.FinHeatedAttic) && (above != Space.SpaceTypeEnum.Neighbors)) ||
                        ((above == Space.SpaceTypeEnum.Living) && (below != Space.SpaceTypeEnum.Ambient) && (below != Space.SpaceTypeEnum.Neighbors)) ||
                        ((below == Space.SpaceTypeEnum.Living) && (above != Space.SpaceTypeEnum.Neighbors)))
                    {
                        show["interzonal_walls"] = true;
                    }
                }

                // Ceilings
                if (sur.SurfaceType == Surface.SurfaceTypeEnum.Ceiling)
                {
                    Space.SpaceTypeEnum above = (Space.SpaceTypeEnum)sur.SpaceAbove;
                    Space.SpaceTypeEnum below = (Space.SpaceTypeEnum)sur.SpaceBelow;

                    // Ceilings decide most categories from the space above: an attic shows
                    // unfinished attic and radiant barrier, a finished, unconditioned or
                    // unconditioned heated attic shows finished roof, and each foundation space
                    // shows its own category.
                    if (above == Space.SpaceTypeEnum.Attic)
                    {
                        show["unfinished_attic"] = true;
                    }

                    if ((above == Space.SpaceTypeEnum.FinHeatedAttic) || (above == Space.SpaceTypeEnum.UncondAttic) || (above == Space.SpaceTypeEnum.UncondHeatedAttic))
                    {
                        show["finished_roof"] = true;
                    }

                    if (above == Space.SpaceTypeEnum.Attic)
                    {
                        show["radiant_barrier"] = true;
                    }

                    // A slab is shown for a ceiling with living space above and ground below.
                    if ((above == Space.SpaceTypeEnum.Living) && (below == Space.SpaceTypeEnum.Ground))
                    {
                        show["slab"] = true;
                    }

                    if (above == Space.SpaceTypeEnum.FinHeatedBasement)
                    {
                        show["finished_basement"] = true;
                    }

                    if (above == Space.SpaceTypeEnum.UnfinHeatedBasement)
                    {
                        show["unfinished_basement"] = true;
                    }

                    if (above == Space.SpaceTypeEnum.Crawlspace)
                    {
                        show["crawlspace"] = true;
                    }

                    if (above == Space.SpaceTypeEnum.PierBeamSpace)
                    {
                        show["pierbeam"] = true;
                    }

                    // Interzonal floor and floor mass are shown together for ceilings over a
                    // garage, over ambient (except with ambient or a garage attic above), or
                    // between living space and another heated, buffer or non-freezing space. Any
                    // foundation space above also shows floor mass.
                    if ((below == Space.SpaceTypeEnum.Garage) ||
                        ((below == Space.SpaceTypeEnum.Ambient) && (above != Space.SpaceTypeEnum.Ambient) && (above != Space.SpaceTypeEnum.GarageAttic)) ||
                        ((above == Space.SpaceTypeEnum.Living) && ((below == Space.SpaceTypeEnum.OtherHeatedSpace) || (below == Space.SpaceTypeEnum.OtherBufferSpace) || (below == Space.SpaceTypeEnum.OtherNonFreezingSpace))) ||
                        ((below == Space.SpaceTypeEnum.Living) && ((above == Space.SpaceTypeEnum.OtherHeatedSpace) || (above == Space.SpaceTypeEnum.OtherBufferSpace) || (above == Space.SpaceTypeEnum.OtherNonFreezingSpace))))
                    {
                        show["interzonal_floor"] = true;
                        show["floor_mass"] = true;
                    }
                    if ((above == Space.SpaceTypeEnum.FinHeatedBasement) ||
                        (above == Space.SpaceTypeEnum.UnfinHeatedBasement) ||
                        (above == Space.SpaceTypeEnum.Crawlspace) ||
                        (above == Space.SpaceTypeEnum.PierBeamSpace))
                    {
                        show["floor_mass"] = true;
                    }
                }
                // Exposed floor
                if (sur.SurfaceType == Surface.SurfaceTypeEnum.ExposedFloor)
                {
                    // An exposed floor above a finished attic or living space also shows the
                    // finished roof.
                    Space.SpaceTypeEnum below = (Space.SpaceTypeEnum)sur.SpaceBelow;
                    if ((below == Space.SpaceTypeEnum.FinHeatedAttic) || (below == Space.SpaceTypeEnum.Living))
                    {
                        show["finished_roof"] = true;
                    }
                }
            }

            // The two dictionaries differ in size only when a listed name was not a case category.
            if (show.Count != hide.Count)
                MessageBox.Show("Unexpected number of categories in List.");

            // This runs once for each design. After the first design, isHidden and isShown disagree
            // only for categories the first pass left alone.
            foreach( BEoptDesign design in Designs )
            {
                foreach (CaseCategory cc in CaseCategories)
                {
                    bool isHidden = hide[cc.Category.XmlName];
                    // Without geometry XML every category counts as shown, so nothing is hidden.
                    bool isShown = (DwgGeo.DrawingGeometryXML == null) || show[cc.Category.XmlName];

                    // hide is filled once before these loops and not updated inside them, so every
                    // design sees the same pair for a category. A case with no designs changes no
                    // visibility at all.
                    if (isHidden != isShown)
                    {
                        cc.IsCategoryVisible = isShown;
                    }
                    // make sure that we can safely hide the category and assign the default is so
                    if (isHidden == true && isShown == false)
                    {
                        // A category that lacks a None option type triggers a warning, but its
                        // options are still reset.
                        if( cc.Category.OptionTypes.Cast<OptionType>().Where( ot => ot.Name.ToLower() == "none").Count() == 0 )
                        {
                            MessageBox.Show(cc.Category.Name + " category must have a None option type defined if it can be hidden.");
                        }
                        design.MassSelect = true;
                        design.ResetSelectedDesignOptionsForCategory(cc.Category);
                    }
                }
                if (design.MassSelect)
                {
                    design.MassSelect = false;
                }
            }
        }

        /// <summary>
        /// Extracts, from the zipped rate archive under the startup folder, the entry whose full
        /// name equals the file name of jsonFileName, overwriting jsonFileName. An entry inside a
        /// folder of the archive does not match, because FullName includes the folder. With no
        /// match, nothing is written.
        /// </summary>
        public void ExtractJsonFile(string jsonFileName)
        {
            string zipPath = Path.Combine(ApplicationInfo.StartupPath, BEoptCommon.Properties.Settings.Default.OpenEIRatesDirectory, "openei_rates.zip");

            using (ZipArchive archive = ZipFile.OpenRead(zipPath))
            {
                foreach (ZipArchiveEntry entry in archive.Entries)
                {
                    if (entry.FullName == Path.GetFileName(jsonFileName))
                    {
                        entry.ExtractToFile(jsonFileName, true);
                    }
                }
            }
        }

        /// <summary>
        /// Collects the selected design options in a category from every design except Existing,
        /// and also except Reference when skipRefDesign is true, skipping duplicates found by
        /// Contains.
        /// </summary>
        public IList<DesignOption> SelectedDesignOptionsInCategory(Category cat, bool skipRefDesign = false)
        {
            IList<DesignOption> selOpts = new List<DesignOption>();

            foreach (BEoptDesign d in Designs)
            {
                if (d.DesignType != BEoptDesign.DesignTypeEnum.Existing)
                {
                    if (skipRefDesign == false || (skipRefDesign == true && d.DesignType != BEoptDesign.DesignTypeEnum.Reference))
                    {
                        foreach (DesignOption sdo in d.SelectedDesignOptionsInCategory(cat))
                        {
                            if (!selOpts.Contains(sdo))
                                selOpts.Add(sdo);
                        }
                    }
                }
            }

            return selOpts;
        }

        #region Private Methods

        /// <summary>
        /// Returns the third comma-separated field of the file's first line: "LOCATION,Town,ST,..."
        /// gives "ST". Throws when the file is missing or empty, or when the line has fewer than
        /// three fields.
        /// </summary>
        private string GetStateFromWeatherFile(string weatherFileName)
        {
            string state = File.ReadLines(weatherFileName).First().Split(',')[2];
            return state;
        }

        /// <summary>
        /// Converts designs to the types the new mode uses. Deletions are collected during the loop
        /// and done afterwards, because DeleteDesign removes from the list being enumerated. The
        /// event is then raised with the name of the last Design, Parametric or Optimization
        /// design.
        /// </summary>
        private void RecalculateAnalysisDesigns()
        {
            bool foundDesign = false;
            IList<BEoptDesign> designsToRemove = new List<BEoptDesign>();
            switch (_analysisMode.Index)
            {
                // Design mode drops Start and turns Parametric or Optimization designs back into
                // Design named My Design, narrowing each to what FirstSelectedDesignOptions
                // returns.
                case AnalysisModeEnum.design:
                    foreach (BEoptDesign d in Designs)
                    {
                        switch (d.DesignType)
                        {
                            case BEoptDesign.DesignTypeEnum.Start:
                                designsToRemove.Add(d);
                                // continue inside the switch moves on to the next design.
                                continue;
                            case BEoptDesign.DesignTypeEnum.Parametric:
                                d.DesignType = BEoptDesign.DesignTypeEnum.Design;
                                d.Name = DefaultDesignName;
                                IList<DesignOption> o = d.DesignOptions.FirstSelectedDesignOptions();
                                d.SelectedDesignOptions = o;
                                continue;
                            case BEoptDesign.DesignTypeEnum.Optimization:
                                d.DesignType = BEoptDesign.DesignTypeEnum.Design;
                                d.Name = DefaultDesignName;
                                IList<DesignOption> p = d.DesignOptions.FirstSelectedDesignOptions();
                                d.SelectedDesignOptions = p;
                                continue;
                        }
                    }
                    foreach (BEoptDesign toBeRemoved in designsToRemove)
                    {
                        DeleteDesign(toBeRemoved);
                    }
                    break;
                // Parametric mode keeps the first Design as Parametric and drops later Designs and
                // any Start. An Optimization design becomes Parametric.
                case AnalysisModeEnum.parametric:
                    for (int i = 0; i < Designs.Count; i++)
                    {
                        switch (Designs[i].DesignType)
                        {
                            case BEoptDesign.DesignTypeEnum.Design:
                                if (!foundDesign)
                                {
                                    Designs[i].DesignType = BEoptDesign.DesignTypeEnum.Parametric;
                                    Designs[i].Name = "Parametric";
                                    foundDesign = true;
                                }
                                else
                                {
                                    designsToRemove.Add(Designs[i]);
                                }
                                continue;
                            case BEoptDesign.DesignTypeEnum.Start:
                                designsToRemove.Add(Designs[i]);
                                continue;
                            case BEoptDesign.DesignTypeEnum.Optimization:
                                Designs[i].DesignType = BEoptDesign.DesignTypeEnum.Parametric;
                                Designs[i].Name = "Parametric";
                                continue;
                        }
                    }
                    foreach (BEoptDesign toBeRemoved in designsToRemove)
                    {
                        DeleteDesign(toBeRemoved);
                    }
                    break;
                // Optimization mode keeps the first Design as Optimization, drops later Designs,
                // and turns Parametric into Optimization. Example: designs Reference, Design A and
                // Design B become Reference and Optimization, and then a Start copied from
                // Optimization is appended.
                case AnalysisModeEnum.optimization:
                    bool foundStart = false;
                    foreach (BEoptDesign d in Designs)
                    {
                        switch (d.DesignType)
                        {
                            case BEoptDesign.DesignTypeEnum.Design:
                                if (!foundDesign)
                                {
                                    d.DesignType = BEoptDesign.DesignTypeEnum.Optimization;
                                    d.Name = "Optimization";
                                    foundDesign = true;
                                }
                                else
                                {
                                    designsToRemove.Add(d);
                                }
                                break;
                            case BEoptDesign.DesignTypeEnum.Start:
                                foundStart = true;
                                break;
                            case BEoptDesign.DesignTypeEnum.Parametric:
                                d.DesignType = BEoptDesign.DesignTypeEnum.Optimization;
                                d.Name = "Optimization";
                                break;
                        }
                    }
                    foreach (BEoptDesign toBeRemoved in designsToRemove)
                    {
                        DeleteDesign(toBeRemoved);
                    }
                    // A Start is created only when none existed. It is built directly rather than
                    // through CreateDesign, so no extra event is raised for it.
                    if (!foundStart)
                    {
                        IEnumerable<BEoptDesign> designs = Designs.Where(des => des.DesignType == BEoptDesign.DesignTypeEnum.Optimization);
                        BEoptDesign newDesign = new BEoptDesign(this, "Start", designs.FirstOrDefault<BEoptDesign>(), BEoptDesign.DesignTypeEnum.Start);
                        Designs.Add(newDesign);
                    }
                    break;
            }

            // Find design that will get selected
            string name = null;
            foreach (BEoptDesign d in Designs)
            {
                if (d.DesignType == BEoptDesign.DesignTypeEnum.Design || d.DesignType == BEoptDesign.DesignTypeEnum.Parametric || d.DesignType == BEoptDesign.DesignTypeEnum.Optimization)
                {
                    name = d.Name;
                }
            }
            RaiseDesignsChangedEvent(this, new EventArgs(), name);
        }

        /// <summary>
        /// Keeps the Existing design in line with the application type: new construction deletes
        /// the first Existing design, and retrofit adds one when none exists. The designs-changed
        /// event fires every time, with Existing as the name only after an addition.
        /// </summary>
        private void RecalculateApplicationDesigns()
        {
            bool foundDesign = false;
            IList<BEoptDesign> designsToRemove = Designs.Where(design => design.DesignType == BEoptDesign.DesignTypeEnum.Existing).ToList();
            foundDesign = designsToRemove.Any<BEoptDesign>();

            string name = "";
            if (foundDesign && _applicationType == ApplicationTypeEnum.newConstruction)
            {
                foreach (BEoptDesign d in designsToRemove)
                {
                    DeleteDesign(d);
                    break;
                }
            }
            if (!foundDesign && _applicationType == ApplicationTypeEnum.retrofit)
            {
                Designs.Add(new BEoptDesign(this, "Existing", null, BEoptDesign.DesignTypeEnum.Existing));
                name = "Existing";
                IsDirty = true;
            }

            RaiseDesignsChangedEvent(this, new EventArgs(), name);
        }

        /// <summary>
        /// Prefixes the header rows so they line up with data rows. Output sections give header1
        /// ",,Point," and header2 and header3 three empty cells, matching rows that start
        /// ",,label,", while input sections use two empty cells. Example: output header1
        /// "Cost,Energy," becomes ",,Point,Cost,Energy,". Empty builders are written as nothing,
        /// and the title gets one leading separator and a blank line after it.
        /// </summary>
        private void FinalizeReportSection(StringBuilder title, StringBuilder header1, StringBuilder header2, StringBuilder header3, StreamWriter sw, string separator, bool isOutputPointData)
        {
            if (title.ToString().Length > 0)
            {
                title.Insert(0, separator);
                title.AppendLine();
                title.AppendLine();
            }
            if (header1.ToString().Length > 0)
            {
                if (isOutputPointData == true)
                {
                    header1.Insert(0, separator + separator + "Point" +  separator);
                }
                else
                {
                    header1.Insert(0, separator + separator);
                }
                header1.AppendLine();
            }
            if (header2.ToString().Length > 0)
            {
                if (isOutputPointData == true)
                {
                    header2.Insert(0, separator + separator + separator);
                }
                else
                {
                    header2.Insert(0, separator + separator);
                }
                header2.AppendLine();
            }
            if (header3.ToString().Length > 0)
            {
                if (isOutputPointData == true)
                {
                    header3.Insert(0, separator + separator + separator);
                }
                else
                {
                    header3.Insert(0, separator + separator);
                }
                header3.AppendLine();
            }
            sw.Write(title.ToString());
            sw.Write(header1.ToString());
            sw.Write(header2.ToString());
            sw.Write(header3.ToString());
        }
        
        /// <summary>
        /// Reads one point's utility bill rows, grouped by fuel type ID, each as fixed, energy and
        /// demand charges, production credit, start year and end year.
        /// </summary>
        private IDictionary<int, IList<Tuple<float, float, float, float, int, int>>> ReportSimUtilBills(SQLiteCommand cmd, int key)
        {
            cmd.Parameters.Clear();
            cmd.Parameters.Add(new SQLiteParameter("@OutputPointID"));
            cmd.Parameters[0].Value = key;
            cmd.CommandText = "SELECT sub.fixedAnnualCharge, sub.energyAnnualCharge, sub.demandAnnualCharge, sub.productionAnnualCredit, opd.StartYear, opd.EndYear, sub.FuelTypeID FROM BEoptOutputPoint op JOIN BEoptSimulationUtilityBillDiff sub ON op.OutputPointID = opd.OutputPointID JOIN BEoptOutputPeriod opd ON sub.SimulationID = opd.SimulationID WHERE op.OutputPointID = @OutputPointID";

            IDictionary<int, IList<Tuple<float, float, float, float, int, int>>> results = new Dictionary<int, IList<Tuple<float, float, float, float, int, int>>>();

            using (SQLiteDataReader reader = cmd.ExecuteReader())
            {
                if (reader.HasRows)
                {
                    while (reader.Read())
                    {
                        if (!results.ContainsKey(reader.GetInt32(6)))
                        {
                            results.Add(reader.GetInt32(6), new List<Tuple<float, float, float, float, int, int>>());
                        }
                        results[reader.GetInt32(6)].Add(new Tuple<float, float, float, float, int, int>(reader.GetFloat(0), reader.GetFloat(1), reader.GetFloat(2), reader.GetFloat(3), reader.GetInt32(4), reader.GetInt32(5)));
                    }
                }
            }

            return results;
        }

        /// <summary>
        /// Reads one point's simulation end-use rows, grouped by end use ID, each as annual value,
        /// start year and end year.
        /// </summary>
        private IDictionary<int, IList<Tuple<float, int, int>>> ReportSimEndUses(SQLiteCommand cmd, int key)
        {
            cmd.Parameters.Clear();
            cmd.Parameters.Add(new SQLiteParameter("@OutputPointID"));
            cmd.Parameters[0].Value = key;
            cmd.CommandText = "SELECT seu.AnnualValue, opd.StartYear, opd.EndYear, seu.EndUseID FROM BEoptOutputPoint op JOIN BEoptSimulationEndUseDiff seu ON seu.SimulationID = opd.SimulationID JOIN BEoptOutputPeriod opd ON op.OutputPointID = opd.OutputPointID WHERE op.OutputPointID = @OutputPointID";

            IDictionary<int, IList<Tuple<float, int, int>>> results = new Dictionary<int, IList<Tuple<float, int, int>>>();

            using (SQLiteDataReader reader = cmd.ExecuteReader())
            {
                if (reader.HasRows)
                {
                    while (reader.Read())
                    {
                        if (!results.ContainsKey(reader.GetInt32(3)))
                        {
                            results.Add(reader.GetInt32(3), new List<Tuple<float, int, int>>());
                        }
                        results[reader.GetInt32(3)].Add(new Tuple<float, int, int>(reader.GetFloat(0), reader.GetInt32(1), reader.GetInt32(2)));
                    }
                }
            }

            return results;
        }

        /// <summary>
        /// Reads one point's cost multipliers, grouped by category and display units, each as
        /// value, start year and end year.
        /// </summary>
        private IDictionary<Tuple<int,string>, IList<Tuple<float, int, int>>> ReportSimCostMultipliers(SQLiteCommand cmd, int key)
        {
            cmd.Parameters.Clear();
            cmd.Parameters.Add(new SQLiteParameter("@OutputPointID"));
            cmd.Parameters[0].Value = key;
            cmd.CommandText = "SELECT scm.SimulationCostMultiplierValue, opd.StartYear, opd.EndYear, scm.DisplayUnits, scm.CategoryID FROM BEoptOutputPoint op JOIN BEoptSimulationCostMultiplierDiff scm ON op.OutputPointID = opd.OutputPointID JOIN BEoptOutputPeriod opd ON scm.SimulationID = opd.SimulationID WHERE op.OutputPointID = @OutputPointID;";

            IDictionary<Tuple<int, string>, IList<Tuple<float, int, int>>> results = new Dictionary<Tuple<int, string>, IList<Tuple<float, int, int>>>();

            using (SQLiteDataReader reader = cmd.ExecuteReader())
            {
                if (reader.HasRows)
                {
                    while (reader.Read())
                    {
                        // Dictionary key combines category ID and display units
                        Tuple<int, string> i = new Tuple<int, string>(reader.GetInt32(4), reader.GetString(3));
                        if (!results.ContainsKey(i))
                        {
                            results.Add(i, new List<Tuple<float, int, int>>());
                        }
                        results[i].Add(new Tuple<float, int, int>(reader.GetFloat(0), reader.GetInt32(1), reader.GetInt32(2)));
                    }
                }
            }

            return results;
        }

        /// <summary>
        /// Reads one point's end-use graph values keyed by (metric ID, end use ID), storing NULL as
        /// 0. Each pair must appear only once, since Add rejects a repeated key.
        /// </summary>
        private IDictionary<Tuple<int, int>, float> ReportEndUseValues(SQLiteCommand cmd, int key)
        {
            cmd.Parameters.Clear();
            cmd.Parameters.Add(new SQLiteParameter("@OutputPointID"));
            cmd.Parameters[0].Value = key;
            cmd.CommandText = "SELECT OutputPointEndUseGraphValue, EndUseGraphMetricID, EndUseID FROM BEoptOutputPointEndUseGraphDiff WHERE OutputPointID = @OutputPointID";

            IDictionary<Tuple<int, int>, float> results = new Dictionary<Tuple<int, int>, float>();

            using (SQLiteDataReader reader = cmd.ExecuteReader())
            {
                if (reader.HasRows)
                {
                    while (reader.Read())
                    {
                        if (reader.IsDBNull(0))
                        {
                            results.Add(new Tuple<int, int>(reader.GetInt32(1), reader.GetInt32(2)), 0);
                        }
                        else
                        {
                            results.Add(new Tuple<int, int>(reader.GetInt32(1), reader.GetInt32(2)), reader.GetFloat(0));
                        }
                    }
                }
            }

            return results;
        }

        /// <summary>
        /// Reads one point's options-graph values keyed by category ID, each as (capital cost,
        /// present value). One row per category is expected, since Add rejects repeats.
        /// </summary>
        private IDictionary<int, Tuple<float, float>> ReportOutputPointOptionsValues(SQLiteCommand cmd, int key)
        {
            cmd.Parameters.Clear();
            cmd.Parameters.Add(new SQLiteParameter("@OutputPointID"));
            cmd.Parameters[0].Value = key;
            cmd.CommandText = "SELECT CapitalCost, PresentValue, CategoryID FROM BEoptOutputPointOptionsGraphDiff WHERE OutputPointID = @OutputPointID;";

            IDictionary<int, Tuple<float, float>> results = new Dictionary<int, Tuple<float, float>>();

            using (SQLiteDataReader reader = cmd.ExecuteReader())
            {
                if (reader.HasRows)
                {
                    while (reader.Read())
                    {
                        results.Add(reader.GetInt32(2), new Tuple<float, float>(reader.GetFloat(0), reader.GetFloat(1)));
                    }
                }
            }

            return results;
        }

        /// <summary>
        /// Reads one point's option names with their retrofit eval type IDs, keyed by category ID.
        /// The joins use PROJECTDB, so the caller must attach the project database first.
        /// </summary>
        private IDictionary<int, Tuple<string, int>> ReportOutputPointOptionNames(SQLiteCommand cmd, int key)
        {
            cmd.Parameters.Clear();
            cmd.Parameters.Add(new SQLiteParameter("@OutputPointID"));
            cmd.Parameters[0].Value = key;
            cmd.CommandText = "SELECT o.OptionName, c.CategoryID, opo.OptionRetrofitEvalTypeID FROM BEoptOutputPointOptionDiff opo JOIN PROJECTDB.Option o ON opo.OptionGUID = o.OptionGUID JOIN PROJECTDB.Category c ON c.CategoryID = o.CategoryID JOIN PROJECTDB.CategoryGroup g ON g.CategoryGroupID = c.CategoryGroupID WHERE opo.OutputPointID = @OutputPointID ORDER BY g.DisplayOrder, c.DisplayOrder, o.DisplayOrder;";

            IDictionary<int, Tuple<string, int>> results = new Dictionary<int, Tuple<string, int>>();

            using (SQLiteDataReader reader = cmd.ExecuteReader())
            {
                if (reader.HasRows)
                {
                    while (reader.Read())
                    {
                        results.Add(reader.GetInt32(1), new Tuple<string, int>(reader.GetString(0), reader.GetInt32(2)));
                    }
                }
            }

            return results;
        }
        #endregion

        #region Public enums

        /// <summary>
        /// Several names alias the two values. Save stores the number, so the alias does not matter
        /// there, but ToString of an aliased value may return any of its names.
        /// </summary>
        public enum ApplicationTypeEnum : int
        {
            newConstruction = 0,
            retrofit = 1,
            newcons = newConstruction, NewBuilding = newConstruction, Rated = newConstruction, Simulation = newConstruction, Residential = newConstruction,
            ExistingHome = retrofit, LowRise = retrofit
        }
        /// <summary>
        /// AddVarsToBldgObj matches these member names in upper case, so renaming a member changes
        /// that mapping.
        /// </summary>
        public enum TerrainTypeEnum : int
        {
            Rural = 0,
            Suburban = 1,
            Urban = 2,
        }

        /// <summary>
        /// Input sections are written in value order, and their count is part of the progress
        /// total.
        /// </summary>
        private enum InputReportSections
        {
            InputToolbar = 0,
            GeometryInputScreen = 1,
            OptionsInputScreen = 2,
            SiteInputScreen = 3,
        }

        /// <summary>
        /// Output sections are also written in value order, and they are counted once per point
        /// pass in the progress total.
        /// </summary>
        private enum OutputReportSections
        {
            OptionNames = 0,
            CostEnergyGraphMetrics = 1,
            EndUseGraphMetrics = 2,
            OptionsGraphMetrics = 3,
            SimulationEndUses = 4,
            SimulationUtilityBills = 5,
            SimulationCostMultipliers = 6,
            CashFlows = 7,
        }

        #endregion

    }
}
