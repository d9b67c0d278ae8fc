namespace MELTEBEX.BEopt.ObjLibCS
{
    /// <summary>
    /// Converts annual energy in MBtu (1 MBtu = 1,000,000 Btu) into the units a fuel is billed in.
    /// </summary>
    public static class UnitConversion
    {
        /// <summary>
        /// Convert MBtu to kWh
        /// </summary>
        /// <param name="MBtu">In MBtu</param>
        /// <returns></returns>
        public static float MBTUToKWH(float MBtu)
        {
            // Uses 3412 Btu per kWh, so 1 MBtu gives about 293.08 kWh.
            return MBtu * 1.0E+6F / 3412F;
        }

        /// <summary>
        /// Convert from MBtu to therms.
        /// </summary>
        /// <param name="MBtu"></param>
        public static float MBTUtoTHERM(float MBtu)
        {
            // One therm is 100,000 Btu, so 1 MBtu is 10 therms.
            return MBtu * 10.0F;
        }

        /// <summary>
        /// Converts MBtu to gal using conversion factor.
        /// </summary>
        /// <param name="MBtu">Fuel in MBtu</param>
        /// <param name="FuelConversionFactor">Conversion factor in Btu per gal.</param>
        /// <returns></returns>
        public static float MBTUtoGAL(float MBtu, float FuelConversionFactor)
        {
            // A zero factor gives Infinity or NaN instead of throwing, because this is float
            // division.
            return MBtu * 1.0E+6F / FuelConversionFactor;
        }

        /// <summary>
        /// Return site energy from MBtu based on fuel type.
        /// </summary>
        /// <param name="FuelSiteUnits"></param>
        /// <param name="FuelConversion"></param>
        /// <param name="MBtuSite"></param>
        /// <returns></returns>
        public static float GetSiteEnergyNonMBtuFromMBtu(string FuelSiteUnits, float FuelConversion, float MBtuSite)
        {
            // Matching ignores case, so "kWh" and "Therms" are accepted. FuelConversion is used
            // only for "GAL". A null FuelSiteUnits throws NullReferenceException.
            switch (FuelSiteUnits.ToUpper())
            {
                case "KWH":
                    return MBTUToKWH(MBtuSite);
                case "THERMS":
                    return MBTUtoTHERM(MBtuSite);
                case "GAL":
                    return MBTUtoGAL(MBtuSite, FuelConversion);
                default:
                    // Any unit other than kWh, therms or gal is rejected.
                    throw new System.Exception("Cannot return site energy for fuel type.");
            }
        }
    }
}
