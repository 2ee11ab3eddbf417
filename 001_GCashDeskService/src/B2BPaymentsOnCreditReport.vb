''' <summary>
''' Exposes a Crystal Reports layout, embedded in the assembly as an .rpt resource, as a strongly
''' typed ReportClass. The resource-name properties tell the base class which embedded file to load.
''' Every other member is a read-only shortcut into the loaded ReportDefinition or DataDefinition,
''' reached by a fixed position rather than by name. Those positions are correct only while the .rpt
''' keeps its sections and parameter fields in the same order, so reordering the layout means
''' renumbering the accessors here.
''' </summary>
Public Class B2BPaymentsOnCreditReport
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    ''' <summary>
    ''' All setup is left to the base ReportClass; the layout itself is located through ResourceName
    ''' and FullResourceName below.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Short name of the embedded .rpt file. The setter discards any assignment, so this instance
    ''' always points at this one layout.
    ''' </summary>
    Public Overrides Property ResourceName() As String
        Get
            Return "B2BPaymentsOnCreditReport.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    ''' <summary>
    ''' Fixed at True. As with the other resource properties, assignments are silently ignored.
    ''' </summary>
    Public Overrides Property NewGenerator() As Boolean
        Get
            Return True
        End Get
        Set(ByVal value As Boolean)
            ' Do nothing
        End Set
    End Property

    ''' <summary>
    ''' Namespace-qualified form of the resource name. It has to stay in step with the name under
    ''' which the .rpt is embedded in the assembly, or the layout cannot be found.
    ''' </summary>
    Public Overrides Property FullResourceName() As String
        Get
            Return "GCashDeskService.B2BPaymentsOnCreditReport.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

#Region " Data-Definition Part "
	''' <summary>
	''' Sections are addressed purely by position in ReportDefinition.Sections, so index 0 is the
	''' first section stored in the layout. The attributes hide these accessors from property grids
	''' and keep designer serialization from writing them out, since they only mirror the loaded
	''' report.
	''' </summary>
	<System.ComponentModel.Browsable(False), _
	 System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
	Public ReadOnly Property Section1() As CrystalDecisions.CrystalReports.Engine.Section
		Get
			Return Me.ReportDefinition.Sections(0)
		End Get
	End Property

	<System.ComponentModel.Browsable(False), _
	 System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
	Public ReadOnly Property ReportHeaderSection11() As CrystalDecisions.CrystalReports.Engine.Section
		Get
			' Indexes 1 through 10 are ten consecutive report-header sections. If a header section
			' is added to or removed from the .rpt, every later index here and below shifts by
			' one.
			Return Me.ReportDefinition.Sections(1)
		End Get
	End Property

	<System.ComponentModel.Browsable(False), _
	 System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
	Public ReadOnly Property ReportHeaderSection12() As CrystalDecisions.CrystalReports.Engine.Section
		Get
			Return Me.ReportDefinition.Sections(2)
		End Get
	End Property

	<System.ComponentModel.Browsable(False), _
	 System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
	Public ReadOnly Property ReportHeaderSection13() As CrystalDecisions.CrystalReports.Engine.Section
		Get
			Return Me.ReportDefinition.Sections(3)
		End Get
	End Property

	<System.ComponentModel.Browsable(False), _
	 System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
	Public ReadOnly Property ReportHeaderSection14() As CrystalDecisions.CrystalReports.Engine.Section
		Get
			Return Me.ReportDefinition.Sections(4)
		End Get
	End Property

	<System.ComponentModel.Browsable(False), _
	 System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
	Public ReadOnly Property ReportHeaderSection15() As CrystalDecisions.CrystalReports.Engine.Section
		Get
			Return Me.ReportDefinition.Sections(5)
		End Get
	End Property

	<System.ComponentModel.Browsable(False), _
	 System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
	Public ReadOnly Property ReportHeaderSection16() As CrystalDecisions.CrystalReports.Engine.Section
		Get
			Return Me.ReportDefinition.Sections(6)
		End Get
	End Property

	<System.ComponentModel.Browsable(False), _
	 System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
	Public ReadOnly Property ReportHeaderSection17() As CrystalDecisions.CrystalReports.Engine.Section
		Get
			Return Me.ReportDefinition.Sections(7)
		End Get
	End Property

	<System.ComponentModel.Browsable(False), _
	 System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
	Public ReadOnly Property ReportHeaderSection18() As CrystalDecisions.CrystalReports.Engine.Section
		Get
			Return Me.ReportDefinition.Sections(8)
		End Get
	End Property

	<System.ComponentModel.Browsable(False), _
	 System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
	Public ReadOnly Property ReportHeaderSection19() As CrystalDecisions.CrystalReports.Engine.Section
		Get
			Return Me.ReportDefinition.Sections(9)
		End Get
	End Property

	<System.ComponentModel.Browsable(False), _
	 System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
	Public ReadOnly Property ReportHeaderSection20() As CrystalDecisions.CrystalReports.Engine.Section
		Get
			Return Me.ReportDefinition.Sections(10)
		End Get
	End Property

	<System.ComponentModel.Browsable(False), _
	 System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
	Public ReadOnly Property Section2() As CrystalDecisions.CrystalReports.Engine.Section
		Get
			' Index 11 comes right after the last report-header section. The accessor's name does
			' not say what the section holds, so check the .rpt layout before relying on it.
			Return Me.ReportDefinition.Sections(11)
		End Get
	End Property

	<System.ComponentModel.Browsable(False), _
	 System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
	Public ReadOnly Property PageHeaderSection1() As CrystalDecisions.CrystalReports.Engine.Section
		Get
			' The page header sits at index 12, after all the sections listed above, following the
			' order in which the layout stores them.
			Return Me.ReportDefinition.Sections(12)
		End Get
	End Property

	<System.ComponentModel.Browsable(False), _
	 System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
	Public ReadOnly Property GroupHeaderSection1() As CrystalDecisions.CrystalReports.Engine.Section
		Get
			' The group header at 13 and the group footer at 15 bracket index 14, so Section3 is
			' whatever section sits between them inside the group.
			Return Me.ReportDefinition.Sections(13)
		End Get
	End Property

	<System.ComponentModel.Browsable(False), _
	 System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
	Public ReadOnly Property Section3() As CrystalDecisions.CrystalReports.Engine.Section
		Get
			Return Me.ReportDefinition.Sections(14)
		End Get
	End Property

	<System.ComponentModel.Browsable(False), _
	 System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
	Public ReadOnly Property GroupFooterSection2() As CrystalDecisions.CrystalReports.Engine.Section
		Get
			Return Me.ReportDefinition.Sections(15)
		End Get
	End Property

	<System.ComponentModel.Browsable(False), _
	 System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
	Public ReadOnly Property Section4() As CrystalDecisions.CrystalReports.Engine.Section
		Get
			' Indexes 16 and 17 are the last two accessors. Because 17 is the highest index used,
			' the layout needs at least eighteen sections for every accessor here to resolve.
			Return Me.ReportDefinition.Sections(16)
		End Get
	End Property

	<System.ComponentModel.Browsable(False), _
	 System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
	Public ReadOnly Property Section5() As CrystalDecisions.CrystalReports.Engine.Section
		Get
			Return Me.ReportDefinition.Sections(17)
		End Get
	End Property

