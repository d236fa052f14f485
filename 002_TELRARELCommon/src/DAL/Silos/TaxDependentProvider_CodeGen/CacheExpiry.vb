' Declares an empty class with no members in the TaxDependentProvider_CodeGen namespace.
Option Strict On
Option Explicit On
Option Infer On

Namespace DAL.Silos.TaxDependentProvider_CodeGen
  Public Class CacheExpiry

  End Class
End Namespace
