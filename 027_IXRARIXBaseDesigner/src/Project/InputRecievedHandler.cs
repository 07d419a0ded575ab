using System;

namespace IXRARIX.BaseDesigner.Project
{
    /// <summary>
    /// Raised when user input has been received.
    /// </summary>
    public delegate void InputRecievedHandler(object sender, EventArgs e);
}
