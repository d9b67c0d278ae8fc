#!/usr/bin/env python3
# Stand-in for the engine's post-processing script: postprocess.py <engine table .csv> <summary Sim.out> turns the engine's annual table into the simulation summary (end use, fuel, kWh, peak fuel and peak electricity in kW).
import os
import sys

table, simout = sys.argv[1:3]
if not os.path.exists(table):
    sys.exit(0)  # the engine stopped: nothing to summarize, its error file tells why
with open(simout, "w") as f:
    f.write("Name,Fuel,Value,Peak Fuel,Peak Electricity\n")
    for end_use, fuel, kwh, peak in (line.strip().split(",") for line in list(open(table))[1:]):
        f.write("%s,%s,%s,%.3f,%.3f\n" % (end_use, fuel, kwh, float(peak) / 1000, float(peak) / 1000))
