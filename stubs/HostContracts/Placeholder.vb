Namespace Skidata
End Namespace
