// The economic inputs of a case (rates, periods, payment, cost multipliers, incentives) and the cash flows they give an output point.
using System;
using System.Collections.Generic;
using System.Linq;
using MELTEBEX.BEopt.BEoptCommon;
using static MELTEBEX.BEopt.BEoptCommon.CommonEnums;

namespace MELTEBEX.BEopt.ObjLibCS
{
    /// <summary>
    /// Holds a case's economic inputs and turns an output point into nominal cash flows: CashFlows
    /// takes year-by-year capital from CategoryCosts and incentives from AddIncentives, and callers
    /// reduce each year with NetCost and discount the series with PresentValue.
    /// </summary>
    public class Economics
    {
        public const short NewConstructionLoanPd = 30;
        public const short RetrofitLoanPd = 10;

        private readonly int _caseId;
        private BEoptCase _case;

        public float RealDiscountRate { get; set; }
        public float NomLoanInterestRate { get; set; }
        public float FederalIncomeTaxRate { get; set; }
        public float StateIncomeTaxRate { get; set; }
        /// <summary>
        /// Years analysed; CashFlows yields AnalysisPd + 1 flows (years 0 to AnalysisPd) and
        /// CategoryCosts one more slot for residual value.
        /// </summary>
        public short AnalysisPd { get; set; }
        /// <summary>
        /// Years the loan is amortized over; zero or less puts the whole balance in year 1, and a
        /// loan longer than AnalysisPd is cleared in year AnalysisPd.
        /// </summary>
        public short LoanPd { get; set; }
        public float InflationRate { get; set; }
        /// <summary>
        /// Read only for retrofit cases: Cash pays all capital up front, TaxDeductibleLoan makes
        /// loan interest deductible.
        /// </summary>
        public EnumRetrofitPaymentType RetrofitPaymentType { get; set; }
        /// <summary>
        /// Fraction of year-0 capital paid in cash whenever the capital is not paid fully in cash;
        /// the rest is borrowed.
        /// </summary>
        public float DownPayment { get; set; }
        public float EfficiencyMaterialCostMultiplier { get; set; }
        public float EfficiencyLaborCostMultiplier { get; set; }
        public float PVMaterialCostMultiplier { get; set; }
        public float PVLaborCostMultiplier { get; set; }
        public IList<Incentive> Incentives { get; private set; }
        public IList<IncentiveLimit> IncentiveLimits { get; private set; }

        /// <summary>
        /// A new case's economics: default rates, and every incentive the incentive screens offer, disabled.
        /// </summary>
        public Economics(BEoptCase aCase)
            : this(aCase.ID, 0.03f, 0.07f, 0.22f, 30, NewConstructionLoanPd, 0.024f, EnumRetrofitPaymentType.Loan, 1f, 1f, 0.05f, 0.1f, 1f, 1f)
        {
            // The chained constructor has already set the rates and created empty lists, so the
            // groups below can be added.
            _case = aCase;
            // Each side (efficiency, then PV) has federal and state tax credits and state, utility
            // and local rebates: 10 limits, with 3 incentives per efficiency group and 4 per PV
            // group, 35 in all.
            foreach (bool isPV in new[] { false, true })
                foreach (bool isTaxCredit in new[] { true, false })
                    foreach (EnumIncentiveEntity entity in isTaxCredit ? new[] { EnumIncentiveEntity.Federal, EnumIncentiveEntity.State } : new[] { EnumIncentiveEntity.State, EnumIncentiveEntity.Utility, EnumIncentiveEntity.Local })
                    {
                        IncentiveLimits.Add(new IncentiveLimit(aCase, entity, isTaxCredit, isPV, false));
                        var types = isPV ? new[] { EnumIncentiveType.Fixed, EnumIncentiveType.Percent, EnumIncentiveType.Capacity, EnumIncentiveType.Performance } : new[] { EnumIncentiveType.Fixed, EnumIncentiveType.Percent, EnumIncentiveType.Performance };
                        foreach (EnumIncentiveType type in types)
                            Incentives.Add(new Incentive(aCase, entity, type, isTaxCredit, isPV, false, 0f, isPV ? EnumIncentiveTierMinType.kW : EnumIncentiveTierMinType.MinPVEfficiency));
                    }
        }

