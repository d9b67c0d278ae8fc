/*
 * Builds simulation input XML and writes it into an input directory as one numbered .xml file per
 * simulation, along with the weather and rate files those runs need. Per simulation,
 * ConstructXmlFilesForSimulations calls the renderingMap overload of CreateXMLFromSimulation. That
 * overload reuses or builds a geometry description keyed by the values of rendering-affecting
 * properties, then calls the main overload. The main overload serializes case, fuel, geometry and
 * sizing data through XMLString, then splices one GenerateOptionXML block per category in before
 * the root's closing tag. The renderingMap dictionary is shared across all simulations of a run,
 * so each distinct geometry is built only once.
 */
using MELTEBEX.BEopt.BEoptCommon;
using MELTEBEX.BEopt.ObjLibVB;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using System.Xml;
using System.Xml.Serialization;


namespace MELTEBEX.BEopt.ObjLibCS
{
    //Summary: Class to generate input file xml.
    public static class BEoptXML
    {
        /// <summary>
        /// RetrieveCaseInput may replace both dwgGeo and inputFile through ref. Only the timestep
        /// (Item2) of its result is used here, and it is pushed onto aCase. The XML itself is built
        /// from dwgGeo alone, with refreshRendering forced to true.
        /// </summary>
        public static string CreateXMLFromGeometry(BEoptCase aCase, DrawingGeometry dwgGeo, bool isRetrofit, string inputFile, string version)
        {
            bldgdesc objToSerialize = new bldgdesc();
            int timestep = 0;
            var caseAndTimestep = DrawingGeometry.RetrieveCaseInput(ref dwgGeo, ref inputFile);
            timestep = caseAndTimestep.Item2;
            // A returned timestep of zero leaves aCase.Timestep as it was.
            if (timestep != 0)
                aCase.Timestep = timestep;
            dwgGeo.AddVarsToBldgObj(true, isRetrofit, ref objToSerialize);
            return XMLString(objToSerialize, version);
        }
        /// <summary>
        /// Same output as the case-based overload, but no case input is read, and the caller
        /// chooses whether rendering is refreshed.
        /// </summary>
        public static string CreateXMLFromGeometry(DrawingGeometry dwgGeo, bool isRetrofit, bool refreshRendering, string version)
        {
            bldgdesc objToSerialize = new bldgdesc();
            dwgGeo.AddVarsToBldgObj(refreshRendering, isRetrofit, ref objToSerialize);
            return XMLString(objToSerialize, version);
        }

        /// <summary>
        /// Returns the full paths of the written files, plus a map from simulation name to its
        /// expected timeseries CSV path. Returns null if RunMgr.aborting is set after any file is
        /// written. Files are numbered upward from firstFileNum, so firstFileNum 4 with three
        /// simulations gives 4.xml, 5.xml and 6.xml. If renderingMap is null, the first call
        /// creates a dictionary (it is passed by ref) and later simulations in the loop reuse it.
        /// </summary>
        public static Tuple<IList<string>, IDictionary<string, string>> ConstructXmlFilesForSimulations(
            IList<Simulation> simulations, BEoptCase aCase, string inputDirName,
            bool isTimeseriesOutput, IDictionary<string, bldgdesc> renderingMap, int firstFileNum = 1)
        {
            IDictionary<string, string> simTimeseriesFileMap = new Dictionary<string, string>();
            IList<string> fileList = new List<string>();
            int fileCounter = firstFileNum;
            foreach (Simulation s in simulations)
            {
                //Generate X-File
                string xml = CreateXMLFromSimulation(aCase, s, ref renderingMap, Application.ProductVersion);
                //Write X-File
                s.XmlFileName = fileCounter.ToString() + ".xml";
                // The name stored on the simulation is only the bare file name, while fileList
                // gets the full path.
                string fileName = Path.Combine(inputDirName, s.XmlFileName);
                fileList.Add(fileName);

                //Create Timeseries output file
                if (isTimeseriesOutput)
                {
                    // Names must be unique map keys. A repeated name gets a counter suffix, so a
                    // second and third "Base" become "Base - 2" and "Base - 3".
                    string simulationName = s.Name;
                    int timeseriesSimulationCounter = 1;
                    while (simTimeseriesFileMap.ContainsKey(simulationName)) //for options panel 1 is always duplicated with main session 1
                    {
                        timeseriesSimulationCounter += 1;
                        simulationName = s.Name + " - " + timeseriesSimulationCounter.ToString();
                    }
                    // The CSV path is derived from the XML path without its extension, e.g.
                    // dir\3.xml maps to dir\3\run\results_timeseries.csv.
                    simTimeseriesFileMap.Add(simulationName, Path.Combine(fileName.Replace(".xml", ""), "run", "results_timeseries.csv"));
                }

                // The writer is closed right after the single Write, so the file is complete
                // before the abort check below.
                StreamWriter writer = CommonMethods.FileCreateText(fileName, 5, 1000, null);
                writer.Write(xml);
                writer.Close();

                fileCounter += 1;
                // Pumping the message loop lets the UI stay responsive and lets an abort request
                // set RunMgr.aborting between files.
                Application.DoEvents();
                if (RunMgr.aborting)
                    return null;
            }
            // Supporting files are copied once, after every XML file is written; an aborted run
            // skips this step.
            CopySupportingFiles(aCase, inputDirName);
            return Tuple.Create<IList<string>, IDictionary<string, string>>(	(IList<string>)fileList, (IDictionary<string, string>)simTimeseriesFileMap);
        }

