' The VB test assembly sets the licence flag (modGlobal.IsValidated) itself before each test.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("CYRINO.VBTests")>
