#!/usr/bin/env python3
# Stand-in for the engine's pre-processing script: preprocess.py <building description .xml> <engine input .idf> <costs file> translates the description's surfaces into engine input and writes their cost multipliers.
import sys
import xml.etree.ElementTree as ET

bldg, idf, costs = sys.argv[1:4]
root = ET.parse(bldg).getroot()
area = lambda tag: sum(float(e.get("area", 0)) for e in root.iter(tag))
window = sum(float(w.get("height")) * float(w.get("width")) for w in root.iter("window"))
surfaces = [("Wall", area("wall") - window, 0.35), ("Window", window, 2.0), ("Roof", area("roof"), 0.2), ("Floor", area("floor"), 0.3)]
with open(idf, "w") as f:
    f.write("! Made from %s\n" % bldg)
    for name, a, u in surfaces:
        f.write("Surface,%s,%.2f,%.2f;\n" % (name, a, u))  # name, area [m2], U-factor [W/m2-K]
with open(costs, "w") as f:
    f.write("Name,Units,Value\n")
    for name, a, u in surfaces:
        f.write("Cost Multiplier - %s Area,m^2,%.2f\n" % (name, a))
