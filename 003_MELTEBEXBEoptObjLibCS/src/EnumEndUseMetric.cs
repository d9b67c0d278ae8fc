/*
 * End-use metrics with explicit numbers that skip 9 and 12, so a cast integer of 9 or 12 matches
 * no named member.
 */
namespace MELTEBEX.BEopt.ObjLibCS
{
    public enum EnumEndUseMetric
    {
        SourceEnergy = 1,
        UtilityBills = 2,
        SiteEnergyElectricity = 3,
        SiteEnergyNaturalGas = 4,
        SiteEnergyOil = 5,
        SiteEnergyPropane = 6,
        CO2Emissions = 7,
        LoadsNotMet = 8,
        Loads = 10,
        SiteEnergy = 11,
        HVACCapacities = 13,
        HeatingComponentLoads = 14,
        CoolingComponentLoads = 15,
        DesignLoads = 16,
        HeatingComponentDesignLoads = 17,
        CoolingComponentDesignLoads = 18,
        ResilienceBattery = 19,
        /// <summary>
        /// Each alias shares its target's number. ToString on such a value may give either name,
        /// and a switch may list only one name per value.
        /// </summary>
        UtilityBill = UtilityBills, EnergyAfterPV = SourceEnergy, SiteEnergyTotal = SiteEnergy, HVACCapacity = HVACCapacities, BatteryHoursOfStorage = ResilienceBattery,
        ComponentLoadsHeating = HeatingComponentLoads, ComponentLoadsCooling = CoolingComponentLoads,
        ComponentDesignLoadsHeating = HeatingComponentDesignLoads, ComponentDesignLoadsCooling = CoolingComponentDesignLoads
    }
}
