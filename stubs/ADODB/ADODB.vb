' Stand-in for the ADODB type library: only the Recordset type with the members the schedule views
' read. On Mono the recordset would come from Server.CreateObject, which refuses COM, so no
' instance is ever filled here.
Namespace ADODB

    Public Class Recordset
        Public BOF As Boolean = True
        Public EOF As Boolean = True
    End Class

End Namespace