        /// <summary>
        /// Puts the case's weather file and any electricity rate data beside the XML files, since
        /// the XML refers to them by file name only.
        /// </summary>
        public static void CopySupportingFiles(BEoptCase aCase, string inputDirName)
        {
            // Copy over the epw file to the input directory
            if (aCase.WeatherFileName != string.Empty)
            {
                string srcFile = aCase.WeatherFileName;
                string destFile = Path.Combine(inputDirName, Path.GetFileName(aCase.WeatherFileName));
                // An existing copy in the destination is kept, so repeated runs into the same
                // directory do not recopy the weather file.
                if (!File.Exists(destFile))
                {
                    CommonMethods.FileCopy(srcFile, destFile, false, 5, 1000, null, false);
                }
            }

            if (aCase.CaseFuelElectricity.MarginalRateType == MarginalRateTypes.OpenEI)
            {
                // For OpenEI rates, the case writes its JSON rate data into the input directory
                // under OpenEIfilename.
                aCase.ExtractJsonFile(Path.Combine(inputDirName, aCase.CaseFuelElectricity.OpenEIfilename));
            }

            // Copy over the custom rate files to the input directory
            if (aCase.CaseFuelElectricity.MarginalRateType == MarginalRateTypes.UserComplex)
            {
                // User-defined complex rates are read from a CustomRates folder under the data
                // directory of the temporary input directory. Unlike the weather file, there is no
                // existence check before this copy.
                string srcRatesDir = Path.Combine(ApplicationInfo.GetTempInputDir(""), BEoptCommon.Properties.Settings.Default.DataDirectory, "CustomRates");
                string srcFile = Path.Combine(srcRatesDir, aCase.CaseFuelElectricity.CustomRateFilename);
                string destFile = Path.Combine(inputDirName, Path.GetFileName(srcFile));
                CommonMethods.FileCopy(srcFile, destFile, false, 5, 1000, null, false);
            }
        }

        /// <summary>
        /// Maps the case's integer timestep to the serialized enum member. 60 and any value not
        /// listed, such as 0 or 7, fall back to hourly.
        /// </summary>
        private static bldgdescSimulationTimestep GetTimestep(int Timestep)
        {
            switch (Timestep)
            {
                case 1:
                    return bldgdescSimulationTimestep.timestep;
                case 2:
                    return bldgdescSimulationTimestep.timestep2;
                case 3:
                    return bldgdescSimulationTimestep.timestep3;
                case 4:
                    return bldgdescSimulationTimestep.timestep4;
                case 5:
                    return bldgdescSimulationTimestep.timestep5;
                case 6:
                    return bldgdescSimulationTimestep.timestep6;
                case 10:
                    return bldgdescSimulationTimestep.timestep10;
                case 12:
                    return bldgdescSimulationTimestep.timestep12;
                case 15:
                    return bldgdescSimulationTimestep.timestep15;
                case 20:
                    return bldgdescSimulationTimestep.timestep20;
                case 30:
                    return bldgdescSimulationTimestep.timestep30;
                case 60:
                default:
                    return bldgdescSimulationTimestep.hourly;
            }
        }

