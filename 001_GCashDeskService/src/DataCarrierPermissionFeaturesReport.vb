''' <summary>
''' Binds the Crystal Reports engine to the layout embedded as
''' GCashDeskService.DataCarrierPermissionFeaturesReport.rpt and exposes 23 of its sections, eight
''' report headers and fifteen report footers, as typed read-only properties. Each property resolves
''' its section through ReportDefinition.Sections by a name string at the moment it is read and
''' keeps no cached copy. The numbering of the exposed sections has gaps, so the properties are not
''' a complete list of the layout's sections. The setters of the three resource overrides discard
''' assigned values.
''' </summary>
Public Class DataCarrierPermissionFeaturesReport
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Resource name without namespace; it pairs with FullResourceName, which prefixes
    ''' GCashDeskService. to the same file name.
    ''' </summary>
    Public Overrides Property ResourceName() As String
        Get
            Return "DataCarrierPermissionFeaturesReport.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    ''' <summary>
    ''' Fixed at True; the setter drops any assigned value.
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
    ''' Full manifest name the layout is loaded from; if it differs from the name under which the
    ''' .rpt is embedded in the assembly, the report cannot be loaded.
    ''' </summary>
    Public Overrides Property FullResourceName() As String
        Get
            Return "GCashDeskService.DataCarrierPermissionFeaturesReport.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    ''' <summary>
    ''' There is no layout file to take the section order from, so the sections are looked up by
    ''' name.
    ''' </summary>
    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ReportHeaderSection3() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections("ReportHeaderSection3")
        End Get
    End Property

    ''' <summary>
    ''' Like every section property in this class, it reads ReportDefinition.Sections afresh on each
    ''' access, so changes made to the returned section apply to the loaded report.
    ''' </summary>
    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ReportHeaderSection5() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections("ReportHeaderSection5")
        End Get
    End Property

    ''' <summary>
    ''' Header properties use odd numbers from 3: 3, 5, 7, 9, 11, 13; a section named
    ''' ReportHeaderSection4 has no property here and would be reached through
    ''' ReportDefinition.Sections directly.
    ''' </summary>
    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ReportHeaderSection7() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections("ReportHeaderSection7")
        End Get
    End Property

    ''' <summary>
    ''' Renaming the section in the layout requires this string to change; the property name itself
    ''' does not take part in the lookup.
    ''' </summary>
    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ReportHeaderSection9() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections("ReportHeaderSection9")
        End Get
    End Property

    ''' <summary>
    ''' Returns the CrystalDecisions Section object, through which its SectionFormat and
    ''' ReportObjects can be reached.
    ''' </summary>
    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ReportHeaderSection11() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections("ReportHeaderSection11")
        End Get
    End Property

    ''' <summary>
    ''' The two attributes hide it from the designer, so it appears neither in the property grid nor
    ''' in serialized designer code.
    ''' </summary>
    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ReportHeaderSection13() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections("ReportHeaderSection13")
        End Get
    End Property

    ''' <summary>
    ''' Numbering jumps from 13 to 16 here; there is no property for ReportHeaderSection15.
    ''' </summary>
    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ReportHeaderSection16() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections("ReportHeaderSection16")
        End Get
    End Property

    ''' <summary>
    ''' Last of the eight header section properties; the footer properties follow.
    ''' </summary>
    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ReportHeaderSection18() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections("ReportHeaderSection18")
        End Get
    End Property

    ''' <summary>
    ''' Footer sections start at 1, unlike the headers, which start at 3.
    ''' </summary>
    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ReportFooterSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections("ReportFooterSection1")
        End Get
    End Property

    ''' <summary>
    ''' Second footer property; the lookup string again equals the property name.
    ''' </summary>
    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ReportFooterSection3() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections("ReportFooterSection3")
        End Get
    End Property

    ''' <summary>
    ''' After 5 the footer numbering jumps to 9, so no ReportFooterSection7 property exists.
    ''' </summary>
    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ReportFooterSection5() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections("ReportFooterSection5")
        End Get
    End Property

    ''' <summary>
    ''' From here the footer properties run over every odd number up to 31 without further gaps.
    ''' </summary>
    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ReportFooterSection9() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections("ReportFooterSection9")
        End Get
    End Property

    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ReportFooterSection11() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            ' Example of the naming rule: reading ReportFooterSection11 passes the string
            ' ReportFooterSection11 to Sections.
            Return Me.ReportDefinition.Sections("ReportFooterSection11")
        End Get
    End Property

    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ReportFooterSection13() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections("ReportFooterSection13")
        End Get
    End Property

    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ReportFooterSection15() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            ' Each read returns the section from the current ReportDefinition; nothing is stored
            ' in a field of this class.
            Return Me.ReportDefinition.Sections("ReportFooterSection15")
        End Get
    End Property

    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ReportFooterSection17() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections("ReportFooterSection17")
        End Get
    End Property

    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ReportFooterSection19() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            ' Same lookup pattern; the section must exist under this exact name in the embedded
            ' layout.
            Return Me.ReportDefinition.Sections("ReportFooterSection19")
        End Get
    End Property

    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ReportFooterSection21() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections("ReportFooterSection21")
        End Get
    End Property

    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ReportFooterSection23() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            ' Section order in the printed report follows the layout, not the order of these
            ' properties.
            Return Me.ReportDefinition.Sections("ReportFooterSection23")
        End Get
    End Property

    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ReportFooterSection25() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections("ReportFooterSection25")
        End Get
    End Property

    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ReportFooterSection27() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            ' Footer properties are independent of one another; reading one does not affect the
            ' others.
            Return Me.ReportDefinition.Sections("ReportFooterSection27")
        End Get
    End Property

    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ReportFooterSection29() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections("ReportFooterSection29")
        End Get
    End Property

    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ReportFooterSection31() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            ' Last of the fifteen footer properties, ending the odd-numbered run 9, 11, ..., 31.
            Return Me.ReportDefinition.Sections("ReportFooterSection31")
        End Get
    End Property
End Class
