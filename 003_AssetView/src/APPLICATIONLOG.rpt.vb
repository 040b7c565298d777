''' <summary>
''' Wraps a Crystal Reports layout as a typed report class. The inherited ReportClass machinery is
''' pointed at the layout through ResourceName. Each read-only section property returns one entry of
''' ReportDefinition.Sections at a fixed position, so callers can reach a section by name instead of
''' by index. CachedAPPLICATIONLOG.CreateReport creates instances of this class and copies its own
''' Site onto each one. No state is kept here, and every property read goes back to the report
''' definition.
''' </summary>
Public Class APPLICATIONLOG
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

#Region " Crystal Reports Designer Generated Code "
    Public Sub New()
        ' There is no setup of its own here; all construction is left to the ReportClass base.
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The getter always returns the same literal, so this name cannot be changed at run time. If
    ''' the layout file is renamed, this string must change with it.
    ''' </summary>
    Public Overrides Property ResourceName() As String
        Get
            Return "APPLICATIONLOG.rpt"
        End Get
        Set(ByVal Value As String)
            'do nothing
        End Set
    End Property

    ''' <summary>
    ''' The number in a section property's name does not match its position: TSection5 reads index 0
    ''' and TSection1 reads index 1. The two attributes hide every section property from the
    ''' property grid and from designer code serialization.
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
    ''' Sections are read purely by position, so reordering or adding sections in the layout changes
    ''' what each property returns. This layout has seven sections, indices 0 to 6, with one group
    ''' header at 2 and its footer at 4.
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
    Public ReadOnly Property TSection4() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(3)
        End Get
    End Property

    <System.ComponentModel.BrowsableAttribute(False), _
    System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property GroupFooterSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(4)
        End Get
    End Property

    <System.ComponentModel.BrowsableAttribute(False), _
    System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property TSection6() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(5)
        End Get
    End Property

    ''' <summary>
    ''' TSection3 takes the last index, 6, and stays the last section only while the layout keeps
    ''' exactly seven sections.
    ''' </summary>
    <System.ComponentModel.BrowsableAttribute(False), _
    System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property TSection3() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(6)
        End Get
    End Property
#End Region
End Class
