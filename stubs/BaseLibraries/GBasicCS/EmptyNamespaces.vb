' Stand-in for namespaces of the maker's libraries that 001 imports and takes nothing from.

Namespace GBasicData
End Namespace

Namespace GBData
End Namespace

Namespace GPLConversions
End Namespace

Namespace GKDLibCS.Tools
End Namespace

Namespace GConfiguratorServices
End Namespace

Namespace GBasic.cDBBase
End Namespace

Namespace GBasic.GBasicEx
End Namespace

Namespace GApplication.GApplicationTool
End Namespace
