Imports Microsoft.Office.Core
Imports Microsoft.Office.StandIn
Imports Excel = Microsoft.Office.Interop.Excel
Imports PowerPoint = Microsoft.Office.Interop.PowerPoint
Imports Word = Microsoft.Office.Interop.Word
Imports Xunit

''' <summary>
''' Each test builds its workbook, document or slides in code and checks one OfficeHelperLib result.
''' </summary>
Public Class OfficeHelperLibTests

    Private ReadOnly helper As New OfficeHelperLib()

    <Fact>
    Public Sub AdjustRangeString_GivesTextAndOneStyleCodePerCharacter()
        Dim doc As New Word.Document()
        doc.Store.Append("a", New CharFormat())
        doc.Store.Append("b" & vbCr, New CharFormat With {.Bold = -1})
        doc.Store.Append("c", New CharFormat With {.Italic = -1})
        doc.Store.Append("d", New CharFormat With {.Bold = -1, .Italic = -1})
        doc.Store.Append(ChrW(11) & vbTab & ChrW(1) & ChrW(5) & "e", New CharFormat())
        Dim text As String = Nothing
        Dim codes As String = Nothing

        helper.AdjustRangeString(New Word.Range(doc, 0, doc.Store.Text.Length), text, codes)

        ' A carriage return and character 11 both become CR LF, the tab becomes a space, and
        ' characters 1 and 5 are dropped.
        Assert.Equal("ab" & vbCrLf & "cd" & vbCrLf & " e", text)
        ' There is one letter per output character: A plain, B bold, C italic, D both. Each added
        ' LF takes the code of the break it follows, so "b", CR and LF read BBB, and dropped
        ' characters leave no code.
        Assert.Equal("ABBBCDAAAA", codes)
    End Sub

    ''' <summary>
    ''' Each argument becomes one comma-separated line of a temporary file, and so one row of cells.
    ''' </summary>
    Private Function Sheet(ParamArray rows As String()) As Excel.Worksheet
        Dim path As String = IO.Path.GetTempFileName()
        IO.File.WriteAllLines(path, rows)
        Return New Excel.Application().Workbooks.Open(path).ActiveSheet
    End Function

    ' TargetRect on a selection: the count and the rectangle relative to the selection, or the error id.
    Private Function Rect(ByVal ws As Excel.Worksheet, ByVal address As String) As String
        Dim startRow, startColumn, endRow, endColumn As Double
        Dim errorId As Long
        ' UsedRange gives the block that holds data, and TargetRect intersects it with the
        ' selection.
        Dim count As Long = helper.TargetRect(New Excel.Application(), ws.Range(address), ws.UsedRange, startRow, startColumn, endRow, endColumn, errorId)
        Return count & ": " & startRow & "," & startColumn & "-" & endRow & "," & endColumn & " error " & errorId
    End Function

    <Fact>
    Public Sub TargetRect_GivesTheOverlapOfSelectionAndUsedRange()
        Dim ws As Excel.Worksheet = Sheet("a,b,c,d", "1,2,3,4", "5,6,7,8", "9,10,11,12", "13,14,15,16", "17,18,19,20")
        ' Data fills A1:D6, and B3:E10 meets it in B3:D6, which is four rows by three columns.
        Assert.Equal("12: 1,1-4,3 error 0", Rect(ws, "B3:E10"))
        ' Whole rows 2 to 4 meet the data in A2:D4, which is three rows by four columns.
        Assert.Equal("12: 1,1-3,4 error 0", Rect(ws, "2:4"))
        ' Columns B and C meet the data in B1:C6, which is six rows by two.
        Assert.Equal("12: 1,1-6,2 error 0", Rect(ws, "B:C"))
    End Sub

    <Fact>
    Public Sub TargetRect_RejectsSeveralAreasAndEmptySelections()
        Dim ws As Excel.Worksheet = Sheet("a,b", "c,d")
        ' A selection of two areas gives error 8, with every output left at 0.
        Assert.Equal("0: 0,0-0,0 error 8", Rect(ws, "A1:B2,D4"))
        ' D5:E6 lies outside the data in A1:B2, which gives error 2.
        Assert.Equal("0: 0,0-0,0 error 2", Rect(ws, "D5:E6"))
        ' A sheet without data also gives error 2, even though the selection starts at A1.
        Assert.Equal("0: 0,0-0,0 error 2", Rect(Sheet(""), "A1:B2"))
    End Sub

    <Fact>
    Public Sub GetExcelRange_CountsFromTheRangeTopLeft()
        Dim ws As Excel.Worksheet = Sheet("a,b,c", "d,e,f")
        ' Row 2, column 2, counted from B1, is C2, which holds "f".
        Assert.Equal("f", helper.GetExcelRange(ws.Range("B1:C2"), 2, 2).Value)
    End Sub

    Private Shared Function TextShape(ByVal type As MsoShapeType, ByVal text As String) As PowerPoint.Shape
        Dim shape As New PowerPoint.Shape(type)
        shape.TextFrame.Store.Append(text, New CharFormat())
        Return shape
    End Function

    Private Shared Function Slide() As PowerPoint.Slide
        ' The slide gets six shapes with these text lengths: text box 8, auto shape 4, table 9
        ' from its two filled cells, group 8 from its text box, picture none, placeholder 5.
        Dim result As New PowerPoint.Slide()
        Dim table As New PowerPoint.Shape(MsoShapeType.msoTable) With {.Table = New PowerPoint.Table(2, 2)}
        table.Table.Cell(1, 2).Shape.TextFrame.Store.Append("cell", New CharFormat())
        table.Table.Cell(2, 1).Shape.TextFrame.Store.Append("cell2", New CharFormat())
        Dim group As New PowerPoint.Shape(MsoShapeType.msoGroup)
        group.GroupItems.Add(TextShape(MsoShapeType.msoTextBox, "in group"))
        group.GroupItems.Add(New PowerPoint.Shape(MsoShapeType.msoPicture))
        result.Shapes.Add(TextShape(MsoShapeType.msoTextBox, "text box"))
        result.Shapes.Add(TextShape(MsoShapeType.msoAutoShape, "auto"))
        result.Shapes.Add(table)
        result.Shapes.Add(group)
        result.Shapes.Add(New PowerPoint.Shape(MsoShapeType.msoPicture))
        result.Shapes.Add(TextShape(MsoShapeType.msoPlaceholder, "title"))
        Return result
    End Function

    <Fact>
    Public Sub ShapeAndSlideLengths_CountTextOfEveryKindOfShape()
        Dim app As New PowerPoint.Application() With {.ActiveWindow = New PowerPoint.DocumentWindow()}
        Dim shapes As New PowerPoint.ShapeRange()
        shapes.AddRange(Slide().Shapes)
        Dim slides As New PowerPoint.SlideRange()
        slides.Add(Slide())

        ' Pictures and empty table cells add nothing, so the sum is 34, both for the shape range
        ' and for a slide holding the same shapes.
        Assert.Equal(8 + 4 + 9 + 8 + 5, helper.GetShapeRangeLength(app, shapes))
        Assert.Equal(8 + 4 + 9 + 8 + 5, helper.GetSlideRangeLength(app, slides))
        ' In the notes page view the placeholder's 5 characters are no longer counted, which
        ' leaves 29.
        app.ActiveWindow.ViewType = PowerPoint.PpViewType.ppViewNotesPage
        Assert.Equal(8 + 4 + 9 + 8, helper.GetShapeRangeLength(app, shapes))
        Assert.Equal(8 + 4 + 9 + 8, helper.GetSlideRangeLength(app, slides))
    End Sub

    <Fact>
    Public Sub GetShapeInShapes_CountsFromOne()
        ' Index 2 is the second shape added, the auto shape, so counting starts at 1.
        Assert.Equal("auto", helper.GetShapeInShapes(Slide().Shapes, 2).TextFrame.TextRange.Text)
    End Sub

End Class
