Imports CrystalDecisions.CrystalReports.Engine

Public Class ReportTests

    ' The layouts name each section after the typed property that indexes it, so every property
    ' must return the section that carries its own name, and no section is left over.
    Private Shared Sub AssertSectionsFollowLayout(ByVal report As ReportDocument)
        ' The typed sections are found by reflection: every public property whose type is Section.
        Dim props = report.GetType().GetProperties().Where(Function(p) p.PropertyType Is GetType(Section)).ToList()
        ' Equal counts mean no section in the layout lacks a property.
        Assert.Equal(props.Count, report.ReportDefinition.Sections.Count)
        For Each p In props
            Assert.Equal(p.Name, CType(p.GetValue(report), Section).Name)
        Next
    End Sub

    ''' <summary>
    ''' Each ICachedReport must build a new ReportDocument on every CreateReport call, never hand
    ''' back the previous one.
    ''' </summary>
    <Fact> Public Sub CachedReportsCreateANewReportWithItsLayoutEachCall()
        Dim cached() As CrystalDecisions.ReportSource.ICachedReport = {New AssetView.CachedAPPLICATIONLOG, New AssetView.CachedCONFIGURATIONCHANGES, New AssetView.CachedDEVICEDATA, New AssetView.CachedDEVICEIDLOG, New AssetView.CachedDIAGNOSTICHISTORY}
        For Each c In cached
            Dim primeiro As ReportDocument = c.CreateReport()
            Assert.NotSame(primeiro, c.CreateReport())
            AssertSectionsFollowLayout(primeiro)
        Next
    End Sub

    <Fact> Public Sub EachReportLoadsItsOwnLayout()
        Dim reports() As ReportClass = {New AssetView.APPLICATIONLOG, New AssetView.CONFIGURATIONCHANGES, New AssetView.DEVICEDATA, New AssetView.DEVICEIDLOG, New AssetView.DIAGNOSTICHISTORY, New AssetView.MAINTENANCEHISTORY}
        For Each r In reports
            ' Each report's ResourceName must be its own class name plus ".rpt".
            Assert.Equal(r.GetType().Name & ".rpt", r.ResourceName)
            AssertSectionsFollowLayout(r)
        Next
        ' The APPLICATIONLOG layout has seven sections.
        Assert.Equal(7, reports(0).ReportDefinition.Sections.Count)
    End Sub
End Class
