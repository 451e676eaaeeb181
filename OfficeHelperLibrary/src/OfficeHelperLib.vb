' Helper routines for Office automation through interop. In Word, they walk the active document's
' Words collection by 1-based index. One routine finds a word by its start position. Another reads
' a segment marked by hidden-text words and turns its characters into plain text plus a parallel
' string of style letters, using AdjustRangeString, which outside callers can also use. In Excel,
' they parse R1C1 addresses to intersect a selection with the used range. In PowerPoint, they
' total the text lengths of shapes, slide ranges and nested groups. Most routines trap their own
' errors, either skipping the failing step or returning a fallback such as 0, -1 or Nothing.
Option Explicit On
Imports Microsoft.Office.Core
Imports Word = Microsoft.Office.Interop.Word
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' Holds no instance state, only constants, so each routine works solely on the Office objects
''' passed to it.
''' </summary>
Public Class OfficeHelperLib

    ''' <summary>
    ''' Codes compared with the value Asc gives for the first character of a Word range.
    ''' IsSpecialChar treats all six as non-text, and AdjustRangeString maps each of them to its
    ''' output text.
    ''' </summary>
    Const ralnonoCodeInlineShape As Integer = 1

    Const ralnonoCodeFootnote As Integer = 2

    Const ralnonoCodeComment As Integer = 5

    Const ralnonoCodeTAB As Integer = &H9

    Const ralnonoCodeCR As Integer = &HB

    Const ralnonoCodeCRLF As Integer = &HD

    ''' <summary>
    ''' Style letters written to PosText, one for each output character; IsFontStyleChar picks among
    ''' them.
    ''' </summary>
    Const kXlateHelper_NormalCharactor As String = "A"

    Const kXlateHelper_BoldCharactor As String = "B"

    Const kXlateHelper_ItalicCharactor As String = "C"

    Const kXlateHelper_BoldItalicCharactor As String = "D"

    ''' <summary>
    ''' Checks the combined case first, so bold italic text gets the bold-italic letter rather than
    ''' the bold one. Only a Font setting that compares equal to True counts, so any other value
    ''' reads as not set.
    ''' </summary>
    Private Function IsFontStyleChar(ByVal myChar As Word.Range) As String

        If myChar.Font.Bold = True And myChar.Font.Italic = True Then
            IsFontStyleChar = kXlateHelper_BoldItalicCharactor
        ElseIf myChar.Font.Bold = True Then
            IsFontStyleChar = kXlateHelper_BoldCharactor
        ElseIf myChar.Font.Italic = True Then
            IsFontStyleChar = kXlateHelper_ItalicCharactor
        Else
            IsFontStyleChar = kXlateHelper_NormalCharactor
        End If

    End Function

    ''' <summary>
    ''' Binary search over the active document's words for the one whose Start equals
    ''' posWords.Start. It returns that word's 1-based index, or 0 when no word starts exactly
    ''' there. With 100 words it probes word 50, then 75 or 25, then moves by 12, 6, 3, 1, each step
    ''' half the distance to the previous probe.
    ''' </summary>
    Private Function SearchCurrentPos(ByVal pApp As Word.Application, ByVal posWords As Word.Range) As Long

        On Error GoTo Up

        Dim IsEqual As Boolean
        Dim bLoop As Long
        Dim mCount As Long
        Dim gCount As Long
        Dim nStep As Long
        Dim pLoop As Long
        Dim newWords As Word.Range

        SearchCurrentPos = 0
        mCount = pApp.ActiveDocument.Words.Count
        ' Assigning the halved count to a Long rounds to even, so 7 words start at word 4 (3.5
        ' becomes 4) and 5 words start at word 2 (2.5 becomes 2).
        gCount = mCount / 2
        bLoop = mCount
        IsEqual = False

        While True

            newWords = pApp.ActiveDocument.Words.Item(gCount)

            If posWords.Start = newWords.Start Then
                SearchCurrentPos = gCount
                Exit While
            End If

            ' Set when the probe was clamped to the first or last word, or turned back to the
            ' word it came from; that word has just been compared, so a further miss returns 0.
            If IsEqual = True Then
                Exit Function
            End If

            If gCount > bLoop Then
                nStep = Int((gCount - bLoop) / 2)
            Else
                nStep = Int((bLoop - gCount) / 2)
            End If

            ' Keeping the step at least 1 makes the probe move on every pass, so the clamp and
            ' turn-back checks below can end the loop.
            If nStep = 0 Then
                nStep = 1
            End If

            ' pLoop keeps the word probed two passes ago, so the next pass can tell whether the
            ' probe has stepped back onto it.
            pLoop = bLoop
            bLoop = gCount

            If posWords.Start < newWords.Start Then

                gCount = gCount - nStep

                If gCount <= 0 Then
                    gCount = 1
                    IsEqual = True
                End If

            Else

                gCount = gCount + nStep

                If gCount >= mCount Then
                    gCount = mCount
                    IsEqual = True
                End If

            End If

            ' The probe comes back to the word compared before it only with a step of 1, when the
            ' start lies inside a word, between two neighbouring word starts that both missed.
            If gCount = pLoop Then
                IsEqual = True
            End If

        End While

