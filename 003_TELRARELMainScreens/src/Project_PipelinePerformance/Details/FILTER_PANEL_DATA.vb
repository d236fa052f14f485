' Treats the filter panel's data as always valid and ignores the fields it is given.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers.RENNONOR

Namespace Project_PipelinePerformance.Details

Module FILTER_PANEL_DATA

   Public Function IsValid(fields As Fields) As Boolean
      Return True
   End Function

End Module

End Namespace
