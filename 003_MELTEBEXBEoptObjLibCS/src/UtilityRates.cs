/*
 * Plain holder of utility rate data keyed by ID and fuel type. The constructor sets only those
 * two, so State starts null and both prices start at zero.
 */
using MELTEBEX.BEopt.BEoptCommon;
using System.Runtime.Serialization.Json;

namespace MELTEBEX.BEopt.ObjLibCS
{
    public class UtilityRates
    {
        public int ID { get; set; }
        public FuelType FuelType { get; set; }
        public string State { get; set; }
        public float UnadjustedPrice { get; set; }
        public float HouseholdConsumption { get; set; }
        public UtilityRates(FuelType fuelType, int id)
        {
            this.ID = id;
            this.FuelType = fuelType;
        }
    }
}
