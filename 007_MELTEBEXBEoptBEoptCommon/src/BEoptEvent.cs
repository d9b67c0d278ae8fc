/*
 * Gives the program one place to declare notifications and fire them. Each kind of change has a
 * delegate type, a virtual event of that type and a virtual Raise method that invokes the event.
 * Code holding a BEoptEvent instance subscribes to the events it needs, and code that makes a
 * change calls the matching Raise method on the same instance. Raising with no subscribers does
 * nothing, because every Raise method uses a null-conditional invoke.
 */
using System;

namespace MELTEBEX.BEopt.BEoptCommon
{
    /// <summary>
    /// Definition of custom events.
    /// </summary>
    public class BEoptEvent
    {
        // Analysis mode
        public delegate void AnalysisModeChangedHandler(object sender, EventArgs e);
        /// <summary>
        /// The event and its Raise method are virtual, so a subclass can override how this
        /// notification is subscribed to or raised.
        /// </summary>
        public virtual event AnalysisModeChangedHandler AnalysisModeChanged;
        public virtual void RaiseAnalysisModeChangedEvent(object sender, EventArgs e)
        {
            AnalysisModeChanged?.Invoke(sender, e);
        }

        // Application type event
        public delegate void ApplicationTypeChangedHandler(object sender, EventArgs e);
        public virtual event ApplicationTypeChangedHandler ApplicationTypeChanged;
        public virtual void RaiseApplicationTypeChangedEvent(object sender, EventArgs e)
        {
            ApplicationTypeChanged?.Invoke(sender, e);
        }


        /// <summary>
        /// Undo and redo counts go straight to handlers, with no sender argument.
        /// </summary>
        public delegate void UpdateUndoRedoControlsHandler(int UndoNum, int RedoNum);
        public virtual event UpdateUndoRedoControlsHandler UpdateUndoRedoControls;
        public virtual void RaiseUpdateUndoRedoControlsEvent(int UndoNum, int RedoNum)
        {
            UpdateUndoRedoControls?.Invoke(UndoNum, RedoNum);
        }
        
        //Dialog box for error messages
        public delegate void ErrorMessageHandler(string message);
        public virtual event ErrorMessageHandler ErrorMessage;
        public virtual void RaiseErrorMessageEvent(string message)
        {
            ErrorMessage?.Invoke(message);
        }
        public delegate void CaseHasOutputChangedHandler(object sender);
        public virtual event CaseHasOutputChangedHandler CaseHasOutputChanged;
        public virtual void RaiseCaseHasOutputChangedEvent()
        {
            // Unlike the Raise methods that take a sender, this one always passes this BEoptEvent
            // instance as the sender, not the object that made the change.
            CaseHasOutputChanged?.Invoke(this);
        }
        public delegate void DesignHasOutputChangedHandler(object sender);
        public virtual event DesignHasOutputChangedHandler DesignHasOutputChanged;
        public virtual void RaiseDesignHasOutputChangedEvent()
        {
            DesignHasOutputChanged?.Invoke(this);
        }

    public delegate void ReferenceBuildingChangedHandler(object sender, EventArgs e);
        public virtual event ReferenceBuildingChangedHandler ReferenceBuildingChanged;
        public virtual void RaiseReferenceBuildingChangedEvent(object sender, EventArgs e)
        {
            ReferenceBuildingChanged?.Invoke(sender, e);
        }

        public delegate void UpdateDrawingUnitNumbersHandler(object sender, EventArgs e);

        public delegate void DesignsChangedHandler(object sender, string DesignToSelect);
        public virtual event DesignsChangedHandler DesignsChanged;
        /// <summary>
        /// Handlers receive only the sender and the name of the design to select. The e argument is
        /// accepted but not forwarded, since the handler type has no EventArgs parameter.
        /// </summary>
        public virtual void RaiseDesignsChangedEvent(object sender, EventArgs e, string DesignToSelect)
        {
            DesignsChanged?.Invoke(sender, DesignToSelect);
        }

        public delegate void GeometryChangedHandler(object sender, EventArgs e);
        public virtual event GeometryChangedHandler GeometryChanged;
        public virtual void RaiseGeometryChangedEvent(object sender, EventArgs e)
        {
            GeometryChanged?.Invoke(sender, e);
        }
    }
}