        /// <summary>
        /// Builds the XML block for one category. If the category is hidden, the root holds only an
        /// empty none element and the properties are ignored. If it is visible with an option type,
        /// the root holds one option-type element with one child per property. A visible category
        /// with an empty option type name yields an empty root.
        /// </summary>
        public static string GenerateOptionXML(string CategoryXMLName, IList<Tuple<string, string>> properties, string optionTypeXMLName, bool CategoryIsVisible)
        {
            XmlDocument doc = new XmlDocument();
            // The document is loaded from a bare element and has no declaration, so the text
            // written below can be embedded inside another document.
            doc.LoadXml(string.Format("<{0} />", CategoryXMLName));//root
            XmlNode catNode = doc.DocumentElement;
            if (!CategoryIsVisible)
            {
                XmlElement newOptionNode = doc.CreateElement("none");
                catNode.AppendChild((XmlNode)newOptionNode);
            }
            else
            {
                if (!string.IsNullOrEmpty(optionTypeXMLName))
                {
                    XmlElement newOptionNode = doc.CreateElement(optionTypeXMLName);
                    catNode.AppendChild((XmlNode)newOptionNode);
                    foreach (Tuple<string, string> t in properties)
                    {
                        // Null values and values equal to NA in any letter case produce no element
                        // at all.
                        if (t.Item2 != null)
                        {
                            if (t.Item2.ToUpper() != "NA")
                            {
                                XmlElement newOptionProperty = doc.CreateElement(t.Item1);
                                // Values with 12 or more comma-separated fields keep their case;
                                // shorter ones are lowercased. For example, "TRUE" becomes "true",
                                // and "1,2,3" has 3 fields so it is lowercased too.
                                if (t.Item2.Split(',').Count<string>() >= 12)
                                    newOptionProperty.InnerText = t.Item2;
                                else
                                    newOptionProperty.InnerText = t.Item2.ToLower();
                                newOptionNode.AppendChild(newOptionProperty);
                            }
                        }
                    }
                }
            }

            using (StringWriter stringWriter = new StringWriter())
            using (XmlTextWriter xmlTextWriter = new XmlTextWriter(stringWriter))
            {
                XmlNodeReader nr = new XmlNodeReader(doc);
                // Output is indented by two spaces per level; the caller adds two more so the
                // block sits one level inside the root.
                xmlTextWriter.Formatting = Formatting.Indented;
                xmlTextWriter.Indentation = 2;
                xmlTextWriter.IndentChar = ' ';
                xmlTextWriter.WriteNode(nr, true);
                return stringWriter.ToString();
            }
        }

