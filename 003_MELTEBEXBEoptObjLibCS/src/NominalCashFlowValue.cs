/*
 * Holds one year of nominal cash-flow amounts and saves them to the BEoptOutputPointCashFlow table
 * through the base class. Amounts can be read by enum through Value or by name through the
 * properties, whose setters round to two decimals and set IsDirty. The id-based constructor stores
 * amounts unchanged, and the constructor without an id rounds them. Save multiplies each amount by
 * 100 before it formats it.
 */
using System;
using System.Collections.Generic;
using MELTEBEX.BEopt.BEoptCommon;
using Tuple = System.Tuple;

namespace MELTEBEX.BEopt.ObjLibCS
{
    public class NominalCashFlowValue : DBProjectOutputObject
    {
        private const string _tableName = "BEoptOutputPointCashFlow";

        /// <summary>
        /// Fixed at construction and exposed read-only through Year. Save writes it to its own
        /// column.
        /// </summary>
        private readonly int _year;
        private float _loanPrincipal;
        private float _loanInterest;
        private float _replacementCost;
        private float _utilityBill;
        private float _loanTaxDeduction;
        private float _residualValue;
        private float _incentives;
        private float _federalTaxCredits;
        private float _nonfederalTaxCredits;
        private float _cashPayment;

        /// <summary>
        /// Builds an object from amounts that are already known, with the given id. The amounts are
        /// stored exactly as passed, with no rounding and no setter run.
        /// </summary>
        public NominalCashFlowValue(int id, int year, float LoanPrincipal, 
            float LoanInterest, float ReplacementCost, float UtilityBill, float LoanTaxDeduction, float ResidualValue, float Incentives,
            float FederalTaxCredits, float NonFederalTaxCredits, float CashPayment)
            : base(id, _tableName, false)
        {
            this._year = year;
            this._loanPrincipal = LoanPrincipal;
            this._loanInterest = LoanInterest;
            this._replacementCost = ReplacementCost;
            this._utilityBill = UtilityBill;
            this._loanTaxDeduction = LoanTaxDeduction;
            this._residualValue = ResidualValue;
            this._incentives = Incentives;
            this._federalTaxCredits = FederalTaxCredits;
            this._nonfederalTaxCredits = NonFederalTaxCredits;
            this._cashPayment = CashPayment;
        }

        /// <summary>
        /// Builds a new object with base id 0. Each amount is rounded to two decimals, half-to-even
        /// on the widened double, so 10.125 becomes 10.12 and 3.14159 becomes 3.14.
        /// </summary>
        public NominalCashFlowValue(int year, float LoanPrincipal,
            float LoanInterest, float ReplacementCost, float UtilityBill, float LoanTaxDeduction, float ResidualValue, float Incentives,
            float FederalTaxCredits, float NonFederalTaxCredits, float CashPayment)
            : base(0, _tableName, false)
        {
            this._year = year;
            this._loanPrincipal = (float)Math.Round(LoanPrincipal, 2);
            this._loanInterest = (float)Math.Round(LoanInterest, 2);
            this._replacementCost = (float)Math.Round(ReplacementCost, 2);
            this._utilityBill = (float)Math.Round(UtilityBill, 2);
            this._loanTaxDeduction = (float)Math.Round(LoanTaxDeduction, 2);
            this._residualValue = (float)Math.Round(ResidualValue, 2);
            this._incentives = (float)Math.Round(Incentives, 2);
            this._federalTaxCredits = (float)Math.Round(FederalTaxCredits, 2);
            this._nonfederalTaxCredits = (float)Math.Round(NonFederalTaxCredits, 2);
            this._cashPayment = (float)Math.Round(CashPayment, 2);
        }

        /// <summary>
        /// Switches on the enum member itself rather than on an integer code, so each new member
        /// needs its own case here. Any member without a case throws a plain Exception.
        /// </summary>
        public float Value(EnumNominalCashFlowType type)
        {
            switch (type)
            {
                case EnumNominalCashFlowType.CashPayment:
                    return this.CashPayment;
                case EnumNominalCashFlowType.Incentives:
                    return this.Incentives;
                case EnumNominalCashFlowType.LoanInterest:
                    return this.LoanInterest;
                case EnumNominalCashFlowType.LoanPrincipal:
                    return this.LoanPrincipal;
                case EnumNominalCashFlowType.LoanTaxDeduction:
                    return this.LoanTaxDeduction;
                case EnumNominalCashFlowType.ReplacementCost:
                    return this.ReplacementCost;
                case EnumNominalCashFlowType.ResidualValue:
                    return this.ResidualValue;
                case EnumNominalCashFlowType.FederalTaxCredits:
                    return this.FederalTaxCredits;
                case EnumNominalCashFlowType.NonFederalTaxCredits:
                    return this.NonFederalTaxCredits;
                case EnumNominalCashFlowType.UtilityBill:
                    return this.UtilityBill;
                default:
                    throw new Exception("Cannot find NominalCashFlowValue");
            }
        }
        
