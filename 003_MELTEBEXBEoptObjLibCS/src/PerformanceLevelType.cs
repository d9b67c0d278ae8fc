// A kind of performance level (e.g. "Minimum Upgrade"), optionally for one climate zone.
namespace MELTEBEX.BEopt.ObjLibCS
{
    public class PerformanceLevelType
    {
        public int ID { get; private set; }
        public string Name { get; private set; }
        public string ClimateZone { get; private set; }

        public PerformanceLevelType(int id, string name, string climateZone)
        {
            ID = id;
            Name = name;
            ClimateZone = climateZone;
        }
    }
}
