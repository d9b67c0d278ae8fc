/*
 * Records the property, group and parent object IDs of a selection, plus whether it sits in the
 * library and in the project. Its setters are private, so the values are fixed by the constructor.
 */
using System;

namespace MELTEBEX.BEopt.ObjLibCS
{
    internal class TempSelection
    {
        public Guid PropertyID { get; private set; }//parent property ID
        public Guid GroupID { get; private set; }//parent group ID
        public Guid ParentID { get; private set; }//parent object ID
        public bool IsInLibrary { get; private set; }
        public bool IsInProject { get; private set; }
        public TempSelection(Guid propID, Guid groupID, Guid parentID, bool isInLibrary, bool isInProject)
        {
            PropertyID = propID;
            GroupID = groupID;
            ParentID = parentID;
            IsInLibrary = isInLibrary;
            IsInProject = isInProject;
        }
    }
}
