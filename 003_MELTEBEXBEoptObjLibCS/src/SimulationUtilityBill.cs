/*
 * Holds one simulation's annual utility bill components for a fuel type: fixed, energy and demand
 * charges plus a production credit. Values are rounded to two decimals on load and on set, and
 * setters mark the object dirty. The OfYear methods project each component to a given year using
 * the case's inflation and the case fuel's escalation rates. Their sum, with the credit
 * subtracted, gives the yearly bill. Save skips rows that match the reference simulation.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using System.Windows.Forms;
using MELTEBEX.BEopt.BEoptCommon;
using System.Data.SQLite;

namespace MELTEBEX.BEopt.ObjLibCS
{
    public class SimulationUtilityBill : DBProjectOutputObject
    {
        private const string _tableName = "BEoptSimulationUtilityBillDiff";
        private readonly int _fuelTypeID;
        private FuelType _fuelType;
        private float fixedAnnualCharge;
        private float energyAnnualCharge;
        private float demandAnnualCharge;
        private float productionAnnualCredit;

        /// <summary>
        /// Used for stored rows; every component is rounded to two decimals as it is loaded.
        /// </summary>
        public SimulationUtilityBill(int id, int aFuelTypeID, float fixedAnnualCharge, float energyAnnualCharge, float demandAnnualCharge, float productionAnnualCredit)
            : base(id, _tableName, false)
        {
            _fuelTypeID = aFuelTypeID;
            this.fixedAnnualCharge = (float)Math.Round(fixedAnnualCharge, 2);
            this.energyAnnualCharge = (float)Math.Round(energyAnnualCharge, 2);
            this.demandAnnualCharge = (float)Math.Round(demandAnnualCharge, 2);
            this.productionAnnualCredit = (float)Math.Round(productionAnnualCredit, 2);

        }

        /// <summary>
        /// Used for new bills: ID 0 and all four components start at 0 until set.
        /// </summary>
        public SimulationUtilityBill(FuelType aFuelType)
            : base(0, _tableName, false)
        {
            _fuelTypeID = aFuelType.ID;
            _fuelType = aFuelType;
        }

        public float FixedAnnualCharge
        {
            get { return fixedAnnualCharge; }
            set
            {
                fixedAnnualCharge = (float)Math.Round(value, 2);
                IsDirty = true;
            }
        }
        public float EnergyAnnualCharge
        {
            get { return energyAnnualCharge; }
            set
            {
                energyAnnualCharge = (float)Math.Round(value, 2);
                IsDirty = true;
            }
        }
        public float DemandAnnualCharge
        {
            get { return demandAnnualCharge; }
            set
            {
                demandAnnualCharge = (float)Math.Round(value, 2);
                IsDirty = true;
            }
        }
        public float ProductionAnnualCredit
        {
            get { return productionAnnualCredit; }
            set
            {
                productionAnnualCredit = (float)Math.Round(value, 2);
                IsDirty = true;
            }
        }

        /// <summary>
        /// The fuel type is looked up by ID in BEoptProject.FuelTypes on first use. It is null if
        /// none matches.
        /// </summary>
        public FuelType FuelType
        {
            get
            {
                if (_fuelType == null)
                {
                    _fuelType = BEoptProject.FuelTypes.Where(f => f.ID == _fuelTypeID).FirstOrDefault();
                }
                return _fuelType;
            }
        }

        /// <summary>
        /// The case fuel is found by the fuel type's Name, so the case must hold a fuel with that
        /// name.
        /// </summary>
        public float AnnualFixedChargeOfYear(int year, BEoptCase aCase)
        {
            return SimulationUtilityBill.AnnualChargeOfYear(year, aCase, this.fixedAnnualCharge, aCase.Fuels.GetFuel(this.FuelType.Name));
        }

        public float AnnualEnergyChargeOfYear(int year, BEoptCase aCase)
        {
            return SimulationUtilityBill.AnnualChargeOfYear(year, aCase, this.energyAnnualCharge, aCase.Fuels.GetFuel(this.FuelType.Name));
        }

        public float AnnualDemandChargeOfYear(int year, BEoptCase aCase)
        {
            return SimulationUtilityBill.AnnualChargeOfYear(year, aCase, this.demandAnnualCharge, aCase.Fuels.GetFuel(this.FuelType.Name));
        }

        /// <summary>
        /// Applies the case's inflation for the year, then multiplies by (1 + real escalation rate)
        /// raised to the year. For example, a rate of 0.02 in year 3 gives a factor of 1.02^3,
        /// about 1.0612. Year 0 leaves only what AddInflation does for year 0.
        /// </summary>
        public static float AnnualChargeOfYear(int year, BEoptCase aCase, float charge, CaseFuel fuel)
        {
            float escalatedCharge = (float)(aCase.Economics.AddInflation(charge, year) * Math.Pow(1 + fuel.RealEscalationRate, year));
            return escalatedCharge;
        }

        public float AnnualProductionCreditOfYear(int year, BEoptCase aCase)
        {
            return SimulationUtilityBill.AnnualCreditOfYear(year, aCase, this.productionAnnualCredit, aCase.Fuels.GetFuel(this.FuelType.Name));
        }

        /// <summary>
        /// Applies inflation, then escalates by the real escalation rate or the feed-in tariff
        /// rate, depending on the fuel's PV production type. Any other production type throws, and
        /// so does AnnualUtilityBillOfYear.
        /// </summary>
        public static float AnnualCreditOfYear(int year, BEoptCase aCase, float credit, CaseFuel fuel)
        {
            float escalatedCredit = aCase.Economics.AddInflation(credit, year);
            if (fuel.PVProductionType == PVProductionTypes.RealEscalation)
            {
                escalatedCredit = (float)(escalatedCredit * Math.Pow(1 + fuel.RealEscalationRate, year));
            }
            else if (fuel.PVProductionType == PVProductionTypes.FeedInTariff)
            {
                escalatedCredit = (float)(escalatedCredit * Math.Pow(1 + fuel.FeedInTariffEscalationRate, year));
            }
            else
            {
                throw new Exception("Unsupported PV production type.");
            }
            return escalatedCredit;
        }

        /// <summary>
        /// Fixed, energy and demand charges are added and the production credit subtracted, each
        /// projected to the same year. A large credit can make the result negative.
        /// </summary>
        public float AnnualUtilityBillOfYear(int year, BEoptCase aCase)
        {
            return AnnualFixedChargeOfYear(year, aCase) +
                AnnualEnergyChargeOfYear(year, aCase) +
                AnnualDemandChargeOfYear(year, aCase) -
                AnnualProductionCreditOfYear(year, aCase);
        }

        /// <summary>
        /// The comparison uses the rounded property values against the reference simulation's
        /// values, with exact equality. A non-reference simulation only stores a row when at least
        /// one component differs, and numbers are written with the invariant culture.
        /// </summary>
        public void Save(int SimID, Simulation RefSim)
        {
            if (SimID != RefSim.ID &&
                this.FixedAnnualCharge == RefSim.GetFixedAnnualCharge(this._fuelTypeID) &&
                this.EnergyAnnualCharge == RefSim.GetEnergyAnnualCharge(this._fuelTypeID) &&
                this.DemandAnnualCharge == RefSim.GetDemandAnnualCharge(this._fuelTypeID) &&
                this.ProductionAnnualCredit == RefSim.GetProductionAnnualCredit(this._fuelTypeID))
            {
                ResetState();
            }
            else
            {
                base.Save(new List<Tuple<string, string>>
                  {      
                      Tuple.Create("SimulationID", SimID.ToString()),
                      Tuple.Create("FuelTypeID", _fuelTypeID.ToString()),
                      Tuple.Create("fixedAnnualCharge", FixedAnnualCharge.ToString(System.Globalization.CultureInfo.InvariantCulture)),
                      Tuple.Create("energyAnnualCharge", EnergyAnnualCharge.ToString(System.Globalization.CultureInfo.InvariantCulture)),
                      Tuple.Create("demandAnnualCharge", DemandAnnualCharge.ToString(System.Globalization.CultureInfo.InvariantCulture)),
                      Tuple.Create("productionAnnualCredit", ProductionAnnualCredit.ToString(System.Globalization.CultureInfo.InvariantCulture))
                  });
            }
        }

    }
}
