Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.ComponentModel
Imports System.Drawing
''' <summary>
''' The toolbox icon comes from report.bmp, embedded next to the ExportOptions type.
''' </summary>
<ToolboxBitmap(GetType(ExportOptions), "report.bmp")> _
Public Class CachedDEVICEIDLOG
    Inherits Component
    Implements ICachedReport
    ''' <summary>
    ''' This always returns Nothing. The note says a customized key also requires changes to the
    ''' ReportSource.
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
    ''' Each call builds a new instance and carries over this component's Site.
    ''' </summary>
    Public Overridable Function CreateReport() As ReportDocument _
    Implements ICachedReport.CreateReport
        Dim rptDoc As DEVICEIDLOG
        rptDoc = New DEVICEIDLOG
        rptDoc.Site = Me.Site
        Return rptDoc
    End Function
    ''' <summary>
    ''' Always True. The setter ignores input, and the next two setters do the same.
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
    ''' The value is the shared DEFAULT_TIMEOUT, common to all cached wrappers.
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
