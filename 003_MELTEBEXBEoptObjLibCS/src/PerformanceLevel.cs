// A performance level an option meets, optionally only for options sharing one physical property value.
using MELTEBEX.BEopt.BEoptCommon;
using System;
using System.Collections.Generic;
using System.Linq;

namespace MELTEBEX.BEopt.ObjLibCS
{
    /// <summary>
    /// Stores one performance-level row. It refers to its option by GUID, resolves the option
    /// object on first use, and saves itself to the PerformanceLevel table through the base class.
    /// </summary>
    public class PerformanceLevel : DBLibraryIsolatedObject
    {
        private const string _tableName = "PerformanceLevel";
        private Guid _optionId;
        private Option _option;

        public int TypeId { get; private set; }
        public int? FilterByPhysicalPropertyTypeId { get; private set; }
        public string HowClose { get; private set; }
        public string PerformanceLevelDate { get; private set; }

        public PerformanceLevel(Guid id, int typeId, int? filterByPhysicalPropertyTypeId, Guid optionId, string howClose, string performanceLevelDate, bool isInLibrary, bool isInProject, Option option = null)
            : base(id, isInLibrary, isInProject, _tableName)
        {
            TypeId = typeId;
            FilterByPhysicalPropertyTypeId = filterByPhysicalPropertyTypeId;
            _optionId = optionId;
            HowClose = howClose;
            PerformanceLevelDate = performanceLevelDate;
            _option = option;
        }

        public Guid OptionId
        {
            get { return _optionId; }
            // The setter is internal and marks the row dirty so the new GUID is written on the
            // next Save.
            internal set { IsDirty = true; _optionId = value; }
        }

        public Option Option
        {
            // The option is found by ID across every category's options on first read and cached.
            // A null result is not cached, so the search repeats on each read until the option is
            // found.
            get { return _option ?? (_option = BEoptProject.AllCategories.SelectMany(c => c.Options).FirstOrDefault(o => o.ID == OptionId)); }
        }

        public PerformanceLevelType Type
        {
            // Not cached: each read scans PerformanceLevelTypes and gives null when no type has
            // TypeId.
            get { return BEoptProject.PerformanceLevelTypes.FirstOrDefault(t => t.ID == TypeId); }
        }

        public PhysicalPropertyType PhysicalPropertyTypeFilter
        {
            // Goes through Option and its Category, so it depends on the option being found.
            get { return Option.Category.PhysicalPropertyTypes.FirstOrDefault(t => t.PropertyTypeId == FilterByPhysicalPropertyTypeId); }
        }

        public PerformanceLevel DeepCopy(Guid newOptionID, bool ExactCopy = false, Option newOption = null)
        {
            // With ExactCopy the ID, the IsNew flag and the dirty state carry over; otherwise the
            // ID is Guid.Empty and the copy is marked new. A supplied newOption's ID takes
            // precedence over newOptionID.
            var copy = new PerformanceLevel(ExactCopy ? ID : Guid.Empty, TypeId, FilterByPhysicalPropertyTypeId, newOption == null ? newOptionID : newOption.ID, HowClose, PerformanceLevelDate, IsInLibrary, IsInProject, newOption)
            {
                IsNew = !ExactCopy || IsNew,
                SaveToLibrary = SaveToLibrary,
                SaveToProject = SaveToProject
            };
            if (ExactCopy) copy.IsDirty = IsDirty;
            return copy;
        }

        public void Save()
        {
            // The deleted flag is read before base.Save runs, and when it was set, the level is
            // removed from its option's list once the row has been saved.
            bool wasDeleted = IsDeleted;
            // Every value is passed as text; a null FilterByPhysicalPropertyTypeId becomes an
            // empty string through Nullable<int>.ToString.
            base.Save(new List<Tuple<string, string>>()
            {
                Tuple.Create("PerformanceLevelTypeID", TypeId.ToString()),
                Tuple.Create("OptionGUID", OptionId.ToString()),
                Tuple.Create("HowClose", HowClose),
                Tuple.Create("FilterByPhysicalPropertyTypeID", FilterByPhysicalPropertyTypeId.ToString()),
                Tuple.Create("PerformanceLevelDate", PerformanceLevelDate)
            }, ID);
            if (wasDeleted)
                Option.PerformanceLevels.Remove(this);
        }
    }
}
