using System;
using System.Reflection;
using System.Runtime.InteropServices;

#region Assembly Attributes

[assembly: System.Runtime.InteropServices.ComVisible(false)]
[assembly: System.CLSCompliant(true)]
#endregion
