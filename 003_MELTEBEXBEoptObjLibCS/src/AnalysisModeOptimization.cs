using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.IO;
using System.IO.Compression;
using MELTEBEX.BEopt.BEoptCommon;
using MELTEBEX.BEopt.ObjLibVB;

namespace MELTEBEX.BEopt.ObjLibCS
{
    public class AnalysisModeOptimization : AnalysisMode
    {
        private IDictionary<Category, Option> ProvideTypesLastBestOption;
        private int _iterNumSims;
        private int _totalNumSims;

        public AnalysisModeOptimization(AnalysisModeEnum Index)
        {
            Name = "Optimization";
            this.Index = Index;
            IsIterative = true;
        }

        public override RefBldg[] GetReferenceBuildings(BEoptCase.ApplicationTypeEnum ApplicationType, BEoptCase Case)
        {
            if (ApplicationType == BEoptCase.ApplicationTypeEnum.newConstruction)
                return new RefBldg[] { new RefBldg(AnalysisMode.FirstSelectedStr, 0, RefBldgType.FirstSelectedOption), new RefBldg(AnalysisMode.UserDefinedStr, 1, RefBldgType.UserDefined) };
            else
                return new RefBldg[] { new RefBldg(AnalysisMode.ExistingStr, 0, RefBldgType.Existing), new RefBldg(AnalysisMode.FirstSelectedStr, 1, RefBldgType.FirstSelectedOption), new RefBldg(AnalysisMode.UserDefinedStr, 2, RefBldgType.UserDefined) };
        }

        public override string GetCaseImage(bool hasOutput, ImageList tabImageList)
        {
            if (hasOutput)
                return tabImageList.Images.Keys[3];
            else
                return tabImageList.Images.Keys[0];
        }

