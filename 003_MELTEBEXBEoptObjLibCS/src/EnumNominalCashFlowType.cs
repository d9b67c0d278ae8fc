/*
 * Ten kinds of nominal cash flow, numbered zero to nine in declared order, so reordering members
 * changes their integer values.
 */
namespace MELTEBEX.BEopt.ObjLibCS
{
    public enum EnumNominalCashFlowType
    {
        LoanPrincipal,
        LoanInterest,
        ReplacementCost,
        UtilityBill,
        LoanTaxDeduction,
        ResidualValue,
        Incentives,
        FederalTaxCredits,
        NonFederalTaxCredits,
        CashPayment
    }
}
