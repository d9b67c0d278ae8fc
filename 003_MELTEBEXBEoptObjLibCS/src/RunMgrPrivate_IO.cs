/*
 * Connects the object model to simulation files. It selects the simulations an output-point set
 * still needs, runs a one-off HVAC sizing simulation for an existing retrofit building, and parses
 * each finished simulation's comma-separated output into end uses, cost multipliers and utility
 * bills. Parsing looks up categories, end uses and fuel types by name in BEoptProject and throws
 * when a name is unknown. ProcessSimOutput turns those exceptions into error-window messages.
 * Results are matched to simulations by XmlFileName.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using NLog;

using MELTEBEX.BEopt.SimMgrNS;
using MELTEBEX.BEopt.BEoptCommon;
using SimulationStatus = MELTEBEX.BEopt.BEoptCommon.CommonEnums.SimulationStatus;

namespace MELTEBEX.BEopt.ObjLibCS
{
    public static partial class RunMgr
    {
        //IO methods

        internal static IList<Simulation> GetSimulationsFromOutputPoints(BEoptCase aCase, IList<OutputPoint> outputPts, int? TimeseriesOutputSingleSimYear = null)
        {
            // When a year is given, one simulation per point is taken for that year, even if it
            // already has data. Otherwise every period simulation without data is collected.
            // Contains stops a simulation shared by several points from being listed, and so run,
            // twice.
            IList<Simulation> simulations = new List<Simulation>();
            foreach (OutputPoint outputPt in outputPts)
                if (TimeseriesOutputSingleSimYear != null)
                {
                    Simulation sim = outputPt.GetSimulationOfYear((int)TimeseriesOutputSingleSimYear);
                    // The name is set before the duplicate check, so a simulation shared by
                    // several points ends up with the last point's name.
                    sim.Name = outputPt.Name;
                    if (!simulations.Contains(sim)) simulations.Add(sim);
                }
                else
                    foreach (OutputPeriod outputPer in outputPt.OutputPeriods)
                        if (!outputPer.Sim.HasData() && !simulations.Contains(outputPer.Sim))
                        {
                            // Retrofit names also carry the period's years. For example, a point
                            // named P with years 1 to 10 becomes "P (Analysis Years 1 - 10)".
                            outputPer.Sim.Name = outputPt.Name;
                            if (aCase.ApplicationType == BEoptCase.ApplicationTypeEnum.retrofit)
                                outputPer.Sim.Name += " (Analysis Years " + outputPer.StartYear.ToString() + " - " + outputPer.EndYear.ToString() + ")";
                            simulations.Add(outputPer.Sim);
                        }
            return simulations;
        }
        /// <summary>
        /// Returns true without a sizing run when all three HVAC sizes are already fixed. Otherwise
        /// it sizes the existing design's selected options with marginal sizing and copies each
        /// result only into the sizes marked fixed. It returns false only when all three results
        /// are null.
        /// </summary>
        private static bool GetExistingBuildingHVACCapacities(BEoptCase aCase, BEoptDesign existingDesign)
        {
            //if all capacities are already fixed, abort mission
            if (existingDesign.CoolingSizeType == HVACsizeType.fixedSize && existingDesign.HeatingSizeType == HVACsizeType.fixedSize && existingDesign.SupplHeatingSizeType == HVACsizeType.fixedSize) return true;

            IList<DesignOption> existingOpts = existingDesign.SelectedDesignOptions;
            Simulation sim = new Simulation(existingOpts, HVACsizeType.marginalSize, HVACsizeType.marginalSize, HVACsizeType.marginalSize, null, null, null, aCase);
            var bldgSizingRes = GetBuildingSizingResults(aCase, sim, false);
            if (bldgSizingRes.Item1 == null && //no cooling system sized
                bldgSizingRes.Item2 == null && //no heating system sized
                bldgSizingRes.Item3 == null) //no backup heating system sized
                return false; //failed sizing run

            if (existingDesign.CoolingSizeType == HVACsizeType.fixedSize)
                existingDesign.FixedCoolingSizeTons = bldgSizingRes.Item1;
            if (existingDesign.HeatingSizeType == HVACsizeType.fixedSize)
                existingDesign.FixedHeatingSizekBtuh = bldgSizingRes.Item2;
            if (existingDesign.SupplHeatingSizeType == HVACsizeType.fixedSize)
                existingDesign.FixedSupplHeatingSizekBtuh = bldgSizingRes.Item3;
            return true;
        }

        /// <summary>
        /// Returns cooling tons, heating and backup heating as Item1, Item2 and Item3. Each stays
        /// null when the run is skipped, when the sizing script produces no CSV, or when that
        /// value's row is missing.
        /// </summary>
        public static Tuple<float?, float?, float?> GetBuildingSizingResults(BEoptCase aCase, Simulation sim, bool skipSizingRun)
        {
            float? clgCapTons = null, supHtgCapkBtuh = null, htgCapkBtuh = null;

            if (skipSizingRun) return Tuple.Create(clgCapTons, htgCapkBtuh, supHtgCapkBtuh);

            //Create XML
            string xmlFile = Path.Combine(_inputDirName, "HVAC.xml");
            string config = BEoptXML.CreateXMLFromSimulation(aCase, sim, ref caseCachedRenderings, Application.ProductVersion);
            StreamWriter sw = CommonMethods.FileCreateText(xmlFile);
            sw.Write(config);
            sw.Close();

            //Copy supporting files
            BEoptXML.CopySupportingFiles(aCase, _inputDirName);

            //Run Sim Excutable
            string outName = Path.Combine(Path.GetDirectoryName(xmlFile), "HVAC");
            // The returned path is the only sign of success: an empty or nonexistent path gives
            // all nulls.
            string csvFilePath = aCase.RunEquipmentSizingScript(xmlFile, outName);
            if (String.IsNullOrEmpty(csvFilePath) || !File.Exists(csvFilePath))
                return Tuple.Create(clgCapTons, htgCapkBtuh, supHtgCapkBtuh);//failed sizing run, return nulls

            //Read Sim Output
            StreamReader sr = new StreamReader(csvFilePath);
            string data = sr.ReadToEnd();
            sr.Close();

            //Process Sim Output
            foreach (string line in data.Split(new string[] { Environment.NewLine }, StringSplitOptions.None))
            {
                // A row needs exactly three fields and a numeric second field, and the third field
                // is ignored. Example: cooling_capacity,7032,x gives 7032 / 12000 = 0.586 tons,
                // and heating_capacity,20000,x gives 20.
                string[] opts = line.Split(',');
                float f;
                if (opts.Length == 3 && float.TryParse(opts[1], out f))
                {
                    if (opts[0] == "heating_capacity") htgCapkBtuh = f / 1000.0f; // w->kBtuh
                    if (opts[0] == "backup_heating_capacity") supHtgCapkBtuh = f / 1000.0f; // w->kBtuh
                    else if (opts[0] == "cooling_capacity") clgCapTons = f / 12000.0f; // w->tons
                }
            }

            //Cleanup
            CommonMethods.FileDeleteIfExists(xmlFile);
            // Removes the sizing XML and the HVAC output folder from the scratch folder.
            CommonMethods.DirDeleteIfExists(outName);

            return Tuple.Create(clgCapTons, htgCapkBtuh, supHtgCapkBtuh); //tons, //kbtuh, kbtuh
        }

        /// <summary>
        /// Every simulation whose XmlFileName matches gets the status; the others are left
        /// unchanged.
        /// </summary>
        private static void SetSimState(string xmlFileName, SimulationStatus status)
        {
            //Update Screen Refs
            foreach (Simulation sim in _newCaseIterSimulations)
                if (sim.XmlFileName == xmlFileName)
                    sim.Status = status;
        }
        /// <summary>
        /// Skipped in timeseries and input-file modes, where results are not stored. The three
        /// parsers run in order for the matching simulation. An exception in one of them skips the
        /// later ones and is shown in the error window for that file.
        /// </summary>
        private static void ProcessSimOutput(string data, string outputFileName, string xmlFileName)
        {
            if (isGeneratingTimeseriesOutput || isGeneratingInputFiles) return;
            foreach (Simulation sim in _newCaseIterSimulations)
                if (sim.XmlFileName == xmlFileName)
                {
                    try
                    {
                        ProcessSimEndUses(sim, data);
                        ProcessSimCostMultipliers(sim, data);
                        ProcessSimUtilityBills(sim, data);
                    }
                    catch (Exception e)
                    {
                        UpdateErrorWindow(xmlFileName, e.Message);
                    }
                }
        }
        /// <summary>
        /// Reads rows of at least three fields whose first field begins with Cost Multiplier.
        /// Example: Cost Multiplier - Roof,ft2,1.2 gives category Roof, display units ft2 and value
        /// 1.2. Units are matched case-insensitively against the category's economic property
        /// types; an unknown unit, or a second multiplier for the same category and units, throws.
        /// </summary>
        public static void ProcessSimCostMultipliers(Simulation sim, string data)
        {
            foreach (string line in data.Split(new char[] { '\n' }))
            {
                string[] opts = line.Split(',');
                if (opts.Length >= 3)
                    if (!(opts[0] == "Name"))
                        if ((opts[0].StartsWith("Cost Multiplier")))
                        {
                            Category cat = GetCategory(opts[0].Replace("Cost Multiplier - ", ""));
                            float capex = float.Parse(opts[2]);
                            string displayUnits = opts[1];

                            //Ensure exists to guard for rule violation, then check for duplicates
                            bool exists = false;
                            foreach (EconomicPropertyType ept in cat.EconomicPropertyTypes)
                            {
                                if (ept.DisplayUnits.ToLower() == displayUnits.ToLower())
                                {
                                    exists = true; break;
                                }
                            }
                            if (!exists) throw new Exception("Cannot find economic property type in category " + cat.Name + " whose display units are " + displayUnits + ".");
                            foreach (SimulationCostMultiplier scm in sim.CostMultipliers)
                                if (scm.Category.ID == cat.ID && scm.DisplayUnits.ToLower() == displayUnits.ToLower())
                                    throw new Exception("A cost multiplier already exists for category " + cat.Name + " and display units " + displayUnits + ".");
                            SimulationCostMultiplier newCM = new SimulationCostMultiplier(cat, displayUnits, capex);
                            sim.CostMultipliers.Add(newCM);
                        }
            }

            //check to make sure all required assessment-type cost mult's are defined. Required is defined as "defined but not used in calc, but used for display"
            foreach (Category cat in BEoptProject.AllCategories)
                foreach (EconomicPropertyType ept in cat.EconomicPropertyTypes)
                    if (ept.Type == EconomicType.Cost && ept.IsOptionType)
                    {
                        // Every cost-type option property in every category must have a multiplier
                        // with the same units; a single missing one rejects the whole output by
                        // throwing.
                        bool exists = false;
                        foreach (SimulationCostMultiplier scm in sim.CostMultipliers)
                            if (scm.Category == ept.Category && scm.DisplayUnits.ToLower() == ept.DisplayUnits.ToLower())
                            {
                                exists = true; break;
                            }
                        if (!exists) throw new Exception("Cost multiplier not specified for economic property " + ept.EconomicPropertyTypeId + ".");
                    }
        }
        /// <summary>
        /// Every row except the header and cost multipliers becomes an end use. Field 0 is the
        /// name, field 1 the fuel (empty for none) and field 2 the value; optional fields 3 and 4
        /// are the fuel and electric peaks, which default to 0 when absent or not numeric. Example:
        /// A,,5,2 gives value 5, fuel peak 2 and electric peak 0. A value that does not parse
        /// throws.
        /// </summary>
        public static void ProcessSimEndUses(Simulation sim, string data)
        {
            foreach (string line in data.Split(new char[] { '\n' }))
            {
                string[] opts = line.Split(',');
                if (opts.Length >= 3)
                    if (!(opts[0] == "Name"))
                        if (!(opts[0].StartsWith("Cost Multiplier")))
                        {
                            EndUse eu = GetEndUse(opts[0], opts[1]);
                            float enduseNative, peakFuelNative, peakElecNative;
                            enduseNative = float.Parse(opts[2]);
                            if (!(opts.Length > 3 && float.TryParse(opts[3], out peakFuelNative))) peakFuelNative = 0f;
                            if (!(opts.Length > 4 && float.TryParse(opts[4], out peakElecNative))) peakElecNative = 0f;
                            SimulationEndUse seu = new SimulationEndUse(eu, enduseNative, peakFuelNative, peakElecNative);
                            sim.EndUses.Add(seu);
                        }
            }
        }
        /// <summary>
        /// Builds one bill per fuel named in field 1, creating it the first time that fuel is seen
        /// and adding it to the simulation once. Field 0 decides which charge the value sets; a row
        /// with another name still creates the fuel's bill but sets no charge.
        /// </summary>
        public static void ProcessSimUtilityBills(Simulation sim, string data)
        {
            IDictionary<FuelType, SimulationUtilityBill> utilityDict = new Dictionary<FuelType, SimulationUtilityBill>();
            foreach (string line in data.Split(new char[] { '\n' }))
            {
                string[] opts = line.Split(',');
                if (opts.Length >= 3)
                    if (!(opts[0] == "Name"))
                        if (!(opts[1] == string.Empty))
                            if (!(opts[0].StartsWith("Cost Multiplier")))
                            {
                                FuelType fuelType = GetFuelType(opts[1]);
                                float val = float.Parse(opts[2]);
                                if (!utilityDict.ContainsKey(fuelType))
                                {
                                    SimulationUtilityBill su = new SimulationUtilityBill(fuelType);
                                    utilityDict[fuelType] = su;
                                    sim.UtilityBills.Add(utilityDict[fuelType]);
                                }
                                if (opts[0] == "Fixed Charges") utilityDict[fuelType].FixedAnnualCharge = val;
                                else if (opts[0] == "Energy Charges") utilityDict[fuelType].EnergyAnnualCharge = val;
                                else if (opts[0] == "Production Credit") utilityDict[fuelType].ProductionAnnualCredit = val;
                                else if (opts[0] == "Demand Charges") utilityDict[fuelType].DemandAnnualCharge = val;
                            }
            }
        }
        /// <summary>
        /// Lookup by exact, case-sensitive name; it throws when nothing matches, and
        /// ProcessSimOutput reports that.
        /// </summary>
        private static Category GetCategory(string name)
        {
            foreach (Category cat in BEoptProject.AllCategories)
                if (cat.Name == name)
                    return cat;
            throw new Exception("Cannot find category with Name=" + name);
        }
        /// <summary>
        /// An empty fuel matches only end uses without a fuel type. Otherwise both the end-use name
        /// and the fuel name must match.
        /// </summary>
        private static EndUse GetEndUse(string name, string fuel)
        {
            foreach (EndUse eu in BEoptProject.EndUses)
                if (eu.FuelType == null && fuel == "" && eu.Name == name) return eu;
                else if (!(eu.FuelType == null) && eu.FuelType.Name == fuel && eu.Name == name) return eu;
            throw new Exception("Cannot find end use for " + name + " - " + fuel);
        }
        private static FuelType GetFuelType(string name)
        {
            foreach (FuelType f in BEoptProject.FuelTypes)
                if (f.Name == name) return f;
            throw new Exception("Cannot find fuel type for " + name);
        }
    }
}
