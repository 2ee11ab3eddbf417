''' <summary>
''' Binds the Crystal Reports engine to the layout embedded as
''' GCashDeskService.DataCarrierSaleOperationsReport.rpt and exposes nine of its sections as typed
''' read-only properties. Each property resolves its section by name through
''' ReportDefinition.Sections on every read, so the strings must follow any renaming of sections in
''' the layout. The resource overrides ignore assignments.
''' </summary>
Public Class DataCarrierSaleOperationsReport
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Short file name of the layout; FullResourceName adds the GCashDeskService. prefix to the
    ''' same name.
    ''' </summary>
    Public Overrides Property ResourceName() As String
        Get
            Return "DataCarrierSaleOperationsReport.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    ''' <summary>
    ''' Fixed at True; the setter discards its value.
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
    ''' Manifest name the layout is loaded from; it must match the embedded resource name in the
    ''' assembly.
    ''' </summary>
    Public Overrides Property FullResourceName() As String
        Get
            Return "GCashDeskService.DataCarrierSaleOperationsReport.rpt"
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
    Public ReadOnly Property ReportHeaderSection2() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections("ReportHeaderSection2")
        End Get
    End Property

    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ReportHeaderSection4() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            ' Header numbering goes 2, then 4 through 10 without gaps; ReportHeaderSection3 has no
            ' property.
            Return Me.ReportDefinition.Sections("ReportHeaderSection4")
        End Get
    End Property

    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ReportHeaderSection5() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections("ReportHeaderSection5")
        End Get
    End Property

    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ReportHeaderSection6() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            ' Like the other section properties, it is hidden from the designer's property grid
            ' and from serialized designer code by its two attributes.
            Return Me.ReportDefinition.Sections("ReportHeaderSection6")
        End Get
    End Property

    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ReportHeaderSection7() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections("ReportHeaderSection7")
        End Get
    End Property

    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ReportHeaderSection8() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            ' The returned Section gives access to its SectionFormat and ReportObjects.
            Return Me.ReportDefinition.Sections("ReportHeaderSection8")
        End Get
    End Property

    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ReportHeaderSection9() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections("ReportHeaderSection9")
        End Get
    End Property

    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ReportHeaderSection10() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            ' Last of the eight report header properties in this class.
            Return Me.ReportDefinition.Sections("ReportHeaderSection10")
        End Get
    End Property

    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Section2() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            ' Unlike the other properties, this name carries no header or footer prefix; the
            ' lookup uses the plain name Section2 exactly as it stands.
            Return Me.ReportDefinition.Sections("Section2")
        End Get
    End Property
End Class
