''' <summary>
''' Presents a Crystal Reports layout as a typed ReportClass. ResourceName names the layout, and
''' nine read-only properties each fetch one entry of ReportDefinition.Sections at a fixed index.
''' CachedDIAGNOSTICHISTORY.CreateReport creates instances of this class and copies its Site onto
''' each. The class has no fields; every section property reads the report definition again on each
''' call. The section order is two group headers, a middle section, then two group footers in
''' reverse.
''' </summary>
Public Class DIAGNOSTICHISTORY
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

#Region " Crystal Reports Designer Generated Code "
    Public Sub New()
        ' The ReportClass base constructor does all the setup.
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Assignments are ignored and the getter returns a constant, so the layout name stays fixed.
    ''' It must be kept equal to the layout file's name.
    ''' </summary>
    Public Overrides Property ResourceName() As String
        Get
            Return "DIAGNOSTICHISTORY.rpt"
        End Get
        Set(ByVal Value As String)
            'do nothing
        End Set
    End Property

    ''' <summary>
    ''' The attribute order differs between some properties here, but the order in which attributes
    ''' are listed has no effect. Each property is still hidden from the property grid and from
    ''' designer serialization. TSection5 reads index 0 despite its name.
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
    ''' The group headers occupy 2 and 3 and the footers 6 and 5. GroupHeaderSection1 at 2 therefore
    ''' pairs with GroupFooterSection1 at 6.
    ''' </summary>
    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
    System.ComponentModel.BrowsableAttribute(False)> _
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
    ''' TSection4 sits at 4, between the inner group header at 3 and the inner group footer at 5.
    ''' </summary>
    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
    System.ComponentModel.BrowsableAttribute(False)> _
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
    ''' TSection3 is the last section at index 8. The section indices are hard-coded, so every
    ''' property has to be reviewed whenever the layout's sections are reordered, added or removed.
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
