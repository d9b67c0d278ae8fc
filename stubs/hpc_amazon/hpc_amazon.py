#!/usr/bin/env python3
# Stand-in for the cloud-run script (hpc_amazon.py): keeps each job in a file beside its BOTO_CONFIG instead of on cloud instances; no network, no engine.
import glob
import os
import sys

cmd, args = sys.argv[1], sys.argv[2:]
guid = args[0] if cmd == "retrieve_results" else args[args.index("--guid") + 1] if "--guid" in args else args[-1]
job = os.path.join(os.path.dirname(os.environ["BOTO_CONFIG"]), guid + ".job")
if cmd == "start_inst":  # start_inst --number_instances N -i TYPE [--debug] GUID
    open(job, "w").close()
elif not os.path.exists(job):
    sys.exit("no instances for job " + guid)
elif cmd == "submit_job":  # submit_job --simulation_engine E --sims_per_batch N --guid GUID INPUT (a file or a folder)
    files = sorted(glob.glob(os.path.join(args[-1], "*.xml"))) if os.path.isdir(args[-1]) else [args[-1]]
    open(job, "w").write("\n".join(files))
    print(guid)  # the job id, one line
elif cmd == "retrieve_results":  # retrieve_results GUID OUTPUT_DIR: each building of the job, named where its results go
    for f in open(job).read().splitlines():
        print("---> " + os.path.join(args[1], os.path.basename(f)))
elif cmd == "shut_down":  # shut_down --force GUID
    os.remove(job)
    print("instances of job " + guid + " shut down")
else:
    sys.exit("unknown command: " + cmd)