        /// <summary>
        /// Each setter rounds to two decimals and sets IsDirty even when the value does not change.
        /// Year is the only property without a setter.
        /// </summary>
        public float LoanPrincipal { get { return this._loanPrincipal; } set { this._loanPrincipal = (float)Math.Round(value, 2); this.IsDirty = true; } }
        public float LoanInterest { get { return this._loanInterest; } set { this._loanInterest = (float)Math.Round(value, 2); this.IsDirty = true; } }
        public float ReplacementCost { get { return this._replacementCost; } set { this._replacementCost = (float)Math.Round(value, 2); this.IsDirty = true; } }
        public float UtilityBill { get { return this._utilityBill; } set { this._utilityBill = (float)Math.Round(value, 2); this.IsDirty = true; } }
        public float LoanTaxDeduction { get { return this._loanTaxDeduction; } set { this._loanTaxDeduction = (float)Math.Round(value, 2); this.IsDirty = true; } }
        public float ResidualValue { get { return this._residualValue; } set { this._residualValue = (float)Math.Round(value, 2); this.IsDirty = true; } }
        public float Incentives { get { return this._incentives; } set { this._incentives = (float)Math.Round(value, 2); this.IsDirty = true; } }
        public float FederalTaxCredits { get { return this._federalTaxCredits; } set { this._federalTaxCredits = (float)Math.Round(value, 2); this.IsDirty = true; } }
        public float NonFederalTaxCredits { get { return this._nonfederalTaxCredits; } set { this._nonfederalTaxCredits = (float)Math.Round(value, 2); this.IsDirty = true; } }
        public float CashPayment { get { return this._cashPayment; } set { this._cashPayment = (float)Math.Round(value, 2); this.IsDirty = true; } }
        public int Year { get { return _year;} }

        /// <summary>
        /// Shows only the year and none of the amounts.
        /// </summary>
        public override string ToString()
        {
            return string.Format("(NominalCashFlowValue, Year: {0})", Year);
        }
        
        /// <summary>
        /// Pairs each column name with its value as text and passes the list to the base class's
        /// Save. Every amount is multiplied by 100 before formatting, so a loan principal of 1234.5
        /// is sent as "123450". The invariant culture keeps a period as the decimal separator.
        /// There is no NaN check here, unlike the cost and energy values, so every column receives
        /// text.
        /// </summary>
        public void Save(int OutputPointID)
        {
            base.Save(new List<Tuple<string, string>>()
            {
                Tuple.Create<string,string>("OutputPointID", OutputPointID.ToString()),
                Tuple.Create<string,string>("Year", this._year.ToString()),
                Tuple.Create<string,string>("LoanPrincipal", (this._loanPrincipal*100).ToString(System.Globalization.CultureInfo.InvariantCulture)),
                Tuple.Create<string,string>("LoanInterest", (this._loanInterest*100).ToString(System.Globalization.CultureInfo.InvariantCulture)),
                Tuple.Create<string,string>("ReplacementCost", (this._replacementCost*100).ToString(System.Globalization.CultureInfo.InvariantCulture)),
                Tuple.Create<string,string>("UtilityBill", (this._utilityBill*100).ToString(System.Globalization.CultureInfo.InvariantCulture)),
                Tuple.Create<string,string>("LoanTaxDeduction", (this._loanTaxDeduction*100).ToString(System.Globalization.CultureInfo.InvariantCulture)),
                Tuple.Create<string,string>("ResidualValue", (this._residualValue*100).ToString(System.Globalization.CultureInfo.InvariantCulture)),
                Tuple.Create<string,string>("Incentives", (this._incentives*100).ToString(System.Globalization.CultureInfo.InvariantCulture)),
                Tuple.Create<string,string>("FederalTaxCredits", (this._federalTaxCredits*100).ToString(System.Globalization.CultureInfo.InvariantCulture)),
                Tuple.Create<string,string>("NonFederalTaxCredits", (this._nonfederalTaxCredits*100).ToString(System.Globalization.CultureInfo.InvariantCulture)),
                Tuple.Create<string,string>("CashPayment", (this._cashPayment*100).ToString(System.Globalization.CultureInfo.InvariantCulture))
            });
        }
    }
}
