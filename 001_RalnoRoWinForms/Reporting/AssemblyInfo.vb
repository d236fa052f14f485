' The tests check the layout rules (column widths, summaries) through the Friend members.
<Assembly: Runtime.CompilerServices.InternalsVisibleTo("TELRAREL.Tests")>
