Namespace CrystalDecisions.Shared
End Namespace