        /// <summary>
        /// Get all permutations of simulations and output points for the current iteration.
        /// </summary>
        /// <returns></returns>
        public override IList<OutputPoint> GetIterOutputPoints(int IterationNum, IList<OutputPoint> CurrentOutputPoints, BEoptCase aCase, IDictionary<Category, IList<Option>> PreOptimizeOptions, bool SkipSizingRuns, int LimitCount = int.MaxValue)
        {
            //Create list of additional output points.
            IList<OutputPoint> AdditionalOutputPtList = new List<OutputPoint>();
            IList<OutputPoint> AllOutputPtsCopy = CurrentOutputPoints.ToList();

            IDictionary<string, Tuple<float?, float?, float?>> SizingCapacitiesFan = new Dictionary<string, Tuple<float?, float?, float?>>();

            //Get design parameters
            BEoptDesign Design = aCase.GetDesign(BEoptDesign.DesignTypeEnum.Optimization);
            BEoptDesign ExistingDesign = null;
            if (aCase.ApplicationType == BEoptCase.ApplicationTypeEnum.retrofit)
                ExistingDesign = aCase.GetDesign(BEoptDesign.DesignTypeEnum.Existing);

            if (IterationNum == 1)
            {
                _totalNumSims = 0;
                //Initialize last best existing options dictionary
                ProvideTypesLastBestOption = new Dictionary<Category, Option>();
                foreach (Category Category in BEoptProject.AllCategories)
                {
                    if (Category.ProvideTypes.Count > 0)
                    {
                        //Need to add the first option, to make sure that the Step does not replace the last best option with the first option
                        foreach (DesignOption dopt in Design.SelectedDesignOptionsInCategory(Category))
                        {
                            if (!dopt.Option.IsNone)
                            {
                                ProvideTypesLastBestOption[Category] = dopt.Option; break;
                            }
                        }
                    }
                }

                //Add start point
                BEoptDesign Start = aCase.GetDesign(BEoptDesign.DesignTypeEnum.Start);
                OutputPoint StartOutdoorTemperatureOutputPoint = new OutputPoint(aCase, Start.SelectedDesignOptions, aCase.ApplicationType, (int)aCase.Economics.AnalysisPd, AllOutputPtsCopy, Start.Name, false, Start, SkipSizingRuns, SizingCapacitiesFan, ExistingDesign,
                            IterationNum: 0, PointNum: 0);
                StartOutdoorTemperatureOutputPoint.IsOptimal = true;
                StartOutdoorTemperatureOutputPoint.OptimalDisplayOrder = 0;

                AdditionalOutputPtList.Add(StartOutdoorTemperatureOutputPoint);
                AllOutputPtsCopy.Add(StartOutdoorTemperatureOutputPoint);
            }


            OutputPoint LastOptimalOutPt = GetLastOptimalPoint(AllOutputPtsCopy);


            //Add stepped options off the last optimal points
            foreach (OutputPointOption LastOptimalOutPtOpt in LastOptimalOutPt.OutputPointOptions)
            {
                foreach (DesignOption Step in LastOptimalOutPtOpt.Option.GetCorrespondingDesignOptionsInCategory(Design))
                {

                    //For retrofits, we must account for the case where option is replaced by another option of the same type
                    if (Step.Option != LastOptimalOutPtOpt.Option ||
                        aCase.ApplicationType == BEoptCase.ApplicationTypeEnum.retrofit && Step.Option == LastOptimalOutPtOpt.Option && Step.RetrofitEvalType != LastOptimalOutPtOpt.RetrofitEvalType)
                    {
                        //Clone the best design options
                        IList<DesignOption> BestDesignOptsToBeModified = new List<DesignOption>();
                        foreach (OutputPointOption LastOptimalOutPtOpt2 in LastOptimalOutPt.OutputPointOptions)
                        {
                            //We don't want to make a list of references to the best design options; otherwise we would end up
                            //editing the same option in the next foreach loop
                            //so we will make separate deep copies of the best options
                            DesignOption bestOptionCopy = LastOptimalOutPtOpt2.Option.GetCorrespondingDesignOption(Design);
                            BestDesignOptsToBeModified.Add(bestOptionCopy);
                        }

                        //Remove the previous best item in the same category as the current stepped option
                        foreach (DesignOption bestOptionCopy in BestDesignOptsToBeModified)
                        {
                            if (bestOptionCopy.Option == LastOptimalOutPtOpt.Option)
                            {
                                BestDesignOptsToBeModified.Remove(bestOptionCopy);
                                break;
                            }
                        }

                        //Make a copy of the design options and add it to the step list.
                        //The step design options will also be modified to satisfy any step contstraints
                        IList<IList<DesignOption>> checkedDesignOptionLists = new List<IList<DesignOption>>();
                        if (aCase.ApplicationType == BEoptCase.ApplicationTypeEnum.retrofit && Step.RetrofitEvalType == RetrofitEvalType.EvalEither)
                        {
                            if (Step.Option != LastOptimalOutPtOpt.Option || LastOptimalOutPtOpt.RetrofitEvalType != RetrofitEvalType.EvalToday)
                            {
                                IList<DesignOption> clonedOptions = new List<DesignOption>();
                                clonedOptions = BestDesignOptsToBeModified.ToList();
                                DesignOption AddOptionToitLst = Step.DeepCopy(Step.Design);
                                AddOptionToitLst.RetrofitEvalType = RetrofitEvalType.EvalToday;
                                clonedOptions.Add(AddOptionToitLst);
                                checkedDesignOptionLists.Add(clonedOptions);
                            }
                            if (Step.Option != LastOptimalOutPtOpt.Option||
                                LastOptimalOutPtOpt.RetrofitEvalType != RetrofitEvalType.EvalWearOut)
                            {
                                IList<DesignOption> clonedOptions = new List<DesignOption>();
                                clonedOptions = BestDesignOptsToBeModified.ToList();
                                DesignOption AddOptionToitLst = Step.DeepCopy(Step.Design);
                                AddOptionToitLst.RetrofitEvalType = RetrofitEvalType.EvalWearOut;
                                clonedOptions.Add(AddOptionToitLst);
                                checkedDesignOptionLists.Add(clonedOptions);
                            }
                        }
                        else
                        {
                            BestDesignOptsToBeModified.Add(Step);
                            checkedDesignOptionLists.Add(BestDesignOptsToBeModified);
                        }

                        //Add option point to output point lists for each permutation of design options

                        foreach (IList<DesignOption> BestDesignOptsToBeModifieds in checkedDesignOptionLists)
                        {
                            //Deal with pre-optimize dependencies
                            foreach (Category CategoryProvider in PreOptimizeOptions.Keys)
                            {
                                if (PreOptimizeOptions[CategoryProvider].Count > 0)
                                {
                                    bool found = false;
                                    foreach (OutputPointOption BestOutPtOpt in LastOptimalOutPt.OutputPointOptions)
                                    {
                                        if (BestOutPtOpt.Option.CategoryId == CategoryProvider.ID)
                                        {
                                            //The provider category has the same ID as the best option category.
                                            //If the best option is NOT none, break
                                            if (!BestOutPtOpt.Option.IsNone) break;
                                            //Otherwise the best option IS none, so the category dependency will have to change
                                            found = true;
                                            break;
                                        }
                                    }

                                    if (found)
                                    {
                                        //Remove the dependency from the step BestDesignOptions
                                        foreach (Category DependentCategory in CategoryProvider.PreOptimizeDependents)
                                        {
                                            foreach (DesignOption dopt in BestDesignOptsToBeModifieds)
                                            {
                                                if (dopt.Option.CategoryId == DependentCategory.ID)
                                                {
                                                    BestDesignOptsToBeModifieds.Remove((dopt));
                                                    break;
                                                }
                                            }
                                        }

                                        //Update the BestDesignOptions for each dependency and corresponding option
                                        foreach (Option ProviderOption in PreOptimizeOptions[CategoryProvider])
                                        {
                                            foreach (DesignOption DepOption in Design.SelectedDesignOptionsInCategory(ProviderOption.Category))
                                            {
                                                if (DepOption.Option == ProviderOption)
                                                {
                                                    BestDesignOptsToBeModifieds.Add(DepOption);
                                                    break;
                                                }
                                            }
                                        }

                                    } //END if (found)

                                }
                            } //END iteration through possible category dependencies

                            int ptNum = AdditionalOutputPtList.Count + 1;
                            if (IterationNum == 1)
                                ptNum -= 1;
                            OutputPoint OutdoorTemperatureOutputPoint = new OutputPoint(aCase, BestDesignOptsToBeModifieds, aCase.ApplicationType, (int)aCase.Economics.AnalysisPd, AllOutputPtsCopy, "Iter " + IterationNum + ", Pt " + ptNum, false, Design, SkipSizingRuns, SizingCapacitiesFan, ExistingDesign,
                            IterationNum: IterationNum, PointNum: ptNum);
                            if (OutdoorTemperatureOutputPoint.GetEquivalentOutputPointInList(AllOutputPtsCopy) == null)
                            {
                                AdditionalOutputPtList.Add(OutdoorTemperatureOutputPoint);
                                AllOutputPtsCopy.Add(OutdoorTemperatureOutputPoint);
                            }

                        }

                    }//END if current step option != previous best options

                }
            }//END iteration through the last optimal output point options

            if (IterationNum == 1)
            {
                AnalysisMode.AddRefOutputPoint(aCase, AllOutputPtsCopy, AdditionalOutputPtList, SkipSizingRuns, SizingCapacitiesFan);
            }

            _iterNumSims = RunMgr.GetSimulationsFromOutputPoints(aCase, AdditionalOutputPtList).Count;
            _totalNumSims += _iterNumSims;
            return AdditionalOutputPtList;
        }


