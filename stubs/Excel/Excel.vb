' Stand-in for Microsoft.Office.Interop.Excel: the interfaces and members that the Excel export compiles against.
' Excel itself is not here and COM does not exist under Mono, so nothing implements them. Not the vendor's code.
Namespace Microsoft.Office.Interop.Excel
    Public Interface Application
        ReadOnly Property Workbooks As Workbooks
        Property Visible As Boolean
    End Interface

    Public Interface Workbooks
        Function Add(Optional ByVal Template As Object = Nothing) As Workbook
    End Interface

    Public Interface Workbook
        ReadOnly Property Worksheets As Sheets
    End Interface

    Public Interface Sheets
        Default ReadOnly Property Item(ByVal Index As Object) As Object
    End Interface

    Public Interface Worksheet
        ReadOnly Property Range(ByVal Cell1 As Object) As Range
        Sub Paste()
    End Interface

    Public Interface Range
        Function [Select]() As Object
    End Interface
End Namespace