        /// <summary>
        /// A stored case's economics (the columns of BEoptCase); its incentives are added as they load.
        /// </summary>
        public Economics(int caseId, float realDiscountRate, float nomLoanInterestRate, float federalIncomeTaxRate, short analysisPd, short loanPd, float inflationRate,
            EnumRetrofitPaymentType retrofitPaymentType, float efficiencyMaterialCostMultiplier, float efficiencyLaborCostMultiplier, float stateIncomeTaxRate, float downPayment,
            float pvMaterialCostMultiplier, float pvLaborCostMultiplier)
        {
            // Argument order differs from property order: the new-case values give real discount
            // 0.03, loan interest 0.07, federal tax 0.22, 30-year analysis and loan, inflation
            // 0.024, state tax 0.05 and down payment 0.1.
            _caseId = caseId;
            RealDiscountRate = realDiscountRate;
            NomLoanInterestRate = nomLoanInterestRate;
            FederalIncomeTaxRate = federalIncomeTaxRate;
            AnalysisPd = analysisPd;
            LoanPd = loanPd;
            InflationRate = inflationRate;
            RetrofitPaymentType = retrofitPaymentType;
            EfficiencyMaterialCostMultiplier = efficiencyMaterialCostMultiplier;
            EfficiencyLaborCostMultiplier = efficiencyLaborCostMultiplier;
            StateIncomeTaxRate = stateIncomeTaxRate;
            DownPayment = downPayment;
            PVMaterialCostMultiplier = pvMaterialCostMultiplier;
            PVLaborCostMultiplier = pvLaborCostMultiplier;
            Incentives = new List<Incentive>();
            IncentiveLimits = new List<IncentiveLimit>();
        }

        /// <summary>
        /// Looks the case up by ID among the project's cases and caches it; if none matches it
        /// stays null and is searched again next time.
        /// </summary>
        private BEoptCase Case { get { return _case ?? (_case = BEoptProject.Cases.FirstOrDefault(c => c.ID == _caseId)); } }

        /// <summary>
        /// Each of these four properties builds a new filtered list on every access, so adding to
        /// the result leaves Incentives unchanged.
        /// </summary>
        public IList<Incentive> PvTaxCredits { get { return Incentives.Where(i => i.IsPV && i.IsTaxCredit).ToList(); } }
        public IList<Incentive> PvRebates { get { return Incentives.Where(i => i.IsPV && !i.IsTaxCredit).ToList(); } }
        public IList<Incentive> EfficiencyTaxCredits { get { return Incentives.Where(i => !i.IsPV && i.IsTaxCredit).ToList(); } }
        public IList<Incentive> EfficiencyRebates { get { return Incentives.Where(i => !i.IsPV && !i.IsTaxCredit).ToList(); } }

        /// <summary>
        /// The limit of one group of incentives; a group that has none yet gets one with no caps.
        /// </summary>
        public IncentiveLimit GetIncentiveLimit(EnumIncentiveEntity entity, bool isTaxCredit, bool isPV, FuelType fuelType)
        {
            IncentiveLimit limit = IncentiveLimits.FirstOrDefault(l => l.Entity == entity && l.IsTaxCredit == isTaxCredit && l.IsPV == isPV && l.FuelTypeID == (fuelType == null ? 0 : fuelType.ID));
            if (limit == null)
            {
                limit = new IncentiveLimit(Case, entity, isTaxCredit, isPV, false, fuelType);
                // Stored so later calls for the group return this limit; AddIncentives calls this
                // method, so processing a point can grow IncentiveLimits.
                IncentiveLimits.Add(limit);
            }
            return limit;
        }

        public Economics DeepCopy(BEoptCase aCase)
        {
            // The memberwise copy would share the incentive lists, so both are replaced with deep
            // copies tied to the new case.
            Economics e = (Economics)MemberwiseClone();
            e._case = aCase;
            e.Incentives = Incentives.Select(i => i.DeepCopy(aCase)).ToList();
            e.IncentiveLimits = IncentiveLimits.Select(l => l.DeepCopy(aCase)).ToList();
            return e;
        }