        public override IList<OutputPoint> DetermineIterOptimalPoints(BEoptCase aCase, int IterationNum, IList<OutputPoint> outputPts, CommonEnums.EnumCostEnergyMetric Ymetric, CommonEnums.EnumCostEnergyMetric Xmetric)
        {
            //Get sorted list of optimal points
            IList<OutputPoint> OptimalList = GetOptimalPointList(outputPts);

            //Safeguard
            if (OptimalList.Count == 0) return null;

            //Clear optimal status of all output points
            foreach (OutputPoint outPt in outputPts)
            {
                outPt.IsOptimal = false;
                outPt.OptimalDisplayOrder = default(int?);
            }

            //Update optimal points
            OptimalList[0].IsOptimal = true;
            OptimalList[0].OptimalDisplayOrder = 0;

            //Determine metrics & directions
            bool IsRefBldgSelected = aCase.IsRefBldgSelectedOnOptimizationTab();
            bool IsXMin = OutputCostEnergyMetric.GetMetricFromEnum(Xmetric).WantToMinimize;
            bool IsYMin = OutputCostEnergyMetric.GetMetricFromEnum(Ymetric).WantToMinimize;
            bool IsMinMax;
            if (IsXMin == IsYMin)
                IsMinMax = false;
            else
                IsMinMax = true;

            //Get valid PV Sizes (to sort by progressive increases in PV)
            IList<float> ValidPVSizes = new List<float>();
            foreach (OutputPoint o in outputPts)
            {
                if (!ValidPVSizes.Contains(o.PVsizeInKW))
                {
                    if (!o.IsRefBldg || outputPts.Count == 1)
                        ValidPVSizes.Add(o.PVsizeInKW);
                }
            }
            ValidPVSizes = ValidPVSizes.OrderBy(p => p).ToList(); //Sort ascending
            ValidPVSizes.Add(ValidPVSizes[ValidPVSizes.Count - 1]); //Add a termination point


            //Determine next optimal points
            int iO;
            for (iO = 0; iO < OptimalList.Count; iO++)
            {

                //Determine next PV size
                float PVMaxAllowed = ValidPVSizes[ValidPVSizes.IndexOf(OptimalList[iO].PVsizeInKW) + 1];

                //Local variables
                double OptX = OptimalList[iO].X(Xmetric);
                double OptY = OptimalList[iO].Y(Ymetric);
                double CurrOptSlope; if (!IsMinMax) CurrOptSlope = -9.999999999999e+12; else CurrOptSlope = 9.999999999999e+12;
                OutputPoint CurrOptPoint = null;

                //Search for best point
                foreach (OutputPoint outPt in outputPts)
                {
                    if (!IsRefBldgSelected && outPt.IsRefBldg) continue;  //ignore ref bldg
                    if (outPt.PVsizeInKW > PVMaxAllowed) continue; //ignore non-progressive points

                    double CurrX = outPt.X(Xmetric);
                    double CurrY = outPt.Y(Ymetric);

                    if (((CurrX > OptX) && !IsXMin) || ((CurrX < OptX) && IsXMin))
                    {
                        double CurrSlope = (CurrY - OptY) / (CurrX - OptX);

                        if (((CurrSlope < CurrOptSlope) && IsMinMax) || ((CurrSlope > CurrOptSlope) && !IsMinMax))
                        {
                            CurrOptSlope = CurrSlope;
                            CurrOptPoint = outPt;
                        }
                    }
                }

                //No point determined
                if (CurrOptPoint == null) return OptimalList;

                //Add to optimal list
                CurrOptPoint.IsOptimal = true;
                CurrOptPoint.OptimalDisplayOrder = iO + 1;

                //Reached end?
                if (iO + 1 > OptimalList.Count - 1 || CurrOptPoint != OptimalList[iO + 1])
                    break;
            }//End of add points to best list loop

            return OptimalList;
        }

