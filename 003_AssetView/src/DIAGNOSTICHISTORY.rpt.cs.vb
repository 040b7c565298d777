Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.ComponentModel
Imports System.Drawing
''' <summary>
''' The toolbox icon is report.bmp, taken from beside the ExportOptions type.
''' </summary>
<ToolboxBitmap(GetType(ExportOptions), "report.bmp")> _
Public Class CachedDIAGNOSTICHISTORY
    Inherits Component
    Implements ICachedReport
    ''' <summary>
    ''' Returns Nothing for any request. Per the note, a real key needs the ReportSource customized
    ''' as well.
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
    ''' Each call returns a new instance that shares this component's Site.
    ''' </summary>
    Public Overridable Function CreateReport() As ReportDocument _
    Implements ICachedReport.CreateReport
        Dim rptDoc As DIAGNOSTICHISTORY
        rptDoc = New DIAGNOSTICHISTORY
        rptDoc.Site = Me.Site
        Return rptDoc
    End Function
    ''' <summary>
    ''' Always True. The setter drops assignments, like the two setters that follow.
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
    ''' All wrappers return the same DEFAULT_TIMEOUT constant.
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
