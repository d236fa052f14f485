' The tests call the data layer's Friend members (Finalise, ProcName...) directly.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("TELRAREL.Tests")>