        public override bool CheckIfFinishedIterating(IList<OutputPoint> prevOptimalList, BEoptCase aCase)
        {
            if (prevOptimalList == null)
                return true;

            IList<OutputPoint> OptimalList = GetOptimalPointList(aCase.OutputPoints);
            OutputCostEnergyMetric OptXMetric = OutputCostEnergyMetric.GetMetricFromEnum(aCase.OptimizationXmetric);

            //Check stop conditions

            //Min Cost
            if (aCase.OptimizationStopContraint == BEoptCommon.Properties.Resources.OptimizationStopMinCost)
            {
                //If cost is increasing, Not optimal
                if (OptimalList.Count >= 2 && OptimalList[OptimalList.Count - 1].Y(aCase.OptimizationYmetric) > OptimalList[OptimalList.Count - 2].Y(aCase.OptimizationYmetric)) 
                {
                    OptimalList[OptimalList.Count - 1].IsOptimal = false;
                    return true;
                }
            }
            //Neutral cost
            else if (aCase.OptimizationStopContraint == BEoptCommon.Properties.Resources.OptimizationStopNeutralCost)
            {
                //if cost is > ref cost, Not optimal
                if (aCase.RefOutputPoint != null && OptimalList[OptimalList.Count - 1].Y(aCase.OptimizationYmetric) > aCase.RefOutputPoint.Y(aCase.OptimizationYmetric))
                {
                    OptimalList[OptimalList.Count - 1].IsOptimal = false;
                    return true;
                }
            }
            //PV Start
            else if (aCase.OptimizationStopContraint == BEoptCommon.Properties.Resources.OptimizationStopPVStart)
            {
                //If PV same as start, Not optimal
                if (OptimalList.Count >= 2 && OptimalList[OptimalList.Count - 2] == aCase.PVStartOutputPoint(OptimalList))
                {
                    OptimalList[OptimalList.Count - 1].IsOptimal = false;
                    return true;
                }
            }
            //PV End
            else if (aCase.OptimizationStopContraint == BEoptCommon.Properties.Resources.OptimizationStopPVEnd)
            {
                //If PV size reached PVEnd return true
                if (OptimalList[OptimalList.Count - 1] == aCase.PVEndOutputPoint(OptimalList))
                {
                    return true;
                }
            }
            //User-specified target
            else if (aCase.OptimizationStopContraint != OptimizationStopAtString(BEoptCase.CostEnergyMetricOptimizationName(OutputCostEnergyMetric.GetMetricFromEnum(aCase.OptimizationXmetric))))
            {
                //Target for x-metric (user-specified value)
                float xOptTarget;
                bool rslt;
                if (aCase.OptimizationStopContraint.Contains(' '))
                    rslt = float.TryParse(aCase.OptimizationStopContraint.Substring(0, aCase.OptimizationStopContraint.IndexOf(' ')), out xOptTarget);
                else
                    rslt = float.TryParse(aCase.OptimizationStopContraint.Replace("%", ""), out xOptTarget);

                if (rslt && ((!OptXMetric.WantToMinimize && OptimalList[OptimalList.Count - 1].X(aCase.OptimizationXmetric) >= xOptTarget) || (OptXMetric.WantToMinimize && OptimalList[OptimalList.Count - 1].X(aCase.OptimizationXmetric) <= xOptTarget)))
                {
                    return true;
                }
            }
            //Zero Net Energy
            else if (aCase.OptimizationStopContraint == OptimizationStopAtString(BEoptCase.CostEnergyMetricOptimizationName(OutputCostEnergyMetric.GetMetricFromEnum(aCase.OptimizationXmetric))))
            {
                if (OptXMetric.Units == "%/yr")
                {
                    if (OptimalList[OptimalList.Count - 1].X(aCase.OptimizationXmetric) >= 100)
                        return true;
                }
                else if (OptXMetric.WantToMinimize)
                {
                    if (OptimalList[OptimalList.Count - 1].X(aCase.OptimizationXmetric) <= 0)
                        return true;
                }
                else if (OptimalList[OptimalList.Count - 1].X(aCase.OptimizationXmetric) >= OptXMetric.GetXaxisValue(aCase.RefOutputPoint))
                    return true;
            }

            //Check for same list
            if (prevOptimalList.Count != OptimalList.Count) return false;
            for (int i = 0; i < prevOptimalList.Count; i++)
            {
                if (!prevOptimalList[i].Equals(OptimalList[i]))
                    return false;
            }

            //Lists are the same
            return true;
        }

