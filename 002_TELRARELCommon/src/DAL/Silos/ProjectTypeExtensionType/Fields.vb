' Supplies three column-name strings, each built with NameOf so its value equals its own field's
' identifier.
Option Explicit On
Option Infer On
Option Strict On

Namespace DAL.Silos.ProjectTypeExtensionType
    Public Module Fields

        Public EXTENSIONTYPEID As String = NameOf(EXTENSIONTYPEID)

        Public PROJECTTYPEEXTENSIONTYPEID As String = NameOf(PROJECTTYPEEXTENSIONTYPEID)

        Public PROJECTTYPEID As String = NameOf(PROJECTTYPEID)


    End Module
End Namespace
