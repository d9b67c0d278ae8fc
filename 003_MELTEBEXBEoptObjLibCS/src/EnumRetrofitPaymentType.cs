/*
 * Three payment types; NewLoan and AllCash are aliases of Loan and Cash.
 */
namespace MELTEBEX.BEopt.ObjLibCS
{
    public enum EnumRetrofitPaymentType
    {
        Loan,
        TaxDeductibleLoan,
        Cash,
        NewLoan = Loan, AllCash = Cash
    }
}
