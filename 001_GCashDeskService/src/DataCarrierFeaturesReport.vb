''' <summary>
''' Binds the Crystal Reports engine to the layout embedded as
''' GCashDeskService.DataCarrierFeaturesReport.rpt and exposes six of its sections as typed
''' read-only properties. Each section property looks its section up in ReportDefinition by a name
''' string on every read, so renaming a section in the .rpt layout means changing the matching
''' string here. The overridden setters discard any value, keeping the resource names and
''' NewGenerator fixed.
''' </summary>
Public Class DataCarrierFeaturesReport
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Short file name of the layout; FullResourceName prefixes GCashDeskService. to this same file
    ''' name.
    ''' </summary>
    Public Overrides Property ResourceName() As String
        Get
            Return "DataCarrierFeaturesReport.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    ''' <summary>
    ''' Fixed at True; an assignment is ignored.
    ''' </summary>
    Public Overrides Property NewGenerator() As Boolean
        Get
            Return True
        End Get
        Set(ByVal value As Boolean)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "GCashDeskService.DataCarrierFeaturesReport.rpt"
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
    ''' Browsable(False) and Hidden keep this property out of the designer's property grid and out
    ''' of generated designer code, as on every section property here.
    ''' </summary>
    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ReportHeaderSection5() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections("ReportHeaderSection5")
        End Get
    End Property

    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property OwnerSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            ' Owner sections are fetched the same way as the header sections; the string must
            ' match the section name in the layout exactly.
            Return Me.ReportDefinition.Sections("OwnerSection1")
        End Get
    End Property

    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property OwnerSection3() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections("OwnerSection3")
        End Get
    End Property

    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property GroupHeaderSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections("GroupHeaderSection1")
        End Get
    End Property

    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property DetailSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            ' The detail section is the one Crystal Reports repeats for each record of the report
            ' data.
            Return Me.ReportDefinition.Sections("DetailSection1")
        End Get
    End Property
End Class
