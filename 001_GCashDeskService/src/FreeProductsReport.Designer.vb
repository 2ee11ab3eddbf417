Public Class FreeProductsReport
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

Public Sub New()
    MyBase.New
End Sub

Public Overrides Property ResourceName() As String
    Get
        Return "FreeProductsReport.rpt"
    End Get
    Set(ByVal value As String)
        ' Do nothing
    End Set
End Property

Public Overrides Property NewGenerator() As Boolean
    Get
        Return true
    End Get
    Set(ByVal value As Boolean)
        ' Do nothing
    End Set
End Property

Public Overrides Property FullResourceName() As String
    Get
        Return "GCashDeskService.FreeProductsReport.rpt"
    End Get
    Set(ByVal value As String)
        ' Do nothing
    End Set
End Property

<System.ComponentModel.Browsable(false),  _
 System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
Public ReadOnly Property Section1() As CrystalDecisions.CrystalReports.Engine.Section
    Get
            Return Me.ReportDefinition.Sections(0)
    End Get
End Property

<System.ComponentModel.Browsable(false),  _
 System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
Public ReadOnly Property ReportHeaderSection1() As CrystalDecisions.CrystalReports.Engine.Section
    Get
            Return Me.ReportDefinition.Sections(1)
    End Get
End Property

<System.ComponentModel.Browsable(false),  _
 System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
Public ReadOnly Property ReportHeaderSection2() As CrystalDecisions.CrystalReports.Engine.Section
    Get
            Return Me.ReportDefinition.Sections(2)
    End Get
End Property

<System.ComponentModel.Browsable(false),  _
 System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
Public ReadOnly Property ReportHeaderSection3() As CrystalDecisions.CrystalReports.Engine.Section
    Get
            Return Me.ReportDefinition.Sections(3)
    End Get
End Property

<System.ComponentModel.Browsable(false),  _
 System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
Public ReadOnly Property ReportHeaderSection4() As CrystalDecisions.CrystalReports.Engine.Section
    Get
            Return Me.ReportDefinition.Sections(4)
    End Get
End Property

<System.ComponentModel.Browsable(false),  _
 System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
Public ReadOnly Property ReportHeaderSection5() As CrystalDecisions.CrystalReports.Engine.Section
    Get
            Return Me.ReportDefinition.Sections(5)
    End Get
End Property

<System.ComponentModel.Browsable(false),  _
 System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
Public ReadOnly Property ReportHeaderSection6() As CrystalDecisions.CrystalReports.Engine.Section
    Get
            Return Me.ReportDefinition.Sections(6)
    End Get
End Property

<System.ComponentModel.Browsable(false),  _
 System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
Public ReadOnly Property ReportHeaderSection7() As CrystalDecisions.CrystalReports.Engine.Section
    Get
            Return Me.ReportDefinition.Sections(7)
    End Get
End Property

<System.ComponentModel.Browsable(false),  _
 System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
Public ReadOnly Property ReportHeaderSection8() As CrystalDecisions.CrystalReports.Engine.Section
    Get
            Return Me.ReportDefinition.Sections(8)
    End Get
End Property

<System.ComponentModel.Browsable(false),  _
 System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
Public ReadOnly Property ReportHeaderSection9() As CrystalDecisions.CrystalReports.Engine.Section
    Get
            Return Me.ReportDefinition.Sections(9)
    End Get
End Property

<System.ComponentModel.Browsable(false),  _
 System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
Public ReadOnly Property ReportHeaderSection10() As CrystalDecisions.CrystalReports.Engine.Section
    Get
            Return Me.ReportDefinition.Sections(10)
    End Get
End Property

<System.ComponentModel.Browsable(false),  _
 System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
Public ReadOnly Property Section2() As CrystalDecisions.CrystalReports.Engine.Section
    Get
            Return Me.ReportDefinition.Sections(11)
    End Get
End Property

<System.ComponentModel.Browsable(false),  _
 System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
Public ReadOnly Property PageHeaderSection1() As CrystalDecisions.CrystalReports.Engine.Section
    Get
            Return Me.ReportDefinition.Sections(12)
    End Get
End Property

<System.ComponentModel.Browsable(false),  _
 System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
Public ReadOnly Property GroupHeaderSection2() As CrystalDecisions.CrystalReports.Engine.Section
    Get
            Return Me.ReportDefinition.Sections(13)
    End Get
End Property

<System.ComponentModel.Browsable(false),  _
 System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
Public ReadOnly Property GroupHeaderSection3() As CrystalDecisions.CrystalReports.Engine.Section
    Get
            Return Me.ReportDefinition.Sections(14)
    End Get
End Property

<System.ComponentModel.Browsable(false),  _
 System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
Public ReadOnly Property GroupHeaderSection4() As CrystalDecisions.CrystalReports.Engine.Section
    Get
            Return Me.ReportDefinition.Sections(15)
    End Get
End Property

<System.ComponentModel.Browsable(false),  _
 System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
Public ReadOnly Property DetailSection1() As CrystalDecisions.CrystalReports.Engine.Section
    Get
            Return Me.ReportDefinition.Sections(16)
    End Get
End Property

<System.ComponentModel.Browsable(false),  _
 System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
Public ReadOnly Property GroupFooterSection4() As CrystalDecisions.CrystalReports.Engine.Section
    Get
            Return Me.ReportDefinition.Sections(17)
    End Get
End Property

<System.ComponentModel.Browsable(false),  _
 System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
Public ReadOnly Property GroupFooterSection3() As CrystalDecisions.CrystalReports.Engine.Section
    Get
            Return Me.ReportDefinition.Sections(18)
    End Get
End Property

<System.ComponentModel.Browsable(false),  _
 System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
Public ReadOnly Property GroupFooterSection2() As CrystalDecisions.CrystalReports.Engine.Section
    Get
            Return Me.ReportDefinition.Sections(19)
    End Get
End Property

<System.ComponentModel.Browsable(false),  _
 System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
Public ReadOnly Property Section4() As CrystalDecisions.CrystalReports.Engine.Section
    Get
            Return Me.ReportDefinition.Sections(20)
    End Get
End Property

<System.ComponentModel.Browsable(false),  _
 System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
Public ReadOnly Property Section5() As CrystalDecisions.CrystalReports.Engine.Section
    Get
            Return Me.ReportDefinition.Sections(21)
    End Get
End Property

<System.ComponentModel.Browsable(false),  _
 System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
Public ReadOnly Property Parameter_PUseAccountingDate() As CrystalDecisions.Shared.IParameterField
    Get
        Return Me.DataDefinition.ParameterFields(0)
    End Get
End Property

<System.ComponentModel.Browsable(false),  _
 System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
Public ReadOnly Property Parameter_PSuppressCompanyLogo() As CrystalDecisions.Shared.IParameterField
    Get
        Return Me.DataDefinition.ParameterFields(1)
    End Get
End Property

End Class
