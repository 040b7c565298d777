''' <summary>
''' Makes a Crystal Reports layout usable as a typed ReportClass. ResourceName names the layout, and
''' each section property indexes ReportDefinition.Sections at a constant position from 0 to 8.
''' CachedDEVICEIDLOG.CreateReport constructs instances of this class and hands its Site to each
''' one. No state is held, so every property read is resolved against the report definition when it
''' is called. Nine sections are exposed, arranged as two nested group levels around a single
''' section at index 4.
''' </summary>
Public Class DEVICEIDLOG
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

#Region " Crystal Reports Designer Generated Code "
    Public Sub New()
        ' Construction is left entirely to the ReportClass base.
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The getter always yields this literal and the setter ignores its value, so the layout name
    ''' is fixed in code. It has to match the layout file's name.
    ''' </summary>
    Public Overrides Property ResourceName() As String
        Get
            Return "DEVICEIDLOG.rpt"
        End Get
        Set(ByVal Value As String)
            'do nothing
        End Set
    End Property

    ''' <summary>
    ''' The digit in a section property's name is not its index: TSection5 is position 0 and
    ''' TSection1 is position 1. The attributes hide every section property from the property grid
    ''' and keep it out of generated designer code.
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
    ''' Headers at 2 and 3 are mirrored by footers at 6 and 5. GroupHeaderSection2 at 3 and
    ''' GroupFooterSection2 at 5 enclose TSection4 at 4.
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

    ''' <summary>
    ''' The two trailing sections are TSection6 at 7 and TSection3 at 8.
    ''' </summary>
    <System.ComponentModel.BrowsableAttribute(False), _
    System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property TSection6() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(7)
        End Get
    End Property

    ''' <summary>
    ''' These indices are only correct while the layout keeps exactly this nine-section order; any
    ''' added, removed or reordered section shifts every property onto a different section.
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
