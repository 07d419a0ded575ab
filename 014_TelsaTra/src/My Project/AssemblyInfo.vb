' The VB test assembly sets the WSVisual address (My.MySettings) to its own local server.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("CYRINO.VBTests")>