        public override IList<Option> DetermineBestOptionCombinationForPreOptimization(BEoptCase aCase, Category CategoryProvider, string inputDirName)
        {
            IList<Option> newOptions = new List<Option>();

            BEoptDesign Design = aCase.GetDesign(BEoptDesign.DesignTypeEnum.Optimization);
            IList<DesignOption> BestOptionsInCategory = Design.SelectedDesignOptionsInCategory(CategoryProvider);

            int nNone = 0;
            foreach (DesignOption dopt in BestOptionsInCategory)
            {
                if (!dopt.Option.IsNone)
                    nNone++;
            }

        //If nNone == 0, we don't need to change options for the pre-optimize dependents
        if (nNone == 0) { return newOptions; }

        //Clone DesignOptions for each pre-optimize category
        int numCategories = CategoryProvider.PreOptimizeDependents.Count;
        int currentCategory = -1;
        int[] numValues = new int[numCategories];
        IList<DesignOption>[] availableDesignOptions = new IList<DesignOption>[numCategories];
        foreach (Category DependentCategory in CategoryProvider.PreOptimizeDependents)
        {
            //In preparation for find all combinations, initialize the integer arrays as well
            currentCategory++;
            availableDesignOptions[currentCategory] = Design.SelectedDesignOptionsInCategory(DependentCategory);
            numValues[currentCategory] = availableDesignOptions[currentCategory].Count;
        }

        //Use all combination code (similar to parametric)
        short[,] allDesignPermutationNos = AnalysisModeParametric.CalculateAllCombinations(numValues, false);

        //Get simulations and output points for all permutations
        //Get total number of permutations
        int totalNPerms = allDesignPermutationNos.GetLength(0);
        if (totalNPerms <= 1)
        {
            return newOptions;
        }

        //Construct OutputPoints and Simulations
        IList<Simulation> Sims = new List<Simulation>();
        IList<IList<DesignOption>> FilenameLists = new List<IList<DesignOption>>();
        for (int i = 0; i < totalNPerms; i++)
        {
            IList<DesignOption> CurrentOutputPointOptions = new List<DesignOption>();
            for (int j = 0; j < numCategories; j++)
            {
                int designNo = allDesignPermutationNos[i, j];
                DesignOption ParametricOption = availableDesignOptions[j][designNo];
                ParametricOption.Selected = true;

                CurrentOutputPointOptions.Add(ParametricOption);
            }

            Sims.Add(new Simulation(CurrentOutputPointOptions, HVACsizeType.autosize, HVACsizeType.autosize, HVACsizeType.autosize, null, null, null, aCase));
            FilenameLists.Add(CurrentOutputPointOptions);
        }

        //Write simulation XML files
        IDictionary<string, MELTEBEX.BEopt.ObjLibVB.bldgdesc> updatedBldgdescs = new Dictionary<string, MELTEBEX.BEopt.ObjLibVB.bldgdesc>();
        int preOptimizationGridCellId = 1;
        BEoptXML.ConstructXmlFilesForSimulations(Sims, aCase, inputDirName, false, updatedBldgdescs, preOptimizationGridCellId);

        //Get all files in directory and run the pre-optimize script once
        string concatFilenames = "";
        IList<string> allFilesInDirectory = Directory.GetFiles(inputDirName).Where(name => name.EndsWith(".xml")).ToList<string>();
        foreach (string x in allFilesInDirectory)
        {
            concatFilenames += "\"" + Path.GetFileName(x) + "\" ";
        }

        //Run pre-optimization script
        string StdOut = aCase.RunPreOptimizeScript(inputDirName, concatFilenames, CategoryProvider.XmlName);
        foreach (string line in StdOut.Split(new[] { System.Environment.NewLine }, StringSplitOptions.None))
        {
            int Counter = 0;
                foreach (string name in allFilesInDirectory.ToList())
                {
                    string compName = Path.GetFileName(name);
                    if (compName != null && line.ToUpper() == compName.ToUpper())
                    {
                        //Need to clear prior newOptions; otherwise if the line order is ruinned, then we will end up
                        //parsing an older version.
                        newOptions.Clear();

                        foreach (DesignOption designOption in FilenameLists[Counter])
                            newOptions.Add(designOption.Option);

                        break;
                    }
                    Counter++;
                }
            }

        //Clean up directory
        CommonMethods.DirDeleteIfExists(inputDirName, true, 5, 1000);
        CommonMethods.MkDirIfNotExists(inputDirName, 5, 1000);

        if (RunMgr.aborting)
        {
            return(new List<Option>());
        }

        return newOptions;
        }

