''' <summary>
''' Wraps a Crystal Reports layout in a typed ReportClass. The layout is named by ResourceName, and
''' the read-only section properties expose the nine entries of ReportDefinition.Sections by fixed
''' index. There is no state of its own, so each property read goes straight to the report
''' definition. Sections run from two nested group headers, through one middle section at index 4,
''' to the two group footers in mirrored order, followed by two trailing sections.
''' </summary>
Public Class MAINTENANCEHISTORY
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

#Region " Crystal Reports Designer Generated Code "
    Public Sub New()
        ' No work is done beyond calling the ReportClass base constructor.
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The getter returns a fixed literal and the setter discards its value, so the layout name can
    ''' only be changed by editing this string to match a renamed layout file.
    ''' </summary>
    Public Overrides Property ResourceName() As String
        Get
            Return "MAINTENANCEHISTORY.rpt"
        End Get
        Set(ByVal Value As String)
            'do nothing
        End Set
    End Property

    ''' <summary>
    ''' Some properties list their two attributes in a different order, which changes nothing. All
    ''' of them are hidden from the property grid and from designer serialization. As in the others,
    ''' TSection5 maps to index 0 and TSection1 to index 1.
    ''' </summary>
    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
    System.ComponentModel.BrowsableAttribute(False)> _
    Public ReadOnly Property TSection5() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(0)
        End Get
    End Property

    <System.ComponentModel.BrowsableAttribute(False), _
    System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property TSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(1)
        End Get
    End Property

    ''' <summary>
    ''' GroupHeaderSection1 and GroupHeaderSection2 take indices 2 and 3. Their footers appear in
    ''' reverse order at 6 and 5.
    ''' </summary>
    <System.ComponentModel.BrowsableAttribute(False), _
    System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property GroupHeaderSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(2)
        End Get
    End Property

    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
    System.ComponentModel.BrowsableAttribute(False)> _
    Public ReadOnly Property GroupHeaderSection2() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(3)
        End Get
    End Property

    ''' <summary>
    ''' TSection4 is index 4, the only section between the inner header and the inner footer.
    ''' </summary>
    <System.ComponentModel.BrowsableAttribute(False), _
    System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property TSection4() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(4)
        End Get
    End Property

    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
    System.ComponentModel.BrowsableAttribute(False)> _
    Public ReadOnly Property GroupFooterSection2() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(5)
        End Get
    End Property

    <System.ComponentModel.BrowsableAttribute(False), _
    System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property GroupFooterSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(6)
        End Get
    End Property

    <System.ComponentModel.BrowsableAttribute(False), _
    System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property TSection6() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(7)
        End Get
    End Property


    ''' <summary>
    ''' TSection3 reads index 8, the last one. Since every property is a positional lookup, a layout
    ''' with its sections reordered or with a different count makes these properties return
    ''' different sections.
    ''' </summary>
    <System.ComponentModel.BrowsableAttribute(False), _
    System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property TSection3() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(8)
        End Get
    End Property
#End Region
End Class
