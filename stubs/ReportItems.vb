' Stand-in for the ReportItems that a report engine hands to its expressions: named items,
' each with a Value. No report engine runs in the example site.
Public Class ReportItems
    Inherits Dictionary(Of String, ReportItem)
End Class

Public Class ReportItem
    Public Property Value As Object
End Class
