Imports Excel = Microsoft.Office.Interop.Excel

' Example: the part of a selection that holds data, as OfficeHelperLib's TargetRect finds it.
' Usage: ExcelRect.exe <sheet.csv> <selection address, such as B3:E10>
Module Program

    Function Main(ByVal args As String()) As Integer

        Dim app As New Excel.Application()
        ' A CSV opens as a workbook with one sheet, so its active sheet holds the data.
        Dim sheet As Excel.Worksheet = app.Workbooks.Open(args(0)).ActiveSheet
        Dim selection As Excel.Range
        Try
            ' Range raises a COMException for an address it cannot parse; the message goes to
            ' standard error and the program exits with 1.
            selection = sheet.Range(args(1))
        Catch e As System.Runtime.InteropServices.COMException
            Console.Error.WriteLine(e.Message)
            Return 1
        End Try
        Dim helper As New OfficeHelperLibrary.OfficeHelperLib()
        Dim startRow, startColumn, endRow, endColumn As Double
        Dim errorId As Long

        ' Example: with data in A1:D6 and selection B3:E10 the overlap is B3:D6, so count is 12
        ' and the rectangle is rows 1 to 4, columns 1 to 3, counted within the selection.
        Dim count As Long = helper.TargetRect(app, selection, sheet.UsedRange, startRow, startColumn, endRow, endColumn, errorId)
        Console.WriteLine("count: " & count)
        Console.WriteLine("rectangle: rows " & startRow & " to " & endRow & ", columns " & startColumn & " to " & endColumn)
        Console.WriteLine("error id: " & errorId)
        ' When count is 0 the coordinates stay 0 and there is no first cell to read.
        If count > 0 Then
            Console.WriteLine("first cell: " & helper.GetExcelRange(selection, startRow, startColumn).Value)
        End If
        Return 0

    End Function

End Module
