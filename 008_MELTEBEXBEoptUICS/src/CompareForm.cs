/*
 * Pairs a physical property or a display value with a comparison string for use in a grid.
 * GridProperty holds an optional base property, its option, its type and a display flag. Reads and
 * writes of its Value pass through to the base property. When there is no base property, it reads
 * as an empty string and ignores writes. GridDisplayValue does the same for a DisplayValue,
 * reading "NA" when that value is absent. Every member other than Value is set once, in the
 * constructors.
 */
using System;
using System.Windows.Forms;
using System.Drawing.Printing;
using MELTEBEX.BEopt.ObjLibCS;
using MELTEBEX.BEopt.UICS.Charts;
using NLog;
using Syncfusion.Windows.Forms;
using Syncfusion.Windows.Forms.Grid;

namespace MELTEBEX.BEopt.UICS {
    internal class GridProperty {
        internal PhysicalProperty BaseProp { get; private set; }
        internal Option Option { get; private set; }
        internal PhysicalPropertyType Type { get; private set; }
        internal string CompareValue { get; private set; }
        internal bool Display { get; private set; }
        internal GridProperty(PhysicalProperty baseProp, Option opt, 
            PhysicalPropertyType type,
            string compareValue, bool display) {
            this.BaseProp = baseProp;
            this.Option = opt;
            this.Type = type;
            this.CompareValue = compareValue;
            this.Display = display;
        }
        /// <summary>
        /// A null base property yields false here instead of throwing, so rows without one stay
        /// read-only.
        /// </summary>
        internal bool IsEditable {
            get {
                return this.BaseProp != null && this.BaseProp.IsEditable;
            }
        }

        internal string Value {
            get {
                if (this.BaseProp != null) {
                    return this.BaseProp.Value;
                } else {
                    return "";
                }
            }
            // With no base property, the assigned value is silently discarded.
            set {
                if (this.BaseProp != null) {
                    this.BaseProp.Value = value;
                }
            }
        }
    }

    internal class GridDisplayValue {
        internal DisplayValue DisplayValue { get; private set; }
        internal string CompareValue { get; private set; }

        internal GridDisplayValue(DisplayValue dispValue, string compareValue) {
            this.DisplayValue = dispValue;
            this.CompareValue = compareValue;
        }

        /// <summary>
        /// A missing display value reads as "NA", unlike GridProperty's empty string.
        /// </summary>
        internal string Value {
            get {
                if (this.DisplayValue != null) {
                    return this.DisplayValue.Value;
                } else {
                    return "NA";
                }
            }
            // Writes are dropped when there is no DisplayValue to hold them.
            set {
                if (this.DisplayValue != null) {
                    this.DisplayValue.Value = value;
                }
            }
        }
    }
}
