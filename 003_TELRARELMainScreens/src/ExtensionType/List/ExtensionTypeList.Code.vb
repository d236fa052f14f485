Imports System.CodeDom
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Tables.RENNONOR
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Tables.Security

Namespace ExtensionType.List

#Region " SPAWN Data Code "

   ''' <summary>
   ''' Options a calling screen passes when it opens this list. A new instance describes a call that
   ''' carries no field value and no filter list.
   ''' </summary>
   Public Class SpawnParameters
      Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

      Private _HasSpawnCallValue As Boolean = False
      Public Property HasSpawnCallValue() As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
         Get
            Return _HasSpawnCallValue
         End Get
         Set(ByVal Value As Boolean)
            _HasSpawnCallValue = Value
         End Set
      End Property


      Private _HasVisibleFilterSpawnCallValue As Boolean = False
      Public Property HasVisibleFilterSpawnCallValue() As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
         Get
            Return _HasVisibleFilterSpawnCallValue
         End Get
         Set(ByVal Value As Boolean)
            _HasVisibleFilterSpawnCallValue = Value
         End Set
      End Property

      ''' <summary>
      ''' Sets both flags to False again, which matches the field initialisers, so the defaults hold
      ''' even if those initialisers change.
      ''' </summary>
      Public Sub New()
         ' **********************************************************************************************
         ' If you want to add some properties to **YOUR** local **SpawnParameters** class in the
         '  screen that you write, **COPY** these properties to your screens class file and individually
         '  mark each as Private and rename as appropriate to your use. 
         ' **********************************************************************************************
         HasSpawnCallValue = False
         ' Does the Spawn Call from the Browse Screen call into this Screen.Launch include a VALUE
         ' that is stored within one of the Fields on the screen? **YES** then set this as TRUE in
         ' your local screen's **SpawnParameters** class file. **NO** this value stays as False.
         HasVisibleFilterSpawnCallValue = False
         ' Does the Spawn Call from the Browse Screen call into this Screen.Launch include two
         ' VALUEs and PROPERTYNAMEs that are stored within a LIST(OF FilterItem) class object?
         ' **YES** then set this as TRUE in your local screen's **SpawnParameters** class file. 
         ' **NO** this value stays as False.
      End Sub
   End Class

#End Region

End Namespace
