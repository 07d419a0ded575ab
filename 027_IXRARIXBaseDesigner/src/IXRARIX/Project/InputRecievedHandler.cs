/*
 * Event handler signature taking a sender and plain EventArgs.
 */
using System;

namespace IXRARIX.Project
{
    public delegate void InputRecievedHandler(object sender, EventArgs e);
}
