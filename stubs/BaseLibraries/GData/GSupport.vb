' Stand-in for the maker's GData library: supports (the media tickets are issued on), the
' printers and paper sources they are printed with (GPrintSupport), the readers that read them
' (GViewSupport), and the printing formats whose templates are filled from the print context.
Imports System.Collections.Generic
Imports System.Linq
Imports System.Text.RegularExpressions
Imports GBasic
Imports GData.GDeclaration
Imports GDevice.GDeclaration

Namespace GData

    Public Class GSupport
        Inherits GDataRecord
        Public CompanyCode As New GBString
        Public Code As New GBString
        Public Label As New GBString
        Public Duplicate As New GBBoolean
        ''' <summary>
        ''' The ticket sold with the support (a deposit), if any.
        ''' </summary>
        Public Ticket_CompanyCode As New GBString
        Public Ticket_Code As New GBString
        Public Ticket_MinUnit As New GBInteger

        Public Function Find(ByVal companyCode As Object, ByVal code As Object) As Boolean
            Return FindBy("CompanyCode", companyCode, "Code", code)
        End Function
    End Class

    ''' <summary>
    ''' The tray or source of a printer or reader, and the kind of media it holds.
    ''' </summary>
    Public Class GPrinterSource
        Public Value As EPaperSource
        Public MediaType As MediaTypeEnum

        Public Sub New()
        End Sub

        Public Sub New(ByVal value As EPaperSource, ByVal mediaType As MediaTypeEnum)
            Me.Value = value
            Me.MediaType = mediaType
        End Sub
    End Class

    ''' <summary>
    ''' A support issued (or cancelled ...) on a printer: one row a support and support type.
    ''' </summary>
    Public Class GPrintSupport
        Inherits GDataRecord
        Public CompanyCode As New GBString
        Public Support_Code As New GBString
        Public SupportType As SupportTypeEnum
        Public Printer_Code As String = ""
        Public PaperSource As EPaperSource
        Public MediaType As MediaTypeEnum

        Private _support As GSupport
        Private _printer As GDevice.GPrinter
        Private _printerSource As GPrinterSource

        Public Sub New()
        End Sub

        Public Sub New(ByVal support As GSupport, ByVal printer As GDevice.GPrinter, ByVal printerSource As GPrinterSource)
            _support = support
            _printer = printer
            _printerSource = printerSource
        End Sub

        Public ReadOnly Property Support As GSupport
            Get
                If _support Is Nothing Then
                    _support = New GSupport
                    _support.Find(CompanyCode, Support_Code)
                End If
                Return _support
            End Get
        End Property

        Public ReadOnly Property Printer As GDevice.GPrinter
            Get
                If _printer Is Nothing Then _printer = GPrintSupport.PrinterOf(Printer_Code)
                Return _printer
            End Get
        End Property

        Public ReadOnly Property PrinterSource As GPrinterSource
            Get
                If _printerSource Is Nothing Then _printerSource = New GPrinterSource(PaperSource, MediaType)
                Return _printerSource
            End Get
        End Property

        ''' <summary>
        ''' The device library's printer of a local printer code; Nothing when the code is no number.
        ''' </summary>
        Friend Shared Function PrinterOf(ByVal localCode As String) As GDevice.GPrinter
            Dim code As Short
            If Not Short.TryParse(localCode, code) Then Return Nothing
            Return GDevice.GPrinter.GetPrinter(code)
        End Function

        ''' <summary>
        ''' The print support of a support for a support type; Nothing, with the error set, when
        ''' the support cannot be printed so.
        ''' </summary>
        Public Shared Function FindValidPrintSupport(ByVal companyCode As Object, ByVal code As Object, ByVal supportType As SupportTypeEnum) As GPrintSupport
            Dim result As New GPrintSupport
            If Not result.FindBy("CompanyCode", companyCode, "Support_Code", code, "SupportType", supportType) Then Return Nothing
            If Not result.Support.IsStored Then Return Nothing
            Return result
        End Function

        Public Shared Function FindValidPrintSupport(ByVal support As GCodeAndCompany, ByVal supportType As SupportTypeEnum) As GPrintSupport
            Return FindValidPrintSupport(support.CompanyCode, support.Code, supportType)
        End Function

        ''' <summary>
        ''' Every print support of a support type.
        ''' </summary>
        Public Shared Function GetSupports(ByVal supportType As SupportTypeEnum) As List(Of GPrintSupport)
            Return New GPrintSupport().AllBy(Of GPrintSupport)("SupportType", supportType)
        End Function
    End Class

    Public Class GReaderType
        Public Code As EReaderType
    End Class

    ''' <summary>
    ''' A reader (one row a reader code), with the printer it writes with. ReaderDriver is the
    ''' driver of the card reader (the reader stand-in of GDriverFactory).
    ''' </summary>
    Public Class GReader
        Inherits GDataRecord
        Private Shared ReadOnly _readers As New Dictionary(Of String, GReader)

        Public Code As String = ""
        Public Type As EReaderType
        Public Printer_Code As String = ""
        Public ReaderDriver As Object = GDriverFactory.GReaderFactory.Reader

        Private _printer As GDevice.GPrinter

        Public ReadOnly Property ReaderType As GReaderType
            Get
                Return New GReaderType With {.Code = Type}
            End Get
        End Property

        Public ReadOnly Property Printer As GDevice.GPrinter
            Get
                If _printer Is Nothing Then _printer = GPrintSupport.PrinterOf(Printer_Code)
                Return _printer
            End Get
        End Property

        ''' <summary>
        ''' The one instance of a reader; Nothing when the store has none with that code.
        ''' </summary>
        Public Shared Function GetReader(ByVal code As String) As GReader
            SyncLock _readers
                Dim reader As GReader = Nothing
                If Not _readers.TryGetValue(code, reader) Then
                    reader = New GReader
                    If Not reader.FindBy("Code", code) Then Return Nothing
                    _readers(code) = reader
                End If
                Return reader
            End SyncLock
        End Function
    End Class

    ''' <summary>
    ''' A support read on a reader to view the permissions it carries.
    ''' </summary>
    Public Class GViewSupport
        Inherits GDataRecord
        Public CompanyCode As New GBString
        Public Support_Code As New GBString
        Public Reader_Code As String = ""
        Public PaperSource As EPaperSource
        Public MediaType As MediaTypeEnum

        Private _support As GSupport

        Public ReadOnly Property Support As GSupport
            Get
                If _support Is Nothing Then
                    _support = New GSupport
                    _support.Find(CompanyCode, Support_Code)
                End If
                Return _support
            End Get
        End Property

        Public ReadOnly Property Reader As GReader
            Get
                Return GReader.GetReader(Reader_Code)
            End Get
        End Property

        Public ReadOnly Property ReaderSource As GPrinterSource
            Get
                Return New GPrinterSource(PaperSource, MediaType)
            End Get
        End Property

        ''' <summary>
        ''' The view support of a support; Nothing, with the error set, when there is none or its
        ''' reader is unknown.
        ''' </summary>
        Public Shared Function GetViewSupport(ByVal support As GCodeAndCompany) As GViewSupport
            Dim result As New GViewSupport
            If Not result.FindBy("CompanyCode", support.CompanyCode, "Support_Code", support.Code) Then Return Nothing
            If result.Reader Is Nothing Then Return Nothing
            Return result
        End Function

        Public Shared ReadOnly Property ViewPermissionSupports As List(Of GViewSupport)
            Get
                Return New GViewSupport().AllBy(Of GViewSupport)()
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A printing format: a template whose {Name} fields are the print context of GGData
    ''' (TicketToEdit.Label, NumTicketToEdit, PriceToEdit ...).
    ''' </summary>
    Public Class GPrintingFormat
        Inherits GDataRecord
        Public CompanyCode As New GBString
        Public Code As New GBString
        Public Label As New GBString
        Public Template As String = ""

        Private _editedText As String = ""

        ''' <summary>
        ''' The template filled by the last PrepareToEdit.
        ''' </summary>
        Public ReadOnly Property EditedText As String
            Get
                Return _editedText
            End Get
        End Property

        Public Function Find(ByVal companyCode As Object, ByVal code As Object) As Boolean
            Return FindBy("CompanyCode", companyCode, "Code", code)
        End Function

        ''' <summary>
        ''' Fills the template from the print context and hands the text to the request, which is
        ''' then queued for its printer (not for a preview).
        ''' </summary>
        Public Function PrepareToEdit(ByVal request As GDevice.GRequest, ByVal preview As Boolean) As Boolean
            Dim gd = New GDGlobal().GD
            _editedText = Regex.Replace(Template, "\{([\w\.]+)\}", Function(m) FieldText(gd, m.Groups(1).Value))
            request.EditedText = _editedText
            Return preview OrElse request.AddNew()
        End Function

        Private Shared Function FieldText(ByVal target As Object, ByVal path As String) As String
            For Each name In path.Split("."c)
                If target Is Nothing Then Return ""
                Dim member = target.GetType().GetMember(name)
                If member.Length = 0 Then Return ""
                If TypeOf member(0) Is Reflection.FieldInfo Then
                    target = DirectCast(member(0), Reflection.FieldInfo).GetValue(target)
                ElseIf TypeOf member(0) Is Reflection.PropertyInfo Then
                    target = DirectCast(member(0), Reflection.PropertyInfo).GetValue(target, Nothing)
                Else
                    Return ""
                End If
            Next
            Return If(GStore.ToText(target), "")
        End Function
    End Class

    ''' <summary>
    ''' Which printing format prints a support on a printer type, for a kind of print (sale,
    ''' cancel, duplicate), optionally only for a ticket and a price group (empty: any).
    ''' </summary>
    Public Class GPrintingFormatLink
        Inherits GDataRecord
        Public CompanyCode As New GBString
        Public Support_Code As New GBString
        Public PrinterType_Code As String = ""
        Public PFType As EPFType
        Public PriceGroup_Code As New GBString
        Public Ticket_CompanyCode As New GBString
        Public Ticket_Code As New GBString
        Public PrintingFormat_CompanyCode As New GBString
        Public PrintingFormat_Code As New GBString

        ''' <summary>
        ''' The printing format of the best link: one for the ticket and price group before one
        ''' for the ticket, before one for the support alone.
        ''' </summary>
        Friend Shared Function FindFormat(ByVal companyCode As Object, ByVal supportCode As Object, ByVal printerType As Object, ByVal pfType As EPFType,
                                          ByVal priceGroupCode As Object, ByVal ticket As GTicket, ByRef format As GPrintingFormat) As Boolean
            If format Is Nothing Then format = New GPrintingFormat
            Dim links = New GPrintingFormatLink().AllBy(Of GPrintingFormatLink)("CompanyCode", companyCode, "Support_Code", supportCode, "PrinterType_Code", printerType, "PFType", pfType)
            Dim pg = Txt(priceGroupCode)
            Dim best = links.Where(Function(l) (l.PriceGroup_Code.Value = "" OrElse l.PriceGroup_Code.Value = pg) AndAlso
                                       (l.Ticket_Code.Value = "" OrElse (ticket IsNot Nothing AndAlso l.Ticket_Code.Value = ticket.Code.Value AndAlso l.Ticket_CompanyCode.Value = ticket.CompanyCode.Value))).
                             OrderByDescending(Function(l) If(l.Ticket_Code.Value = "", 0, 2) + If(l.PriceGroup_Code.Value = "", 0, 1)).FirstOrDefault()
            If best Is Nothing Then Return NotFound("PrintingFormat " & Txt(supportCode) & " " & Txt(printerType) & " " & pfType.ToString())
            Return format.Find(best.PrintingFormat_CompanyCode, best.PrintingFormat_Code)
        End Function
    End Class

    Partial Public Class GGData

        Public Function FindSupport(ByVal companyCode As Object, ByVal code As Object, ByRef support As GSupport) As Boolean
            If support Is Nothing Then support = New GSupport
            Return support.Find(companyCode, code)
        End Function

        Public Function FindPrintingFormat(ByVal companyCode As Object, ByVal code As Object, ByRef format As GPrintingFormat) As Boolean
            If format Is Nothing Then format = New GPrintingFormat
            Return format.Find(companyCode, code)
        End Function

    End Class

End Namespace
