' Stand-in for the report engine (CrystalDecisions.*): the types 001 names, before the renderer's
' members are written.
Namespace CrystalDecisions.CrystalReports.Engine
    Public Class ReportDocument
    End Class
    Public Class ReportClass
        Inherits ReportDocument

        Public Overridable Property ResourceName As String
        Public Overridable Property NewGenerator As Boolean
        Public Overridable Property FullResourceName As String
    End Class
    Public Class Section
    End Class
    Public Class ReportObject
    End Class
    Public Class TextObject
        Inherits ReportObject
    End Class
    Public Class FormulaFieldDefinition
    End Class
End Namespace

Namespace CrystalDecisions.ReportSource
    Public Interface ICachedReport
    End Interface
    Public Class CachedReportConstants
    End Class
End Namespace

Namespace CrystalDecisions.Shared
    Public Enum ExportFormatType
        PortableDocFormat
    End Enum
    Public Class ExportOptions
    End Class
    Public Interface IParameterField
    End Interface
    Public Class RequestContext
    End Class
End Namespace

Namespace CrystalDecisions.Windows.Forms
    Public Class CrystalReportViewer
    End Class
End Namespace
