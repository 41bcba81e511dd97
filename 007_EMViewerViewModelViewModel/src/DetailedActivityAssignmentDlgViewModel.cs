/*
 * Carries the values of an activity assignment dialog: the resource table, the labor and non-labor
 * percentages, and the labor hours. It also tells listeners when the hours option is switched.
 * Both percentages start from the string-mapper entry for the default assignment percentage, and
 * the hours start empty and unset.
 */
using System;
using System.Data;
using MvvmFoundation.Wpf;
using LaunchPadUtility;

namespace EMViewerViewModel.ViewModel
{
    /// <summary>
    /// Event payload that carries the new hours-specified flag in Msg.
    /// </summary>
    public class DetailedActivityAssignmentDlgViewModel_EnableHoursTB : EventArgs
    {
        public bool Msg { get; private set; }
        public DetailedActivityAssignmentDlgViewModel_EnableHoursTB(bool inMsg)
        {
            Msg = inMsg;
        }
    }

    public class DetailedActivityAssignmentDlgViewModel : ObservableObject
    {
        private IStringMapper myStringMapper;
        public DataTable ResourceInfo { get; set; }
        public string PercentLabor { get; set; }
        public string PercentNonLabor { get; set; }
        public string HoursLabor { get; set; }
        public bool HoursSpecified { get; set; }

        #region Constructor
        public DetailedActivityAssignmentDlgViewModel(IStringMapper sm)
        {
            myStringMapper = sm;

            ResourceInfo = null;   // to be specified later in seleciton dialog

            // used to recall assignment details for each wbs item (activity)
            PercentLabor = myStringMapper.GetValue("Value_Default_ActAssignment_Percentage");
            PercentNonLabor = myStringMapper.GetValue("Value_Default_ActAssignment_Percentage");
            HoursLabor = string.Empty;
            HoursSpecified = false;
        }
        #endregion // Constructor

        // Events related to UI dialog boxes
        public event EventHandler<DetailedActivityAssignmentDlgViewModel_EnableHoursTB> HoursSpecifiedFlippedEvent;

        #region Methods called to trigger sending of a message for Event Driven Messaging events

        /// <summary>
        /// The flag is stored before the event fires, so a handler that reads HoursSpecified sees
        /// the same value as Msg. With no subscribers, only the flag changes.
        /// </summary>
        public void HoursSpeifiedFlipped(bool HoursOn)
        {
            HoursSpecified = HoursOn;

            // Fire off message to the event listener and send the specified string with the event
            if (HoursSpecifiedFlippedEvent != null)
            {
                this.HoursSpecifiedFlippedEvent(this, new DetailedActivityAssignmentDlgViewModel_EnableHoursTB(HoursSpecified));
            }
        }

        #endregion // methods called to send message for EDM
    }
}