        /// <summary>
        /// A value in today's dollars as nominal dollars of the given year.
        /// </summary>
        public float AddInflation(float value, int year)
        {
            // Compounds yearly: 100 in year 2 at 0.024 inflation is 100 * 1.024^2 = 104.86.
            return (float)(value * Math.Pow(1 + InflationRate, year));
        }

        /// <summary>
        /// With 0.03 real discount and 0.024 inflation this is 1.03 * 1.024 - 1 = 0.05472.
        /// </summary>
        public double NominalDiscountRate { get { return (1 + RealDiscountRate) * (1 + InflationRate) - 1; } }

        public double DiscountFactor(int year) { return Math.Pow(1 + NominalDiscountRate, -year); }

        /// <summary>
        /// Spreads a present value evenly over the analysis period in today's dollars.
        /// </summary>
        public double Annualize(double presentValue)
        {
            if (AnalysisPd <= 0) return 0;
            // Capital recovery factor: 1000 over 30 years at 0.03 gives 1000 * 0.03 / (1 -
            // 1.03^-30) = 51.02 a year; at a zero rate, 1000 / 30 = 33.33.
            return RealDiscountRate == 0 ? presentValue / AnalysisPd : presentValue * RealDiscountRate / (1 - Math.Pow(1 + RealDiscountRate, -AnalysisPd));
        }

        /// <summary>
        /// Years until the existing equipment of the linking group is replaced by the option: none for new
        /// construction or an option installed today; the existing equipment's remaining life for an option
        /// installed at wear-out or one equal to the existing option.
        /// </summary>
        public float YearsUntilFirstReplacement(BEoptDesign existingDesign, PropertyLinkingGroup linkingGroup, BEoptCase aCase, Option option, IDictionary<Option, RetrofitEvalType> optionEvalTypes)
        {
            if (existingDesign == null || option == null) return 0;
            DesignOption existing = existingDesign.SelectedDesignOptionsInCategory(option.Category).FirstOrDefault();
            if (existing == null) return 0;
            RetrofitEvalType evalType;
            optionEvalTypes.TryGetValue(option, out evalType);
            // A different option not evaluated at wear-out replaces the existing one now.
            if (existing.Option != option && evalType != RetrofitEvalType.EvalWearOut) return 0;
            // The first recorded age for the group (any group when it is null); with none the age
            // is 0 and the full lifetime remains.
            float age = existing.RetrofitExistingAges.Where(a => linkingGroup == null || a.LinkingGroupID == linkingGroup.ID).Select(a => a.Value).FirstOrDefault();
            // Clamped at zero: lifetime 15 and age 6 give 9 years; age 20 gives 0.
            return Math.Max(Lifetime(existing.Option, linkingGroup) - age, 0);
        }

        private static float Lifetime(Option option, PropertyLinkingGroup linkingGroup)
        {
            // The first life property of the group, or of any group when none is given; with none
            // the option gets InfiniteLifetimeValue.
            EconomicProperty life = option.LifeEconProperties.FirstOrDefault(p => linkingGroup == null || p.Type.LinkingGroup == linkingGroup);
            return life == null ? EconomicProperty.InfiniteLifetimeValue : life.Value;
        }

