Imports System.ComponentModel
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared

''' <summary>
''' Exposes ProductAttribute to the report viewer as a cacheable report. The class holds no
''' state, so all instances behave the same. A subclass can override any member to change one
''' setting.
''' </summary>
<ToolboxBitmap(GetType(ExportOptions), "report.bmp")>
Public Class CachedProductAttribute
    Inherits Component
    Implements ICachedReport

    ''' <summary>
    ''' Builds a new ProductAttribute on each call. Whether it is reused is decided by the
    ''' caller's cache, not here.
    ''' </summary>
    Public Overridable Function CreateReport() As ReportDocument Implements ICachedReport.CreateReport
        Dim reportDoc As ProductAttribute = New ProductAttribute
        ' Site is Nothing unless this component was sited, for example by a designer
        ' container.
        reportDoc.Site = Site
        Return reportDoc
    End Function

    ''' <summary>
    ''' The request is not read, so every request gets the same answer.
    ''' </summary>
    Public Overridable Function GetCustomizedCacheKey(request As RequestContext) As String Implements ICachedReport.GetCustomizedCacheKey
        'The key is used as the caching key.
        'Returning NULL (Nothing in VB.NET), or string.Empty indicates to the caching
        'infrastructure that no customized cache key is provided.
        Return Nothing
    End Function

    ''' <summary>
    ''' The getter always returns True. A value passed to the setter is discarded.
    ''' </summary>
    Public Overridable Property IsCacheable() As Boolean Implements ICachedReport.IsCacheable
        Get
            'You should return True to indicate that this Report should be cached.
            'Returning False result in the report being rebuilt each time.
            Return True
        End Get
        Set(value As Boolean) 'the set is not called.
        End Set
    End Property

    Public Overridable Property ShareDBLogonInfo() As Boolean Implements ICachedReport.ShareDBLogonInfo
        Get
            'CRVS will discard the saved logon credentials after loading
            'the report instead of persisting them with the report.
            Return False
        End Get
        Set(value As Boolean) 'the set is not called.
        End Set
    End Property

    ''' <summary>
    ''' A subclass must override this getter for a different timeout, because the setter stores
    ''' nothing.
    ''' </summary>
    Public Overridable Property CacheTimeOut() As TimeSpan Implements ICachedReport.CacheTimeOut
        Get
            'The property tells CRVS how long the Report should be cached.
            Return CachedReportConstants.DEFAULT_TIMEOUT
        End Get
        Set(value As TimeSpan) 'the set is not called.
        End Set
    End Property
End Class

''' <summary>
''' Same settings as CachedProductAttribute, but for ProductLinkReport.
''' </summary>
<ToolboxBitmap(GetType(ExportOptions), "report.bmp")>
Public Class CachedProductLinkReport
    Inherits Component
    Implements ICachedReport


    Public Overridable Function CreateReport() As ReportDocument Implements ICachedReport.CreateReport
        Dim reportDoc As ProductLinkReport = New ProductLinkReport()
        ' Site is Nothing unless this component was sited.
        reportDoc.Site = Site
        Return reportDoc
    End Function

    Public Overridable Function GetCustomizedCacheKey(request As RequestContext) As String Implements ICachedReport.GetCustomizedCacheKey
        'The key is used as the caching key.
        'Returning NULL (Nothing in VB.NET), or string.Empty indicates to the caching
        'infrastructure that no customized cache key is provided.
        Return Nothing
    End Function

    Public Overridable Property IsCacheable() As Boolean Implements ICachedReport.IsCacheable
        Get
            'You should return True to indicate that this Report should be cached.
            'Returning False result in the report being rebuilt each time.
            Return True
        End Get
        Set(value As Boolean) 'the set is not called.
        End Set
    End Property

    Public Overridable Property ShareDBLogonInfo() As Boolean Implements ICachedReport.ShareDBLogonInfo
        Get
            'CRVS will discard the saved logon credentials after loading
            'the report instead of persisting them with the report.
            Return False
        End Get
        Set(value As Boolean) 'the set is not called.
        End Set
    End Property

    Public Overridable Property CacheTimeOut() As TimeSpan Implements ICachedReport.CacheTimeOut
        Get
            'The property tells CRVS how long the Report should be cached.
            Return CachedReportConstants.DEFAULT_TIMEOUT
        End Get
        Set(value As TimeSpan) 'the set is not called.
        End Set
    End Property
End Class
