''' <summary>
''' Exposes a Crystal Reports layout as a typed ReportClass. ResourceName names the layout the base
''' class works with, and each read-only property returns one section of ReportDefinition.Sections
''' at a hard-coded position. CachedCONFIGURATIONCHANGES.CreateReport builds instances of this class
''' and passes its Site on to them. The class holds no fields, so every section read is delegated to
''' the report definition at the time of the call. The layout has nine sections with two levels of
''' group header and footer.
''' </summary>
Public Class CONFIGURATIONCHANGES
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

#Region " Crystal Reports Designer Generated Code "
    Public Sub New()
        ' All construction is left to the ReportClass base constructor.
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The setter discards its value and the getter always returns the literal, so the layout name
    ''' is fixed to this string. The string must be kept in step with the layout file's name.
    ''' </summary>
    Public Overrides Property ResourceName() As String
        Get
            Return "CONFIGURATIONCHANGES.rpt"
        End Get
        Set(ByVal Value As String)
            'do nothing
        End Set
    End Property

    ''' <summary>
    ''' The positions are fixed in code: TSection5 is index 0 even though its name carries a 5. The
    ''' attributes keep this and every other section property out of the property grid and out of
    ''' serialized designer code.
    ''' </summary>
    <System.ComponentModel.BrowsableAttribute(False), _
    System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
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
    ''' The two group headers sit at 2 and 3, and their footers mirror them at 6 and 5 around the
    ''' section at index 4. Header 1 pairs with index 6 and header 2 with index 5.
    ''' </summary>
    <System.ComponentModel.BrowsableAttribute(False), _
    System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property GroupHeaderSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(2)
        End Get
    End Property

    <System.ComponentModel.BrowsableAttribute(False), _
    System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property GroupHeaderSection2() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(3)
        End Get
    End Property

    ''' <summary>
    ''' TSection4 is the section between the inner group header and footer, at index 4.
    ''' </summary>
    <System.ComponentModel.BrowsableAttribute(False), _
    System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property TSection4() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(4)
        End Get
    End Property

    <System.ComponentModel.BrowsableAttribute(False), _
    System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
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
    ''' TSection3 reads index 8, the last of the nine. Adding, removing or reordering sections in
    ''' the layout shifts every index here, so these properties have to be updated whenever the
    ''' layout's section order changes.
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