        /// <summary>
        /// Nominal capital costs of each category of the point by year (0 to the analysis period), with the
        /// residual value of the equipment still in service at the end in the last slot.
        /// </summary>
        public IDictionary<Category, float[]> CategoryCosts(OutputPoint outputPt, BEoptDesign existingDesign)
        {
            int n = AnalysisPd;
            var costs = new Dictionary<Category, float[]>();
            var evalTypes = new Dictionary<Option, RetrofitEvalType>();
            foreach (OutputPointOption opo in outputPt.OutputPointOptions) evalTypes[opo.Option] = opo.RetrofitEvalType;
            foreach (OutputPointOption opo in outputPt.OutputPointOptions)
            {
                Category cat = opo.Option.Category;
                // Slots 0 to n-1 take purchases (the loop stops below n, so slot n stays zero) and
                // slot n+1 takes the residual value.
                if (!costs.ContainsKey(cat)) costs[cat] = new float[n + 2];
                DesignOption existing = existingDesign == null ? null : existingDesign.SelectedDesignOptionsInCategory(cat).FirstOrDefault();
                // A purchase at year 0 is priced as a change from the existing option; later
                // purchases use a measure from no option, or the year-0 measure when there is
                // none.
                Measure first = Category.FindMeasureByOptions(existing, opo.Option);
                Measure later = Category.FindMeasureByOptions((Option)null, opo.Option) ?? first;
                bool isPV = BEoptProject.PVCategory != null && cat.ID == BEoptProject.PVCategory.ID;
                float matMult = isPV ? PVMaterialCostMultiplier : EfficiencyMaterialCostMultiplier, labMult = isPV ? PVLaborCostMultiplier : EfficiencyLaborCostMultiplier;
                // A category without linking groups is costed once with a null group, which
                // Lifetime and YearsUntilFirstReplacement treat as matching any group.
                IList<PropertyLinkingGroup> groups = cat.LinkingGroups.Count > 0 ? cat.LinkingGroups : new List<PropertyLinkingGroup> { null };
                foreach (PropertyLinkingGroup lg in groups)
                {
                    float life = Lifetime(opo.Option, lg), cost = 0;
                    // Purchases start at the rounded-up years until first replacement and repeat
                    // every rounded-up lifetime, at least one year apart.
                    int year = (int)Math.Ceiling(YearsUntilFirstReplacement(existingDesign, lg, Case, opo.Option, evalTypes)), last = -1;
                    for (; year < n; year += (int)Math.Max(Math.Ceiling(life), 1))
                    {
                        Measure m = year == 0 ? first : later;
                        cost = m == null ? 0 : m.CalculateLinkingGroupTotalCost(lg, outputPt.GetSimulationOfYear(Math.Max(year, 1)), matMult, labMult, matMult, labMult);
                        costs[cat][year] += AddInflation(cost, year);
                        last = year;
                        if (life >= EconomicProperty.InfiniteLifetimeValue) break;
                    }
                    // Residual value is the unused share of the last purchase's life, capped at 1:
                    // life 12 in 30 years buys at 0, 12 and 24, and 24 + 12 - 30 = 6 of 12 years
                    // leave half the cost, inflated to year n.
                    if (last >= 0 && last + life > n && life > 0)
                        costs[cat][n + 1] += AddInflation(cost * Math.Min((last + life - n) / life, 1), n);
                }
            }
            return costs;
        }

