using System;

namespace DataLog
{
    /// <summary>
    /// Notice a child window sends to the main window (DataLogFrm.ParentNotify).
    /// </summary>
    public class ChildFormEventArgs : EventArgs
    {
        public string Text;
        public string BatchName;
        public float X = 0;
        public float Y = 0;

        public ChildFormEventArgs(string text, string batchName, float x)
        {
            Text = text;
            BatchName = batchName;
            X = x;
        }
    }
}
