' The test projects reach the editor's Friend controls and members.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("TalveRiaOps.Tests")>
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("TalveRia.Tests")>