        /// <summary>
        /// The point's nominal cash flows for years 0 to the analysis period: the capital paid in cash or by
        /// loan (with its interest and tax deduction), replacements, utility bills, incentives and residual value.
        /// </summary>
        public IList<NominalCashFlowValue> CashFlows(OutputPoint outputPt, BEoptCase aCase, BEoptDesign existingDesign)
        {
            int n = AnalysisPd;
            IDictionary<Category, float[]> costs = CategoryCosts(outputPt, existingDesign);
            float capital = costs.Values.Sum(c => c[0]);
            float pvCapital = costs.Where(c => BEoptProject.PVCategory != null && c.Key.ID == BEoptProject.PVCategory.ID).Sum(c => c.Value[0]);
            bool retrofit = aCase.ApplicationType == BEoptCase.ApplicationTypeEnum.retrofit;
            // Retrofit paid in cash pays everything up front; any other payment, new construction
            // included, pays DownPayment in cash and borrows the rest.
            float cashShare = retrofit && RetrofitPaymentType == EnumRetrofitPaymentType.Cash ? 1 : DownPayment;
            // Interest is deductible for new construction, and for retrofit only under
            // TaxDeductibleLoan.
            bool deductible = !retrofit || RetrofitPaymentType == EnumRetrofitPaymentType.TaxDeductibleLoan;
            double balance = capital * (1 - cashShare), rate = NomLoanInterestRate;
            // Level payment: capital 10000 with 0.1 down borrows 9000, and at 0.07 over 30 years
            // pays 9000 * 0.07 / (1 - 1.07^-30) = 725.27 a year, 630 of it interest in year 1.
            double payment = LoanPd <= 0 ? balance : rate == 0 ? balance / LoanPd : balance * rate / (1 - Math.Pow(1 + rate, -LoanPd));
            float[] rebates = new float[n + 1], federal = new float[n + 1], nonFederal = new float[n + 1];
            // Capital less PV capital is the base for efficiency percent incentives.
            AddIncentives(outputPt, aCase, capital - pvCapital, pvCapital, rebates, federal, nonFederal);

            var flows = new List<NominalCashFlowValue>();
            for (int y = 0; y <= n; y++)
            {
                double interest = 0, principal = 0;
                // A balance under half a cent counts as paid, so rounding leftovers make no more
                // payments.
                if (y > 0 && balance > 0.005)
                {
                    interest = balance * rate;
                    // The balance is cleared in the loan's last year, or in year n if the loan
                    // runs longer.
                    principal = y >= LoanPd || y == n ? balance : Math.Min(payment - interest, balance);
                    balance -= principal;
                }
                float bill = 0;
                Simulation sim = y > 0 ? outputPt.GetSimulationOfYear(y) : null;
                if (sim != null)
                    foreach (SimulationUtilityBill b in sim.UtilityBills)
                        bill += b.AnnualUtilityBillOfYear(y, aCase);
                // Year-0 capital shows as cash payment and loan repayments, so replacement costs
                // come only from years 1 to n-1, and the residual value arrives in year n.
                flows.Add(new NominalCashFlowValue(y, (float)principal, (float)interest, y > 0 && y < n ? costs.Values.Sum(c => c[y]) : 0, bill,
                    deductible ? (float)(interest * (FederalIncomeTaxRate + StateIncomeTaxRate)) : 0, y == n ? costs.Values.Sum(c => c[n + 1]) : 0,
                    rebates[y], federal[y], nonFederal[y], y == 0 ? capital * cashShare : 0));
            }
            return flows;
        }

        /// <summary>
        /// The cost of one year's cash flow: what is paid less what is received.
        /// </summary>
        public static float NetCost(NominalCashFlowValue v)
        {
            // Positive means a net outlay; principal and interest count as paid, the tax
            // deduction, residual value, rebates and credits as received.
            return v.CashPayment + v.LoanPrincipal + v.LoanInterest + v.ReplacementCost + v.UtilityBill - v.LoanTaxDeduction - v.ResidualValue - v.Incentives - v.FederalTaxCredits - v.NonFederalTaxCredits;
        }

        public double PresentValue(IEnumerable<float> nominalByYear)
        {
            // The position in the sequence is the year, so values must start at year 0 and run in
            // order.
            return nominalByYear.Select((v, y) => v * DiscountFactor(y)).Sum();
        }

