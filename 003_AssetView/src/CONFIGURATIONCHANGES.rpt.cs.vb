Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.ComponentModel
Imports System.Drawing
''' <summary>
''' The toolbox icon is the report.bmp resource embedded next to the ExportOptions type.
''' </summary>
<ToolboxBitmap(GetType(ExportOptions), "report.bmp")> _
Public Class CachedCONFIGURATIONCHANGES
    Inherits Component
    Implements ICachedReport
    ''' <summary>
    ''' Returns Nothing for every request. The note below says a real key also needs the
    ''' ReportSource customized.
    ''' </summary>
    Public Overridable Function GetCustomizedCacheKey( _
    ByVal request As RequestContext) As String _
    Implements ICachedReport.GetCustomizedCacheKey
        Dim key As String = Nothing

        'The key is used to uniquely identify a
        'report instance in the cache.
        'Do not consider parameter fields
        'in your customized cache key.

        '*******Note - using this method requires additional
        '*******customization of the ReportSource Object

        Return key


    End Function
    ''' <summary>
    ''' Each call creates a separate report instance that shares this component's Site.
    ''' </summary>
    Public Overridable Function CreateReport() As ReportDocument _
    Implements ICachedReport.CreateReport
        Dim rptDoc As CONFIGURATIONCHANGES
        rptDoc = New CONFIGURATIONCHANGES
        rptDoc.Site = Me.Site
        Return rptDoc
    End Function
    ''' <summary>
    ''' Always True. The setter drops assigned values, and so do the two setters below.
    ''' </summary>
    Public Overridable Property IsCacheable() As Boolean _
    Implements ICachedReport.IsCacheable
        Get
            Return True
        End Get
        Set(ByVal Value As Boolean)
            'Do not modify
        End Set
    End Property
    Public Overridable Property ShareDBLogonInfo() As Boolean _
    Implements ICachedReport.ShareDBLogonInfo
        Get
            Return False
        End Get
        Set(ByVal Value As Boolean)
            'Do not modify
        End Set
    End Property
    ''' <summary>
    ''' Uses the shared DEFAULT_TIMEOUT, so all wrappers expire on the same schedule.
    ''' </summary>
    Public Overridable Property CacheTimeOut() As System.TimeSpan _
    Implements ICachedReport.CacheTimeOut
        Get
            Return CachedReportConstants.DEFAULT_TIMEOUT
        End Get
        Set(ByVal Value As System.TimeSpan)
            'Do not modify
        End Set
    End Property
End Class
