' Stand-in for the CrystalDecisions report engine (a renderer, not rebuilt): only the types the
' report classes use. A report loads its layout from the embedded resource that ResourceName names
' in the report class's own assembly; the layout is plain text with one section name per line (lines starting with # are comments),
' and ReportDefinition.Sections are those sections, in order.
Namespace CrystalDecisions.CrystalReports.Engine

    Public Class Section
        Public ReadOnly Name As String

        Public Sub New(ByVal Name As String)
            Me.Name = Name
        End Sub
    End Class

    Public Class ReportDefinition
        Public ReadOnly Sections As New System.Collections.Generic.List(Of Section)
    End Class

    Public Class ReportDocument
        Inherits System.ComponentModel.Component

        Private m_Definition As ReportDefinition

        Public Overridable Property ResourceName() As String

        Public ReadOnly Property ReportDefinition() As ReportDefinition
            Get
                If m_Definition Is Nothing Then
                    Dim oStream As System.IO.Stream = Me.GetType().Assembly.GetManifestResourceStream(ResourceName)
                    If oStream Is Nothing Then Throw New System.IO.FileNotFoundException("Load report failed: " & ResourceName)
                    m_Definition = New ReportDefinition
                    Using reader As New System.IO.StreamReader(oStream)
                        Do While reader.Peek() >= 0
                            Dim linha As String = reader.ReadLine().Trim()
                            If linha <> "" And Not linha.StartsWith("#") Then m_Definition.Sections.Add(New Section(linha))
                        Loop
                    End Using
                End If
                Return m_Definition
            End Get
        End Property
    End Class

    Public Class ReportClass
        Inherits ReportDocument
    End Class

End Namespace

Namespace CrystalDecisions.Shared

    Public Class RequestContext
    End Class

    Public Class ExportOptions
    End Class

End Namespace

Namespace CrystalDecisions.ReportSource

    Public Interface ICachedReport
        Function GetCustomizedCacheKey(ByVal request As CrystalDecisions.Shared.RequestContext) As String
        Function CreateReport() As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Property IsCacheable() As Boolean
        Property ShareDBLogonInfo() As Boolean
        Property CacheTimeOut() As TimeSpan
    End Interface

    Public Class CachedReportConstants
        Public Shared ReadOnly DEFAULT_TIMEOUT As TimeSpan = TimeSpan.FromHours(6)
    End Class

End Namespace