Done:
        Exit Function

' Any error raised while probing ends the search with 0, since a match leaves the loop before
' anything else can run.
Up:
        Resume Done

    End Function

    ''' <summary>
    ''' Scans words from nStartPos for hidden '{', '0', '&gt;' followed by a word opening with
    ''' ralnonoCodeCR or ralnonoCodeCRLF. It returns True only when the source part after that
    ''' pattern ends in a hidden '&lt;}' that is later followed by a hidden '{&gt;'. SrcText and
    ''' PosText collect the source part. nDstIndex and nDstLength give the index of the first word
    ''' after '{&gt;' and the character length of that target part.
    ''' </summary>
    Private Function IsTRADOSMark(ByVal pApp As Word.Application, ByVal nStartPos As Long, ByRef nDstIndex As Long, _
        ByRef nDstLength As Long, ByRef SrcText As String, ByRef PosText As String) As Boolean
        On Error GoTo ErrHandler
        Dim bFoundStartMark As Boolean
        Dim i As Long
        Dim j As Long
        Dim k As Long
        Dim myWords As Word.Range
        Dim myWords2 As Word.Range
        Dim myWords3 As Word.Range
        Dim myWords4 As Word.Range
        Dim nLength As Long
        Dim myRange As Word.Range

        bFoundStartMark = False
        i = nStartPos

        nLength = 0

        nDstIndex = 0
        SrcText = ""
        PosText = ""
        While True
            myWords = pApp.ActiveDocument.Words.Item(i)

            ' Each test fetches words by index, so reading past the last word raises an error.
            ' ErrHandler turns that error into the current value of bFoundStartMark.
            If myWords.Text = "{" And (IsHiddenChar(myWords) = True) Then

                myWords2 = pApp.ActiveDocument.Words.Item(i + 1)

                If myWords2.Text = "0" And (IsHiddenChar(myWords2) = True) Then

                    myWords3 = pApp.ActiveDocument.Words.Item(i + 2)

                    If myWords3.Text = ">" And (IsHiddenChar(myWords3) = True) Then

                        myWords4 = pApp.ActiveDocument.Words.Item(i + 3)

                        ' Asc reads only the first character of the word. An empty text raises an
                        ' error, which also ends the scan through ErrHandler.
                        If Asc(myWords4.Text) = ralnonoCodeCR Or Asc(myWords4.Text) = ralnonoCodeCRLF Then

                            ' j begins on the line-break word itself. IsSpecialChar rejects that
                            ' word, so text collection starts with the word after it.
                            j = i + 3

                            While True
                                Dim myWords5 As Word.Range
                                myWords5 = pApp.ActiveDocument.Words.Item(j)


                                ' A hidden '<}' closes the source part; the code then searches
                                ' forward for the hidden '{>' that opens the target part.
                                If myWords5.Text = "<}" And IsHiddenChar(myWords5) = True Then


                                    k = j + 1

                                    While True

                                        Dim myWords6 As Word.Range

                                        myWords6 = pApp.ActiveDocument.Words.Item(k)

                                        If myWords6.Text = "{>" And IsHiddenChar(myWords6) = True Then

                                            Dim myWords7 As Word.Range

                                            ' The target starts on the word after '{>'. When that
                                            ' word is a tab, line break or other special code, the
                                            ' start moves one word further, to the first text
                                            ' word.
                                            nDstIndex = k + 1
                                            myWords7 = pApp.ActiveDocument.Words.Item(nDstIndex)

                                            If IsSpecialChar(myWords7) = True Then
                                                nDstIndex = nDstIndex + 1
                                            End If

                                            bFoundStartMark = True

                                            k = nDstIndex

                                            nDstLength = 0

                                            ' Adds word lengths until a word opening with
                                            ' ralnonoCodeCR or ralnonoCodeCRLF, which is not
                                            ' counted. For example, the words 'Good ' and 'day'
                                            ' before the break give 5 + 3 = 8.
                                            While True

                                                Dim myWords8 As Word.Range

                                                myWords8 = pApp.ActiveDocument.Words.Item(k)

                                                ' This guard tests nDstIndex, which the loop never
                                                ' changes. It therefore ends the loop only when the
                                                ' target already starts at or past the last word.
                                                If nDstIndex >= pApp.ActiveDocument.Words.Count Then

                                                    GoTo Up

                                                End If

                                                If Asc(myWords8.Text) = ralnonoCodeCR Or Asc(myWords8.Text) = ralnonoCodeCRLF Then

                                                    GoTo Up

                                                End If

                                                k = k + 1

                                                nDstLength = nDstLength + Len(myWords8.Text)

                                            End While

                                        End If

                                        If k >= pApp.ActiveDocument.Words.Count Then
                                            ' Exit While leaves only the '{>' search. The source
                                            ' loop then checks j and carries on scanning from the
                                            ' next word.
                                            Exit While
                                        End If

                                        k = k + 1

                                    End While

                                ElseIf myWords5.Text = ".<}" And IsHiddenChar(myWords5) = True Then

                                    ' A hidden '.<}' ends the scan with False, because no target
                                    ' part has been found at this point.
                                    GoTo Up

                                Else

                                    ' AdjustRangeString clears its outputs on every call, so its
                                    ' results go into fresh locals and are then appended. This
                                    ' keeps PosText at one style letter per SrcText character.
                                    If IsSpecialChar(myWords5) = False Then
                                        Dim myCharacter As Word.Characters
                                        Dim mCount As Long
                                        Dim mLoop As Long

                                        myCharacter = myWords5.Characters

                                        For mLoop = 1 To myCharacter.Count

                                            ' Only single-character items are passed on; an item
                                            ' whose text has another length adds nothing to either
                                            ' output.
                                            If Len(myCharacter.Item(mLoop).Text) = 1 Then
                                                Dim sText As String
                                                Dim pText As String
                                                sText = ""
                                                pText = ""
                                                AdjustRangeString(myCharacter.Item(mLoop), sText, pText)
                                                SrcText = SrcText + sText
                                                PosText = PosText + pText
                                            End If

                                        Next mLoop

                                    End If

                                End If

                                If j >= pApp.ActiveDocument.Words.Count Then
                                    GoTo Up
                                End If

                                j = j + 1

                            End While

                        End If

                    End If

                End If

            ElseIf myWords.Text = "{>" And (IsHiddenChar(myWords) = True) Then

                nLength = 0

            ElseIf myWords.Text = ")" And IsHiddenChar(myWords) = True Then

                ' A hidden ')' ends the scan. bFoundStartMark is always False here, because every
                ' path that sets it leaves through Up.
                IsTRADOSMark = bFoundStartMark

                GoTo Up

            End If

            ' When no mark turns up, the scan stops after the last word and returns False.
            If i >= pApp.ActiveDocument.Words.Count Then
                Exit While
            End If

            i = i + 1

        End While

Up:
        IsTRADOSMark = bFoundStartMark

        Exit Function

ErrHandler:
        Resume Up

    End Function

    Private Function IsHiddenChar(ByVal posRange As Word.Range) As Boolean


        ' Font.Hidden is converted implicitly to Boolean, so any nonzero value counts as hidden.
        IsHiddenChar = posRange.Font.Hidden

    End Function

    ''' <summary>
    ''' Tests only the first character of the range. Any error, such as Asc on empty text, answers
    ''' True, so callers treat the range as non-text and skip it.
    ''' </summary>
    Private Function IsSpecialChar(ByVal posRange As Word.Range) As Boolean

        On Error GoTo myerror

        If Asc(posRange.Text) = ralnonoCodeInlineShape Or Asc(posRange.Text) = ralnonoCodeFootnote Or _
            Asc(posRange.Text) = ralnonoCodeComment Or Asc(posRange.Text) = ralnonoCodeTAB Or _
            Asc(posRange.Text) = ralnonoCodeCR Or Asc(posRange.Text) = ralnonoCodeCRLF Then
            IsSpecialChar = True
        Else
            IsSpecialChar = False
        End If

Done:
        Exit Function

myerror:
        IsSpecialChar = True
        Resume Done

    End Function

    ''' <summary>
    ''' Builds SrcText as the range's text with control codes rewritten, and PosText as one style
    ''' letter per SrcText character. For example, a bold 'a', then a tab, then a plain 'b' (with
    ''' the tab plain) gives SrcText 'a b' and PosText 'BAA'.
    ''' </summary>
    Public Sub AdjustRangeString(ByVal sRange As Word.Range, ByRef SrcText As String, ByRef PosText As String)

        Dim i As Long
        Dim ValueASCII As Long
        Dim ASCII As String
        Dim AddText As String
        Dim myApp As New Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase


        On Error GoTo handler

        SrcText = ""
        PosText = ""

        For i = 1 To sRange.Characters.Count

            ' Runs pending window messages once per character, so the host stays responsive while
            ' long ranges are walked.
            myApp.DoEvents()

            If Len(sRange.Characters(i).Text) > 0 Then

                ASCII = Mid(sRange.Characters(i).Text, 1, 1)

                ValueASCII = Asc(ASCII)

                ' Codes of 32 and above, and negative codes, are copied unchanged. Lower control
                ' codes go through the table below.
                If ValueASCII >= 32 Or ValueASCII < 0 Then
                    AddText = ASCII
                Else

                    Select Case (ValueASCII)

                        ' Both ralnonoCodeCRLF and ralnonoCodeCR become a two-character Chr(13) +
                        ' Chr(10) pair, while a tab becomes a single space.
                        Case ralnonoCodeCRLF
                            AddText = Chr(13) + Chr(10)
                        Case ralnonoCodeTAB
                            AddText = " "
                        Case ralnonoCodeCR
                            AddText = Chr(13) + Chr(10)
                        Case ralnonoCodeInlineShape
                            AddText = ""

                        Case ralnonoCodeFootnote
                            AddText = ""

                        Case ralnonoCodeComment
                            AddText = ""

                        ' The shape, footnote and comment codes, and every other low code, are
                        ' dropped and add no style letter.
                        Case Else
                            AddText = ""
                    End Select

                End If

                SrcText = SrcText + AddText

                If Len(AddText) > 0 Then

                    PosText = PosText + IsFontStyleChar(sRange.Characters(i))

                    ' The second letter covers the second character of the pair, keeping
                    ' Len(PosText) equal to Len(SrcText).
                    If AddText = Chr(13) + Chr(10) Then
                        PosText = PosText + IsFontStyleChar(sRange.Characters(i))
                    End If

                End If

            End If

        Next

        Exit Sub

' Any error clears both outputs, so the caller gets empty strings rather than a partial result.
handler:
        SrcText = ""
        PosText = ""

    End Sub

    ''' <summary>
    ''' Parses one R1C1 reference. It returns 0 when both row and column are present, 1 for row
    ''' only, 2 for column only, and -1 for neither. With -1, both outputs keep the defaults below.
    ''' </summary>
    Private Function RowColumn(ByVal strPos As String, ByRef dRow As Double, ByRef dColumn As Double) As Integer

        On Error Resume Next

        Dim beforeC As Integer
        Dim beforeR As Integer
        Dim myRow As String
        Dim myColumn As String
        Dim searchString As String

        ' Defaults stand in for a part the reference lacks, so 'R12' gives row 12 together with
        ' the default column.
        myRow = "1048576"
        myColumn = "16384"

        searchString = "C"
        beforeC = InStr(strPos, searchString)
        searchString = "R"
        beforeR = InStr(strPos, searchString)

        If beforeC > 0 Then
            If beforeR > 0 Then

                ' The row digits are taken from position 2 up to the 'C'. For 'R3C15', 'C' is at
                ' position 3, so the row is Mid(s, 2, 1) = '3' and the column is Right(s, 5 - 3) =
                ' '15'.
                myRow = Mid(strPos, 2, beforeC - 2)
                myColumn = Right(strPos, Len(strPos) - beforeC)

                RowColumn = 0
            Else
                myColumn = Right(strPos, Len(strPos) - beforeC)
                RowColumn = 2
            End If
        Else

            If beforeR > 0 Then

                myRow = Right(strPos, Len(strPos) - beforeR)
                RowColumn = 1
            Else
                RowColumn = -1
            End If

        End If

        dRow = Val(myRow)
        dColumn = Val(myColumn)

    End Function

    ''' <summary>
    ''' Turns a range's absolute R1C1 address into start and end row and column numbers. Whole-row
    ''' and whole-column references are filled in from the worksheet's last used cell. With On Error
    ''' Resume Next, a failing step leaves its outputs unchanged.
    ''' </summary>
    Private Sub RangeRect(ByVal oneRange As Excel.Range, ByRef dStRow As Double, ByRef dStColumn As Double, _
            ByRef dEdRow As Double, ByRef dEdColumn As Double)


        On Error Resume Next

        Dim strAddress As String
        Dim beforeChar As Integer
        Dim pos1 As String
        Dim pos2 As String
        Dim UsedMaxRow As Long
        Dim UsedMaxColume As Long
        Dim ret As Integer

        ' The last cell gives the far edge for whole rows or columns. For example, 'R2:R5' ends at
        ' that cell's column, and 'C3:C4' starts at row 1 and ends at that cell's row.
        UsedMaxRow = oneRange.SpecialCells(Excel.XlCellType.xlCellTypeLastCell).Row

        UsedMaxColume = oneRange.SpecialCells(Excel.XlCellType.xlCellTypeLastCell).Column

        Dim SearchChar As String

        SearchChar = ":"

        strAddress = oneRange.Address(, , Excel.XlReferenceStyle.xlR1C1)

        beforeChar = InStr(strAddress, SearchChar)

        If beforeChar > 0 Then

            pos1 = Mid(strAddress, 1, beforeChar - 1)

            pos2 = Microsoft.VisualBasic.Right$(strAddress, Len(strAddress) - beforeChar)

            ret = RowColumn(pos1, dStRow, dStColumn)

            Select Case ret

                Case 1

                    dStColumn = 1

                Case 2

                    dStRow = 1

            End Select

            ret = RowColumn(pos2, dEdRow, dEdColumn)

            Select Case ret

                Case 1
                    dEdColumn = UsedMaxColume
                Case 2
                    dEdRow = UsedMaxRow

            End Select

        Else

            ' A single reference sets the end first and copies it to the start. For a single whole
            ' row or column, the end keeps RowColumn's default for the missing part.
            ret = RowColumn(strAddress, dEdRow, dEdColumn)

            Select Case ret

                Case 0
                    dStRow = dEdRow
                    dStColumn = dEdColumn
                Case 1
                    dStRow = dEdRow
                    dStColumn = 1
                Case 2
                    dStRow = 1
                    dStColumn = dEdColumn

            End Select

        End If

    End Sub

    ''' <summary>
    ''' Intersects the selection with the used range and returns the number of cells in that
    ''' intersection. The bounds come back relative to the selection's top-left cell. Problems set
    ''' GlobalErrorID instead: 8 for several areas, 2 for an empty sheet or selection, and 9 for a
    ''' zero-cell result. In each of those cases the function returns 0.
    ''' </summary>
    Public Function TargetRect(ByRef theExcel As Excel.Application, ByRef selectRange As Excel.Range, _
        ByRef usedRange As Excel.Range, ByRef dStartRow As Double, _
        ByRef dStartColumn As Double, ByRef dEndRow As Double, _
        ByRef dEndColumn As Double, ByRef GlobalErrorID As Long) As Long

        On Error Resume Next

        Dim SelectMaxRow As Long
        Dim SelectMaxColume As Long
        Dim UsedMaxRow As Long
        Dim UsedMaxColume As Long
        Dim ValueResult As Double
        Dim EndCell As Excel.Range

        TargetRect = 0

        ' A selection made of several areas has a comma-separated address that RangeRect cannot
        ' split, so it is rejected first.
        If selectRange.Areas.Count <> 1 Then
            GlobalErrorID = 8
            Exit Function
        End If

        EndCell = selectRange.SpecialCells(Excel.XlCellType.xlCellTypeLastCell, Type.Missing)
        ' When the last used cell is the first cell and holds no value, the sheet is treated as
        ' empty.
        If EndCell.Row = 1 And EndCell.Column = 1 Then
            If EndCell.Value = "" Then
                GlobalErrorID = 2
                Exit Function
            End If
        End If

        Dim StRow As Double
        Dim StColumn As Double
        Dim EdRow As Double
        Dim EdColumn As Double

        RangeRect(selectRange, StRow, StColumn, EdRow, EdColumn)


        Dim UsrStRow As Double
        Dim UsrStColumn As Double
        Dim UsrEdRow As Double
        Dim UsrEdColumn As Double

        RangeRect(usedRange, UsrStRow, UsrStColumn, UsrEdRow, UsrEdColumn)

        Dim excelWSF As Excel.WorksheetFunction
        excelWSF = theExcel.WorksheetFunction

        ValueResult = 0.0

        ValueResult = excelWSF.CountA(selectRange)

        If ValueResult = 0.0 Then
            ' Need to check selection is empty or not.
            GlobalErrorID = 2
            Exit Function
        End If

        ' Each start takes the larger of the two ranges' starts, and each end takes the smaller of
        ' their ends, giving the overlap.
        If StRow < UsrStRow Then
            dStartRow = UsrStRow
        Else
            dStartRow = StRow
        End If

        If StColumn < UsrStColumn Then
            dStartColumn = UsrStColumn
        Else
            dStartColumn = StColumn
        End If

        If EdRow > UsrEdRow Then
            dEndRow = UsrEdRow
        Else
            dEndRow = EdRow
        End If

        If EdColumn > UsrEdColumn Then
            dEndColumn = UsrEdColumn
        Else
            dEndColumn = EdColumn
        End If

        ' For a selection of rows 2-10, columns 2-5, and a used range of rows 1-6, columns 1-4,
        ' the overlap is rows 2-6, columns 2-4. That gives (4 - 1) * (6 - 1) = 15 cells.
        TargetRect = (dEndColumn - (dStartColumn - 1)) * (dEndRow - (dStartRow - 1))

        If TargetRect = 0 Then
            GlobalErrorID = 9
            Exit Function
        Else

            ' Shifts the bounds so the selection's top-left is row 1, column 1. The example above
            ' becomes rows 1-5, columns 1-3, ready for GetExcelRange on the selection.
            dStartRow = dStartRow - (StRow - 1)
            dStartColumn = dStartColumn - (StColumn - 1)
            dEndRow = dEndRow - (StRow - 1)
            dEndColumn = dEndColumn - (StColumn - 1)

            Exit Function

        End If

    End Function

    ''' <summary>
    ''' Item(row, column) counts from the range's top-left cell, which matches TargetRect's relative
    ''' bounds. Any error returns Nothing.
    ''' </summary>
    Public Function GetExcelRange(ByVal sourceRange As Excel.Range, _
        ByVal row As Long, _
        ByVal coloumn As Long) As Excel.Range

        On Error GoTo Up

        'def the return
        GetExcelRange = sourceRange.Item(row, coloumn)

        Exit Function

Up:
        GetExcelRange = Nothing

    End Function

    ''' <summary>
    ''' Counts the text characters in one shape. For tables it sums every cell that has text, and
    ''' for groups it recurses into each member. Other listed types add their own text length, and
    ''' unlisted types add 0. Any error returns -1.
    ''' </summary>
    Private Function GetShapeLength(ByVal Application As Microsoft.Office.Interop.PowerPoint.Application, _
        ByVal theShape As Microsoft.Office.Interop.PowerPoint.Shape) As Long

        On Error GoTo ErrHandler

        Dim returnLength As Long
        Dim shapesCount As Long

        returnLength = 0

        Select Case theShape.Type

            Case Microsoft.Office.Core.MsoShapeType.msoTable

                Dim myTable As Microsoft.Office.Interop.PowerPoint.Table
                Dim rowLoop As Long
                Dim columnLoop As Long

                myTable = theShape.Table

                For rowLoop = 1 To myTable.Rows.Count

                    For columnLoop = 1 To myTable.Columns.Count

                        If HasTextShapeInShape(myTable.Cell(rowLoop, columnLoop).Shape) = True Then

                            returnLength = returnLength + Len(myTable.Cell(rowLoop, columnLoop).Shape.TextFrame.TextRange.Text)

                        End If

                    Next columnLoop
                Next rowLoop
                myTable = Nothing

            Case Microsoft.Office.Core.MsoShapeType.msoTextBox

                If HasTextShapeInShape(theShape) = True Then
                    returnLength = returnLength + Len(theShape.TextFrame.TextRange.Text)
                End If

            Case Microsoft.Office.Core.MsoShapeType.msoComment

                If HasTextShapeInShape(theShape) = True Then
                    returnLength = returnLength + Len(theShape.TextFrame.TextRange.Text)
                End If

            Case Microsoft.Office.Core.MsoShapeType.msoAutoShape

                If HasTextShapeInShape(theShape) = True Then
                    returnLength = returnLength + Len(theShape.TextFrame.TextRange.Text)
                End If

            Case Microsoft.Office.Core.MsoShapeType.msoPlaceholder

                ' Placeholders are skipped while the window shows the notes page view.
                If Application.ActiveWindow.ViewType <> Microsoft.Office.Interop.PowerPoint.PpViewType.ppViewNotesPage Then
                    If HasTextShapeInShape(theShape) = True Then
                        returnLength = returnLength + Len(theShape.TextFrame.TextRange.Text)
                    End If
                End If

            Case Microsoft.Office.Core.MsoShapeType.msoGroup

                Dim myGroupShapes As Microsoft.Office.Interop.PowerPoint.GroupShapes
                Dim shapesloop As Long

                myGroupShapes = theShape.GroupItems

                For shapesloop = 1 To myGroupShapes.Count

                    ' Each member's result, including a -1 from a failing member, is added to the
                    ' running total as it is.
                    returnLength = returnLength + GetShapeLength(Application, myGroupShapes.Item(shapesloop))

                Next shapesloop

                myGroupShapes = Nothing

        End Select

Done:

        GetShapeLength = returnLength
        Exit Function

ErrHandler:
        returnLength = -1
        Resume Done

    End Function

    ''' <summary>
    ''' True only when the shape has a text frame and that frame reports text, both as msoTrue.
    ''' Callers read TextFrame.TextRange only after this check.
    ''' </summary>
    Private Function HasTextShapeInShape(ByVal theShape As Microsoft.Office.Interop.PowerPoint.Shape) As Boolean

        Dim returnValue As Boolean

        returnValue = False

        If (theShape.HasTextFrame = Microsoft.Office.Core.MsoTriState.msoTrue) Then

            If (theShape.TextFrame.HasText = Microsoft.Office.Core.MsoTriState.msoTrue) Then
                returnValue = True
            End If
        End If

        HasTextShapeInShape = returnValue
        Exit Function

    End Function

    ''' <summary>
    ''' Sums GetShapeLength over the range. When a shape returns -1, the function returns the total
    ''' of the shapes before it rather than -1. Only an error raised in this loop itself yields -1.
    ''' </summary>
    Public Function GetShapeRangeLength(ByVal Application As Microsoft.Office.Interop.PowerPoint.Application, _
        ByVal theShapeRange As Microsoft.Office.Interop.PowerPoint.ShapeRange) As Long

        On Error GoTo ErrHandler

        Dim returnLength As Long
        Dim shapesCount As Long
        Dim shapeLoop As Long
        Dim preShapeLength As Long

        returnLength = 0

        With theShapeRange

            For shapeLoop = 1 To .Count

                preShapeLength = GetShapeLength(Application, .Item(shapeLoop))
                If (preShapeLength = -1) Then
                    GetShapeRangeLength = returnLength
                    Exit Function
                End If

                returnLength = returnLength + preShapeLength

            Next shapeLoop

        End With

Done:

        GetShapeRangeLength = returnLength
        Exit Function

ErrHandler:
        returnLength = -1
        Resume Done

    End Function

    ''' <summary>
    ''' Same summing and early stop as GetShapeRangeLength, applied to the Shapes collection of the
    ''' slide range.
    ''' </summary>
    Public Function GetSlideRangeLength(ByVal Application As Microsoft.Office.Interop.PowerPoint.Application, _
        ByVal theSlideRange As Microsoft.Office.Interop.PowerPoint.SlideRange) As Long

        On Error GoTo ErrHandler

        Dim returnLength As Long
        Dim preShapeLength As Long
        Dim shapesCount As Integer
        Dim shapesLoop As Integer

        returnLength = 0

        With theSlideRange
            With .Shapes
                For shapesLoop = 1 To .Count

                    preShapeLength = GetShapeLength(Application, .Item(shapesLoop))
                    If (preShapeLength = -1) Then
                        GetSlideRangeLength = returnLength
                        Exit Function
                    End If

                    returnLength = returnLength + preShapeLength

                Next shapesLoop
            End With
        End With

Done:

        GetSlideRangeLength = returnLength
        Exit Function

ErrHandler:
        returnLength = -1
        Resume Done

    End Function

    ''' <summary>
    ''' Has no error trap, so any error from Item reaches the caller.
    ''' </summary>
    Public Function GetShapeInShapes(ByVal theShapes As Microsoft.Office.Interop.PowerPoint.Shapes, _
        ByVal index As Integer) As Microsoft.Office.Interop.PowerPoint.Shape

        Dim shape As Microsoft.Office.Interop.PowerPoint.Shape

        shape = theShapes.Item(index)

        GetShapeInShapes = shape

        Exit Function

    End Function

End Class
