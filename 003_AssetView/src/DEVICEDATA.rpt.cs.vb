Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.ComponentModel
Imports System.Drawing
''' <summary>
''' The toolbox image is the report.bmp resource located beside the ExportOptions type.
''' </summary>
<ToolboxBitmap(GetType(ExportOptions), "report.bmp")> _
Public Class CachedDEVICEDATA
    Inherits Component
    Implements ICachedReport
    ''' <summary>
    ''' Returns Nothing regardless of the request. Per the note, using a key requires further
    ''' ReportSource customization.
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
    ''' Each call returns a fresh instance, so callers do not share report state. Site is copied
    ''' from this component.
    ''' </summary>
    Public Overridable Function CreateReport() As ReportDocument _
    Implements ICachedReport.CreateReport
        Dim rptDoc As DEVICEDATA
        rptDoc = New DEVICEDATA
        rptDoc.Site = Me.Site
        Return rptDoc
    End Function
    ''' <summary>
    ''' Fixed at True. The setter ignores its value, as do the setters of the next two properties.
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
    ''' Every wrapper shares the one DEFAULT_TIMEOUT constant.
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
