#!/usr/bin/env python3
# Stand-in for the cloud-run script (hpc_amazon.py): answers its commands here, with no network and no instances.
import sys

cmd, args = sys.argv[1], sys.argv[2:]
if cmd == "submit_job":
    print(args[args.index("--guid") + 1] if "--guid" in args else "job-" + args[-1])  # the job id, one line
elif cmd == "shut_down":
    print("no instances left for job " + args[-1])
elif cmd not in ("start_inst", "retrieve_results"):
    sys.exit("unknown command: " + cmd)