        public override int GetProgressBarTotal()
        {
            return _iterNumSims;
        }

        public override int GetProgressBarCurrent(IList<Simulation> IterSims, IList<OutputPoint> outputPts)
        {
            int numComplete = 0;
            foreach (Simulation sim in IterSims)
            {
                if (sim.Status == CommonEnums.SimulationStatus.Complete)
                    numComplete += 1;
            }
            return numComplete;
        }


            //Clear all previously selected points
            //Select the last optimal point (from the current optimal list)            
            //and the RefBldg
        public override void SelectDefaultIterPoints(IList<OutputPoint> outputPts)
        {
            //Clear all previously selected points
            OutputPoint.ClearActiveOutputPoint(outputPts);
            OutputPoint.ClearFirstAndSecondOutputPoints(outputPts);
            OutputPoint.ClearSelectedOutputPoints(outputPts);

            //Select the last optimal point
            OutputPoint LastOptimalOutPt = GetLastOptimalPoint(outputPts);

            if (LastOptimalOutPt != null)
            {
                LastOptimalOutPt.IsSelected = true;
                if (!LastOptimalOutPt.IsRefBldg)
                {
                    //If the last optimal point is not the reference building, then select the ref bldg as well
                    foreach ( OutputPoint outPt in outputPts)
                    {
                        if (outPt.IsRefBldg)outPt.IsAutoSelected = true;
                    }
                }
            }
            else
            {
                //There are no optimal points, so just default to selecting the reference building
                foreach (OutputPoint outPt in outputPts)
                {
                    if (outPt.IsRefBldg) outPt.IsSelected = true;
                }
            }
        }

            private IList<OutputPoint>GetOptimalPointList(IList<OutputPoint> outputPts)
            {
                return outputPts.Where(op => op.IsOptimal).OrderBy(op => op.OptimalDisplayOrder).ToList();
            }
            private OutputPoint GetLastOptimalPoint(IList<OutputPoint> outputPts)
            {
                //Get sorted list of optimal points
                IList<OutputPoint> OptimalList = GetOptimalPointList(outputPts);
                if (OptimalList.Count > 0)
                    return OptimalList[OptimalList.Count - 1];
                else
                    return null;
            }

        public override int GetCurrFileNum(int CurrIterNum, BEoptCase aCase)
        {
            return _totalNumSims - _iterNumSims + 1;
        }


        public static string OptimizationStopAtString(string Xmetric)
        {
            if (Xmetric.ToUpper().Contains("ENERGY"))
                return BEoptCommon.Properties.Resources.OptimizationStopZNE + " Energy";
            else if (Xmetric.ToUpper().Contains("CO2"))
                return BEoptCommon.Properties.Resources.OptimizationStopZNE + " CO2";
            else
                return BEoptCommon.Properties.Resources.OptimizationStopZNE + " Energy";
        }
    }
}
