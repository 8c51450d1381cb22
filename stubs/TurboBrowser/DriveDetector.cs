// Stands in for Dolinay.DriveDetector, which raises its events from the Windows device-change
// messages (WM_DEVICECHANGE). Here the set of drives is checked on a timer, and the events are
// raised when it changes: DeviceArrived for a new drive, QueryRemove and DeviceRemoved for a gone one.
using System;
using System.Windows.Forms;

namespace Dolinay
{
    public class DriveDetectorEventArgs : EventArgs { }
    public delegate void DriveDetectorEventHandler(object sender, DriveDetectorEventArgs e);

    public class DriveDetector
    {
        public event DriveDetectorEventHandler DeviceArrived;
        public event DriveDetectorEventHandler DeviceRemoved;
        public event DriveDetectorEventHandler QueryRemove;

        string[] asDrives = Environment.GetLogicalDrives();
        Timer timer = new Timer { Interval = 2000 };

        public DriveDetector()
        {
            timer.Tick += CheckDrives;
            timer.Start();
        }

        void CheckDrives(object sender, EventArgs e)
        {
            string[] asOld = asDrives;
            asDrives = Environment.GetLogicalDrives();
            foreach (string sDrive in asDrives)
                if (Array.IndexOf(asOld, sDrive) < 0 && DeviceArrived != null)
                    DeviceArrived(this, new DriveDetectorEventArgs());
            foreach (string sDrive in asOld)
                if (Array.IndexOf(asDrives, sDrive) < 0)
                {
                    if (QueryRemove != null) QueryRemove(this, new DriveDetectorEventArgs());
                    if (DeviceRemoved != null) DeviceRemoved(this, new DriveDetectorEventArgs());
                }
        }
    }
}
