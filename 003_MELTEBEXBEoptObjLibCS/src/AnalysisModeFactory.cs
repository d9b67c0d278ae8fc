/*
 * Lazily creates one shared object per analysis mode and returns that same instance on every call,
 * so any state a mode keeps is shared by all callers.
 */
namespace MELTEBEX.BEopt.ObjLibCS
{
    public static class AnalysisModeFactory
    {
        static private AnalysisMode[] _analysisModeObjects;
        static private void InitArray()
        {
            // Slots are indexed by the enum's integer value, so those values must fall from 0 to
            // 2.
            _analysisModeObjects = new AnalysisMode[3];
            _analysisModeObjects[(int)AnalysisModeEnum.design] = new AnalysisModeDesign(AnalysisModeEnum.design);
            _analysisModeObjects[(int)AnalysisModeEnum.parametric] = new AnalysisModeParametric(AnalysisModeEnum.parametric);
            _analysisModeObjects[(int)AnalysisModeEnum.optimization] = new AnalysisModeOptimization(AnalysisModeEnum.optimization);
        }

        static public AnalysisMode GetAnalysisModeObject(AnalysisModeEnum aEnum)
        {
            if (_analysisModeObjects == null)
            {
                InitArray();
            }

            return _analysisModeObjects[(int)aEnum];
        }

        static public AnalysisMode GetDefaultAnalysisModeObject()
        {
            if (_analysisModeObjects == null)
            {
                InitArray();
            }

            // Slot 0 holds whichever mode the enum numbers as 0.
            return _analysisModeObjects[0];
        }
    }
}
