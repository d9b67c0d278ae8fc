/*
 * Represents one span of years for an output point, from StartYear to EndYear inclusive, along
 * with the simulation whose settings apply over that span. A new period builds a fresh Simulation
 * with all three HVAC sizes set to autosize and no fixed sizes. A period loaded by ID keeps only
 * the simulation and output point IDs, and resolves those objects on first read from the output
 * temp database and from the case's output points. Save stores the simulation first so its ID can
 * go into this period's row.
 */
using System;
using System.Collections.Generic;
using System.Data.SQLite;
using System.Linq;

using MELTEBEX.BEopt.BEoptCommon;

namespace MELTEBEX.BEopt.ObjLibCS
{
    public class OutputPeriod : DBProjectOutputObject
    {
        private const string _tableName = "BEoptOutputPeriod";
        /// <summary>
        /// Set only by the constructors; Save writes the OutputPointID passed to it, not this
        /// value.
        /// </summary>
        public int OutputPointID { get; private set; }
        private int _simID;
        /// <summary>
        /// Because both ends are inclusive, StartYear 1 and EndYear 10 span ten years.
        /// </summary>
        public int StartYear { get; private set; } // Inclusive
        private int _endYear; // Inclusive
        Simulation _sim;
        OutputPoint _outputPt;

        private readonly BEoptCase _case;

        public OutputPeriod(int id, int outputPtID, int simID, int aStartYear, int aEndYear, BEoptCase aCase)
            : base(id, _tableName, false)
        {
            OutputPointID = outputPtID; _simID = simID;
            StartYear = aStartYear; _endYear = aEndYear;
            _case = aCase;
        }

        /// <summary>
        /// Passes ID 0 to the base and takes the new simulation's ID as _simID until Save refreshes
        /// it.
        /// </summary>
        public OutputPeriod(OutputPoint outputPt, int aStartYear, int aEndYear, IList<PhysicalProperty> props, BEoptCase aCase)
            : base(0, _tableName, false)
        {
            _outputPt = outputPt;
            OutputPointID = outputPt.ID;
            _sim = new Simulation(props, HVACsizeType.autosize, HVACsizeType.autosize, HVACsizeType.autosize, null, null, null, aCase);
            _simID = _sim.ID;
            StartYear = aStartYear;
            _endYear = aEndYear;
            _case = aCase;
        }

        public OutputPeriod(OutputPoint outputPt, int aStartYear, int aEndYear, IList<DesignOption> designOptions, BEoptCase aCase)
            : base(0, _tableName, false)
        {
            _outputPt = outputPt;
            OutputPointID = outputPt.ID;
            _sim = new Simulation(designOptions, HVACsizeType.autosize, HVACsizeType.autosize, HVACsizeType.autosize, null, null, null, aCase);
            _simID = _sim.ID;
            StartYear = aStartYear;
            _endYear = aEndYear;
            _case = aCase;
        }

        public int EndYear
        {
            get { return _endYear; }
            // StartYear has a private setter, but EndYear can change after construction, so this
            // setter marks the row dirty for the next save.
            set { _endYear = value; IsDirty = true; }
        }

        public Simulation Sim
        {
            get
            {
                if (_sim == null)
                {
                    // The command object is shared, so its parameters are cleared before this
                    // query binds its own.
                    SQLiteCommand command = DBManagement.OutputTempDBCommand;
                    command.Parameters.Clear();
                    command.Parameters.Add(new SQLiteParameter("@SimulationID", _simID));
                    command.CommandText = "SELECT SimulationID, CoolingSizeType, HeatingSizeType, SupplHeatingSizeType, FixedCoolingSizeTons, FixedHeatingSizekBtuh, FixedSupplHeatingSizekBtuh FROM BEoptSimulation WHERE SimulationID = @SimulationID;";
                    using (SQLiteDataReader rdr = command.ExecuteReader())
                    {
                        if (rdr.HasRows)
                        {
                            while (rdr.Read())
                            {
                                // Fixed-size columns that are NULL become null floats. If no row
                                // matches, _sim stays null, the getter returns null and the query
                                // runs again on the next read.
                                _sim = new Simulation(rdr.GetInt32(0), (HVACsizeType)rdr.GetInt32(1), (HVACsizeType)rdr.GetInt32(2), (HVACsizeType)rdr.GetInt32(3),
                                    (rdr.IsDBNull(4) ? (float?)null : rdr.GetFloat(4)), (rdr.IsDBNull(5) ? (float?)null : rdr.GetFloat(5)), (rdr.IsDBNull(6) ? (float?)null : rdr.GetFloat(6)), _case);
                            }
                        }
                    }
                }
                return _sim;
            }
            set // Only to be used in "loading" code
            {
                _sim = value;
                IsDirty = true;
            }
        }

        public OutputPoint OutputPt
        {
            get
            {
                if (_outputPt == null)
                {
                    // Takes the first output point in the case with a matching ID. If none
                    // matches, the result is null and the lookup repeats on later reads.
                    _outputPt = _case.OutputPoints.Where(op => op.ID == OutputPointID).FirstOrDefault();
                }
                return _outputPt;
            }
            set // Only to be used in "loading" code
            {
                _outputPt = value;
                IsDirty = true;
            }
        }

        public void Hydrate()
        {
            // Reading both properties caches the simulation and the output point now rather than
            // on first use.
            var sim = Sim;
            OutputPoint outputPt = OutputPt;
        }

        public void Save(int OutputPointID)
        {
            // Simulation (must be saved first for ID)
            {
                // Reading Sim may first load it from the database; the refreshed ID is what the
                // SimulationID column receives below.
                Sim.Save();
                _simID = Sim.ID;
            }

            IList<Tuple<string, string>> colNameValuePairs = new List<Tuple<string, string>>{
                Tuple.Create("OutputPointID", OutputPointID.ToString()),
                Tuple.Create("SimulationID", _simID.ToString()),
                Tuple.Create("StartYear", StartYear.ToString()),
                Tuple.Create("EndYear", _endYear.ToString()),
            };

            base.Save(colNameValuePairs);
        }
    }
}
