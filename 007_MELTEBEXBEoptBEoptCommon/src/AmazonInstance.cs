/*
 * Maps EC2 instance type strings to a CPU count and to a cost figure through exact, case-sensitive
 * string comparisons. Both methods accept the same sixteen type names and throw for any other
 * string, including null or a name that differs in case or spacing. The two lookups share no
 * state, so they can be called in any order, but a type added to one must also be added to the
 * other.
 */
using System;

namespace MELTEBEX.BEopt.BEoptCommon
{
    public static class AmazonInstance
    {
        /// <summary>
        /// Types are grouped by CPU count, and the returned counts are powers of two from 1 to 32;
        /// for example, "c1.medium" matches the second branch and returns 2.
        /// </summary>
        public static int GetCPUsPerInstance(string InstanceType)
        {
            // Number of CPUs per EC2 instance

            if (InstanceType == "m1.small" ||
                InstanceType == "m1.medium" ||
                InstanceType == "t1.micro")
            {
                return 1;
            }
            else if (
                InstanceType == "m1.large" ||
                InstanceType == "c1.medium" ||
                InstanceType == "m2.xlarge")
            {
                return 2;
            }
            else if (
                InstanceType == "m1.xlarge" ||
                InstanceType == "m3.xlarge" ||
                InstanceType == "m2.2xlarge")
            {
                return 4;
            }
            else if (
                InstanceType == "m3.2xlarge" ||
                InstanceType == "c1.xlarge" ||
                InstanceType == "m2.4xlarge")
            {
                return 8;
            }
            else if (InstanceType == "hi1.4xlarge" ||
                    InstanceType == "hs1.8xlarge")
            {
                return 16;
            }
            else if (InstanceType == "cc2.8xlarge" ||
                     InstanceType == "cr1.8xlarge")
            {
                return 32;
            }
            else
            {
                // Throwing here rather than returning a default keeps an unknown type from
                // silently producing a CPU count, and because it is a plain Exception, callers can
                // only catch it generically.
                throw new Exception("Unexpected instance type: " + InstanceType);
            }
        }

        /// <summary>
        /// Each accepted name has its own branch with a fixed figure; for example, "m2.2xlarge"
        /// returns 1.02 here and 4 from GetCPUsPerInstance.
        /// </summary>
        public static double GetCostPerInstance(string InstanceType)
        {
            if (InstanceType == "m1.small")
            {
                return 0.091;
            }
            else if (InstanceType == "m1.medium")
            {
                return 0.182;
            }
            else if (InstanceType == "m1.large")
            {
                return 0.364;
            }
            else if (InstanceType == "m1.xlarge")
            {
                return 0.728;
            }
            else if (InstanceType == "m3.xlarge")
            {
                return 0.78;
            }
            else if (InstanceType == "m3.2xlarge")
            {
                return 1.56;
            }
            else if (InstanceType == "c1.medium")
            {
                return 0.225;
            }
            else if (InstanceType == "c1.xlarge")
            {
                return 0.9;
            }
            else if (InstanceType == "cc2.8xlarge")
            {
                return 2.97;
            }
            else if (InstanceType == "m2.xlarge")
            {
                return 0.51;
            }
            else if (InstanceType == "m2.2xlarge")
            {
                return 1.02;
            }
            else if (InstanceType == "m2.4xlarge")
            {
                return 2.04;
            }
            else if (InstanceType == "cr1.8xlarge")
            {
                return 3.831;
            }
            else if (InstanceType == "hi1.4xlarge")
            {
                return 3.58;
            }
            else if (InstanceType == "hs1.8xlarge")
            {
                return 4.931;
            }
            else if (InstanceType == "t1.micro")
            {
                return 0.02;
            }
            else
            {
                // A null argument also lands here, since every comparison above is false for null.
                throw new Exception("Unexpected instance type: " + InstanceType);
            }
        }
    }
}