        /// <summary>
        /// Produces the complete XML for one simulation. It fills a bldgdesc from the case, its
        /// fuels and the given geometry description, plus a full-year simulation block that
        /// includes the timestep from GetTimestep. It then applies HVAC sizing and serializes.
        /// Every category's option XML is then inserted before the root's closing tag.
        /// ForceVisibleCategory, if not null, is written as visible even when the case hides it.
        /// </summary>
        public static string CreateXMLFromSimulation(BEoptCase aCase, Simulation sim, bldgdesc dwgGeoBldgDesc, string version, Category ForceVisibleCategory)
        {
            StringBuilder sb = new StringBuilder();
            bldgdesc bldgDesc = new bldgdesc();
            if (aCase != null) //skip for TMY3
            {
                aCase.AddVarsToBldgObj(ref bldgDesc);

                // The site section is created here if the case did not create one. Only the
                // weather file's name is stored, matching the copy CopySupportingFiles places in
                // the input directory.
                if (bldgDesc.site == null) bldgDesc.site = new bldgdescSite();
                bldgDesc.site.EPWfilename = Path.GetFileName(aCase.WeatherFileName);

                foreach (CaseFuel f in aCase.Fuels)
                {
                    f.AddVarsToBldgObj(ref bldgDesc);
                }
                // Geometry and misc are taken by reference from the geometry description, which
                // may be a cached renderingMap entry. The capacity fields set below therefore land
                // in that shared object. Each call sets all three Specified flags, so every
                // simulation's output carries only its own sizing.
                bldgDesc.geometry = dwgGeoBldgDesc.geometry;
                bldgDesc.misc = dwgGeoBldgDesc.misc;


                //if true, use financials from eplus. Else use beopt's calculations.
                bldgDesc.simulation = new bldgdescSimulation()
                {
                    CalculateUtilityBills = true,
                    CalculateUtilityBillsSpecified = true,
                    SimStartMonth = "1",
                    SimStartDay = "1",
                    SimEndMonth = "12",
                    SimEndDay = "31",
                    Timestep = GetTimestep(aCase.Timestep),
                    TimestepSpecified = true
                };
            }

            //Set Cooling/Heating/Supplemental
            if (sim.CoolingSizeType == HVACsizeType.none)
            {
                // When sizing is none, the Specified flag is false, so the serializer leaves the
                // cooling capacity element out and the value written is not used.
                bldgDesc.geometry[0].cooling_capacitySpecified = false;
            }
            else
            {
                double? coolingSizeTons;
                // sameAsExisting takes the Existing design's fixed size; any other non-none type
                // uses the simulation's own size. A null result from either source also omits the
                // element.
                if (sim.CoolingSizeType == HVACsizeType.sameAsExisting)
                    coolingSizeTons = aCase.GetDesign(BEoptDesign.DesignTypeEnum.Existing).FixedCoolingSizeTons;
                else
                    coolingSizeTons = sim.FixedCoolingSizeTons;

                if (coolingSizeTons == null)
                {
                    bldgDesc.geometry[0].cooling_capacitySpecified = false;
                }
                else
                {
                    bldgDesc.geometry[0].cooling_capacity = (float)coolingSizeTons;
                    bldgDesc.geometry[0].cooling_capacitySpecified = true;
                }
            }
            // Heating capacity follows the same none / sameAsExisting / fixed rule as cooling.
            if (sim.HeatingSizeType == HVACsizeType.none)
            {
                bldgDesc.geometry[0].heating_capacitySpecified = false;
            }
            else
            {
                double? heatingSizekBtuh;
                if (sim.HeatingSizeType == HVACsizeType.sameAsExisting)
                    heatingSizekBtuh = aCase.GetDesign(BEoptDesign.DesignTypeEnum.Existing).FixedHeatingSizekBtuh;
                else
                    heatingSizekBtuh = sim.FixedHeatingSizekBtuh;

                if (heatingSizekBtuh == null)
                {
                    bldgDesc.geometry[0].heating_capacitySpecified = false;
                }
                else
                {
                    bldgDesc.geometry[0].heating_capacity = (float)heatingSizekBtuh;
                    bldgDesc.geometry[0].heating_capacitySpecified = true;
                }
            }
            // Backup heating capacity follows the same rule, using the supplemental size fields.
            if (sim.SupplHeatingSizeType == HVACsizeType.none)
            {
                bldgDesc.geometry[0].backup_heating_capacitySpecified = false;
            }
            else
            {
                double? supplHeatingSizeKbtuh;
                if (sim.SupplHeatingSizeType == HVACsizeType.sameAsExisting)
                    supplHeatingSizeKbtuh = aCase.GetDesign(BEoptDesign.DesignTypeEnum.Existing).FixedSupplHeatingSizekBtuh;
                else
                    supplHeatingSizeKbtuh = sim.FixedSupplHeatingSizekBtuh;

                if (supplHeatingSizeKbtuh == null)
                {
                    bldgDesc.geometry[0].backup_heating_capacitySpecified = false;
                }
                else
                {
                    bldgDesc.geometry[0].backup_heating_capacity = (float)supplHeatingSizeKbtuh;
                    bldgDesc.geometry[0].backup_heating_capacitySpecified = true;
                }
            }

            // The serialized header ends with the root's closing tag, which is cut out and put
            // back after the category blocks below.
            sb.Append(XMLString(bldgDesc, version));

            // Every category gets an empty list first, so categories with no properties still
            // produce a block. A property whose category is not in AllCategories makes the lookup
            // below throw.
            IDictionary<Category, IList<PhysicalProperty>> simPropertiesByCat = new Dictionary<Category, IList<PhysicalProperty>>();
            foreach (Category c in BEoptProject.AllCategories)
                simPropertiesByCat[c] = new List<PhysicalProperty>();

            foreach (PhysicalProperty p in sim.Properties(aCase))
                simPropertiesByCat[p.Option.Category].Add(p);

            StringBuilder propertiesXml = new StringBuilder();
            foreach (Category c in BEoptProject.AllCategories)
            {
                IList<PhysicalProperty> optionProperties = new List<PhysicalProperty>();
                CaseCategory caseCat = aCase.GetCaseCategory(c);
                string optionTypeXml;
                // A category's properties arrive in groups of this size, one group per chosen
                // option. For example, with 3 property types and 6 properties, reaching the fourth
                // property flushes the first option, and the second option is written after the
                // loop.
                int numPropertiesPerOption = c.PhysicalPropertyTypes.Count;
                int propertyCounter = 0;
                bool categoryIsVisible = caseCat.IsCategoryVisible;
                if (c == ForceVisibleCategory)
                    categoryIsVisible = true;

                foreach (PhysicalProperty p in simPropertiesByCat[c])
                {
                    if (p.Option.CategoryId == c.ID)
                    {
                        // The pending-group check stops a flush before the first property, when
                        // propertyCounter is 0 and nothing is collected.
                        if (optionProperties.Count > 0 && propertyCounter % numPropertiesPerOption == 0)
                        {
                            //write out the properties to the xml, because we've finished the previous option
                            IList<Tuple<string, string>> op = new List<Tuple<string, string>>();
                            foreach (PhysicalProperty x in optionProperties)
                                op.Add(Tuple.Create(x.PhysicalPropertyType.XmlName, x.Value));
                            optionTypeXml = GenerateOptionXML(c.XmlName, op, optionProperties[0].Option.OptionType.XmlName, categoryIsVisible);
                            foreach (string str in optionTypeXml.Split(new string[] { Environment.NewLine },
                                                             StringSplitOptions.None))
                                propertiesXml.Append("  " + str + Environment.NewLine);

                            optionProperties.Clear();
                        }
                        optionProperties.Add(p);
                        propertyCounter++;
                    }
                }
                // With no properties for this category, the values of its first option are written
                // instead, so the category needs at least one option.
                if (optionProperties.Count == 0)
                {
                    //Aggregation of zeros
                    IList<Tuple<string, string>> op = new List<Tuple<string, string>>();
                    foreach (PhysicalProperty x in c.Options[0].Properties) // this could be the Attic Treatment category, or the AirTiteTreatment "Band" category
                            op.Add(Tuple.Create(x.PhysicalPropertyType.XmlName, x.Value));
                    optionTypeXml = GenerateOptionXML(c.XmlName, op, c.Options[0].OptionType.XmlName, categoryIsVisible);
                }
                else
                {
                    IList<Tuple<string, string>> op = new List<Tuple<string, string>>();
                    foreach (PhysicalProperty x in optionProperties)
                        op.Add(Tuple.Create(x.PhysicalPropertyType.XmlName, x.Value));
                    optionTypeXml = GenerateOptionXML(c.XmlName, op, optionProperties[0].Option.OptionType.XmlName, categoryIsVisible);
                }

                foreach (string str in optionTypeXml.Split(new string[] { Environment.NewLine },
                                                 StringSplitOptions.None))
                    propertiesXml.Append("  " + str + Environment.NewLine);
            }

            //Insert properties into XML before the last closing XML tag all at once
            //Just more efficient than inserting one at a time
            int lastCloseLocation = sb.ToString().LastIndexOf("</");
            // Everything from the last "</" onward, the root's closing tag, is removed and
            // appended again after the properties. For example, "...</misc></bldgdesc>" becomes
            // "...</misc>" + blocks + "</bldgdesc>".
            string lastClosingTag = sb.ToString().Substring(lastCloseLocation);
            sb.Replace(lastClosingTag, "");
            sb.Append(propertiesXml.ToString());
            sb.Append(lastClosingTag);
            return sb.ToString();
        }