        /// <summary>
        /// Enabled incentives by year: rebates when paid (year 0, or each year of a per-kWh term), tax credits in
        /// year 1, each group capped by its limit and left out of the reference point unless the limit says so.
        /// </summary>
        private void AddIncentives(OutputPoint outputPt, BEoptCase aCase, float efficiencyCapital, float pvCapital, float[] rebates, float[] federal, float[] nonFederal)
        {
            // Savings are measured against the case's reference point; with none, or for the
            // reference itself, against the point itself, which gives zero savings.
            OutputPoint refPt = outputPt.IsRefBldg ? outputPt : (aCase.RefOutputPoint ?? outputPt);
            // PV output sums this point's production electricity end-use values, so those values
            // must already be on the point.
            double pvKWh = outputPt.AllEndUseValues.Where(v => v.Metric.ID == (int)EnumEndUseMetric.SiteEnergyElectricity && v.EndUse.IsProduction).Sum(v => v.Value);
            double refSource = refPt.GetNetSourceEnergyMBtu(), savingsPct = refSource == 0 ? 0 : 100 * (refSource - outputPt.GetNetSourceEnergyMBtu()) / refSource;
            // Enabled incentives sharing entity, tax-credit flag, PV flag and fuel form one group
            // under one limit.
            foreach (var group in Incentives.Where(i => i.Enabled).GroupBy(i => Tuple.Create(i.Entity, i.IsTaxCredit, i.IsPV, i.FuelTypeID)))
            {
                Incentive first = group.First();
                IncentiveLimit limit = GetIncentiveLimit(first.Entity, first.IsTaxCredit, first.IsPV, first.FuelType);
                if (outputPt.IsRefBldg && !limit.ApplyToRef) continue;
                float capital = first.IsPV ? pvCapital : efficiencyCapital;
                var byYear = new double[AnalysisPd + 1];
                foreach (Incentive inc in group)
                {
                    float value = inc.Value;
                    if (inc.UseTiers)
                    {
                        // Tiers go by PV size in kW or by savings percent; the tier with the
                        // highest Min not above the basis wins, so tiers from 0 and 5 kW give a 6
                        // kW system the 5 kW value, and a basis below every Min gives 0.
                        double basis = inc.TiersMinType == EnumIncentiveTierMinType.kW ? outputPt.PVsizeInKW : savingsPct;
                        IncentiveTier tier = inc.Tiers.Where(t => t.Min <= basis).OrderBy(t => t.Min).LastOrDefault();
                        value = tier == null ? 0 : tier.Value;
                    }
                    // Tax credits arrive in year 1, or year 0 when the analysis period is 0;
                    // rebates arrive in year 0.
                    int paidYear = first.IsTaxCredit ? Math.Min(1, (int)AnalysisPd) : 0;
                    switch (inc.Type)
                    {
                        case EnumIncentiveType.Fixed: byYear[paidYear] += value; break;
                        case EnumIncentiveType.Percent: byYear[paidYear] += value * capital; break;
                        case EnumIncentiveType.Capacity: byYear[paidYear] += value * outputPt.PVsizeInKW * 1000; break;
                        // Performance pays per kWh of PV output for PV, otherwise per unit of fuel
                        // saved against the reference.
                        case EnumIncentiveType.Performance: byYear[paidYear] += value * (inc.IsPV ? pvKWh : SavedFuel(outputPt, refPt, inc.FuelType)); break;
                        case EnumIncentiveType.PerKWh:
                            // Paid each year up to the term or the period end, escalating: 0.1 per
                            // kWh on 5000 kWh with 0.02 escalation gives 500 in year 1 and 510 in
                            // year 2.
                            for (int y = 1; y <= Math.Min(inc.Term, AnalysisPd); y++) byYear[y] += value * pvKWh * Math.Pow(1 + inc.Escalation, y - 1);
                            break;
                    }
                }
                // The cap is the smaller of MaxAmount and MaxPercent of the capital base; a
                // missing one sets no cap.
                double total = byYear.Sum(), cap = Math.Min(limit.MaxAmount ?? double.MaxValue, limit.MaxPercent.HasValue ? limit.MaxPercent.Value * capital : double.MaxValue);
                // Over the cap, every year is scaled alike: a total of 3000 against a cap of 2000
                // keeps two thirds of each year.
                double scale = total > cap ? cap / total : 1;
                float[] target = !first.IsTaxCredit ? rebates : first.Entity == EnumIncentiveEntity.Federal ? federal : nonFederal;
                for (int y = 0; y <= AnalysisPd; y++) target[y] += (float)(byYear[y] * scale);
            }
        }

        /// <summary>
        /// First-year site use of a fuel (electricity unless given) the point saves against the reference, in the fuel's units.
        /// </summary>
        private static double SavedFuel(OutputPoint outputPt, OutputPoint refPt, FuelType fuelType)
        {
            EnumEndUseMetric metric = fuelType != null && fuelType.Name == "Natural gas" ? EnumEndUseMetric.SiteEnergyNaturalGas : EnumEndUseMetric.SiteEnergyElectricity;
            // Negative when the point uses more than the reference, which lowers the incentive.
            return refPt.GetEndUseConsumptionTotal(metric) - outputPt.GetEndUseConsumptionTotal(metric);
        }
    }
}
