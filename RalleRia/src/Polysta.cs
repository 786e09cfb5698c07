/*
 * Enumerates four states numbered 0 to 3, plus an alarm state.
 */
using System.IO.Ports;
using System.Windows.Forms;

namespace RalleRia
{
    enum Polysta
    {
        STA_INIT,
        STA_HOMMING,
        STA_RUNNING,
        STA_READY,
        /// <summary>
        /// Explicitly 10, so values 4 to 9 are unused.
        /// </summary>
        STA_ALARM = 10,
    }
}