        /// <summary>
        /// Builds a cache key from each property in a rendering-affecting category that has an XML
        /// name, as a newline followed by name|value. Two simulations with the same values in the
        /// same order share one geometry description; a different order gives a different key. A
        /// simulation with no such properties uses the empty key, which is cached like any other.
        /// </summary>
        public static string CreateXMLFromSimulation(BEoptCase aCase, Simulation sim, ref IDictionary<string, bldgdesc> renderingMap, string version)
        {
            if (renderingMap == null)
                renderingMap = new Dictionary<string, bldgdesc>();
            string renderingKey = string.Empty;
            foreach (PhysicalProperty p in sim.Properties(aCase))
            {
                if (p.Option.Category.AffectsRendering && (p.PhysicalPropertyType.XmlName != null))
                    renderingKey += Environment.NewLine + p.PhysicalPropertyType.XmlName + "|" + p.Value;
            }
            bool isRetrofit = (aCase.ApplicationType == BEoptCase.ApplicationTypeEnum.retrofit);
            bldgdesc renderingDesc = new bldgdesc();
            if (!renderingMap.ContainsKey(renderingKey))
            {
                // GeometryAffectedHandler runs on the object returned by DeepCopy, not on
                // aCase.DwgGeo itself, and the result is stored under the key for later
                // simulations.
                DrawingGeometry geo = aCase.DwgGeo.DeepCopy(true, aCase.ID, true);
                geo.GeometryAffectedHandler(renderingKey);
                geo.AddVarsToBldgObj(true, isRetrofit, ref renderingDesc);
                renderingMap.Add(renderingKey, renderingDesc);
            }
            else
            {
                renderingDesc = renderingMap[renderingKey];
            }
            // No category is forced visible on this path, so hidden categories are written as
            // none.
            return CreateXMLFromSimulation(aCase, sim, renderingDesc, version, null);
        }