#End Region

#Region " Parameter Fields Part "

	<System.ComponentModel.Browsable(False), _
	 System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
	Public ReadOnly Property Parameter_PUseAccountingDate() As CrystalDecisions.Shared.IParameterField
		Get
			' Parameter fields are positional too: index 0 is the first parameter declared in the
			' .rpt, and no lookup by name happens. The accessor's name therefore stays accurate
			' only while the report keeps that declaration order.
			Return Me.DataDefinition.ParameterFields(0)
		End Get
	End Property

	<System.ComponentModel.Browsable(False), _
	 System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
	Public ReadOnly Property Parameter_PFormat() As CrystalDecisions.Shared.IParameterField
		Get
			' Indexes 1 through 4 follow the same rule. Each returns the field at that slot,
			' whatever its name in the report.
			Return Me.DataDefinition.ParameterFields(1)
		End Get
	End Property

	<System.ComponentModel.Browsable(False), _
	 System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
	Public ReadOnly Property Parameter_PCodeAlpha() As CrystalDecisions.Shared.IParameterField
		Get
			Return Me.DataDefinition.ParameterFields(2)
		End Get
	End Property

	<System.ComponentModel.Browsable(False), _
	 System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
	Public ReadOnly Property Parameter_PCurrencyWithBlank() As CrystalDecisions.Shared.IParameterField
		Get
			Return Me.DataDefinition.ParameterFields(3)
		End Get
	End Property

	<System.ComponentModel.Browsable(False), _
	 System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
	Public ReadOnly Property Parameter_PSuppressCompanyLogo() As CrystalDecisions.Shared.IParameterField
		Get
			Return Me.DataDefinition.ParameterFields(4)
		End Get
	End Property

	<System.ComponentModel.Browsable(False), _
	 System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
	Public ReadOnly Property Parameter_PCurrencyPlace() As CrystalDecisions.Shared.IParameterField
		Get
			' Index 5 is the last of six parameter fields, numbered 0 through 5 with no gaps.
			' Inserting a parameter in the .rpt ahead of any of these moves every later accessor
			' onto the wrong field.
			Return Me.DataDefinition.ParameterFields(5)
		End Get
	End Property

#End Region

End Class