        //Serializer for entire file
        private static string XMLString(bldgdesc objToSerialize, string version)
        {
            // The version is stamped on the passed object itself before serializing.
            objToSerialize.version = version;
            XmlSerializer xmlSerializer = new XmlSerializer(typeof(bldgdesc));
            // A plain StringWriter reports UTF-16, so this subclass makes the XML declaration say
            // utf-8 to match the files on disk.
            BEoptXML.StringWriterWithEncoding stringWriter = new BEoptXML.StringWriterWithEncoding(Encoding.UTF8);
            XmlWriterSettings settings = new XmlWriterSettings()
            {
                Indent = true,
                NewLineChars = Environment.NewLine,
                NewLineOnAttributes = false,
                ConformanceLevel = ConformanceLevel.Document,
                OmitXmlDeclaration = false
            };
            XmlWriter writer = XmlWriter.Create(stringWriter, settings);

            XmlSerializerNamespaces ns = new XmlSerializerNamespaces();
            // Mapping the empty prefix to an empty namespace stops XmlSerializer from adding the
            // default xsi and xsd namespace attributes to the root.
            ns.Add("", "");

            xmlSerializer.Serialize(writer, objToSerialize, ns);
            return stringWriter.ToString();
        }

        /// <summary>
        /// A StringWriter whose Encoding property returns the encoding given to the constructor.
        /// XmlWriter reads that property when writing the declaration.
        /// </summary>
        public class StringWriterWithEncoding : StringWriter
        {
            private readonly System.Text.Encoding _encoding;

            public StringWriterWithEncoding(Encoding encoding)
            {
                _encoding = encoding;
            }

            public override Encoding Encoding
            {
                get { return _encoding; }
            }
        }
    }
}
